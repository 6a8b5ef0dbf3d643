''' <summary>
''' Abstract signal store whose IOTSignalsEx members are split in two: the four interface methods
''' are private forwarders, reachable only through an IOTSignalsEx reference, that pass their
''' arguments unchanged to the same-named unqualified methods, while the signal count, last signal
''' and per-signal arrays are left for subclasses to provide.
''' </summary>
Public MustInherit Class CSignalsExBase : Inherits CSignalsBase : Implements IOTSignalsEx
#Region "IOTSignalsEx"

    Private Sub IOTSignalsEx_AddSignal(ByVal nSignal As enuSignals, ByVal nRec As Integer) Implements IOTSignalsEx.AddSignal
        AddSignal(nSignal, nRec)
    End Sub
    Private Sub IOTSignalsEx_AddSignalToPlot(ByVal nSignal As enuSignals, ByVal nRec As Integer, ByVal fPlotAtValue As Single, ByVal nZone As enuPCDChartZone) Implements IOTSignalsEx.AddSignalToPlot
        AddSignalToPlot(nSignal, nRec, fPlotAtValue, nZone)
    End Sub
    ''' <summary>
    ''' The ByRef outputs pass straight through, so whatever the inner GetNextTradeEx writes to the
    ''' entry and exit records, entry value and direction reaches the interface caller, along with
    ''' its Boolean result.
    ''' </summary>
    Private Function IOTSignalsEx_GetNextTradeEx(ByVal nStartRec As Integer, ByRef nEntryRec As Integer, ByRef nExitRec As Integer, ByRef nNextEntryRec As Integer, ByRef nLastExitRec As Integer, ByRef fEntryValue As Single, ByRef bLong As Boolean) As Boolean Implements IOTSignalsEx.GetNextTradeEx
        Return GetNextTradeEx(nStartRec, nEntryRec, nExitRec, nNextEntryRec, nLastExitRec, fEntryValue, bLong)
    End Function

    Public MustOverride ReadOnly Property LastSignal() As enuSignals Implements IOTSignalsEx.LastSignal
    Private Sub IOTSignalsEx_Reset() Implements IOTSignalsEx.Reset
        Reset()
    End Sub


    Public MustOverride ReadOnly Property NumberOfSignals() As Integer Implements IOTSignalsEx.NumberOfSignals
    Public MustOverride ReadOnly Property ArrPlotAtValues() As Single() Implements IOTSignalsEx.ArrPlotAtValues
    Public MustOverride ReadOnly Property ArrRecordNumbers() As Integer() Implements IOTSignalsEx.ArrRecordNumbers
    Public MustOverride ReadOnly Property ArrSignals() As enuSignals() Implements IOTSignalsEx.ArrSignals
    Public MustOverride ReadOnly Property ArrZone() As enuPCDChartZone() Implements IOTSignalsEx.ArrZone
#End Region
End Class
