' Declares the top-level broker manager. It is initialized with the data managers and one notify
' sink per event kind, holds the broker client collection and a default broker, and exposes the
' alert, analysis, trade-plan, fulcrum and TelvoDexager managers. It also generates reports,
' imports and updates the portfolio, lists simulation accounts and orders, and draws into and out
' of per-chart buffers, with mouse input routed to a chart by sChartID.
Option Strict Off
Option Explicit On 

Imports System

<System.Runtime.InteropServices.Guid("F5100F1F-4BF0-40AD-BDCA-21DBA42B33D6")> _
Public Interface IBrokerManager

    Inherits IDisposable

#Region " IBrokerManager Methods "

    ''' <summary>
    ''' Initialize is the only method here that receives the alert, fulcrum, order, position,
    ''' order-notification and broker sinks, so they are supplied at this call.
    ''' </summary>
    Sub Initialize(ByVal oLanbeTro As IOTLanbeTro, _
     ByVal oDPManager As IOTDPMgr, _
     ByVal oOTAlertNotify As IAlertNotify, _
     ByVal oOTFulcrumNotify As IFulcrumNotify, _
     ByVal oOTOrderNotify As IOrderEventsNotify, _
     ByVal oOTPositionNotify As IPositionEventsNotify, _
     ByVal oOTOrderNotificationNotify As IOrderNotificationEventsNotify, _
     ByVal oOTBrokerNotify As IBrokerEventsNotify, _
     ByVal nCustNum As Integer)

    Function BrokerList(ByRef asBrokers() As String) As Integer

    Function GenerateReport(ByVal oDPMgr As IOTDPMgr, _
     ByVal nReportType As enuReportTypes, _
     ByVal sAccountName As String, _
     ByVal dBeginDate As Date, _
     ByVal dEndDate As Date, _
     ByVal bShortTerm As Boolean, _
     ByVal bPrint As Boolean) As Boolean

    Function EditSettings() As Boolean

    Sub EditEliteTraderSettings()

    Function SetDefaultBroker(ByVal sBroker As String, _
     ByRef sError As String) As Boolean

    Sub ShowAccountInfo()

    Sub ShowPositionInfo()

    Sub ShowOrderInfo()

    Sub SynchOpenPositions()

    Sub Shutdown()

    Sub ReInitSecurity()

    Sub ImportPortfolio(ByVal sPortfolioDBPath As String, _
     ByVal sOTDBPath As String)

    Sub UpdatePortfolio()

    Sub ShowNotifications()

    Function GetSimulationAccounts(ByRef asAccountNames() As String) As Integer

    Function GetSimulationOrdersFromPortfolio(ByVal sAccountName As String, _
     ByRef aoOrders() As CEquityOrder) As Integer

    ''' <summary>
    ''' DrawIntoBuffers, DrawBuffers and DestroyPlot, like the mouse methods below, identify a chart
    ''' by sChartID, so one chart needs the same string in all of them.
    ''' </summary>
    Sub DrawIntoBuffers(ByVal oDP As CNSDPBase, _
     ByVal oPlot As CSystemPlotBase, _
     ByVal sChartID As String)

    Sub DrawBuffers(ByVal sChartID As String)

    Sub DestroyPlot(ByVal sChartID As String)

    Function MouseMove(ByVal nButton As enuMouseButtons, _
     ByVal Shift As enuKeyMasks, _
     ByVal fX As Single, _
     ByVal fY As Single, _
     ByVal fOri_X As Single, _
     ByVal fOri_Y As Single, _
     ByVal fWidth As Single, _
     ByVal fHeight As Single, _
     ByVal sChartID As String) As Boolean

    Function MouseDown(ByVal nButton As enuMouseButtons, _
     ByVal Shift As enuKeyMasks, _
     ByVal fX As Single, _
     ByVal fY As Single, _
     ByVal fOri_X As Single, _
     ByVal fOri_Y As Single, _
     ByVal fWidth As Single, _
     ByVal fHeight As Single, _
     ByVal sChartID As String) As Boolean

    ''' <summary>
    ''' The first parameter is named Button here but nButton in MouseMove and MouseDown; a caller
    ''' passing it by name must use the name this method declares.
    ''' </summary>
    Function MouseUp(ByVal Button As enuMouseButtons, _
     ByVal Shift As enuKeyMasks, _
     ByVal fX As Single, _
     ByVal fY As Single, _
     ByVal fOri_X As Single, _
     ByVal fOri_Y As Single, _
     ByVal fWidth As Single, _
     ByVal fHeight As Single, _
     ByVal sChartID As String) As Boolean

    Function ChevronAreaWidth(ByVal sChartID As String, _
     ByVal oPicture As IOTPicture, _
     ByVal oDP As CNSDPBase) As Integer

    Function ConnectToElite() As Boolean

#End Region 'IBrokerManager Methods

#Region " IBrokerManager Properties "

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
    ''' Typed Object, so callers need a cast or late binding to use it, and late binding compiles
    ''' only in files with Option Strict Off.
    ''' </summary>
    ReadOnly Property BrokerageDB() As Object

    ReadOnly Property PortfolioDateUpdated() As Date

    ReadOnly Property EliteConnected() As Boolean

#End Region 'IBrokerManager Properties

End Interface
