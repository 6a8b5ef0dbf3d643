' Central contract for trade plans: creating them from charts, strategies, templates or
' automation, editing their orders and stops, closing them, and reading plans and templates from
' binary. Plans are looked up by account plus the full symbol identity (symbol, country, exchange,
' symbol type), so most lookups take that whole tuple. It inherits IDisposable, so its owner must
' dispose it. Most creation, editing and closing calls return Boolean and pass back a message
' through ByRef sError.
Imports System.Runtime.InteropServices

<Guid("08583177-A651-47BC-B170-7F04EB7968FA")> _
Public Interface ITradePlanManager
    Inherits IDisposable

    ''' <summary>
    ''' Pairs basket or single symbol with either a dollar amount or a percentage of BP. The numbers
    ''' do not follow one pattern: basket is percent at 0 and dollar at 1, but symbol is dollar at 2
    ''' and percent at 3. Stored or compared values must therefore use the member names, not an
    ''' assumed order.
    ''' </summary>
    <Guid("EA0F4F4A-9EF7-4311-9532-ED4855B7730D")> _
    Enum enuInvestmentMethod
        enuBasketPercOfBP = 0
        enuBasketDollar = 1
        enuSymbolDollar = 2
        enuSymbolPercOfBP = 3
    End Enum

#Region "Trade Plan Functions"

    ''' <summary>
    ''' Takes the same account-plus-symbol key as TradePlan and ActiveTradePlan and answers only
    ''' whether an active plan exists.
    ''' </summary>
    Function HasActiveTradePlan(ByVal sAccount As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
    Function NumActiveTradeplans(ByVal sAccountName As String) As Integer
    ''' <summary>
    ''' Fills four parallel ByRef arrays, one entry per active plan's symbol, and returns how many
    ''' were filled.
    ''' </summary>
    Function ActiveTradeplanSymbols(ByVal sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer
    Function ActiveTradePlan(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As ITradePlan
    ''' <summary>
    ''' Same key as ActiveTradePlan; kept as a separate call so callers can ask for a clone rather
    ''' than the plan itself.
    ''' </summary>
    Function ActiveTradePlanClone(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As ITradePlan
    Function TradePlan(ByVal sAccount As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As ITradePlan
    ''' <summary>
    ''' Keyed by a data provider and an fAdjuster factor rather than by account and symbol, and
    ''' returns the nested ITradePlan.TypeTradePlanState.
    ''' </summary>
    Function TradePlanState(ByVal oDP As CNSDPBase, ByVal fAdjuster As Single) As ITradePlan.TypeTradePlanState

    ''' <summary>
    ''' Each creation call takes the entry bar as nEntryRec and the entry price as dEntryPrice. The
    ''' calls differ in where order details come from: an action and profile here, template and
    ''' strategy in CreateTradePlanAuto, a CTypePlaceOrderDetails in CreateTradePlanFromChart, and a
    ''' template with an edit flag in CreateTradePlanFromFulcrum.
    ''' </summary>
    Function CreateTradePlan(ByVal oDP As CNSDPBase, ByVal nEntryRec As Integer, ByVal dEntryPrice As Double, ByVal nOrderAction As IOrder.enuOrderAction, ByVal sProfile As String, ByVal bDragging As Boolean, ByVal bAllowAutoTrade As Boolean, ByRef sError As String) As Boolean
    Function CreateTradePlanAuto(ByVal oDP As CNSDPBase, ByVal nEntryRec As Integer, ByVal dEntryPrice As Double, ByVal sProfile As String, ByVal sTemplate As String, ByVal sStrategy As String, ByVal sAccountName As String, ByVal nOrderAction As IOrder.enuOrderAction, ByVal fQuantity As Single, ByVal bApplyToPosition As Boolean, ByVal sSource As String, ByRef sError As String) As Boolean
    Function CreateTradePlanFromChart(ByVal oDP As CNSDPBase, ByVal nEntryRec As Integer, ByVal dEntryPrice As Double, ByVal sProfile As String, ByVal oOrder As CTypePlaceOrderDetails, ByRef sError As String) As Boolean
    ''' <summary>
    ''' Reports only success or failure, with no error text.
    ''' </summary>
    Function AddOrderToTradePlan(ByVal oDP As CNSDPBase, ByVal oOrder As CTypePlaceOrderDetails) As Boolean
    Function CreateTradePlanFromFulcrum(ByVal oDP As CNSDPBase, ByVal nEntryRec As Integer, ByVal dEntryPrice As Double, ByVal sProfile As String, ByVal sTemplate As String, ByVal sAccountName As String, ByVal nOrderAction As IOrder.enuOrderAction, ByVal fQuantity As Single, ByVal bEdit As Boolean, ByRef sError As String) As Boolean
    ''' <summary>
    ''' Works without a data provider, identifying the symbol only by symbol and country.
    ''' </summary>
    Function CreateTradePlanAutoEx(ByVal sProfile As String, ByVal sTemplate As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sAccountName As String, ByVal nOrderAction As IOrder.enuOrderAction, ByVal fQuantity As Single, ByRef sError As String) As Boolean
    ''' <summary>
    ''' Takes the current price and bAddStop, and reports failure through sError.
    ''' </summary>
    Function EditTradePlan(ByVal sAccount As String, ByVal oDP As CNSDPBase, ByVal dCurrentPrice As Double, ByVal bAddStop As Boolean, ByRef sError As String) As Boolean
    Sub ClearCompletedPlan(ByVal sAccount As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    ''' <summary>
    ''' Closes the edit session for one symbol; CloseAnyEditSession takes no symbol at all.
    ''' </summary>
    Sub CloseEditSession(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    Sub CloseAnyEditSession()
    ''' <summary>
    ''' Fills aoTradePlans ByRef for one account and returns its count.
    ''' </summary>
    Function CompletedPlans(ByVal sAccountName As String, ByRef aoTradePlans() As ITradePlan) As Integer

    ''' <summary>
    ''' UnapplyTradePlan and CloseTradePlan use the same account-and-symbol key. CloseTradePlan adds
    ''' bUI, and the two CloseAll calls narrow either to nothing or to one account.
    ''' </summary>
    Function UnapplyTradePlan(ByVal sAccount As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef sError As String) As Boolean
    Function CloseAllTradePlans(ByRef sError As String) As Boolean
    Function CloseAllTradePlansInAccount(ByVal sAccount As String, ByRef sError As String) As Boolean
    Function CloseTradePlan(ByVal sAccount As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bUI As Boolean, ByRef sError As String) As Boolean

#End Region

#Region "Trade Plan Template Functions"

    Function EmptyTemplate() As ITradePlanTemplate
    ''' <summary>
    ''' Creates a template for the chosen target kind; any error text comes back in sError.
    ''' </summary>
    Function CreateTemplate(ByVal nTarget As ITradePlanTemplate.enuTemplateTarget, ByRef sError As String) As Boolean
    ''' <summary>
    ''' Three overloads: by template name with error text; by ByRef template object; and by ByRef
    ''' template plus entry type, strategy name, a delegate for adding strategy-finder parameters,
    ''' and a read-only flag. ByRef lets the implementation hand back a different template object or
    ''' entry type.
    ''' </summary>
    Overloads Function EditTemplate(ByVal sTemplate As String, ByVal bFulcrum As Boolean, ByRef sError As String) As Boolean
    Overloads Function EditTemplate(ByRef oTemplate As ITradePlanTemplate, ByVal bFulcrum As Boolean) As Boolean
    Overloads Function EditTemplate(ByRef oTemplate As ITradePlanTemplate, ByRef nEntryType As ITradePlan.enuEntryType, sStrategyName As String, ByVal bFulcrum As Boolean, delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter, bBlockReadOnly As Boolean) As Boolean
    Function SaveTemplate(ByVal oTemplate As ITradePlanTemplate, ByRef sError As String) As Boolean
    ''' <summary>
    ''' CacheTemplates fills the template cache, and UpdateTemplateInCache replaces one entry by
    ''' name.
    ''' </summary>
    Sub CacheTemplates()
    Sub UpdateTemplateInCache(ByVal sTemplateName As String, ByVal oTemplate As ITradePlanTemplate)
    ''' <summary>
    ''' TemplateNames and Templates each have an overload filtered by enuTemplateTarget.
    ''' </summary>
    Overloads Function TemplateNames() As System.Collections.Generic.List(Of String)
    Overloads Function TemplateNames(ByVal nTarget As ITradePlanTemplate.enuTemplateTarget) As System.Collections.Generic.List(Of String)
    Overloads Function Templates() As System.Collections.Generic.List(Of ITradePlanTemplate)
    Overloads Function Templates(ByVal nTarget As ITradePlanTemplate.enuTemplateTarget) As System.Collections.Generic.List(Of ITradePlanTemplate)

#End Region

#Region "Trade Plan Edit'ing Functions"

    ''' <summary>
    ''' Edit calls address an order or stop by step, condition and index within the plan for oDP.
    ''' AdjustOrder is a Sub with no result, while ReplaceOrder adds bConfirm and returns Boolean
    ''' with sError.
    ''' </summary>
    Sub AdjustOrder(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal nOrder As Integer, ByVal dLevel As Double, ByVal bStopPrice As Boolean)
    Function ReplaceOrder(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal nOrder As Integer, ByVal dLevel As Double, ByVal bStopPrice As Boolean, ByVal bConfirm As Boolean, ByRef sError As String) As Boolean
    Sub CancelOrder(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nConditionIndex As Integer, ByVal nOrderIndex As Integer)
    ''' <summary>
    ''' Takes the entry level as Single and passes threshold and stop level back ByRef. ReplaceStop
    ''' adds bHasThreshold and bConfirm and reports failure in sError.
    ''' </summary>
    Sub AdjustStop(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal bThreshold As Boolean, ByVal fEntryLevel As Single, ByRef fThreshold As Single, ByRef fStopLevel As Single)
    Function ReplaceStop(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal bHasThreshold As Boolean, ByVal bThreshold As Boolean, ByVal fEntryLevel As Single, ByVal bConfirm As Boolean, ByRef fThreshold As Single, ByRef fStopLevel As Single, ByRef sError As String) As Boolean
    ''' <summary>
    ''' Removes and ShowStopDetails locate a stop by step and stop index, without a condition index.
    ''' </summary>
    Sub RemoveStop(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nStopIndex As Integer)
    Sub ShowStopDetails(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nStopIndex As Integer)

#End Region

    Function TradePlanTemplate(ByVal sTemplateName As String) As ITradePlanTemplate
    ''' <summary>
    ''' Three overloads: full symbol identity with periodicity and compression; the same plus a
    ''' ByRef strategy name passed back; and symbol alone, for VBAInterface's GetTradePlanTemplate.
    ''' </summary>
    Function LoadSignalTemplate(ByVal sProfile As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As ITradePlanTemplate
    Function LoadSignalTemplate(ByVal sProfile As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef sStrategy As String) As ITradePlanTemplate
    Function LoadSignalTemplate(ByVal sSymbol As String) As ITradePlanTemplate    ' specifically for GetTradePlanTemplate function in VBAInterface
    Function TemplateFromBinary(ByVal oBin As System.IO.BinaryReader) As ITradePlanTemplate
    Function TradePlanFromBinary(ByVal oBin As System.IO.BinaryReader) As ITradePlan
    ''' <summary>
    ''' Takes the version string of the stored data besides the reader, unlike TradePlanFromBinary.
    ''' </summary>
    Function TradePlanFromPriorBinary(ByVal oBin As System.IO.BinaryReader, ByVal sVersionFrom As String) As ITradePlan
    Function CloneTradePlan(ByVal oTradePlan As ITradePlan) As ITradePlan
    Function CloneTemplate(ByVal oTemplate As ITradePlanTemplate) As ITradePlanTemplate
    ''' <summary>
    ''' Removes plans for one account name.
    ''' </summary>
    Sub RemovePlansByAccount(ByVal sAccountName As String)

    ''' <summary>
    ''' bModal chooses modal display; failure text comes back in sError.
    ''' </summary>
    Function ManageTemplates(ByVal bModal As Boolean, ByRef sError As String) As Boolean

    ' *** not currently used ***
    Sub UpdateSDKCollections()
    ' *** not currently used ***

    Sub DrawIntoBuffers(ByVal oDP As CNSDPBase, ByVal oPlot As CSystemPlotBase, ByVal sChartID As String)
    ''' <summary>
    ''' DrawBuffers and DestroyPlot are keyed by the same chart ID string that DrawIntoBuffers
    ''' takes.
    ''' </summary>
    Sub DrawBuffers(ByVal sChartID As String)
    Sub DestroyPlot(ByVal sChartID As String)

    ''' <summary>
    ''' Takes one periodicity and compression per call.
    ''' </summary>
    Sub ProcessTradePlans(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    Sub SynchTradePlans()
    Sub ClearVBAFolder()
    Sub InitTradeplans()

    ''' <summary>
    ''' Reports failure both as an enum code in nError and as text in sError; bValidateQuantity lets
    ''' the quantity check be left out.
    ''' </summary>
    Function ValidateTradePlan(ByVal oTradePlan As ITradePlan, ByVal oOrderSupport As IOrderSupport, ByVal bValidateQuantity As Boolean, ByRef nError As ITradePlan.enuValidationError, ByRef sError As String) As Boolean
    ''' <summary>
    ''' The plan is ByRef here and in ApplyTradePlanToPosition, so either call may replace the
    ''' caller's reference.
    ''' </summary>
    Sub TranslatePlan(ByRef oTradePlan As ITradePlan)
    Function ApplyTradePlanToPosition(ByVal oPositionMgr As IPositionManager, ByVal oDP As CNSDPBase, ByRef oTradePlan As ITradePlan) As Boolean

    ''' <summary>
    ''' Takes the chart ID, a picture and a data provider, and returns a width in whatever unit that
    ''' picture uses.
    ''' </summary>
    Function ChevronAreaWidth(ByVal sChartID As String, ByVal oPicture As IOTPicture, ByVal oDP As CNSDPBase) As Integer
    ''' <summary>
    ''' Returns one list of position info for a given plan and data provider.
    ''' </summary>
    Function GetPositionInfo(ByVal oTradePlan As ITradePlan, ByVal oDP As CNSDPBase) As System.Collections.Generic.List(Of CPositionInfo)

    ''' <summary>
    ''' Option chain calls take a COTDPBase rather than a CNSDPBase.
    ''' </summary>
    Sub DumpOptionChain(ByVal oDP As COTDPBase, ByVal sPath As String, ByVal dDate As Date)
    ''' <summary>
    ''' oWindowinfo is ByRef, so it can pass back the window that was shown.
    ''' </summary>
    Sub ShowOptionChain(ByVal oDP As COTDPBase, ByVal nRec As Integer, ByVal fStockPrice As Single, ByVal bAddOptionToSelectedGroup As Boolean, ByVal sGroup As String, ByVal sName As String, ByRef oWindowinfo As IWindowInfo)
    Function ShowOptionFinder(ByVal oDP As CNSDPBase, ByVal oGraph As IOTGraph) As Boolean
    ''' <summary>
    ''' bBaseThrottle and bReopen pick the variant of the throttle display; the start date sets
    ''' where it begins.
    ''' </summary>
    Sub ShowTradeThrottle(ByVal dStartDate As Date, ByVal bBaseThrottle As Boolean, ByVal bReopen As Boolean)
    Sub StartLabSession()
    Sub ShowQuickTrade(ByVal oDP As CNSDPBase)
    Sub UpdateQuickTrade(ByVal oDP As CNSDPBase)
    Sub CloseTradeThrottle(ByVal bWarn As Boolean)
    Sub SetAutoTrade(ByVal bOn As Boolean)
    Sub RefreshTradeThrottle(ByVal bUpdateMarketState As Boolean)
    ''' <summary>
    ''' bAllThrottleTrades chooses all trades; otherwise sThrottleID and sAccount narrow the set.
    ''' </summary>
    Sub CloseThrottleTrades(ByVal bAllThrottleTrades As Boolean, ByVal sThrottleID As String, ByVal sAccount As String)

    ''' <summary>
    ''' Takes five parallel ByRef arrays of symbol identity and names for one group.
    ''' </summary>
    Sub DisplayBasketUI(ByVal sGroup As String, ByRef asSymbol() As String, ByRef asCountry() As String, ByRef asExchange() As String, ByRef anSymbolType() As enuSymbolType, ByRef asName() As String)
    ''' <summary>
    ''' Like CloseThrottleTrades, a flag chooses all baskets; otherwise basket and account narrow
    ''' the set.
    ''' </summary>
    Sub CloseBasket(ByVal bAllBaskets As Boolean, ByVal sBasket As String, ByVal sAccount As String)

#Region "Grouping Stuff"

    ''' <summary>
    ''' Each grouping test takes a broker name and one position. IsAutoTradeTrade also passes a date
    ''' back through ByRef. SetGroupings works on a whole position collection at once.
    ''' </summary>
    Function IsBasketTrade(ByVal sBroker As String, ByVal oPosition As IPosition) As Boolean
    Function IsThrottleTrade(ByVal sBroker As String, ByVal oPosition As IPosition) As Boolean
    Function IsAutoTradeTrade(ByVal sBroker As String, ByVal oPosition As IPosition, ByRef dAutoTradePositionsDate As Date) As Boolean
    Function GetBasketID(ByVal sBroker As String, ByVal oPosition As IPosition) As String
    Function GetThrottleID(ByVal sBroker As String, ByVal oPosition As IPosition) As String
    Sub SetGroupings(ByVal sBroker As String, ByVal colPositions As IPositionCollection)

#End Region

    Function UpdateOptionFinder(ByVal oDP As CNSDPBase, ByVal oGraph As IOTGraph) As Boolean
    ''' <summary>
    ''' Trade IDs are Long, wider than the Integer ids used elsewhere.
    ''' </summary>
    Function TradeIDs() As System.Collections.Generic.List(Of Long)
    Sub CreateSpreadPlan(ByVal oTradePlan As ITradePlan, ByVal bTemplateStyle As Boolean)
    ''' <summary>
    ''' Builds an option plan from a template at record nRec, given direction, initial quantity,
    ''' auto-trade mode and whether to refresh options data first.
    ''' </summary>
    Function FindOptionPlan(ByVal oTemplate As ITradePlanTemplate, ByVal oDP As COTDPBase, ByVal nRec As Integer, ByVal bLong As Boolean, ByVal fInitialQuantity As Single, ByVal bAutoTrade As Boolean, ByVal bUpdateOptionsData As Boolean) As ITradePlan
    ''' <summary>
    ''' Takes trades in the same SortedList(Of String, TypeThrottleTrade) shape that the
    ''' ThrottleTrades property exposes; bUseCustomThrottleID switches ID handling.
    ''' </summary>
    Sub SubmitOmniFundsTrades(ByVal colTrades As SortedList(Of String, TypeThrottleTrade), ByVal bCloseTrades As Boolean, ByVal sTradePlan As String, ByVal bUseCustomThrottleID As Boolean)
    Sub SetChokeToOmniFundsTrades()
    Function LoadTemplateFromStrategy(ByVal sStrategy As String) As ITradePlanTemplate
    ''' <summary>
    ''' Returns Boolean for a template passed in.
    ''' </summary>
    Function EnsureConditions(ByVal oTemplate As ITradePlanTemplate) As Boolean
    Sub SetOTUtility(ByVal oOTUtility As IOTUtility)
    Sub CleanupOmniLanguage()

    ''' <summary>
    ''' Write-only and typed Object, so callers can set it but never read it back.
    ''' </summary>
    WriteOnly Property BrokerageDB() As Object
    ReadOnly Property DefaultTemplate() As String
    ''' <summary>
    ''' Default property indexed by chart ID, so manager(sChartID) returns that chart's CGraphBase.
    ''' </summary>
    Default ReadOnly Property GraphObject(ByVal sChartID As String) As CGraphBase
    ReadOnly Property FulcrumManager() As IFulcrumManager
    ReadOnly Property ThrottleTrades As SortedList(Of String, TypeThrottleTrade)
    ReadOnly Property OmniFundsUsesSignalsOrPatterns As Boolean
    ''' <summary>
    ''' The only read-write property here; the others are read-only, apart from the write-only
    ''' BrokerageDB.
    ''' </summary>
    Property OmniFundsAborted() As Boolean

End Interface
