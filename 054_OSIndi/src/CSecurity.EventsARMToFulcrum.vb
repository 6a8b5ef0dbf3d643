' Declares the public authorization events of the CSecurity partial class. Code in the class can
' raise them with RaiseEvent, and callers subscribe with AddHandler or a WithEvents field with
' Handles. Each event's arguments are fixed by its named delegate type. Option Strict Off allows
' late binding and implicit narrowing in this file.
Option Strict Off
Option Explicit On

Partial Public Class CSecurity
    ''' <summary>
    ''' ARM2, ARM3 and ARM4 each declare separate Stocks, Futures and Funds events, so a handler
    ''' attached to one of them receives none of the others.
    ''' </summary>
    Public Event AuthorizeARM2Stocks As AuthorizeARM2StocksEventHandler
    Public Event AuthorizeARM2Futures As AuthorizeARM2FuturesEventHandler
    Public Event AuthorizeARM2Funds As AuthorizeARM2FundsEventHandler

    Public Event AuthorizeARM3Stocks As AuthorizeARM3StocksEventHandler
    Public Event AuthorizeARM3Futures As AuthorizeARM3FuturesEventHandler
    Public Event AuthorizeARM3Funds As AuthorizeARM3FundsEventHandler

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


End Class
