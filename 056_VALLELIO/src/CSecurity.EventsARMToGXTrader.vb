' Declares the authorization events of the partial CSecurity class, one per product name, each
' typed by its own handler delegate. Only code inside CSecurity can raise them with RaiseEvent;
' other classes can only subscribe through AddHandler or a WithEvents field with Handles.
Option Strict Off
Option Explicit On

Partial Public Class CSecurity
#Region "events"

    ''' <summary>
    ''' Each handler must match the signature of the event's own delegate type, and raising an event
    ''' with no subscribers does nothing.
    ''' </summary>
    Public Event AuthorizeARM4Stocks As AuthorizeARM4StocksEventHandler
    Public Event AuthorizeARM4Futures As AuthorizeARM4FuturesEventHandler
    Public Event AuthorizeARM4Funds As AuthorizeARM4FundsEventHandler
    Public Event AuthorizeATM3 As AuthorizeATM3EventHandler
    Public Event AuthorizeATM4 As AuthorizeATM4EventHandler
    Public Event AuthorizeBrokerage As AuthorizeBrokerageEventHandler
    Public Event AuthorizeCPRM3 As AuthorizeCPRM3EventHandler
    Public Event AuthorizeCPRM4 As AuthorizeCPRM4EventHandler
    Public Event AuthorizeCPRM5 As AuthorizeCPRM5EventHandler
    Public Event AuthorizeDynamicTarget As AuthorizeDynamicTargetEventHandler
    Public Event AuthorizeEliteTrader As AuthorizeEliteTraderEventHandler
    Public Event AuthorizeETFTrader As AuthorizeETFTraderEventHandler
    Public Event AuthorizeFOLIOfn As AuthorizeFOLIOfnEventHandler
    Public Event AuthorizeFulcrum As AuthorizeFulcrumEventHandler
    Public Event AuthorizeFulcrumBlock As AuthorizeFulcrumBlockEventHandler
    Public Event AuthorizeFutures As AuthorizeFuturesEventHandler
    Public Event AuthorizeFuturesTradeCalculator As AuthorizeFuturesTradeCalculatorEventHandler
    Public Event AuthorizeGroupTrader As AuthorizeGroupTraderEventHandler
    ''' <summary>
    ''' Numbered variants are separate events, so a handler attached to one is not called when
    ''' another is raised.
    ''' </summary>
    Public Event AuthorizeGroupTrader3 As AuthorizeGroupTrader3EventHandler
    Public Event AuthorizeGroupTrader4 As AuthorizeGroupTrader4EventHandler
    Public Event AuthorizeGXTrader As AuthorizeGXTraderEventHandler

#End Region
End Class
