' Contract for one condition inside a trade plan step: it can be virtual (a stop, indicator,
' system or VBA rule), order-based, or both, and it holds a list of trade-plan orders. Conditions
' persist through ToBinary and FromBinary and duplicate through Clone. FromBinary and Clone both
' need the shared SortedList of stops and an IOTUtility, so the caller must have these ready
' first. The test methods take the data provider and indicator library and report exits through
' ByRef parameters.
Imports System.Runtime.InteropServices

<Guid("85E4ED9B-C3BC-4C24-8850-B66BB020A19E")> _
Public Interface ITradeCondition

    <Guid("C4357FA4-E99C-4B47-8F0B-8EBD530B2FEF")> _
    Structure TypeStopInfo
        Public sName As String
        Public nNumParams As Integer
        Public asParamNames() As String
        Public afParamValues() As Single
        Public nEntryCalcOption As INSStops.enuEntryCalcOptions
        Public bUseClosePrice As Boolean
        Public nUnit As enuPriceUnit
    End Structure

    <Guid("FD42138B-7DB7-49B3-938B-0C2A00DFB1C6")> _
    Enum enuConditionType
        enuUndefined = 0
        enuVirtual = 1
        enuOrder = 2
        enuBoth = 3
    End Enum

    <Guid("F2531356-F98F-4DAB-B4E0-31F14586C5FB")> _
    Enum enuVirtualType
        enuNone = -1
        enuStop = 0
        enuIndicator = 1
        enuSystem = 2
        enuVBA = 3
    End Enum

    Sub ToBinary(ByVal oWriter As IO.BinaryWriter)
    ''' <summary>
    ''' Reading takes the same stop collection and utility that Clone takes, alongside the reader.
    ''' </summary>
    Sub FromBinary(ByVal oReader As IO.BinaryReader, ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility)
    Function Plot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oSystemPlot As CSystemPlotBase, ByVal oDisplaySettings As INSDisplaySettings, ByVal anLongScore() As Short, ByVal anShortScore() As Short, ByRef oStopPlotInfo As CStopPlotInfo) As Boolean
    Function Clone(ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility) As ITradeCondition
    Function CompareTo(ByVal oTradeCondition As ITradeCondition, ByVal bInvertVBAFormulae As Boolean) As Integer
    ''' <summary>
    ''' Returns Boolean, and through ByRef can set the exit record, current and next stop levels,
    ''' the active flag, threshold, exit code and direction in the caller's variables.
    ''' </summary>
    Function TestStop(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal bLong As Boolean, ByVal nEntryRec As Integer, ByVal dRecentOrderLevel As Double, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByVal aoPositions() As CPositionInfo, ByRef nExitRec As Integer, ByRef dCurrrentStopLevel As Double, ByRef dNextStopLevel As Double, ByRef bActive As Boolean, ByRef fThreshold As Single, ByRef nExitCode As Integer, ByRef bDirection As Boolean) As Boolean
    ''' <summary>
    ''' The tick variant adds dCurrentClose and returns nActiveBar instead of exit code and
    ''' direction. fThreshold and bActive are in the opposite order from TestStop, so positional
    ''' callers must follow each signature exactly.
    ''' </summary>
    Function TestTickStop(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal bLong As Boolean, ByVal nEntryRec As Integer, ByVal dRecentOrderLevel As Double, ByVal dCurrentClose As Double, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByVal aoPositions() As CPositionInfo, ByRef nExitRec As Integer, ByRef dCurrentStopLevel As Double, ByRef dNextStopLevel As Double, ByRef fThreshold As Single, ByRef bActive As Boolean, ByRef nActiveBar As Integer) As Boolean
    Function TestVBA(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal nMode As enuMode, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal nEntryRec As Integer, ByVal anLongScore() As Short, ByVal anShortScore() As Short, ByRef nExitRec As Integer) As Boolean
    ''' <summary>
    ''' With nEntryRec this overload returns one Boolean and passes back the exit record; the
    ''' overload below drops both and returns a Boolean array instead.
    ''' </summary>
    Function TestVBA_Strategy(ByVal sStrategyName As String, ByVal sBlockID As String, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal nEntryRec As Integer, ByVal anLongScore() As Short, ByVal anShortScore() As Short, ByRef nExitRec As Integer) As Boolean
    Function TestVBA_Strategy(ByVal sStrategyName As String, ByVal sBlockID As String, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal anLongScore() As Short, ByVal anShortScore() As Short) As Boolean()
    Function ConditionSummary() As String
    Function OrdersSummary(ByVal bInTrade As Boolean, ByVal fInitialQuantity As Single, ByVal oDP As CNSDPBase, ByVal nRec As Integer, ByVal bShortHand As Boolean) As String
    ''' <summary>
    ''' Takes the condition's place in the plan (step, condition, total steps) and a custom flag,
    ''' and passes error text back through sError.
    ''' </summary>
    Function ValidateCondition(ByVal nCurrentStep As Integer, ByVal nCurrentCondition As Integer, ByVal nTotalSteps As Integer, ByVal bCustom As Boolean, ByRef sError As String) As Boolean
    Sub RefreshStopInfo()
    Function NeedsCurrentData() As Boolean
    Function HasAdjustableOrders() As Boolean
    ''' <summary>
    ''' Orders can be found or removed either by OrderNumber or by OrderToken; these are separate
    ''' keys.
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
    Function OrdersCopyOpeningFirst() As List(Of ITradePlanOrder)
    Function OrdersCopyClosingFirst() As List(Of ITradePlanOrder)
    Function OrdersCopyLongFirst() As List(Of ITradePlanOrder)
    Sub Clean()

    ''' <summary>
    ''' ConditionType and VirtualType are set separately, so a condition's virtual kind is kept
    ''' apart from whether it is virtual, order-based or both.
    ''' </summary>
    Property ConditionType As enuConditionType
    Property VirtualType As enuVirtualType
    Property ConditionMet As Boolean
    Property Satisfied As Boolean
    Property DateSatisfied As Date
    Property DateModified As Date
    ''' <summary>
    ''' The Prior properties keep the previous DateModified and ModifiedEntry beside the current
    ''' ones.
    ''' </summary>
    Property PriorDateModified As Date
    Property Adjusting As Boolean
    Property AdjustedOffset As Double
    Property ModifiedEntry As Double
    Property PriorModifiedEntry As Double
    Property [Stop] As CStopBase
    Property StopInfo As TypeStopInfo
    Property NextStep As Integer
    Property VBARule As String
    Property StopAlwaysActive As Boolean
    Property SimBasedTesting As Boolean
    Property TestStopDuringTradingSession As Boolean
    Property Saved As Boolean
    ''' <summary>
    ''' The MultiLeg properties describe one combined order across legs: its type, time-in-force,
    ''' level with unit and offset direction, and a time limit.
    ''' </summary>
    Property MultiLegOrder As Boolean
    Property MultiLegOrderType As IOrder.enuOrderType
    Property MultiLegOrderTIF As IOrder.enuTimeInForce
    Property MultiLegOrderLevel As Double
    Property MultiLegOrderLevelUnit As IOrder.enuOffsetUnit
    Property MultiLegOffsetDirection As IOrder.enuOffsetDirection
    Property MultiLegTimeLimit As Integer
End Interface
