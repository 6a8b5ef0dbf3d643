' Declares one condition inside a trade plan, which is either a virtual test (stop, indicator,
' system or VBA rule) or a set of orders, as enuConditionType records. A condition serializes
' through BinaryWriter and BinaryReader and plots onto chart objects. It tests stops on bar and
' tick data, evaluates VBA rules, and manages the orders it holds through lookups by number and by
' token. FromBinary and Clone both take a SortedList of stops and an IOTUtility, so callers must
' have those ready before restoring or copying a condition.
Option Strict On
Option Explicit On
Imports System.Runtime.InteropServices
Imports System.IO

''' <summary>
''' Public interface for accessing trade condition information
''' </summary>
<Guid("4A3CAAB3-0BD8-489F-BC09-63AAD8058232")> _
Public Interface ITradeCondition


#Region "Methods - Public"

    ''' <summary>
    ''' ToBinary and FromBinary must write and read fields in the same order; otherwise a
    ''' BinaryReader round trip will misalign every field that follows.
    ''' </summary>
    Sub ToBinary(ByVal oWriter As BinaryWriter)
    Sub FromBinary(ByVal oReader As BinaryReader, ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility)
    Sub Plot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oSystemPlot As CSystemPlotBase, ByVal oDisplaySettings As INSDisplaySettings, ByVal anLongScore() As Short, ByVal anShortScore() As Short)
    ''' <summary>
    ''' Clone takes the same stops list and utility object as FromBinary, so a copy is built against
    ''' the caller's stop catalogue.
    ''' </summary>
    Function Clone(ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility) As ITradeCondition
    Function CompareTo(ByVal oTradeCondition As ITradeCondition, ByVal bInvertVBAFormulae As Boolean) As Integer
    ''' <summary>
    ''' The ByRef outputs report the exit record, the current and next stop levels, whether the stop
    ''' is active, its threshold, an exit code and a direction; the Boolean result is returned
    ''' separately.
    ''' </summary>
    Function TestStop(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal bLong As Boolean, ByVal nEntryRec As Integer, ByVal dRecentOrderLevel As Double, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByVal aoPositions() As CPositionInfo, ByRef nExitRec As Integer, ByRef dCurrrentStopLevel As Double, ByRef dNextStopLevel As Double, ByRef bActive As Boolean, ByRef fThreshold As Single, ByRef nExitCode As Integer, ByRef bDirection As Boolean) As Boolean
    ''' <summary>
    ''' This is the tick form of TestStop. It adds dCurrentClose and the nActiveBar output, but
    ''' fThreshold and bActive appear in the opposite order to TestStop, so positional callers must
    ''' not copy argument lists between the two.
    ''' </summary>
    Function TestTickStop(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal bLong As Boolean, ByVal nEntryRec As Integer, ByVal dRecentOrderLevel As Double, ByVal dCurrentClose As Double, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByVal aoPositions() As CPositionInfo, ByRef nExitRec As Integer, ByRef dCurrentStopLevel As Double, ByRef dNextStopLevel As Double, ByRef fThreshold As Single, ByRef bActive As Boolean, ByRef nActiveBar As Integer) As Boolean
    ''' <summary>
    ''' The condition is addressed by mode, step and condition index, evaluated from nEntryRec, and
    ''' nExitRec is written back ByRef.
    ''' </summary>
    Function TestVBA(ByVal oDP As CNSDPBase, _
                     ByVal oIndicators As CIndicatorLibBase, _
                     ByVal nMode As enuMode, _
                     ByVal nStep As Integer, _
                     ByVal nCondition As Integer, _
                     ByVal nEntryRec As Integer, _
                     ByVal anLongScore() As Short, _
                     ByVal anShortScore() As Short, _
                     ByRef nExitRec As Integer) As Boolean
    ''' <summary>
    ''' This overload evaluates from a single nEntryRec and returns one Boolean plus nExitRec.
    ''' </summary>
    Function TestVBA_Strategy(ByVal sStrategyName As String, ByVal sBlockID As String, ByVal oDP As CNSDPBase, _
                              ByVal oIndicators As CIndicatorLibBase, ByVal nStep As Integer, _
                              ByVal nCondition As Integer, ByVal nEntryRec As Integer, ByVal anLongScore() As Short, _
                              ByVal anShortScore() As Short, ByRef nExitRec As Integer) As Boolean
    ''' <summary>
    ''' This overload has no entry record or exit output and returns a Boolean array instead of a
    ''' single Boolean.
    ''' </summary>
    Function TestVBA_Strategy(ByVal sStrategyName As String, ByVal sBlockID As String, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, _
                              ByVal nStep As Integer, ByVal nCondition As Integer, ByVal anLongScore() As Short, _
                              ByVal anShortScore() As Short) As Boolean()
    Function ConditionSummary() As String
    Function OrdersSummary(ByVal bInTrade As Boolean, ByVal fInitialQuantity As Single, ByVal oDP As CNSDPBase, ByVal nRec As Integer, ByVal bShortHand As Boolean) As String
    ''' <summary>
    ''' Validation knows the condition's position (current step, current condition, total steps) and
    ''' whether it is custom, and it reports failure text through sError.
    ''' </summary>
    Function ValidateCondition(ByVal nCurrentStep As Integer, ByVal nCurrentCondition As Integer, ByVal nTotalSteps As Integer, ByVal bCustom As Boolean, ByRef sError As String) As Boolean
    Sub RefreshStopInfo()
    Function NeedsCurrentData() As Boolean
    Function HasAdjustableOrders() As Boolean
    ''' <summary>
    ''' Orders can be found or removed either by order number or by order token, so a caller must
    ''' use the matching pair of methods.
    ''' </summary>
    Function OrderByNumber(ByVal sOrderNumber As String) As ITradePlanOrder
    Function OrderByToken(ByVal sOrderNumber As String) As ITradePlanOrder
    Sub RemoveOrderByNumber(ByVal sOrderNumber As String)
    Sub RemoveOrderByToken(ByVal sOrderToken As String)
    ''' <summary>
    ''' Each list method returns a Generic.List of ITradePlanOrder, filtered by submitted, executed
    ''' or leg id.
    ''' </summary>
    Function SubmittedOrders() As Generic.List(Of ITradePlanOrder)
    Function ExecutedOrders() As Generic.List(Of ITradePlanOrder)
    Function LegOrders(ByVal nLegID As Integer) As Generic.List(Of ITradePlanOrder)
    Function Orders() As Generic.List(Of ITradePlanOrder)
    ''' <summary>
    ''' The OrdersCopy variants all return a Generic.List of ITradePlanOrder and take no arguments;
    ''' the suffix of each name states the ordering asked for.
    ''' </summary>
    Function OrdersCopy() As Generic.List(Of ITradePlanOrder)
    Function OrdersCopyOpeningFirst() As Generic.List(Of ITradePlanOrder)
    Function OrdersCopyClosingFirst() As Generic.List(Of ITradePlanOrder)
    Function OrdersCopyLongFirst() As Generic.List(Of ITradePlanOrder)
    Sub Clean()

