' Listeners implement this to receive broker connection callbacks, each tagged with the broker
' name: logon results with a success flag, connect, and disconnect with an auto-reconnect flag. A
' parallel set of methods prefixed with Quotes covers the same events.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("AC0DCB17-6B0E-43D4-80A4-657BC7BFB446")>
Public Interface IBrokerEventsNotify

    Sub OnLogon(ByVal sBroker As String, ByVal bSucceeded As Boolean)

    'IBKR API Events
    Sub OnConnect(ByVal sBroker As String)

    Sub OnDisconnect(ByVal sBroker As String, ByVal bAutoReconnect As Boolean)

    Sub QuotesOnLogon(ByVal sBroker As String, ByVal bSucceeded As Boolean)

    ' IBKR API Events
    Sub QuotesOnConnect(ByVal sBroker As String)

    Sub QuotesOnDisconnect(ByVal sBroker As String)

    ReadOnly Property Name() As String

End Interface
