Imports System.Runtime.InteropServices

''' <summary>
''' A value type: assigning a throttle copies every field, so updating dChokeUpdate on a copy leaves
''' the original unchanged.
''' </summary>
<Guid("ED0A276D-67E8-4AF8-8805-977D94271BDF")> _
Public Structure TypeThrottleTrade
    Public sBroker As String            ' broker ID if AlarmThrottle !=Nothing
    Public sAccount As String           ' account LongID if AlarmThrottle != Nothing
    Public oSymbol As tSymbol           ' throttle symbol
    Public nPeriodicity As enuPeriodicity    ' throttle periodicity
    Public nCompression As Short        ' throttle compression
    Public sThrottleID As String        ' throttle ID (alarm instance ID if AlarmThrottle!=nothing)
    Public nQuantity As Integer         ' entry quantity
    Public dLastPrice As Double       ' if more than one throttle occurrence (depending on the throttle function) the last
    ' one may need to be seen only as an update for the final
    ' result (i.e. if we conditionally sell if volume>20% ADV on the day
    ' and the day before.
    ' 
    Public bLong As Boolean             ' turn on to indicate that the trade involves
    ' a long position. If the trade is code traded, when
    ' bLong is True, the system will accept making an entry 
    ' trade &  when it is False the system will be ready for
    ' exit it.
    Public dChokeStop As Double
    Public dChokeUpdate As Date        ' last time the choke returned we performed an order.
    ''' <summary>
    ''' dFundsNeeded and dMargin are Double, unlike the Single amounts in TypeBrokerHistoryRecord.
    ''' </summary>
    Public dFundsNeeded As Double
    Public dMargin As Double
    Public bTrade As Boolean              ' if the alarm is meant to execute the order
    Public sTradePlan As String           ' the name of the trade plan used to execute the signal
    Public bOption As Boolean
End Structure
