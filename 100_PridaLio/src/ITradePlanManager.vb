' Defines the contract the rest of the program uses to create, look up, edit, close and serialize
' trade plans and their templates, and to drive the chart drawing, option-chain, option-finder,
' quick-trade, throttle and basket windows tied to them. Plans are addressed either by an account
' plus the symbol, country, exchange and enuSymbolType key, or by a CNSDPBase instance for calls
' that start from a chart. Many members return a Boolean and write a message into a ByRef sError,
' so callers test the Boolean before reading the text. Because the interface inherits IDisposable,
' every implementer must also provide Dispose.
Imports System.Runtime.InteropServices

''' <summary>
''' The fixed Guid gives the interface a stable COM identity; changing it makes it a different
''' interface to any COM client built against the current one.
''' </summary>
<Guid("11707DA6-F406-457C-8230-BF2706D5AB84")> _
Public Interface ITradePlanManager
    Inherits IDisposable

#Region " Methods "
    ''' <summary>
    ''' The same five-part key (account, symbol, country, exchange, symbol type) recurs in
    ''' TradePlan, ActiveTradePlan, ActiveTradePlanClone, ClearCompletedPlan, UnapplyTradePlan and
    ''' CloseTradePlan, so callers must pass matching values across these calls to address the same
    ''' plan.
    ''' </summary>
    Function HasActiveTradePlan(ByVal sAccount As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean

    Function NumActiveTradeplans(ByVal sAccountName As String) As Integer

    ''' <summary>
    ''' Returns a count and fills four ByRef arrays that are read in parallel: element i of
    ''' asSymbols, asCountries, asExchanges and anSymbolTypes together form one symbol key of the
    ''' shape ActiveTradePlan takes.
    ''' </summary>
    Function ActiveTradeplanSymbols(ByVal sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer

    Function ActiveTradePlan(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As ITradePlan

    Function ActiveTradePlanClone(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As ITradePlan

    Function TradePlan(ByVal sAccount As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As ITradePlan

    ''' <summary>
    ''' Returns the nested ITradePlan.TypeTradePlanState type, which is a different type from the
    ''' ITradePlanState interface declared in ITradePlanSDK.vb.
    ''' </summary>
    Function TradePlanState(ByVal oDP As CNSDPBase, ByVal fAdjuster As Single) As ITradePlan.TypeTradePlanState

    ''' <summary>
    ''' The chart-based creation calls all start from oDP, nEntryRec and dEntryPrice and return a
    ''' Boolean with a ByRef sError; they differ in what else they take, such as a template,
    ''' account, quantity or a prepared CTypePlaceOrderDetails.
    ''' </summary>
    Function CreateTradePlan(ByVal oDP As CNSDPBase, ByVal nEntryRec As Integer, ByVal dEntryPrice As Double, ByVal nOrderAction As IOrder.enuOrderAction, ByVal sProfile As String, ByVal bDragging As Boolean, ByVal bAllowAutoTrade As Boolean, ByRef sError As String) As Boolean

    Function CreateTradePlanAuto(ByVal oDP As CNSDPBase, ByVal nEntryRec As Integer, ByVal dEntryPrice As Double, ByVal sProfile As String, ByVal sTemplate As String, ByVal sAccountName As String, ByVal nOrderAction As IOrder.enuOrderAction, ByVal fQuantity As Single, ByVal bApplyToPosition As Boolean, ByRef sError As String) As Boolean

    Function CreateTradePlanFromChart(ByVal oDP As CNSDPBase, ByVal nEntryRec As Integer, ByVal dEntryPrice As Double, ByVal sProfile As String, ByVal oOrder As CTypePlaceOrderDetails, ByRef sError As String) As Boolean

    ''' <summary>
    ''' Unlike the creation calls, adding an order reports its outcome through the Boolean result
    ''' alone, with no error text.
    ''' </summary>
    Function AddOrderToTradePlan(ByVal oDP As CNSDPBase, ByVal oOrder As CTypePlaceOrderDetails) As Boolean

    Function CreateTradePlanFromFulcrum(ByVal oDP As CNSDPBase, ByVal nEntryRec As Integer, ByVal dEntryPrice As Double, ByVal sProfile As String, ByVal sTemplate As String, ByVal sAccountName As String, ByVal nOrderAction As IOrder.enuOrderAction, ByVal fQuantity As Single, ByVal bEdit As Boolean, ByRef sError As String) As Boolean

    ''' <summary>
    ''' The one creation call with no CNSDPBase or entry record: the instrument is named by symbol
    ''' and country alone, with no exchange or symbol type argument.
    ''' </summary>
    Function CreateTradePlanAutoEx(ByVal sProfile As String, ByVal sTemplate As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sAccountName As String, ByVal nOrderAction As IOrder.enuOrderAction, ByVal fQuantity As Single, ByRef sError As String) As Boolean

    ''' <summary>
    ''' Editing is keyed by account and the chart's CNSDPBase rather than by the five-part key.
    ''' </summary>
    Function EditTradePlan(ByVal sAccount As String, ByVal oDP As CNSDPBase, ByVal dCurrentPrice As Double, ByVal bAddStop As Boolean, ByRef sError As String) As Boolean

    Sub ClearCompletedPlan(ByVal sAccount As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)

    ''' <summary>
    ''' Takes no account, unlike the other symbol-keyed calls; CloseAnyEditSession below takes no
    ''' key at all.
    ''' </summary>
    Sub CloseEditSession(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)

    Sub CloseAnyEditSession()

    ''' <summary>
    ''' Returns a count and hands the plans back through the ByRef array, which the implementation
    ''' can replace with a new array.
    ''' </summary>
    Function CompletedPlans(ByVal sAccountName As String, ByRef aoTradePlans() As ITradePlan) As Integer

    Function UnapplyTradePlan(ByVal sAccount As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef sError As String) As Boolean

    ''' <summary>
    ''' Three closing scopes share one shape: every plan, every plan in one account, or one plan by
    ''' key; CloseTradePlan adds bUI to the usual Boolean-plus-sError result.
    ''' </summary>
    Function CloseAllTradePlans(ByRef sError As String) As Boolean

    Function CloseAllTradePlansInAccount(ByVal sAccount As String, ByRef sError As String) As Boolean

    Function CloseTradePlan(ByVal sAccount As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bUI As Boolean, ByRef sError As String) As Boolean

    Function EmptyTemplate() As ITradePlanTemplate

    Function CreateTemplate(ByVal nTarget As ITradePlanTemplate.enuTemplateTarget, ByRef sError As String) As Boolean

    Function EditTemplate(ByVal sTemplate As String, ByVal bFulcrum As Boolean, ByRef sError As String) As Boolean

    ''' <summary>
    ''' The three EditTemplate overloads pick a template by name, by object reference, or by object
    ''' plus strategy context; the ByRef template parameters let an implementation hand back a
    ''' different template instance to the caller.
    ''' </summary>
    Function EditTemplate(ByRef oTemplate As ITradePlanTemplate, ByVal bFulcrum As Boolean) As Boolean

    ''' <summary>
    ''' ByRef nEntryType can also be rewritten by the call, and delAddParam is a CStrategyBlockBase
    ''' delegate the implementation can invoke.
    ''' </summary>
    Function EditTemplate(ByRef oTemplate As ITradePlanTemplate, ByRef nEntryType As ITradePlan.enuEntryType, ByVal sStrategyName As String, ByVal bFulcrum As Boolean, ByVal delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter, ByVal bBlockReadOnly As Boolean) As Boolean

    Function SaveTemplate(ByVal oTemplate As ITradePlanTemplate, ByRef sError As String) As Boolean

    Sub CacheTemplates()

    ''' <summary>
    ''' Takes the template name as a separate argument from the template object.
    ''' </summary>
    Sub UpdateTemplateInCache(ByVal sTemplateName As String, ByVal oTemplate As ITradePlanTemplate)

    ''' <summary>
    ''' The parameterless TemplateNames and Templates overloads take no enuTemplateTarget, while the
    ''' second overload of each accepts enuStocksFutures, enuOptions or enuSpreads.
    ''' </summary>
    Function TemplateNames() As List(Of String)

    Function TemplateNames(ByVal nTarget As ITradePlanTemplate.enuTemplateTarget) As List(Of String)

    Function Templates() As List(Of ITradePlanTemplate)

    Function Templates(ByVal nTarget As ITradePlanTemplate.enuTemplateTarget) As List(Of ITradePlanTemplate)

    ''' <summary>
    ''' Orders inside a plan are addressed by step, condition and order index; AdjustOrder is a Sub
    ''' with no way to report failure, whereas ReplaceOrder takes the same arguments and adds a
    ''' Boolean result with sError.
    ''' </summary>
    Sub AdjustOrder(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal nOrder As Integer, ByVal dLevel As Double, ByVal bStopPrice As Boolean)

    Function ReplaceOrder(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal nOrder As Integer, ByVal dLevel As Double, ByVal bStopPrice As Boolean, ByRef sError As String) As Boolean

    Sub CancelOrder(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nConditionIndex As Integer, ByVal nOrderIndex As Integer)

    ''' <summary>
    ''' Stop levels are Single here while order levels above are Double; ByRef fThreshold and
    ''' fStopLevel let the implementation write values back to the caller. ReplaceStop mirrors
    ''' AdjustStop with the Boolean-plus-sError result added.
    ''' </summary>
    Sub AdjustStop(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal bThreshold As Boolean, ByVal fEntryLevel As Single, ByRef fThreshold As Single, ByRef fStopLevel As Single)

    Function ReplaceStop(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal bThreshold As Boolean, ByVal fEntryLevel As Single, ByRef fThreshold As Single, ByRef fStopLevel As Single, ByRef sError As String) As Boolean

    ''' <summary>
    ''' RemoveStop and ShowStopDetails address a stop by step and nStopIndex, with no condition
    ''' index, unlike the order calls above.
    ''' </summary>
    Sub RemoveStop(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nStopIndex As Integer)

    Sub ShowStopDetails(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nStopIndex As Integer)

    Function TradePlanTemplate(ByVal sTemplateName As String) As ITradePlanTemplate

    ''' <summary>
    ''' The binary readers consume from the caller's BinaryReader, so each must leave the stream
    ''' where the next read expects it; TradePlanFromPriorBinary also receives sVersionFrom, letting
    ''' the read depend on that version string.
    ''' </summary>
    Function TemplateFromBinary(ByVal oBin As System.IO.BinaryReader) As ITradePlanTemplate

    Function TradePlanFromBinary(ByVal oBin As System.IO.BinaryReader) As ITradePlan

    Function TradePlanFromPriorBinary(ByVal oBin As System.IO.BinaryReader, ByVal sVersionFrom As String) As ITradePlan

    Function CloneTradePlan(ByVal oTradePlan As ITradePlan) As ITradePlan

    Function CloneTemplate(ByVal oTemplate As ITradePlanTemplate) As ITradePlanTemplate

    Sub RemovePlansByAccount(ByVal sAccountName As String)

    Function ManageTemplates(ByVal bModal As Boolean, ByRef sError As String) As Boolean

    Sub UpdateSDKCollections()

    ''' <summary>
    ''' sChartID is the key shared by DrawIntoBuffers, DrawBuffers, DestroyPlot, ChevronAreaWidth
    ''' and the default GraphObject property, so calls about one chart must use the same ID string.
    ''' </summary>
    Sub DrawIntoBuffers(ByVal oDP As CNSDPBase, ByVal oPlot As CSystemPlotBase, ByVal sChartID As String)

    Sub DrawBuffers(ByVal sChartID As String)

    Sub DestroyPlot(ByVal sChartID As String)

    ''' <summary>
    ''' Processing is invoked for one periodicity and compression pair at a time.
    ''' </summary>
    Sub ProcessTradePlans(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)

    Sub SynchTradePlans()

    Sub ClearVBAFolder()

    Sub InitTradeplans()

    ''' <summary>
    ''' Validation reports failure both as an ITradePlan.enuValidationError code and as text, so
    ''' callers can branch on the code and show the message.
    ''' </summary>
    Function ValidateTradePlan(ByVal oTradePlan As ITradePlan, ByVal oOrderSupport As IOrderSupport, ByVal bValidateQuantity As Boolean, ByRef nError As ITradePlan.enuValidationError, ByRef sError As String) As Boolean

    ''' <summary>
    ''' oTradePlan is ByRef, so the caller's reference may point to a different plan object after
    ''' the call; ApplyTradePlanToPosition below takes the plan the same way.
    ''' </summary>
    Sub TranslatePlan(ByRef oTradePlan As ITradePlan)

    Function ApplyTradePlanToPosition(ByVal oPositionMgr As IPositionManager, ByVal oDP As CNSDPBase, ByRef oTradePlan As ITradePlan) As Boolean

    Function ChevronAreaWidth(ByVal sChartID As String, ByVal oPicture As IOTPicture, ByVal oDP As CNSDPBase) As Integer

    Function GetPositionInfo(ByVal oTradePlan As ITradePlan, ByVal oDP As CNSDPBase) As List(Of CPositionInfo)

    Sub DumpOptionChain(ByVal oDP As COTDPBase, ByVal sPath As String, ByVal dDate As Date)

    Sub ShowOptionChain(ByVal oDP As COTDPBase, ByVal bAddOptionToSelectedGroup As Boolean, ByVal sGroup As String, ByVal sName As String, ByRef oWindowinfo As IWindowInfo)

    Function ShowOptionFinder(ByVal oDP As CNSDPBase, ByVal oGraph As IOTGraph) As Boolean

    Sub ShowTradeThrottle()

    Sub ShowQuickTrade(ByVal oDP As CNSDPBase)

    Sub UpdateQuickTrade(ByVal oDP As CNSDPBase)

    Sub CloseTradeThrottle(ByVal bWarn As Boolean)

    Sub RefreshTradeThrottle()

    ''' <summary>
    ''' CloseThrottleTrades and CloseBasket share one shape: a Boolean for all items, a string ID
    ''' and an account.
    ''' </summary>
    Sub CloseThrottleTrades(ByVal bAllThrottleTrades As Boolean, ByVal sThrottleID As String, ByVal sAccount As String)

    ''' <summary>
    ''' The five ByRef arrays are parallel, element i of each describing one basket member.
    ''' </summary>
    Sub DisplayBasketUI(ByVal sGroup As String, ByRef asSymbol() As String, ByRef asCountry() As String, ByRef asExchange() As String, ByRef anSymbolType() As enuSymbolType, ByRef asName() As String)

    Sub CloseBasket(ByVal bAllBaskets As Boolean, ByVal sBasket As String, ByVal sAccount As String)

    ''' <summary>
    ''' The basket and throttle lookups all take a broker name and an IPosition.
    ''' </summary>
    Function IsBasketTrade(ByVal sBroker As String, ByVal oPosition As IPosition) As Boolean

    Function IsThrottleTrade(ByVal sBroker As String, ByVal oPosition As IPosition) As Boolean

    Function GetBasketID(ByVal sBroker As String, ByVal oPosition As IPosition) As String

    Function GetThrottleID(ByVal sBroker As String, ByVal oPosition As IPosition) As String

    Sub SetGroupings(ByVal sBroker As String, ByVal colPositions As IPositionCollection)

    Function UpdateOptionFinder(ByVal oDP As CNSDPBase, ByVal oGraph As IOTGraph) As Boolean

    Function TradeIDs() As List(Of Long)

    Sub CreateSpreadPlan(ByVal oTradePlan As ITradePlan, ByVal bTemplateStyle As Boolean)

    Function FindOptionPlan(ByVal oTemplate As ITradePlanTemplate, ByVal oDP As COTDPBase, ByVal nRec As Integer, ByVal bLong As Boolean, ByVal fInitialQuantity As Single) As ITradePlan
#End Region

#Region " Properties "
    ''' <summary>
    ''' WriteOnly and typed as Object, so it can be set but never read back through this interface,
    ''' and any value compiles at the call site.
    ''' </summary>
    WriteOnly Property BrokerageDB() As Object

    ReadOnly Property DefaultTemplate() As String

    ''' <summary>
    ''' As the Default property, it lets callers write oManager(sChartID) instead of
    ''' oManager.GraphObject(sChartID).
    ''' </summary>
    Default ReadOnly Property GraphObject(ByVal sChartID As String) As CGraphBase
#End Region

#Region " New Trade Plan Code "
    ReadOnly Property FulcrumManager() As IFulcrumManager
    ''' <summary>
    ''' SortedList keeps keys unique and ordered by the default String comparer, which is
    ''' culture-sensitive; adding a duplicate key with Add throws ArgumentException.
    ''' </summary>
    ReadOnly Property ThrottleTrades As SortedList(Of String, TypeThrottleTrade)
#End Region

    ''' <summary>
    ''' Members take implicit values 0 to 3 in declaration order (enuBasketPercOfBP = 0 through
    ''' enuSymbolPercOfBP = 3), so inserting or reordering members changes what any stored or
    ''' COM-passed number maps to.
    ''' </summary>
    <Guid("83154641-06F6-4679-BDE6-06E5E685935A")>
    Enum enuInvestmentMethod
        enuBasketPercOfBP
        enuBasketDollar
        enuSymbolDollar
        enuSymbolPercOfBP
    End Enum
End Interface
