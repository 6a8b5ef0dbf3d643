''' <summary>
''' Abstract base for signal collections implementing IOTSignals. Subclasses supply adding signals,
''' adding plot markers, finding trades, resetting and choosing AcceptableSignals. The one concrete
''' member sends the interface's position-aware GetNextTrade to GetNextTradeEx and drops the
''' positions argument, so a subclass writes trade lookup once.
''' </summary>
Public MustInherit Class CSignalsBase
    Implements IOTSignals
    Protected Sub New()

    End Sub

    Public MustOverride Sub AddSignal(nSignal As enuSignals, nRec As Integer) Implements IOTSignals.AddSignal

    Public MustOverride Sub AddSignal(nSignal As enuSignals, nRec As Integer, aoPositions() As CPositionInfo) Implements IOTSignals.AddSignal

    Public MustOverride Sub AddSignal(nSignal As enuSignals, fValue As Single, nRec As Integer) Implements IOTSignals.AddSignal

    Public MustOverride Sub AddSignal(nSignal As enuSignals, fValue As Single, nRec As Integer, aoPositions() As CPositionInfo) Implements IOTSignals.AddSignal

    Public MustOverride Sub AddSignalToPlot(nSignal As enuSignals, nRec As Integer, fPlotAtValue As Single, nZone As enuPCDChartZone) Implements IOTSignals.AddSignalToPlot

    ''' <summary>
    ''' aoPositions is never read or assigned here, so the caller gets it back unchanged; a subclass
    ''' that must fill positions has to override this method.
    ''' </summary>
    Public Overridable Function GetNextTrade(nStartRec As Integer, ByRef nEntryRec As Integer, ByRef nExitRec As Integer, ByRef nNextEntryRec As Integer, ByRef nLastExitRec As Integer, ByRef fEntryValue As Single, ByRef bLong As Boolean, ByRef aoPositions() As CPositionInfo) As Boolean Implements IOTSignals.GetNextTrade
        Return GetNextTradeEx(nStartRec, nEntryRec, nExitRec, nNextEntryRec, nLastExitRec, fEntryValue, bLong)
    End Function

    ''' <summary>
    ''' This method also implements the IOTSignals.GetNextTrade overload that has no positions
    ''' argument, and the ByRef parameters return the trade it finds.
    ''' </summary>
    Public MustOverride Function GetNextTradeEx(nStartRec As Integer, ByRef nEntryRec As Integer, ByRef nExitRec As Integer, ByRef nNextEntryRec As Integer, ByRef nLastExitRec As Integer, ByRef fEntryValue As Single, ByRef bLong As Boolean) As Boolean Implements IOTSignals.GetNextTrade

    Public MustOverride Sub Reset() Implements IOTSignals.Reset

    <System.Runtime.InteropServices.Guid("718D2E65-0C1F-4E5C-817A-3FC26FF914B2")> _
    Public Enum enumAcceptableSignals
        enuLongs
        enuShorts
        enuBoth
    End Enum
    ''' <summary>
    ''' Set to longs only, shorts only or both, using the nested enum.
    ''' </summary>
    Public MustOverride Property AcceptableSignals() As enumAcceptableSignals
End Class
