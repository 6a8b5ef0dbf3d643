' Adds IOTSignalsEx on top of CSignalsBase by routing each interface member through a private
' explicit implementation to the matching overridable member. Calls made through an IOTSignalsEx
' reference therefore reach whatever the derived class overrides. Derived classes must also expose
' the last signal, a signal count, and five arrays of plot values, record numbers, pattern info,
' signals and zones.
Option Explicit On

Public MustInherit Class CSignalsExBase
    Inherits CSignalsBase
    Implements IOTSignalsEx

    ''' <summary>
    ''' Private, so it is reachable only through an IOTSignalsEx reference; it forwards to the
    ''' two-argument AddSignal overload.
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
    ''' This binding lets the same GetNextTradeEx override serve IOTSignalsEx too, but it calls it
    ''' directly and so has none of the exception filtering that GetNextTrade adds.
    ''' </summary>
    Private Function IOTSignalsEx_GetNextTradeEx(ByVal nStartRec As Integer, ByRef nEntryRec As Integer, ByRef nExitRec As Integer, ByRef nNextEntryRec As Integer, ByRef nLastExitRec As Integer, ByRef fEntryValue As Single, ByRef bLong As Boolean) As Boolean Implements IOTSignalsEx.GetNextTradeEx

        IOTSignalsEx_GetNextTradeEx = GetNextTradeEx(nStartRec, nEntryRec, nExitRec, nNextEntryRec, nLastExitRec, fEntryValue, bLong)

    End Function

    Public MustOverride ReadOnly Property LastSignal() As enuSignals Implements IOTSignalsEx.LastSignal

    Public MustOverride ReadOnly Property NumberOfSignals() As Integer Implements IOTSignalsEx.NumberOfSignals

    ''' <summary>
    ''' None of these five arrays is bound to IOTSignalsEx here, so they are visible only through
    ''' the class type.
    ''' </summary>
    Public MustOverride ReadOnly Property ArrPlotAtValues() As Single()

    Public MustOverride ReadOnly Property ArrRecordNumbers() As Integer()

    Public MustOverride ReadOnly Property ArrPatternInfo() As TypePatternSystemInfo()

    Public MustOverride ReadOnly Property ArrSignals() As enuSignals()

    Public MustOverride ReadOnly Property ArrZone() As enuPCDChartZone()

    Private Sub IOTSignalsEx_Reset() Implements IOTSignalsEx.Reset
        Reset()
    End Sub

End Class
