' Declares the COM-registered interface a client uses to drive the server. It covers checking and
' shutting down the server, opening and closing profiles, and obtaining data providers and their
' manager. It also runs the to-do batch, switches between real and lab mode, steps bars, dumps
' trades and reports when strategy publishing starts and finishes. Several results come back
' through ByRef parameters rather than return values, so callers must pass variables, not
' expressions, for them.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices

<Guid("F913B9A3-2A99-4DBE-B052-EFD92484AA36")> _
Public Interface IOTWalkForward

    ' initialize OTServer
    Sub OTStatus(ByRef bInitialized As Boolean, ByRef bExisting As Boolean)     ' check to see if OT server is already running
    Sub CloseOT(ByVal nMethod As enumShutdownMethod)
    Function OTPath() As String
    Sub ProcessCommands()
    Sub ChangeMode(ByVal nMode As enuMode)

    ' loading profiles
    Sub CloseProfile()
    Function OpenProfile(ByVal sProfileName As String) As Boolean
    Sub CloseOpenProfileWindow()
    ReadOnly Property ProfileName() As String

    ' bring cache to life
    Function GetDP(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As IOTDP
    ''' <summary>
    ''' Takes the same symbol arguments as GetDP plus an explicit periodicity and a Short
    ''' compression.
    ''' </summary>
    Function GetDPEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As IOTDP
    Sub CloseAllCharts()

    ''' <summary>
    ''' Takes one Boolean per to-do step plus bWaitForCompletion, so thirteen positional flags must
    ''' stay in this order for every caller. RunToDoDefault takes only the wait flag.
    ''' </summary>
    Sub RunToDo(ByVal bUpdateCOT As Boolean, ByVal bUpdatePortfolio As Boolean, ByVal bConfirmOrders As Boolean, ByVal bDownloadData As Boolean, ByVal bRunLists As Boolean, ByVal bRecalcAllOmniScanLists As Boolean, ByVal bAnalyze As Boolean, ByVal bForceALL As Boolean, ByVal bAnalyzeCurrentListOnly As Boolean, ByVal bTrain As Boolean, ByVal bIncludeGroupComponents As Boolean, ByVal bRunPortfolioSimulation As Boolean, ByVal bWaitForCompletion As Boolean)
    Sub RunToDoDefault(ByVal bWaitForCompletion As Boolean)

    ReadOnly Property ProfileDBPath() As String
    ReadOnly Property FloatingBackTestPeriod() As Boolean
    ReadOnly Property LimitDataToFTBTPeriod() As Boolean
    Sub FreeDataReference()
    Sub ReOpenProfile()
    Function GetDPMgr() As IOTDPMgr
    Function GetFLField(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sStrategy As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Integer, ByVal sField As String, ByVal bSymbols32 As Boolean) As Object

    Sub ReloadAllData()

    ' Force shared user settings into real
    Sub SetModeReal()
    ' Force shared user settings into Lab mode
    Sub SetModeLab(ByVal dMarketdate As Date, ByVal dStartBal As Double)
    ''' <summary>
    ''' Returns a Date rather than a success flag, so the caller learns the resulting bar date from
    ''' the call itself.
    ''' </summary>
    Function AdvanceBar() As Date

    Sub DumpTrades(ByVal sStrategy As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dStartDate As Date, ByVal dEndDate As Date, ByVal sFile As String)

    Function PublishStrategyStarted(ByVal sStrategy As String, ByRef sErrors As String) As Boolean
    ''' <summary>
    ''' Client errors go in by value and server errors come back ByRef; PublishStrategyStarted
    ''' returns its errors through a ByRef string in the same way.
    ''' </summary>
    Function PublishStrategyFinished(ByVal sStrategy As String, ByVal sClientErrors As String, ByRef sServerErrors As String) As Boolean

End Interface
