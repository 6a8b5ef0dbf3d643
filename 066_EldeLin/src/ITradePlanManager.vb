' Declares the central contract for trade plans: finding active and completed plans, creating
' plans from several kinds of input, editing and closing them, handling templates, adjusting
' orders and stops, and drawing plans into chart buffers. It inherits IDisposable, so it can be
' released with Dispose or a Using block. Most lookups identify a plan by account plus symbol,
' country, exchange and symbol type. Most creators return a Boolean with the message in a ByRef
' sError. Members inside the #If Not SYSDLL blocks (option chains, throttle and basket trades,
' grouping IDs, graph objects) exist only in builds that do not define SYSDLL.
Imports System.IO
Imports System.Runtime.InteropServices

<Guid("7289CAB2-2011-44AF-A3B0-8B7CFE9681B7")>
Public Interface ITradePlanManager
    Inherits IDisposable

    'defines the enumeration for the investment methods
    <Guid("7D0FF41C-3D3F-4e4d-938F-870152F848FF")>
    Enum enuInvestmentMethod
        ''' <summary>
        ''' The implicit values run 0 to 3 in this order, so reordering the members changes their
        ''' numbers.
        ''' </summary>
        enuBasketPercOfBP
        enuBasketDollar
        enuSymbolDollar
        enuSymbolPercOfBP
    End Enum

    'active trade plans
    Function HasActiveTradePlan(ByVal sAccount As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
    Function NumActiveTradeplans(ByVal sAccountName As String) As Integer
    ''' <summary>
    ''' Fills four ByRef arrays that together describe each symbol (symbol, country, exchange, type)
    ''' and also returns an Integer, the same shape as CompletedPlans.
    ''' </summary>
    Function ActiveTradeplanSymbols(ByVal sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer
    Function ActiveTradePlan(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As ITradePlan
    ''' <summary>
    ''' Takes exactly the same keys as ActiveTradePlan; only the name and the separate method set
    ''' them apart.
    ''' </summary>
    Function ActiveTradePlanClone(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As ITradePlan
    Function TradePlan(ByVal sAccount As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As ITradePlan
    ''' <summary>
    ''' Takes a data provider and a Single adjuster and returns the plan's state as the
    ''' ITradePlan.TypeTradePlanState value.
    ''' </summary>
    Function TradePlanState(ByVal oDP As CNSDPBase, ByVal fAdjuster As Single) As ITradePlan.TypeTradePlanState

    'creating and editing trade plans
    Function CreateTradePlan(ByVal oDP As CNSDPBase, ByVal nEntryRec As Integer, ByVal dEntryPrice As Double, ByVal nOrderAction As IOrder.enuOrderAction, _
                             ByVal sProfile As String, ByVal bDragging As Boolean, ByVal bAllowAutoTrade As Boolean, ByRef sError As String) As Boolean
    ''' <summary>
    ''' This creator names its template and strategy by string and takes account, action, quantity,
    ''' bApplyToPosition and a source string; the creators below vary in which of these they need.
    ''' </summary>
    Function CreateTradePlanAuto(ByVal oDP As CNSDPBase, ByVal nEntryRec As Integer, ByVal dEntryPrice As Double, ByVal sProfile As String, ByVal sTemplate As String, _
                                 ByVal sStrategy As String, ByVal sAccountName As String, ByVal nOrderAction As IOrder.enuOrderAction, ByVal fQuantity As Single, _
                                 ByVal bApplyToPosition As Boolean, ByVal sSource As String, ByRef sError As String) As Boolean
    Function CreateTradePlanFromChart(ByVal oDP As CNSDPBase, ByVal nEntryRec As Integer, ByVal dEntryPrice As Double, ByVal sProfile As String, _
                                      ByVal oOrder As CTypePlaceOrderDetails, ByRef sError As String) As Boolean
    ''' <summary>
    ''' Adding an order reports only a Boolean, with no error string, unlike the creators around it.
    ''' </summary>
    Function AddOrderToTradePlan(ByVal oDP As CNSDPBase, ByVal oOrder As CTypePlaceOrderDetails) As Boolean
    Function CreateTradePlanFromFulcrum(ByVal oDP As CNSDPBase, ByVal nEntryRec As Integer, ByVal dEntryPrice As Double, ByVal sProfile As String, ByVal sTemplate As String, _
                                        ByVal sAccountName As String, ByVal nOrderAction As IOrder.enuOrderAction, ByVal fQuantity As Single, ByVal bEdit As Boolean, _
                                        ByRef sError As String) As Boolean
    ''' <summary>
    ''' No data provider is passed here; the symbol is given only by symbol and country strings.
    ''' </summary>
    Function CreateTradePlanAutoEx(ByVal sProfile As String, ByVal sTemplate As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sAccountName As String, _
                                   ByVal nOrderAction As IOrder.enuOrderAction, ByVal fQuantity As Single, ByRef sError As String) As Boolean
    ''' <summary>
    ''' Carries sizing inputs (maximum equity, trade size and unit, rounding) and passes positions
    ''' back through the ByRef listPositions.
    ''' </summary>
    Function CreateTradePlanFromAutoTrade(ByVal sTemplate As String, ByVal sStrategy As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sAccountName As String, _
                                          ByVal nOrderAction As IOrder.enuOrderAction, ByVal bMethod As Boolean, ByVal sMethod As String, ByVal fMaxEquity As Single, _
                                          ByVal bUseMaxDollars As Boolean, ByVal fTradeSize As Single, ByVal nTradeSizeUnit As enuTradeSizeUnit, ByVal bRoundQty As Boolean, _
                                          ByVal nRoundQty As Integer, ByRef listPositions As List(Of CPositionInfo), ByRef sError As String) As Boolean
    Function EditTradePlan(ByVal sAccount As String, ByVal oDP As CNSDPBase, ByVal dCurrentPrice As Double, ByVal bAddStop As Boolean, ByRef sError As String) As Boolean
    ''' <summary>
    ''' Clearing a completed plan uses the full account and symbol key, while CloseEditSession below
    ''' needs no account.
    ''' </summary>
    Sub ClearCompletedPlan(ByVal sAccount As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    Sub CloseEditSession(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    ''' <summary>
    ''' Takes no key, so it covers whatever edit session is open.
    ''' </summary>
    Sub CloseAnyEditSession()
    ''' <summary>
    ''' Hands the completed plans back through the ByRef array and also returns an Integer.
    ''' </summary>
    Function CompletedPlans(ByVal sAccountName As String, ByRef aoTradePlans() As ITradePlan) As Integer
    Function UnapplyTradePlan(ByVal sAccount As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
                              ByRef sError As String) As Boolean
    ''' <summary>
    ''' Closing is offered for all plans, for one account, or for one symbol, each with an error
    ''' string; only CloseTradePlan has the bUI flag.
    ''' </summary>
    Function CloseAllTradePlans(ByRef sError As String) As Boolean
    Function CloseAllTradePlansInAccount(ByVal sAccount As String, ByRef sError As String) As Boolean
    Function CloseTradePlan(ByVal sAccount As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
                            ByVal bUI As Boolean, ByRef sError As String) As Boolean

    'templates
    Function EmptyTemplate() As ITradePlanTemplate
    ''' <summary>
    ''' A new template is created for one target (stocks and futures, options or spreads).
    ''' </summary>
    Function CreateTemplate(ByVal nTarget As ITradePlanTemplate.enuTemplateTarget, ByRef sError As String) As Boolean
    ''' <summary>
    ''' EditTemplate has three overloads: by name with an error string, by a ByRef template object,
    ''' and a strategy form that also passes back the entry type and takes a delegate for adding
    ''' strategy finder parameters.
    ''' </summary>
    Function EditTemplate(ByVal sTemplate As String, ByVal bFulcrum As Boolean, ByRef sError As String) As Boolean
    Function EditTemplate(ByRef oTemplate As ITradePlanTemplate, ByVal bFulcrum As Boolean) As Boolean
    Function EditTemplate(ByRef oTemplate As ITradePlanTemplate, ByRef nEntryType As ITradePlan.enuEntryType, ByVal sStrategyName As String, ByVal bFulcrum As Boolean, _
                          ByVal delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter, ByVal bBlockReadOnly As Boolean) As Boolean
    Function SaveTemplate(ByVal oTemplate As ITradePlanTemplate, ByRef sError As String) As Boolean
    Sub CacheTemplates()
    ''' <summary>
    ''' The cache entry is keyed by template name, passed separately from the template object.
    ''' </summary>
    Sub UpdateTemplateInCache(ByVal sTemplateName As String, ByVal oTemplate As ITradePlanTemplate)
    ''' <summary>
    ''' TemplateNames and Templates each come with and without a target filter.
    ''' </summary>
    Function TemplateNames() As List(Of String)
    Function TemplateNames(ByVal nTarget As ITradePlanTemplate.enuTemplateTarget) As List(Of String)
    Function Templates() As List(Of ITradePlanTemplate)
    Function Templates(ByVal nTarget As ITradePlanTemplate.enuTemplateTarget) As List(Of ITradePlanTemplate)

    'orders and stops
    Sub AdjustOrder(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal nOrder As Integer, ByVal dLevel As Double, ByVal bStopPrice As Boolean)
    ''' <summary>
    ''' The order and stop members locate their target by step, condition and order or stop index;
    ''' ReplaceOrder and ReplaceStop add a bConfirm flag and an error string, while AdjustOrder and
    ''' AdjustStop return nothing.
    ''' </summary>
    Function ReplaceOrder(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal nOrder As Integer, ByVal dLevel As Double, _
                          ByVal bStopPrice As Boolean, ByVal bConfirm As Boolean, ByRef sError As String) As Boolean
    Sub CancelOrder(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nConditionIndex As Integer, ByVal nOrderIndex As Integer)
    ''' <summary>
    ''' The threshold and stop level come back through ByRef Singles, so the caller sees the levels
    ''' the adjustment produced.
    ''' </summary>
    Sub AdjustStop(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal bThreshold As Boolean, ByVal fEntryLevel As Single, _
                   ByRef fThreshold As Single, ByRef fStopLevel As Single)
    Function ReplaceStop(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal bHasThreshold As Boolean, ByVal bThreshold As Boolean, _
                         ByVal fEntryLevel As Single, ByVal bConfirm As Boolean, ByRef fThreshold As Single, ByRef fStopLevel As Single, ByRef sError As String) As Boolean
    ''' <summary>
    ''' Stops here are addressed by step and a stop index, with no condition index.
    ''' </summary>
    Sub RemoveStop(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nStopIndex As Integer)
    Sub ShowStopDetails(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nStopIndex As Integer)

    'loading and cloning
    Function TradePlanTemplate(ByVal sTemplateName As String) As ITradePlanTemplate
    ''' <summary>
    ''' LoadSignalTemplate has three overloads: full symbol identity and timeframe, the same plus a
    ''' ByRef strategy name passed back, and symbol text only.
    ''' </summary>
    Function LoadSignalTemplate(ByVal sProfile As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
                                ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As ITradePlanTemplate
    Function LoadSignalTemplate(ByVal sProfile As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
                                ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef sStrategy As String) As ITradePlanTemplate
    Function LoadSignalTemplate(ByVal sSymbol As String) As ITradePlanTemplate
    ''' <summary>
    ''' Templates and plans can be read from a BinaryReader; TradePlanFromPriorBinary also takes a
    ''' sVersionFrom string.
    ''' </summary>
    Function TemplateFromBinary(ByVal oBin As BinaryReader) As ITradePlanTemplate
    Function TradePlanFromBinary(ByVal oBin As BinaryReader) As ITradePlan
    Function TradePlanFromPriorBinary(ByVal oBin As BinaryReader, ByVal sVersionFrom As String) As ITradePlan
    ''' <summary>
    ''' Plans and templates each have their own clone method here.
    ''' </summary>
    Function CloneTradePlan(ByVal oTradePlan As ITradePlan) As ITradePlan
    Function CloneTemplate(ByVal oTemplate As ITradePlanTemplate) As ITradePlanTemplate
    Sub RemovePlansByAccount(ByVal sAccountName As String)
    Function ManageTemplates(ByVal bModal As Boolean, ByRef sError As String) As Boolean

    Sub UpdateSDKCollections()

    ''' <summary>
    ''' Drawing is keyed by sChartID: DrawIntoBuffers takes the data and plot objects, while
    ''' DrawBuffers and DestroyPlot take only the ID.
    ''' </summary>
    Sub DrawIntoBuffers(ByVal oDP As CNSDPBase, ByVal oPlot As CSystemPlotBase, ByVal sChartID As String)
    Sub DrawBuffers(ByVal sChartID As String)
    Sub DestroyPlot(ByVal sChartID As String)
    ''' <summary>
    ''' Processing is selected by periodicity and compression, with no symbol argument.
    ''' </summary>
    Sub ProcessTradePlans(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)

    Sub SynchTradePlans()
    Sub ClearVBAFolder()

    'Init Tradeplans
    Sub InitTradeplans()

    'Validate Option trade plans
    Function ValidateTradePlan(ByVal oTradePlan As ITradePlan, ByVal oOrderSupport As IOrderSupport, ByVal bValidateQuantity As Boolean, _
                                ByRef nError As ITradePlan.enuValidationError, ByRef sError As String) As Boolean
    ''' <summary>
    ''' oTradePlan is passed ByRef, so the method can replace the caller's reference, not just
    ''' change the object.
    ''' </summary>
    Sub TranslatePlan(ByRef oTradePlan As ITradePlan)

    'applying trade plans to positions
    Function ApplyTradePlanToPosition(ByVal oPositionMgr As IPositionManager, ByVal oDP As CNSDPBase, ByRef oTradePlan As ITradePlan) As Boolean

    'chevron area
    Function ChevronAreaWidth(ByVal sChartID As String, ByVal oPicture As IOTPicture, ByVal oDP As CNSDPBase) As Integer

    ''' <summary>
    ''' Returns the positions for a plan as a list, given the plan and its data provider.
    ''' </summary>
    Function GetPositionInfo(ByVal oTradePlan As ITradePlan, ByVal oDP As CNSDPBase) As List(Of CPositionInfo)

#If Not SYSDLL Then
    'signals
    Sub DumpOptionChain(ByVal oDP As COTDPBase, ByVal sPath As String, ByVal dDate As Date)
    ''' <summary>
    ''' The window information comes back through the ByRef oWindowinfo.
    ''' </summary>
    Sub ShowOptionChain(ByVal oDP As COTDPBase, ByVal nRec As Integer, ByVal fStockPrice As Single, ByVal bAddOptionToSelectedGroup As Boolean, ByVal sGroup As String, ByVal sName As String, ByRef oWindowinfo As IWindowInfo)
    Function ShowOptionFinder(ByVal oDP As CNSDPBase, ByVal oGraph As IOTGraph) As Boolean

    ''' <summary>
    ''' The throttle members open, refresh and close one window; CloseThrottleTrades and CloseBasket
    ''' can act on all entries or one ID, limited to an account.
    ''' </summary>
    Sub ShowTradeThrottle(ByVal dStartDate As Date, ByVal bBaseThrottle As Boolean, ByVal bReopen As Boolean)
    Sub StartLabSession()
    Sub ShowQuickTrade(ByVal oDP As CNSDPBase)
    Sub UpdateQuickTrade(ByVal oDP As CNSDPBase)
    Sub CloseTradeThrottle(ByVal bWarn As Boolean)
    Sub SetAutoTrade(ByVal bOn As Boolean)
    Sub RefreshTradeThrottle(ByVal bUpdateMarketState As Boolean)

    Sub CloseThrottleTrades(ByVal bAllThrottleTrades As Boolean, ByVal sThrottleID As String, ByVal sAccount As String)

    ''' <summary>
    ''' The basket's symbol identities and names come back through five ByRef arrays.
    ''' </summary>
    Sub DisplayBasketUI(ByVal sGroup As String, ByRef asSymbol() As String, ByRef asCountry() As String, ByRef asExchange() As String, ByRef anSymbolType() As enuSymbolType, ByRef asName() As String)
    Sub CloseBasket(ByVal bAllBaskets As Boolean, ByVal sBasket As String, ByVal sAccount As String)

    'Grouped Trade ID
    Function IsBasketTrade(ByVal sBroker As String, ByVal oPosition As IPosition) As Boolean

    ''' <summary>
    ''' IsBasketTrade, IsThrottleTrade and IsAutoTradeTrade check one position under a broker name;
    ''' GetBasketID and GetThrottleID return the matching ID string; SetGroupings takes the whole
    ''' position collection.
    ''' </summary>
    Function IsThrottleTrade(ByVal sBroker As String, ByVal oPosition As IPosition) As Boolean

    ''' <summary>
    ''' The auto-trade check also passes a date back through the ByRef dAutoTradePositionsDate.
    ''' </summary>
    Function IsAutoTradeTrade(ByVal sBroker As String, ByVal oPosition As IPosition, ByRef dAutoTradePositionsDate As Date) As Boolean

    Function GetBasketID(ByVal sBroker As String, ByVal oPosition As IPosition) As String

    Function GetThrottleID(ByVal sBroker As String, ByVal oPosition As IPosition) As String

    Sub SetGroupings(ByVal sBroker As String, ByVal colPositions As IPositionCollection)

    'compare option finder results
    Function UpdateOptionFinder(ByVal oDP As CNSDPBase, ByVal oGraph As IOTGraph) As Boolean
#End If

    ''' <summary>
    ''' Trade IDs are returned as a list of 64-bit Long values.
    ''' </summary>
    Function TradeIDs() As List(Of Long)

    'Create Spreads
    Sub CreateSpreadPlan(ByVal oTradePlan As ITradePlan, ByVal bTemplateStyle As Boolean)

    'find option
    Function FindOptionPlan(ByVal oTemplate As ITradePlanTemplate, ByVal oDP As COTDPBase, ByVal nRec As Integer, ByVal bLong As Boolean, ByVal fInitialQuantity As Single, ByVal bAutoTrade As Boolean, ByVal bUpdateOptionsData As Boolean) As ITradePlan

    'Submit OmniFunds Trades
    Sub SubmitOmniFundsTrades(ByVal colTrades As SortedList(Of String, TypeThrottleTrade), ByVal bCloseTrades As Boolean, ByVal sTradePlan As String, ByVal bUseCustomThrottleID As Boolean)
    ''' <summary>
    ''' SubmitOmniFundsTrades above takes its trades as a SortedList keyed by string, plus a close
    ''' flag, a plan name and a custom-ID flag.
    ''' </summary>
    Sub SetChokeToOmniFundsTrades()
    Function LoadTemplateFromStrategy(ByVal sStrategy As String) As ITradePlanTemplate

    ''' <summary>
    ''' Takes a template and returns a Boolean.
    ''' </summary>
    Function EnsureConditions(ByVal oTemplate As ITradePlanTemplate) As Boolean
    Sub SetOTUtility(ByVal oOTUtility As IOTUtility)

    Sub CleanupOmniLanguage()

    ''' <summary>
    ''' BrokerageDB is write-only and typed Object, so the compiler does not check what callers
    ''' assign to it.
    ''' </summary>
    WriteOnly Property BrokerageDB() As Object 'CBrokerageDB

    ''' <summary>
    ''' The default template is exposed only as a name string.
    ''' </summary>
    ReadOnly Property DefaultTemplate() As String


#If Not SYSDLL Then

    'graph IDs and chart graphs
    Default ReadOnly Property GraphObject(ByVal sChartID As String) As CGraphBase
    ''' <summary>
    ''' Both properties exist only when SYSDLL is not defined; ThrottleTrades uses the same
    ''' SortedList type that SubmitOmniFundsTrades takes.
    ''' </summary>
    ReadOnly Property FulcrumManager() As IFulcrumManager

    ReadOnly Property ThrottleTrades() As SortedList(Of String, TypeThrottleTrade)
#End If
End Interface
