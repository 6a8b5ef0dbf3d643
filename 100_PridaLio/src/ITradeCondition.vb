Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Collections
Imports System.Collections.Generic

''' <summary>
''' One condition of a trade plan step. ConditionType says whether it derives a strategy signal,
''' creates orders, or both. FromBinary and Clone receive the shared stops list and utility so the
''' stop can be resolved again from its stored name. FromBinary must read exactly what ToBinary
''' writes, in the same order.
''' </summary>
<Guid("78756ACF-6FA7-4199-AF9F-35D7D064E001")> _
Public Interface ITradeCondition

#Region "Enumerations"

    ''' <summary>
    ''' Members carry implicit values 0 to 3, so inserting or reordering changes the number any
    ''' stored or COM-passed value maps to.
    ''' </summary>
    <Guid("AC99D0C5-0973-4764-8056-7D012D9D6C1C")> _
    Enum enuConditionType
        enuUndefined               ' This a help value used to indicate undefined condition
        enuVirtual                  ' This condition is merely used to derive a strategy
        enuOrder                    ' This condition creates an order
        enuBoth                     ' This condition derives a strategy and for submitting an order
    End Enum

    <Guid("434B05B9-6E25-4EC3-BABF-4613633A29D5")> _
    Enum enuVirtualType
        ''' <summary>
        ''' -1 marks no virtual type. The other members have explicit values, so their numbers stay
        ''' fixed.
        ''' </summary>
        enuNone = -1
        enuStop = 0                 ' Place a Trailing Stop
        enuIndicator = 1            ' Test the specified condition on an PrilaVikPoint
        enuSystem = 2               ' Call the BuySellPair of a trading system
        enuVBA = 3                  ' call the OTVBARule function in the VBA module
    End Enum

