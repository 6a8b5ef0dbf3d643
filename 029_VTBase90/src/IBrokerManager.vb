' Top-level coordinator for broker clients and the managers around them. Initialize receives the
' decision object, the data-provider manager, the notification sinks and a customer number, and
' per its comment creates the managers and clients if they do not yet exist, so it comes before
' the manager properties are used. Shutdown and the inherited Dispose end that life. Between them,
' the manager routes portfolio import, reports and simulation, and forwards chart drawing, mouse
' input and chevron width by a chart ID string that ties those calls to one chart.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("349D7565-1FB1-4295-822F-C27B8B109546")> Public Interface IBrokerManager
    Inherits IDisposable

    'Causes the manager and broker client objects to be instantiated if not already
    'and pass "the deciders" from the OTLanbeTro that they will use to either
    'execute or reject a trading action (place/replace/cancel an order, etc).
    Sub Initialize(ByVal oLanbeTro As IOTLanbeTro,
        ByVal oDPManager As IOTDPMgr,
        ByVal oOTAlertNotify As IAlertNotify,
        ByVal oOTFulcrumNotify As IFulcrumNotify,
        ByVal oOTOrderNotify As IOrderEventsNotify,
        ByVal oOTPositionNotify As IPositionEventsNotify,
        ByVal oOTOrderNotificationNotify As IOrderNotificationEventsNotify,
        ByVal oOTBrokerNotify As IBrokerEventsNotify,
        ByVal nCustNum As Integer)

    'Broker control
    Function BrokerList(ByRef asBrokers() As String) As Integer
    ''' <summary>
    ''' GenerateReport takes its own IOTDPMgr argument rather than relying on the one given to
    ''' Initialize, and reports the outcome as a Boolean.
    ''' </summary>
    Function GenerateReport(ByVal oDPMgr As IOTDPMgr, ByVal nReportType As enuReportTypes,
        ByVal sAccountName As String, ByVal dBeginDate As Date, ByVal dEndDate As Date,
        ByVal bShortTerm As Boolean, ByVal bPrint As Boolean) As Boolean
    Function EditSettings() As Boolean
    Sub EditEliteTraderSettings()
    Function HasAPIBroker() As Boolean
    Function HasGXTrader() As Boolean
    ''' <summary>
    ''' Failure is reported through sError as well as through the Boolean result.
    ''' </summary>
    Function SetDefaultBroker(ByVal sBroker As String, ByRef sError As String) As Boolean
    Sub ShowAccountInfo()
    Sub ShowPositionInfo()
    Sub ShowOrderInfo()
    Sub SynchOpenPositions()
	Sub Shutdown()
	Sub ReInitSecurity()

    'Portfolio Management
    Sub ImportPortfolio(ByVal sPortfolioDBPath As String, ByVal sOTDBPath As String)
    Sub UpdatePortfolio()

    'Notification Display
    Sub ShowNotifications()

    'Portfolio Simulation
    Function GetSimulationAccounts(ByRef asAccountNames() As String) As Integer
    ''' <summary>
    ''' Like GetSimulationAccounts and BrokerList, this returns an Integer and fills an array passed
    ''' ByRef, so the implementation can allocate a new array for the caller.
    ''' </summary>
    Function GetSimulationOrdersFromPortfolio(ByVal sAccountName As String,
        ByRef aoOrders() As CEquityOrder) As Integer

    'Performing a drawing operation
    Sub DrawIntoBuffers(ByVal oDP As CNSDPBase, ByVal oPlot As CSystemPlotBase,
        ByVal sChartID As String)

    'Drawing  
    Sub DrawBuffers(ByVal sChartID As String)

    'Cleaning up
    Sub DestroyPlot(ByVal sChartID As String)

    'Mouse Moving
    Function MouseMove(ByVal nButton As enuMouseButtons,
        ByVal Shift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single,
        ByVal fOri_X As Single, ByVal fOri_Y As Single,
        ByVal fWidth As Single, ByVal fHeight As Single,
        ByVal sChartID As String) As Boolean

    'Mouse Down
    Function MouseDown(ByVal nButton As enuMouseButtons,
        ByVal Shift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single,
        ByVal fOri_X As Single, ByVal fOri_Y As Single,
        ByVal fWidth As Single, ByVal fHeight As Single,
        ByVal sChartID As String) As Boolean

    'Mouse Up
    Function MouseUp(ByVal Button As enuMouseButtons,
        ByVal Shift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single,
        ByVal fOri_X As Single, ByVal fOri_Y As Single,
        ByVal fWidth As Single, ByVal fHeight As Single,
        ByVal sChartID As String) As Boolean

    'Chart margins
    Function ChevronAreaWidth(ByVal sChartID As String,
        ByVal oPicture As IOTPicture, ByVal oDP As CNSDPBase) As Integer

    'Used to connect to elite
    Function ConnectToElite() As Boolean

    'Used to distribute strategy performance statistics
    Function PublishStrategyStarted(ByVal sStrategy As String, ByRef sErrors As String) As Boolean
    ''' <summary>
    ''' PublishStrategyFinished passes client-side errors in and returns server-side errors through
    ''' sServerErrors.
    ''' </summary>
    Function PublishStrategyFinished(ByVal sStrategy As String, ByVal sClientErrors As String, ByRef sServerErrors As String) As Boolean
    Sub CreateEliteTraderDeferred()

    'Managers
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
    ''' <summary>
    ''' BrokerageDB is typed Object, so callers must cast it or use late binding, and type mistakes
    ''' show up only at run time.
    ''' </summary>
    ReadOnly Property BrokerageDB() As Object
    ReadOnly Property PortfolioDateUpdated() As Date

    ReadOnly Property EliteConnected() As Boolean
End Interface
