' Adds to the partial CSecurity class a set of public events, each typed by its own handler
' delegate, for callers to subscribe to with AddHandler or Handles.
Imports System.Security.Cryptography
Imports System.Runtime.CompilerServices


Partial Public Class CSecurity

    ''' <summary>
    ''' Each event has its own delegate type, so handler signatures can differ; only CSecurity
    ''' itself can raise these events.
    ''' </summary>
    Public Event AuthorizeTradeProcessorClient As AuthorizeTradeProcessorClientEventHandler
    Public Event AuthorizeTradeProcessorServer As AuthorizeTradeProcessorServerEventHandler
    Public Event AuthorizeTradeThrottle As AuthorizeTradeThrottleEventHandler
    Public Event AuthorizeMVX15 As AuthorizeMVX15EventHandler
    Public Event AuthorizeXPress As AuthorizeXPressEventHandler
    Public Event AuthorizeXPS As AuthorizeXPSEventHandler
    Public Event AuthorizeXLS19 As AuthorizeXLS19EventHandler
    Public Event AuthorizeVelroniaRSI As AuthorizeVelroniaRSIEventHandler

    ''' <summary>
    ''' A second group declared the same way; raising any event with no subscribers does nothing.
    ''' </summary>
    Public Event AuthorizeMarketVision As AuthorizeMarketVisionEventHandler
    Public Event AuthorizeAllIndicators As AuthorizeAllIndicatorsEventHandler
    Public Event AuthorizeStrategyWizard5 As AuthorizeStrategyWizard5EventHandler
    Public Event AuthorizeVT125EOD As AuthorizeVT125EODEventHandler
    Public Event AuthorizeVT125RT As AuthorizeVT125RTEventHandler
    Public Event AuthorizeVT125PRO As AuthorizeVT125PROEventHandler

End Class
