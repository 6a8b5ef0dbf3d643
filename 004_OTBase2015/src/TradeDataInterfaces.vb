' Declares the COM-visible contract for a trade condition. A condition is virtual, order-based or
' both, and a virtual condition is a stop, indicator, system or VBA rule. Reading a condition from
' binary or cloning it needs the stop collection and an IOTUtility. Test functions evaluate stops,
' tick stops and VBA rules against a data object and return results through ByRef arguments. The
' condition also owns ITradePlanOrder objects, found by number or by token.
#If COMPILED Then
	Imports OTInterfaces2015
#End If

Imports System
Imports System.IO
Imports System.Runtime.InteropServices

''' <EXCLUDE />
<Guid("3857FEC7-AD55-4005-A5BB-66EF03E6E303")> _
Public Interface ITradeCondition
	''' <summary>
	''' asParamNames and afParamValues are parallel arrays, and nNumParams gives their count.
	''' </summary>
	<Guid("DAFDC6DD-427B-4E72-8076-8BFF2AFA5D2C")> _
	Structure TypeStopInfo
		Public sName As String
		Public nNumParams As Integer
		Public asParamNames As String()
		Public afParamValues As Single()
		Public nEntryCalcOption As INSStops.enuEntryCalcOptions
		Public bUseClosePrice As Boolean
		Public nUnit As enuPriceUnit
	End Structure

	<Guid("8A4B7401-4541-4F5A-B193-2708B6179D55")> _
	Enum enuConditionType As Integer
		enuUndefined = 0
		enuVirtual = 1
		enuOrder = 2
		enuBoth = 3
	End Enum

	<Guid("D479F54E-D8ED-4B8A-97DB-555CF8D498C0")> _
	Enum enuVirtualType As Integer
		''' <summary>
		''' enuNone is -1, outside the 0-to-3 range of the other members.
		''' </summary>
		enuNone = -1
		enuStop = 0
		enuIndicator = 1
		enuSystem = 2
		enuVBA = 3
	End Enum

	Sub ToBinary(ByVal oWriter As BinaryWriter)
	''' <summary>
	''' Unlike ToBinary, reading needs the stop collection and an IOTUtility, the same pair Clone
	''' takes.
	''' </summary>
	Sub FromBinary(ByVal oReader As BinaryReader, ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility)
	Sub Plot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oSystemPlot As CSystemPlotBase, ByVal oDisplaySettings As INSDisplaySettings, ByVal anLongScore As Short(), ByVal anShortScore As Short())
	Function Clone(ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility) As ITradeCondition
	''' <summary>
	''' This CompareTo is declared by ITradeCondition itself, which does not inherit IComparable.
	''' The extra bInvertVBAFormulae flag changes how two conditions are compared.
	''' </summary>
	Function CompareTo(ByVal oTradeCondition As ITradeCondition, ByVal bInvertVBAFormulae As Boolean) As Integer

	''' <summary>
	''' Returns a Boolean and reports through ByRef arguments the exit record, the current and next
	''' stop levels, an active flag, a threshold, an exit code and a direction.
	''' </summary>
	Function TestStop(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal bLong As Boolean, ByVal nEntryRec As Integer, ByVal dRecentOrderLevel As Double, ByVal anLongAdvisor As Short(), ByVal anShortAdvisor As Short(), ByVal aoPositions As CPositionInfo(), ByRef nExitRec As Integer, ByRef dCurrrentStopLevel As Double, ByRef dNextStopLevel As Double, ByRef bActive As Boolean, ByRef fThreshold As Single, ByRef nExitCode As Integer, ByRef bDirection As Boolean) As Boolean
	''' <summary>
	''' Adds dCurrentClose and reports nActiveBar instead of an exit code and direction. Here
	''' fThreshold comes before bActive, which is the reverse of TestStop's order.
	''' </summary>
	Function TestTickStop(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal bLong As Boolean, ByVal nEntryRec As Integer, ByVal dRecentOrderLevel As Double, ByVal dCurrentClose As Double, ByVal anLongAdvisor As Short(), ByVal anShortAdvisor As Short(), ByVal aoPositions As CPositionInfo(), ByRef nExitRec As Integer, ByRef dCurrentStopLevel As Double, ByRef dNextStopLevel As Double, ByRef fThreshold As Single, ByRef bActive As Boolean, ByRef nActiveBar As Integer) As Boolean
	Function TestVBA(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal nMode As enuMode, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal nEntryRec As Integer, ByVal anLongScore As Short(), ByVal anShortScore As Short(), ByRef nExitRec As Integer) As Boolean
	Function TestVBA_Strategy(ByVal sStrategyName As String, ByVal sBlockID As String, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal nEntryRec As Integer, ByVal anLongScore As Short(), ByVal anShortScore As Short(), ByRef nExitRec As Integer) As Boolean
	''' <summary>
	''' This overload takes no entry record and returns a Boolean array, whereas the one above
	''' returns a single Boolean and an exit record.
	''' </summary>
	Function TestVBA_Strategy(ByVal sStrategyName As String, ByVal sBlockID As String, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal anLongScore As Short(), ByVal anShortScore As Short()) As Boolean()

	Function ConditionSummary() As String
	Function OrdersSummary(ByVal bInTrade As Boolean, ByVal fInitialQuantity As Single, ByVal oDP As CNSDPBase, ByVal nRec As Integer, ByVal bShortHand As Boolean) As String
	''' <summary>
	''' Returns a Boolean, and any message comes back through the ByRef sError argument.
	''' </summary>
	Function ValidateCondition(ByVal nCurrentStep As Integer, ByVal nCurrentCondition As Integer, ByVal nTotalSteps As Integer, ByVal bCustom As Boolean, ByRef sError As String) As Boolean

	Sub RefreshStopInfo()
	Function NeedsCurrentData() As Boolean
	Function HasAdjustableOrders() As Boolean

	''' <summary>
	''' Orders can be found and removed either by order number or by token.
	''' </summary>
	Function OrderByNumber(ByVal sOrderNumber As String) As ITradePlanOrder
	Function OrderByToken(ByVal sOrderNumber As String) As ITradePlanOrder
	Sub RemoveOrderByNumber(ByVal sOrderNumber As String)
	Sub RemoveOrderByToken(ByVal sOrderToken As String)
	Function SubmittedOrders() As List(Of ITradePlanOrder)
	Function ExecutedOrders() As List(Of ITradePlanOrder)
	Function LegOrders(ByVal nLegID As Integer) As List(Of ITradePlanOrder)
	Function Orders() As List(Of ITradePlanOrder)
	Function OrdersCopy() As List(Of ITradePlanOrder)
	Sub Clean()

	Property ConditionType() As enuConditionType
	Property VirtualType() As enuVirtualType
	''' <summary>
	''' ConditionMet and Satisfied are separate flags, and DateSatisfied is stored beside them.
	''' </summary>
	Property ConditionMet() As Boolean
	Property Satisfied() As Boolean
	Property DateSatisfied() As Date
	''' <summary>
	''' DateModified and ModifiedEntry each keep a Prior counterpart.
	''' </summary>
	Property DateModified() As Date
	Property PriorDateModified() As Date
	Property Adjusting() As Boolean
	Property AdjustedOffset() As Double
	Property ModifiedEntry() As Double
	Property PriorModifiedEntry() As Double
	''' <summary>
	''' Stop is a Visual Basic keyword, so the property name is bracketed.
	''' </summary>
	Property [Stop]() As CStopBase
	''' <summary>
	''' TypeStopInfo is a Structure, so reading this property returns a copy. Changing a field of
	''' the result does not change the stored value; the whole structure must be assigned back.
	''' </summary>
	Property StopInfo() As TypeStopInfo
	Property NextStep() As Integer
	Property VBARule() As String
	Property StopAlwaysActive() As Boolean
	Property SimBasedTesting() As Boolean
	Property TestStopDuringTradingSession() As Boolean
	Property Saved() As Boolean
End Interface

