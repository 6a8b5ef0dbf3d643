' Listener contract for broker connection events. The plain callbacks and the Quotes-prefixed ones
' report logon, connect and disconnect, each receiving the broker name, and OnDisconnect also
' passes bAutoReconnect. Name identifies the listener.
Imports System.Runtime.InteropServices
<Guid("8605DFB4-0544-4795-8348-671564B8489A")> _
Public Interface IBrokerEventsNotify
    Sub [OnLogon](ByVal sBroker As String, ByVal bSucceeded As Boolean)
    Sub [OnConnect](ByVal sBroker As String)
    Sub [OnDisconnect](ByVal sBroker As String, ByVal bAutoReconnect As Boolean)
    Sub [QuotesOnLogon](ByVal sBroker As String, ByVal bSucceeded As Boolean)
    Sub [QuotesOnConnect](ByVal sBroker As String)
    Sub [QuotesOnDisconnect](ByVal sBroker As String)
    ReadOnly Property Name() As String
End Interface
