''' <summary>
''' Extends CSignalsBase so that the same object also implements IOTSignalsEx. The extended
''' interface's add, plot, trade-lookup and reset members are private explicit implementations. Each
''' one forwards to the matching inherited abstract member, so one subclass override serves both
''' interfaces. The signal count, the signal, record, plot-value and zone arrays, and the last
''' signal stay abstract for subclasses.
''' </summary>
Public MustInherit Class CSignalsExBase
    Inherits CSignalsBase
    Implements IOTSignalsEx

    Protected Sub New()

    End Sub

    Private Sub IOTSignalsEx_AddSignal(nSignal As enuSignals, nRec As Integer) Implements IOTSignalsEx.AddSignal
        AddSignal(nSignal, nRec)
    End Sub

    Private Sub IOTSignalsEx_AddSignalToPlot(nSignal As enuSignals, nRec As Integer, fPlotAtValue As Single, nZone As enuPCDChartZone) Implements IOTSignalsEx.AddSignalToPlot
        AddSignalToPlot(nSignal, nRec, fPlotAtValue, nZone)
    End Sub

    ''' <summary>
    ''' Calls GetNextTradeEx directly instead of the position-aware GetNextTrade, so IOTSignalsEx
    ''' callers reach the subclass override without a positions argument.
    ''' </summary>
    Private Function IOTSignalsEx_GetNextTradeEx(nStartRec As Integer, ByRef nEntryRec As Integer, ByRef nExitRec As Integer, ByRef nNextEntryRec As Integer, ByRef nLastExitRec As Integer, ByRef fEntryValue As Single, ByRef bLong As Boolean) As Boolean Implements IOTSignalsEx.GetNextTradeEx
        Return GetNextTradeEx(nStartRec, nEntryRec, nExitRec, nNextEntryRec, nLastExitRec, fEntryValue, bLong)

    End Function

    Public MustOverride ReadOnly Property NumberOfSignals() As Integer Implements IOTSignalsEx.NumberOfSignals

    Public MustOverride ReadOnly Property ArrPlotAtValues() As Single() Implements IOTSignalsEx.ArrPlotAtValues

    Public MustOverride ReadOnly Property ArrRecordNumbers() As Integer() Implements IOTSignalsEx.ArrRecordNumbers

    Public MustOverride ReadOnly Property ArrSignals() As enuSignals() Implements IOTSignalsEx.ArrSignals

    Public MustOverride ReadOnly Property ArrZone() As enuPCDChartZone() Implements IOTSignalsEx.ArrZone

    ''' <summary>
    ''' Forwards to the subclass's Reset, so resetting through either interface runs the same
    ''' override.
    ''' </summary>
    Private Sub IOTSignalsEx_Reset() Implements IOTSignalsEx.Reset
        Reset()
    End Sub

    Public MustOverride ReadOnly Property LastSignal() As enuSignals Implements IOTSignalsEx.LastSignal

End Class
