' Declares four COM-visible interfaces. IOTUtility is a service surface that also inherits broker,
' order, position, order-notification, alert and fulcrum event sinks plus IDisposable; it covers
' charts and graphs, data references, SDK objects, alerts, brokerage routing and order-type text.
' IOTTesting builds data sets, profiles and plots for tests. IOTVBAScriptNotify receives script
' change notices. IOTWalkForward drives the application from outside through profiles, modes,
' to-do runs, lab stepping and strategy publishing. Several members come in name-paired calls,
' such as GetDataReference with FreeDataReference and SubscribeAnalyzeNotification with
' UnSubscribeAnalyzeNotification. Option Strict Off lets code in this file use late binding and
' implicit narrowing conversions.
Option Strict Off
Option Explicit On



#Const COMPNAME = "OTBase2019"


'*****************************************************************************
'Interface IOTUtility
'*****************************************************************************
<System.Runtime.InteropServices.Guid("FBFEFBC8-D8BA-42FA-86D1-8E8A28438B4F")> _
Public Interface IOTUtility
  Inherits IBrokerEventsNotify, IOrderEventsNotify, IPositionEventsNotify, IOrderNotificationEventsNotify, IAlertNotify, IFulcrumNotify, IDisposable

  'relay/handle the old logon and logoff events for European clients
  Sub RelayBrokerConnection(ByVal bConnection As Boolean)

  'reset open positions routine
  Function ResetOpenPositions() As Boolean

  Sub SetFLPositionValue(ByVal oPosition As IPosition)
  ''' <summary>
  ''' The window details come back through a ByRef IWindowInfo, so the callee may replace the
  ''' caller's reference instead of only filling the object passed in; MainChartDetails follows the
  ''' same pattern.
  ''' </summary>
  Sub MainWindowDetails(ByRef oWindow As IWindowInfo)
  Function MainHandle() As Integer
  ''' <summary>
  ''' Only symbol and country are passed, not exchange or type. The symbol object comes back through
  ''' ByRef oSymbol, apart from the Boolean result.
  ''' </summary>
  Function GetSymbolInfo(ByVal sSymbol As String, ByVal sCountry As String, ByRef oSymbol As INSSymbol) As Boolean
  ''' <summary>
  ''' Periodicity and compression both come back through ByRef arguments, so one call yields the
  ''' pair together.
  ''' </summary>
  Sub GetCurrentPC(ByRef nPeriodicity As enuPeriodicity, ByRef nCompression As Short)
  ''' <summary>
  ''' Long and short results arrive as two matched sets of four ByRef arrays (symbols, signals,
  ''' pattern directions, strategy names). bUseSecondList is also ByRef, so the callee can set it.
  ''' </summary>
  Sub GetCurrentSignalsAndPatterns(ByRef atSymbolsLong() As tSymbol, ByRef anSignalsLong() As enuSignals, ByRef anPatternsLong() As enuPatternDirection, ByRef asStrategiesLong() As String, ByRef atSymbolsShort() As tSymbol, ByRef anSignalsShort() As enuSignals, ByRef anPatternsShort() As enuPatternDirection, ByRef asStrategiesShort() As String, ByRef bUseSecondList As Boolean)

  'returns collection of sdk object info. 
  <System.Runtime.InteropServices.Guid("7C057E7B-3F26-49A5-94E4-C4E1C2F9BC30")> _
  Enum enuSDKCollectionType
    ''' <summary>
    ''' Values start at 1, not 0, so a default zero enuSDKCollectionType matches none of these
    ''' members.
    ''' </summary>
    enuIndicators = 1
    enuStops = 2
    enuSystems = 3
  End Enum
  ''' <summary>
  ''' Returns a non-generic SortedList, whose keys and values are typed as Object, so callers cast
  ''' entries themselves.
  ''' </summary>
  Function GetSDKCollection(ByVal nType As enuSDKCollectionType) As SortedList

  Sub RefreshChart(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
  Sub RefreshCharts()
  ''' <summary>
  ''' Both factories take a COM ProgID string and return the matching base-class type, CStopBase or
  ''' CIndicatorBase.
  ''' </summary>
  Function CreateStop(ByVal sProgID As String) As CStopBase
  Function CreateIndicator(ByVal sProgID As String) As CIndicatorBase
  Function IndicatorLib() As CIndicatorLibBase

  'Gets a data reference object
  Function GetDataReference(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oDataNotify As IOTDataNotify) As IOTRTData
  ''' <summary>
  ''' This mirrors GetDataReference: it takes the IOTRTData reference together with an
  ''' IOTDataNotify, the same two types that call involves.
  ''' </summary>
  Sub FreeDataReference(ByVal oData As IOTRTData, ByVal oDataNotify As IOTDataNotify)
  ''' <summary>
  ''' The handle comes back through ByRef sHandle and is the only argument
  ''' UnSubscribeAnalyzeNotification takes, so the caller has to keep it in order to unsubscribe.
  ''' </summary>
  Sub SubscribeAnalyzeNotification(ByVal oNotify As INSAnalyzeNotify, ByRef sHandle As String)
  Sub UnSubscribeAnalyzeNotification(ByVal sHandle As String)

  ''' <summary>
  ''' The graph members share one key of symbol, country, exchange, symbol type, periodicity and
  ''' compression. Add, change, delete and select also take the IOTGraph itself, while GetGraph
  ''' identifies it by graph type and tag and returns it.
  ''' </summary>
  Function AddGraph(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oGraph As IOTGraph) As Boolean
  Function ChangeGraph(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oGraph As IOTGraph) As Boolean
  Function DeleteGraph(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oGraph As IOTGraph) As Boolean
  Function GetGraph(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nGraphType As enuGraphType, ByVal nTag As Integer) As IOTGraph

  Function SelectGraph(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oGraph As IOTGraph) As Boolean

  Function GetMarketDate(ByVal oTP As INSTradePeriodPC) As Date

  ''' <summary>
  ''' Trendline alerts are addressed by the four-part symbol key plus nAlertID. Enabling also takes
  ''' a Short alert line, and removing takes a flag for the chart.
  ''' </summary>
  Sub EnableTrendlineAlert(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nAlertID As Integer, ByVal bEnable As Boolean, ByVal nAlertLine As Short)

  Sub RemoveTrendlineAlert(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nAlertID As Integer, ByVal bRemoveChart As Boolean)

  Sub RemoveFulcrum(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nFulcrumID As Integer)
  ''' <summary>
  ''' Periodicities and compressions come back as two ByRef parallel arrays. The result is a Long,
  ''' which in VB.NET is 64-bit.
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
  ''' The Elite routing settings are keyed by broker and account name. The getter returns the linked
  ''' account name, account ID and trade-view flag through ByRef arguments; the setter takes those
  ''' same values plus bSend.
  ''' </summary>
  Function GetSendTradesToElite(ByVal sBroker As String, ByVal sAccountName As String, ByRef sETAccountName As String, ByRef nETAccountID As Integer, ByRef bTradeView As Boolean) As Boolean
  Sub SetSendTradesToElite(ByVal sBroker As String, ByVal sAccountName As String, ByVal sETAccountName As String, ByVal nETAccountID As Integer, ByVal bSend As Boolean, ByVal bTradeView As Boolean)

  ''' <summary>
  ''' Apart from the Boolean result, every output comes back through ByRef arguments: signal and
  ''' entry dates, advisor, closest stop name and level, and chart template.
  ''' </summary>
  Function CurrentOrderDetails(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef dSignalDate As Date, ByRef dEntryDate As Date, ByRef nAdvisor As Integer, ByRef sClosestStop As String, ByRef fClosestStopLevel As Single, ByRef sChartTemplate As String) As Boolean

  Sub SwitchSessionsView(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)

  Sub SetEliteTraderConnection(ByVal bConnected As Boolean)

  ''' <summary>
  ''' These helpers take the order-type and time-in-force enums nested in IOrder: two turn values
  ''' into text and two classify an order type.
  ''' </summary>
  Function OrderTypeToString(ByVal nOrderType As IOrder.enuOrderType) As String
  Function OrderTIFToString(ByVal nOrderTIF As IOrder.enuTimeInForce) As String
  Function IsLimitOrder(ByVal nOrderType As IOrder.enuOrderType) As Boolean
  Function IsStopOrder(ByVal nOrderType As IOrder.enuOrderType) As Boolean

  ''' <summary>
  ''' These are read-only here, so mode and profile cannot be set through IOTUtility. IOTWalkForward
  ''' offers ChangeMode, SetModeReal, SetModeLab and OpenProfile for that.
  ''' </summary>
  ReadOnly Property Mode() As enuMode
  ReadOnly Property ActiveChartHandle() As Integer
  ReadOnly Property ProUser() As Boolean
  ReadOnly Property CustNum() As Integer
  ReadOnly Property ProfileName() As String

End Interface 'IOTUtility

'*****************************************************************************
'Interface IOTTesting
'*****************************************************************************
<System.Runtime.InteropServices.Guid("F2753F0B-3286-4E6B-9E3F-8D8EB84614F2")> _
Public Interface IOTTesting
  ''' <summary>
  ''' The results text and the failed-test count come back through ByRef arguments, apart from the
  ''' Boolean result.
  ''' </summary>
  Function RunTests(ByRef sResults As String, ByRef nFailedTests As Integer) As Boolean
  Sub CreateDataSet(ByVal nDataSet As Integer, ByVal oDP As IOTDP, ByVal nNumRec As Integer, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bZZ As Boolean)
  Sub DumpData(ByVal oDP As IOTDP, ByVal sSymbol As String)
  ''' <summary>
  ''' Output is a ByRef array of IOTDP plus a ByRef count, so the callee can resize the array; the
  ''' count comes back beside it.
  ''' </summary>
  Sub GetFocusListData(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef aoDP() As IOTDP, ByRef nNumSymbols As Integer)
  Sub CreateStandardProfile(ByVal sProfileName As String, ByVal bFutures As Boolean, ByVal sImportList As String, ByVal nNumBarsToLoad As Integer)
  ''' <summary>
  ''' Error text comes back through ByRef sError alongside the Boolean result.
  ''' </summary>
  Function CheckMinBars(ByVal nNumBars As Integer, ByRef sError As String) As Boolean
  Function CreatePlot(ByVal sPlotName As String, ByVal oDP As IOTDP, ByVal oGraphMgr As IOTGraphManager) As IOTSystemPlotEx
  ''' <summary>
  ''' These are named like methods but declared as read-only properties, so they are read without
  ''' arguments and cannot be assigned.
  ''' </summary>
  ReadOnly Property GetDP() As IOTDP
  ReadOnly Property GetGraphManager() As IOTGraphManager
  Property Testing() As Boolean
  ''' <summary>
  ''' All four parts of the symbol key come back through ByRef arguments, alongside the Boolean
  ''' result.
  ''' </summary>
  Function FLRandomSymbol(ByRef sSymbol As String, ByRef sCountry As String, ByRef sExchange As String, ByRef nType As enuSymbolType) As Boolean

