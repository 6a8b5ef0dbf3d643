' Declares the contract for the object that manages trade plans and their templates, with a fixed
' GUID for COM interop. Callers create plans from a data source (CNSDPBase) with an entry record
' and price. They then look plans up, edit them, adjust their orders and stops, and close or
' unapply them. Most single-plan members identify the plan by account, symbol, country, exchange
' and symbol type. Templates are created, edited, saved, cached and listed by target category, and
' both plans and templates can be rebuilt from a BinaryReader. Because the interface inherits
' IDisposable, every implementation must also supply Dispose.
Imports System.Runtime.InteropServices

''' <exclude />
<Guid("C5EE821B-94BC-4447-982F-3083BE08E780")> _
Public Interface ITradePlanManager
    Inherits IDisposable

    ''' <summary>
    ''' Account, symbol, country, exchange and symbol type form the plan key used again by
    ''' ActiveTradePlan, ActiveTradePlanClone, TradePlan, ClearCompletedPlan, UnapplyTradePlan and
    ''' CloseTradePlan; all five arguments are needed to address one plan.
    ''' </summary>
    Function HasActiveTradePlan(ByVal sAccount As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean

    Function NumActiveTradeplans(ByVal sAccountName As String) As Integer
    ''' <summary>
    ''' The four arrays are ByRef, so the implementation may replace the caller's arrays outright;
    ''' callers should read them after the call rather than keep references taken before it.
    ''' </summary>
    Function ActiveTradeplanSymbols(ByVal sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer
    Function ActiveTradePlan(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As ITradePlan
    Function ActiveTradePlanClone(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As ITradePlan
    Function TradePlan(ByVal sAccount As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As ITradePlan
    ''' <summary>
    ''' Unlike the key-based lookups, this one works from a data source plus a Single adjuster, and
    ''' it returns the nested ITradePlan.TypeTradePlanState type rather than a plan.
    ''' </summary>
    Function TradePlanState(ByVal oDP As CNSDPBase, ByVal fAdjuster As Single) As ITradePlan.TypeTradePlanState

    ''' <summary>
    ''' The Create, Edit, Unapply and Close functions all pair a Boolean result with a ByRef sError
    ''' string, so the implementation can return an outcome flag and a message from one call.
    ''' </summary>
    Function CreateTradePlan(ByVal oDP As CNSDPBase, ByVal nEntryRec As Integer, ByVal dEntryPrice As Double, ByVal nOrderAction As IOrder.enuOrderAction, ByVal sProfile As String, ByVal bDragging As Boolean, ByVal bAllowAutoTrade As Boolean, ByRef sError As String) As Boolean
    ''' <summary>
    ''' Adds template, account, quantity and an apply-to-position flag to the inputs of
    ''' CreateTradePlan, and drops its dragging and auto-trade flags.
    ''' </summary>
    Function CreateTradePlanAuto(ByVal oDP As CNSDPBase, ByVal nEntryRec As Integer, ByVal dEntryPrice As Double, ByVal sProfile As String, ByVal sTemplate As String, ByVal sAccountName As String, ByVal nOrderAction As IOrder.enuOrderAction, ByVal fQuantity As Single, ByVal bApplyToPosition As Boolean, ByRef sError As String) As Boolean
    ''' <summary>
    ''' Takes the same inputs as CreateTradePlanAuto, except that bEdit takes the place of
    ''' bApplyToPosition.
    ''' </summary>
    Function CreateTradePlanFromFulcrum(ByVal oDP As CNSDPBase, ByVal nEntryRec As Integer, ByVal dEntryPrice As Double, ByVal sProfile As String, ByVal sTemplate As String, ByVal sAccountName As String, ByVal nOrderAction As IOrder.enuOrderAction, ByVal fQuantity As Single, ByVal bEdit As Boolean, ByRef sError As String) As Boolean
    ''' <summary>
    ''' Takes no data source, entry record or price, and identifies the instrument only by symbol
    ''' and country, with no exchange or symbol type argument.
    ''' </summary>
    Function CreateTradePlanAutoEx(ByVal sProfile As String, ByVal sTemplate As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sAccountName As String, ByVal nOrderAction As IOrder.enuOrderAction, ByVal fQuantity As Single, ByRef sError As String) As Boolean
    Function EditTradePlan(ByVal sAccount As String, ByVal oDP As CNSDPBase, ByVal dCurrentPrice As Double, ByVal bAddStop As Boolean, ByRef sError As String) As Boolean

    Sub ClearCompletedPlan(ByVal sAccount As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    ''' <summary>
    ''' Edit sessions are closed by instrument key without an account, or all together through
    ''' CloseAnyEditSession.
    ''' </summary>
    Sub CloseEditSession(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    Sub CloseAnyEditSession()


    ''' <summary>
    ''' Returns plans through a ByRef ITradePlan array next to an Integer result, the same pattern
    ''' ActiveTradeplanSymbols uses.
    ''' </summary>
    Function CompletedPlans(ByVal sAccountName As String, ByRef aoTradePlans() As ITradePlan) As Integer
    Function UnapplyTradePlan(ByVal sAccount As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef sError As String) As Boolean

    ''' <summary>
    ''' Closing works at three scopes: every plan, every plan in one account, or one plan by its
    ''' five-part key. Only the single-plan form takes the bUI flag.
    ''' </summary>
    Function CloseAllTradePlans(ByRef sError As String) As Boolean
    Function CloseAllTradePlansInAccount(ByVal sAccount As String, ByRef sError As String) As Boolean
    Function CloseTradePlan(ByVal sAccount As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bUI As Boolean, ByRef sError As String) As Boolean

    ''' <summary>
    ''' EmptyTemplate takes no inputs, while CreateTemplate needs a target category from
    ''' ITradePlanTemplate.enuTemplateTarget.
    ''' </summary>
    Function EmptyTemplate() As ITradePlanTemplate
    Function CreateTemplate(ByVal nTarget As ITradePlanTemplate.enuTemplateTarget, ByRef sError As String) As Boolean
    ''' <summary>
    ''' The first EditTemplate overload works by template name and reports through sError. The other
    ''' two take the template ByRef, so the caller's reference may point to a different template
    ''' afterwards. The longest overload also returns the entry type ByRef and accepts a
    ''' strategy-finder parameter delegate and a read-only flag.
    ''' </summary>
    Function EditTemplate(ByVal sTemplate As String, ByVal bFulcrum As Boolean, ByRef sError As String) As Boolean
    Function EditTemplate(ByRef oTemplate As ITradePlanTemplate, ByVal bFulcrum As Boolean) As Boolean
    Function EditTemplate(ByRef oTemplate As ITradePlanTemplate, ByRef nEntryType As ITradePlan.enuEntryType, ByVal sStrategyName As String, ByVal bFulcrum As Boolean, ByVal delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter, ByVal bBlockReadOnly As Boolean) As Boolean
    Function SaveTemplate(ByVal oTemplate As ITradePlanTemplate, ByRef sError As String) As Boolean
    Sub CacheTemplates()
    Sub UpdateTemplateInCache(ByVal sTemplateName As String, ByVal oTemplate As ITradePlanTemplate)
    ''' <summary>
    ''' Each template listing comes in two overloads: one unfiltered, and one limited to a single
    ''' enuTemplateTarget.
    ''' </summary>
    Function TemplateNames() As List(Of String)
    Function TemplateNames(ByVal nTarget As ITradePlanTemplate.enuTemplateTarget) As List(Of String)
    Function Templates() As List(Of ITradePlanTemplate)
    Function Templates(ByVal nTarget As ITradePlanTemplate.enuTemplateTarget) As List(Of ITradePlanTemplate)

    ''' <summary>
    ''' Order edits address their target by position: step index, then condition index within the
    ''' step, then order index. AdjustOrder has no error output, whereas ReplaceOrder returns a
    ''' Boolean and sError.
    ''' </summary>
    Sub AdjustOrder(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal nOrder As Integer, ByVal dLevel As Double, ByVal bStopPrice As Boolean)
    Function ReplaceOrder(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal nOrder As Integer, ByVal dLevel As Double, ByVal bStopPrice As Boolean, ByRef sError As String) As Boolean
    Sub CancelOrder(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nConditionIndex As Integer, ByVal nOrderIndex As Integer)
    ''' <summary>
    ''' fThreshold and fStopLevel are ByRef in both AdjustStop and ReplaceStop, so the caller's
    ''' variables may hold new values after the call.
    ''' </summary>
    Sub AdjustStop(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal bThreshold As Boolean, ByVal fEntryLevel As Single, ByRef fThreshold As Single, ByRef fStopLevel As Single)
    Function ReplaceStop(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal bThreshold As Boolean, ByVal fEntryLevel As Single, ByRef fThreshold As Single, ByRef fStopLevel As Single, ByRef sError As String) As Boolean
    ''' <summary>
    ''' RemoveStop and ShowStopDetails locate a stop by step and stop index only, without the
    ''' condition index that AdjustStop uses.
    ''' </summary>
    Sub RemoveStop(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nStopIndex As Integer)
    Sub ShowStopDetails(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nStopIndex As Integer)

    Function TradePlanTemplate(ByVal sTemplateName As String) As ITradePlanTemplate
    ''' <summary>
    ''' A BinaryReader reads forward from its current position, so each reader must sit at the start
    ''' of a serialized template or plan. TradePlanFromPriorBinary also takes the version string the
    ''' data was written with.
    ''' </summary>
    Function TemplateFromBinary(ByVal oBin As IO.BinaryReader) As ITradePlanTemplate
    Function TradePlanFromBinary(ByVal oBin As IO.BinaryReader) As ITradePlan
    Function TradePlanFromPriorBinary(ByVal oBin As IO.BinaryReader, ByVal sVersionFrom As String) As ITradePlan

    Function CloneTradePlan(ByVal oTradePlan As ITradePlan) As ITradePlan
    Function CloneTemplate(ByVal oTemplate As ITradePlanTemplate) As ITradePlanTemplate

    Sub RemovePlansByAccount(ByVal sAccountName As String)
    Function ManageTemplates(ByVal bModal As Boolean, ByRef sError As String) As Boolean

    Sub UpdateSDKCollections()
    ''' <summary>
    ''' The same sChartID string ties these three drawing calls to the GraphObject and
    ''' ChevronAreaWidth members for one chart.
    ''' </summary>
    Sub DrawIntoBuffers(ByVal oDP As CNSDPBase, ByVal oPlot As CSystemPlotBase, ByVal sChartID As String)
    Sub DrawBuffers(ByVal sChartID As String)
    Sub DestroyPlot(ByVal sChartID As String)

    ''' <summary>
    ''' Processing is limited to one periodicity and compression pair per call.
    ''' </summary>
    Sub ProcessTradePlans(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    Sub SynchTradePlans()
    Sub ClearVBAFolder()
    Sub InitTradeplans()
    ''' <summary>
    ''' Failure is reported both as a typed ITradePlan.enuValidationError code and as text, and both
    ''' outputs are ByRef.
    ''' </summary>
    Function ValidateTradePlan(ByVal oTradePlan As ITradePlan, ByVal oOrderSupport As IOrderSupport, ByVal bValidateQuantity As Boolean, ByRef nError As ITradePlan.enuValidationError, ByRef sError As String) As Boolean
    ''' <summary>
    ''' The plan is passed ByRef, so after the call the caller's reference may point to a different
    ''' plan object.
    ''' </summary>
    Sub TranslatePlan(ByRef oTradePlan As ITradePlan)

    ''' <summary>
    ''' oTradePlan is ByRef here as well, so the caller's plan reference may change along with the
    ''' Boolean result.
    ''' </summary>
    Function ApplyTradePlanToPosition(ByVal oPositionMgr As IPositionManager, ByVal oDP As CNSDPBase, ByRef oTradePlan As ITradePlan) As Boolean
    Function ChevronAreaWidth(ByVal sChartID As String, ByVal oPicture As IOTPicture, ByVal oDP As CNSDPBase) As Integer

    Function GetPositionInfo(ByVal oTradePlan As ITradePlan, ByVal oDP As CNSDPBase) As List(Of CPositionInfo)

    Sub DumpOptionChain(ByVal oDP As COTDPBase, ByVal sPath As String, ByVal dDate As Date)
    ''' <summary>
    ''' oWindowinfo is ByRef, which lets the implementation hand a window description back to the
    ''' caller.
    ''' </summary>
    Sub ShowOptionChain(ByVal oDP As COTDPBase, ByVal bAddOptionToSelectedGroup As Boolean, ByRef oWindowinfo As IWindowInfo)
    Function ShowOptionFinder(ByVal oDP As CNSDPBase, ByVal oGraph As IOTGraph) As Boolean


    Sub ShowTradeThrottle()
    Sub ShowQuickTrade(ByVal oDP As CNSDPBase)
    Sub UpdateQuickTrade(ByVal oDP As CNSDPBase)
    Sub CloseTradeThrottle(ByVal bWarn As Boolean)
    Sub RefreshTradeThrottle()
    Sub CloseThrottleTrades(ByVal bAllThrottleTrades As Boolean, ByVal sThrottleID As String, ByVal sAccount As String)
    ''' <summary>
    ''' All five arrays are ByRef, so the implementation may replace them during the call.
    ''' </summary>
    Sub DisplayBasketUI(ByVal sGroup As String, ByRef asSymbol() As String, ByRef asCountry() As String, ByRef asExchange() As String, ByRef anSymbolType() As enuSymbolType, ByRef asName() As String)
    Sub CloseBasket(ByVal bAllBaskets As Boolean, ByVal sBasket As String, ByVal sAccount As String)
    ''' <summary>
    ''' The basket and throttle lookups take the broker name together with the position.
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

    ''' <summary>
    ''' The property is WriteOnly and typed Object, so callers can set the brokerage database but
    ''' never read it back through this interface, and any type compiles.
    ''' </summary>
    WriteOnly Property BrokerageDB() As Object
    ReadOnly Property DefaultTemplate() As String
    ''' <summary>
    ''' As the default property, manager(sChartID) returns that chart's CGraphBase without naming
    ''' GraphObject.
    ''' </summary>
    Default ReadOnly Property GraphObject(ByVal sChartID As String) As CGraphBase

    ReadOnly Property FulcrumManager() As IFulcrumManager
    ''' <summary>
    ''' A SortedList keeps its entries ordered by string key, so throttle trades come back sorted by
    ''' their keys.
    ''' </summary>
    ReadOnly Property ThrottleTrades() As SortedList(Of String, TypeThrottleTrade)

    ''' <summary>
    ''' The four values take 0 to 3 in declaration order, pairing a basket or a single symbol with a
    ''' Dollar or PercOfBP amount. Reordering the values changes their numbers for any stored or
    ''' COM-side use.
    ''' </summary>
    <Guid("8C481053-D133-40E0-9E7C-F04DB3586D8F")> _
    Enum enuInvestmentMethod
        enuBasketPercOfBP
        enuBasketDollar
        enuSymbolDollar
        enuSymbolPercOfBP
    End Enum
End Interface
