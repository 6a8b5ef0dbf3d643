' Declares read access to analysis results for one symbol. Setup text and dynamic-trend text are
' keyed by strategy, periodicity and compression, and each has a matching dirty flag. Signal and
' pattern lookups hand their results back through ByRef parameters, while CurrentSignal returns
' its value directly.
Imports System.Runtime.InteropServices

' Could be more registry aware regarding the timestamp. If we
' don't write the timestamp this information is not available
' except via the regular files.

<GuidAttribute("D5085B38-C711-45CE-B4AE-6B0B319A0B48")> _
Public Interface IAnalyze

	ReadOnly Property Symbol() As String
   ReadOnly Property Country() As String
   ReadOnly Property Exchange() As String
	ReadOnly Property SymbolType() As enuSymbolType
	ReadOnly Property BacktestOutOfDate() As Boolean
	Property DirtySetup(ByVal sStrategy As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean
   ReadOnly Property DynamicTrendData(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As String
   Property DirtyDynamicTrend(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean
   ''' <summary>
   ''' Being Default, SetupData can be read with indexer syntax, as in oAnalyze(sStrategy,
   ''' nPeriodicity, nCompression).
   ''' </summary>
   Default ReadOnly Property SetupData(ByVal sStrategy As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As String
   ''' <summary>
   ''' Every parameter after dHistoricalDate is ByRef, so callers must pass variables for the
   ''' implementation to fill in.
   ''' </summary>
   Sub GetSignalInfo(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bDSS As Boolean, ByVal bHistorical As Boolean, ByVal dHistoricalDate As Date, ByRef lSignalCurrent As Integer, ByRef nCurrentAdv As Short, ByRef lBarsInTrade As Integer, ByRef lSignalPreviousBar As Integer, ByRef nPreviousAdv As Short, ByRef nSignalCurrentUnMasked As Integer, ByRef nSignalPreviousUnMasked As Integer, ByRef sStrategy As String, ByRef nEnumSignalCurrent As enuSignals, ByRef nEnumSignalpreviousBar As enuSignals)
   ''' <summary>
   ''' This overload fills an array of pattern records. The next one takes a strength and an
   ''' optional date offset, and fills a single record.
   ''' </summary>
   Function GetPatternInfo(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef oPatternInfo() As TypePatternInfo) As Boolean
   Function GetPatternInfo(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nStrength As enuPatternPower, ByVal bUseOffset As Boolean, ByVal dOffset As Date, ByRef oPatternInfo As TypePatternInfo) As Boolean
   Function CurrentSignal(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer

 End Interface
