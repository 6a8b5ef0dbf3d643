Imports System.Runtime.InteropServices

''' <summary>
''' The same application's automation objects under the ProgIds the suite's own callers create for
''' EldeLin's contract (IOTLanbeTro, EldeLin.IOTWalkForward): 071_OTControl2021, 021's CProfile and
''' 098's CStrategyMain. They work on the running application (CHostApp.Current) as the objects
''' above do.
''' </summary>
<ProgId("OS.CCtrlLanbeTro")> _
Public Class CHostCtrlLanbeTro
    Inherits CHostLanbeTro
End Class

''' <summary>
''' EldeLin's walk-forward contract over the application's walk-forward object: the members the
''' two contracts share go to it; OpenProfile's auto-trade question is not asked (nothing trades),
''' and the to-do list's extra step is queued like the others.
''' </summary>
<ProgId("OS.CCtrlWalkforward")> _
Public Class CHostCtrlWalkforward
    Implements EldeLin.IOTWalkForward

    Private ReadOnly moApp As CHostApp = CHostApp.Current
    Private ReadOnly moWalkForward As OTBase2011.IOTWalkForward = New CHostWalkForward

    Public Sub OTStatus(ByRef bInitialized As Boolean, ByRef bExisting As Boolean) Implements EldeLin.IOTWalkForward.OTStatus
        moWalkForward.OTStatus(bInitialized, bExisting)
    End Sub

    Public Sub CloseOT(ByVal nMethod As enumShutdownMethod) Implements EldeLin.IOTWalkForward.CloseOT
        moWalkForward.CloseOT(nMethod)
    End Sub

    Public Function OTPath() As String Implements EldeLin.IOTWalkForward.OTPath
        Return moWalkForward.OTPath()
    End Function

    Public Sub ProcessCommands() Implements EldeLin.IOTWalkForward.ProcessCommands
        moWalkForward.ProcessCommands()
    End Sub

    Public Sub ChangeMode(ByVal nMode As enuMode) Implements EldeLin.IOTWalkForward.ChangeMode
        moWalkForward.ChangeMode(nMode)
    End Sub

    Public Sub CloseProfile() Implements EldeLin.IOTWalkForward.CloseProfile
        moWalkForward.CloseProfile()
    End Sub

    Public Function OpenProfile(ByVal sProfileName As String, ByVal bAskAutoTrade As Boolean) As Boolean Implements EldeLin.IOTWalkForward.OpenProfile
        Return moWalkForward.OpenProfile(sProfileName)
    End Function

    Public Sub CloseOpenProfileWindow() Implements EldeLin.IOTWalkForward.CloseOpenProfileWindow
        moWalkForward.CloseOpenProfileWindow()
    End Sub

    Public ReadOnly Property ProfileName() As String Implements EldeLin.IOTWalkForward.ProfileName
        Get
            Return moWalkForward.ProfileName
        End Get
    End Property

    Public Function GetDP(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As IOTDP Implements EldeLin.IOTWalkForward.GetDP
        Return moWalkForward.GetDP(sSymbol, sCountry, sExchange, nSymbolType)
    End Function

    Public Function GetDPEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As IOTDP Implements EldeLin.IOTWalkForward.GetDPEx
        Return moWalkForward.GetDPEx(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression)
    End Function

    Public Sub CloseAllCharts() Implements EldeLin.IOTWalkForward.CloseAllCharts
        moWalkForward.CloseAllCharts()
    End Sub

    Public Sub RunToDo(ByVal bUpdateCOT As Boolean, ByVal bUpdatePortfolio As Boolean, ByVal bConfirmOrders As Boolean, ByVal bDownloadData As Boolean, ByVal bRunLists As Boolean, ByVal bRecalcAllOmniScanLists As Boolean, ByVal bAnalyze As Boolean, ByVal bForceALL As Boolean, ByVal bAnalyzeCurrentListOnly As Boolean, ByVal bTrain As Boolean, ByVal bIncludeGroupComponents As Boolean, ByVal bRunPortfolioSimulation As Boolean, ByVal bCalcATMColumns As Boolean, ByVal bWaitForCompletion As Boolean) Implements EldeLin.IOTWalkForward.RunToDo
        moWalkForward.RunToDo(bUpdateCOT, bUpdatePortfolio, bConfirmOrders, bDownloadData, bRunLists, bRecalcAllOmniScanLists, bAnalyze, bForceALL, bAnalyzeCurrentListOnly, bTrain, bIncludeGroupComponents, bRunPortfolioSimulation, False)
        If bCalcATMColumns Then moApp.Commands.Add("CalcATMColumns")
        If bWaitForCompletion Then moApp.ProcessCommands()
    End Sub

    Public Sub RunToDoDefault(ByVal bWaitForCompletion As Boolean) Implements EldeLin.IOTWalkForward.RunToDoDefault
        moWalkForward.RunToDoDefault(bWaitForCompletion)
    End Sub

    Public ReadOnly Property ProfileDBPath() As String Implements EldeLin.IOTWalkForward.ProfileDBPath
        Get
            Return moWalkForward.ProfileDBPath
        End Get
    End Property

    Public ReadOnly Property FloatingBackTestPeriod() As Boolean Implements EldeLin.IOTWalkForward.FloatingBackTestPeriod
        Get
            Return moWalkForward.FloatingBackTestPeriod
        End Get
    End Property

    Public ReadOnly Property LimitDataToFTBTPeriod() As Boolean Implements EldeLin.IOTWalkForward.LimitDataToFTBTPeriod
        Get
            Return moWalkForward.LimitDataToFTBTPeriod
        End Get
    End Property

    Public Sub FreeDataReference() Implements EldeLin.IOTWalkForward.FreeDataReference
        moWalkForward.FreeDataReference()
    End Sub

    Public Sub ReOpenProfile() Implements EldeLin.IOTWalkForward.ReOpenProfile
        moWalkForward.ReOpenProfile()
    End Sub

    Public Function GetDPMgr() As IOTDPMgr Implements EldeLin.IOTWalkForward.GetDPMgr
        Return moWalkForward.GetDPMgr()
    End Function

    Public Function GetFLField(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sStrategy As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Integer, ByVal sField As String, ByVal bSymbols32 As Boolean) As Object Implements EldeLin.IOTWalkForward.GetFLField
        Return moWalkForward.GetFLField(sSymbol, sCountry, sExchange, nSymbolType, sStrategy, sField, bSymbols32)
    End Function

    Public Sub ReloadAllData() Implements EldeLin.IOTWalkForward.ReloadAllData
        moWalkForward.ReloadAllData()
    End Sub

    Public Sub SetModeReal() Implements EldeLin.IOTWalkForward.SetModeReal
        moWalkForward.SetModeReal()
    End Sub

    Public Sub SetModeLab(ByVal dMarketdate As Date, ByVal dStartBal As Double) Implements EldeLin.IOTWalkForward.SetModeLab
        moWalkForward.SetModeLab(dMarketdate, dStartBal)
    End Sub

    Public Function AdvanceBar() As Date Implements EldeLin.IOTWalkForward.AdvanceBar
        Return moWalkForward.AdvanceBar()
    End Function

    Public Sub DumpTrades(ByVal sStrategy As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dStartDate As Date, ByVal dEndDate As Date, ByVal sFile As String) Implements EldeLin.IOTWalkForward.DumpTrades
        moWalkForward.DumpTrades(sStrategy, nPeriodicity, nCompression, dStartDate, dEndDate, sFile)
    End Sub

    Public Sub LogStrategySummaryPerformanceHeader(ByVal sPath As String, ByVal bAppend As Boolean) Implements EldeLin.IOTWalkForward.LogStrategySummaryPerformanceHeader
        Throw New NotSupportedException("LogStrategySummaryPerformanceHeader")
    End Sub

    Public Sub LogStrategySummaryPerformance(ByVal sPath As String, ByVal sStrategy As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nDirection As enuTradeTypes, ByVal sDescription As String) Implements EldeLin.IOTWalkForward.LogStrategySummaryPerformance
        Throw New NotSupportedException("LogStrategySummaryPerformance")
    End Sub

    Public Function PublishStrategyStarted(ByVal sStrategy As String, ByRef sErrors As String) As Boolean Implements EldeLin.IOTWalkForward.PublishStrategyStarted
        Throw New NotSupportedException("PublishStrategyStarted")
    End Function

    Public Function PublishStrategyFinished(ByVal sStrategy As String, ByVal sClientErrors As String, ByRef sServerErrors As String) As Boolean Implements EldeLin.IOTWalkForward.PublishStrategyFinished
        Throw New NotSupportedException("PublishStrategyFinished")
    End Function

End Class
