' Declares the COM-visible contracts for trade plan templates and for the conditions that make up
' each step of a plan. A template holds a LongPlan and a ShortPlan and is tied to a target kind of
' data. It is written out with ToBinary and rebuilt with FromBinary, which also takes the trade
' context from the caller along with the shared stop list and utility object that Clone needs too.
' A condition carries step state, stop settings and its ITradePlanOrder objects. It offers tests
' against bar data (TestStop, TestTickStop, TestVBA, TestVBA_Strategy), text summaries, and lists
' of its orders returned in several orders.
Imports System.IO
Imports System.Runtime.InteropServices

<Guid("480AF6BA-870C-42EF-BE94-E539E6B68B4D")>
Public Interface ITradePlanTemplate


    'about the data
    <Guid("8EBAA381-EB90-467A-B3D6-4EDB62D48A01")>
    Enum enuTemplateTarget
        ''' <summary>
        ''' The members have implicit values starting at 0 in declaration order, so reordering them
        ''' changes their numbers.
        ''' </summary>
        enuStocksFutures
        enuOptions
        enuSpreads
    End Enum

    'about the options class
    <Guid("1B199BE9-1423-4A8F-9E90-A2310262FC23")>
    Enum enuOptionsClass
        enuBullishBearish
        enuNeutral
    End Enum
    '------------------------------------------------
    'information about the template
    Sub ToBinary(ByVal oWriter As BinaryWriter)
    ''' <summary>
    ''' Besides the reader, FromBinary receives the account, symbol identity, timeframe, stop list
    ''' and utility object, so a reader alone cannot rebuild a template through this interface.
    ''' </summary>
    Sub FromBinary(ByVal sAccountName As String, _
                        ByVal sSymbol As String, _
                        ByVal sCountry As String, _
                        ByVal sExchange As String, _
                        ByVal nSymbolType As enuSymbolType, _
                        ByVal nPeriodicity As enuPeriodicity, _
                        ByVal nCompression As Short, _
                        ByVal sTPExchange As String, _
                        ByVal colStops As SortedList, _
                        ByVal oOTUtility As IOTUtility, _
                        ByVal oReader As BinaryReader)
    ''' <summary>
    ''' Clone takes the same stop list and utility object as FromBinary, so the copy can be linked
    ''' to objects the caller supplies.
    ''' </summary>
    Function Clone(ByVal colStops As SortedList, _
                   ByVal oOTUtility As IOTUtility) As ITradePlanTemplate
    Function CompareTo(ByVal oTemplate As ITradePlanTemplate) As Integer
    Sub SetTradeInfo(ByVal sAccountName As String, _
                     ByVal fInitialQuantity As Single, _
                     ByVal sSymbol As String, _
                     ByVal sCountry As String, _
                     ByVal sExchange As String, _
                     ByVal nSymbolType As enuSymbolType, _
                     ByVal nPeriodicity As enuPeriodicity, _
                     ByVal nCompression As Short, _
                     ByVal sTPExchange As String)
    ''' <summary>
    ''' Results come back through ByRef arguments as well: whether this is an option-order template,
    ''' an error code and an error message, next to the Boolean result.
    ''' </summary>
    Function Validate(ByVal oOrderSupport As IOrderSupport, ByRef bOptionOrderTemplate As Boolean, _
                      ByRef nError As ITradePlan.enuValidationError, ByRef sError As String) As Boolean
    ''' <summary>
    ''' Unlike Validate, this check needs no IOrderSupport object and reports no option-order flag.
    ''' </summary>
    Function ValidateForStrategies(ByRef nError As ITradePlan.enuValidationError, ByRef sError As String) As Boolean
    ''' <summary>
    ''' The four ByRef flags report MOO and MOC for the entry side and the exit side separately.
    ''' </summary>
    Sub GetEntryExitOrderTypes(ByRef bMOOEntry As Boolean, ByRef bMOCEntry As Boolean, _
                              ByRef bMOOExit As Boolean, ByRef bMOCExit As Boolean)

    '------------------------------------------------
    'properties
    Property TemplateName() As String

    Property Target() As enuTemplateTarget
    Property OptionsClass() As enuOptionsClass
    Property CopyLong() As Boolean
    Property StrategyBased() As Boolean
    Property LongPlan() As ITradePlan
    Property ShortPlan() As ITradePlan

End Interface

