' Gives an external driver control over the application. It can check status, close it, switch
' modes, open and close profiles, fetch data providers, run the to-do pipeline, drive lab mode,
' dump trades and report strategy publication. Lab mode is set by SetModeLab with a market date
' and starting balance, and AdvanceBar returns a Date. GetDPEx differs from GetDP only by adding
' periodicity and compression to the symbol key.
Imports System.Runtime.InteropServices

<Guid("9F0C1A44-545D-46E4-B58A-B1D62DB9C058")> _
Public Interface IOTWalkForward
  ''' <summary>
  ''' Both status values come back ByRef; the Sub itself returns nothing.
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
  ReadOnly Property ProfileDBPath() As String
  ReadOnly Property FloatingBackTestPeriod As Boolean
  ReadOnly Property LimitDataToFTBTPeriod As Boolean

  Function GetDP(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As IOTDP
  Function GetDPEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
                   ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As IOTDP
  Sub FreeDataReference()

  Sub ReOpenProfile()

  Sub CloseAllCharts()
  ''' <summary>
  ''' All fourteen options are positional Booleans, so a caller must keep them in this exact order.
  ''' RunToDoDefault takes only the wait flag.
  ''' </summary>
  Sub RunToDo(ByVal bUpdateCOT As Boolean, ByVal bUpdatePortfolio As Boolean, ByVal bConfirmOrders As Boolean, ByVal bDownloadData As Boolean, ByVal bRunLists As Boolean, ByVal bRecalcAllOmniScanLists As Boolean, ByVal bAnalyze As Boolean, ByVal bForceALL As Boolean, ByVal bAnalyzeCurrentListOnly As Boolean, ByVal bTrain As Boolean, ByVal bIncludeGroupComponents As Boolean, ByVal bRunPortfolioSimulation As Boolean, ByVal bCalcATMColumns As Boolean, ByVal bWaitForCompletion As Boolean)
  Sub RunToDoDefault(ByVal bWaitForCompletion As Boolean)

  Function GetDPMgr() As IOTDPMgr

  ''' <summary>
  ''' Returns Object, so the caller must cast the field value. nCompression is Integer here, while
  ''' other signatures in this interface use Short.
  ''' </summary>
  Function GetFLField(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sStrategy As String, _
                      ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Integer, ByVal sField As String, ByVal bSymbols32 As Boolean) As Object

  Sub ReloadAllData()
  Sub SetModeReal()
  Sub SetModeLab(ByVal dMarketdate As Date, ByVal dStartBal As Double)
  Function AdvanceBar() As Date
  Sub DumpTrades(ByVal sStrategy As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dStartDate As Date, ByVal dEndDate As Date, ByVal sFile As String)

  ''' <summary>
  ''' Errors come back through ByRef strings. PublishStrategyFinished also takes the client's error
  ''' text in and hands the server's errors back.
  ''' </summary>
  Function PublishStrategyStarted(ByVal sStrategy As String, ByRef sErrors As String) As Boolean
  Function PublishStrategyFinished(ByVal sStrategy As String, ByVal sClientErrors As String, ByRef sServerErrors As String) As Boolean
End Interface
