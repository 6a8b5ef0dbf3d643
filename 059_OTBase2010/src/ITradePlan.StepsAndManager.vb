' Defines the contracts for trade plans: steps that hold conditions, conditions that hold orders
' and a stop, the orders themselves, a read-only view of a plan's state, the manager that owns
' plans and templates, and the template that pairs a long and a short plan. Steps, conditions and
' templates write through a BinaryWriter and rebuild from a BinaryReader together with a
' SortedList of stops and an IOTUtility, so restoring or cloning them needs that context. Orders
' restore and clone from the reader alone. The manager identifies plans by symbol, country,
' exchange and symbol type, often scoped by account name, and identifies charts by a chart ID
' string.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Collections.Generic

#Region "Interfaces"

''' <summary>
''' Conditions are reachable three ways: the Conditions list, NumConditions together with the
''' Default ConditionByIndex property (so step(i) works), and removal by object, by index or all at
''' once.
''' </summary>
<Guid("31D43D85-1B9C-405C-804F-B531D2C0BEA6")> Public Interface ITradeStep
    'Persistence support
    Sub ToBinary(ByVal oWriter As BinaryWriter)
    ''' <summary>
    ''' FromBinary reads into an existing step and needs the caller's stop collection and utility.
    ''' Clone takes the same pair, so the caller supplies the stop collection the copy will use.
    ''' </summary>
    Sub FromBinary(ByVal oReader As BinaryReader, ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility)

    'General Support
    Function Clone(ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility) As ITradeStep
    Function CompareTo(ByVal oTradeStep As ITradeStep, ByVal bInvertVBAFormulae As Boolean) As Integer 'returns -1 or 1 (does not return 0, therefore sortable!)

    'Condition support
    Sub AddCondition(ByVal oCondition As ITradeCondition)
    Sub RemoveCondition(ByVal oCondition As ITradeCondition)
    Sub RemoveConditionByIndex(ByVal nIndex As Integer)
    Sub RemoveAllConditions()

    'Order support
    Function HasFilledOrder() As Boolean
    Function HasSubmittedOrder() As Boolean

    'Misc
    Function Validate(ByVal nCurrentStep As Integer, ByVal nTotalSteps As Integer, ByVal bPaperBased As Boolean, ByVal bOmniPilot As Boolean, ByVal bRequireBrokerStop As Boolean, ByVal sSymbol As String, ByVal sExchange As String, ByRef sError As String) As Boolean

    ReadOnly Property NumConditions() As Integer
    ReadOnly Property Conditions() As List(Of ITradeCondition)
    Default ReadOnly Property ConditionByIndex(ByVal nIndex As Integer) As ITradeCondition

    'Properties
    Property Started() As Boolean
    Property Completed() As Boolean
    Property StartDate() As Date
    Property CompletedDate() As Date
End Interface

''' <summary>
''' A condition is classified by ConditionType and VirtualType. It carries its own list of orders
''' and a CStopBase, with stop settings kept in the nested TypeStopInfo.
''' </summary>
<Guid("41258BFC-5B8C-478E-A323-853A8BD7186A")> Public Interface ITradeCondition
    'Persistence support
    Sub ToBinary(ByVal oWriter As BinaryWriter)
    Sub FromBinary(ByVal oReader As BinaryReader, ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility)

    'Drawing support
    Sub Plot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, oIndicators As CIndicatorLibBase, ByVal oSystemPlot As CSystemPlotBase, ByVal oDisplaySettings As INSDisplaySettings, ByVal anLongScore() As Short, ByVal anShortScore() As Short)

    'General support
    Function Clone(ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility) As ITradeCondition
    Function CompareTo(ByVal oTradeCondition As ITradeCondition, ByVal bInvertVBAFormulae As Boolean) As Integer 'returns -1 or 1 (does not return 0, therefore sortable!)

    'Stop support
    Function TestStop(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal bLong As Boolean, ByVal nEntryRec As Integer, ByVal dRecentOrderLevel As Double, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByVal aoPositions() As CPositionInfo, ByRef nExitRec As Integer, ByRef dCurrrentStopLevel As Double, ByRef dNextStopLevel As Double, ByRef bActive As Boolean, ByRef fThreshold As Single, ByRef nExitCode As Integer, ByRef bDirection As Boolean) As Boolean
    ''' <summary>
    ''' The ByRef order differs from TestStop: here fThreshold comes before bActive, and the method
    ''' adds dCurrentClose as input and nActiveBar as output. A positional call copied from TestStop
    ''' therefore binds the wrong arguments.
    ''' </summary>
    Function TestTickStop(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal bLong As Boolean, ByVal nEntryRec As Integer, ByVal dRecentOrderLevel As Double, ByVal dCurrentClose As Double, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByVal aoPositions() As CPositionInfo, ByRef nExitRec As Integer, ByRef dCurrentStopLevel As Double, ByRef dNextStopLevel As Double, ByRef fThreshold As Single, ByRef bActive As Boolean, ByRef nActiveBar As Integer) As Boolean


    'VBA support
    Function TestVBA(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal nMode As enuMode, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal nEntryRec As Integer, ByVal anLongScore() As Short, ByVal anShortScore() As Short, ByRef nExitRec As Integer) As Boolean
    ''' <summary>
    ''' The two TestVBA_Strategy overloads differ by parameter list, since VB cannot overload on
    ''' return type alone. This one takes nEntryRec and returns one Boolean plus nExitRec; the next
    ''' drops both and returns a Boolean array.
    ''' </summary>
    Function TestVBA_Strategy(ByVal sStrategyName As String, ByVal sBlockID As String, ByVal oDP As CNSDPBase, oIndicators As CIndicatorLibBase, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal nEntryRec As Integer, ByVal anLongScore() As Short, ByVal anShortScore() As Short, ByRef nExitRec As Integer) As Boolean
    Function TestVBA_Strategy(ByVal sStrategyName As String, ByVal sBlockID As String, ByVal oDP As CNSDPBase, oIndicators As CIndicatorLibBase, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal anLongScore() As Short, ByVal anShortScore() As Short) As Boolean()

    'Order support
    Function ConditionSummary() As String
    ''' <summary>
    ''' Takes exactly the arguments of ITradePlanOrder.OrderSummary, with bShortHand choosing the
    ''' compact text form.
    ''' </summary>
    Function OrdersSummary(ByVal bInTrade As Boolean, ByVal fInitialQuantity As Single, ByVal oDP As CNSDPBase, ByVal nRec As Integer, ByVal bShortHand As Boolean) As String

    'Misc
    Function ValidateCondition(ByVal nCurrentStep As Integer, ByVal nCurrentCondition As Integer, ByVal nTotalSteps As Integer, ByRef sError As String) As Boolean

    'Stop support
    Sub RefreshStopInfo()

    'Methods
    Function NeedsCurrentData() As Boolean
    Function HasAdjustableOrders() As Boolean

    'Order support 2
    Function OrderByNumber(ByVal sOrderNumber As String) As ITradePlanOrder
    Function OrderByToken(ByVal sOrderNumber As String) As ITradePlanOrder
    Sub RemoveOrderByNumber(ByVal sOrderNumber As String)
    Sub RemoveOrderByToken(ByVal sOrderToken As String)
    Function SubmittedOrders() As List(Of ITradePlanOrder)
    Function ExecutedOrders() As List(Of ITradePlanOrder)
    Function LegOrders(ByVal nLegID As Integer) As List(Of ITradePlanOrder)
    Function Orders() As List(Of ITradePlanOrder)
    Function OrdersCopy() As List(Of ITradePlanOrder)

    'Properties
    <Guid("EA20CB57-D623-4047-8E39-41B329D2BE9B")> Enum enuConditionType
        enuUndefined = 0
        enuVirtual = 1
        enuOrder = 2
        enuBoth = 3
    End Enum
    ''' <summary>
    ''' enuNone is -1 rather than 0, so an uninitialised field of this type defaults to enuStop (0),
    ''' not enuNone. To get enuNone, assign it explicitly.
    ''' </summary>
    <Guid("6DD9404D-C733-4220-8F53-5D79806E9E9B")> Enum enuVirtualType
        enuNone = -1
        enuStop = 0
        enuIndicator = 1
        enuSystem = 2
        enuVBA = 3
    End Enum
    ''' <summary>
    ''' Parameter names and values sit in two parallel arrays declared on one line, with nNumParams
    ''' as a separate count. Because the structure is nested in the interface, outside code refers
    ''' to it as ITradeCondition.TypeStopInfo.
    ''' </summary>
    <Guid("6D97C8D4-915B-4e66-8345-784D71A068BE")> Structure TypeStopInfo
        Dim sName As String
        Dim nNumParams As Integer
        Dim asParamNames() As String, afParamValues() As Single
        Dim nEntryCalcOption As INSStops.enuEntryCalcOptions
        Dim bUseClosePrice As Boolean
        Dim nUnit As enuPriceUnit
    End Structure
    Property ConditionType() As enuConditionType
    Property VirtualType() As enuVirtualType
    Property ConditionMet() As Boolean
    Property Satisfied() As Boolean
    Property DateSatisfied() As Date
    Property DateModified() As Date
    Property PriorDateModified() As Date
    ''' <summary>
    ''' The same Adjusting and AdjustedOffset pair also appears on ITradePlanOrder, so a condition
    ''' and each of its orders carry their own values.
    ''' </summary>
    Property Adjusting() As Boolean
    Property AdjustedOffset() As Double
    Property CurrentLevel() As Double
    Property NextLevel() As Double
    ''' <summary>
    ''' Stop is bracketed because it is a VB keyword; callers still write cond.Stop.
    ''' </summary>
    Property [Stop]() As CStopBase
    ''' <summary>
    ''' A structure property returns a copy, so changing cond.StopInfo.sName in place does not
    ''' change the condition. Read the structure into a variable, edit it, and assign it back.
    ''' </summary>
    Property StopInfo() As TypeStopInfo
    Property NextStep() As Integer
    Property VBARule() As String
    Property StopAlwaysActive() As Boolean
    Property SimBasedTesting() As Boolean
End Interface

''' <summary>
''' Unlike steps and conditions, orders persist and clone without a stop collection or utility.
''' </summary>
<Guid("26B7B14F-9132-477B-A464-B9A56F00E413")> Public Interface ITradePlanOrder
    'Persistence support
    Sub ToBinary(ByVal oWriter As BinaryWriter)
    Sub FromBinary(ByVal oReader As BinaryReader)

    'Drawing support
    Function OrderSummary(ByVal bInTrade As Boolean, ByVal fInitialQuantity As Single, ByVal oDP As CNSDPBase, ByVal nRec As Integer, ByVal bShortHand As Boolean) As String

    'General Support
    Function Clone() As ITradePlanOrder
    Function CompareTo(ByVal oTPOrder As ITradePlanOrder) As Integer 'returns -1 or 1 (does not return 0, therefore sortable!)
    Sub CopyOrderDetails(ByVal oTradePlanOrder As ITradePlanOrder)

    'Misc
    Function ValidateOrder(ByVal nCurrentStep As Integer, ByVal nCurrentCondition As Integer, ByVal nTotalSteps As Integer, ByRef sError As String) As Boolean

    'Option support
    Function GetOptionContract(ByVal oDP As CNSDPBase, ByVal nRec As Integer) As IOption

    'Properties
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
    Property OptionOffsetAmount() As Single
    Property OptionContract() As IOption
    ''' <summary>
    ''' Stop and limit offsets each have their own direction and unit, with the amount held as a
    ''' Double in StopOffset and LimitOffset.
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
    Property TimeLimit() As Int32
    Property Adjusting() As Boolean
    Property AdjustedOffset() As Double
    ''' <summary>
    ''' The TriggerAtTime flag goes with the TriggerTime date below.
    ''' </summary>
    Property TriggerAtTime() As Boolean
    Property AllorNone() As Boolean
    Property TriggerTime() As Date
    Property StopTriggered() As Boolean
