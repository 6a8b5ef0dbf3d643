' Declares one public event per authorization target in this part of the partial class. Visual
' Basic lets only the declaring class raise its events, so RaiseEvent for these can come only from
' code within CSecurity, while any holder of an instance can handle them.
Partial Public Class CSecurity
#Region " Public Events. "
''' <summary>
''' Until a handler is added, RaiseEvent on any of these events does nothing and raises no error.
''' </summary>
Public Event AuthorizeARM4Stocks As AuthorizeARM4StocksEventHandler
Public Event AuthorizeARM4Futures As AuthorizeARM4FuturesEventHandler
Public Event AuthorizeARM4Funds As AuthorizeARM4FundsEventHandler
Public Event AuthorizeATM3 As AuthorizeATM3EventHandler
Public Event AuthorizeATM4 As AuthorizeATM4EventHandler
Public Event AuthorizeBrokerage As AuthorizeBrokerageEventHandler
''' <summary>
''' CPRM3, CPRM4 and CPRM5 are separate events with their own delegate types, so a handler attached
''' to one receives nothing raised on the others.
''' </summary>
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
''' <summary>
''' GroupTrader, GroupTrader3 and GroupTrader4 are likewise independent, and each needs its own
''' handler.
''' </summary>
Public Event AuthorizeGroupTrader As AuthorizeGroupTraderEventHandler
Public Event AuthorizeGroupTrader3 As AuthorizeGroupTrader3EventHandler
Public Event AuthorizeGroupTrader4 As AuthorizeGroupTrader4EventHandler
Public Event AuthorizeGXTrader As AuthorizeGXTraderEventHandler
#End Region
End Class
