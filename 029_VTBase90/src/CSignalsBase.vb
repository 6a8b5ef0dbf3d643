' Defines two abstract bases for recording signals by record number and walking them as trades.
' CSignalsBase declares the signal-adding, plotting, trade-scanning and reset members bound to
' IOTSignals, and routes GetNextTrade to GetNextTradeEx. CSignalsExBase adds array views of the
' stored signals and privately forwards the IOTSignalsEx AddSignal, AddSignalToPlot,
' GetNextTradeEx and Reset members to the matching overridable ones, so a subclass writes each
' behaviour once for both interfaces.
#Region "CSignals Classes"

Public MustInherit Class CSignalsBase
    Implements IOTSignals

    ''' <summary>
    ''' Value type of the AcceptableSignals property, choosing long, short or both directions.
    ''' </summary>
    <System.Runtime.InteropServices.Guid("9E0A1D1C-D4B7-460D-A749-8F58E71BF4B2")> _
    Public Enum enumAcceptableSignals
        enuLongs = 0
        enuShorts = 1
        enuBoth = 2
    End Enum

    ''' <summary>
    ''' Only this two-argument overload is bound to IOTSignals; the overloads taking a value or
    ''' positions are reachable only through a class reference.
    ''' </summary>
    Public MustOverride Sub AddSignal(ByVal nSignal As enuSignals, ByVal nRec As Integer) Implements IOTSignals.AddSignal
    Public MustOverride Sub AddSignal(ByVal nSignal As enuSignals, ByVal nRec As Integer, ByVal aoPositions() As CPositionInfo)

    Public MustOverride Sub AddSignal(ByVal nSignal As enuSignals, ByVal fValue As Single, ByVal nRec As Integer)
    Public MustOverride Sub AddSignal(ByVal nSignal As enuSignals, ByVal fValue As Single, ByVal nRec As Integer, ByVal aoPositions() As CPositionInfo)

    Public MustOverride Sub AddSignalToPlot(ByVal nSignal As enuSignals, ByVal nRec As Integer, ByVal fPlotAtValue As Single, ByVal nZone As enuPCDChartZone)
    ''' <summary>
    ''' Hands back its results through the ByRef arguments; GetNextTrade and the IOTSignalsEx entry
    ''' both end up here.
    ''' </summary>
    Public MustOverride Function GetNextTradeEx(ByVal nStartRec As Integer, ByRef nEntryRec As Integer, ByRef nExitRec As Integer, ByRef nNextEntryRec As Integer, ByRef nLastExitRec As Integer, ByRef fEntryValue As Single, ByRef bLong As Boolean) As Boolean
    ''' <summary>
    ''' The default ignores aoPositions and leaves it untouched, so position details come back only
    ''' if a subclass overrides this.
    ''' </summary>
    Public Overridable Function GetNextTrade(ByVal nStartRec As Integer, ByRef nEntryRec As Integer, ByRef nExitRec As Integer, ByRef nNextEntryRec As Integer, ByRef nLastExitRec As Integer, ByRef fEntryValue As Single, ByRef bLong As Boolean, ByRef aoPositions() As CPositionInfo) As Boolean
        Return GetNextTradeEx(nStartRec, nEntryRec, nExitRec, nNextEntryRec, nLastExitRec, fEntryValue, bLong)
    End Function

    Public MustOverride Sub Reset() Implements IOTSignals.Reset
    Public MustOverride Property AcceptableSignals() As CSignalsBase.enumAcceptableSignals Implements IOTSignals.AcceptableSignals
End Class

Public MustInherit Class CSignalsExBase
    Inherits CSignalsBase
    Implements IOTSignalsEx

    ''' <summary>
    ''' Private explicit mapping, reachable only through an IOTSignalsEx reference, that lands on
    ''' the subclass's two-argument AddSignal.
    ''' </summary>
    Private Sub IOTSignalsEx_AddSignal(ByVal nSignal As enuSignals, ByVal nRec As Integer) Implements IOTSignalsEx.AddSignal
        AddSignal(nSignal, nRec)
    End Sub
    Private Sub IOTSignalsEx_AddSignalToPlot(ByVal nSignal As enuSignals, ByVal nRec As Integer, ByVal fPlotAtValue As Single, ByVal nZone As enuPCDChartZone) Implements IOTSignalsEx.AddSignalToPlot
        AddSignalToPlot(nSignal, nRec, fPlotAtValue, nZone)
    End Sub
    Private Function IOTSignalsEx_GetNextTradeEx(ByVal nStartRec As Integer, ByRef nEntryRec As Integer, ByRef nExitRec As Integer, ByRef nNextEntryRec As Integer, ByRef nLastExitRec As Integer, ByRef fEntryValue As Single, ByRef bLong As Boolean) As Boolean Implements IOTSignalsEx.GetNextTradeEx
        Return GetNextTradeEx(nStartRec, nEntryRec, nExitRec, nNextEntryRec, nLastExitRec, fEntryValue, bLong)
    End Function

    Public MustOverride ReadOnly Property NumberOfSignals() As Integer Implements IOTSignalsEx.NumberOfSignals
    Public MustOverride ReadOnly Property ArrPlotAtValues() As Single() Implements IOTSignalsEx.ArrPlotAtValues
    Public MustOverride ReadOnly Property ArrRecordNumbers() As Integer() Implements IOTSignalsEx.ArrRecordNumbers
    Public MustOverride ReadOnly Property ArrSignals() As enuSignals() Implements IOTSignalsEx.ArrSignals
    Public MustOverride ReadOnly Property ArrZone() As enuPCDChartZone() Implements IOTSignalsEx.ArrZone
    Public MustOverride ReadOnly Property LastSignal() As enuSignals Implements IOTSignalsEx.LastSignal
    ''' <summary>
    ''' Needed because the inherited Reset is bound only to IOTSignals; this sends
    ''' IOTSignalsEx.Reset to the same override.
    ''' </summary>
    Private Sub IOTSignalsEx_Reset() Implements IOTSignalsEx.Reset
        Reset()
    End Sub
End Class

#End Region