#End Region

#Region "Properties - Public"

''' <summary>
''' Nested in the interface, so callers refer to it as ITradeCondition.TypeStopInfo. It holds a
''' stop's name, a parameter count with arrays of parameter names and Single values, an INSStops
''' entry-calculation option, a close-price flag and a price unit.
''' </summary>
<Guid("87692719-4E15-48CC-94F7-DCC4A3DD7973")> _
Structure TypeStopInfo
        Dim sName As String
        Dim nNumParams As Integer
        Dim asParamNames() As String
        Dim afParamValues() As Single
        Dim nEntryCalcOption As INSStops.enuEntryCalcOptions
        Dim bUseClosePrice As Boolean
        Dim nUnit As enuPriceUnit
    End Structure

    ''' <summary>
    ''' enuBoth = 3 equals enuVirtual Or enuOrder (1 Or 2), so the values can be combined and tested
    ''' as bit flags.
    ''' </summary>
    <Guid("BF9E0875-B91A-4B8F-BC8C-5F95D4C5F43C")> _
    Enum enuConditionType
        enuUndefined = 0
        enuVirtual = 1
        enuOrder = 2
        enuBoth = 3
    End Enum

    <Guid("F6F3F42E-7FC9-411F-B3B4-C6311BEDDE13")> _
    Enum enuVirtualType
        ''' <summary>
        ''' enuNone is -1, which keeps "no virtual type" below the kinds numbered from 0.
        ''' </summary>
        enuNone = -1
        enuStop = 0
        enuIndicator = 1
        enuSystem = 2
        enuVBA = 3
    End Enum

    Property ConditionType() As enuConditionType
    Property VirtualType() As enuVirtualType
    ''' <summary>
    ''' ConditionMet and Satisfied are separate flags, and DateSatisfied sits alongside them.
    ''' </summary>
    Property ConditionMet() As Boolean
    Property Satisfied() As Boolean
    ''' <summary>
    ''' DateModified and PriorDateModified, like ModifiedEntry and PriorModifiedEntry, are declared
    ''' as current and prior pairs.
    ''' </summary>
    Property DateSatisfied() As Date
    Property DateModified() As Date
    Property PriorDateModified() As Date
    Property Adjusting() As Boolean
    Property AdjustedOffset() As Double
    Property ModifiedEntry() As Double
    Property PriorModifiedEntry() As Double
    ''' <summary>
    ''' Stop is bracketed because Stop is a Visual Basic keyword.
    ''' </summary>
    Property [Stop]() As CStopBase
    Property StopInfo() As TypeStopInfo
    Property NextStep() As Integer
    Property VBARule() As String
    Property StopAlwaysActive() As Boolean
    Property SimBasedTesting() As Boolean
    Property TestStopDuringTradingSession() As Boolean
    Property Saved() As Boolean
    ''' <summary>
    ''' The MultiLeg properties describe one combined order by type, time in force, level with its
    ''' unit, offset direction and time limit, all using the IOrder enums.
    ''' </summary>
    Property MultiLegOrder() As Boolean
    Property MultiLegOrderType() As IOrder.enuOrderType
    Property MultiLegOrderTIF() As IOrder.enuTimeInForce
    Property MultiLegOrderLevel() As Double
    Property MultiLegOrderLevelUnit() As IOrder.enuOffsetUnit
    Property MultiLegOffsetDirection() As IOrder.enuOffsetDirection
    Property MultiLegTimeLimit() As Integer

#End Region

End Interface
