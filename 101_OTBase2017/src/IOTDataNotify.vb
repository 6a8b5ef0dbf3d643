' Callback interface for real-time data: ticks with trade and last-tick flags, batches of new bars
' per periodicity and compression, and change messages. Each call passes the IOTRTData concerned.
Imports System.Runtime.InteropServices

<Guid("24AA88AD-C434-41A3-A2C7-BE8E3808C844")> Public Interface IOTDataNotify

    Sub NotifyTick(ByVal oRTData As IOTRTData, ByVal bTrade As Boolean, ByVal bLastTick As Boolean)
    Sub NotifyBars(ByVal oRTData As IOTRTData, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nNumBars As Integer)
    Sub NotifyChange(ByVal oRTData As IOTRTData, ByVal nMessage As enuDataChangedType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)

    ReadOnly Property Name() As String
    ReadOnly Property IsChart() As Boolean

End Interface