<Guid("338EEEF9-3823-425D-A333-895F89046CC2")>
Public Interface ITradeCondition

    'tradespecific information
    <Guid("78D1B26B-594F-4FF2-9516-8AE5816F5933")>
    Enum enuConditionType
        ''' <summary>
        ''' The explicit values make enuBoth (3) equal to enuVirtual (1) Or enuOrder (2).
        ''' </summary>
        enuUndefined = 0
        enuVirtual = 1
        enuOrder = 2
        enuBoth = 3
    End Enum

    <Guid("A841EEA8-5002-4984-AF97-1EC303CC7031")>
    Enum enuVirtualType
        ''' <summary>
        ''' enuNone is set to -1 so that enuStop keeps the value 0 and the others follow as 1 to 3.
        ''' </summary>
        enuNone = -1
        enuStop = 0
        enuIndicator = 1
        enuSystem = 2
        enuVBA = 3
    End Enum

    '------------------------------------------
    ' structure for the information of the stops
    ' in the trade plan grid
    <Guid("FB785573-AC30-43C3-8AB8-A419B6D77363")>
    Structure TypeStopInfo
        Dim sName As String
        ''' <summary>
        ''' asParamNames and afParamValues are kept beside this count as parallel arrays, one slot
        ''' per parameter.
        ''' </summary>
        Dim nNumParams As Integer
        ''' <summary>
        ''' Arrays in a Structure start as Nothing, so a new TypeStopInfo needs both parameter
        ''' arrays allocated before they are indexed.
        ''' </summary>
        Dim asParamNames() As String
        Dim afParamValues() As Single
        Dim nEntryCalcOption As INSStops.enuEntryCalcOptions
        Dim bUseClosePrice As Boolean
        Dim nUnit As enuPriceUnit
    End Structure


    '------------------------------------------
    'state properties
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

    'data properties
    Property [Stop]() As CStopBase
    ''' <summary>
    ''' StopInfo is a Structure, so the property returns it by value and editing a field of the
    ''' result does not change the condition until the whole value is assigned back.
    ''' </summary>
    Property StopInfo() As TypeStopInfo
    Property NextStep() As Integer
    Property VBARule() As String
    Property StopAlwaysActive() As Boolean
    Property SimBasedTesting() As Boolean
    Property TestStopDuringTradingSession() As Boolean
    Property Saved() As Boolean

    'multi-leg order properties
    Property MultiLegOrder() As Boolean
    ''' <summary>
    ''' The multi-leg settings reuse the IOrder enums for type, time in force, offset unit and
    ''' offset direction.
    ''' </summary>
    Property MultiLegOrderType() As IOrder.enuOrderType
    Property MultiLegOrderTIF() As IOrder.enuTimeInForce
    Property MultiLegOrderLevel() As Double
    Property MultiLegOrderLevelUnit() As IOrder.enuOffsetUnit
    Property MultiLegOffsetDirection() As IOrder.enuOffsetDirection
    Property MultiLegTimeLimit() As Integer

    Sub ToBinary(ByVal oWriter As BinaryWriter)
    Sub FromBinary(ByVal oReader As BinaryReader, _
                   ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility)
    ''' <summary>
    ''' Besides the Boolean result, Plot hands back its stop drawing details through the ByRef
    ''' oStopPlotInfo.
    ''' </summary>
    Function Plot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, _
                ByVal oSystemPlot As CSystemPlotBase, ByVal oDisplaySettings As INSDisplaySettings, ByVal anLongScore() As Short, _
                ByVal anShortScore() As Short, ByRef oStopPlotInfo As CStopPlotInfo) As Boolean
    Function Clone(ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility) As ITradeCondition
    ''' <summary>
    ''' The extra bInvertVBAFormulae flag means this comparison takes more than the two objects,
    ''' unlike ITradePlanOrder.CompareTo.
    ''' </summary>
    Function CompareTo(ByVal oTradeCondition As ITradeCondition, ByVal bInvertVBAFormulae As Boolean) As Integer
    ''' <summary>
    ''' Most of the result travels through ByRef arguments: exit record, current and next stop
    ''' level, active flag, threshold, exit code and direction, alongside the Boolean return.
    ''' </summary>
    Function TestStop(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal bLong As Boolean, ByVal nEntryRec As Integer, ByVal dRecentOrderLevel As Double, _
                      ByVal anLongAdvisor As short(), ByVal anShortAdvisor As short(), ByVal aoPositions() As CPositionInfo, ByRef nExitRec As Integer, _
                      ByRef dCurrrentStopLevel As Double, ByRef dNextStopLevel As Double, ByRef bActive As Boolean, ByRef fThreshold As Single, ByRef nExitCode As Integer, ByRef bDirection As Boolean) As Boolean
    ''' <summary>
    ''' Compared with TestStop, this one also takes dCurrentClose, reports nActiveBar instead of an
    ''' exit code and direction, and passes threshold and active flag in the opposite order.
    ''' </summary>
    Function TestTickStop(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal bLong As Boolean, ByVal nEntryRec As Integer, ByVal dRecentOrderLevel As Double, _
                          ByVal dCurrentClose As Double, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, _
                          ByVal aoPositions() As CPositionInfo, ByRef nExitRec As Integer, ByRef dCurrentStopLevel As Double, ByRef dNextStopLevel As Double, ByRef fThreshold As Single, ByRef bActive As Boolean, ByRef nActiveBar As Integer) As Boolean


    ''' <summary>
    ''' The VBA rule test is located by nStep and nCondition and takes an enuMode value; any exit
    ''' record comes back through the ByRef nExitRec.
    ''' </summary>
    Function TestVBA(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal nMode As enuMode, _
                        ByVal nStep As Integer, ByVal nCondition As Integer, ByVal nEntryRec As Integer, ByVal anLongScore() As Short, ByVal anShortScore() As Short, _
                        ByRef nExitRec As Integer) As Boolean
    ''' <summary>
    ''' This overload takes an entry record and returns one Boolean plus nExitRec, while the next
    ''' overload has neither and returns a Boolean array.
    ''' </summary>
    Function TestVBA_Strategy(ByVal sStrategyName As String, ByVal sBlockID As String, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, _
                        ByVal nStep As Integer, ByVal nCondition As Integer, ByVal nEntryRec As Integer, ByVal anLongScore() As Short, ByVal anShortScore() As Short, _
                        ByRef nExitRec As Integer) As Boolean
    Function TestVBA_Strategy(ByVal sStrategyName As String, ByVal sBlockID As String, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, _
                        ByVal nStep As Integer, ByVal nCondition As Integer, ByVal anLongScore() As Short, ByVal anShortScore() As Short) As Boolean()


    Function ConditionSummary() As String


    ''' <summary>
    ''' It has the same parameters as ITradePlanOrder.OrderSummary, so it can pass them on to each
    ''' order.
    ''' </summary>
    Function OrdersSummary(ByVal bInTrade As Boolean, ByVal fInitialQuantity As Single, ByVal oDP As CNSDPBase, ByVal nRec As Integer, ByVal bShortHand As Boolean) As String
    ''' <summary>
    ''' The condition is checked against its own step and condition numbers and the plan's total
    ''' step count, and any message comes back in sError.
    ''' </summary>
    Function ValidateCondition(ByVal nCurrentStep As Integer, ByVal nCurrentCondition As Integer, _
                               ByVal nTotalSteps As Integer, ByVal bCustom As Boolean, ByRef sError As String) As Boolean

    Sub RefreshStopInfo()
    Function NeedsCurrentData() As Boolean
    Function HasAdjustableOrders() As Boolean

    'order functions
    Function OrderByNumber(ByVal sOrderNumber As String) As ITradePlanOrder
    Function OrderByToken(ByVal sOrderNumber As String) As ITradePlanOrder
    Sub RemoveOrderByNumber(ByVal sOrderNumber As String)
    Sub RemoveOrderByToken(ByVal sOrderToken As String)
    ''' <summary>
    ''' The filtered lists take no arguments, except LegOrders, which selects by leg ID.
    ''' </summary>
    Function SubmittedOrders() As List(Of ITradePlanOrder)
    Function ExecutedOrders() As List(Of ITradePlanOrder)
    Function LegOrders(ByVal nLegID As Integer) As List(Of ITradePlanOrder)
    Function Orders() As List(Of ITradePlanOrder)
    ''' <summary>
    ''' Besides Orders, the OrdersCopy family returns lists named for their sort: opening first,
    ''' closing first, long first.
    ''' </summary>
    Function OrdersCopy() As List(Of ITradePlanOrder)
    Function OrdersCopyOpeningFirst() As List(Of ITradePlanOrder)
    Function OrdersCopyClosingFirst() As List(Of ITradePlanOrder)
    Function OrdersCopyLongFirst() As List(Of ITradePlanOrder)
    Sub Clean()

End Interface
