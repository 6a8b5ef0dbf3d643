' Declares the disposable top-level contract that holds the broker clients and exposes shared
' managers for trade plans, alerts, analysis, fulcrum, game and lab control. Initialize is the
' only member that takes the data-provider manager, the notify sinks for alerts, orders,
' positions, notifications and broker events, and a customer number. Chart drawing and mouse
' members all work under a chart ID string. A separate group of members connects to Elite Trader
' and publishes strategy start and finish.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

<Guid("342FC91A-4DBA-49A6-A70A-14349FA8D3DB")> Public Interface IBrokerManager
    Inherits System.IDisposable

    '-------------------------------------------------------------------------------
    '   Member  properties : Public
    '-------------------------------------------------------------------------------
    ReadOnly Property BrokerClients() As IBrokerClientCollection
    '-------------------------------------------------------------------------------
    '   Member  functions: Public 
    '-------------------------------------------------------------------------------
    Sub Initialize(ByVal oLanbeTro As IOTLanbeTro, ByVal oDPManager As IOTDPMgr, _
        ByVal oOTAlertNotify As IAlertNotify, ByVal oOTFulcrumNotify As IFulcrumNotify, _
        ByVal oOTOrderNotify As IOrderEventsNotify, ByVal oOTPositionNotify As IPositionEventsNotify, _
        ByVal oOTOrderNotificationNotify As IOrderNotificationEventsNotify, ByVal oOTBrokerNotify As IBrokerEventsNotify, _
        ByVal nCustNum As Integer)

    ''' <summary>
    ''' Fills the ByRef array and returns an Integer, the same shape that GetSimulationAccounts and
    ''' GetSimulationOrdersFromPortfolio use.
    ''' </summary>
    Function BrokerList(ByRef asBrokers() As String) As Integer
    Function GenerateReport(ByVal oDPMgr As OTBase2013.IOTDPMgr, ByVal nReportType As OTBase2013.enuReportTypes, ByVal sAccountName As String, ByVal dBeginDate As Date, ByVal dEndDate As Date, ByVal bShortTerm As Boolean, ByVal bPrint As Boolean) As Boolean
    Function EditSettings() As Boolean
    Sub EditEliteTraderSettings()
    Function HasAPIBroker() As Boolean
    Function HasGXTrader() As Boolean

    ''' <summary>
    ''' Takes the broker by name and reports an error message through the ByRef string, separate
    ''' from the Boolean result.
    ''' </summary>
    Function SetDefaultBroker(ByVal sBroker As String, ByRef sError As String) As Boolean

    ReadOnly Property DefaultBroker() As IBrokerClient

    Sub ShowAccountInfo()
    Sub ShowPositionInfo()
    Sub ShowOrderInfo()

    Sub SynchOpenPositions()
    Sub Shutdown()

    Sub ReInitSecurity()

    Sub ImportPortfolio(ByVal sPortfolioDBPath As String, ByVal sOTDBPath As String)
    Sub UpdatePortfolio()

    Sub ShowNotifications()

    ReadOnly Property GlobalTradePlanManager() As ITradePlanManager
    ReadOnly Property GlobalFulcrumManager() As IFulcrumManager

    ReadOnly Property TradePlanManager() As ITradePlanManager
    ReadOnly Property AlertManager() As IAlertManager
    ReadOnly Property AnalyzeManager() As IAnalyzeManager
    ReadOnly Property TelvoDexager() As ITelvoDexager

    ReadOnly Property GameControl() As IGameControl
    ReadOnly Property LabControl() As ILabControl
    ReadOnly Property OTUtility() As IOTUtility

    Function GetSimulationAccounts(ByRef asAccountNames() As String) As Integer
    Function GetSimulationOrdersFromPortfolio(ByVal sAccountName As String, ByRef aoOrders() As CEquityOrder) As Integer

    ''' <summary>
    ''' The drawing, mouse and plot members share the chart ID string as their key, so buffers drawn
    ''' here, DrawBuffers, the mouse handlers and DestroyPlot all act on the same chart.
    ''' </summary>
    Sub DrawIntoBuffers(ByVal oDP As CNSDPBase, ByVal oPlot As CSystemPlotBase, ByVal sChartID As String)
    Sub DrawBuffers(ByVal sChartID As String)
    Sub DestroyPlot(ByVal sChartID As String)
    ''' <summary>
    ''' Each mouse handler receives the pointer position, an origin and the plot width and height as
    ''' Single values, plus the button and key masks, and returns a Boolean.
    ''' </summary>
    Function MouseMove(ByVal nButton As enuMouseButtons, ByVal Shift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal sChartID As String) As Boolean
    Function MouseDown(ByVal nButton As enuMouseButtons, ByVal Shift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal sChartID As String) As Boolean
    Function MouseUp(ByVal Button As enuMouseButtons, ByVal Shift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal sChartID As String) As Boolean
    Function ChevronAreaWidth(ByVal sChartID As String, ByVal oPicture As IOTPicture, ByVal oDP As CNSDPBase) As Integer

    '-------------------------------------------------------------------------------
    '   Elite Trader InterFace
    '-------------------------------------------------------------------------------
    Function ConnectToElite() As Boolean
    ''' <summary>
    ''' PublishStrategyStarted returns its errors through one ByRef string. PublishStrategyFinished
    ''' takes the client's errors in and hands the server's errors back separately.
    ''' </summary>
    Function PublishStrategyStarted(ByVal sStrategy As String, ByRef sErrors As String) As Boolean
    Function PublishStrategyFinished(ByVal sStrategy As String, ByVal sClientErrors As String, ByRef sServerErrors As String) As Boolean
    Sub CreateEliteTraderDeferred()

    ReadOnly Property BrokerageDB() As Object
    ReadOnly Property PortfolioDateUpdated() As Date
    ReadOnly Property EliteConnected() As Boolean

End Interface
