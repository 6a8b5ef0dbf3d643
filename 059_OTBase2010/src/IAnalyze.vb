' Exposes analysis results for one symbol, keyed by strategy, periodicity and compression: setup
' text, dirty flags, signal and pattern details, and the current signal. GetSignalInfo returns
' values through ByRef arguments, covering the current bar and the previous bar in both masked and
' unmasked forms.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("B6A5D9A3-C10F-4A76-A027-16F170766092")> _
Public Interface IAnalyze

    ReadOnly Property Symbol() As String
    ReadOnly Property Country() As String
    ReadOnly Property Exchange() As String
    ReadOnly Property SymbolType() As enuSymbolType
    Default ReadOnly Property SetupData(ByVal sStrategy As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As String

    ReadOnly Property BacktestOutOfDate() As Boolean
    ''' <summary>
    ''' DirtySetup is a settable parameterized property, so the flag can be set separately for each
    ''' strategy and timeframe.
    ''' </summary>
    Property DirtySetup(ByVal sStrategy As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean


    Sub GetSignalInfo(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef lSignalCurrent As Integer, ByRef nCurrentAdv As Short, ByRef lSignalPreviousBar As Integer, ByRef nPreviousAdv As Short, ByRef nSignalCurrentUnMasked As Integer, ByRef nSignalPreviousUnMasked As Integer, ByRef sStrategy As String)

    Sub GetPatternInfo(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef oPatternInfo() As TypePatternInfo)
    Function CurrentSignal(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
End Interface
