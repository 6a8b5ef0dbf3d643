' Declares a listener that receives trades as parallel ByRef price and time arrays for one
' IOTRTData.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices

<Guid("4B162D3C-FF83-41FF-A088-A4A84C6EB1E8")> _
Public Interface IOTDataNotifyTicks
    Sub NotifyTrades(ByVal oRTData As IOTRTData, ByRef afTicks() As Single, ByRef adTimes() As Date)
    ReadOnly Property Name() As String
End Interface
