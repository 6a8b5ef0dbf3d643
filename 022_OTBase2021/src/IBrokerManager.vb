' Defines the contract for the object that holds all broker clients and the managers around them.
' Initialize receives the host objects, the data provider manager and the notify sinks for alerts,
' orders, positions, order notifications and broker events. The other members reach clients
' through BrokerClients and DefaultBroker. The chart-facing members all key their work on
' sChartID. The interface inherits IDisposable alongside its own Shutdown.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

<GuidAttribute("C5AB5BF0-61C9-45C2-B26D-7944A461E0EC")> _
Public Interface IBrokerManager
    Inherits IDisposable

    Sub Initialize(ByVal oLanbeTro As IOTLanbeTro, ByVal oDPManager As IOTDPMgr, ByVal oOTAlertNotify As IAlertNotify, ByVal oOTFulcrumNotify As IFulcrumNotify, ByVal oOTOrderNotify As IOrderEventsNotify, ByVal oOTPositionNotify As IPositionEventsNotify, ByVal oOTOrderNotificationNotify As IOrderNotificationEventsNotify, oOTBrokerNotify As IBrokerEventsNotify, ByVal nCustNum As Integer)
    ''' <summary>
    ''' BrokerList, GetSimulationAccounts and GetSimulationOrdersFromPortfolio share one shape: an
    ''' array filled ByRef alongside an Integer result.
    ''' </summary>
    Function BrokerList(ByRef asBrokers() As String) As Integer
    ''' <summary>
    ''' GenerateReport takes a data provider manager on each call, separate from the one passed to
    ''' Initialize.
    ''' </summary>
    Function GenerateReport(ByVal oDPMgr As IOTDPMgr, _
                            ByVal nReportType As enuReportTypes, ByVal sAccountName As String, _
                            ByVal dBeginDate As Date, ByVal dEndDate As Date, _
                            ByVal bShortTerm As Boolean, ByVal bPrint As Boolean) As Boolean
    Function EditSettings() As Boolean
    Sub EditEliteTraderSettings()
    Sub RefreshEliteTraderAccounts()
    Function HasAPIBroker() As Boolean
    Function HasGXTrader() As Boolean
    Function HasTradeKing() As Boolean
    ''' <summary>
    ''' SetDefaultBroker and EnableTradeView both take bFromUI, so an implementation can tell a user
    ''' action from a programmatic one.
    ''' </summary>
    Function SetDefaultBroker(ByVal sBroker As String, ByVal bFromUI As Boolean, ByRef sError As String) As Boolean
    Sub ShowAccountInfo()
    Sub ShowPositionInfo()
    Sub ShowOrderInfo()
    Sub SynchOpenPositions()
    Sub Shutdown()
    Sub ReInitSecurity()
    ''' <summary>
    ''' This ImportPortfolio takes a second database path, unlike the one-path
    ''' IBrokerClient.ImportPortfolio.
    ''' </summary>
    Sub ImportPortfolio(ByVal sPortfolioDBPath As String, ByVal sOTDBPath As String)
    Sub UpdatePortfolio() ' FOR INTRADAY SIGNAL ALERTS
    Sub ShowNotifications()
    Function GetSimulationAccounts(ByRef asAccountNames() As String) As Integer
    Function GetSimulationOrdersFromPortfolio(ByVal sAccountName As String, ByRef aoOrders() As CEquityOrder) As Integer
    Sub DrawIntoBuffers(ByVal oDP As CNSDPBase, ByVal oPlot As CSystemPlotBase, ByVal sChartID As String) ' called from chart to draw portfolio info into the buffers
    Sub DrawBuffers(ByVal sChartID As String) 'chart calls flush the buffers(draw them). 
    Sub DestroyPlot(ByVal sChartID As String) 'chart calls this when he's deleted. this cleans up this plot from the collections.
    ''' <summary>
    ''' The three mouse handlers share one shape: the pointer position in fX and fY, the fOri_X,
    ''' fOri_Y, fWidth and fHeight geometry, and the chart ID. Each returns a Boolean to the chart.
    ''' </summary>
    Function MouseMove(ByVal nButton As enuMouseButtons, ByVal Shift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal sChartID As String) As Boolean
    Function MouseDown(ByVal nButton As enuMouseButtons, ByVal Shift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal sChartID As String) As Boolean
    ''' <summary>
    ''' MouseUp names its first parameter Button, not nButton, which matters only to callers using
    ''' named arguments.
    ''' </summary>
    Function MouseUp(ByVal Button As enuMouseButtons, ByVal Shift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal sChartID As String) As Boolean
    Function ChevronAreaWidth(ByVal sChartID As String, ByVal oPicture As IOTPicture, ByVal oDP As CNSDPBase) As Integer
    Function ConnectToElite() As Boolean
    ''' <summary>
    ''' PublishStrategyStarted and PublishStrategyFinished are a pair keyed by strategy name. The
    ''' finish call sends client errors in and takes server errors back ByRef.
    ''' </summary>
    Function PublishStrategyStarted(ByVal sStrategy As String, ByRef sErrors As String) As Boolean
    Function PublishStrategyFinished(ByVal sStrategy As String, ByVal sClientErrors As String, ByRef sServerErrors As String) As Boolean
    Sub CreateEliteTraderDeferred()
    Sub SendOrderAndPositionToOmniVest(ByVal oOrder As IOrder, ByVal oPosition As IPosition)
    ''' <summary>
    ''' nOrderType uses the enum nested inside IOrder, and sReason comes back ByRef.
    ''' </summary>
    Function EliteSupportsOrder(sAccount As String, nOrderType As IOrder.enuOrderType, ByVal sSymbol As String, ByVal nSymbolType As enuSymbolType, ByRef sReason As String) As Boolean
    Function AccountTradedIntoElite(ByVal sAccount As String) As Boolean

    Function EnableTradeView(bEnable As Boolean, bFromUI As Boolean) As Boolean
    ReadOnly Property TradeViewEnabled As Boolean
    Sub ShowTradeViewUI(oParent As IWin32Window)

    ReadOnly Property BrokerClients() As IBrokerClientCollection
    ReadOnly Property DefaultBroker() As IBrokerClient

    ReadOnly Property GlobalTradePlanManager() As ITradePlanManager
    ReadOnly Property GlobalFulcrumManager() As IFulcrumManager
    ReadOnly Property TradePlanManager() As ITradePlanManager
    ReadOnly Property AlertManager() As IAlertManager
    ReadOnly Property AnalyzeManager() As IAnalyzeManager
    ReadOnly Property TelvoDexager() As ITelvoDexager
    ReadOnly Property GameControl() As IGameControl ' returns a referance not a new instance
    ReadOnly Property LabControl() As ILabControl
    ReadOnly Property OTUtility() As IOTUtility
    ''' <summary>
    ''' BrokerageDB is typed Object, so callers must cast it and get no compile-time checking of its
    ''' members.
    ''' </summary>
    ReadOnly Property BrokerageDB() As Object
    ReadOnly Property PortfolioDateUpdated() As Date
    ReadOnly Property EliteConnected() As Boolean

End Interface
