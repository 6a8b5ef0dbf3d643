' Callback sink for broker session events, with separate logon, connect and disconnect calls for
' the trading link and for the quote link, each given the broker name, plus a Name identifying the
' sink.
Imports System.Runtime.InteropServices

<Guid("0C5F1E27-CDE7-43D3-AE91-6237EFBA4299")> _
Public Interface IBrokerEventsNotify
    Sub OnLogon(ByVal sBroker As String, ByVal bSucceeded As Boolean)
    Sub OnConnect(ByVal sBroker As String)
    Sub OnDisconnect(ByVal sBroker As String, ByVal bAutoReconnect As Boolean)
    Sub QuotesOnLogon(ByVal sBroker As String, ByVal bSucceeded As Boolean)
    Sub QuotesOnConnect(ByVal sBroker As String)
    Sub QuotesOnDisconnect(ByVal sBroker As String)
    ReadOnly Property Name() As String
End Interface
