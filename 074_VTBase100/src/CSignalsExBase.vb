''' <summary>
''' Exposes the inherited abstract signal members through IOTSignalsEx. Each private implementation
''' forwards to the matching public member, so derived classes implement each operation only once.
''' </summary>
Public MustInherit Class CSignalsExBase
    Inherits CSignalsBase
    Implements IOTSignalsEx

    ' Add a signal into the store at the given record number
    Private Sub IOTSignalsEx_AddSignal(ByVal nSignal As enuSignals, ByVal nRec As Integer) Implements IOTSignalsEx.AddSignal
        ' Resolves to the two-argument AddSignal overload, which derived classes implement.
        AddSignal(nSignal, nRec)
    End Sub

    ' Add a signal into the store at a given record number and a given value for plotting
    Private Sub IOTSignalsEx_AddSignalToPlot(ByVal nSignal As enuSignals, ByVal nRec As Integer, ByVal fPlotAtValue As Single, ByVal nZone As enuPCDChartZone) Implements IOTSignalsEx.AddSignalToPlot
        AddSignalToPlot(nSignal, nRec, fPlotAtValue, nZone)
    End Sub

    Private Function IOTSignalsEx_GetNextTradeEx(ByVal nStartRec As Integer, ByRef nEntryRec As Integer, ByRef nExitRec As Integer, ByRef nNextEntryRec As Integer, ByRef nLastExitRec As Integer, ByRef fEntryValue As Single, ByRef bLong As Boolean) As Boolean Implements IOTSignalsEx.GetNextTradeEx
        Return GetNextTradeEx(nStartRec, nEntryRec, nExitRec, nNextEntryRec, nLastExitRec, fEntryValue, bLong)
    End Function

    ' Reset the signal store
    Private Sub IOTSignalsEx_Reset() Implements IOTSignalsEx.Reset
        Reset()
    End Sub

    Public MustOverride Overloads ReadOnly Property ArrPlotAtValues() As Single()
    Public MustOverride Overloads ReadOnly Property ArrRecordNumbers() As Integer()
    Public MustOverride Overloads ReadOnly Property ArrSignals() As enuSignals()
    Public MustOverride Overloads ReadOnly Property ArrZone() As enuPCDChartZone()

    Public MustOverride ReadOnly Property LastSignal() As enuSignals Implements IOTSignalsEx.LastSignal

    Public MustOverride Overloads ReadOnly Property NumberOfSignals() As Integer
End Class
