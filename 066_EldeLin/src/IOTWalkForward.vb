' Declares remote control of the host for automated runs: opening and closing profiles, switching
' mode, getting data providers, running the to-do steps and stepping bars in lab mode. Strategy
' results can then be logged or published. OTStatus lets a caller see whether the host is
' initialized and already existing before sending commands.
Imports System.Runtime.InteropServices
<Guid("A46BD72C-16C2-48D6-B5F3-C1C02DCE2150")> _
Public Interface IOTWalkForward

    ''' <summary>
    ''' Both results come back through ByRef Booleans rather than through a return value.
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
    Function GetDPEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As IOTDP
    Sub CloseAllCharts()
    ''' <summary>
    ''' Each Boolean switches on one to-do step. bWaitForCompletion decides whether the call waits
    ''' for the work, and RunToDoDefault takes only that flag.
    ''' </summary>
    Sub RunToDo(ByVal bUpdateCOT As Boolean, _
                ByVal bUpdatePortfolio As Boolean, _
                ByVal bConfirmOrders As Boolean, _
                ByVal bDownloadData As Boolean, _
                ByVal bRunLists As Boolean, _
                ByVal bRecalcAllOmniScanLists As Boolean, _
                ByVal bAnalyze As Boolean, _
                ByVal bForceALL As Boolean, _
                ByVal bAnalyzeCurrentListOnly As Boolean, _
                ByVal bTrain As Boolean, _
                ByVal bIncludeGroupComponents As Boolean, _
                ByVal bRunPortfolioSimulation As Boolean, _
                ByVal bCalcATMColumns As Boolean, _
                ByVal bWaitForCompletion As Boolean)
    Sub RunToDoDefault(ByVal bWaitForCompletion As Boolean)

    ReadOnly Property ProfileDBPath() As String
    ReadOnly Property FloatingBackTestPeriod() As Boolean
    ReadOnly Property LimitDataToFTBTPeriod() As Boolean
    Sub FreeDataReference()
    Sub ReOpenProfile()
    Function GetDPMgr() As IOTDPMgr
    Function GetFLField(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sStrategy As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Integer, ByVal sField As String, ByVal bSymbols32 As Boolean) As Object
    Sub ReloadAllData()
    Sub SetModeReal()
    ''' <summary>
    ''' The lab session starts from the given market date and starting balance. AdvanceBar returns a
    ''' Date.
    ''' </summary>
    Sub SetModeLab(ByVal dMarketdate As Date, ByVal dStartBal As Double)
    Function AdvanceBar() As Date
    Sub DumpTrades(ByVal sStrategy As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dStartDate As Date, ByVal dEndDate As Date, ByVal sFile As String)
    Sub LogStrategySummaryPerformanceHeader(ByVal sPath As String, ByVal bAppend As Boolean)
    Sub LogStrategySummaryPerformance(ByVal sPath As String, ByVal sStrategy As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nDirection As enuTradeTypes, ByVal sDescription As String)
    ''' <summary>
    ''' The two Publish calls bracket one strategy publish. Errors come back in ByRef strings, and
    ''' Finished also takes the client's errors by value.
    ''' </summary>
    Function PublishStrategyStarted(ByVal sStrategy As String, ByRef sErrors As String) As Boolean
    Function PublishStrategyFinished(ByVal sStrategy As String, ByVal sClientErrors As String, ByRef sServerErrors As String) As Boolean
End Interface
