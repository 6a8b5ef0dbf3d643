' Declares one order within a trade plan condition. It holds the order's class, action, type,
' route, time in force, size, option selection, stop and limit offsets, and timing rules. It also
' tracks the order's submission and fill state with prices and dates. Orders serialize with
' ToBinary and FromBinary and copy with Clone or CopyOrderDetails.
Imports System.Runtime.InteropServices
Imports OTBase2021.IOrder
Imports System.IO

<Guid("33A104B9-019F-4543-97E7-E45578B78C7F")> Public Interface ITradePlanOrder

	Property LegID() As Integer
	Property OrderClass() As enuOrderClass
	Property OrderSubmitted() As Boolean
	Property OrderFilled() As Boolean
	Property OrderError() As Boolean
	''' <summary>
	''' An order carries two separate identifiers, which ITradeCondition searches through
	''' OrderByNumber and OrderByToken respectively.
	''' </summary>
	Property OrderNumber() As String
	Property OrderToken() As String
	Property OrderEvent() As OTBase2021.IOrder.enuOrderEvent
	Property OrderAction() As OTBase2021.IOrder.enuOrderAction
	Property OrderType() As OTBase2021.IOrder.enuOrderType
    Property OrderRoute() As String
    Property OrderTIF() As OTBase2021.IOrder.enuTimeInForce
	Property Quantity() As Single
	Property QuantityPercent() As Single
	Property OptionRoll() As Integer
	Property OptionExpiration() As Integer
	Property OptionITM() As Boolean
	Property OptionOffset() As OTBase2021.IOptionable.enuMoneyOffset
	Property OptionOffsetAmount() As Single
	Property UseWeeklyOptions() As Boolean
	Property OptionContract() As IOption         ' Plotted/temp contract for UI
	Property StopOffsetDirection() As enuOffsetDirection			' can be unspecified...
	Property StopOffsetUnit() As enuOffsetUnit				' can be unspecified...
	Property LimitOffsetDirection() As enuOffsetDirection
	Property LimitOffsetUnit() As enuOffsetUnit
	''' <summary>
	''' Each offset is read with its own pair: StopOffset with StopOffsetDirection and
	''' StopOffsetUnit, LimitOffset with the Limit pair.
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
	Property ContractKey() As String			' keys into Position's full contract collection
	Property PositionKey() As String			' keys into Position's full contract collection

	''' <summary>
	''' FromBinary must read fields in the order ToBinary writes them. Unlike the condition's
	''' version, it takes no stop list or IOTUtility.
	''' </summary>
	Sub ToBinary(ByVal oWriter As BinaryWriter)
	Sub FromBinary(ByVal oReader As BinaryReader)

	Function OrderSummary(ByVal bInTrade As Boolean, ByVal fInitialQuantity As Single, ByVal oDP As OTBase2021.CNSDPBase, ByVal nRec As Integer, ByVal bShortHand As Boolean) As String
	Function OrderSymbol(ByVal nRec As Integer, ByVal oDP As OTBase2021.CNSDPBase) As String

	Function Clone() As OTBase2021.ITradePlanOrder
    Function CompareTo(ByVal oTPOrder As OTBase2021.ITradePlanOrder) As Integer
	Sub CopyOrderDetails(ByVal oTradePlanOrder As OTBase2021.ITradePlanOrder)
	Function ValidateOrder(ByVal nCurrentStep As Integer, ByVal nCurrentCondition As Integer, ByVal nTotalSteps As Integer, ByRef sError As String) As Boolean

	''' <summary>
	''' This takes oDP and nRec and returns an IOption, whereas OptionContract is a stored property.
	''' </summary>
	Function GetOptionContract(ByVal oDP As CNSDPBase, ByVal nRec As Integer) As IOption

End Interface
