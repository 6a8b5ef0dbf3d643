' Declares a set of authorization events on CSecurity, one per named module or feature, each typed
' by its own delegate. Code holding a CSecurity instance can attach handlers with AddHandler or a
' WithEvents field, but only code inside CSecurity, including its other partial parts, can raise
' them.
Option Strict Off
Option Explicit On

Imports System.Math
Imports OSIndi.IndicatorsCS
Imports OSUtility.SigningCS
Imports System.Data.SqlClient
Imports EldeLin.DateAndTimeCS
Imports OSUtility.UtilityCS

'=========================================================================
' CSECURITY SIGNING CODE
'=========================================================================
Partial Public Class CSecurity

    ''' <summary>
    ''' Each event's handler parameters come from its delegate type, so changing a delegate's
    ''' signature changes what every subscriber to that event must accept.
    ''' </summary>
    Public Event AuthorizeOptionsModule3 As AuthorizeOptionsModule3EventHandler
    Public Event AuthorizeOptionsModule4 As AuthorizeOptionsModule4EventHandler
    Public Event AuthorizeOptionsModule5 As AuthorizeOptionsModule5EventHandler
    Public Event AuthorizeOptionsModule6 As AuthorizeOptionsModule6EventHandler
    Public Event AuthorizePairTrader As AuthorizePairTraderEventHandler
    Public Event AuthorizePatternRecognition As AuthorizePatternRecognitionEventHandler
    Public Event AuthorizePRO As AuthorizePROEventHandler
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
    ''' <summary>
    ''' Numbered variants such as TradeScope and TradeScope2 are separate events, so a handler
    ''' attached to one is not called when the other is raised.
    ''' </summary>
    Public Event AuthorizeTradeScope As AuthorizeTradeScopeEventHandler
    Public Event AuthorizeTradeScope2 As AuthorizeTradeScope2EventHandler

End Class
