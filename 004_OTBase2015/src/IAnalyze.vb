' Gives read-only analysis results for one symbol, looked up by strategy, periodicity and
' compression. Setup and dynamic trend data come back as strings, and each has a writable dirty
' flag keyed the same way.
Imports System.Runtime.InteropServices

<Guid("D00233E2-4A6D-4A22-AFDE-0FCAFAEE59F7")> _
Public Interface IAnalyze
	ReadOnly Property Symbol() As String
	ReadOnly Property Country() As String
	ReadOnly Property Exchange() As String
	ReadOnly Property SymbolType() As enuSymbolType
	ReadOnly Property BacktestOutOfDate() As Boolean
    Default ReadOnly Property SetupData(ByVal sStrategy As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As String
    Property DirtySetup(ByVal sStrategy As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean

	ReadOnly Property DynamicTrendData(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As String
	Property DirtyDynamicTrend(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean

    ''' <summary>
    ''' Returns many values at once through ByRef parameters: current and previous-bar signals in
    ''' masked and unmasked form, their Adv values, bars in trade, the strategy name and the
    ''' enuSignals forms.
    ''' </summary>
    Sub GetSignalInfo(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bDSS As Boolean, ByRef lSignalCurrent As Integer, ByRef nCurrentAdv As Short, ByRef lBarsInTrade As Integer, ByRef lSignalPreviousBar As Integer, ByRef nPreviousAdv As Short, ByRef nSignalCurrentUnMasked As Integer, ByRef nSignalPreviousUnMasked As Integer, ByRef sStrategy As String, ByRef nEnumSignalCurrent As enuSignals, ByRef nEnumSignalpreviousBar As enuSignals)
    ''' <summary>
    ''' Fills a caller's TypePatternInfo array ByRef.
    ''' </summary>
    Sub GetPatternInfo(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef oPatternInfo() As TypePatternInfo)
    Function CurrentSignal(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
End Interface
