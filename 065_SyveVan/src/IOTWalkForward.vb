Option Explicit On
Imports System.Runtime.InteropServices
Imports System.IO

''' <summary>
''' The Guid fixes this interface's COM identity. COM clients bind to it and to the member order, so
''' changing the Guid, reordering members or changing a signature breaks clients already built
''' against it.
''' </summary>
<Guid("C4E2FAF4-22C9-491A-9B14-D77357BE2EAC")>
Public Interface IOTWalkForward

    '   Access to parameters "set's" for multiple applications in IOpTrack
    '   Only one instance of IOpTrack can exist at time
    Sub OTStatus(ByRef bInitialized As Boolean, ByRef bExisting As Boolean)

    Sub CloseOT(ByVal nMethod As enumShutdownMethod)
    'nMethod = 0 then closes, process commands
    'nMethod = 1 don't close if screen saver is on
    'nMethod = 2 close Open Profile Dialog
    'nMethod = 3 close Settings Dialogs
    'Default method is 0.
    Function OTPath() As String
    Sub ProcessCommands()
    Sub ChangeMode(ByVal nMode As enuMode)
    Sub CloseProfile()
    Function OpenProfile(ByVal sProfileName As String) As Boolean
    Sub CloseOpenProfileWindow()
    '-----------------------------------------------------------------------
    'ProfileName
    ' Description : Returns the current active profile name
    '-----------------------------------------------------------------------
    ReadOnly Property ProfileName() As String

    '------------------------------------------------------------------------------
    'GetDP
    '   sSymbol              - Symbol Name
    '   sCountry             - Country of symbol
    '   sExchange            - Exchange of symbol
    '   nSymbolType    - Type of symbol (Future, etc.)
    '--------------------------------------------------------------------------
    Function GetDP(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As IOTDP
    ''' <summary>
    ''' nCompression is Int16 here, so it tops out at 32767. GetFLField takes its nCompression as
    ''' Integer.
    ''' </summary>
    Function GetDPEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType,
                   ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Int16) As IOTDP

    Sub CloseAllCharts()
    ''' <summary>
    ''' Thirteen positional Booleans. A swapped pair still compiles and silently runs the wrong
    ''' steps, so match each argument to its parameter name and keep this order if parameters are
    ''' added.
    ''' </summary>
    Sub RunToDo(ByVal bUpdateCOT As Boolean, ByVal bUpdatePortfolio As Boolean, ByVal bConfirmOrders As Boolean, ByVal bDownloadData As Boolean,
                ByVal bRunLists As Boolean, ByVal bRecalcAllOmniScanLists As Boolean, ByVal bAnalyze As Boolean, ByVal bForceALL As Boolean, ByVal bAnalyzeCurrentListOnly As Boolean,
                ByVal bTrain As Boolean, ByVal bIncludeGroupComponents As Boolean, ByVal bRunPortfolioSimulation As Boolean,
                ByVal bWaitForCompletion As Boolean)
    Sub RunToDoDefault(ByVal bWaitForCompletion As Boolean)
    ReadOnly Property ProfileDBPath As String
    ReadOnly Property FloatingBackTestPeriod As Boolean
    ReadOnly Property LimitDataToFTBTPeriod() As Boolean
    Sub FreeDataReference()
    Sub ReOpenProfile()

    Function GetDPMgr() As IOTDPMgr
    '--------------------------------------------------------------------------------
    '   Purpose:  Provide access to all of the fields that the specify data object 
    '       has access to.  Works for Scans as well.
    '--------------------------------------------------------------------------------
    Function GetFLField(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType,
                        ByVal sStrategy As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Integer,
                        ByVal sField As String, ByVal bSymbols32 As Boolean) As Object

    Sub ReloadAllData()

    ' Walkforward
    Sub SetModeReal()
    ''' <summary>
    ''' Lab mode takes its own market date and starting balance. SetModeReal takes no arguments.
    ''' </summary>
    Sub SetModeLab(ByVal dMarketdate As DateTime, ByVal dStartBal As Double)
    ''' <summary>
    ''' Returns the DateTime the walk-forward moved to, so callers can stop on a date without a
    ''' separate query.
    ''' </summary>
    Function AdvanceBar() As DateTime

    '   Purpose:  To take a dump of all trades to a file - performance critical
    Sub DumpTrades(ByVal sStrategy As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Int16, ByVal dStartDate As DateTime, ByVal dEndDate As DateTime, ByVal sFile As String)
End Interface
