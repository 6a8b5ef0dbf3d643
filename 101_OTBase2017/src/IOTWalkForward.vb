' Declares the COM-visible control surface used to drive the host application. Through it a caller
' queries and closes the application, opens and closes profiles, switches modes, fetches data
' objects and field values, and runs the to-do batch. It also steps a lab session: SetModeLab
' takes a market date and a starting balance, AdvanceBar returns a DateTime, and SetModeReal takes
' no arguments.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

<GuidAttribute("9689339E-FBEC-4A7C-A075-BC24C4A612E0")> _
Public Interface IOTWalkForward

    ''' <summary>
    ''' Both status answers come back through ByRef Booleans rather than as a return value.
    ''' </summary>
    Sub OTStatus(ByRef bInitialized As Boolean, ByRef bExisting As Boolean)

    Sub CloseOT(ByVal nMethod As enumShutdownMethod)

    Function OTPath() As String

    Sub ProcessCommands()

    Sub ChangeMode(ByVal nMode As enuMode)

    Sub CloseProfile()
    Function OpenProfile(ByVal sProfileName As String) As Boolean
    Sub CloseOpenProfileWindow()
    ReadOnly Property ProfileName() As String

    Function GetDP(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As IOTDP

    ''' <summary>
    ''' Same lookup as GetDP plus periodicity and compression; nCompression is a Short here but an
    ''' Integer in GetFLField.
    ''' </summary>
    Function GetDPEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As IOTDP

    Sub CloseAllCharts()

    ''' <summary>
    ''' Thirteen Boolean arguments in a fixed positional order, which COM callers must match
    ''' exactly. RunToDoDefault takes only bWaitForCompletion.
    ''' </summary>
    Sub RunToDo(ByVal bUpdateCOT As Boolean, ByVal bUpdatePortfolio As Boolean, _
        ByVal bConfirmOrders As Boolean, ByVal bDownloadData As Boolean, ByVal bRunLists As Boolean, _
        ByVal bRecalcAllOmniScanLists As Boolean, ByVal bAnalyze As Boolean, ByVal bForceALL As Boolean, _
        ByVal bAnalyzeCurrentListOnly As Boolean, ByVal bTrain As Boolean, ByVal bIncludeGroupComponents As Boolean, _
        ByVal bRunPortfolioSimulation As Boolean, ByVal bWaitForCompletion As Boolean)

    Sub RunToDoDefault(ByVal bWaitForCompletion As Boolean)

    ReadOnly Property ProfileDBPath() As String

    ReadOnly Property FloatingBackTestPeriod() As Boolean

    ReadOnly Property LimitDataToFTBTPeriod() As Boolean

    Sub FreeDataReference()

    Sub ReOpenProfile()

    Function GetDPMgr() As IOTDPMgr

    ''' <summary>
    ''' Returns Object, so under Option Strict callers must cast the value themselves.
    ''' </summary>
    Function GetFLField(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sStrategy As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Integer, ByVal sField As String, ByVal bSymbols32 As Boolean) As Object

    Sub ReloadAllData()

    Sub SetModeReal()

    Sub SetModeLab(ByVal dMarketdate As Date, ByVal dStartBal As Double)

    Function AdvanceBar() As DateTime

    Sub DumpTrades(ByVal sStrategy As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dStartDate As DateTime, ByVal dEndDate As DateTime, ByVal sFile As String)

    Function PublishStrategyStarted(ByVal sStrategy As String, ByRef sErrors As String) As Boolean
    ''' <summary>
    ''' Failure text comes back through ByRef strings. The finish call also takes the client's own
    ''' error text in sClientErrors and returns sServerErrors separately.
    ''' </summary>
    Function PublishStrategyFinished(ByVal sStrategy As String, ByVal sClientErrors As String, ByRef sServerErrors As String) As Boolean

End Interface
