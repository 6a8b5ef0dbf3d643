' Declares a real-time data listener called per tick with trade and last-tick flags, per batch of
' bars for one timeframe, and per enuDataChangedType change; Name and IsChart describe the
' listener.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices

<Guid("B7646F57-650C-4916-A1A9-3C6A7737D351")> _
Public Interface IOTDataNotify
    Sub NotifyTick(ByVal oRTData As IOTRTData, ByVal bTrade As Boolean, ByVal bLastTick As Boolean)
    Sub NotifyBars(ByVal oRTData As IOTRTData, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nNumBars As Integer)
    Sub NotifyChange(ByVal oRTData As IOTRTData, ByVal nMessage As enuDataChangedType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    ReadOnly Property Name() As String
    ReadOnly Property IsChart() As Boolean
End Interface
