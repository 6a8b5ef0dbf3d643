' Gives read access to analysis results for one symbol. Each result is keyed by strategy,
' periodicity and compression. Dirty flags are kept separately for every setup combination and
' every dynamic-trend combination. Detailed results come back through ByRef parameters rather than
' return values.
Imports System.Runtime.InteropServices

<Guid("C74ABD82-7F26-44F3-BA19-F08F32E7A7B8")>
Public Interface IAnalyze
    ReadOnly Property Symbol() As String
    ReadOnly Property Country() As String
    ReadOnly Property Exchange() As String
    ReadOnly Property SymbolType() As enuSymbolType
    ReadOnly Property BacktestOutOfDate() As Boolean
    ''' <summary>
    ''' Parameterised property, so each strategy/periodicity/compression combination carries its own
    ''' flag.
    ''' </summary>
    Property DirtySetup(ByVal sStrategy As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean
    Property DirtyDynamicTrend(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean
    ''' <summary>
    ''' Declared Default, so oAnalyze(sStrategy, nPeriodicity, nCompression) returns the setup
    ''' string directly.
    ''' </summary>
    Default ReadOnly Property SetupData(ByVal sStrategy As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As String
    ReadOnly Property DynamicTrendData(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As String
    ''' <summary>
    ''' Everything is returned through ByRef: current and previous-bar signals as raw, unmasked and
    ''' enuSignals values, their advance counts, bars in trade and the strategy used. bHistorical
    ''' with dHistoricalDate requests values for that date.
    ''' </summary>
    Sub GetSignalInfo(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bDSS As Boolean, ByVal bHistorical As Boolean, ByVal dHistoricalDate As DateTime, ByRef lSignalCurrent As Integer, ByRef nCurrentAdv As Short, ByRef lBarsInTrade As Integer, ByRef lSignalPreviousBar As Integer, ByRef nPreviousAdv As Short, ByRef nSignalCurrentUnMasked As Integer, ByRef nSignalPreviousUnMasked As Integer, ByRef sStrategy As String, ByRef nEnumSignalCurrent As enuSignals, ByRef nEnumSignalpreviousBar As enuSignals)
    ''' <summary>
    ''' Fills a caller's array of TypePatternInfo through ByRef, so the array may be replaced.
    ''' </summary>
    Sub GetPatternInfo(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef oPatternInfo() As TypePatternInfo)
    Function CurrentSignal(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer

End Interface