End Interface

''' <summary>
''' AddOrder and AddStop take one value for each matching indexed property below: index, step,
''' abbreviation, level and loss type, plus an error flag for orders and a price-based flag for
''' stops. AddStepRecord matches StepRecs, and all the indexed read-only properties read by nIndex.
''' </summary>
<Guid("53B568F5-7E97-420D-BE8A-CA77E435A20B")> Public Interface ITradePlanState
    'Methods
    Sub AddStepRecord(ByVal nRec As Integer)
    ''' <summary>
    ''' fStopLevel is a Single, while StopLevel reads back as a Double. The widening can show extra
    ''' digits, for example 1.1F reads back as about 1.10000002384.
    ''' </summary>
    Sub AddStop(ByVal nStopIndex As Integer, ByVal nStopStep As Integer, ByVal sStopAbbrev As String, ByVal fStopLevel As Single, ByVal bPriceBased As Boolean, ByVal bStopLossType As Boolean)
    Sub AddOrder(ByVal nOrderIndex As Integer, ByVal nOrderStep As Integer, ByVal sOrderAbbrev As String, ByVal dOrderLevel As Double, ByVal bOrderError As Boolean, ByVal bOrderLossType As Boolean)
    Sub Terminate()

    'Properties
    Property Periodicity() As enuPeriodicity
    Property Compression() As Int16
    Property LastEntryPrice() As Double
    Property LastOrderAbbrev() As String
    Property InitialError() As Boolean
    Property NumSteps() As Integer
    Property NumOrders() As Integer
    Property NumStops() As Integer
    Property IsLong() As Boolean
    Property Active() As Boolean
    Property Exists() As Boolean
    Property EditMode() As Boolean
    Property CurrentStep() As Integer
    Property CurrentCondition() As Integer
    ''' <summary>
    ''' OrderAbbrev is the Default property, so state(i) returns the order abbreviation at i.
    ''' </summary>
    Default ReadOnly Property OrderAbbrev(ByVal nIndex As Integer) As String
    ReadOnly Property OrderIndexes(ByVal nIndex As Integer) As Integer
    ReadOnly Property OrderLevel(ByVal nIndex As Integer) As Double
    ReadOnly Property OrderLossType(ByVal nIndex As Integer) As Boolean
    ReadOnly Property OrderError(ByVal nIndex As Integer) As Boolean
    ReadOnly Property StopAbbrev(ByVal nIndex As Integer) As String
    ReadOnly Property StopIndexes(ByVal nIndex As Integer) As Integer
    ReadOnly Property StopLevel(ByVal nIndex As Integer) As Double
    ReadOnly Property StopLossType(ByVal nIndex As Integer) As Boolean
    ReadOnly Property PriceBased(ByVal nIndex As Integer) As Boolean
    ReadOnly Property StepRecs(ByVal nIndex As Integer) As Integer
    ReadOnly Property OrderSteps(ByVal nIndex As Integer) As Integer
    ReadOnly Property StopSteps(ByVal nIndex As Integer) As Integer
