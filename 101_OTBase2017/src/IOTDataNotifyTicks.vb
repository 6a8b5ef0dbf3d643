' Callback receiving trade ticks as ByRef price and time arrays.
Imports System.Runtime.InteropServices

<Guid("4F3CF320-33D1-463E-9AE4-4A0410B1EC28")> Public Interface IOTDataNotifyTicks

    Sub NotifyTrades(ByVal oRTData As IOTRTData, ByRef afTicks() As Single, ByRef adTimes() As Date)

    ReadOnly Property Name() As String
End Interface
