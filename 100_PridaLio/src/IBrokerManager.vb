' Describes the top-level trading service. Initialize receives the data objects, six listener
' objects and a customer number; other members list brokers and choose a default, show account,
' position and order views, import, update and synchronise the portfolio, produce reports, publish
' strategy runs, and draw and handle mouse input for chart overlays keyed by sChartID. The broker
' clients and the trade plan, fulcrum, alert, analyze and data managers are exposed as read-only
' properties.
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.Windows.Forms


<Guid("D1F63CC3-585A-4D3A-9A5C-B401DCA525E0")>
Public Interface IBrokerManager
  Inherits IDisposable
  ''' <summary>
  ''' The six notify parameters are the listeners for alert, fulcrum, order, position,
  ''' order-notification and broker events.
  ''' </summary>
  Sub Initialize(ByVal oLanbeTro As IOTLanbeTro,
                 ByVal oDPManager As IOTDPMgr,
                 ByVal oOTAlertNotify As IAlertNotify,
                 ByVal oOTFulcrumNotify As IFulcrumNotify,
                 ByVal oOTOrderNotify As IOrderEventsNotify,
                 ByVal oOTPositionNotify As IPositionEventsNotify,
                 ByVal oOTOrderNotificationNotify As IOrderNotificationEventsNotify,
                 ByVal oOTBrokerNotify As IBrokerEventsNotify,
                 ByVal nCustNum As Integer)

  Function BrokerList(ByRef asBrokers() As String) As Integer
  Function GenerateReport(ByVal oDPMgr As IOTDPMgr,
                          ByVal nReportType As enuReportTypes,
                          ByVal sAccountName As String,
                          ByVal dBeginDate As Date,
                          ByVal dEndDate As Date,
                          ByVal bShortTerm As Boolean,
                          ByVal bPrint As Boolean) As Boolean

  Function EditSettings() As Boolean
  Sub EditEliteTraderSettings()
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
  ''' DrawIntoBuffers, DrawBuffers and DestroyPlot all take sChartID, so one chart's drawing state
  ''' is addressed by that string across the three calls.
  ''' </summary>
  Sub DrawIntoBuffers(ByVal oDP As CNSDPBase, ByVal oPlot As CSystemPlotBase, ByVal sChartID As String)
  Sub DrawBuffers(ByVal sChartID As String)
  Sub DestroyPlot(ByVal sChartID As String)
  ''' <summary>
  ''' MouseMove, MouseDown and MouseUp share one parameter list and return Boolean; MouseUp names
  ''' its first parameter Button rather than nButton, which matters to callers using named
  ''' arguments.
  ''' </summary>
  Function MouseMove(ByVal nButton As enuMouseButtons, ByVal Shift As enuKeyMasks,
                     ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single,
                     ByVal fWidth As Single, ByVal fHeight As Single, ByVal sChartID As String) As Boolean

  Function MouseDown(ByVal nButton As enuMouseButtons, ByVal Shift As enuKeyMasks,
                     ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single,
                     ByVal fWidth As Single, ByVal fHeight As Single, ByVal sChartID As String) As Boolean

  Function MouseUp(ByVal Button As enuMouseButtons, ByVal Shift As enuKeyMasks,
                   ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single,
                   ByVal fWidth As Single, ByVal fHeight As Single,
                   ByVal sChartID As String) As Boolean

  Function ChevronAreaWidth(ByVal sChartID As String, ByVal oPicture As IOTPicture, oDP As CNSDPBase) As Integer

  Function ConnectToElite() As Boolean
  ''' <summary>
  ''' PublishStrategyStarted returns errors by reference; PublishStrategyFinished takes client-side
  ''' errors in and returns server-side errors by reference.
  ''' </summary>
  Function PublishStrategyStarted(sStrategy As String, ByRef sErrors As String) As Boolean
  Function PublishStrategyFinished(sStrategy As String, sClientErrors As String, ByRef sServerErrors As String) As Boolean
  Sub CreateEliteTraderDeferred()
  Sub SendOrderAndPositionToOmniVest(ByVal oOrder As IOrder, ByVal oPosition As IPosition)

  'Interface Properties:
  '-----------------------------------------------------------------------------	
  ReadOnly Property BrokerClients As IBrokerClientCollection
  ReadOnly Property DefaultBroker As IBrokerClient
  ''' <summary>
  ''' GlobalTradePlanManager and TradePlanManager are separate properties of the same
  ''' ITradePlanManager type.
  ''' </summary>
  ReadOnly Property GlobalTradePlanManager As ITradePlanManager
  ReadOnly Property GlobalFulcrumManager As IFulcrumManager
  ReadOnly Property TradePlanManager As ITradePlanManager

  ReadOnly Property AlertManager As IAlertManager
  ReadOnly Property AnalyzeManager As IAnalyzeManager
  ReadOnly Property TelvoDexager As ITelvoDexager
  ReadOnly Property GameControl As IGameControl
  ReadOnly Property LabControl As ILabControl
  ReadOnly Property OTUtility As IOTUtility
  ''' <summary>
  ''' Typed Object, so callers cast it or rely on late binding, and its members are not checked at
  ''' compile time.
  ''' </summary>
  ReadOnly Property BrokerageDB As Object
  ReadOnly Property PortfolioDateUpdated As Date
  ReadOnly Property EliteConnected As Boolean

End Interface
