' Defines one condition in a trade plan: whether it is virtual, tied to orders or both, and for
' virtual ones whether it is a stop, indicator, system or VBA rule. Conditions are tested through
' TestStop, TestTickStop and the TestVBA family, which take a data provider and an indicator
' library and report results through ByRef outputs such as the exit record and stop levels. A
' condition also exposes trade-plan orders, found by number or token, can be plotted and
' summarised as text, and keeps satisfaction and modification dates. ToBinary, FromBinary and
' Clone take the caller's stop list and utility object.
Option Strict On
Option Explicit On 

Imports System
Imports System.Runtime.InteropServices

''' <summary>
''' TradeCondition Interface
''' </summary>
''' <remarks>
'''   - Enums
'''     -- enuConditionType:	enuUndefined, enuVirtual, enuOrder, enuBoth
'''     -- enuVirtualType:		enuNone, enuStop, enuIndicator, enuSystem, enuVBA
''' </remarks>
<Guid("9195760F-018F-4660-B168-01AF305A25C1")> _
Public Interface ITradeCondition

#Region "ITradeCondition Enums"

    ' Classification of this condition
    <Guid("DE1E9E13-83B8-4D09-9F5D-EE31767BA859")> _
    Enum enuConditionType
        ''' <summary>
        ''' Implicit values run 0 to 3, so enuUndefined is 0 and is what an unset field of this type
        ''' holds.
        ''' </summary>
        enuUndefined
        enuVirtual
        enuOrder
        enuBoth
    End Enum

    ' The type of virtual condition, if the condition is virtual
    <Guid("70C3D07D-7CCB-4C98-8F72-C6691AC47179")> _
    Enum enuVirtualType
        ''' <summary>
        ''' enuNone is pinned to -1 so that enuStop starts at 0 and the rest follow as enuIndicator
        ''' 1, enuSystem 2 and enuVBA 3; an unset field therefore defaults to 0, which is enuStop,
        ''' not enuNone.
        ''' </summary>
        enuNone = -1
        enuStop = 0
        enuIndicator
        enuSystem
        enuVBA
    End Enum

#End Region

#Region "ITradeCondition Structures"

    ''' <summary>
    ''' Data carried by the StopInfo property; since it is a structure, reading StopInfo gives a
    ''' copy, and a change takes effect only once the whole structure is assigned back.
    ''' </summary>
    <Guid("281BEEDA-60A3-43E8-8A79-BCF81E85C709")> _
    Structure TypeStopInfo
        Public sName As String
        ''' <summary>
        ''' nNumParams is held apart from the two parallel arrays of names and values, and nothing
        ''' in the structure ties the three together.
        ''' </summary>
        Public nNumParams As Int32
        Public asParamNames() As String
        Public afParamValues() As Single
        Public nEntryCalcOption As INSStops.enuEntryCalcOptions
        Public bUseClosePrice As Boolean
        Public nUnit As enuPriceUnit
    End Structure

#End Region

#Region "ITradeCondition Methods"

    Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
    ''' <summary>
    ''' Reading back needs the caller's stop list and utility object, which ToBinary does not take;
    ''' Clone asks for the same two.
    ''' </summary>
    Sub FromBinary(ByVal oReader As System.IO.BinaryReader, ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility)

    ''' <summary>
    ''' The Int16 score arrays are passed in alongside the drawing objects; TestVBA takes arrays
    ''' with the same names and type.
    ''' </summary>
    Sub Plot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, _
             ByVal oSystemPlot As CSystemPlotBase, ByVal oDisplaySettings As INSDisplaySettings, _
             ByVal anLongScore() As Int16, ByVal anShortScore() As Int16)

    Function Clone(ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility) As ITradeCondition

    ''' <summary>
    ''' A separate comparison method, since this interface does not inherit IComparable;
    ''' bInvertVBAFormulae is an extra input to the comparison.
    ''' </summary>
    Function CompareTo(ByVal oTradeCondition As ITradeCondition, ByVal bInvertVBAFormulae As Boolean) As Int32

    ''' <summary>
    ''' Inputs are the side, entry record and recent order level; results come back through ByRef as
    ''' the exit record, current and next stop levels, active flag, threshold, exit code and
    ''' direction.
    ''' </summary>
    Function TestStop(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, _
                      ByVal bLong As Boolean, ByVal nEntryRec As Int32, ByVal dRecentOrderLevel As Double, _
                      ByVal anLongAdvisor() As Int16, ByVal anShortAdvisor() As Int16, _
                      ByVal aoPositions() As CPositionInfo, ByRef nExitRec As Int32, _
                      ByRef dCurrrentStopLevel As Double, ByRef dNextStopLevel As Double, ByRef bActive As Boolean, _
                      ByRef fThreshold As Single, ByRef nExitCode As Int32, ByRef bDirection As Boolean) As Boolean

    ''' <summary>
    ''' Tick variant taking the current close as a Double and returning an active bar number instead
    ''' of an exit code and direction; bActive and fThreshold sit in the opposite order to TestStop,
    ''' so positional arguments cannot be copied across unchanged.
    ''' </summary>
    Function TestTickStop(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, _
                          ByVal bLong As Boolean, ByVal nEntryRec As Int32, ByVal dRecentOrderLevel As Double, _
                          ByVal dCurrentClose As Double, ByVal anLongAdvisor() As Int16, ByVal anShortAdvisor() As Int16, _
                          ByVal aoPositions() As CPositionInfo, ByRef nExitRec As Int32, _
                          ByRef dCurrentStopLevel As Double, ByRef dNextStopLevel As Double, ByRef fThreshold As Single, _
                          ByRef bActive As Boolean, ByRef nActiveBar As Int32) As Boolean

    ''' <summary>
    ''' nStep and nCondition are Int32 positions passed in, and the exit record comes back ByRef.
    ''' </summary>
    Function TestVBA(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, _
                     ByVal nMode As enuMode, ByVal nStep As Int32, ByVal nCondition As Int32, _
                     ByVal nEntryRec As Int32, ByVal anLongScore() As Int16, ByVal anShortScore() As Int16, _
                     ByRef nExitRec As Int32) As Boolean

    ''' <summary>
    ''' Named-strategy form with a block ID, giving one Boolean result for one entry record.
    ''' </summary>
    Function TestVBA_Strategy(ByVal sStrategyName As String, ByVal sBlockID As String, _
                              ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, _
                              ByVal nStep As Int32, ByVal nCondition As Int32, _
                              ByVal nEntryRec As Int32, ByVal anLongScore() As Int16, ByVal anShortScore() As Int16, _
                              ByRef nExitRec As Int32) As Boolean

    ''' <summary>
    ''' Overload without entry and exit records that returns a Boolean array instead of a single
    ''' Boolean.
    ''' </summary>
    Function TestVBA_Strategy(ByVal sStrategyName As String, ByVal sBlockID As String, _
                              ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, _
                              ByVal nStep As Int32, ByVal nCondition As Int32, _
                              ByVal anLongScore() As Int16, ByVal anShortScore() As Int16) As Boolean()

    Function ConditionSummary() As String

    ''' <summary>
    ''' Takes a data provider and record number alongside the initial quantity, so the summary text
    ''' can depend on data at that record.
    ''' </summary>
    Function OrdersSummary(ByVal bInTrade As Boolean, ByVal fInitialQuantity As Single, _
                           ByVal oDP As CNSDPBase, ByVal nRec As Int32, _
                           ByVal bShortHand As Boolean) As String

    ''' <summary>
    ''' Error text comes back through the ByRef sError alongside the Boolean result, and the step
    ''' numbers let the check depend on where the condition sits among the steps.
    ''' </summary>
    Function ValidateCondition(ByVal nCurrentStep As Int32, ByVal nCurrentCondition As Int32, _
                               ByVal nTotalSteps As Int32, ByVal bCustom As Boolean, _
                               ByRef sError As String) As Boolean

    Sub RefreshStopInfo()

    Function NeedsCurrentData() As Boolean

    Function HasAdjustableOrders() As Boolean

    ''' <summary>
    ''' Orders are addressed two ways, by order number and by token, each with a find and a matching
    ''' remove.
    ''' </summary>
    Function OrderByNumber(ByVal sOrderNumber As String) As ITradePlanOrder
    Function OrderByToken(ByVal sOrderNumber As String) As ITradePlanOrder
    Sub RemoveOrderByNumber(ByVal sOrderNumber As String)
    Sub RemoveOrderByToken(ByVal sOrderToken As String)
    ''' <summary>
    ''' Every order list function returns List(Of ITradePlanOrder), split by submission, execution
    ''' or leg ID, or unfiltered.
    ''' </summary>
    Function SubmittedOrders() As List(Of ITradePlanOrder)
    Function ExecutedOrders() As List(Of ITradePlanOrder)
    Function LegOrders(ByVal nLegID As Int32) As List(Of ITradePlanOrder)
    Function Orders() As List(Of ITradePlanOrder)
    Function OrdersCopy() As List(Of ITradePlanOrder)

    Sub Clean()

#End Region

#Region "ITradeCondition Properties"

    Property ConditionType() As enuConditionType
    Property VirtualType() As enuVirtualType

    ''' <summary>
    ''' ConditionMet and Satisfied are independent Boolean properties, with DateSatisfied as a
    ''' separate Date.
    ''' </summary>
    Property ConditionMet() As Boolean
    Property Satisfied() As Boolean
    Property DateSatisfied() As Date
    Property DateModified() As Date
    ''' <summary>
    ''' Modification date and modified entry each have a prior value next to the current one, so the
    ''' latest and the previous values are available together.
    ''' </summary>
    Property PriorDateModified() As Date
    Property Adjusting() As Boolean
    Property AdjustedOffset() As Double
    Property ModifiedEntry() As Double
    Property PriorModifiedEntry() As Double

    ' Stop related properties
    Property [Stop]() As CStopBase
    Property StopInfo() As TypeStopInfo

    ' Workflow related
    Property NextStep() As Int32

    ' VBA formulated condition
    Property VBARule() As String
    Property StopAlwaysActive() As Boolean
    Property SimBasedTesting() As Boolean

    ' Save flag
    Property Saved() As Boolean

#End Region

End Interface
