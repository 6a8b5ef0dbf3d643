' Declares a control surface over the application. It covers status checks and shutdown, opening
' and closing profiles, switching modes, running the to-do steps, fetching data objects and
' fields, stepping bars in lab mode, and writing trade and performance logs. Most calls take the
' usual symbol, country, exchange and symbol-type key, adding periodicity and compression where a
' specific series is meant.
Imports System.Windows.Forms
#Region "IOTWalkForward"
<System.Runtime.InteropServices.Guid("5335BF47-2EE2-419A-9A3D-BCEA133AA791")> _
Public Interface IOTWalkForward
    ''' <summary>
    ''' Both status flags come back ByRef, and there is no return value.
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
    Function GetDP(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As IOTDP
    ''' <summary>
    ''' Uses the same key as GetDP, plus periodicity and compression, to name one series.
    ''' </summary>
    Function GetDPEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As IOTDP
    Sub CloseAllCharts()
    ''' <summary>
    ''' All fourteen arguments are positional Booleans, so swapping two of them compiles without
    ''' complaint. Named arguments guard against that. RunToDoDefault below takes only
    ''' bWaitForCompletion.
    ''' </summary>
    Sub RunToDo(ByVal bUpdateCOT As Boolean, ByVal bUpdatePortfolio As Boolean, ByVal bConfirmOrders As Boolean, _
                ByVal bDownloadData As Boolean, ByVal bRunLists As Boolean, ByVal bRecalcAllOmniScanLists As Boolean, _
                ByVal bAnalyze As Boolean, ByVal bForceALL As Boolean, ByVal bAnalyzeCurrentListOnly As Boolean, _
                ByVal bTrain As Boolean, ByVal bIncludeGroupComponents As Boolean, ByVal bRunPortfolioSimulation As Boolean, _
                ByVal bCalcATMColumns As Boolean, ByVal bWaitForCompletion As Boolean)
    Sub RunToDoDefault(ByVal bWaitForCompletion As Boolean)
    ReadOnly Property ProfileDBPath() As String
    ReadOnly Property FloatingBackTestPeriod() As Boolean
    ReadOnly Property LimitDataToFTBTPeriod() As Boolean
    Sub FreeDataReference()
    Sub ReOpenProfile()
    Function GetDPMgr() As IOTDPMgr
    ''' <summary>
    ''' The field is named by a String and the result is Object, so the caller must cast it. Here
    ''' nCompression is Integer, where the other calls use Short.
    ''' </summary>
    Function GetFLField(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sStrategy As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Integer, ByVal sField As String, ByVal bSymbols32 As Boolean) As Object
    Sub ReloadAllData()
    Sub SetModeReal()
    ''' <summary>
    ''' Lab mode takes a starting market date and balance. SetModeReal takes no arguments.
    ''' AdvanceBar returns a Date.
    ''' </summary>
    Sub SetModeLab(ByVal dMarketdate As Date, ByVal dStartBal As Double)
    Function AdvanceBar() As Date
    Sub DumpTrades(ByVal sStrategy As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dStartDate As Date, ByVal dEndDate As Date, ByVal sFile As String)
    Sub LogStrategySummaryPerformanceHeader(ByVal sPath As String, ByVal bAppend As Boolean)
    Sub LogStrategySummaryPerformance(ByVal sPath As String, ByVal sStrategy As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nDirection As enuTradeTypes, ByVal sDescription As String)
    ''' <summary>
    ''' Both publish calls return a Boolean and report error text through ByRef strings. The finish
    ''' call also takes the client's error text in.
    ''' </summary>
    Function PublishStrategyStarted(ByVal sStrategy As String, ByRef sErrors As String) As Boolean
    Function PublishStrategyFinished(ByVal sStrategy As String, ByVal sClientErrors As String, ByRef sServerErrors As String) As Boolean
End Interface
#End Region
