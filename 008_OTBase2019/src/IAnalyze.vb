' Exposes per-symbol analysis results: dynamic-trend data, strategy setup data, signal and pattern
' details, and dirty flags marking cached results as stale. All of these are keyed by periodicity
' and compression. RunAnalysis and RunAnalysisAsNeeded produce the results. GetDataObject and
' ReleaseDataObject acquire and release the symbol's data object.
Option Explicit On

Imports System.Runtime.InteropServices


<Guid("5DBA546F-B28F-4BE9-A352-7B2721324AD2")>
Public Interface IAnalyze

    ''' <summary>
    ''' The dirty flags and data strings are parameterized properties, so each periodicity and
    ''' compression pair has its own entry, and setups are further keyed by strategy.
    ''' </summary>
    Property DirtyDynamicTrend(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean
    ReadOnly Property DynamicTrendData(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As String

    ReadOnly Property BacktestOutOfDate() As Boolean

    Property DirtySetup(ByVal sStrategy As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean
    Default ReadOnly Property SetupData(ByVal sStrategy As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As String

    ''' <summary>
    ''' Every argument after the first five is returned ByRef. They cover the current and
    ''' previous-bar signals, advances, bars in trade, the UnMasked signal values, the strategy name
    ''' and enum forms of both signals.
    ''' </summary>
    Sub GetSignalInfo(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bDSS As Boolean, ByVal bHistorical As Boolean, ByVal dHistoricalDate As Date, ByRef lSignalCurrent As Integer, ByRef nCurrentAdv As Short, ByRef lBarsInTrade As Integer, ByRef lSignalPreviousBar As Integer, ByRef nPreviousAdv As Short, ByRef nSignalCurrentUnMasked As Integer, ByRef nSignalPreviousUnMasked As Integer, ByRef sStrategy As String, ByRef nEnumSignalCurrent As enuSignals, ByRef nEnumSignalpreviousBar As enuSignals)
    Sub GetPatternInfo(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef oPatternInfo() As TypePatternInfo)
    Function CurrentSignal(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer

    ReadOnly Property SignalsPC(ByVal sStrategy As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSVotingSignals

    Sub GetDataObject()
    Function ReleaseDataObject() As Boolean

    Sub RunAnalysis(ByVal bForce As Boolean, ByVal bForceOptimize As Boolean, ByVal nTrainingPass As enuNeuralNetworkPass, ByVal bCalcGroupStats As Boolean)

    Sub RunAnalysisAsNeeded(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)


    ReadOnly Property Symbol() As String
    ReadOnly Property Country() As String
    ReadOnly Property Exchange() As String
    ReadOnly Property SymbolType() As enuSymbolType
End Interface
