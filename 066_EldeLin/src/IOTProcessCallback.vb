' Callback surface through which components reach back into the host application. It covers symbol
' resolution and data loading, queueing of commands and analysis, focus-list updates, chart window
' control, profile and login settings, and application start and exit. Many members return results
' through ByRef parameters rather than return values, such as resolved symbol records, login
' fields, loaded price arrays and computed statistics. Option Strict Off permits implicit
' narrowing and late binding, though the file holds only declarations.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Public Interface IOTProcessCallback
    ' for older versions
    Sub AutoModeTimerFormClosed()

    Sub AutoModeTimerTick()
    Property mdiWindowState() As Short

    ''' <summary>
    ''' tSettings and stats are ByRef, so the call can write the computed statistics back into the
    ''' caller's TSTATS.
    ''' </summary>
    Sub CalculateGroupStatisticsPC(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nSymbolClass As enuSymbolClass, ByVal sCorrSymbol As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sStrategy As String, ByVal bUpdateFL As Boolean, ByRef tSettings As TypeGroupTraderSettings, ByRef stats As TSTATS)
    ''' <summary>
    ''' Besides the Boolean answer, it writes nSymbolClass and sCorrSymbol back to the caller
    ''' through ByRef.
    ''' </summary>
    Function IsGroupSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef nSymbolClass As enuSymbolClass, ByRef sCorrSymbol As String) As Boolean

    ''' <summary>
    ''' It fills two separate tSymbol records, tDPSymbol and tSymbol, from one symbol, country,
    ''' exchange and type, and returns a Boolean with them.
    ''' </summary>
    Function ResolveSymbolEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef tDPSymbol As tSymbol, ByRef tSymbol As tSymbol) As Boolean
    Sub ProcessCommands(ByVal bProcessCommands As Boolean, ByVal bProcessSymbols As Boolean)
    Sub QueueAnalysis(ByVal oAnalyze As IAnalyze, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)

    ''' <summary>
    ''' vtData is an untyped payload that travels with the command id and the nRequire flags.
    ''' </summary>
    Sub CmdRequest(ByVal nCmd As enuCommandId, ByVal vtData As Object, ByVal nRequire As enuProcessRequire)
    ' output to frmAutoStatus
    Sub CmdRequestAddSymbolToAnalyze(ByVal sList As String, ByVal sGroup As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nCommand As enuSymbolCommand, ByVal nPriority As enuSymbolTestPriority, ByVal nRequires As enuProcessRequire, ByVal nTrainingPass As enuNeuralNetworkPass)

    ''' <summary>
    ''' The Ex form takes the arguments of CmdRequestAddSymbolToAnalyze plus nPeriodicity and
    ''' nCompression.
    ''' </summary>
    Sub CmdRequestAddSymbolToAnalyzeEx(ByVal sList As String, ByVal sGroup As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nCommand As enuSymbolCommand, ByVal nPriority As enuSymbolTestPriority, ByVal nRequires As enuProcessRequire, ByVal nTrainingPass As enuNeuralNetworkPass)
    ''' <summary>
    ''' It carries one IOTRTData together with a date range, a record count, a priority and the
    ''' bDeleteData and bDownloadData flags.
    ''' </summary>
    Sub CmdRequestAddDataItem(ByVal nCommand As enuCommandId, ByVal oRTData As IOTRTData, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dStartDate As Date, ByVal dEndDate As Date, ByVal nNumRecs As Integer, ByVal nPriority As enuSymbolTestPriority, ByVal nRequires As enuProcessRequire, ByVal bDeleteData As Boolean, ByVal bDownloadData As Boolean)

    Function NeedToRunSignalOnSymbol(ByVal oSymbol As INSSymbol, ByVal nSubSet As enumRunType, ByVal dtSettings As Date) As Boolean
    Function LoadOTData(ByVal oSymbol As INSSymbol, ByVal dMarketDate As Date, ByVal nDataType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
    ''' <summary>
    ''' Unlike LoadOTData's Integer, it returns the IOTDP itself and takes the period as an IPeriod.
    ''' bAdjustNumRec and dStartDate are ByRef, so the call can write both back.
    ''' </summary>
    Function LoadOTDataNET(ByVal oSymbol As INSSymbol, ByVal dMarketDate As Date, ByVal nDataType As enuSymbolType, ByVal oPeriod As IPeriod, ByRef bAdjustNumRec As Boolean, ByRef dStartDate As Date) As IOTDP
    ' The last nNumBarsToLoad daily bars up to dMarketDate as arrays (084_RaltaTra's technical scans, when OmniData is not the feed).
    Function LoadOTDataArrays(ByVal sSymbol As String, ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal dMarketDate As Date, ByVal nNumBarsToLoad As Integer, ByRef nNumBars As Integer, ByRef adDates() As Date, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single) As Boolean

    ' needs to go into the new interface
    Sub frmFocusListDataChanged()
    Sub frmFocusListDateOfSignals(ByVal dDate As Date)
    Sub frmFocusListFreeObjectReference(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchangeName As String, ByVal nSymbolType As enuSymbolType)
    Sub frmFocusListRefreshRow(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nType As enuSymbolType)

    Sub frmFocusListApplyChartOptions()
    Function frmFocusListSymbolExists(ByVal sSymbol As String, ByVal bAdd As Boolean, ByVal sListID As String) As Boolean
    Sub frmFocusListUpdateSymbolFilter(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nType As enuSymbolType)
    Sub frmFocusListUpdateTimeframeSignals()
    ''' <summary>
    ''' Key code and shift are Int32 here, unlike the Short and enuKeyMasks pair used by the graph
    ''' key handlers.
    ''' </summary>
    Sub frmFocusListCheckKeyDown(ByVal nKeyCode As Int32, ByVal nShift As Int32)

    ' to go into frmStart / frmStartup
    Sub LoadChartBooks()
    Sub StartupRealtime(ByVal nStartupType As enuRTStartup)

    Sub ManageTemplates()
    Sub ViewDataPeriod()
    Sub EditTradeplans()
    Sub ImportPriorSettings(ByVal bOnStartup As Boolean)
    Sub ShowRepairForm()
    Sub CloseAllCharts()
    Sub CloseFloatingCharts()
    Sub ShowRegistration()
    Function Edition(ByVal bMainProductOnly As Boolean) As String
    Sub SetupChartControls()
    Sub UpdateChartDate()
    Property ChartDays() As Int32
    Property ChartDate() As Date
    Function FormatSubscriptionsInfo() As String
    Sub SubmitLogs()
    Sub ShowDeleteProfile()
    Property FLVisible() As Boolean
    Sub FLRefresh()
    Sub FLRefreshData()
    Sub FLSetFocus()

    Function ValidProfileToImport(ByVal sPath As String, ByVal bAlertUI As Boolean) As Boolean
    ''' <summary>
    ''' nImportList and sListID together select the destination list, and the Boolean reports the
    ''' outcome.
    ''' </summary>
    Function ImportSymbols(ByVal sPath As String, ByVal nImportList As enuScanList, ByVal sListID As String) As Boolean
    Sub ChartBookReload(ByVal bAllCharts As Boolean, ByVal sSpecificSymbol As String)
    ''' <summary>
    ''' sSymbol, sCountry and sExchange are ByRef, so the call can write back the values it settles
    ''' on.
    ''' </summary>
    Function AddNewSymbol(ByVal nSymbolType As enuSymbolType, ByRef sSymbol As String, ByRef sCountry As String, ByRef sExchange As String) As Boolean

    Sub EditPatterns()
    Sub EditPrintSetup()
    ''' <summary>
    ''' Get number of symbols within all command categories still in process (e.g. to be tested)
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>Important for mass-products</remarks>
    Function ProcessSymbolCmdCount() As Int32


    Function DetermineAnalysisPriority(ByVal oAnalyze As IAnalyze) As enuSymbolTestPriority

    Sub DoBatchDelete(ByVal nCurrentGrid As enuFLGrid, ByVal nOptionDeleteData As enuDeleteData, ByVal nNumBars As Int32, ByVal dDate As Date)
    Sub RunHotStrategyFinder()

    ''' <summary>
    ''' nSubSet is a Short here, whereas NeedToRunSignalOnSymbol takes its subset as enumRunType.
    ''' </summary>
    Sub RunTestsAndSignals(ByVal bDoTests As Boolean, ByVal bDoSignals As Boolean, ByVal dDateMarket As Date, ByVal dDateSignals As Date, ByVal nSubSet As Short, ByVal bLabMode As Boolean, ByVal nTrainingPass As enuNeuralNetworkPass, ByVal bGroupComponents As Boolean, ByVal bRunPortfolioSimulation As Boolean, ByVal bCacheData As Boolean)
    Sub UpdateAllStrategyTables()
    Sub PreventShadows(ByVal bReRender As Boolean)

    ''' <summary>
    ''' It returns an INSLoadSave for a data source name and path; GetLoadSaveDataSources lists the
    ''' source names.
    ''' </summary>
    Function GetLoadSave(ByVal sDataSource As String, ByVal sDataPath As String) As INSLoadSave
    ''' <summary>
    ''' Every parameter is ByRef, so one call fills all eight login fields.
    ''' </summary>
    Sub GetLoginInfo(ByRef sService As String, ByRef sUserName As String, ByRef sPassword As String, ByRef sLibrary As String, ByRef sProgID As String, ByRef sDatafeedName As String, ByRef sHostName As String, ByRef nTimeout As Short)
    Sub ClearDataQueue()
    Sub UpdateProfile(ByVal sProfilePath As String)
    Function GetLoadSaveDataSources() As String()

    Sub SetActiveChart(ByVal oChart As INSChart)

    Sub ChangeSymbolPriority(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nTestPriority As enuSymbolTestPriority)
    ''' <summary>
    ''' The maximize, restore, minimize and close members each act on the INSChart they are given.
    ''' </summary>
    Sub ChartControlMaximize(ByVal oChartMaximized As INSChart)
    Sub ChartControlRestore(ByVal oChart As INSChart)
    Sub ChartControlMinimize(ByVal oChart As INSChart)
    Sub ChartControlClose(ByVal oChart As INSChart)
    Sub ToggleGroup(ByVal oChart As INSChart)

    Function GetProductInstallPath(ByVal sProduct As String) As String
    Sub DownloadWEBIniFile(ByVal bRetry As Boolean)
    Sub ShowSplash(ByVal bShow As Boolean)

    Sub frmFocusListRefreshData()
    Sub frmFocusListSetFontSize(ByVal fFontSize As Single, ByVal bAdvanceFLEnabled As Boolean)
    Function QuickChartChartSymbol(ByVal sSymbol As String) As Boolean

    Function GetPatternPower() As enuPatternPower
    Sub SetDataValuesWindow(ByVal oChart As INSChart, ByVal dDate As Date)
    Sub SetChartNumRec(ByVal oChart As INSChart, ByVal nNumRec As Int32)
    Sub SetCrosshairVisible(ByVal oChart As INSChart, ByVal bVisible As Boolean)

    ''' <summary>
    ''' It pairs with TerminateOmniVest below.
    ''' </summary>
    Sub InitializeOmniVest()
    Sub TerminateOmniVest()

    Function GetDefaultDataSource() As String
    Sub SetChartForDragDropStart(ByVal oChart As INSChart)

    Function IsIntraDayData() As Boolean

    Sub UpdateBarsLoaded(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Int16)
    Sub InitializeServerScans()

    Function CalculateBTEndDate(ByVal oTP As INSTradePeriodPC, ByVal dMarketDate As Date, ByVal nUpdatePeriodicity As enuPeriodicity, ByVal nUpdateCompression As Int16, ByVal nLenFT As Int32) As Date
    ''' <summary>
    ''' Both parameters are ByRef outputs that receive the minimum periodicity and compression pair.
    ''' </summary>
    Sub GetMinPeridicity(ByRef nMinPeriodicity As enuPeriodicity, ByRef nMinCompression As Int16)

    Function AddOptionSymbolToFocusList(ByVal sSymbol As String, ByVal bAddOptionToSelectedGroup As Boolean, ByVal sGroup As String) As Boolean
    Function CheckConvertCurrentListToEditableList() As Boolean

    Function DataLoadIsPending() As Boolean

    Sub UpdateTradeViewUI()
    ''' <summary>
    ''' The array is ByRef, so the call may replace it as well as read it.
    ''' </summary>
    Sub UpdateOmniFundsUI(ByRef asOmniFundsMethods() As String)
    Sub UpdateTradeThrottleUI(ByVal bAutoEnabled As Boolean)

    Sub ExitApplication()
End Interface
