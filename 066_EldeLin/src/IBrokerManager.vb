' Contract for the top-level broker manager that holds the broker client collection and a default
' broker, and exposes the trade plan, fulcrum, alert, analysis and data managers as read-only
' properties. Initialize hands it the host objects and every notification sink in one call, and
' the interface also inherits IDisposable. Besides broker selection and settings, it covers
' portfolio import and update, equity history, simulation account queries and reports. Chart
' drawing and mouse input are keyed by a chart ID string.
Imports OSDAO
Imports Microsoft.Win32
Imports System.Windows.Forms
Imports Microsoft.VisualBasic
Imports System.Data.OleDb
Imports System.Runtime.InteropServices

<Guid("066CBFF7-F0CA-4E44-892C-03163FFB2C25")> _
Public Interface IBrokerManager
    Inherits IDisposable

    ''' <summary>
    ''' Initialize is the only member here that receives the notification sinks and nCustNum, so
    ''' they reach the manager through this call alone.
    ''' </summary>
    Sub Initialize(ByVal oLanbeTro As IOTLanbeTro, ByVal oDPManager As IOTDPMgr, ByVal oOTAlertNotify As IAlertNotify, ByVal oOTFulcrumNotify As IFulcrumNotify, ByVal oOTOrderNotify As IOrderEventsNotify, ByVal oOTPositionNotify As IPositionEventsNotify, ByVal oOTOrderNotificationNotify As IOrderNotificationEventsNotify, ByVal oOTBrokerNotify As IBrokerEventsNotify, ByVal nCustNum As Integer)

    ''' <summary>
    ''' BrokerList fills asBrokers by reference and also returns an Integer, the same
    ''' array-plus-Integer shape used by GetSimulationAccounts and GetSimulationOrdersFromPortfolio.
    ''' </summary>
    Function BrokerList(ByRef asBrokers As String()) As Integer
    Function GenerateReport(ByVal oDPMgr As IOTDPMgr, ByVal nReportType As enuReportTypes, ByVal sAccountName As String, ByVal dBeginDate As Date, ByVal dEndDate As Date, ByVal bShortTerm As Boolean, ByVal bPrint As Boolean) As Boolean
    Function EditSettings() As Boolean
    Sub EditEliteTraderSettings()
    Sub RefreshEliteTraderAccounts()
    Function HasAPIBroker() As Boolean
    Function HasGXTrader() As Boolean
    Function HasTradeKing() As Boolean
    ''' <summary>
    ''' bFromUI marks whether the request comes from the user interface; failure text comes back
    ''' through ByRef sError.
    ''' </summary>
    Function SetDefaultBroker(ByVal sBroker As String, ByVal bFromUI As Boolean, ByRef sError As String) As Boolean
    Sub ShowAccountInfo()
    Sub ShowPositionInfo()
    Sub ShowOrderInfo()
    Sub SynchOpenPositions()
    Sub Shutdown()
    Sub ReInitSecurity()
    Sub ImportPortfolio(ByVal sPortfolioDBPath As String, ByVal sOTDBPath As String)
    Sub UpdatePortfolio()
    ''' <summary>
    ''' SaveCurrentEquity takes a single equity value per call, while LoadEquityCurve hands back a
    ''' date array and a value array by reference.
    ''' </summary>
    Sub SaveCurrentEquity(ByVal sAccountName As String, ByVal dEquity As Double)
    Sub LoadEquityCurve(ByVal sAccountName As String, ByRef adDates() As DateTime, ByRef adValues() As Double)
    Sub ShowNotifications()
    Function GetSimulationAccounts(ByRef asAccountNames() As String) As Integer
    Function GetSimulationOrdersFromPortfolio(ByVal sAccountName As String, ByRef aoOrders() As CEquityOrder) As Integer
    ''' <summary>
    ''' DrawIntoBuffers, DrawBuffers and DestroyPlot all take the same sChartID, which ties the
    ''' three calls to one chart.
    ''' </summary>
    Sub DrawIntoBuffers(ByVal oDP As CNSDPBase, ByVal oPlot As CSystemPlotBase, ByVal sChartID As String)
    Sub DrawBuffers(ByVal sChartID As String)
    Sub DestroyPlot(ByVal sChartID As String)
    ''' <summary>
    ''' The three mouse handlers share one signature of button, key mask, point, origin, size and
    ''' chart ID, and each returns a Boolean.
    ''' </summary>
    Function MouseMove(ByVal nButton As enuMouseButtons, ByVal Shift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal sChartID As String) As Boolean
    Function MouseDown(ByVal nButton As enuMouseButtons, ByVal Shift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal sChartID As String) As Boolean
    Function MouseUp(ByVal Button As enuMouseButtons, ByVal Shift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal sChartID As String) As Boolean
    Function ChevronAreaWidth(ByVal sChartID As String, ByVal oPicture As IOTPicture, ByVal oDP As CNSDPBase) As Integer
    Function ConnectToElite() As Boolean
    ''' <summary>
    ''' PublishStrategyStarted and PublishStrategyFinished take the same strategy name; the finished
    ''' call sends client error text in and gets server error text back through ByRef sServerErrors.
    ''' </summary>
    Function PublishStrategyStarted(ByVal sStrategy As String, ByRef sErrors As String) As Boolean
    Function PublishStrategyFinished(ByVal sStrategy As String, ByVal sClientErrors As String, ByRef sServerErrors As String) As Boolean
    Sub CreateEliteTraderDeferred()
    Sub SendOrderAndPositionToOmniVest(ByVal oOrder As IOrder, ByVal oPosition As IPosition)
    ''' <summary>
    ''' Returns a Boolean verdict and hands back text through ByRef sReason.
    ''' </summary>
    Function EliteSupportsOrder(ByVal sAccount As String, ByVal nOrderType As IOrder.enuOrderType, ByVal sSymbol As String, ByVal nSymbolType As enuSymbolType, ByRef sReason As String) As Boolean
    Function AccountTradedIntoElite(ByVal sAccount As String) As Boolean
    ''' <summary>
    ''' EnableTradeView pairs with the TradeViewEnabled property and, like SetDefaultBroker, takes a
    ''' bFromUI flag.
    ''' </summary>
    Function EnableTradeView(ByVal bEnable As Boolean, ByVal bFromUI As Boolean) As Boolean
    ReadOnly Property TradeViewEnabled() As Boolean
    Sub ShowTradeViewUI(ByVal oParent As Windows.Forms.IWin32Window)
    Sub SaveSettings()

#Region "Properties"
    ReadOnly Property BrokerClients() As IBrokerClientCollection
    ReadOnly Property DefaultBroker() As IBrokerClient
    ReadOnly Property GlobalTradePlanManager() As ITradePlanManager
    ReadOnly Property GlobalFulcrumManager() As IFulcrumManager
    ReadOnly Property TradePlanManager() As ITradePlanManager
    ReadOnly Property AlertManager() As IAlertManager
    ReadOnly Property AnalyzeManager() As IAnalyzeManager
    ReadOnly Property TelvoDexager() As ITelvoDexager
    ReadOnly Property GameControl() As IGameControl
    ReadOnly Property LabControl() As ILabControl
    ReadOnly Property OTUtility() As IOTUtility
    ReadOnly Property BrokerageDB() As Object
    ReadOnly Property PortfolioDateUpdated() As DateTime
    ReadOnly Property EliteConnected() As Boolean
    ''' <summary>
    ''' DateFilter, FilterCustomDate and AgreggatePositions are the only writable properties in this
    ''' interface.
    ''' </summary>
    Property DateFilter() As enuBrokerDateFilter
    Property FilterCustomDate() As DateTime
    Property AgreggatePositions() As Boolean
#End Region '"Properties"
End Interface
