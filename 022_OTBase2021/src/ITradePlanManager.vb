' Declares the central COM-visible trade plan manager, which creates, edits, validates, applies,
' processes, plots and closes trade plans and manages their templates. Active plans are keyed by
' account name plus symbol, country, exchange and symbol type. Order and stop actions take a data
' provider and index down through step, condition and order or stop, matching the nesting of
' ITradeStep and ITradeCondition. It also covers option chains, throttle and basket trades,
' position grouping, and binary loading and cloning of plans and templates.
Imports System.Runtime.InteropServices

Imports OTBase2021.ITradePlan
Imports OTBase2021.IOrder
Imports System.IO
Imports System.Collections.Generic

''' <summary>
''' Guid fixes the COM interface identity, so changing it cuts off clients built against the old
''' one. The inherited IDisposable gives callers Dispose to end the manager's use.
''' </summary>
<Guid("7512CADC-FFDD-4546-BBF5-C6224C2518A2")> Public Interface ITradePlanManager

	Inherits IDisposable

	''' <summary>
	''' The values run 0 basket PercOfBP, 1 basket dollar, 2 symbol dollar, 3 symbol PercOfBP. The
	''' two PercOfBP values (0 and 3) share no bit, so compare against named members rather than
	''' masking.
	''' </summary>
	<Guid("91D78DC1-8293-4367-9F68-6F99A240D646")> Enum enuInvestmentMethod
		enuBasketPercOfBP = 0
		enuBasketDollar = 1
		enuSymbolDollar = 2
		enuSymbolPercOfBP = 3
	End Enum

	''' <summary>
	''' WriteOnly means the brokerage database object can be handed in but never read back through
	''' this interface. As Object, it is late bound.
	''' </summary>
	WriteOnly Property BrokerageDB As Object
	ReadOnly Property DefaultTemplate As String

	' Trade Plan Creation Functions...
	Function HasActiveTradePlan(ByVal sAccount As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
	Function NumActiveTradeplans(ByVal sAccountName As String) As Integer
	''' <summary>
	''' This returns an Integer and fills four parallel ByRef arrays, in which index i of each array
	''' describes the same instrument.
	''' </summary>
	Function ActiveTradeplanSymbols(ByVal sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer

	Function ActiveTradePlan(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As ITradePlan
	Function ActiveTradePlanClone(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As ITradePlan


	Function TradePlan(ByVal sAccount As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As ITradePlan

	Function TradePlanState(ByVal oDP As CNSDPBase, ByVal fAdjuster As Single) As ITradePlan.TypeTradePlanState

	''' <summary>
	''' Each Create function returns a Boolean and carries its message back in ByRef sError. They
	''' differ in source: chart entry, automatic, chart order details, template, or auto-trade
	''' strategy.
	''' </summary>
	Function CreateTradePlan(ByVal oDP As OTBase2021.CNSDPBase, ByVal nEntryRec As Integer, ByVal dEntryPrice As Double, ByVal nOrderAction As OTBase2021.IOrder.enuOrderAction, ByVal sProfile As String, ByVal bDragging As Boolean, ByVal bAllowAutoTrade As Boolean, ByRef sError As String) As Boolean
	Function CreateTradePlanAuto(ByVal oDP As OTBase2021.CNSDPBase, ByVal nEntryRec As Integer, ByVal dEntryPrice As Double, ByVal sProfile As String, ByVal sTemplate As String, ByVal sStrategy As String, ByVal sAccountName As String, ByVal nOrderAction As OTBase2021.IOrder.enuOrderAction, ByVal fQuantity As Single, ByVal bApplyToPosition As Boolean, ByVal sSource As String, ByRef sError As String) As Boolean
	Function CreateTradePlanFromChart(ByVal oDP As OTBase2021.CNSDPBase, ByVal nEntryRec As Integer, ByVal dEntryPrice As Double, ByVal sProfile As String, ByVal oOrder As CTypePlaceOrderDetails, ByRef sError As String) As Boolean
	Function AddOrderToTradePlan(ByVal oDP As OTBase2021.CNSDPBase, ByVal oOrder As CTypePlaceOrderDetails) As Boolean
	Function CreateTradePlanFromFulcrum(ByVal oDP As OTBase2021.CNSDPBase, ByVal nEntryRec As Integer, ByVal dEntryPrice As Double, ByVal sProfile As String, ByVal sTemplate As String, ByVal sAccountName As String, ByVal nOrderAction As OTBase2021.IOrder.enuOrderAction, ByVal fQuantity As Single, ByVal bEdit As Boolean, ByRef sError As String) As Boolean

	Function CreateTradePlanAutoEx(ByVal sProfile As String, ByVal sTemplate As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sAccountName As String, ByVal nOrderAction As OTBase2021.IOrder.enuOrderAction, ByVal fQuantity As Single, ByRef sError As String) As Boolean
	''' <summary>
	''' Besides the sizing inputs (method, maximum equity, trade size and unit, rounding), this
	''' takes listPositions ByRef, so the implementation can replace the caller's list.
	''' </summary>
	Function CreateTradePlanFromAutoTrade(ByVal sTemplate As String, ByVal sStrategy As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sAccountName As String, ByVal nOrderAction As OTBase2021.IOrder.enuOrderAction, ByVal bMethod As Boolean, ByVal sMethod As String, ByVal fMaxEquity As Single, ByVal bUseMaxDollars As Boolean, ByVal fTradeSize As Single, ByVal nTradeSizeUnit As OTBase2021.enuTradeSizeUnit, ByVal bRoundQty As Boolean, ByVal nRoundQty As Integer, ByRef listPositions As List(Of CPositionInfo), ByRef sError As String) As Boolean
	Function EditTradePlan(ByVal sAccount As String, ByVal oDP As OTBase2021.CNSDPBase, ByVal dCurrentPrice As Double, ByVal bAddStop As Boolean, ByRef sError As String) As Boolean

	''' <summary>
	''' ClearCompletedPlan takes the full account and instrument key, while CloseEditSession omits
	''' the account, so an edit session is named by instrument alone.
	''' </summary>
	Sub ClearCompletedPlan(ByVal sAccount As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
	Sub CloseEditSession(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
	Sub CloseAnyEditSession()
	Function CompletedPlans(ByVal sAccountName As String, ByRef aoTradePlans() As ITradePlan) As Integer

	Function UnapplyTradePlan(ByVal sAccount As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef sError As String) As Boolean
	''' <summary>
	''' Close operations narrow in scope from every plan, to one account, to one instrument in one
	''' account. Each returns a Boolean and passes back sError.
	''' </summary>
	Function CloseAllTradePlans(ByRef sError As String) As Boolean
	Function CloseAllTradePlansInAccount(ByVal sAccount As String, ByRef sError As String) As Boolean
	Function CloseTradePlan(ByVal sAccount As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bUI As Boolean, ByRef sError As String) As Boolean

	' Trade Plan Template Functions...	(Instance specific)
	Function EmptyTemplate() As ITradePlanTemplate
	''' <summary>
	''' A target (stocks and futures, options, or spreads) is given at creation and is also taken by
	''' one overload each of TemplateNames and Templates.
	''' </summary>
	Function CreateTemplate(ByVal nTarget As ITradePlanTemplate.enuTemplateTarget, ByRef sError As String) As Boolean
	Function EditTemplate(ByVal sTemplate As String, ByVal bFulcrum As Boolean, ByRef sError As String) As Boolean
	''' <summary>
	''' This overload and the next take oTemplate ByRef, so the caller's variable may point to a
	''' different template afterwards. The longest one also hands back nEntryType ByRef and takes a
	''' delegate for adding strategy finder parameters.
	''' </summary>
	Function EditTemplate(ByRef oTemplate As ITradePlanTemplate, ByVal bFulcrum As Boolean) As Boolean
       Function EditTemplate(ByRef oTemplate As ITradePlanTemplate, ByRef nEntryType As enuEntryType, ByVal sStrategyName As String, ByVal bFulcrum As Boolean, ByVal delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter, ByVal bBlockReadOnly As Boolean
                             ) As Boolean
       Function SaveTemplate(ByVal oTemplate As ITradePlanTemplate, ByRef sError As String) As Boolean
       Sub CacheTemplates()
       ''' <summary>
       ''' UpdateTemplateInCache takes a name and template, so one cached entry can be replaced
       ''' without rerunning CacheTemplates for all of them.
       ''' </summary>
       Sub UpdateTemplateInCache(ByVal sTemplateName As String, ByVal oTemplate As ITradePlanTemplate)
       Function TemplateNames() As List(Of String)
	Function TemplateNames(ByVal nTarget As ITradePlanTemplate.enuTemplateTarget) As List(Of String)
	Function Templates() As List(Of ITradePlanTemplate)
	Function Templates(ByVal nTarget As ITradePlanTemplate.enuTemplateTarget) As List(Of ITradePlanTemplate)

	' Order and Stop Functions..
	Sub AdjustOrder(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal nOrder As Integer, ByVal dLevel As Double, ByVal bStopPrice As Boolean)
	''' <summary>
	''' ReplaceOrder returns a Boolean and sError where AdjustOrder returns nothing. Both locate the
	''' order by step, condition and order index.
	''' </summary>
	Function ReplaceOrder(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal nOrder As Integer, ByVal dLevel As Double, ByVal bStopPrice As Boolean, ByRef sError As String) As Boolean
	Sub CancelOrder(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nConditionIndex As Integer, ByVal nOrderIndex As Integer)
	''' <summary>
	''' AdjustStop and ReplaceStop take fThreshold and fStopLevel ByRef, so the implementation can
	''' return changed values in them.
	''' </summary>
	Sub AdjustStop(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal bThreshold As Boolean, ByVal fEntryLevel As Single, ByRef fThreshold As Single, ByRef fStopLevel As Single)
	Function ReplaceStop(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal bThreshold As Boolean, ByVal fEntryLevel As Single, ByRef fThreshold As Single, ByRef fStopLevel As Single, ByRef sError As String) As Boolean
	''' <summary>
	''' Stops are addressed by step and stop index only, with no condition index, unlike the order
	''' functions above.
	''' </summary>
	Sub RemoveStop(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nStopIndex As Integer)
	Sub ShowStopDetails(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nStopIndex As Integer)

	' Trade Plan Communication Object Functions...	(App Wide)
	ReadOnly Property FulcrumManager As IFulcrumManager
	''' <summary>
	''' As the default property, manager(sChartID) returns the CGraphBase for that chart ID.
	''' </summary>
	Default ReadOnly Property GraphObject(ByVal sChartID As String) As CGraphBase
	Function TradePlanTemplate(ByVal sTemplateName As String) As ITradePlanTemplate
       ''' <summary>
       ''' One overload is keyed by profile, instrument, periodicity and compression; the other by
       ''' symbol alone.
       ''' </summary>
       Function LoadSignalTemplate(ByVal sProfile As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Int16) As ITradePlanTemplate
       Function LoadSignalTemplate(ByVal sSymbol As String) As ITradePlanTemplate
       Function TemplateFromBinary(ByVal oBin As System.IO.BinaryReader) As ITradePlanTemplate
	Function TradePlanFromBinary(ByVal oBin As System.IO.BinaryReader) As ITradePlan
	''' <summary>
	''' Unlike TradePlanFromBinary, this also takes a sVersionFrom string for the stream it reads.
	''' </summary>
	Function TradePlanFromPriorBinary(ByVal oBin As System.IO.BinaryReader, ByVal sVersionFrom As String) As ITradePlan
	Function CloneTradePlan(ByVal oTradePlan As ITradePlan) As ITradePlan
	Function CloneTemplate(ByVal oTemplate As ITradePlanTemplate) As ITradePlanTemplate
	Sub RemovePlansByAccount(ByVal sAccountName As String)
	Function ManageTemplates(ByVal bModal As Boolean, ByRef sError As String) As Boolean
	Sub UpdateSDKCollections()

	' Trade Plan Plot Management Functions... 
	Sub DrawIntoBuffers(ByVal oDP As CNSDPBase, ByVal oPlot As CSystemPlotBase, ByVal sChartID As String)
	''' <summary>
	''' DrawBuffers and DestroyPlot take only the chart ID, so what DrawIntoBuffers stored for a
	''' chart is found by that ID alone.
	''' </summary>
	Sub DrawBuffers(ByVal sChartID As String)
	Sub DestroyPlot(ByVal sChartID As String)

	' Trade Plan Processing Functions...
	Sub ProcessTradePlans(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Int16)
	Sub SynchTradePlans()
	Sub ClearVBAFolder()
	Sub InitTradeplans()
	''' <summary>
	''' Failure is reported twice, as an enuValidationError code and as sError text.
	''' </summary>
	Function ValidateTradePlan(ByVal oTradePlan As ITradePlan, ByVal oOrderSupport As IOrderSupport, bValidateQuantity As Boolean, ByRef nError As enuValidationError, ByRef sError As String) As Boolean
	''' <summary>
	''' TranslatePlan and ApplyTradePlanToPosition take the plan ByRef, so the caller's variable may
	''' point to a different plan object after the call.
	''' </summary>
	Sub TranslatePlan(ByRef oTradePlan As ITradePlan)
	Function ApplyTradePlanToPosition(ByVal oPositionMgr As IPositionManager, ByVal oDP As CNSDPBase, ByRef oTradePlan As ITradePlan) As Boolean
	Function ChevronAreaWidth(ByVal sChartID As String, ByVal oPicture As IOTPicture, ByVal oDP As CNSDPBase) As Integer
	Function GetPositionInfo(ByVal oTradePlan As OTBase2021.ITradePlan, ByVal oDP As OTBase2021.CNSDPBase) As List(Of OTBase2021.CPositionInfo)

	' Option UI's
	Sub DumpOptionChain(ByVal oDP As COTDPBase, ByVal sPath As String, ByVal dDate As Date)
	''' <summary>
	''' The implementation may set the caller's window reference through ByRef oWindowinfo.
	''' </summary>
	Sub ShowOptionChain(ByVal oDP As COTDPBase, ByVal nRec As Integer, ByVal fStockPrice As Single, ByVal bAddOptionToSelectedGroup As Boolean, ByVal sGroup As String, ByVal sName As String, ByRef oWindowinfo As IWindowInfo)
	Function ShowOptionFinder(ByVal oDP As OTBase2021.CNSDPBase, ByVal oGraph As IOTGraph) As Boolean

	' Throttles
	Sub ShowTradeThrottle(ByVal dStartDate As Date, ByVal bBaseThrottle As Boolean, ByVal bReopen As Boolean)
	Sub StartLabSession()
       Sub ShowQuickTrade(ByVal oDP As OTBase2021.CNSDPBase)
       Sub UpdateQuickTrade(ByVal oDP As OTBase2021.CNSDPBase)
       Sub CloseTradeThrottle(ByVal bWarn As Boolean)
	Sub RefreshTradeThrottle(ByVal bUpdateMarketState As Boolean)
	Sub CloseThrottleTrades(ByVal bAllThrottleTrades As Boolean, ByVal sThrottleID As String, ByVal sAccount As String)
	''' <summary>
	''' As a SortedList keyed by String, this enumerates in key order under the default string
	''' comparer, and Add rejects a duplicate key.
	''' </summary>
	ReadOnly Property ThrottleTrades As SortedList(Of String, TypeThrottleTrade)

	' Baskets
	Sub DisplayBasketUI(ByVal sGroup As String, ByRef asSymbol() As String, ByRef asCountry() As String, ByRef asExchange() As String, ByRef anSymbolType() As enuSymbolType, ByRef asName() As String)
	''' <summary>
	''' CloseThrottleTrades and CloseBasket share one shape: a flag for all, a single ID or basket
	''' name, and the account.
	''' </summary>
	Sub CloseBasket(ByVal bAllBaskets As Boolean, ByVal sBasket As String, ByVal sAccount As String)

	' Grouping
       Function IsBasketTrade(ByVal sBroker As String, ByVal oPosition As IPosition) As Boolean
	Function IsThrottleTrade(ByVal sBroker As String, ByVal oPosition As IPosition) As Boolean
	Function IsAutoTradeTrade(ByVal sBroker As String, ByVal oPosition As IPosition, ByRef dAutoTradePositionsDate As Date) As Boolean
	''' <summary>
	''' Grouping queries take the broker and one position. GetBasketID and GetThrottleID return the
	''' group as a String, and SetGroupings works on a whole IPositionCollection for that broker.
	''' </summary>
	Function GetBasketID(ByVal sBroker As String, ByVal oPosition As IPosition) As String
	Function GetThrottleID(ByVal sBroker As String, ByVal oPosition As IPosition) As String
	Sub SetGroupings(ByVal sBroker As String, ByVal colPositions As IPositionCollection)

	' Trade Plan Option Functions...
	Function UpdateOptionFinder(ByVal oDP As OTBase2021.CNSDPBase, ByVal oGraph As IOTGraph) As Boolean
	Function TradeIDs() As List(Of Long)
	Sub CreateSpreadPlan(ByVal oTradePlan As OTBase2021.ITradePlan, ByVal bTemplateStyle As Boolean)
	Function FindOptionPlan(ByVal oTemplate As ITradePlanTemplate, ByVal oDP As OTBase2021.COTDPBase, ByVal nRec As Integer, ByVal bLong As Boolean, ByVal fInitialQuantity As Single, ByVal bAutoTrade As Boolean, ByVal bUpdateOptionsData As Boolean) As OTBase2021.ITradePlan

	' OmniFunds Integration
	Sub SubmitOmniFundsTrades(ByVal colTrades As SortedList(Of String, TypeThrottleTrade), ByVal bCloseTrades As Boolean, ByVal sTradePlan As String, ByVal bUseCustomThrottleID As Boolean)
	Sub SetChokeToOmniFundsTrades()

	Function LoadTemplateFromStrategy(ByVal sStrategy As String) As ITradePlanTemplate

	Function EnsureConditions(ByVal oTemplate As ITradePlanTemplate) As Boolean

	Sub SetOTUtility(ByVal oOTUtility As IOTUtility)
	Sub CleanupOmniLanguage()


End Interface
