'	Interface used to drive the application during walk-forward runs.
<System.Runtime.InteropServices.Guid("CF8E7E06-6588-4AF8-B90E-D5AE0594136F")> _
Public Interface IOTWalkForward

   ''' <summary>
   ''' Get the status of the application.
   ''' </summary>
   Sub OTStatus(ByRef bInitialized As Boolean, ByRef bExisting As Boolean)

   ''' <summary>
   ''' Close the application.
   ''' </summary>
   Sub CloseOT(ByVal nMethod As enumShutdownMethod)

   ''' <summary>
   ''' Get the application path.
   ''' </summary>
   Function OTPath() As String

   ''' <summary>
   ''' Process pending commands.
   ''' </summary>
   Sub ProcessCommands()

   ''' <summary>
   ''' Change the mode.
   ''' </summary>
   Sub ChangeMode(ByVal nMode As enuMode)

   ''' <summary>
   ''' Close the current profile.
   ''' </summary>
   Sub CloseProfile()

   ''' <summary>
   ''' Open a profile.
   ''' </summary>
   Function OpenProfile(ByVal sProfileName As String) As Boolean

   ''' <summary>
   ''' Close the open profile window.
   ''' </summary>
   Sub CloseOpenProfileWindow()

   ''' <summary>
   ''' Get the profile name.
   ''' </summary>
   ReadOnly Property ProfileName() As String

   ''' <summary>
   ''' Get the data provider of a symbol.
   ''' </summary>
   Function GetDP(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As IOTDP

   ''' <summary>
   ''' Get the data provider of a symbol for a periodicity and compression.
   ''' </summary>
   Function GetDPEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As IOTDP

   ''' <summary>
   ''' Close all charts.
   ''' </summary>
   Sub CloseAllCharts()

   ''' <summary>
   ''' Run the to-do list.
   ''' </summary>
   Sub RunToDo(ByVal bUpdateCOT As Boolean, ByVal bUpdatePortfolio As Boolean, ByVal bConfirmOrders As Boolean, ByVal bDownloadData As Boolean, ByVal bRunLists As Boolean, ByVal bRecalcAllOmniScanLists As Boolean, ByVal bAnalyze As Boolean, ByVal bForceALL As Boolean, ByVal bAnalyzeCurrentListOnly As Boolean, ByVal bTrain As Boolean, ByVal bIncludeGroupComponents As Boolean, ByVal bRunPortfolioSimulation As Boolean, ByVal bWaitForCompletion As Boolean)

   ''' <summary>
   ''' Run the to-do list with the default settings.
   ''' </summary>
   Sub RunToDoDefault(ByVal bWaitForCompletion As Boolean)

   ''' <summary>
   ''' Get the profile database path.
   ''' </summary>
   ReadOnly Property ProfileDBPath() As String

   ''' <summary>
   ''' Get whether the back test period is floating.
   ''' </summary>
   ReadOnly Property FloatingBackTestPeriod() As Boolean

   ''' <summary>
   ''' Get whether data is limited to the back test period.
   ''' </summary>
   ReadOnly Property LimitDataToFTBTPeriod() As Boolean

   ''' <summary>
   ''' Free the data reference.
   ''' </summary>
   Sub FreeDataReference()

   ''' <summary>
   ''' Reopen the profile.
   ''' </summary>
   Sub ReOpenProfile()

   ''' <summary>
   ''' Get the data provider manager.
   ''' </summary>
   Function GetDPMgr() As IOTDPMgr

   ''' <summary>
   ''' Get a field value for a symbol.
   ''' </summary>
   Function GetFLField(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sStrategy As String, ByVal sField As String, ByVal bSymbols32 As Boolean) As Object

   ''' <summary>
   ''' Reload all data.
   ''' </summary>
   Sub ReloadAllData()

   ''' <summary>
   ''' Set the real mode.
   ''' </summary>
   Sub SetModeReal()

   ''' <summary>
   ''' Set the lab mode.
   ''' </summary>
   Sub SetModeLab(ByVal dMarketdate As Date, ByVal dStartBal As Double)

   ''' <summary>
   ''' Advance one bar.
   ''' </summary>
   Function AdvanceBar() As Date

   ''' <summary>
   ''' Dump the trades of a strategy.
   ''' </summary>
   Sub DumpTrades(ByVal sStrategy As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dStartDate As Date, ByVal dEndDate As Date, ByVal sFile As String)

End Interface
