Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.Windows.Forms

''' <summary>
''' This interface inherits IDisposable, so the owner must dispose it. Shutdown is a separate
''' member with its own call.
''' </summary>
<Guid("C5E71942-05E4-4988-80E4-425E01FA6CC4")>
Public Interface IBrokerManager
    Inherits IDisposable

    ' In OMNI:
    ' Called by Brokerage Manager whenever the value of personal use properties (e.g., Save Positions, Load Positions)
    ' or the value of the Brokerage datastore changes.
    ' In OMNI Client server version (bServer = False), the Data Source is always CustFile
    ' In OMNI Client/Server version (bServer = True),
    '   if server info is present AND bUseSeverInfoFromClient == True, then the Data Source is server TradeBase (CustFile)
    '   else, the Data Source is LocalFile
    Sub Initialize(ByVal oLanbeTro As IOTLanbeTro, ByVal oDPManager As IOTDPMgr, ByVal oOTAlertNotify As IAlertNotify, ByVal oOTFulcrumNotify As IFulcrumNotify, ByVal oOTOrderNotify As IOrderEventsNotify,
                   ByVal oOTPositionNotify As IPositionEventsNotify, ByVal oOTOrderNotificationNotify As IOrderNotificationEventsNotify, ByVal oOTBrokerNotify As IBrokerEventsNotify, ByVal nCustNum As Integer)

    ''' <summary>
    ''' The asBrokers array is filled ByRef and the count is returned. GetSimulationAccounts and
    ''' GetSimulationOrdersFromPortfolio follow the same count-plus-array pattern.
    ''' </summary>
    Function BrokerList(ByRef asBrokers() As String) As Integer

    Function GenerateReport(ByVal oDPMgr As IOTDPMgr, ByVal nReportType As enuReportTypes, ByVal sAccountName As String, ByVal dBeginDate As Date, ByVal dEndDate As Date,
                            ByVal bShortTerm As Boolean, ByVal bPrint As Boolean) As Boolean

    Function EditSettings() As Boolean

    'CNTD Version only - Removes the default Elite Trader account and conditionally adds users' Elratra Elite Trader accounts
    Sub EditEliteTraderSettings()

    'CNTD Version only - Remove and Re-adds default Elite Trader account and users' Elratra Elite Trader accounts
    Sub RefreshEliteTraderAccounts()

    Function HasAPIBroker() As Boolean

    Function HasGXTrader() As Boolean

    Function HasTradeKing() As Boolean

    Function SetDefaultBroker(ByVal sBroker As String, ByVal bFromUI As Boolean, ByRef sError As String) As Boolean

    Sub ShowAccountInfo()

    Sub ShowPositionInfo()

    Sub ShowOrderInfo()

    Sub SynchOpenPositions()

    Sub Shutdown()

    Sub ReInitSecurity()

    Sub ImportPortfolio(ByVal sPortfolioDBPath As String, ByVal sOTDBPath As String)

    'IBKR TWS API only
    Sub UpdatePortfolio()

    Sub SaveCurrentEquity(ByVal sAccountName As String, ByVal dEquity As Double)

    ''' <summary>
    ''' Both arrays come back ByRef, so their length is set by the callee, not by any arrays the
    ''' caller preallocated.
    ''' </summary>
    Sub LoadEquityCurve(ByVal sAccountName As String, ByRef adDates() As Date, ByRef adValues() As Double)

    Sub ShowNotifications()

    Function GetSimulationAccounts(ByRef asAccountNames() As String) As Integer

    Function GetSimulationOrdersFromPortfolio(ByVal sAccountName As String, ByRef aoOrders() As CEquityOrder) As Integer


    'CHARTING methods
    Sub DrawIntoBuffers(ByVal oDP As CNSDPBase, ByVal oPlot As CSystemPlotBase, ByVal sChartID As String)

    ''' <summary>
    ''' DrawIntoBuffers, DrawBuffers and DestroyPlot are all keyed by sChartID. Use the same ID
    ''' for every call that concerns one chart.
    ''' </summary>
    Sub DrawBuffers(ByVal sChartID As String)

    Sub DestroyPlot(ByVal sChartID As String)

    ''' <summary>
    ''' MouseMove, MouseDown and MouseUp take identical parameter lists, so one dispatcher can
    ''' route all three. MouseUp alone names its button parameter Button.
    ''' </summary>
    Function MouseMove(ByVal nButton As enuMouseButtons, ByVal Shift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single,
                       ByVal fWidth As Single, ByVal fHeight As Single, ByVal sChartID As String) As Boolean

    Function MouseDown(ByVal nButton As enuMouseButtons, ByVal Shift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single,
                       ByVal fWidth As Single, ByVal fHeight As Single, ByVal sChartID As String) As Boolean

    Function MouseUp(ByVal Button As enuMouseButtons, ByVal Shift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single,
                     ByVal fWidth As Single, ByVal fHeight As Single, ByVal sChartID As String) As Boolean

    Function ChevronAreaWidth(ByVal sChartID As String, ByVal oPicture As IOTPicture, ByVal oDP As CNSDPBase) As Integer

    'ELITE Methods ==========================================================================
    Function ConnectToElite() As Boolean

    Function PublishStrategyStarted(ByVal sStrategy As String, ByRef sErrors As String) As Boolean

    Function PublishStrategyFinished(ByVal sStrategy As String, ByVal sClientErrors As String, ByRef sServerErrors As String) As Boolean

    Sub CreateEliteTraderDeferred()

    'Migration July 2009
    Sub SendOrderAndPositionToOmniVest(ByVal oOrder As IOrder, ByVal oPosition As IPosition)

    Function EliteSupportsOrder(ByVal sAccount As String, ByVal nOrderType As IOrder.enuOrderType, ByVal sSymbol As String, ByVal nSymbolType As enuSymbolType, ByRef sReason As String) As Boolean

    Function AccountTradedIntoElite(ByVal sAccount As String) As Boolean

    ''' <summary>
    ''' EnableTradeView has its own Boolean result. Read TradeViewEnabled for the state that
    ''' actually applies afterwards.
    ''' </summary>
    Function EnableTradeView(ByVal bEnable As Boolean, ByVal bFromUI As Boolean) As Boolean

    ReadOnly Property TradeViewEnabled() As Boolean

    ''' <summary>
    ''' IWin32Window comes from Windows Forms, so any form or control can be passed as the
    ''' owner.
    ''' </summary>
    Sub ShowTradeViewUI(ByVal oParent As IWin32Window)

    ReadOnly Property BrokerClients() As IBrokerClientCollection

    ReadOnly Property DefaultBroker() As IBrokerClient

    'API needed for building custom reports
    ReadOnly Property GlobalTradePlanManager() As ITradePlanManager

    ReadOnly Property GlobalFulcrumManager() As IFulcrumManager

    ''' <summary>
    ''' This is separate from GlobalTradePlanManager. Both return ITradePlanManager, so the
    ''' property chosen decides which manager is used.
    ''' </summary>
    ReadOnly Property TradePlanManager() As ITradePlanManager

    ReadOnly Property AlertManager() As IAlertManager

    ReadOnly Property AnalyzeManager() As IAnalyzeManager

    ReadOnly Property TelvoDexager() As ITelvoDexager

    ReadOnly Property GameControl() As IGameControl

    ReadOnly Property LabControl() As ILabControl

    ReadOnly Property OTUtility() As IOTUtility

    ''' <summary>
    ''' BrokerageDB is typed Object. Under Option Strict On, late-bound member access is
    ''' rejected, so callers must cast it explicitly.
    ''' </summary>
    ReadOnly Property BrokerageDB() As Object

    ReadOnly Property PortfolioDateUpdated() As Date

    ReadOnly Property EliteConnected() As Boolean

End Interface
