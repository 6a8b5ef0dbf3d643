' Callback contract a listener implements to hear logon, connect and disconnect events, for both
' the trading and quote connections of a named broker.
Imports System.Runtime.InteropServices
<GuidAttribute("783ABADB-C4C1-4405-9149-40B0C248281C")> _
   Public Interface IBrokerEventsNotify

    Sub OnLogon(ByVal sBroker As String, ByVal bSucceeded As Boolean)
    Sub OnConnect(ByVal sBroker As String)
    Sub OnDisconnect(ByVal sBroker As String, ByVal bAutoReconnect As Boolean)
    Sub QuotesOnLogon(ByVal sBroker As String, ByVal bSucceeded As Boolean)
    Sub QuotesOnConnect(ByVal sBroker As String)
    Sub QuotesOnDisconnect(ByVal sBroker As String)

    ReadOnly Property Name() As String

End Interface
