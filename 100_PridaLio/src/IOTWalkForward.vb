' Declares, under a fixed COM Guid, the automation contract for driving the host trading
' application: checking status and closing it, opening and closing profiles, fetching data
' providers and field values, running to-do batches, and publishing strategy start and finish. The
' walk-forward members switch between real and lab mode and step through bars, with AdvanceBar
' returning a Date.
Imports System.Windows.Forms

<System.Runtime.InteropServices.Guid("0004F2E4-854C-4B8D-AD94-8D5913A9CEAA")> _
Public Interface IOTWalkForward

    ' MAIN INTERFACE OF OMNITRADER
    Sub OTStatus(ByRef bInitialized As Boolean, ByRef bExisting As Boolean)
    Sub CloseOT(ByVal nMethod As enumShutdownMethod)
    Function OTPath() As String
    Sub ProcessCommands()
    Sub ChangeMode(ByVal nMode As enuMode)
    Sub CloseProfile()
    ''' <summary>
    ''' Returns a Boolean, unlike CloseProfile, so callers can check whether the named profile
    ''' opened.
    ''' </summary>
    Function OpenProfile(ByVal sProfileName As String) As Boolean
    Sub CloseOpenProfileWindow()
    ReadOnly Property ProfileName() As String
    Function GetDP(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As IOTDP
    ''' <summary>
    ''' Same lookup as GetDP but tied to a periodicity and a Short compression; GetFLField takes its
    ''' compression as an Integer instead.
    ''' </summary>
    Function GetDPEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
                     ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As IOTDP
    Sub CloseAllCharts()

    ' ADDED FROM OTHER INTERFACES
    Sub RunToDo(ByVal bUpdateCOT As Boolean, ByVal bUpdatePortfolio As Boolean, ByVal bConfirmOrders As Boolean, ByVal bDownloadData As Boolean, _
                ByVal bRunLists As Boolean, ByVal bRecalcAllOmniScanLists As Boolean, ByVal bAnalyze As Boolean, ByVal bForceALL As Boolean, ByVal bAnalyzeCurrentListOnly As Boolean, _
                ByVal bTrain As Boolean, ByVal bIncludeGroupComponents As Boolean, ByVal bRunPortfolioSimulation As Boolean, ByVal bWaitForCompletion As Boolean)
    ''' <summary>
    ''' Takes only the wait flag, so the caller does not set RunToDo's other twelve flags.
    ''' </summary>
    Sub RunToDoDefault(ByVal bWaitForCompletion As Boolean)
    ReadOnly Property ProfileDBPath() As String
    ReadOnly Property FloatingBackTestPeriod() As Boolean
    ReadOnly Property LimitDataToFTBTPeriod() As Boolean
    Sub FreeDataReference()
    Sub ReOpenProfile()
    Function GetDPMgr() As IOTDPMgr
    Function GetFLField(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sStrategy As String, _
                        ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Integer, ByVal sField As String, ByVal bSymbols32 As Boolean) As Object
    Sub ReloadAllData()

    ' WALK FORWARD INTERFACE
    Sub SetModeReal()
    Sub SetModeLab(ByVal dMarketdate As Date, ByVal dStartBal As Double)
    Function AdvanceBar() As Date

    Sub DumpTrades(ByVal sStrategy As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dStartDate As Date, ByVal dEndDate As Date, ByVal sFile As String)

    ' NEW PUBLISH
    Function PublishStrategyStarted(ByVal sStrategy As String, ByRef sErrors As String) As Boolean
    ''' <summary>
    ''' Pairs with PublishStrategyStarted: the finish call passes the client's errors in and gets
    ''' server errors back ByRef, while the start call only returns errors.
    ''' </summary>
    Function PublishStrategyFinished(ByVal sStrategy As String, ByVal sClientErrors As String, ByRef sServerErrors As String) As Boolean
End Interface
