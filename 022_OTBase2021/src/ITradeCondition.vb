' Declares one condition of a trade plan step. It is a virtual test (stop, indicator, system or
' VBA rule), a set of orders, or both, as ConditionType and VirtualType select. Tests run against
' a data provider and indicator library and report results through ByRef parameters. FromBinary
' and Clone both rebuild from a SortedList of stops and an IOTUtility, so the caller must supply
' those. Orders are reached by number, token or leg, or as whole lists.
Imports System.Runtime.InteropServices
Imports OTBase2021.ITradePlan
Imports System.IO
Imports OTBase2021.IOrder
Imports System.Collections.Generic

<Guid("F184D9D4-431F-45FD-BD8D-4CD93DC28AAB")> Public Interface ITradeCondition

	''' <summary>
	''' enuBoth is 3, which equals enuVirtual (1) Or enuOrder (2). A bitwise And with either single
	''' value is therefore nonzero for enuBoth too.
	''' </summary>
	<Guid("8FA9C705-C621-4F33-973E-21C7325E67FC")> Enum enuConditionType
		enuUndefined = 0
		enuVirtual = 1
		enuOrder = 2
		enuBoth = 3
	End Enum
	''' <summary>
	''' An uninitialized field of this enum holds 0, which is enuStop, not enuNone (-1). Any "no
	''' virtual type" value therefore has to be set explicitly.
	''' </summary>
	<Guid("0B72A4AA-6EF8-4F1B-9461-DFD678EC10A5")> Enum enuVirtualType
		enuNone = -1
		enuStop = 0
		enuIndicator = 1
		enuSystem = 2
		enuVBA = 3
	End Enum

	Property ConditionType() As enuConditionType
	Property VirtualType() As enuVirtualType
	Property ConditionMet() As Boolean
	Property Satisfied() As Boolean
	Property DateSatisfied() As Date
	Property DateModified() As Date
	Property PriorDateModified() As Date
	Property Adjusting() As Boolean
	Property AdjustedOffset() As Double
	Property ModifiedEntry() As Double
	Property PriorModifiedEntry() As Double

	Property [Stop]() As OTBase2021.CStopBase
	''' <summary>
	''' Sequential layout keeps the fields in declaration order when the structure is marshalled.
	''' nNumParams goes with the parallel arrays asParamNames and afParamValues, so index i of each
	''' names and values the same parameter.
	''' </summary>
	<StructLayoutAttribute(LayoutKind.Sequential), Guid("0CACC710-F0BF-48F1-B6A4-BFC07B3BA767")> Structure TypeStopInfo
		Dim sName As String
		Dim nNumParams As Integer
		Dim asParamNames() As String
           Dim afParamValues() As Single
		Dim nEntryCalcOption As OTBase2021.INSStops.enuEntryCalcOptions
		Dim bUseClosePrice As Boolean
		Dim nUnit As OTBase2021.enuPriceUnit
	End Structure
       ''' <summary>
       ''' StopInfo hands back a structure by value, so changing one field needs the whole structure
       ''' assigned back through the setter. Its arrays are still shared references.
       ''' </summary>
       Property StopInfo() As TypeStopInfo

       Property NextStep() As Integer
	Property VBARule() As String
	Property StopAlwaysActive() As Boolean		' For Group 2,3 stops...
	Property SimBasedTesting() As Boolean		' For Group 2,3 stops...
	Property TestStopDuringTradingSession() As Boolean		' For Group 1 stops.
	Property Saved() As Boolean
	''' <summary>
	''' FromBinary must read fields in exactly the order ToBinary writes them, or every later field
	''' in the stream is misread.
	''' </summary>
	Sub ToBinary(ByVal oWriter As BinaryWriter)
	Sub FromBinary(ByVal oReader As BinaryReader, ByVal colStops As SortedList, ByVal oOTUtility As OTBase2021.IOTUtility)

	Function Plot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oSystemPlot As CSystemPlotBase, ByVal oDisplaySettings As INSDisplaySettings, ByVal anLongScore() As Short, ByVal anShortScore() As Short, ByRef oStopPlotInfo As CStopPlotInfo) As Boolean
	Function Clone(ByVal colStops As SortedList, ByVal oOTUtility As OTBase2021.IOTUtility) As OTBase2021.ITradeCondition
	Function CompareTo(ByVal oTradeCondition As OTBase2021.ITradeCondition, ByVal bInvertVBAFormulae As Boolean) As Integer
	''' <summary>
	''' TestStop returns a Boolean and reports exit record, stop levels, active flag, threshold,
	''' exit code and direction through ByRef parameters. TestTickStop also takes dCurrentClose and
	''' returns nActiveBar instead of exit code and direction.
	''' </summary>
	Function TestStop(ByVal oDP As OTBase2021.CNSDPBase, ByVal oIndicators As OTBase2021.CIndicatorLibBase, ByVal bLong As Boolean, ByVal nEntryRec As Integer, ByVal dRecentOrderLevel As Double, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByVal aoPositions() As OTBase2021.CPositionInfo, ByRef nExitRec As Integer, ByRef dCurrrentStopLevel As Double, ByRef dNextStopLevel As Double, ByRef bActive As Boolean, ByRef fThreshold As Single, ByRef nExitCode As Integer, ByRef bDirection As Boolean) As Boolean
	Function TestTickStop(ByVal oDP As OTBase2021.CNSDPBase, ByVal oIndicators As OTBase2021.CIndicatorLibBase, ByVal bLong As Boolean, ByVal nEntryRec As Integer, ByVal dRecentOrderLevel As Double, ByVal dCurrentClose As Double, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByVal aoPositions() As OTBase2021.CPositionInfo, ByRef nExitRec As Integer, ByRef dCurrentStopLevel As Double, ByRef dNextStopLevel As Double, ByRef fThreshold As Single, ByRef bActive As Boolean, ByRef nActiveBar As Integer) As Boolean
	Function TestVBA(ByVal oDP As OTBase2021.CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal nMode As enuMode, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal nEntryRec As Integer, ByVal anLongScore() As Short, ByVal anShortScore() As Short, ByRef nExitRec As Integer) As Boolean
	''' <summary>
	''' The two TestVBA_Strategy overloads differ in shape. This one takes an entry record and gives
	''' one Boolean plus nExitRec. The next has neither record and returns a Boolean array.
	''' </summary>
	Function TestVBA_Strategy(ByVal sStrategyName As String, ByVal sBlockID As String, ByVal oDP As OTBase2021.CNSDPBase, ByVal oIndicators As OTBase2021.CIndicatorLibBase, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal nEntryRec As Integer, ByVal anLongScore() As Short, ByVal anShortScore() As Short, ByRef nExitRec As Integer) As Boolean
       Function TestVBA_Strategy(ByVal sStrategyName As String, ByVal sBlockID As String, ByVal oDP As OTBase2021.CNSDPBase, ByVal oIndicators As OTBase2021.CIndicatorLibBase, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal anLongScore() As Short, ByVal anShortScore() As Short) As Boolean()
	Function ConditionSummary() As String
	Function OrdersSummary(ByVal bInTrade As Boolean, ByVal fInitialQuantity As Single, ByVal oDP As OTBase2021.CNSDPBase, ByVal nRec As Integer, ByVal bShortHand As Boolean) As String

	Function ValidateCondition(ByVal nCurrentStep As Integer, ByVal nCurrentCondition As Integer, ByVal nTotalSteps As Integer, ByVal bCustom As Boolean, ByRef sError As String) As Boolean

	Sub RefreshStopInfo()
	Function NeedsCurrentData() As Boolean
	Function HasAdjustableOrders() As Boolean
	''' <summary>
	''' These lookups match the OrderNumber and OrderToken properties of ITradePlanOrder, and each
	''' has a matching remove method.
	''' </summary>
	Function OrderByNumber(ByVal sOrderNumber As String) As OTBase2021.ITradePlanOrder
	Function OrderByToken(ByVal sOrderNumber As String) As OTBase2021.ITradePlanOrder
	Sub RemoveOrderByNumber(ByVal sOrderNumber As String)
	Sub RemoveOrderByToken(ByVal sOrderToken As String)
	Function SubmittedOrders() As List(Of OTBase2021.ITradePlanOrder)
	Function ExecutedOrders() As List(Of OTBase2021.ITradePlanOrder)
	Function LegOrders(ByVal nLegID As Integer) As List(Of OTBase2021.ITradePlanOrder)
	Function Orders() As List(Of OTBase2021.ITradePlanOrder)
	Function OrdersCopy() As List(Of OTBase2021.ITradePlanOrder)
	Function OrdersCopyOpeningFirst() As List(Of OTBase2021.ITradePlanOrder)
	Function OrdersCopyClosingFirst() As List(Of OTBase2021.ITradePlanOrder)
	Function OrdersCopyLongFirst() As List(Of OTBase2021.ITradePlanOrder)
	Sub Clean()


	' Multi-Leg Order Properties...
	Property MultiLegOrder() As Boolean
	''' <summary>
	''' These hold the combined order's type, time in force, level, unit, offset direction and time
	''' limit at condition level, apart from each order's own settings.
	''' </summary>
	Property MultiLegOrderType() As enuOrderType
	Property MultiLegOrderTIF() As enuTimeInForce
	Property MultiLegOrderLevel() As Double
	Property MultiLegOrderLevelUnit() As enuOffsetUnit
	Property MultiLegOffsetDirection() As enuOffsetDirection
	Property MultiLegTimeLimit() As Integer

End Interface
