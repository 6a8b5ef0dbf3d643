' Declares one order within a trade plan: its binary round-trip, cloning, comparison, and
' validation against its step and condition position. It also covers option contract lookup and a
' summary text that depends on whether the plan is in a trade. Its properties hold the order
' settings, stop and limit offsets, option selection, timing, and submission and fill status.
' Because BinaryWriter and BinaryReader are sequential, ToBinary and FromBinary must handle fields
' in the same order for saved orders to load.
Imports System.Runtime.InteropServices

''' <exclude />
<Guid("E446D2A2-9B57-486F-9FCC-C26572982D13")> _
Public Interface ITradePlanOrder
    Sub ToBinary(ByVal oWriter As IO.BinaryWriter)
    Sub FromBinary(ByVal oReader As IO.BinaryReader)
    Function OrderSummary(ByVal bInTrade As Boolean, ByVal fInitialQuantity As Single, ByVal oDP As CNSDPBase, ByVal nRec As Integer, ByVal bShortHand As Boolean) As String
    Function OrderSymbol(ByVal nRec As Integer, ByVal oDP As CNSDPBase) As String
    Function Clone() As ITradePlanOrder
    ''' <summary>
    ''' CompareTo takes another order and returns an Integer ordering result, matching the CompareTo
    ''' style of ITradeStep and ITradePlanTemplate.
    ''' </summary>
    Function CompareTo(ByVal oTPOrder As ITradePlanOrder) As Integer
    Sub CopyOrderDetails(ByVal oTradePlanOrder As ITradePlanOrder)
    ''' <summary>
    ''' The order receives its own step and condition indexes along with the total step count, so
    ''' its rules can depend on where it sits in the plan; failure text comes back through sError.
    ''' </summary>
    Function ValidateOrder(ByVal nCurrentStep As Integer, ByVal nCurrentCondition As Integer, ByVal nTotalSteps As Integer, ByRef sError As String) As Boolean
    Function GetOptionContract(ByVal oDP As CNSDPBase, ByVal nRec As Integer) As IOption

    Property LegID() As Integer
    Property OrderClass() As IOrder.enuOrderClass
    Property OrderSubmitted() As Boolean
    Property OrderFilled() As Boolean
    Property OrderError() As Boolean
    Property OrderNumber() As String
    Property OrderToken() As String
    Property OrderEvent() As IOrder.enuOrderEvent
    Property OrderAction() As IOrder.enuOrderAction
    Property OrderType() As IOrder.enuOrderType
    Property OrderRoute() As String
    Property OrderTIF() As IOrder.enuTimeInForce
    Property Quantity() As Single
    Property QuantityPercent() As Single
    ''' <summary>
    ''' Option choice is described by roll, expiration, in-the-money flag, money offset and offset
    ''' amount, and weekly options, while OptionContract holds a concrete IOption.
    ''' </summary>
    Property OptionRoll() As Integer
    Property OptionExpiration() As Integer
    Property OptionITM() As Boolean
    Property OptionOffset() As IOptionable.enuMoneyOffset
    Property OptionOffsetAmount() As Single
    Property UseWeeklyOptions() As Boolean
    Property OptionContract() As IOption
    Property StopOffsetDirection() As IOrder.enuOffsetDirection
    Property StopOffsetUnit() As IOrder.enuOffsetUnit
    Property LimitOffsetDirection() As IOrder.enuOffsetDirection
    Property LimitOffsetUnit() As IOrder.enuOffsetUnit
    ''' <summary>
    ''' Each offset is a bare Double whose direction and unit sit in separate enum properties, so
    ''' the number only has meaning together with them.
    ''' </summary>
    Property StopOffset() As Double
    Property LimitOffset() As Double
    Property ATRPeriods() As Integer
    Property DateSubmitted() As Date
    Property DateExecuted() As Date
    Property SubmittedPrice() As Double
    Property SubmittedStopPrice() As Double
    Property ExecutedPrice() As Double
    Property TimeLimit() As Integer
    Property Adjusting() As Boolean
    Property AdjustedOffset() As Double
    Property TriggerAtTime() As Boolean
    Property AllorNone() As Boolean
    Property TriggerTime() As Date
    Property StopTriggered() As Boolean
    Property ContractKey() As String
    Property PositionKey() As String
End Interface
