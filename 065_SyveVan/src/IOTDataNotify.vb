' Declares the COM-visible listener for IOTRTData updates. NotifyTick carries trade and last-tick
' flags, NotifyBars a bar count for a timeframe, and NotifyChange an enuDataChangedType; Name and
' IsChart identify the listener.
Imports System.Runtime.InteropServices

'~~> GUID for the Interface ----> IOTDataNotify
<Guid("75E53637-9C35-4CD4-AA45-F47C721BF11E")> Public Interface IOTDataNotify

    Sub NotifyTick(ByVal oRTData As IOTRTData, ByVal bTrade As Boolean, ByVal bLastTick As Boolean)
    Sub NotifyBars(ByVal oRTData As IOTRTData, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nNumBars As Integer)
    Sub NotifyChange(ByVal oRTData As IOTRTData, ByVal nMessage As enuDataChangedType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    ReadOnly Property Name() As String
    ReadOnly Property IsChart() As Boolean

End Interface