End Interface

'*****************************************************************************
'Interface IOTVBAScriptNotify
'*****************************************************************************
<System.Runtime.InteropServices.Guid("66A7E956-D914-4BD4-8267-485C97394275")> _
Public Interface IOTVBAScriptNotify

  ''' <summary>
  ''' Of the three identity members, only the unique ID is settable, so it can be assigned by
  ''' whoever holds the reference; name and priority are read-only.
  ''' </summary>
  ReadOnly Property VBAScriptNotifyName() As String
  Property VBAScriptNotifyUniqueID() As Integer
  ReadOnly Property VBAScriptNotifyPriority() As enumNotifyPriority
  Sub VBAScriptDeleted(ByVal nType As enumVBAScriptType, ByVal sProgID As String)
  ''' <summary>
  ''' Changes arrive as two ByRef parallel arrays of script types and ProgIDs, so one call can
  ''' report several scripts. VBAScriptChangedFinalCall is a separate, argument-free member.
  ''' </summary>
  Sub VBAScriptChanged(ByRef anType() As enumVBAScriptType, ByRef asProgID() As String)
  Sub VBAScriptChangedFinalCall()
  Sub DelegatesUpdated(ByVal nType As enuVBACompileProject)
End Interface
'*****************************************************************************
'Interface IOTWalkForward
'*****************************************************************************
<System.Runtime.InteropServices.Guid("2483655F-F31A-4AC1-BF23-25DD924397F7")> _
Public Interface IOTWalkForward
  ''' <summary>
  ''' Both flags come back through ByRef arguments instead of a return value.
  ''' </summary>
  Sub OTStatus(ByRef bInitialized As Boolean, ByRef bExisting As Boolean)
  Sub CloseOT(ByVal nMethod As enumShutdownMethod)
  Function OTPath() As String
  Sub ProcessCommands()
  Sub ChangeMode(ByVal nMode As enuMode)
  Sub CloseProfile()
  Function OpenProfile(ByVal sProfileName As String, ByVal bAskAutoTrade As Boolean) As Boolean
  Sub CloseOpenProfileWindow()
  ReadOnly Property ProfileName() As String
  ''' <summary>
  ''' GetDPEx takes the same four-part key as GetDP plus periodicity and compression.
  ''' </summary>
  Function GetDP(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As IOTDP
  Function GetDPEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As IOTDP
  Sub CloseAllCharts()
  ''' <summary>
  ''' Takes fourteen positional Boolean flags, the last being bWaitForCompletion, and RunToDoDefault
  ''' takes only that one. Swapping two arguments still compiles, so named arguments (name:=value)
  ''' keep calls readable.
  ''' </summary>
  Sub RunToDo(ByVal bUpdateCOT As Boolean, ByVal bUpdatePortfolio As Boolean, ByVal bConfirmOrders As Boolean, ByVal bDownloadData As Boolean, ByVal bRunLists As Boolean, ByVal bRecalcAllOmniScanLists As Boolean, ByVal bAnalyze As Boolean, ByVal bForceALL As Boolean, ByVal bAnalyzeCurrentListOnly As Boolean, ByVal bTrain As Boolean, ByVal bIncludeGroupComponents As Boolean, ByVal bRunPortfolioSimulation As Boolean, ByVal bCalcATMColumns As Boolean, ByVal bWaitForCompletion As Boolean)
  Sub RunToDoDefault(ByVal bWaitForCompletion As Boolean)
  ReadOnly Property ProfileDBPath() As String
  ReadOnly Property FloatingBackTestPeriod() As Boolean
  ReadOnly Property LimitDataToFTBTPeriod() As Boolean
  ''' <summary>
  ''' Unlike IOTUtility.FreeDataReference, this member takes no arguments.
  ''' </summary>
  Sub FreeDataReference()
  Sub ReOpenProfile()
  Function GetDPMgr() As IOTDPMgr
  ''' <summary>
  ''' Returns Object, so callers convert the field value themselves. nCompression here is Integer,
  ''' whereas every other compression parameter in this file is Short.
  ''' </summary>
  Function GetFLField(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sStrategy As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Integer, ByVal sField As String, ByVal bSymbols32 As Boolean) As Object
  Sub ReloadAllData()

  Sub SetModeReal()
  ''' <summary>
  ''' Lab mode takes a market date and a starting balance, and AdvanceBar returns a Date;
  ''' SetModeReal takes nothing.
  ''' </summary>
  Sub SetModeLab(ByVal dMarketdate As Date, ByVal dStartBal As Double)
  Function AdvanceBar() As Date
  Sub DumpTrades(ByVal sStrategy As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dStartDate As Date, ByVal dEndDate As Date, ByVal sFile As String)
  ''' <summary>
  ''' Started and finished calls are keyed by the same strategy name. Errors come back through ByRef
  ''' strings, and the finished call also receives client errors as input.
  ''' </summary>
  Function PublishStrategyStarted(ByVal sStrategy As String, ByRef sErrors As String) As Boolean
  Function PublishStrategyFinished(ByVal sStrategy As String, ByVal sClientErrors As String, ByRef sServerErrors As String) As Boolean
End Interface
