Option Strict Off
Option Explicit On

Public MustInherit Class CSignalsExBase
    Inherits CSignalsBase
    Implements IOTSignalsEx


    ' ======= effectively deprecated ================
    ' allows a CSignalObject to query the number of signals in the
    ' collection (note that no sanity check is performed in CSignalsObject
    ' so as to minimize calculation overhead
    Public MustOverride ReadOnly Property NumberOfSignals() As Integer Implements IOTSignalsEx.NumberOfSignals
    ' return the array of plot values associated with the
    ' plottable entries
    Public MustOverride ReadOnly Property ArrPlotAtValues() As Single()
    Public MustOverride ReadOnly Property ArrRecordNumbers() As Integer()
    Public MustOverride ReadOnly Property ArrSignals() As enuSignals()
    Public MustOverride ReadOnly Property ArrZone() As enuPCDChartZone()

    ' particularly used for reporting purposes to allow the report object to
    ' cycle through all the "reportable" signals
    Public MustOverride ReadOnly Property LastSignal() As enuSignals Implements IOTSignalsEx.LastSignal


    ''' <summary>
    ''' These private interface members forward to the overridable members, so IOTSignalsEx and
    ''' IOTSignals callers reach the same derived implementation.
    ''' </summary>
    Private Sub IOTSignalsEx_Reset() Implements IOTSignalsEx.Reset
        Reset()
    End Sub

    Private Sub IOTSignalsEx_AddSignal(ByVal nSignal As enuSignals, ByVal nRec As Integer) Implements IOTSignalsEx.AddSignal
        ' This resolves to the two-argument overload, the same one IOTSignals.AddSignal reaches.
        AddSignal(nSignal, nRec)
    End Sub

    ' for PCD
    Private Sub IOTSignalsEx_AddSignalToPlot(ByVal nSignal As enuSignals, ByVal nRec As Integer, ByVal fPlotAtValue As Single, ByVal nZone As enuPCDChartZone) Implements IOTSignalsEx.AddSignalToPlot
        AddSignalToPlot(nSignal, nRec, fPlotAtValue, nZone)
    End Sub

    Private Function sgnlRec(ByVal nStartRec As Integer, ByRef nEntryRec As Integer, ByRef nExitRec As Integer, ByRef nNextEntryRec As Integer, ByRef nLastExitRec As Integer, ByRef fEntryValue As Single, ByRef bLong As Boolean) As Boolean Implements IOTSignalsEx.GetNextTradeEx
        ' IOTSignalsEx callers get the derived GetNextTradeEx directly, skipping any GetNextTrade
        ' override and its aoPositions handling.
        Return GetNextTradeEx(nStartRec, nEntryRec, nExitRec, nNextEntryRec, nLastExitRec, fEntryValue, bLong)
    End Function

End Class
