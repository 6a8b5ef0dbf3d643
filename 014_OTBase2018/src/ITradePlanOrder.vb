' Declares one order inside a trade plan condition: its serialized form, summary text, cloning and
' comparison, validation at a step and condition position, and the option contract it resolves to
' for a record. Its properties cover identity (number, token, leg), lifecycle flags and dates,
' order parameters, stop and limit offsets with direction and unit, option selection rules, and
' time triggers.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.IO

<Guid("E0DBD7DA-2295-424D-B69C-76222DFBE27D")> _
Public Interface ITradePlanOrder

#Region "Functions - Public"

    Sub ToBinary(ByVal oWriter As BinaryWriter)
    ''' <summary>
    ''' Unlike ITradeCondition.FromBinary, this method needs only the reader, with no stops list or
    ''' utility object, and it must read in the same order ToBinary writes.
    ''' </summary>
    Sub FromBinary(ByVal oReader As BinaryReader)
    Function OrderSummary(ByVal bInTrade As Boolean, ByVal fInitialQuantity As Single, ByVal oDP As CNSDPBase, ByVal nRec As Integer, ByVal bShortHand As Boolean) As String
    Function OrderSymbol(ByVal nRec As Integer, ByVal oDP As CNSDPBase) As String
    ''' <summary>
    ''' Clone returns a new order, while CopyOrderDetails fills the current one from another.
    ''' </summary>
    Function Clone() As ITradePlanOrder
    Function CompareTo(ByVal oTPOrder As ITradePlanOrder) As Integer
    Sub CopyOrderDetails(ByVal oTradePlanOrder As ITradePlanOrder)
    ''' <summary>
    ''' Failure text comes back through sError, and the step and condition arguments place the order
    ''' within the plan.
    ''' </summary>
    Function ValidateOrder(ByVal nCurrentStep As Integer, ByVal nCurrentCondition As Integer, ByVal nTotalSteps As Integer, ByRef sError As String) As Boolean
    Function GetOptionContract(ByVal oDP As CNSDPBase, ByVal nRec As Integer) As IOption

#End Region

#Region "Properties - Public"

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
    Property OptionRoll() As Integer
    Property OptionExpiration() As Integer
    Property OptionITM() As Boolean
    Property OptionOffset() As IOptionable.enuMoneyOffset
    Property OptionOffsetAmount As Single
    Property UseWeeklyOptions As Boolean
    Property OptionContract() As IOption
    ''' <summary>
    ''' Stop and limit offsets are each described by three properties: a direction, a unit and a
    ''' Double amount.
    ''' </summary>
    Property StopOffsetDirection() As IOrder.enuOffsetDirection
    Property StopOffsetUnit() As IOrder.enuOffsetUnit
    Property LimitOffsetDirection() As IOrder.enuOffsetDirection
    Property LimitOffsetUnit() As IOrder.enuOffsetUnit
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
    ''' <summary>
    ''' TriggerAtTime is paired with TriggerTime as a Date.
    ''' </summary>
    Property TriggerAtTime() As Boolean
    Property AllorNone() As Boolean
    Property TriggerTime() As Date
    Property StopTriggered() As Boolean
    Property ContractKey() As String
    Property PositionKey() As String

#End Region

End Interface
