' Listener contract for connection events named by broker string: logon with a success flag,
' connect and disconnect, reported separately through the Quotes-prefixed calls.
Imports System.Runtime.InteropServices

<Guid("38C38EC3-0C92-467D-88D1-1EC981AAF05B")> Public Interface IBrokerEventsNotify

    Sub OnLogon(ByVal sBroker As String, ByVal bSucceeded As Boolean)
    Sub OnConnect(ByVal sBroker As String)
    Sub OnDisconnect(ByVal sBroker As String)
    Sub QuotesOnLogon(ByVal sBroker As String, ByVal bSucceeded As Boolean)
    Sub QuotesOnConnect(ByVal sBroker As String)
    Sub QuotesOnDisconnect(ByVal sBroker As String)

    ReadOnly Property Name() As String

End Interface
