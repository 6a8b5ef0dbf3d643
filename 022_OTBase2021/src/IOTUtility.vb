' Declares the service contract for chart, symbol, data, graph, alert, order-text and
' broker-setting calls. It inherits six notification interfaces and IDisposable, so any
' implementer must also supply every member of those interfaces and a Dispose. Several members
' work in pairs through their signatures. GetDataReference returns an IOTRTData that
' FreeDataReference takes back with the same notify object. SubscribeAnalyzeNotification writes a
' handle string that UnSubscribeAnalyzeNotification takes. The five graph calls share one series
' key. Most results come back as return values or through ByRef arguments.
Imports System.Collections

#Region "IOTUtility"
''' <summary>
''' The GUID fixes this interface's COM identity. Changing it breaks COM clients built against the
''' current value.
''' </summary>
<System.Runtime.InteropServices.Guid("9148CB43-0736-48D0-B772-E999C5327E82")> _
Public Interface IOTUtility
    Inherits IBrokerEventsNotify, IOrderEventsNotify, IPositionEventsNotify, IOrderNotificationEventsNotify, IAlertNotify, IFulcrumNotify, IDisposable

    'Commands:-
    Sub RelayBrokerConnection(ByVal bConnection As Boolean)
    Function ResetOpenPositions() As Boolean
    Sub SetFLPositionValue(ByVal oPosition As IPosition)
    ''' <summary>
    ''' oWindow is ByRef, so the implementer may fill the passed object or replace it with another
    ''' IWindowInfo. MainChartDetails below has the same shape.
    ''' </summary>
    Sub MainWindowDetails(ByRef oWindow As IWindowInfo)
    Function MainHandle() As Integer
    Function GetSymbolInfo(ByVal sSymbol As String, ByVal sCountry As String, ByRef oSymbol As INSSymbol) As Boolean
    ''' <summary>
    ''' Nothing is returned. Callers read the periodicity and compression from their own variables
    ''' after the call.
    ''' </summary>
    Sub GetCurrentPC(ByRef nPeriodicity As enuPeriodicity, ByRef nCompression As Short)
    ''' <summary>
    ''' There are two sets of four ByRef arrays, one set for the long side and one for the short
    ''' side. bUseSecondList is written back as a flag alongside them.
    ''' </summary>
    Sub GetCurrentSignalsAndPatterns(ByRef atSymbolsLong() As tSymbol, ByRef anSignalsLong() As enuSignals, ByRef anPatternsLong() As enuPatternDirection, ByRef asStrategiesLong() As String, _
                                     ByRef atSymbolsShort() As tSymbol, ByRef anSignalsShort() As enuSignals, ByRef anPatternsShort() As enuPatternDirection, ByRef asStrategiesShort() As String, _
                                     ByRef bUseSecondList As Boolean)
    ''' <summary>
    ''' nType picks one of the three enuSDKCollectionType kinds. The result is a non-generic
    ''' SortedList, so its keys and values come back typed as Object and need casting.
    ''' </summary>
    Function GetSDKCollection(ByVal nType As enuSDKCollectionType) As SortedList
    Sub RefreshChart(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    Sub RefreshCharts()
    Function CreateStop(ByVal sProgID As String) As CStopBase
    Function CreateIndicator(ByVal sProgID As String) As CIndicatorBase
    Function IndicatorLib() As CIndicatorLibBase
    ''' <summary>
    ''' The returned IOTRTData, together with the same oDataNotify, is what FreeDataReference takes
    ''' back. Release each reference taken here through that call with matching arguments.
    ''' </summary>
    Function GetDataReference(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oDataNotify As IOTDataNotify) As IOTRTData
    Sub FreeDataReference(ByVal oData As IOTRTData, ByVal oDataNotify As IOTDataNotify)
    ''' <summary>
    ''' sHandle is ByRef and is written by this call. Keep it, because
    ''' UnSubscribeAnalyzeNotification takes only that string.
    ''' </summary>
    Sub SubscribeAnalyzeNotification(ByVal oNotify As INSAnalyzeNotify, ByRef sHandle As String)
    Sub UnSubscribeAnalyzeNotification(ByVal sHandle As String)
    ''' <summary>
    ''' The graph calls identify a series by symbol, country, exchange, symbol type, periodicity and
    ''' compression. Add, Change, Delete and Select also take the IOTGraph and return a Boolean.
    ''' GetGraph instead looks one up by graph type and an Integer tag.
    ''' </summary>
    Function AddGraph(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oGraph As IOTGraph) As Boolean
    Function ChangeGraph(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oGraph As IOTGraph) As Boolean
    Function DeleteGraph(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oGraph As IOTGraph) As Boolean
    Function GetGraph(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nGraphType As enuGraphType, ByVal nTag As Integer) As IOTGraph
    Function SelectGraph(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oGraph As IOTGraph) As Boolean

    Function GetMarketDate(ByVal oTP As INSTradePeriodPC) As DateTime
    Sub EnableTrendlineAlert(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nAlertID As Integer, ByVal bEnable As Boolean, ByVal nAlertLine As Short)
    Sub RemoveTrendlineAlert(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nAlertID As Integer, ByVal bRemoveChart As Boolean)
    Sub RemoveFulcrum(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nFulcrumID As Integer)
    ''' <summary>
    ''' The result is a Long. The ByRef arrays use the enuPeriodicity and Short types seen in the
    ''' other periodicity and compression parameters.
    ''' </summary>
    Function LoadedPCs(ByRef anPeriodicities() As enuPeriodicity, ByRef anCompressions() As Short) As Long
    Sub SetBroker(ByVal sBroker As String)
    Function SimMode() As Boolean
    Sub RefreshRowFL(ByVal sSymbol As String)
    Function EnsureSymbolInFL(ByVal oSymbol As INSSymbol) As Boolean
    Sub ReplaceChart(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bAddSymbolToFL As Boolean)
    Sub PeriodicityCompression(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    Sub MainChartDetails(ByRef oWindow As IWindowInfo)
    Sub NotificationsAlert(ByVal bEnable As Boolean)
    Sub PerformDalrizaSubCheck()
    Sub RefreshBrokerList()
    Sub RelayEliteConnection(ByVal bConnection As Boolean)
    Function DoBrokerageAgreementCheck() As Boolean
    ''' <summary>
    ''' Takes the same broker and account name as the setter below. The account name, account ID and
    ''' view flag come back ByRef, and the send flag maps to the Boolean result.
    ''' </summary>
    Function GetSendTradesToElite(ByVal sBroker As String, ByVal sAccountName As String, ByRef sETAccountName As String, ByRef nETAccountID As Integer, ByRef bTradeView As Boolean) As Boolean
    Sub SetSendTradesToElite(ByVal sBroker As String, ByVal sAccountName As String, ByVal sETAccountName As String, ByVal nETAccountID As Integer, ByVal bSend As Boolean, ByVal bTradeView As Boolean)
    Function CurrentOrderDetails(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef dSignalDate As Date, ByRef dEntryDate As Date, ByRef nAdvisor As Integer, ByRef sClosestStop As String, ByRef fClosestStopLevel As Single, ByRef sChartTemplate As String) As Boolean
    Sub SwitchSessionsView(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    Sub SetEliteTraderConnection(ByVal bConnected As Boolean)
    ''' <summary>
    ''' These four helpers take IOrder enum values. Two turn an order type or time-in-force into a
    ''' String, and two test an order type and return a Boolean.
    ''' </summary>
    Function OrderTypeToString(ByVal nOrderType As IOrder.enuOrderType) As String
    Function OrderTIFToString(ByVal nOrderTIF As IOrder.enuTimeInForce) As String
    Function IsLimitOrder(ByVal nOrderType As IOrder.enuOrderType) As Boolean
    Function IsStopOrder(ByVal nOrderType As IOrder.enuOrderType) As Boolean
    ReadOnly Property Mode() As enuMode
    ReadOnly Property ActiveChartHandle() As Integer
    ReadOnly Property ProUser() As Boolean
    ReadOnly Property CustNum() As Integer
    ReadOnly Property ProfileName() As String

    ''' <summary>
    ''' Values start at 1 instead of the default 0. A zero or unset enuSDKCollectionType therefore
    ''' matches none of the three kinds that GetSDKCollection accepts.
    ''' </summary>
    <System.Runtime.InteropServices.Guid("5AE707D0-05BC-43B7-86E5-A160B482FD52")> _
    Enum enuSDKCollectionType
        enuIndicators = 1
        enuStops = 2
        enuSystems = 3
    End Enum
End Interface
#End Region
