' Declares authorization events on the partial CSecurity class, one per feature name, so any code
' holding a CSecurity reference can attach handlers with AddHandler or a WithEvents field. Option
' Strict Off permits late binding and implicit narrowing conversions in this file only.
Option Strict Off
Option Explicit On

Partial Public Class CSecurity

    ''' <summary>
    ''' Each event has its own delegate type, so a handler must match the signature of the specific
    ''' event it subscribes to.
    ''' </summary>
    Public Event AuthorizeProfitView As AuthorizeProfitViewEventHandler
    Public Event AuthorizeRecurring As AuthorizeRecurringEventHandler
    Public Event AuthorizeRT As AuthorizeRTEventHandler
    Public Event AuthorizeRTM7 As AuthorizeRTM7EventHandler
    Public Event AuthorizeRTX3 As AuthorizeRTX3EventHandler
    Public Event AuthorizeSeasonality As AuthorizeSeasonalityEventHandler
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

    ''' <summary>
    ''' Raising an event that has no attached handler does nothing.
    ''' </summary>
    Public Event AuthorizeMVX15 As AuthorizeMVX15EventHandler
    Public Event AuthorizeXPress As AuthorizeXPressEventHandler
    Public Event AuthorizeXPS As AuthorizeXPSEventHandler
    Public Event AuthorizeXLS19 As AuthorizeXLS19EventHandler
    Public Event AuthorizeVelroniaRSI As AuthorizeVelroniaRSIEventHandler 'RTI-3169

End Class
