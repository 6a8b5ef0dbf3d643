' Defines the host-side utility that plug-in code calls for charts, graphs, symbol lookups,
' real-time data references, SDK object factories, broker and trading-account settings, and
' order-type helpers. It inherits six notify interfaces plus IDisposable, so an implementer must
' also provide every member of those interfaces and a Dispose. Several members come in pairs that
' share state: GetDataReference hands out an IOTRTData that FreeDataReference takes back, and
' SubscribeAnalyzeNotification returns a handle that UnSubscribeAnalyzeNotification consumes.
Imports System.Runtime.InteropServices


<Guid("0B910A68-2F22-4B62-B04C-39E81BD77D6A")> _
Public Interface IOTUtility
  Inherits IBrokerEventsNotify, IOrderEventsNotify, IPositionEventsNotify, IOrderNotificationEventsNotify, IAlertNotify, IFulcrumNotify, IDisposable


  ''' <summary>
  ''' The Guid gives this nested enum a fixed COM identity; enuSystems has no explicit value, so it
  ''' follows enuStops and equals 3.
  ''' </summary>
  <Guid("584CB00A-A3FB-48E5-9257-2433AF0EF795")> _
  Enum enuSDKCollectionType
    enuIndicators = 1
    enuStops = 2
    enuSystems
  End Enum

  Sub RelayBrokerConnection(ByVal bConnection As Boolean)
  Function ResetOpenPositions() As Boolean
  Sub SetFLPositionValue(ByVal oPosition As IPosition)
  Sub MainWindowDetails(ByRef oWindow As IWindowInfo)
  Function MainHandle() As Integer
  Function GetSymbolInfo(ByVal sSymbol As String, ByVal sCountry As String, ByRef oSymbol As INSSymbol) As Boolean
  ''' <summary>
  ''' Both results come back ByRef, so callers pass variables to receive the current periodicity and
  ''' its Int16 compression.
  ''' </summary>
  Sub GetCurrentPC(ByRef nPeriodicity As enuPeriodicity, ByRef nCompression As Int16)
  ''' <summary>
  ''' Returns two sets of four arrays, one set for the long side and one for the short side, each
  ''' passed ByRef so the callee can reallocate them. bUseSecondList also comes back by reference.
  ''' </summary>
  Sub GetCurrentSignalsAndPatterns(ByRef atSymbolsLong() As OTSDK.tSymbol, ByRef anSignalsLong() As OTSDK.enuSignals, ByRef anPatternsLong() As OTSDK.enuPatternDirection, ByRef asStrategiesLong() As String, _
                                   ByRef atSymbolsShort() As OTSDK.tSymbol, ByRef anSignalsShort() As OTSDK.enuSignals, ByRef anPatternsShort() As OTSDK.enuPatternDirection, ByRef asStrategiesShort() As String, _
                                   ByRef bUseSecondList As Boolean)
  Function GetSDKCollection(ByVal nType As enuSDKCollectionType) As SortedList
  Sub RefreshChart(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
  Sub RefreshCharts()
  Function CreateStop(ByVal sProgID As String) As CStopBase
  Function CreateIndicator(ByVal sProgId As String) As CIndicatorBase
  Function IndicatorLib() As CIndicatorLibBase

  ''' <summary>
  ''' FreeDataReference takes both the IOTRTData returned here and a notify object, so callers keep
  ''' the pair together to release the reference.
  ''' </summary>
  Function GetDataReference(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oDataNotify As IOTDataNotify) As IOTRTData
  Sub FreeDataReference(ByVal oData As IOTRTData, ByVal oDataNotify As IOTDataNotify)

  ''' <summary>
  ''' sHandle is filled by reference on subscribe, and UnSubscribeAnalyzeNotification takes nothing
  ''' but this handle, so callers must store it.
  ''' </summary>
  Sub SubscribeAnalyzeNotification(ByVal oNotify As INSAnalyzeNotify, ByRef sHandle As String)
  Sub UnSubscribeAnalyzeNotification(ByVal sHandle As String)


  ''' <summary>
  ''' The graph methods share one key of symbol, country, exchange, symbol type, periodicity and
  ''' compression. GetGraph looks a graph up by type and an Integer tag instead of taking an
  ''' IOTGraph.
  ''' </summary>
  Function AddGraph(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Int16, ByVal oGraph As IOTGraph) As Boolean
  Function ChangeGraph(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Int16, ByVal oGraph As IOTGraph) As Boolean
  Function DeleteGraph(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Int16, ByVal oGraph As IOTGraph) As Boolean
  Function GetGraph(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Int16, ByVal nGraphType As enuGraphType, ByVal nTag As Integer) As IOTGraph
  Function SelectGraph(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Int16, ByVal oGraph As IOTGraph) As Boolean

  Function GetMarketDate(ByVal oTP As INSTradePeriodPC) As Date

  Sub EnableTrendlineAlert(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nAlertID As Integer, ByVal bEnable As Boolean, ByVal nAlertLine As Short)
  Sub RemoveTrendlineAlert(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nAlertID As Integer, ByVal bRemoveChart As Boolean)
  Sub RemoveFulcrum(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nFulcrumID As Integer)
  ''' <summary>
  ''' Fills two ByRef arrays, one of periodicities and one of compressions, and returns a Long.
  ''' </summary>
  Function LoadedPCs(ByRef anPeriodicities() As enuPeriodicity, ByRef anCompressions() As Short) As Long

  Sub SetBroker(ByVal sBroker As String)
  Function SimMode() As Boolean
  Sub RefreshRowFL(ByVal sSymbol As String)
  Function EnsureSymbolInFL(ByVal oSymbol As INSSymbol) As Boolean

  ''' <summary>
  ''' nCompression here is Short, the same width as the Int16 used by other members of this
  ''' interface.
  ''' </summary>
  Sub ReplaceChart(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
                   ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bAddSymbolToFL As Boolean)
  Sub PeriodicityCompression(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)

  Sub MainChartDetails(ByRef oWindow As IWindowInfo)
  Sub NotificationsAlert(ByVal bEnable As Boolean)
  ReadOnly Property Mode() As enuMode
  ReadOnly Property ActiveChartHandle As Integer

  Sub PerformDalrizaSubCheck()

  Sub RefreshBrokerList()

  ReadOnly Property ProUser() As Boolean
  Sub RelayEliteConnection(ByVal bConnection As Boolean)
  Function DoBrokerageAgreementCheck() As Boolean
  ReadOnly Property CustNum() As Integer
  Function GetSendTradesToElite(ByVal sBroker As String, ByVal sAccountName As String, ByRef sETAccountName As String, ByRef nETAccountID As Integer, ByRef bTradeView As Boolean) As Boolean
  Sub SetSendTradesToElite(ByVal sBroker As String, ByVal sAccountName As String, ByVal sETAccountName As String, ByVal nETAccountID As Integer, ByVal bSend As Boolean, ByVal bTradeView As Boolean)
  ReadOnly Property ProfileName() As String
  Function CurrentOrderDetails(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef dSignalDate As Date, ByRef dEntryDate As Date, ByRef nAdvisor As Integer, ByRef sClosestStop As String, ByRef fClosestStopLevel As Single, ByRef sChartTemplate As String) As Boolean
  Sub SwitchSessionsView(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
  Sub SetEliteTraderConnection(ByVal bConnected As Boolean)

  ''' <summary>
  ''' IOrder.enuOrderType and IOrder.enuTimeInForce are enums nested inside IOrder, so these helpers
  ''' qualify them with the interface name.
  ''' </summary>
  Function OrderTypeToString(ByVal nOrderType As IOrder.enuOrderType) As String
  Function OrderTIFToString(ByVal nOrderTIF As IOrder.enuTimeInForce) As String

  Function IsLimitOrder(ByVal nOrderType As IOrder.enuOrderType) As Boolean
  Function IsStopOrder(ByVal nOrderType As IOrder.enuOrderType) As Boolean

End Interface
