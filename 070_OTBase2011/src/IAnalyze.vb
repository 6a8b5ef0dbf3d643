' Declares the read side of one symbol's analysis: its four symbol keys, whether backtests are out
' of date, setup text and a settable dirty flag per strategy and timeframe, and signal and pattern
' details for a given periodicity and compression.
Option Strict Off
Option Explicit On 

<System.Runtime.InteropServices.Guid("44693ABD-93E4-44B4-937F-DBCF6F415B98")> _
Public Interface IAnalyze

#Region " Properties "

    ReadOnly Property Symbol() As String

    ReadOnly Property Country() As String

    ReadOnly Property Exchange() As String

    ReadOnly Property SymbolType() As enuSymbolType

    ReadOnly Property BacktestOutOfDate() As Boolean

    ReadOnly Property SetupData(ByVal sStrategy As String, _
     ByVal nPeriodicity As enuPeriodicity, _
     ByVal nCompression As Short) As String

    Property DirtySetup(ByVal sStrategy As String, _
     ByVal nPeriodicity As enuPeriodicity, _
     ByVal nCompression As Short) As Boolean

#End Region 'Properties

#Region " Methods "

    ''' <summary>
    ''' Every argument after nCompression is ByRef, including sStrategy, so the callee can write
    ''' each one back; signal values come as Integer and advance values as Short.
    ''' </summary>
    Sub GetSignalInfo(ByVal nPeriodicity As enuPeriodicity, _
     ByVal nCompression As Short, _
     ByRef lSignalCurrent As Integer, _
     ByRef nCurrentAdv As Short, _
     ByRef lBarsInTrade As Integer, _
     ByRef lSignalPreviousBar As Integer, _
     ByRef nPreviousAdv As Short, _
     ByRef nSignalCurrentUnMasked As Integer, _
     ByRef nSignalPreviousUnMasked As Integer, _
     ByRef sStrategy As String)

    Sub GetPatternInfo(ByVal nPeriodicity As enuPeriodicity, _
     ByVal nCompression As Short, _
     ByRef oPatternInfo() As TypePatternInfo)

    Function CurrentSignal(ByVal nPeriodicity As enuPeriodicity, _
     ByVal nCompression As Short) As Integer

#End Region 'Methods

End Interface
