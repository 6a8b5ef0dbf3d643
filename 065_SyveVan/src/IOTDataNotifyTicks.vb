' Declares a COM-visible listener that receives trades from an IOTRTData as a price array and a
' time array.
Imports System.Runtime.InteropServices

'~~> GUID for the Interface -----> IOTDataNotifyTicks
<Guid("E384CF29-C141-4F5A-BFD9-03C4ADE9FE5A")> Public Interface IOTDataNotifyTicks

    Sub NotifyTrades(ByVal oRTData As IOTRTData, ByRef afTicks() As Single, ByRef adTimes() As Date)
    ReadOnly Property Name() As String

End Interface
