' Maps the walk-forward automation calls onto one host application object, captured when the
' instance is created, so the members that do work all read or change that one shared application
' state rather than holding any state of their own.
Imports System.Runtime.InteropServices
Imports IOTWalkForward = OTBase2011.IOTWalkForward

''' <summary>
''' The host application's walk-forward automation object, as CreateObject makes it for the
''' ProgId below; it works on the running application (CHostApp.Current). The to-do steps are
''' queued as commands (run at once where the caller waits for completion). Members no control
''' of the suite calls throw NotSupportedException.
''' </summary>
<ProgId("OT.CCTRLWalkForward")> _
Public Class CHostWalkForward
    Implements IOTWalkForward

    Private ReadOnly moApp As CHostApp = CHostApp.Current

    ''' <summary>
    ''' bInitialized: the application is up; bExisting: a profile is open.
    ''' </summary>
    Public Sub OTStatus(ByRef bInitialized As Boolean, ByRef bExisting As Boolean) Implements IOTWalkForward.OTStatus
        bInitialized = moApp.Initialized
        bExisting = moApp.ProfileName <> ""
    End Sub

    Public Sub CloseOT(ByVal nMethod As enumShutdownMethod) Implements IOTWalkForward.CloseOT
        moApp.CloseApp(nMethod)
    End Sub

    Public Function OTPath() As String Implements IOTWalkForward.OTPath
        Return moApp.AppPath
    End Function

    Public Sub ProcessCommands() Implements IOTWalkForward.ProcessCommands
        moApp.ProcessCommands()
    End Sub

    Public Sub ChangeMode(ByVal nMode As enuMode) Implements IOTWalkForward.ChangeMode
        moApp.Mode = nMode
    End Sub

    Public Sub CloseProfile() Implements IOTWalkForward.CloseProfile
        moApp.CloseProfile(True)
    End Sub

    Public Function OpenProfile(ByVal sProfileName As String) As Boolean Implements IOTWalkForward.OpenProfile
        Return moApp.OpenProfile(sProfileName, False)
    End Function

    ''' <summary>
    ''' The stand-in shows no profile dialog, so there is none to close.
    ''' </summary>
    Public Sub CloseOpenProfileWindow() Implements IOTWalkForward.CloseOpenProfileWindow
    End Sub

    Public ReadOnly Property ProfileName() As String Implements IOTWalkForward.ProfileName
        Get
            Return moApp.ProfileName
        End Get
    End Property

    Public Function GetDP(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As IOTDP Implements IOTWalkForward.GetDP
        Return moApp.GetDP(sSymbol)
    End Function

    Public Function GetDPEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As IOTDP Implements IOTWalkForward.GetDPEx
        Return moApp.GetDP(sSymbol, nPeriodicity, nCompression)
    End Function

    Public Sub CloseAllCharts() Implements IOTWalkForward.CloseAllCharts
        moApp.CloseCharts()
    End Sub

    ''' <summary>
    ''' Queues a command for each step asked for, in this order; where bWaitForCompletion they run
    ''' before the call returns.
    ''' </summary>
    Public Sub RunToDo(ByVal bUpdateCOT As Boolean, ByVal bUpdatePortfolio As Boolean, ByVal bConfirmOrders As Boolean, ByVal bDownloadData As Boolean, ByVal bRunLists As Boolean, ByVal bRecalcAllOmniScanLists As Boolean, ByVal bAnalyze As Boolean, ByVal bForceALL As Boolean, ByVal bAnalyzeCurrentListOnly As Boolean, ByVal bTrain As Boolean, ByVal bIncludeGroupComponents As Boolean, ByVal bRunPortfolioSimulation As Boolean, ByVal bWaitForCompletion As Boolean) Implements IOTWalkForward.RunToDo
        Dim aoSteps() As KeyValuePair(Of String, Boolean) = { _
            New KeyValuePair(Of String, Boolean)("UpdateCOT", bUpdateCOT), _
            New KeyValuePair(Of String, Boolean)("UpdatePortfolio", bUpdatePortfolio), _
            New KeyValuePair(Of String, Boolean)("ConfirmOrders", bConfirmOrders), _
            New KeyValuePair(Of String, Boolean)("DownloadData", bDownloadData), _
            New KeyValuePair(Of String, Boolean)("RunLists", bRunLists), _
            New KeyValuePair(Of String, Boolean)("RecalcAllOmniScanLists", bRecalcAllOmniScanLists), _
            New KeyValuePair(Of String, Boolean)("Analyze", bAnalyze), _
            New KeyValuePair(Of String, Boolean)("ForceALL", bForceALL), _
            New KeyValuePair(Of String, Boolean)("AnalyzeCurrentListOnly", bAnalyzeCurrentListOnly), _
            New KeyValuePair(Of String, Boolean)("Train", bTrain), _
            New KeyValuePair(Of String, Boolean)("IncludeGroupComponents", bIncludeGroupComponents), _
            New KeyValuePair(Of String, Boolean)("RunPortfolioSimulation", bRunPortfolioSimulation)}
        For Each oStep As KeyValuePair(Of String, Boolean) In aoSteps
            If oStep.Value Then moApp.Commands.Add(oStep.Key)
        Next
        If bWaitForCompletion Then moApp.ProcessCommands()
    End Sub

    Public Sub RunToDoDefault(ByVal bWaitForCompletion As Boolean) Implements IOTWalkForward.RunToDoDefault
        Throw New NotSupportedException("RunToDoDefault")
    End Sub

    Public ReadOnly Property ProfileDBPath() As String Implements IOTWalkForward.ProfileDBPath
        Get
            If moApp.ProfileName = "" Then Return ""
            Return moApp.ProfilePath(moApp.ProfileName)
        End Get
    End Property

    Public ReadOnly Property FloatingBackTestPeriod() As Boolean Implements IOTWalkForward.FloatingBackTestPeriod
        Get
            Return moApp.ProfileFlag("FloatingBackTestPeriod")
        End Get
    End Property

    Public ReadOnly Property LimitDataToFTBTPeriod() As Boolean Implements IOTWalkForward.LimitDataToFTBTPeriod
        Get
            Return moApp.ProfileFlag("LimitDataToFTBTPeriod")
        End Get
    End Property

    Public Sub FreeDataReference() Implements IOTWalkForward.FreeDataReference
        moApp.FreeDataReference()
    End Sub

    ''' <summary>
    ''' Closes the open profile, saving it, and opens it again.
    ''' </summary>
    Public Sub ReOpenProfile() Implements IOTWalkForward.ReOpenProfile
        Dim sProfile As String = moApp.ProfileName
        If sProfile = "" Then Return
        Dim bReadOnly As Boolean = moApp.ProfileReadOnly
        moApp.CloseProfile(True)
        moApp.OpenProfile(sProfile, bReadOnly)
    End Sub

    Public Function GetDPMgr() As IOTDPMgr Implements IOTWalkForward.GetDPMgr
        Throw New NotSupportedException("GetDPMgr")
    End Function

    Public Function GetFLField(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sStrategy As String, ByVal sField As String, ByVal bSymbols32 As Boolean) As Object Implements IOTWalkForward.GetFLField
        Throw New NotSupportedException("GetFLField")
    End Function

    Public Sub ReloadAllData() Implements IOTWalkForward.ReloadAllData
        moApp.FreeDataReference()
    End Sub

    Public Sub SetModeReal() Implements IOTWalkForward.SetModeReal
        moApp.Mode = enuMode.REAL_MODE
    End Sub

    Public Sub SetModeLab(ByVal dMarketdate As Date, ByVal dStartBal As Double) Implements IOTWalkForward.SetModeLab
        Throw New NotSupportedException("SetModeLab")
    End Sub

    Public Function AdvanceBar() As Date Implements IOTWalkForward.AdvanceBar
        Throw New NotSupportedException("AdvanceBar")
    End Function

    Public Sub DumpTrades(ByVal sStrategy As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dStartDate As Date, ByVal dEndDate As Date, ByVal sFile As String) Implements IOTWalkForward.DumpTrades
        Throw New NotSupportedException("DumpTrades")
    End Sub

End Class
