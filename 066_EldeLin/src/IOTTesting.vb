' Declares a test harness contract. It runs tests, builds numbered data sets on a data provider,
' dumps data and collects focus list data. It also creates a standard profile and plots, checks
' bar counts and picks a random focus list symbol through ByRef arguments.
Imports System.Runtime.InteropServices


<Guid("28FD62C5-564E-46DA-8CE7-181198F620F8")> _
Public Interface IOTTesting
  ''' <summary>
  ''' sResults and nFailedTests are filled by reference, separately from the Boolean result.
  ''' </summary>
  Function RunTests(ByRef sResults As String, ByRef nFailedTests As Integer) As Boolean
  Sub CreateDataSet(ByVal nDataSet As Integer, ByVal oDP As IOTDP, ByVal nNumRec As Integer, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bZZ As Boolean)
  Sub DumpData(ByVal oDP As IOTDP, ByVal sSymbol As String)
  Sub GetFocusListData(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef aoDP() As IOTDP, ByRef nNumSymbols As Integer)
  Sub CreateStandardProfile(ByVal sProfileName As String, ByVal bFutures As Boolean, ByVal sImportList As String, ByVal nNumBarsToLoad As Integer)
  Function CheckMinBars(ByVal nNumBars As Integer, ByRef sError As String) As Boolean
  Function CreatePlot(ByVal sPlotName As String, ByVal oDP As IOTDP, ByVal oGraphMgr As IOTGraphManager) As IOTSystemPlotEx
  ReadOnly Property GetDP() As IOTDP
  ReadOnly Property GetGraphManager() As IOTGraphManager
  Property Testing() As Boolean
  Function FLRandomSymbol(ByRef sSymbol As String, ByRef sCountry As String, ByRef sExchange As String, ByRef nType As enuSymbolType) As Boolean
End Interface
