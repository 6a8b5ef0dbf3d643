Option Strict On
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

''' <summary>
''' The manager is IDisposable and exposes the per-area managers listed under Properties.
''' </summary>
<Guid("B7ADF326-D73E-44BD-A009-C995530457FC")> _
Public Interface IBrokerManager
    Inherits IDisposable

    '=========================================================================
    'Broker Initialize
    '
    'This method is called by Analysis Control to provide the Brokerage
    'component with a pointer to the currently running LanbeTro
    '
    '=========================================================================
    Sub Initialize(ByVal oLanbeTro As IOTLanbeTro, ByVal oDPManager As IOTDPMgr, ByVal oOTAlertNotify As IAlertNotify, ByVal oOTFulcrumNotify As IFulcrumNotify, ByVal oOTOrderNotify As IOrderEventsNotify, ByVal oOTPositionNotify As IPositionEventsNotify, ByVal oOTOrderNotificationNotify As IOrderNotificationEventsNotify, ByVal oOTBrokerNotify As IBrokerEventsNotify, ByVal nCustNum As Integer)

    '=========================================================================
    'BrokerList - Get list of Brokers
    '
    'Analysis control calls this to get a list of available
    'brokers to display in the Analysis Control Select Broker Grid
    '=========================================================================
    Function BrokerList(ByRef asBrokers() As String) As Integer


    '=========================================================================
    ' Generate Report
    '
    ' Offer brokers ability to offer their own reports
    '
    '=========================================================================
    Function [GenerateReport](ByVal oDPMgr As IOTDPMgr, ByVal nReportType As enuReportTypes, ByVal sAccountName As String, ByVal dBeginDate As Date, ByVal dEndDate As Date, ByVal bShortTerm As Boolean, ByVal bPrint As Boolean) As Boolean
    '=========================================================================
    'EditSettings - Called by Analysis Control 
    '(only when in simulation mode or when the user chooses to edit settings
    ') when the Edit Brokerage Settings icon is clicked
    'The object is expected to show its own edit dialog
    '=========================================================================
    Function [EditSettings]() As Boolean
    Sub EditEliteTraderSettings()
    Sub RefreshEliteTraderAccounts()


    '=========================================================================
    'HasAPIBroker - Get List of API Brokers
    '
    '=========================================================================
    Function [HasAPIBroker]() As Boolean
    ''' <summary>
    ''' Each check returns a plain Boolean with no error detail.
    ''' </summary>
    Function [HasGXTrader]() As Boolean
    Function [HasTradeKing]() As Boolean

    '=========================================================================
    'SetDefaultBroker - Set the DefaultBroker
    '
    'Is called when the Default Broker is chosen from the Tools Menu
    'sBroker contains the new Default broker name
    '
    '=========================================================================
    Function [SetDefaultBroker](ByVal sBroker As String, ByVal bFromUI As Boolean, ByRef sError As String) As Boolean
    Sub [ShowAccountInfo]()
    Sub [ShowPositionInfo]()
    Sub [ShowOrderInfo]()

    '=========================================================================
    'SynchOpenPositions - 
    '
    'Is called when apportfolio is opened or when recalc is hit.
    'It needs to force a bring up to date of open positions after
    'analysis control gets fully initialized
    '
    '=========================================================================
    Sub [SynchOpenPositions]()

    '=========================================================================
    'ShutDown - Close all DB's and Destroy the window
    '
    'Close the Portfolio (Settings has already been saved by the brokerage
    'component at this point in time - the default folder was set by the user
    'when it was chosen)
    'Kill the brokerage object IB
    '
    '=========================================================================
    Sub [Shutdown]()

    '=========================================================================
    ' ReInitSecurity: Logout User
    '
    ' This code needs to add Reading the SSO Ticket, Usage Flag, and Bar limit
    ' This code will be put in two locations:
    '	1) Before testing subscri[ption status
    '	2) When checked for Usage (call by timer)
    '
    '=========================================================================
    Sub [ReInitSecurity]()

    '=========================================================================
    ' Import Portfolio: Import Old Table to new Object Model
    '
    ' Console calls this when it does an upgrade
    '
    '=========================================================================
    Sub [ImportPortfolio](ByVal sPortfolioDBPath As String, ByVal sOTDBPath As String)


    '=========================================================================
    ' UpdatePortfolio - Upgrade portfolio from Old to New
    '
    ' This is called when FL clicked
    ' Won't call back to Recalc portfolio
    ' Modify the values once
    '=========================================================================
    Sub [UpdatePortfolio]()

    Sub [ShowNotifications]()

    ''' <summary>
    ''' Account names come back through the ByRef array, separately from the Integer result.
    ''' </summary>
    Function [GetSimulationAccounts](ByRef asAccountNames() As String) As Integer
    Function [GetSimulationOrdersFromPortfolio](ByVal sAccountName As String, ByRef aoOrders() As CEquityOrder) As Integer

    ''' <summary>
    ''' DrawIntoBuffers, DrawBuffers and DestroyPlot share sChartID as the key for per-chart state.
    ''' </summary>
    Sub [DrawIntoBuffers](ByVal oDP As CNSDPBase, ByVal oPlot As CSystemPlotBase, ByVal sChartID As String)
    Sub [DrawBuffers](ByVal sChartID As String)

    '''<summary>tells the component to clean up any objects associated with the plot (the chartobject)</summary>
    '''<param name="sChartID"></param>
    '''<remarks>OT calls this when the plot window is being destroyed</remarks>
    Sub [DestroyPlot](ByVal sChartID As String)
    ''' <summary>
    ''' Pointer position comes with the plot's origin and size. The Boolean result reports back to
    ''' the caller.
    ''' </summary>
    Function [MouseMove](ByVal nButton As enuMouseButtons, ByVal Shift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal sChartID As String) As Boolean

    Function [MouseDown](ByVal nButton As enuMouseButtons, ByVal Shift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal sChartID As String) As Boolean
    ''' <summary>
    ''' This parameter is named Button where the other handlers use nButton, which matters to
    ''' callers passing it by name.
    ''' </summary>
    Function [MouseUp](ByVal Button As enuMouseButtons, ByVal Shift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal sChartID As String) As Boolean

    ''' <summary>
    ''' The width is computed per chart from the chart id, picture and data.
    ''' </summary>
    Function [ChevronAreaWidth](ByVal sChartID As String, ByVal oPicture As IOTPicture, ByVal oDP As CNSDPBase) As Integer


    '======================================================
    ' Elite
    '======================================================

    '''<summary>Attempts to log into the Elite service. 
    '''False == something failed in the connect process e.g. You have No Unblocked services.</summary>
    ''' <returns>True if successfully connected to Elite</returns>
    Function [ConnectToElite]() As Boolean

    ''' <summary>
    ''' The start and finish calls form a pair. Finish sends client errors in and returns server
    ''' errors ByRef.
    ''' </summary>
    Function PublishStrategyStarted(ByVal sStrategy As String, ByRef sErrors As String) As Boolean
    Function PublishStrategyFinished(ByVal sStrategy As String, ByVal sClientErrors As String, ByRef sServerErrors As String) As Boolean
    Sub CreateEliteTraderDeferred()
    Sub SendOrderAndPositionToOmniVest(ByVal oOrder As IOrder, ByVal oPosition As IPosition)
    ''' <summary>
    ''' The reason comes back ByRef alongside the Boolean.
    ''' </summary>
    Function EliteSupportsOrder(ByVal sAccount As String, ByVal nOrderType As IOrder.enuOrderType, ByVal sSymbol As String, nSymbolType As enuSymbolType, ByRef sReason As String) As Boolean
    Function AccountTradedIntoElite(ByVal sAccount As String) As Boolean

    Function EnableTradeView(bEnable As Boolean, bFromUI As Boolean) As Boolean
    ''' <summary>
    ''' The interface has no setter, so this state changes only through EnableTradeView.
    ''' </summary>
    ReadOnly Property [TradeViewEnabled] As Boolean
    ''' <summary>
    ''' The IWin32Window argument is the owner window for the UI shown.
    ''' </summary>
    Sub ShowTradeViewUI(ByVal oParent As IWin32Window)

#Region " Properties "

    ReadOnly Property [BrokerClients]() As IBrokerClientCollection
    ReadOnly Property [DefaultBroker]() As IBrokerClient
    ''' <summary>
    ''' Global and non-global trade plan managers are exposed separately.
    ''' </summary>
    ReadOnly Property [GlobalTradePlanManager]() As ITradePlanManager
    ReadOnly Property [GlobalFulcrumManager]() As IFulcrumManager
    ReadOnly Property [TradePlanManager]() As ITradePlanManager
    ReadOnly Property [AlertManager]() As IAlertManager
    ReadOnly Property [AnalyzeManager]() As IAnalyzeManager
    ReadOnly Property [TelvoDexager]() As ITelvoDexager
    ReadOnly Property [GameControl]() As IGameControl
    ReadOnly Property [LabControl]() As ILabControl
    ReadOnly Property [OTUtility]() As IOTUtility

    ''' <summary>
    ''' The property is typed Object, so callers under Option Strict On must cast it before use.
    ''' </summary>
    ReadOnly Property BrokerageDB() As Object

    ReadOnly Property [PortfolioDateUpdated]() As Date

    ReadOnly Property [EliteConnected] As Boolean

#End Region

End Interface
