''' <summary>
''' Receives broker logon, connect and disconnect callbacks, each carrying the broker name, plus a
''' parallel set prefixed with Quotes. Logon reports success, and only the non-quote OnDisconnect
''' carries an auto-reconnect flag.
''' </summary>
<System.Runtime.InteropServices.Guid("CCB35A03-4980-4150-87CF-B85D13FCABF3")> Public Interface IBrokerEventsNotify
    ReadOnly Property Name() As String

    Sub OnLogon(ByVal sBroker As String, ByVal bSucceeded As Boolean)
    Sub OnConnect(ByVal sBroker As String)
    Sub OnDisconnect(ByVal sBroker As String, ByVal bAutoReconnect As Boolean)


    Sub QuotesOnLogon(ByVal sBroker As String, ByVal bSucceeded As Boolean)
    Sub QuotesOnConnect(ByVal sBroker As String)
    Sub QuotesOnDisconnect(ByVal sBroker As String)
End Interface
