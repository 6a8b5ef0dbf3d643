' Top-level broker layer. Initialize passes in the data-provider manager, the notification sinks
' and a customer number. The manager then exposes broker clients, the default broker, and the
' trade plan, alert, analyze and fulcrum managers. It also offers reporting, portfolio import and
' update, and chart drawing and mouse handling per chart ID. It is IDisposable and also has an
' explicit Shutdown.
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("716C3D6B-C41F-4749-8107-1ED188004835")> Public Interface IBrokerManager
    Inherits IDisposable

    ReadOnly Property BrokerClients() As IBrokerClientCollection
    ReadOnly Property DefaultBroker() As IBrokerClient
    ''' <summary>
    ''' The order, position, order-notification and broker sinks use the same interfaces that
    ''' IBrokerClient accepts in its Advise methods.
    ''' </summary>
    Sub Initialize(ByVal oLanbeTro As IOTLanbeTro,
                   ByVal oDPManager As IOTDPMgr,
                   ByVal oOTAlertNotify As IAlertNotify,
                   ByVal oOTFulcrumNotify As IFulcrumNotify,
                   ByVal oOTOrderNotify As IOrderEventsNotify,
                   ByVal oOTPositionNotify As IPositionEventsNotify,
                   ByVal oOTOrderNotificationNotify As IOrderNotificationEventsNotify,
                   ByVal oOTBrokerNotify As IBrokerEventsNotify,
                   ByVal nCustNum As Integer
                   )
    ReadOnly Property GlobalTradePlanManager() As ITradePlanManager
    ReadOnly Property GlobalFulcrumManager() As IFulcrumManager
    ReadOnly Property TradePlanManager() As ITradePlanManager
    ReadOnly Property AlertManager() As IAlertManager
    ReadOnly Property AnalyzeManager() As IAnalyzeManager
    ReadOnly Property TelvoDexager() As ITelvoDexager
    ReadOnly Property GameControl() As IGameControl
    ReadOnly Property LabControl() As ILabControl
    ''' <summary>
    ''' BrokerList fills asBrokers ByRef and returns the Integer count, the same pattern
    ''' GetSimulationAccounts and GetSimulationOrdersFromPortfolio use.
    ''' </summary>
    Function BrokerList(ByRef asBrokers() As String) As Integer
    ''' <summary>
    ''' GenerateReport covers one account from dBeginDate to dEndDate and takes its data manager as
    ''' an argument rather than using the one given to Initialize.
    ''' </summary>
    Function GenerateReport(ByVal oDPMgr As IOTDPMgr, ByVal nReportType As enuReportTypes, ByVal sAccountName As String, ByVal dBeginDate As Date, ByVal dEndDate As Date, ByVal bShortTerm As Boolean, ByVal bPrint As Boolean) As Boolean
    Function EditSettings() As Boolean
    Sub EditEliteTraderSettings()
    Sub RefreshEliteTraderAccounts()
    Function HasAPIBroker() As Boolean
    Function HasGXTrader() As Boolean
    Function SetDefaultBroker(ByVal sBroker As String, ByRef sError As String) As Boolean
    Sub ShowAccountInfo()
    Sub ShowPositionInfo()
    Sub ShowOrderInfo()
    Sub SynchOpenPositions()
    Sub Shutdown()
    Sub ReInitSecurity()
    Sub ImportPortfolio(ByVal sPortfolioDBPath As String, ByVal sOTDBPath As String)
    Sub UpdatePortfolio()
    Sub ShowNotifications()
    Function GetSimulationAccounts(ByRef asAccountNames() As String) As Integer
    Function GetSimulationOrdersFromPortfolio(ByVal sAccountName As String, ByRef aoOrders() As CEquityOrder) As Integer
    ''' <summary>
    ''' Chart drawing is keyed by sChartID: DrawIntoBuffers takes a data object and plot for that
    ''' chart, and DrawBuffers and DestroyPlot take the same ID.
    ''' </summary>
    Sub DrawIntoBuffers(ByVal oDP As CNSDPBase, ByVal oPlot As CSystemPlotBase, ByVal sChartID As String)
    Sub DrawBuffers(ByVal sChartID As String)
    Sub DestroyPlot(ByVal sChartID As String)
    ''' <summary>
    ''' The mouse handlers receive the button, modifier key mask, pointer position, fOri_X and
    ''' fOri_Y, width, height and chart ID, and return a Boolean.
    ''' </summary>
    Function MouseMove(ByVal nButton As enuMouseButtons, ByVal Shift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal sChartID As String) As Boolean
    Function MouseDown(ByVal nButton As enuMouseButtons, ByVal Shift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal sChartID As String) As Boolean
    Function MouseUp(ByVal Button As enuMouseButtons, ByVal Shift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal sChartID As String) As Boolean
    Function ChevronAreaWidth(ByVal sChartID As String, oPicture As IOTPicture, ByVal oDP As CNSDPBase) As Integer
    Function ConnectToElite() As Boolean
    Function PublishStrategyStarted(ByVal sStrategy As String, ByRef sErrors As String) As Boolean
    Function PublishStrategyFinished(ByVal sStrategy As String, ByVal sClientErrors As String, ByRef sServerErrors As String) As Boolean
    Sub CreateEliteTraderDeferred()
    Sub SendOrderAndPositionToOmniVest(ByVal oOrder As IOrder, ByVal oPosition As IPosition)

    ' These 4 MUST be last.
    ' -----------------------------------
    ReadOnly Property PortfolioDateUpdated() As Date
    ''' <summary>
    ''' The interface is COM-visible with a fixed Guid, and member order sets the vtable slots COM
    ''' clients bind to, so inserting or moving members changes the binary layout.
    ''' </summary>
    ReadOnly Property BrokerageDB() As Object
    ReadOnly Property OTUtility() As IOTUtility
    ReadOnly Property EliteConnected() As Boolean
End Interface
