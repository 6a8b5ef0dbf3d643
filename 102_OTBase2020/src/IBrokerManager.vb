' Manages all broker clients from one place. Initialize receives the data manager, the
' notification sinks for alerts, orders, positions, notifications and broker events, and a
' customer number. The manager then exposes the client collection, the default broker, and the
' trade-plan, alert, analysis and other managers. It also drives reports, portfolio import and
' update, per-chart drawing and mouse handling, and publishing of strategy start and finish, and
' it is disposable.
Option Explicit On
Option Strict On

Imports System

<System.Runtime.InteropServices.Guid("90DBE574-7D3A-41A8-8783-68291F7B91FF")> Public Interface IBrokerManager
    Inherits IDisposable

    Sub Initialize(ByVal oLanbeTro As IOTLanbeTro, ByVal oDPManager As IOTDPMgr, ByVal oOTAlertNotify As IAlertNotify, ByVal oOTFulcrumNotify As IFulcrumNotify, ByVal oOTOrderNotify As IOrderEventsNotify, ByVal oOTPositionNotify As IPositionEventsNotify, ByVal oOTOrderNotificationNotify As IOrderNotificationEventsNotify, ByVal oOTBrokerNotify As IBrokerEventsNotify, ByVal nCustNum As Integer)
    ''' <summary>
    ''' Fills the ByRef array with broker names and returns an Integer.
    ''' </summary>
    Function BrokerList(ByRef asBrokers() As String) As Integer
    Function GenerateReport(ByVal oDPMgr As IOTDPMgr, ByVal nReportType As enuReportTypes, ByVal sAccountName As String, ByVal dBeginDate As Date, ByVal dEndDate As Date, ByVal bShortTerm As Boolean, ByVal bPrint As Boolean) As Boolean
    Function EditSettings() As Boolean
    Sub EditEliteTraderSettings()
    Sub RefreshEliteTraderAccounts()

    Function HasAPIBroker() As Boolean
    Function HasGXTrader() As Boolean
    Function HasTradeKing() As Boolean
    Function SetDefaultBroker(ByVal sBroker As String, ByVal bFromUI As Boolean, ByRef sError As String) As Boolean

    Sub ShowAccountInfo()
    Sub ShowPositionInfo()
    Sub ShowOrderInfo()


    Sub SynchOpenPositions()

    ''** Performance Related ** ''
    Sub Shutdown()

    Sub ReInitSecurity()

    Sub ImportPortfolio(ByVal sPortfolioDBPath As String, ByVal sOTDBPath As String)

    Sub UpdatePortfolio()

    Sub ShowNotifications()

    Function GetSimulationAccounts(ByRef asAccountNames() As String) As Integer

    ''' <summary>
    ''' Fills a ByRef array of the concrete CEquityOrder class, not an interface, for the named
    ''' account, and returns an Integer.
    ''' </summary>
    Function GetSimulationOrdersFromPortfolio(ByVal sAccountName As String, ByRef aoOrders() As Global.OTBase2020.CEquityOrder) As Integer


    ''' <summary>
    ''' These chart members take sChartID to identify the chart they act on, and DestroyPlot takes
    ''' the same id.
    ''' </summary>
    Sub DrawIntoBuffers(ByVal oDP As CNSDPBase, ByVal oPlot As CSystemPlotBase, ByVal sChartID As String)
    Sub DrawBuffers(ByVal sChartID As String)

    Sub DestroyPlot(ByVal sChartID As String)
    ''' <summary>
    ''' Each mouse handler receives the pointer position, the origin and size of the drawing area,
    ''' and the chart id, and returns a Boolean. MouseUp names its first parameter Button rather
    ''' than nButton, which matters to callers that use named arguments.
    ''' </summary>
    Function MouseMove(ByVal nButton As enuMouseButtons, ByVal Shift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal sChartID As String) As Boolean
    Function MouseDown(ByVal nButton As enuMouseButtons, ByVal Shift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal sChartID As String) As Boolean
    Function MouseUp(ByVal Button As enuMouseButtons, ByVal Shift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal sChartID As String) As Boolean
    Function ChevronAreaWidth(ByVal sChartID As String, ByVal oPicture As IOTPicture, ByVal oDP As CNSDPBase) As Integer

    Function ConnectToElite() As Boolean

    Function PublishStrategyStarted(ByVal sStrategy As String, ByRef sErrors As String) As Boolean
    ''' <summary>
    ''' Takes the client-side errors in and hands server-side errors back through ByRef
    ''' sServerErrors.
    ''' </summary>
    Function PublishStrategyFinished(ByVal sStrategy As String, ByVal sClientErrors As String, ByRef sServerErrors As String) As Boolean

    Sub CreateEliteTraderDeferred()
    Sub SendOrderAndPositionToOmniVest(ByVal oOrder As IOrder, ByVal oPosition As IPosition)
    Function EliteSupportsOrder(ByVal sAccount As String, ByVal nOrderType As IOrder.enuOrderType, ByVal sSymbol As String, ByVal nSymbolType As enuSymbolType, ByRef sReason As String) As Boolean
    Function AccountTradedIntoElite(ByVal sAccount As String) As Boolean

    Function EnableTradeView(ByVal bEnable As Boolean, ByVal bFromUI As Boolean) As Boolean

    ReadOnly Property TradeViewEnabled() As Boolean

    ''' <summary>
    ''' The IWin32Window argument is the owner window for the user interface this shows.
    ''' </summary>
    Sub ShowTradeViewUI(ByVal oParent As System.Windows.Forms.IWin32Window)

    ReadOnly Property BrokerClients() As IBrokerClientCollection
    ReadOnly Property DefaultBroker() As IBrokerClient

    ''' <summary>
    ''' A global and a plain TradePlanManager are exposed as separate properties.
    ''' </summary>
    ReadOnly Property GlobalTradePlanManager() As ITradePlanManager
    ReadOnly Property GlobalFulcrumManager() As IFulcrumManager

    ReadOnly Property TradePlanManager() As ITradePlanManager
    ReadOnly Property AlertManager() As IAlertManager
    ReadOnly Property AnalyzeManager() As IAnalyzeManager
    ReadOnly Property TelvoDexager() As ITelvoDexager
    ReadOnly Property GameControl() As IGameControl
    ReadOnly Property LabControl() As ILabControl
    ReadOnly Property OTUtility() As IOTUtility

    ReadOnly Property BrokerageDB() As Object      '' do not publish client object
    ReadOnly Property PortfolioDateUpdated() As Date

    ReadOnly Property EliteConnected() As Boolean


End Interface
