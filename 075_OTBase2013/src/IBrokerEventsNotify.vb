' Declares a named callback sink for broker session events. It has separate logon, connect and
' disconnect callbacks for the trading link and for the quotes link, and each callback receives
' the broker name.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
<Guid("0B5E85F4-5A6C-47B2-B76C-06F0D98F9310")> Public Interface IBrokerEventsNotify
    Sub OnLogon(ByVal sBroker As String, ByVal bSucceeded As Boolean)
    Sub OnConnect(ByVal sBroker As String)
    Sub OnDisconnect(ByVal sBroker As String)

    Sub QuotesOnLogon(ByVal sBroker As String, ByVal bSucceeded As Boolean)
    Sub QuotesOnConnect(ByVal sBroker As String)
    Sub QuotesOnDisconnect(ByVal sBroker As String)

    ReadOnly Property Name() As String
End Interface
