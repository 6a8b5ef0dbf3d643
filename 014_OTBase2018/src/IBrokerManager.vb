' Coordinates brokers at the top level. Initialize receives the data-provider manager and the
' notify sinks for alerts, fulcrums, orders, positions, order notifications and broker events. The
' manager exposes the broker clients and default broker, global and per-broker trade-plan
' managers, the alert, analyze and other sub-managers, and reporting. It also handles portfolio
' import and update, simulation-account queries, per-chart drawing and mouse input, and settings
' UI. It is also IDisposable, alongside an explicit Shutdown.
Imports System.Runtime.InteropServices

<Guid("4514F430-6956-4050-A6E4-17A26B9FE669")>
Public Interface IBrokerManager
    Inherits IDisposable

    Sub Initialize(ByVal oLanbeTro As IOTLanbeTro, ByVal oDPManager As IOTDPMgr, ByVal oOTAlertNotify As IAlertNotify, ByVal oOTFulcrumNotify As IFulcrumNotify, ByVal oOTOrderNotify As IOrderEventsNotify, ByVal oOTPositionNotify As IPositionEventsNotify, ByVal oOTOrderNotificationNotify As IOrderNotificationEventsNotify, ByVal oOTBrokerNotify As IBrokerEventsNotify, ByVal nCustNum As Integer)

    ReadOnly Property BrokerClients() As IBrokerClientCollection
    ''' <summary>
    ''' Fills asBrokers through ByRef and returns how many names it holds.
    ''' </summary>
    Function BrokerList(ByRef asBrokers() As String) As Integer

    ''' <summary>
    ''' Builds a report of nReportType for one account between dBeginDate and dEndDate, with bPrint
    ''' and bShortTerm as options, and returns success.
    ''' </summary>
    Function GenerateReport(ByVal oDPMgr As IOTDPMgr, ByVal nReportType As enuReportTypes, ByVal sAccountName As String, ByVal dBeginDate As Date, ByVal dEndDate As Date, ByVal bShortTerm As Boolean, ByVal bPrint As Boolean) As Boolean

    Function EditSettings() As Boolean
    Sub EditEliteTraderSettings()
    Sub RefreshEliteTraderAccounts()
    Function HasAPIBroker() As Boolean
    Function HasGXTrader() As Boolean
    Function HasTradeKing() As Boolean

    ReadOnly Property DefaultBroker() As IBrokerClient
    ''' <summary>
    ''' bFromUI marks a change made by the user, and a failure comes back with its reason in sError.
    ''' </summary>
    Function SetDefaultBroker(ByVal sBroker As String, ByVal bFromUI As Boolean, ByRef sError As String) As Boolean

    Sub ShowAccountInfo()
    Sub ShowPositionInfo()
    Sub ShowOrderInfo()

    ReadOnly Property GlobalTradePlanManager() As ITradePlanManager ' active entries on *any* broker or ignored by all

    ' Global Fulcrums (on *any* broker or ignored by all)
    ReadOnly Property GlobalFulcrumManager() As IFulcrumManager
    ReadOnly Property TradePlanManager() As ITradePlanManager   ' per broker

    Readonly Property AlertManager() As IAlertManager
    Readonly Property AnalyzeManager() As IAnalyzeManager
    ReadOnly Property TelvoDexager() As ITelvoDexager
    ReadOnly Property GameControl() As IGameControl
    ReadOnly Property LabControl() As ILabControl
    ReadOnly Property OTUtility() As IOTUtility

    ''' <summary>
    ''' Typed as Object, so callers must cast it to the concrete type they expect.
    ''' </summary>
    ReadOnly Property BrokerageDB() As Object

    Sub SynchOpenPositions()
    Sub Shutdown()

    Sub ReInitSecurity()

    Sub ImportPortfolio(ByVal sPortfolioDBPath As String, ByVal sOTDBPath As String)

    ''' <summary>
    ''' Both simulation queries fill a ByRef array and return its count.
    ''' </summary>
    Function GetSimulationAccounts(ByRef asAccountNames() As String) As Integer
    Function GetSimulationOrdersFromPortfolio(ByVal sAccountName As String, ByRef aoOrders() As CEquityOrder) As Integer

    'order notifications
    ReadOnly Property PortfolioDateUpdated() As Date
    Sub UpdatePortfolio()
    Sub ShowNotifications()

    ''' <summary>
    ''' Chart members are keyed by sChartID, so drawing, mouse handling and DestroyPlot for one
    ''' chart must all use the same ID.
    ''' </summary>
    Sub DrawIntoBuffers(ByVal oDP As CNSDPBase, ByVal oPlot As CSystemPlotBase, ByVal sChartID As String)
    Sub DrawBuffers(ByVal sChartID As String)
    Sub DestroyPlot(ByVal sChartID As String)
    ''' <summary>
    ''' Each mouse handler receives the point plus the chart origin and size, and returns a Boolean
    ''' result.
    ''' </summary>
    Function MouseMove(ByVal nButton As enuMouseButtons, ByVal Shift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal sChartID As String) As Boolean
    Function MouseDown(ByVal nButton As enuMouseButtons, ByVal Shift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal sChartID As String) As Boolean
    Function MouseUp(ByVal Button As enuMouseButtons, ByVal Shift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal sChartID As String) As Boolean
    Function ChevronAreaWidth(ByVal sChartID As String, ByVal oPicture As IOTPicture, ByVal oDP As CNSDPBase) As Integer

    ReadOnly Property EliteConnected() As Boolean ' temp - 6.0
    Function ConnectToElite() As Boolean ' temp - 6.0
    Function PublishStrategyStarted(ByVal sStrategy As String, ByRef sErrors As String) As Boolean 'publishes any interested account
    Function PublishStrategyFinished(ByVal sStrategy As String, ByVal sClientErrors As String, ByRef sServerErrors As String) As Boolean 'publishes any interested account
    Sub CreateEliteTraderDeferred() ' temp - 6.0
    Sub SendOrderAndPositionToOmniVest(ByVal oOrder As IOrder, ByVal oPosition As IPosition) 'send a position to omnivest

    ' check with elite on whether or not RT can allow order
    Function EliteSupportsOrder(ByVal sAccount As String, ByVal nOrderType As IOrder.enuOrderType, ByVal sSymbol As String, ByVal nSymbolType As enuSymbolType, ByRef sReason As String) As Boolean

    Function AccountTradedIntoElite(ByVal sAccount As String) As Boolean 'returns whether or not elite grabs trades from a given account

    ' for trade view
    ReadOnly Property TradeViewEnabled() As Boolean
    ''' <summary>
    ''' Like SetDefaultBroker, takes bFromUI to mark a user-initiated change and returns a Boolean
    ''' result.
    ''' </summary>
    Function EnableTradeView(ByVal bEnable As Boolean, ByVal bFromUI As Boolean) As Boolean

    ''' <summary>
    ''' oParent is the owner window for the UI that is shown.
    ''' </summary>
    Sub ShowTradeViewUI(ByVal oParent As IWin32Window)

End Interface
