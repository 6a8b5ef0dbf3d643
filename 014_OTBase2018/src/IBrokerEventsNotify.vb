' Callback contract for broker session events. It reports logon results, connects and disconnects
' for the trading link, and a parallel set for the quotes link; Name identifies the subscriber.
Imports System.Runtime.InteropServices

<Guid("D5A53FC2-9C19-4120-8089-90035CE5924E")>
Public Interface IBrokerEventsNotify
    ReadOnly Property Name() As String
    Sub OnLogon(ByVal sBroker As String, ByVal bSucceeded As Boolean)
    Sub OnConnect(ByVal sBroker As String)
    Sub OnDisconnect(ByVal sBroker As String, ByVal bAutoReconnect As Boolean)
    ' for Quotes
    Sub QuotesOnLogon(ByVal sBroker As String, ByVal bSucceeded As Boolean)
    Sub QuotesOnConnect(ByVal sBroker As String)
    Sub QuotesOnDisconnect(ByVal sBroker As String)
End Interface
