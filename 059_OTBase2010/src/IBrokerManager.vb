' Top-level broker contract. Initialize takes the IOTLanbeTro object, the data-provider manager,
' one sink per notification kind and a customer number. The manager exposes the broker client
' collection, a default broker, and the alert, analysis, trade-plan, fulcrum, game and lab
' managers. It also generates reports, imports and updates the portfolio, lists simulation
' accounts and their orders, and forwards chart drawing and mouse input keyed by a chart ID
' string. It inherits IDisposable and declares a separate Shutdown.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("0C06D8BF-AD0D-446A-8BDC-B90DA6F5CC10")> _
Public Interface IBrokerManager
    Inherits System.IDisposable

    ''' <summary>
    ''' Each sink parameter is typed to its own notify interface, so one object can fill several
    ''' roles only by implementing each of those interfaces.
    ''' </summary>
    Sub Initialize(ByVal oLanbeTro As IOTLanbeTro, ByVal oDPManager As IOTDPMgr, ByVal oOTAlertNotify As IAlertNotify, ByVal oOTFulcrumNotify As IFulcrumNotify, ByVal oOTOrderNotify As IOrderEventsNotify, ByVal oOTPositionNotify As IPositionEventsNotify, ByVal oOTOrderNotificationNotify As IOrderNotificationEventsNotify, ByVal oOTBrokerNotify As IBrokerEventsNotify, ByVal nCustNum As Integer)
    ''' <summary>
    ''' Fills the ByRef array and also returns an Integer.
    ''' </summary>
    Function BrokerList(ByRef asBrokers() As String) As Integer
    ReadOnly Property BrokerClients() As IBrokerClientCollection
    ReadOnly Property DefaultBroker() As IBrokerClient
    Function GenerateReport(ByVal oDPMgr As IOTDPMgr, ByVal nReportType As enuReportTypes, ByVal sAccountName As String, ByVal dBeginDate As Date, ByVal dEndDate As Date, ByVal bShortTerm As Boolean, ByVal bPrint As Boolean) As Boolean
    Function EditSettings() As Boolean
    Sub EditEliteTraderSettings()
    Function SetDefaultBroker(ByVal sBroker As String, ByRef sError As String) As Boolean
    Sub ShowAccountInfo()
    Sub ShowPositionInfo()
    Sub ShowOrderInfo()
    Sub SynchOpenPositions()
    Sub Shutdown()
    ReadOnly Property GlobalTradePlanManager() As ITradePlanManager
    ReadOnly Property GlobalFulcrumManager() As IFulcrumManager
    Sub ReInitSecurity()
    Sub ImportPortfolio(ByVal sPortfolioDBPath As String, ByVal sOTDBPath As String)
    Sub UpdatePortfolio()
    Sub ShowNotifications()
    Function GetSimulationAccounts(ByRef asAccountNames() As String) As Integer
    Function GetSimulationOrdersFromPortfolio(ByVal sAccountName As String, ByRef aoOrders() As CEquityOrder) As Integer


    ''' <summary>
    ''' DrawIntoBuffers, DrawBuffers and DestroyPlot share sChartID as the key for a chart's plot.
    ''' The mouse functions below take the same ID, along with pointer position, an origin, and a
    ''' width and height.
    ''' </summary>
    Sub DrawIntoBuffers(ByVal oDP As CNSDPBase, ByVal oPlot As CSystemPlotBase, ByVal sChartID As String)
    Sub DrawBuffers(ByVal sChartID As String)
    Sub DestroyPlot(ByVal sChartID As String)

    Function MouseMove(ByVal nButton As enuMouseButtons, ByVal Shift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal sChartID As String) As Boolean
    Function MouseDown(ByVal nButton As enuMouseButtons, ByVal Shift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal sChartID As String) As Boolean
    Function MouseUp(ByVal Button As enuMouseButtons, ByVal Shift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal sChartID As String) As Boolean

    Function ChevronAreaWidth(ByVal sChartID As String, ByVal oPicture As OTBase2010.IOTPicture, ByVal oDP As CNSDPBase) As Integer

    ReadOnly Property AlertManager() As IAlertManager
    ReadOnly Property AnalyzeManager() As IAnalyzeManager
    ReadOnly Property TelvoDexager() As ITelvoDexager
    ReadOnly Property GameControl() As IGameControl
    ReadOnly Property LabControl() As ILabControl
    Function ConnectToElite() As Boolean
    ReadOnly Property OTUtility() As IOTUtility
    ''' <summary>
    ''' BrokerageDB is typed Object, so under Option Strict Off callers reach its members by late
    ''' binding, checked only at run time.
    ''' </summary>
    ReadOnly Property BrokerageDB() As Object
    ReadOnly Property PortfolioDateUpdated() As Date
    ReadOnly Property EliteConnected() As Boolean
    ReadOnly Property TradePlanManager() As ITradePlanManager
End Interface
