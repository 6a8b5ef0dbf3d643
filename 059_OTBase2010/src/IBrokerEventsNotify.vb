' Sink for connection events reported per broker name, with separate calls for the order
' connection and the quotes connection. Each side has logon with a success flag, connect and
' disconnect, and Name identifies the sink.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("BD51C2F7-3C74-43D2-AE10-E8E4BEFE2768")> _
Public Interface IBrokerEventsNotify
    'ConnectionNotifications - order
    Sub OnLogon(ByVal sBroker As String, ByVal bSucceeded As Boolean)
    Sub OnConnect(ByVal sBroker As String)
    Sub OnDisconnect(ByVal sBroker As String)
    'QuotesConnectionNotifications - marketdata
    Sub QuotesOnLogon(ByVal sBroker As String, ByVal bSucceeded As Boolean)
    Sub QuotesOnConnect(ByVal sBroker As String)
    Sub QuotesOnDisconnect(ByVal sBroker As String)
    ReadOnly Property Name() As String
End Interface
