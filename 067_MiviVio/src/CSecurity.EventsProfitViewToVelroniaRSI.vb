' Declares authorization events on CSecurity, each typed by its own handler delegate. Only code
' within CSecurity, in any partial part, can raise them; outside code can only attach handlers
' with AddHandler or WithEvents. Option Strict Off lets this file use implicit narrowing
' conversions and late binding.
Option Strict Off
Option Explicit On

Partial Public Class CSecurity

    ' Events
    Public Event AuthorizeProfitView As AuthorizeProfitViewEventHandler
    ''' <summary>
    ''' If no handler is attached, RaiseEvent on any of these events does nothing, so raising code
    ''' cannot rely on a handler having run.
    ''' </summary>
    Public Event AuthorizeRecurring As AuthorizeRecurringEventHandler
    Public Event AuthorizeRT As AuthorizeRTEventHandler
    Public Event AuthorizeRTM7 As AuthorizeRTM7EventHandler
    Public Event AuthorizeRTX3 As AuthorizeRTX3EventHandler
    Public Event AuthorizeSeasonality As AuthorizeSeasonalityEventHandler
    ''' <summary>
    ''' This event is separate from AuthorizeSeasonality and has its own handler type, so a handler
    ''' attached to one is never called when the other is raised.
    ''' </summary>
    Public Event AuthorizeSeasonality2 As AuthorizeSeasonality2EventHandler
    Public Event AuthorizeStrategyBuilder As AuthorizeStrategyBuilderEventHandler
    Public Event AuthorizeStrategyWizard3 As AuthorizeStrategyWizard3EventHandler
    Public Event AuthorizeStrategyWizard4 As AuthorizeStrategyWizard4EventHandler
    Public Event AuthorizeTradeAdvancedChartTypes As AuthorizeTradeAdvancedChartTypesEventHandler
    Public Event AuthorizeTradeScope As AuthorizeTradeScopeEventHandler
    Public Event AuthorizeTradeScope2 As AuthorizeTradeScope2EventHandler
    Public Event AuthorizeTradeProcessorClient As AuthorizeTradeProcessorClientEventHandler
    Public Event AuthorizeTradeProcessorServer As AuthorizeTradeProcessorServerEventHandler
    Public Event AuthorizeTradeThrottle As AuthorizeTradeThrottleEventHandler
    Public Event AuthorizeMVX15 As AuthorizeMVX15EventHandler
    Public Event AuthorizeXPress As AuthorizeXPressEventHandler
    Public Event AuthorizeXPS As AuthorizeXPSEventHandler
    Public Event AuthorizeXLS19 As AuthorizeXLS19EventHandler
    Public Event AuthorizeVelroniaRSI As AuthorizeVelroniaRSIEventHandler

End Class
