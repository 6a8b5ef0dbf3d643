Option Explicit On

Imports System.Runtime.InteropServices

''' <summary>
''' Trade-server events and quote-server events arrive separately, with the On members for the
''' broker connection and the Quotes members for the data server. Handle both sets when tracking
''' connection state.
''' </summary>
<Guid("F8F20755-E208-4E39-820F-ABAA2421F9A6")> _
Public Interface IBrokerEventsNotify

    '
    '   Called when we login successfully
    Sub OnLogon(ByVal sBroker As String, ByVal bSucceeded As Boolean)

    '
    '   Called when we connect to the server
    Sub OnConnect(ByVal sBroker As String)

    '
    '   Called when we are disconnected from the server
    Sub OnDisconnect(ByVal sBroker As String, ByVal bAutoReconnect As Boolean)

    '
    '   Called when we login to the data server for streaming quotes
    Sub QuotesOnLogon(ByVal sBroker As String, ByVal bSucceeded As Boolean)

    '
    '   Called when we connect to the data server
    Sub QuotesOnConnect(ByVal sBroker As String)

    '
    '   Called when we are disconnected from the data server
    Sub QuotesOnDisconnect(ByVal sBroker As String)


    ReadOnly Property Name() As String

End Interface
