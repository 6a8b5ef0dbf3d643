' Declares one order inside a trade plan condition: reading and writing it as binary, summary
' text, cloning and comparison, validation at its step and condition position, and the broker,
' option, stop-offset and state properties kept for it. Its ToBinary and FromBinary take only the
' stream, unlike the condition and template readers, which need outside context. OrderNumber and
' OrderToken are the two string keys that ITradeCondition lookups take.
Imports System.Runtime.InteropServices

<Guid("48E46C99-1025-44E7-ABFF-3B3AB8D03811")>
Public Interface ITradePlanOrder

    Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
    Sub FromBinary(ByVal oReader As System.IO.BinaryReader)
    ''' <summary>
    ''' The summary takes trade state, initial quantity and a record, so the same order can be
    ''' described differently at different points.
    ''' </summary>
    Function OrderSummary(ByVal bInTrade As Boolean, ByVal fInitialQuantity As Single, ByVal oDP As CNSDPBase, ByVal nRec As Integer, ByVal bShortHand As Boolean) As String
    Function OrderSymbol(ByVal nRec As Integer, ByVal oDP As CNSDPBase) As String
    ''' <summary>
    ''' Clone returns a new order, while CopyOrderDetails takes another order as its source, so the
    ''' two suit different needs.
    ''' </summary>
    Function Clone() As ITradePlanOrder
    Function CompareTo(ByVal oTPOrder As ITradePlanOrder) As Integer
    Sub CopyOrderDetails(ByVal oTradePlanOrder As ITradePlanOrder)
    ''' <summary>
    ''' Validation uses the same step, condition and total-steps arguments as
    ''' ITradeCondition.ValidateCondition, without its bCustom flag.
    ''' </summary>
    Function ValidateOrder(ByVal nCurrentStep As Integer, ByVal nCurrentCondition As Integer, _
                               ByVal nTotalSteps As Integer, ByRef sError As String) As Boolean

    'multi-leg order properties
    Function GetOptionContract(ByVal oDP As CNSDPBase, ByVal nRec As Integer) As IOption
    Property LegID() As Integer
    Property OrderClass() As IOrder.enuOrderClass
    Property OrderSubmitted() As Boolean
    Property OrderFilled() As Boolean
    Property OrderError() As Boolean

    'broker properties
    Property OrderNumber() As String
    Property OrderToken() As String
    Property OrderEvent() As IOrder.enuOrderEvent
    Property OrderAction() As IOrder.enuOrderAction
    Property OrderType() As IOrder.enuOrderType
    Property OrderRoute() As String
    Property OrderTIF() As IOrder.enuTimeInForce
    ''' <summary>
    ''' Quantity and QuantityPercent are both Single, so a quantity can be given as an amount or as
    ''' a percentage.
    ''' </summary>
    Property Quantity() As Single
    Property QuantityPercent() As Single


    'options properties
    'Which contract will we be rolling
    Property OptionRoll() As Integer
    Property OptionExpiration() As Integer
    Property OptionITM() As Boolean
    Property OptionOffset() As IOptionable.enuMoneyOffset
    Property OptionOffsetAmount() As Single
    Property UseWeeklyOptions() As Boolean
    Property OptionContract() As IOption

    'stop orders properties
    Property StopOffsetDirection() As IOrder.enuOffsetDirection
    ''' <summary>
    ''' Stop and limit offsets each have their own direction, unit and Double amount; ATRPeriods
    ''' sits beside them.
    ''' </summary>
    Property StopOffsetUnit() As IOrder.enuOffsetUnit
    Property LimitOffsetDirection() As IOrder.enuOffsetDirection
    Property LimitOffsetUnit() As IOrder.enuOffsetUnit
    Property StopOffset() As Double
    Property LimitOffset() As Double
    Property ATRPeriods() As Integer
    'properties of state
    Property DateSubmitted() As Date
    ''' <summary>
    ''' The submission and execution prices are kept as Doubles next to their dates.
    ''' </summary>
    Property DateExecuted() As Date
    Property SubmittedPrice() As Double
    Property SubmittedStopPrice() As Double
    Property ExecutedPrice() As Double
    Property TimeLimit() As Integer
    Property Adjusting() As Boolean
    Property AdjustedOffset() As Double
    ''' <summary>
    ''' TriggerAtTime is a Boolean that goes with the TriggerTime date.
    ''' </summary>
    Property TriggerAtTime() As Boolean
    Property AllorNone() As Boolean
    Property TriggerTime() As Date
    Property StopTriggered() As Boolean
    Property ContractKey() As String

    'Position Key - used for options
    Property PositionKey() As String

End Interface
