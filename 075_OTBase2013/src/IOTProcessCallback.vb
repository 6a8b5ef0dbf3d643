' Declares callbacks into the application for timers and window state, symbol resolution and group
' statistics, queuing of commands, analyses and data loads, focus-list updates, chart control,
' profile and import handling, data-source and login lookup, and product information. Several
' methods return results through ByRef parameters rather than return values. A caller that needs
' such a result must pass a variable, because a constant or expression argument gets a temporary
' and the result is lost. Unlike its sibling interfaces, it carries no Guid attribute.
Imports System

Public Interface IOTProcessCallback

    Sub AutoModeTimerFormClosed()
    Sub AutoModeTimerTick()
    Property mdiWindowState() As Short
    ''' <summary>
    ''' The settings and the computed statistics travel ByRef as tSettings and stats. The symbol
    ''' class and sCorrSymbol come in ByVal.
    ''' </summary>
    Sub CalculateGroupStatisticsPC(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nSymbolClass As enuSymbolClass, ByVal sCorrSymbol As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sStrategy As String, ByVal bUpdateFL As Boolean, ByRef tSettings As TypeGroupTraderSettings, ByRef stats As TSTATS)
    ''' <summary>
    ''' Returns a Boolean and, through ByRef, the symbol class and sCorrSymbol. Those two outputs
    ''' have the types that CalculateGroupStatisticsPC takes as inputs, so they can be passed
    ''' straight on.
    ''' </summary>
    Function IsGroupSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef nSymbolClass As enuSymbolClass, ByRef sCorrSymbol As String) As Boolean
    ''' <summary>
    ''' Fills two tSymbol values through ByRef parameters. The second parameter has the same name as
    ''' its type.
    ''' </summary>
    Function ResolveSymbolEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef tDPSymbol As tSymbol, ByRef tSymbol As tSymbol) As Boolean
    Sub ProcessCommands(ByVal bProcessCommands As Boolean, ByVal bProcessSymbols As Boolean)

    ''' <summary>
    ''' Takes an IAnalyze with its periodicity and compression. DetermineAnalysisPriority separately
    ''' maps an IAnalyze to an enuSymbolTestPriority.
    ''' </summary>
    Sub QueueAnalysis(ByVal oAnalyze As IAnalyze, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)

    ''' <summary>
    ''' vtData is typed Object, so any payload compiles against any nCmd.
    ''' </summary>
    Sub CmdRequest(ByVal nCmd As enuCommandId, ByVal vtData As Object, ByVal nRequire As enuProcessRequire)

    Sub CmdRequestAddSymbolToAnalyze(ByVal sList As String, ByVal sGroup As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nCommand As enuSymbolCommand, ByVal nPriority As enuSymbolTestPriority, ByVal nRequires As enuProcessRequire, ByVal nTrainingPass As enuNeuralNetworkPass)
    ''' <summary>
    ''' Same as CmdRequestAddSymbolToAnalyze, but with nPeriodicity and nCompression inserted after
    ''' nSymbolType. A positional call to one cannot be switched to the other without shifting its
    ''' arguments.
    ''' </summary>
    Sub CmdRequestAddSymbolToAnalyzeEx(ByVal sList As String, ByVal sGroup As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nCommand As enuSymbolCommand, ByVal nPriority As enuSymbolTestPriority, ByVal nRequires As enuProcessRequire, ByVal nTrainingPass As enuNeuralNetworkPass)

    ''' <summary>
    ''' Combines a date range with nNumRecs, and ends with bDeleteData and bDownloadData flags in
    ''' the same order as the two arguments of IOTRTData.ReLoadData.
    ''' </summary>
    Sub CmdRequestAddDataItem(ByVal nCommand As enuCommandId, ByVal oRTData As IOTRTData, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dStartDate As DateTime, ByVal dEndDate As DateTime, ByVal nNumRecs As Integer, ByVal nPriority As enuSymbolTestPriority, ByVal nRequires As enuProcessRequire, ByVal bDeleteData As Boolean, ByVal bDownloadData As Boolean)

    Function NeedToRunSignalOnSymbol(ByVal oSymbol As INSSymbol, ByVal nSubSet As enumRunType, ByVal dtSettings As DateTime) As Boolean
    ''' <summary>
    ''' Date is VB's name for System.DateTime, so dMarketDate has the same type as the DateTime
    ''' parameters elsewhere. This form returns an Integer, while LoadOTDataNET returns an IOTDP.
    ''' </summary>
    Function LoadOTData(ByVal oSymbol As INSSymbol, ByVal dMarketDate As Date, ByVal nDataType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
    ''' <summary>
    ''' Takes an IPeriod in place of periodicity and compression, and reports bAdjustNumRec and
    ''' dStartDate back through ByRef.
    ''' </summary>
    Function LoadOTDataNET(ByVal oSymbol As INSSymbol, ByVal dMarketDate As Date, ByVal nDataType As enuSymbolType, ByVal oPeriod As IPeriod, ByRef bAdjustNumRec As Boolean, ByRef dStartDate As Date) As IOTDP

    ''' <summary>
    ''' The symbol-specific members of the frmFocusList group identify a symbol by symbol, country,
    ''' exchange and type. That is the same four-part key that ResolveSymbolEx and IsGroupSymbol
    ''' take.
    ''' </summary>
    Sub frmFocusListDataChanged()
    Sub frmFocusListDataChangedSetup()
    Sub frmFocusListDateOfSignals(ByVal dDate As Date)
    Sub frmFocusListFreeObjectReference(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchangeName As String, ByVal nSymbolType As enuSymbolType)
    Sub frmFocusListRefreshRow(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nType As enuSymbolType)
    Sub frmFocusListApplyChartOptions()
    Function frmFocusListSymbolExists(ByVal sSymbol As String, ByVal bAdd As Boolean, ByVal sListID As String) As Boolean

    Sub frmFocusListUpdateSymbolFilter(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nType As enuSymbolType)
    Sub frmFocusListUpdateTimeframeSignals()
    Sub frmFocusListCheckKeyDown(ByVal nKeyCode As Integer, ByVal nShift As Integer)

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

    Property ChartDays() As Integer
    Property ChartDate() As DateTime

    Function FormatSubscriptionsInfo() As String

    Sub SubmitLogs()

    Sub ShowDeleteProfile()
    Property FLVisible() As Boolean
    Sub FLRefresh()
    Sub FLSetFocus()

    Function ValidProfileToImport(ByVal sPath As String, ByVal bAlertUI As Boolean) As Boolean
    Function ImportSymbols(ByVal sPath As String, ByVal nImportList As enuScanList, ByVal sListID As String) As Boolean

    Sub ChartBookReload(ByVal bAllCharts As Boolean, ByVal sSpecificSymbol As String)

    ''' <summary>
    ''' sSymbol, sCountry and sExchange are ByRef, so the values the caller passed in may come back
    ''' changed.
    ''' </summary>
    Function AddNewSymbol(ByVal nSymbolType As enuSymbolType, ByRef sSymbol As String, ByRef sCountry As String, ByRef sExchange As String) As Boolean

    Sub EditPatterns()

    Sub EditPrintSetup()

    Function ProcessSymbolCmdCount() As Integer

    Function DetermineAnalysisPriority(ByVal oAnalyze As IAnalyze) As enuSymbolTestPriority

    Sub DoBatchDelete(ByVal nCurrentGrid As enuFLGrid, ByVal nOptionDeleteData As enuDeleteData, ByVal nNumBars As Integer, ByVal dDate As DateTime)

    ''' <summary>
    ''' Takes ten positional arguments, six of them Boolean, so their order has to be kept exactly.
    ''' nSubSet is a Short here, while NeedToRunSignalOnSymbol takes enumRunType.
    ''' </summary>
    Sub RunTestsAndSignals(ByVal bDoTests As Boolean, ByVal bDoSignals As Boolean, ByVal dDateMarket As DateTime, ByVal dDateSignals As DateTime, ByVal nSubSet As Short, ByVal bLabMode As Boolean, ByVal nTrainingPass As enuNeuralNetworkPass, ByVal bGroupComponents As Boolean, ByVal bRunPortfolioSimulation As Boolean, ByVal bCacheData As Boolean)

    Sub UpdateAllStrategyTables()

    Sub PreventShadows(ByVal bReRender As Boolean)

    ''' <summary>
    ''' Returns an INSLoadSave for a data-source name and path. GetLoadSaveDataSources returns a
    ''' String array.
    ''' </summary>
    Function GetLoadSave(ByVal sDataSource As String, ByVal sDataPath As String) As INSLoadSave
    ''' <summary>
    ''' All eight parameters are ByRef, seven Strings and a Short timeout, so a call needs eight
    ''' variables to receive them.
    ''' </summary>
    Sub GetLoginInfo(ByRef sService As String, ByRef sUserName As String, ByRef sPassword As String, ByRef sLibrary As String, ByRef sProgID As String, ByRef sDatafeedName As String, ByRef sHostName As String, ByRef nTimeout As Short)
    Sub ClearDataQueue()
    Sub UpdateProfile(ByVal sProfilePath As String)
    Function GetLoadSaveDataSources() As String()

    Sub SetActiveChart(ByVal oChart As INSChart)

    Sub ChangeSymbolPriority(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nTestPriority As enuSymbolTestPriority)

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
    Sub SetCrosshairVisible(ByVal oChart As INSChart, ByVal bVisible As Boolean)

    Sub AddSpreadSymbolToFocusList(ByVal oSymbol As INSSymbol, ByVal sListID As String, ByVal nSourceID As Integer)
    ''' <summary>
    ''' Returns both an array and a count through ByRef. bGetCountOnly is the switch passed in.
    ''' </summary>
    Sub GetStaticListSymbols(ByVal sListID As String, ByVal bGetCountOnly As Boolean, ByRef atTSymbol() As tSymbol, ByRef nNumSym As Integer)

    Sub InitializeOmniVest()
    Sub TerminateOmniVest()

End Interface