End Interface

''' <summary>
''' Inherits IDisposable, so owners should call Dispose or use a Using block. Plans are keyed by
''' symbol, country, exchange and symbol type, and the account-scoped methods put an account name
''' first.
''' </summary>
<Guid("6FB5CF53-D5BE-4C38-BAB8-46BA7452803E")> Public Interface ITradePlanManager
    Inherits IDisposable

    'Methods
    Function HasActiveTradePlan(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
    Function NumActiveTradeplans(ByVal sAccountName As String) As Integer
    ''' <summary>
    ''' Returns an Integer and fills four ByRef arrays, one for each part of the symbol key.
    ''' </summary>
    Function ActiveTradeplanSymbols(ByVal sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer
    Function ActiveTradePlan(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As ITradePlan
    Function ActiveTradePlanClone(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As ITradePlan
    Function TradePlan(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As ITradePlan
    Function TradePlanState(ByVal oDP As CNSDPBase, ByVal fAdjuster As Single) As ITradePlan.TypeTradePlanState
    ''' <summary>
    ''' CreateTradePlan and the Auto and Fulcrum variants take a data object, entry record and entry
    ''' price, while CreateTradePlanAutoEx takes only a symbol and country. All of them report
    ''' failure through the Boolean result and ByRef sError.
    ''' </summary>
    Function CreateTradePlan(ByVal oDP As CNSDPBase, ByVal nEntryRec As Integer, ByVal dEntryPrice As Double, ByVal nOrderAction As IOrder.enuOrderAction, ByVal sProfile As String, ByVal bDragging As Boolean, ByRef sError As String) As Boolean
    Function CreateTradePlanAuto(ByVal oDP As CNSDPBase, ByVal nEntryRec As Int32, ByVal dEntryPrice As Double, ByVal sProfile As String, ByVal sTemplate As String, ByVal sAccountName As String, ByVal nOrderAction As IOrder.enuOrderAction, ByVal fQuantity As Single, ByVal bApplyToPosition As Boolean, ByRef sError As String) As Boolean
    Function CreateTradePlanFromFulcrum(ByVal oDP As CNSDPBase, ByVal nEntryRec As Int32, ByVal dEntryPrice As Double, ByVal sProfile As String, ByVal sTemplate As String, ByVal sAccountName As String, ByVal nOrderAction As IOrder.enuOrderAction, ByVal fQuantity As Single, ByVal bEdit As Boolean, ByRef sError As String) As Boolean
    Function CreateTradePlanAutoEx(ByVal sProfile As String, ByVal sTemplate As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sAccountName As String, ByVal nOrderAction As IOrder.enuOrderAction, ByVal fQuantity As Single, ByRef sError As String) As Boolean
    Function EditTradePlan(ByVal oDP As CNSDPBase, ByVal dCurrentPrice As Double, ByRef sError As String) As Boolean
    Sub ClearCompletedPlan(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    Sub CloseEditSession(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    Sub CloseAnyEditSession()
    Function CompletedPlans(ByVal sAccountName As String, ByRef aoTradePlans() As ITradePlan) As Integer
    Function UnapplyTradePlan(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef sError As String) As Boolean
    Function CloseAllTradePlans(ByRef sError As String) As Boolean
    Function CloseAllTradePlansInAccount(ByVal sAccount As String, ByRef sError As String) As Boolean
    Function CloseTradePlan(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef sError As String) As Boolean
    Function EmptyTemplate() As ITradePlanTemplate
    Function CreateTemplate(ByVal nTarget As ITradePlanTemplate.enuTemplateTarget, ByRef sError As String) As Boolean
    ''' <summary>
    ''' EditTemplate has three overloads: by name with sError, by ByRef template, and by ByRef
    ''' template with entry type and strategy details. The ByRef forms let the implementation
    ''' replace the caller's template reference.
    ''' </summary>
    Function EditTemplate(ByVal sTemplate As String, ByVal bFulcrum As Boolean, ByRef sError As String) As Boolean
    Function EditTemplate(ByRef oTemplate As ITradePlanTemplate, ByVal bFulcrum As Boolean) As Boolean
    Function EditTemplate(ByRef oTemplate As ITradePlanTemplate, ByRef nEntryType As ITradePlan.enuEntryType, ByVal sStrategyName As String, ByVal bFulcrum As Boolean, ByVal delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter, bBlockReadOnly As Boolean) As Boolean
    Function SaveTemplate(ByVal oTemplate As ITradePlanTemplate, ByRef sError As String) As Boolean
    Sub CacheTemplates()
    Sub UpdateTemplateInCache(ByVal sTemplateName As String, ByVal oTemplate As ITradePlanTemplate)
    ''' <summary>
    ''' TemplateNames and Templates each have an unfiltered overload and one that takes an
    ''' enuTemplateTarget.
    ''' </summary>
    Function TemplateNames() As List(Of String)
    Function TemplateNames(ByVal nTarget As ITradePlanTemplate.enuTemplateTarget) As List(Of String)
    Function Templates() As List(Of ITradePlanTemplate)
    Function Templates(ByVal nTarget As ITradePlanTemplate.enuTemplateTarget) As List(Of ITradePlanTemplate)
    ''' <summary>
    ''' AdjustOrder and ReplaceOrder, and AdjustStop and ReplaceStop, take the same locating
    ''' arguments, and only the Replace forms return a Boolean with sError. For stops, fThreshold
    ''' and fStopLevel are ByRef, so the caller's values can be updated.
    ''' </summary>
    Sub AdjustOrder(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal nOrder As Integer, ByVal dLevel As Double, ByVal bStopPrice As Boolean)
    Function ReplaceOrder(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal nOrder As Integer, ByVal dLevel As Double, ByVal bStopPrice As Boolean, ByRef sError As String) As Boolean
    Sub AdjustStop(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal bThreshold As Boolean, ByRef fThreshold As Single, ByRef fStopLevel As Single)
    Function ReplaceStop(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal bThreshold As Boolean, ByRef fThreshold As Single, ByRef fStopLevel As Single, ByRef sError As String) As Boolean
    Sub ShowStopDetails(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nStopIndex As Integer)
    Function TradePlanTemplate(ByVal sTemplateName As String) As ITradePlanTemplate
    ''' <summary>
    ''' Binary restore comes in three forms: a template, a plan, and a plan through
    ''' TradePlanFromPriorBinary, which also takes sVersionFrom as a string.
    ''' </summary>
    Function TemplateFromBinary(ByVal oBin As BinaryReader) As ITradePlanTemplate
    Function TradePlanFromBinary(ByVal oBin As BinaryReader) As ITradePlan
    Function TradePlanFromPriorBinary(ByVal oBin As BinaryReader, ByVal sVersionFrom As String) As ITradePlan
    Function CloneTradePlan(ByVal oTradePlan As ITradePlan) As ITradePlan
    Function CloneTemplate(ByVal oTemplate As ITradePlanTemplate) As ITradePlanTemplate
    Sub RemovePlansByAccount(ByVal sAccountName As String)
    Function ManageTemplates(ByVal bModal As Boolean, ByRef sError As String) As Boolean
    Sub UpdateSDKCollections()
    ''' <summary>
    ''' DrawIntoBuffers, DrawBuffers, DestroyPlot, ChevronAreaWidth and the Default GraphObject
    ''' property are all keyed by the same sChartID string.
    ''' </summary>
    Sub DrawIntoBuffers(ByVal oDP As CNSDPBase, ByVal oPlot As CSystemPlotBase, ByVal sChartID As String)
    Sub DrawBuffers(ByVal sChartID As String)
    Sub DestroyPlot(ByVal sChartID As String)
    Sub ProcessTradePlans(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Int16)
    Sub SynchTradePlans()
    Sub ClearVBAFolder()
    ''' <summary>
    ''' Reports failure both as an enuValidationError code and as a message in sError, through ByRef
    ''' arguments.
    ''' </summary>
    Function ValidateTradePlan(ByVal oTradePlan As ITradePlan, ByVal oOrderSupport As IOrderSupport, ByVal bRequireBrokerStop As Boolean, ByVal bValidateQuantity As Boolean, ByRef nError As ITradePlan.enuValidationError, ByRef sError As String) As Boolean
    Sub TranslatePlan(ByRef oTradePlan As ITradePlan)
    Function ChevronAreaWidth(ByVal sChartID As String, ByVal oPicture As IOTPicture, ByVal oDP As CNSDPBase) As Integer
    Function GetPositionInfo(ByVal oTradePlan As ITradePlan, ByVal oDP As CNSDPBase) As CPositionInfo()
    Sub ShowOptionChain(ByVal oDP As COTDPBase, ByRef oWindowinfo As IWindowInfo)
    Function ShowOptionFinder(ByVal oDP As CNSDPBase, ByVal oGraph As IOTGraph) As Boolean
    Function UpdateOptionFinder(ByVal oDP As CNSDPBase, ByVal oGraph As IOTGraph) As Boolean
    Sub CloseOptionFinder(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    Function TradeIDs() As List(Of Int64)

    'Properties
    WriteOnly Property BrokerageDB() As Object
    ReadOnly Property DefaultTemplate() As String
    Default ReadOnly Property GraphObject(ByVal sChartID As String) As CGraphBase
    ReadOnly Property FulcrumManager As IFulcrumManager
End Interface

''' <summary>
''' A template pairs a LongPlan and a ShortPlan, with CopyLong as a flag beside them. FromBinary
''' takes the trade context and the stop collection first and the reader last, the reverse of
''' ITradeStep's order.
''' </summary>
<Guid("C9F71F32-400D-4C1F-96A3-1C4001C93675")> Public Interface ITradePlanTemplate
    'Persistence support
    Sub ToBinary(ByVal oWriter As BinaryWriter)
    Sub FromBinary(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Int16, ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility, ByVal oReader As BinaryReader)

    'General Support
    Function Clone(ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility) As ITradePlanTemplate
    Function CompareTo(ByVal oTemplate As ITradePlanTemplate) As Integer 'returns -1, 0 or 1 based on TemplateName alone

    'Misc
    Sub SetTradeInfo(ByVal sAccountName As String, ByVal fInitialQuantity As Single, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Int16)

    'Validation
    Function Validate(ByVal oOrderSupport As IOrderSupport, ByRef nError As ITradePlan.enuValidationError, ByRef sError As String) As Boolean
    Function ValidateForStrategies(ByRef nError As ITradePlan.enuValidationError, ByRef sError As String) As Boolean

    'Properties
    <Guid("C58B8B64-5965-4947-85A1-6F90D2C895D5")> Enum enuOptionsClass
        enuBullishBearish
        enuNeutral
    End Enum
    ''' <summary>
    ''' enuStocksFutures is 0, so it is what an unset Target holds.
    ''' </summary>
    <Guid("7D084FAA-9B47-4e05-A26A-F235667A4FF2")> Enum enuTemplateTarget
        enuStocksFutures
        enuOptions
    End Enum
    Property TemplateName() As String
    Property Target() As enuTemplateTarget
    Property OptionsClass() As enuOptionsClass
    Property CopyLong() As Boolean
    Property LongPlan() As ITradePlan
    Property ShortPlan() As ITradePlan
End Interface
#End Region

#Region "Plot template"
''' <summary>
''' sProgID is marshaled as a BSTR. oPlottable is an interface reference, so copying this structure
''' shares the same plottable object.
''' </summary>
<Guid("2D475DC7-B08A-4ED8-92C3-6A2EA27C1000")> Public Structure TypePlotTemplate
    Dim nType As enuPlotType
    <MarshalAs(UnmanagedType.BStr)> Dim sProgID As String
    Dim oPlottable As INSPlottable
    Dim nPlotarea As enuPCDChartZone
End Structure
#End Region
