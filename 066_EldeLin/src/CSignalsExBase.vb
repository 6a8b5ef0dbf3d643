' Extends CSignalsBase to also implement IOTSignalsEx, whose members partly repeat those of
' IOTSignals. Private explicit implementations forward each repeated member to the matching public
' member, so a caller reaches the same subclass code through either interface. Subclasses must
' also supply a signal count and six array properties. Those properties expose stored plot values,
' record numbers, pattern info, signal codes and zones.
Option Strict On
Option Explicit On

Partial Public MustInherit Class CSignalsExBase
    Inherits CSignalsBase
    Implements IOTSignalsEx

    Public MustOverride ReadOnly Property NumberOfSignals() As Integer Implements IOTSignalsEx.NumberOfSignals
    Public MustOverride ReadOnly Property ArrPlotAtValues() As Single() Implements IOTSignalsEx.ArrPlotAtValues
    Public MustOverride ReadOnly Property ArrRecordNumbers() As Integer() Implements IOTSignalsEx.ArrRecordNumbers
    Public MustOverride ReadOnly Property ArrPatternInfo() As TypePatternSystemInfo() Implements IOTSignalsEx.ArrPatternInfo
    Public MustOverride ReadOnly Property ArrSignals() As enuSignals() Implements IOTSignalsEx.ArrSignals
    Public MustOverride ReadOnly Property ArrZone() As enuPCDChartZone() Implements IOTSignalsEx.ArrZone

    ''' <summary>
    ''' IOTSignalsEx exposes only the two-argument AddSignal. This calls the MustOverride overload,
    ''' so the subclass's implementation runs.
    ''' </summary>
    Private Sub IOTSignalsEx_AddSignal(ByVal nSignal As enuSignals, ByVal nRec As Integer) Implements IOTSignalsEx.AddSignal
        AddSignal(nSignal, nRec)
    End Sub

    Private Sub IOTSignalsEx_AddSignalToPlot(ByVal nSignal As enuSignals, ByVal nRec As Integer, ByVal fPlotAtValue As Single, ByVal nZone As enuPCDChartZone) Implements IOTSignalsEx.AddSignalToPlot
        AddSignalToPlot(nSignal, nRec, fPlotAtValue, nZone)
    End Sub

    Private Sub IOTSignalsEx_AddSignalToPlot(ByVal nSignal As enuSignals, ByVal nRec As Integer, ByVal tPatternInfo As TypePatternSystemInfo, ByVal fPlotAtValue As Single, ByVal nZone As enuPCDChartZone) Implements IOTSignalsEx.AddSignalToPlot
        AddSignalToPlot(nSignal, nRec, tPatternInfo, fPlotAtValue, nZone)
    End Sub

    ''' <summary>
    ''' This goes straight to GetNextTradeEx and skips GetNextTrade's filter and LogError handling,
    ''' so exceptions reach IOTSignalsEx callers unlogged.
    ''' </summary>
    Private Function IOTSignalsEx_GetNextTradeEx(ByVal nStartRec As Integer, ByRef nEntryRec As Integer, ByRef nExitRec As Integer, ByRef nNextEntryRec As Integer, ByRef nLastExitRec As Integer, ByRef fEntryValue As Single, ByRef bLong As Boolean) As Boolean Implements IOTSignalsEx.GetNextTradeEx
        IOTSignalsEx_GetNextTradeEx = GetNextTradeEx(nStartRec, nEntryRec, nExitRec, nNextEntryRec, nLastExitRec, fEntryValue, bLong)
    End Function

    ''' <summary>
    ''' Forwards to the class's LastSignal member so IOTSignalsEx callers see the same value.
    ''' </summary>
    Private ReadOnly Property IOTSignalsEx_LastSignal() As enuSignals Implements IOTSignalsEx.LastSignal
        Get
            Return LastSignal
        End Get
    End Property

    ''' <summary>
    ''' Calls the same MustOverride Reset that IOTSignals callers reach, so both interfaces clear
    ''' the same state.
    ''' </summary>
    Private Sub IOTSignalsEx_Reset() Implements IOTSignalsEx.Reset
        Reset()
    End Sub

End Class
