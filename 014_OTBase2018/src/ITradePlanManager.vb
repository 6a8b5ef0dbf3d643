' Declares the central service for trade plans. It creates plans from several sources (manual
' entry, automatic rules, chart orders, Fulcrum, auto-trade), edits and closes them, and keeps the
' templates that plans are built from. Plans are looked up by account plus symbol, country,
' exchange and symbol type, and many operations that can fail return a Boolean with the reason in
' a ByRef sError string. Drawing is keyed by a chart id shared by DrawIntoBuffers, DrawBuffers,
' DestroyPlot and the default GraphObject property. Because it inherits IDisposable, holders can
' release it with Using or an explicit Dispose.
Imports System.Runtime.InteropServices
Imports System.IO

''' <summary>
''' Public interface for creating, editing, cloning, and enabling Trade Plans
''' </summary>
<Guid("851AEA5D-73B7-4917-A64B-47A75ECE0EAA")>
Public Interface ITradePlanManager
    Inherits IDisposable

#Region "Enums - Public"

''' <summary>
''' Market based metric used to calculate number of shares.
''' </summary>
    <Guid("652E4731-FC25-4CE5-BF42-08C216E308F1")>
    Enum enuInvestmentMethod
        ''' <summary>
        ''' The explicit numbers matter when comparing. The basket PercOfBP form is 0 while the
        ''' symbol PercOfBP form is 3, so code must not derive one scope's value from the other's by
        ''' a fixed offset.
        ''' </summary>
        enuBasketPercOfBP = 0
        enuBasketDollar = 1
        enuSymbolDollar = 2
        enuSymbolPercOfBP = 3
    End Enum

#End Region

#Region "Methods - Trade Plan Management: Create Trade Plans"

    ''' <summary>
    ''' A plan is identified by account plus the symbol, country, exchange and symbol type, and the
    ''' lookups below all take that same key.
    ''' </summary>
    Function HasActiveTradePlan(ByVal sAccount As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
    Function NumActiveTradeplans(ByVal sAccountName As String) As Integer
    ''' <summary>
    ''' The four ByRef arrays are parallel, so index i in each describes the same symbol.
    ''' </summary>
    Function ActiveTradeplanSymbols(ByVal sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer
    Function ActiveTradePlan(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As ITradePlan
    Function ActiveTradePlanClone(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As ITradePlan
    Function TradePlan(ByVal sAccount As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As ITradePlan
    ''' <summary>
    ''' Returns the nested ITradePlan.TypeTradePlanState structure, not the separate ITradePlanState
    ''' interface.
    ''' </summary>
    Function TradePlanState(ByVal oDP As CNSDPBase, ByVal fAdjuster As Single) As ITradePlan.TypeTradePlanState
    ''' <summary>
    ''' bDragging and bAllowAutoTrade shape the creation; failure text comes back through sError.
    ''' </summary>
    Function CreateTradePlan(ByVal oDP As CNSDPBase, ByVal nEntryRec As Integer, ByVal dEntryPrice As Double, ByVal nOrderAction As IOrder.enuOrderAction, ByVal sProfile As String, ByVal bDragging As Boolean, ByVal bAllowAutoTrade As Boolean, ByRef sError As String) As Boolean
    ''' <summary>
    ''' The automatic creators take a profile and template by name plus an account, an order action
    ''' and a quantity, with some taking a strategy or an apply-to-position flag.
    ''' </summary>
    Function CreateTradePlanAuto(ByVal oDP As CNSDPBase, ByVal nEntryRec As Integer, ByVal dEntryPrice As Double, ByVal sProfile As String, ByVal sTemplate As String, ByVal sStrategy As String, ByVal sAccountName As String, ByVal nOrderAction As IOrder.enuOrderAction, ByVal fQuantity As Single, ByVal bApplyToPosition As Boolean, ByVal sSource As String, ByRef sError As String) As Boolean
    Function CreateTradePlanFromChart(ByVal oDP As CNSDPBase, ByVal nEntryRec As Integer, ByVal dEntryPrice As Double, ByVal sProfile As String, ByVal oOrder As CTypePlaceOrderDetails, ByRef sError As String) As Boolean
    Function AddOrderToTradePlan(ByVal oDP As CNSDPBase, ByVal oOrder As CTypePlaceOrderDetails) As Boolean
    Function CreateTradePlanFromFulcrum(ByVal oDP As CNSDPBase, ByVal nEntryRec As Integer, ByVal dEntryPrice As Double, ByVal sProfile As String, ByVal sTemplate As String, ByVal sAccountName As String, ByVal nOrderAction As IOrder.enuOrderAction, ByVal fQuantity As Single, ByVal bEdit As Boolean, ByRef sError As String) As Boolean
    ''' <summary>
    ''' Unlike the other creators, this one takes no data object; the instrument is given only by
    ''' symbol and country strings.
    ''' </summary>
    Function CreateTradePlanAutoEx(ByVal sProfile As String, ByVal sTemplate As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sAccountName As String, ByVal nOrderAction As IOrder.enuOrderAction, ByVal fQuantity As Single, ByRef sError As String) As Boolean
    ''' <summary>
    ''' Sizing is described by max equity, trade size, percent and rounding arguments. listPositions
    ''' is ByRef, so the callee may replace the caller's list.
    ''' </summary>
    Function CreateTradePlanFromAutoTrade(ByVal sTemplate As String, ByVal sStrategy As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sAccountName As String, ByVal nOrderAction As IOrder.enuOrderAction, ByVal bMethod As Boolean, ByVal sMethod As String, ByVal fMaxEquity As Single, ByVal bUseMaxDollars As Boolean, ByVal fTradeSize As Single, ByVal bPercent As Boolean, ByVal bRoundQty As Boolean, ByVal nRoundQty As Integer, ByRef listPositions As List(Of CPositionInfo), ByRef sError As String) As Boolean
    ''' <summary>
    ''' bAddStop requests a stop to be added during the edit, and dCurrentPrice supplies the price
    ''' at the time of the call.
    ''' </summary>
    Function EditTradePlan(ByVal sAccount As String, ByVal oDP As CNSDPBase, ByVal dCurrentPrice As Double, ByVal bAddStop As Boolean, ByRef sError As String) As Boolean

#End Region

#Region "Methods - Trade Plan Clean-up"

    ''' <summary>
    ''' These cleanup members use the same account and instrument key as the lookups, except
    ''' CloseEditSession, which takes no account.
    ''' </summary>
    Sub ClearCompletedPlan(ByVal sAccount As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    Sub CloseEditSession(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    Sub CloseAnyEditSession()
    ''' <summary>
    ''' The completed plans come back through the ByRef array, alongside the Integer result.
    ''' </summary>
    Function CompletedPlans(ByVal sAccountName As String, ByRef aoTradePlans() As ITradePlan) As Integer
    Function UnapplyTradePlan(ByVal sAccount As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef sError As String) As Boolean
    ''' <summary>
    ''' Closing can cover all accounts, one account, or one plan; only the single-plan form takes
    ''' bUI.
    ''' </summary>
    Function CloseAllTradePlans(ByRef sError As String) As Boolean
    Function CloseAllTradePlansInAccount(ByVal sAccount As String, ByRef sError As String) As Boolean
    Function CloseTradePlan(ByVal sAccount As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bUI As Boolean, ByRef sError As String) As Boolean

#End Region

#Region "Methods - Template Management"

    Function EmptyTemplate() As ITradePlanTemplate
    ''' <summary>
    ''' A new template is created for one enuTemplateTarget: stocks and futures, options or spreads.
    ''' </summary>
    Function CreateTemplate(ByVal nTarget As ITradePlanTemplate.enuTemplateTarget, ByRef sError As String) As Boolean
    ''' <summary>
    ''' EditTemplate comes in three forms. One takes a template name, and two take the template
    ''' object ByRef, so the callee may replace the caller's reference. The fullest form also takes
    ''' an entry type, a strategy name, a strategy-finder delegate and a read-only flag.
    ''' </summary>
    Function EditTemplate(ByVal sTemplate As String, ByVal bFulcrum As Boolean, ByRef sError As String) As Boolean
    Function EditTemplate(ByRef oTemplate As ITradePlanTemplate, ByVal bFulcrum As Boolean) As Boolean
    Function EditTemplate(ByRef oTemplate As ITradePlanTemplate, ByRef nEntryType As ITradePlan.enuEntryType, sStrategyName As String, ByVal bFulcrum As Boolean, ByVal delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter, ByVal bBlockReadOnly As Boolean) As Boolean
    Function SaveTemplate(ByVal oTemplate As ITradePlanTemplate, ByRef sError As String) As Boolean
    ''' <summary>
    ''' CacheTemplates and UpdateTemplateInCache both work on a template cache; the update form
    ''' replaces the cached entry under the given name.
    ''' </summary>
    Sub CacheTemplates()
    Sub UpdateTemplateInCache(ByVal sTemplateName As String, ByVal oTemplate As ITradePlanTemplate)
    Function TemplateNames() As List(Of String)
    ''' <summary>
    ''' The overloads with a target restrict TemplateNames and Templates to one enuTemplateTarget;
    ''' the forms without arguments take no target.
    ''' </summary>
    Function TemplateNames(ByVal nTarget As ITradePlanTemplate.enuTemplateTarget) As List(Of String)
    Function Templates() As List(Of ITradePlanTemplate)
    Function Templates(ByVal nTarget As ITradePlanTemplate.enuTemplateTarget) As List(Of ITradePlanTemplate)

#End Region

#Region "Methods - Condition Management"

    ''' <summary>
    ''' Orders and stops are addressed by step index plus condition index, and orders also by an
    ''' order index within that condition.
    ''' </summary>
    Sub AdjustOrder(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal nOrder As Integer, ByVal dLevel As Double, ByVal bStopPrice As Boolean)
    Function ReplaceOrder(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal nOrder As Integer, ByVal dLevel As Double, ByVal bStopPrice As Boolean, ByRef sError As String) As Boolean
    Sub CancelOrder(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nConditionIndex As Integer, ByVal nOrderIndex As Integer)
    ''' <summary>
    ''' AdjustStop and ReplaceStop take the same arguments and return fThreshold and fStopLevel
    ''' ByRef. Only ReplaceStop also returns a Boolean and an sError text.
    ''' </summary>
    Sub AdjustStop(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal bThreshold As Boolean, ByVal fEntryLevel As Single, ByRef fThreshold As Single, ByRef fStopLevel As Single)
    Function ReplaceStop(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal bThreshold As Boolean, ByVal fEntryLevel As Single, ByRef fThreshold As Single, ByRef fStopLevel As Single, ByRef sError As String) As Boolean
    Sub RemoveStop(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nStopIndex As Integer)
    Sub ShowStopDetails(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nStopIndex As Integer)

#End Region

#Region "Methods - Trade Plan Template/Trade Plan Creation"

    Function TradePlanTemplate(ByVal sTemplateName As String) As ITradePlanTemplate
    Function LoadSignalTemplate(ByVal sProfile As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As ITradePlanTemplate
    Function LoadSignalTemplate(ByVal sSymbol As String) As ITradePlanTemplate
    ''' <summary>
    ''' Templates and plans are restored from a BinaryReader. The prior-binary form also takes the
    ''' version string the data was written under.
    ''' </summary>
    Function TemplateFromBinary(ByVal oBin As BinaryReader) As ITradePlanTemplate
    Function TradePlanFromBinary(ByVal oBin As BinaryReader) As ITradePlan
    Function TradePlanFromPriorBinary(ByVal oBin As BinaryReader, ByVal sVersionFrom As String) As ITradePlan
    ''' <summary>
    ''' CloneTradePlan and CloneTemplate take no stops list, unlike the Clone methods on conditions
    ''' and templates.
    ''' </summary>
    Function CloneTradePlan(ByVal oTradePlan As ITradePlan) As ITradePlan
    Function CloneTemplate(ByVal oTemplate As ITradePlanTemplate) As ITradePlanTemplate
    Sub RemovePlansByAccount(ByVal sAccountName As String)
    Function ManageTemplates(ByVal bModal As Boolean, ByRef sError As String) As Boolean

#End Region

#Region "Methods - Drawing"

    Sub UpdateSDKCollections()
    ''' <summary>
    ''' DrawIntoBuffers, DrawBuffers and DestroyPlot share the sChartID key, so the same id must be
    ''' passed to each for one chart.
    ''' </summary>
    Sub DrawIntoBuffers(ByVal oDP As CNSDPBase, ByVal oPlot As CSystemPlotBase, ByVal sChartID As String)
    Sub DrawBuffers(ByVal sChartID As String)
    Sub DestroyPlot(ByVal sChartID As String)

#End Region

#Region "Methods - Processing"

    ''' <summary>
    ''' Processing is requested for one periodicity and compression pair.
    ''' </summary>
    Sub ProcessTradePlans(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    Sub SynchTradePlans()
    Sub ClearVBAFolder()
    Sub InitTradeplans()

#End Region

#Region "Methods - Execution Functions"

    ''' <summary>
    ''' Validation reports failure both as an ITradePlan.enuValidationError code and as text;
    ''' bValidateQuantity controls whether the quantity is checked.
    ''' </summary>
    Function ValidateTradePlan(ByVal oTradePlan As ITradePlan, ByVal oOrderSupport As IOrderSupport, ByVal bValidateQuantity As Boolean, ByRef nError As ITradePlan.enuValidationError, ByRef sError As String) As Boolean
    ''' <summary>
    ''' TranslatePlan and ApplyTradePlanToPosition take the plan ByRef, so the caller's reference
    ''' may be replaced.
    ''' </summary>
    Sub TranslatePlan(ByRef oTradePlan As ITradePlan)
    Function ApplyTradePlanToPosition(ByVal oPositionMgr As IPositionManager, ByVal oDP As CNSDPBase, ByRef oTradePlan As ITradePlan) As Boolean
    Function ChevronAreaWidth(ByVal sChartID As String, ByVal oPicture As IOTPicture, ByVal oDP As CNSDPBase) As Integer
    Function GetPositionInfo(ByVal oTradePlan As ITradePlan, ByVal oDP As CNSDPBase) As List(Of CPositionInfo)

#End Region

#Region "Methods - Trade Plan Management: Manage Trade Plans"

    ''' <summary>
    ''' The option-chain members take a COTDPBase rather than the CNSDPBase used elsewhere.
    ''' </summary>
    Sub DumpOptionChain(ByVal oDP As COTDPBase, ByVal sPath As String, ByVal dDate As Date)
    ''' <summary>
    ''' oWindowinfo is ByRef, so the callee can hand back a window info object to the caller.
    ''' </summary>
    Sub ShowOptionChain(ByVal oDP As COTDPBase, ByVal nRec As Integer, ByVal fStockPrice As Single, ByVal bAddOptionToSelectedGroup As Boolean, ByVal sGroup As String, ByVal sName As String, ByRef oWindowinfo As IWindowInfo)
    Function ShowOptionFinder(ByVal oDP As CNSDPBase, ByVal oGraph As IOTGraph) As Boolean
    Sub ShowTradeThrottle(ByVal dStartDate As Date, ByVal bBaseThrottle As Boolean, ByVal bReopen As Boolean)
    Sub StartLabSession()
    Sub ShowQuickTrade(ByVal oDP As CNSDPBase)
    Sub UpdateQuickTrade(ByVal oDP As CNSDPBase)
    Sub CloseTradeThrottle(ByVal bWarn As Boolean)
    Sub RefreshTradeThrottle(ByVal bUpdateMarketState As Boolean)
    Sub CloseThrottleTrades(ByVal bAllThrottleTrades As Boolean, ByVal sThrottleID As String, ByVal sAccount As String)
    ''' <summary>
    ''' The symbol, country, exchange, type and name arrays are ByRef and parallel by index.
    ''' </summary>
    Sub DisplayBasketUI(ByVal sGroup As String, ByRef asSymbol() As String, ByRef asCountry() As String, ByRef asExchange() As String, ByRef anSymbolType() As enuSymbolType, ByRef asName() As String)
    Sub CloseBasket(ByVal bAllBaskets As Boolean, ByVal sBasket As String, ByVal sAccount As String)
    ''' <summary>
    ''' Position classification takes a broker name with the position; IsAutoTradeTrade also returns
    ''' a date ByRef.
    ''' </summary>
    Function IsBasketTrade(ByVal sBroker As String, ByVal oPosition As IPosition) As Boolean
    Function IsThrottleTrade(ByVal sBroker As String, ByVal oPosition As IPosition) As Boolean
    Function IsAutoTradeTrade(ByVal sBroker As String, ByVal oPosition As IPosition, ByRef dAutoTradePositionsDate As Date) As Boolean
    Function GetBasketID(ByVal sBroker As String, ByVal oPosition As IPosition) As String
    Function GetThrottleID(ByVal sBroker As String, ByVal oPosition As IPosition) As String
    Sub SetGroupings(ByVal sBroker As String, ByVal colPositions As IPositionCollection)
    Function UpdateOptionFinder(ByVal oDP As CNSDPBase, ByVal oGraph As IOTGraph) As Boolean
    Function TradeIDs() As List(Of Long)
    Sub CreateSpreadPlan(ByVal oTradePlan As ITradePlan, ByVal bTemplateStyle As Boolean)
    Function FindOptionPlan(ByVal oTemplate As ITradePlanTemplate, ByVal oDP As COTDPBase, ByVal nRec As Integer, ByVal bLong As Boolean, ByVal fInitialQuantity As Single, ByVal bAutoTrade As Boolean, ByVal bUpdateOptionsData As Boolean) As ITradePlan
    ''' <summary>
    ''' colTrades uses the same SortedList(Of String, TypeThrottleTrade) shape as the ThrottleTrades
    ''' property.
    ''' </summary>
    Sub SubmitOmniFundsTrades(ByVal colTrades As SortedList(Of String, TypeThrottleTrade), ByVal bCloseTrades As Boolean, ByVal sTradePlan As String, ByVal bUseCustomThrottleID As Boolean)
    Sub SetChokeToOmniFundsTrades()
    Function LoadTemplateFromStrategy(ByVal sStrategy As String) As ITradePlanTemplate

#End Region

#Region "Properties - Public"

    ''' <summary>
    ''' BrokerageDB is write-only and typed As Object, so it cannot be read back through this
    ''' interface and gets no compile-time type checking.
    ''' </summary>
    WriteOnly Property BrokerageDB() As Object

    ReadOnly Property DefaultTemplate() As String
    ''' <summary>
    ''' As the default property, GraphObject lets callers write manager(sChartID) to get the
    ''' CGraphBase for a chart.
    ''' </summary>
    Default ReadOnly Property GraphObject(ByVal sChartID As String) As CGraphBase
    ReadOnly Property FulcrumManager As IFulcrumManager
    ReadOnly Property ThrottleTrades As SortedList(Of String, TypeThrottleTrade)

#End Region

End Interface