#End Region

    ' This structure identifies the stop currents used by the trade condition
    <Guid("67168781-500B-4D48-AD19-B3DC864FEEDB")> _
    Structure TypeStopInfo
        ''' <summary>
        ''' The stop is held by name and parameters so the stop object can be rebuilt later;
        ''' RefreshStopInfo clears the rest but keeps the name.
        ''' </summary>
        Dim sName As String
        ''' <summary>
        ''' asParamNames and afParamValues pair by index, and nNumParams gives their count.
        ''' </summary>
        Dim nNumParams As Integer
        Dim asParamNames() As String
        Dim afParamValues() As Single
        Dim nEntryCalcOption As INSStops.enuEntryCalcOptions
        Dim bUseClosePrice As Boolean
        Dim nUnit As enuPriceUnit
    End Structure

    ' Write the trade condition into a binary stream
    Sub ToBinary(ByVal oWriter As BinaryWriter)

    ' Set the trade condition from a binary stream
    Sub FromBinary(ByVal oReader As BinaryReader, ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility)

    ' Plot the stop for the specified overlay (OTPlot) or panes (Chart)
    Sub Plot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oSystemPlot As CSystemPlotBase, ByVal oDisplaySettings As INSDisplaySettings, ByVal anLongScore() As Short, ByVal anShortScore() As Short)

    ' Make a copy of this trade condition
    Function Clone(ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility) As ITradeCondition

    ' Compare two trade conditions
    Function CompareTo(ByVal oTradeCondition As ITradeCondition, ByVal bInvertVBAFormulae As Boolean) As Integer

    ' Get the last result of the stop current evaluation
    Function TestStop(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal bLong As Boolean, ByVal nEntryRec As Integer, ByVal dRecentOrderLevel As Double, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByVal aoPositions() As CPositionInfo, ByRef nExitRec As Integer, ByRef dCurrrentStopLevel As Double, ByRef dNextStopLevel As Double, ByRef bActive As Boolean, ByRef fThreshold As Single, ByRef nExitCode As Integer, ByRef bDirection As Boolean) As Boolean

    ''' <summary>
    ''' Tick-level variant of TestStop. It takes the current close and returns the active bar
    ''' instead of an exit code and direction. fThreshold and bActive appear in the opposite order
    ''' to TestStop, so positional callers must not copy argument lists between the two.
    ''' </summary>
    Function TestTickStop(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal bLong As Boolean, ByVal nEntryRec As Integer, ByVal dRecentOrderLevel As Double, ByVal dCurrentClose As Double, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByVal aoPositions() As CPositionInfo, ByRef nExitRec As Integer, ByRef dCurrentStopLevel As Double, ByRef dNextStopLevel As Double, ByRef fThreshold As Single, ByRef bActive As Boolean, ByRef nActiveBar As Integer) As Boolean

    ' Get the last result of the VBA evaluation
    Function TestVBA(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal nMode As enuMode, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal nEntryRec As Integer, ByVal anLongScore() As Short, ByVal anShortScore() As Short, ByRef nExitRec As Integer) As Boolean

    ''' <summary>
    ''' This overload evaluates from nEntryRec and reports the exit record through nExitRec.
    ''' </summary>
    Function TestVBA_Strategy(ByVal sStrategyName As String, ByVal sBlockID As String, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal nEntryRec As Integer, ByVal anLongScore() As Short, ByVal anShortScore() As Short, ByRef nExitRec As Integer) As Boolean
    ''' <summary>
    ''' This overload has no entry record and returns a Boolean array instead of a single result and
    ''' exit record.
    ''' </summary>
    Function TestVBA_Strategy(ByVal sStrategyName As String, ByVal sBlockID As String, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal anLongScore() As Short, ByVal anShortScore() As Short) As Boolean()

    ' This function returns a summary of the condition
    Function ConditionSummary() As String

    ' This function returns a summary of all the orders associated with this condition
    Function OrdersSummary(ByVal bInTrade As Boolean, ByVal fInitialQuantity As Single, ByVal oDP As CNSDPBase, ByVal nRec As Integer, ByVal bShortHand As Boolean) As String

    ' This function validates the condition and its associated orders
    Function ValidateCondition(ByVal nCurrentStep As Integer, ByVal nCurrentCondition As Integer, ByVal nTotalSteps As Integer, ByVal bCustom As Boolean, ByRef sError As String) As Boolean

    ' This method clears the stop info if the stop belongs to a strategy
    ' it retains the name information so that it is loaded when needed
    Sub RefreshStopInfo()

    ' This function returns true if the condition needs current prices
    Function NeedsCurrentData() As Boolean

    ' This function determine whether or not the condition has an order that allows repricing
    Function HasAdjustableOrders() As Boolean

    ' This function returns a specific order by number
    Function OrderByNumber(ByVal sOrderNumber As String) As ITradePlanOrder

    ' This function returns a specific order by token
    Function OrderByToken(ByVal sOrderNumber As String) As ITradePlanOrder

    ' This procedure removes a specific order by number
    Sub RemoveOrderByNumber(ByVal sOrderNumber As String)

    ' This procedure removes a specific order by token
    Sub RemoveOrderByToken(ByVal sOrderToken As String)

    ' This function returns a list of submitted orders
    Function SubmittedOrders() As List(Of ITradePlanOrder)

    ' This function returns a list of partially or fully executed orders
    Function ExecutedOrders() As List(Of ITradePlanOrder)

    ' This function returns a list of executed orders associated with a leg
    Function LegOrders(ByVal nLegID As Integer) As List(Of ITradePlanOrder)

    ' This function returns the list of orders associated with this condition
    Function Orders() As List(Of ITradePlanOrder)

    ' This function returns a copy of the list of orders associated with this condition
    Function OrdersCopy() As List(Of ITradePlanOrder)

    ' This procedure cleans up the condition (order quantities, etc.) for submittal (optional removal of order and satisfaction)
    Sub Clean()

    ' This property indicates whether or not this trade condition is custom
    Property ConditionType() As enuConditionType

    ' This property specifies the type of virtual condition
    Property VirtualType() As enuVirtualType

    ' This property retains the state of the condition
    Property ConditionMet() As Boolean

    ' This property retains the state of the condition
    Property Satisfied() As Boolean

    ' The next 3 properties retain the date information when the condition is met
    Property DateSatisfied() As Date
    ''' <summary>
    ''' Current and prior modification dates are kept side by side, like ModifiedEntry and
    ''' PriorModifiedEntry.
    ''' </summary>
    Property DateModified() As Date
    Property PriorDateModified() As Date

    ' This property allows for a manual repricing of the price
    Property Adjusting() As Boolean

    ' This property retains an offset to the price (in % or points)
    Property AdjustedOffset() As Double

    ' This property specifies the updated modified price
    Property ModifiedEntry() As Double
    ''' <summary>
    ''' Kept next to ModifiedEntry so the previous modified price stays available after a repricing.
    ''' </summary>
    Property PriorModifiedEntry() As Double

    ' This contains the stop current for this trade condition
    Property [Stop]() As CStopBase

    ' This property contains the stop info
    Property StopInfo() As TypeStopInfo

    ' This property specifies which step should be processed after the current one
    Property NextStep() As Integer

    ' This property retains the VBA Rule
    Property VBARule() As String

    ' Property that specifies that the stops are always active
    Property StopAlwaysActive() As Boolean

    ' Property that specifies that the simulator should be running the stops
    Property SimBasedTesting() As Boolean

    ' Property that specifies whether stop evaluation should stop during trading sessions
    Property TestStopDuringTradingSession() As Boolean

    ' This property specifies whether or not a condition was loaded and saved (in case of change in version)
    Property Saved() As Boolean

End Interface
