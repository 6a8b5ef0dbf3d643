' Central hub for brokerage work. Initialize receives the program's notification sinks,
' data-provider manager and customer number. The broker clients, default broker, alert, analysis,
' trade-plan and other managers are handed out as read-only properties. It also covers portfolio
' import and update, reporting, simulation queries, an external trading-service connection, and
' chart drawing and mouse handling keyed by a chart ID string.
Option Explicit On

Imports System.Runtime.InteropServices



<Guid("B1A97CB9-97BC-4DCF-BFEA-F73318010FF8")>
Public Interface IBrokerManager
    Inherits IDisposable
    '
    '   Methods
    Sub Initialize(ByVal oLanbeTro As IOTLanbeTro, ByVal oDPManager As IOTDPMgr, ByVal oOTAlertNotify As IAlertNotify, ByVal oOTFulcrumNotify As IFulcrumNotify, ByVal oOTOrderNotify As IOrderEventsNotify, ByVal oOTPositionNotify As IPositionEventsNotify, ByVal oOTOrderNotificationNotify As IOrderNotificationEventsNotify, ByVal oOTBrokerNotify As IBrokerEventsNotify, ByVal nCustNum As Integer)
    ''' <summary>
    ''' The broker names array is ByRef so the callee can size it; an Integer result comes back
    ''' alongside it.
    ''' </summary>
    Function BrokerList(ByRef asBrokers() As String) As Integer
    Function GenerateReport(ByVal oDPMgr As IOTDPMgr, ByVal nReportType As enuReportTypes, ByVal sAccountName As String, ByVal dBeginDate As Date, ByVal dEndDate As Date, ByVal bShortTerm As Boolean, ByVal bPrint As Boolean) As Boolean

    Function EditSettings() As Boolean
    Sub EditEliteTraderSettings()
    Sub RefreshEliteTraderAccounts()
    Function HasAPIBroker() As Boolean
    Function HasGXTrader() As Boolean
    Function HasTradeKing() As Boolean


    ''' <summary>
    ''' bFromUI marks a request made from the user interface, and a failure is described through the
    ''' ByRef sError.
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

    Sub ShowNotifications()

    ''' <summary>
    ''' Both simulation queries fill a ByRef array and return an Integer.
    ''' </summary>
    Function GetSimulationAccounts(ByRef asAccountNames() As String) As Integer
    Function GetSimulationOrdersFromPortfolio(ByVal sAccountName As String, ByRef aoOrders() As CEquityOrder) As Integer

    ''' <summary>
    ''' The drawing and cleanup methods all take sChartID, the same key the mouse and chevron
    ''' methods use, so each call targets one chart.
    ''' </summary>
    Sub DrawIntoBuffers(ByVal oDP As CNSDPBase, ByVal oPlot As CSystemPlotBase, ByVal sChartID As String)
    Sub DrawBuffers(ByVal sChartID As String)
    Sub DestroyPlot(ByVal sChartID As String)
    ''' <summary>
    ''' Each mouse method receives the pointer position plus the origin, width and height of the
    ''' area, along with the chart ID, and returns a Boolean.
    ''' </summary>
    Function MouseMove(ByVal nButton As enuMouseButtons, ByVal Shift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal sChartID As String) As Boolean
    Function MouseDown(ByVal nButton As enuMouseButtons, ByVal Shift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal sChartID As String) As Boolean
    Function MouseUp(ByVal Button As enuMouseButtons, ByVal Shift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal sChartID As String) As Boolean

    '
    '   Setup the chevron area width
    Function ChevronAreaWidth(ByVal sChartID As String, ByVal oPicture As IOTPicture, ByVal oDP As CNSDPBase) As Integer

    Function ConnectToElite() As Boolean

    Function PublishStrategyStarted(ByVal sStrategy As String, ByRef sErrors As String) As Boolean
    Function PublishStrategyFinished(ByVal sStrategy As String, ByVal sClientErrors As String, ByRef sServerErrors As String) As Boolean

    Sub CreateEliteTraderDeferred()

    Sub SendOrderAndPositionToOmniVest(ByVal oOrder As IOrder, ByVal oPosition As IPosition)
    ''' <summary>
    ''' Answers whether an order type is supported for an account and symbol, returning the reason
    ''' text ByRef.
    ''' </summary>
    Function EliteSupportsOrder(ByVal sAccount As String, ByVal nOrderType As IOrder.enuOrderType, ByVal sSymbol As String, ByVal nSymbolType As enuSymbolType, ByRef sReason As String) As Boolean
    Function AccountTradedIntoElite(ByVal sAccount As String) As Boolean

    ReadOnly Property TradeViewEnabled() As Boolean
    ''' <summary>
    ''' EnableTradeView takes bFromUI just as SetDefaultBroker does; TradeViewEnabled reads the
    ''' state back.
    ''' </summary>
    Function EnableTradeView(ByVal bEnable As Boolean, ByVal bFromUI As Boolean) As Boolean

    ''' <summary>
    ''' The owner is typed IWin32Window, so any Windows Forms form or control can parent the window
    ''' shown.
    ''' </summary>
    Sub ShowTradeViewUI(ByVal oParent As System.Windows.Forms.IWin32Window)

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
    ''' Typed as Object, so callers must use it late-bound or cast it.
    ''' </summary>
    ReadOnly Property BrokerageDB() As Object
    ReadOnly Property PortfolioDateUpdated() As Date

    ReadOnly Property EliteConnected() As Boolean

End Interface
