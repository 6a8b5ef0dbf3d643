' Callback sink for broker session events, with trading and quotes connections reported
' separately; each call names the broker, and OnDisconnect flags whether an automatic reconnect is
' set.
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("865F0E92-767F-4EF2-B8C5-8AE8CD9FEE24")> Public Interface IBrokerEventsNotify
    ReadOnly Property Name() As String
    Sub OnLogon(ByVal sBroker As String, ByVal bSucceeded As Boolean)
    Sub OnConnect(ByVal sBroker As String)
    Sub OnDisconnect(ByVal sBroker As String, ByVal bAutoReconnect As Boolean)

    ' Quotes API 
	Sub QuotesOnLogon(ByVal sBroker As String, ByVal bSucceeded As Boolean)
	Sub QuotesOnConnect(ByVal sBroker As String)
    Sub QuotesOnDisconnect(ByVal sBroker As String)
End Interface
