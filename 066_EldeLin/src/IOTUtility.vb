' Declares the host services that plug-ins and scripts call into: charts and graphs, symbol
' lookups, real-time data references, analysis notifications, order-type formatting and broker
' account routing. By inheriting the broker, order, position, order-notification, alert and
' fulcrum notify interfaces and IDisposable, an implementer also receives those callbacks and
' provides Dispose. Several resources work in pairs: GetDataReference with FreeDataReference, and
' SubscribeAnalyzeNotification with UnSubscribeAnalyzeNotification through the handle it returns.
' Chart and graph members find a chart by symbol, country, exchange and symbol type, plus
' periodicity and compression.
Imports System.Runtime.InteropServices
<Guid("82C0887B-7DAA-4566-BB74-26E65C6BD078")> _
Public Interface IOTUtility
    Inherits IBrokerEventsNotify, IOrderEventsNotify, IPositionEventsNotify, IOrderNotificationEventsNotify, IAlertNotify, IFulcrumNotify, IDisposable

    'Description: This Enumeration is used to define which collection to retreive
    ' from a call to IOTUtility.GetSDKCollection
    ' Example: oUtil.GetSDKCollection( IOTUtility.enuSDKCollectionType.enuSystems )
    ' Note: The Collections within OmniTrader should be aware of OmniTraders Mode [Real/Lab]
    '       Hence, the call to IOTUtility.GetSDKCollection will handle the idea of a "default"
    '       collection. For instance, a call to GetSDKCollection( IOTUtility.enuSDKCollectionType.enuIndicators )
    '           will return the correct default indicators (either Lab or Real) dependant
    '           on the Invoking instance of OmniTrader (real/Lab)
    ' Users of the SDK should make the request for a specific collection through this
    '   call GetSDKCollection and not by calling the static variables within COTScript.
    '   OmniTrader.vb handles detecting the correct PCollection to use (e.g. mRealStrategies or mLabStrategies or mOTStrategies)
    <Guid("684EA948-4ED2-4DFB-AE68-AAE77DC5E478")> _
        Enum enuSDKCollectionType
        ''' <summary>
        ''' Numbering starts at 1, so 0 is not a member; enuStops is 2 and enuSystems is 3.
        ''' </summary>
        enuIndicators = 1
        enuStops
        enuSystems
    End Enum

    Sub RelayBrokerConnection(ByVal bConnection As Boolean)
    Function ResetOpenPositions() As Boolean
    Sub SetFLPositionValue(ByVal oPosition As IPosition)
    ''' <summary>
    ''' IWindowInfo is passed ByRef here and in MainChartDetails, so the callee may hand back a
    ''' different object rather than only fill the one given.
    ''' </summary>
    Sub MainWindowDetails(ByRef oWindow As IWindowInfo)
    Function MainHandle() As Integer
    Function GetSymbolInfo(ByVal sSymbol As String, ByVal sCountry As String, ByRef oSymbol As INSSymbol) As Boolean
    Sub GetCurrentPC(ByRef nPeriodicity As enuPeriodicity, ByRef nCompression As Short)
    ''' <summary>
    ''' Long and short results each come back as four ByRef arrays: symbols, signals, pattern
    ''' directions and strategy names. bUseSecondList is ByRef too, so its value on return comes
    ''' from the callee.
    ''' </summary>
    Sub GetCurrentSignalsAndPatterns(ByRef atSymbolsLong() As tSymbol, ByRef anSignalsLong() As enuSignals, ByRef anPatternsLong() As enuPatternDirection, ByRef asStrategiesLong() As String, ByRef atSymbolsShort() As tSymbol, ByRef anSignalsShort() As enuSignals, ByRef anPatternsShort() As enuPatternDirection, ByRef asStrategiesShort() As String, ByRef bUseSecondList As Boolean)
    Function GetSDKCollection(ByVal nType As enuSDKCollectionType) As SortedList
    Sub RefreshChart(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    Sub RefreshCharts()
    Function CreateStop(ByVal sProgID As String) As CStopBase
    Function CreateIndicator(ByVal sProgID As String) As CIndicatorBase
    Function IndicatorLib() As CIndicatorLibBase
    ''' <summary>
    ''' FreeDataReference takes both the data object and the notify object, so the same oDataNotify
    ''' given here is needed to release the reference.
    ''' </summary>
    Function GetDataReference(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oDataNotify As IOTDataNotify) As IOTRTData
    Sub FreeDataReference(ByVal oData As IOTRTData, ByVal oDataNotify As IOTDataNotify)
    ''' <summary>
    ''' sHandle is ByRef and is set by the subscription. It is the only argument
    ''' UnSubscribeAnalyzeNotification takes, so losing it leaves no way to unsubscribe through this
    ''' interface.
    ''' </summary>
    Sub SubscribeAnalyzeNotification(ByVal oNotify As INSAnalyzeNotify, ByRef sHandle As String)
    Sub UnSubscribeAnalyzeNotification(ByVal sHandle As String)
    ''' <summary>
    ''' AddGraph, ChangeGraph, DeleteGraph and SelectGraph share one signature: the chart key plus
    ''' periodicity and compression, and the graph object to act on. Each returns a Boolean.
    ''' </summary>
    Function AddGraph(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oGraph As IOTGraph) As Boolean
    Function ChangeGraph(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oGraph As IOTGraph) As Boolean
    Function DeleteGraph(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oGraph As IOTGraph) As Boolean
    ''' <summary>
    ''' Unlike its neighbours, GetGraph finds the graph by graph type and an Integer tag instead of
    ''' by object.
    ''' </summary>
    Function GetGraph(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nGraphType As enuGraphType, ByVal nTag As Integer) As IOTGraph
    Function SelectGraph(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oGraph As IOTGraph) As Boolean
    Function GetMarketDate(ByVal oTP As INSTradePeriodPC) As Date
    ''' <summary>
    ''' Trendline alerts and fulcrums are addressed by the symbol key plus an Integer ID.
    ''' </summary>
    Sub EnableTrendlineAlert(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nAlertID As Integer, ByVal bEnable As Boolean, ByVal nAlertLine As Short)
    Sub RemoveTrendlineAlert(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nAlertID As Integer, ByVal bRemoveChart As Boolean)
    Sub RemoveFulcrum(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nFulcrumID As Integer)
    ''' <summary>
    ''' Periodicities and compressions come back through two ByRef arrays. The return is a Long,
    ''' which in Visual Basic .NET is 64-bit, unlike the Integer counts elsewhere.
    ''' </summary>
    Function LoadedPCs(ByRef anPeriodicities() As enuPeriodicity, ByRef anCompressions() As Short) As Long
    Sub SetBroker(ByVal sBroker As String)
    Function SimMode() As Boolean
    Sub RefreshRowFL(ByVal sSymbol As String)
    Function EnsureSymbolInFL(ByVal oSymbol As INSSymbol) As Boolean
    ''' <summary>
    ''' ReplaceChart and AddFloatingChart take identical arguments. The two trailing Booleans choose
    ''' whether to add the symbol to FL and whether to set quick trade.
    ''' </summary>
    Sub ReplaceChart(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bAddSymbolToFL As Boolean, ByVal bSetQuickTrade As Boolean)
    Sub AddFloatingChart(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bAddSymbolToFL As Boolean, ByVal bSetQuickTrade As Boolean)
    Sub PeriodicityCompression(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    Sub MainChartDetails(ByRef oWindow As IWindowInfo)
    Sub NotificationsAlert(ByVal bEnable As Boolean)
    Sub PerformDalrizaSubCheck()
    Sub RefreshBrokerList()
    Sub RelayEliteConnection(ByVal bConnection As Boolean)
    Function DoBrokerageAgreementCheck() As Boolean
    ''' <summary>
    ''' The Get and Set pair mirror each other: Get returns the account name, account ID and
    ''' trade-view flag ByRef, and Set takes them by value together with bSend.
    ''' </summary>
    Function GetSendTradesToElite(ByVal sBroker As String, ByVal sAccountName As String, ByRef sETAccountName As String, ByRef nETAccountID As Integer, ByRef bTradeView As Boolean) As Boolean
    Sub SetSendTradesToElite(ByVal sBroker As String, ByVal sAccountName As String, ByVal sETAccountName As String, ByVal nETAccountID As Integer, ByVal bSend As Boolean, ByVal bTradeView As Boolean)
    ''' <summary>
    ''' The chart is identified by the first six arguments. Signal and entry dates, advisor, closest
    ''' stop name and level, and chart template all come back ByRef, next to a Boolean.
    ''' </summary>
    Function CurrentOrderDetails(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef dSignalDate As Date, ByRef dEntryDate As Date, ByRef nAdvisor As Integer, ByRef sClosestStop As String, ByRef fClosestStopLevel As Single, ByRef sChartTemplate As String) As Boolean
    Sub SwitchSessionsView(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    Sub SetEliteTraderConnection(ByVal bConnected As Boolean)
    ''' <summary>
    ''' These four take the IOrder enums, so order formatting and type tests go through the host
    ''' rather than through each caller.
    ''' </summary>
    Function OrderTypeToString(ByVal nOrderType As IOrder.enuOrderType) As String
    Function OrderTIFToString(ByVal nOrderTIF As IOrder.enuTimeInForce) As String
    Function IsLimitOrder(ByVal nOrderType As IOrder.enuOrderType) As Boolean
    Function IsStopOrder(ByVal nOrderType As IOrder.enuOrderType) As Boolean

    ''' <summary>
    ''' Host state is exposed read-only; none of these can be set through this interface.
    ''' </summary>
    ReadOnly Property Mode() As enuMode
    ReadOnly Property ActiveChartHandle() As Integer
    ReadOnly Property ProUser() As Boolean
    ReadOnly Property DalrizaInternal() As Boolean
    ReadOnly Property CustNum() As Integer
    ReadOnly Property ProfileName() As String

End Interface
