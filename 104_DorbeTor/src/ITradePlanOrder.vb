Imports System.Runtime.InteropServices

''' <summary>
''' Changing this Guid cuts off COM clients bound to the interface.
''' </summary>
<Guid("70E56C7B-6758-4A2E-907A-973B69A01DC8")> _
Public Interface ITradePlanOrder
    ''' <summary>
    ''' FromBinary must read back exactly what ToBinary writes, in the same order and types.
    ''' BinaryReader cannot detect a skipped or reordered field.
    ''' </summary>
    Sub ToBinary(ByVal oWriter As IO.BinaryWriter)
    Sub FromBinary(ByVal oReader As System.IO.BinaryReader)
    Function OrderSummary(ByVal bInTrade As Boolean, ByVal fInitialQuantity As Single, ByVal oDP As CNSDPBase, ByVal nRec As Integer, ByVal bShortHand As Boolean) As String
    Function OrderSymbol(ByVal nRec As Integer, ByVal oDP As CNSDPBase) As String
    Function Clone() As ITradePlanOrder
    Function CompareTo(ByVal oTPOrder As ITradePlanOrder) As Integer
    Sub CopyOrderDetails(ByVal oTradePlanOrder As ITradePlanOrder)
    Function ValidateOrder(ByVal nCurrentStep As Integer, ByVal nCurrentCondition As Integer, ByVal nTotalSteps As Integer, ByRef sError As String) As Boolean
    Function GetOptionContract(ByVal oDP As CNSDPBase, ByVal nRec As Integer) As IOption


#Region "Trade Plan Order Properties"
    Property LegID As Integer
    Property OrderClass As IOrder.enuOrderClass
    Property OrderSubmitted As Boolean
    Property OrderFilled As Boolean
    Property OrderError As Boolean
    ''' <summary>
    ''' ITradeCondition can find and remove orders by either OrderNumber or OrderToken, so each of
    ''' these strings is used as a lookup key.
    ''' </summary>
    Property OrderNumber As String
    Property OrderToken As String
    Property OrderEvent As IOrder.enuOrderEvent
    Property OrderAction As IOrder.enuOrderAction
    Property OrderType As IOrder.enuOrderType
    Property OrderRoute As String

    Property OrderTIF As IOrder.enuTimeInForce
    Property Quantity As Single
    Property QuantityPercent As Single
    Property OptionRoll As Integer
    Property OptionExpiration As Integer
    Property OptionITM As Boolean
    Property OptionOffset As IOptionable.enuMoneyOffset
    Property OptionOffsetAmount As Single
    Property UseWeeklyOptions As Boolean
    Property OptionContract As IOption
    Property StopOffsetDirection As IOrder.enuOffsetDirection
    Property StopOffsetUnit As IOrder.enuOffsetUnit
    Property LimitOffsetDirection As IOrder.enuOffsetDirection
    Property LimitOffsetUnit As IOrder.enuOffsetUnit
    Property StopOffset As Double
    Property LimitOffset As Double
    Property ATRPeriods As Integer
    Property DateSubmitted As Date ' cached date and time order was submitted to the order processor
    Property DateExecuted As Date ' cached date and time order was executed (fulled) by the order processor
    Property SubmittedPrice As Double ' cached price the order was calculated at when submitted for execution
    Property SubmittedStopPrice As Double ' cached stop price the order was calculated at when submitted for execution
    Property ExecutedPrice As Double ' cached price the order was executed/filled at.
    Property TimeLimit As Integer ' number of trading days an order has expire and is canceled
    Property Adjusting As Boolean ' Whether the order is currently being modified from the UI.
    Property AdjustedOffset As Double ' The offset to move the order by if the order is adjusting.

    Property TriggerAtTime() As Boolean
    Property AllorNone() As Boolean
    Property TriggerTime() As Date
    Property StopTriggered() As Boolean

    Property ContractKey() As String ' used to load an order from history
    Property PositionKey() As String ' used to subclass position for uniqueness
#End Region

End Interface
