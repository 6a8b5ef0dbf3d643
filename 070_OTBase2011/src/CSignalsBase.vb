' Defines the abstract contract for a signal collection. Subclasses reset it, add signals tied to
' record numbers (optionally with a value or position info), add plot markers, and walk trades
' from a start record. GetNextTrade, the interface entry point, delegates to GetNextTradeEx, which
' subclasses implement.
Option Strict Off
Option Explicit On

Public MustInherit Class CSignalsBase
    Implements IOTSignals

    Public MustOverride Sub Reset() Implements IOTSignals.Reset
    ' note: Position info added for Step 1, recommendation reporting
    Public MustOverride Sub AddSignal(ByVal nSignal As enuSignals, ByVal nRec As Integer) Implements IOTSignals.AddSignal
    ''' <summary>
    ''' The overloads that take position arrays are not mapped to IOTSignals, so callers reach them
    ''' only through a CSignalsBase reference.
    ''' </summary>
    Public MustOverride Sub AddSignal(ByVal nSignal As enuSignals, ByVal nRec As Integer, ByVal aoPositions() As CPositionInfo)
    Public MustOverride Sub AddSignal(ByVal nSignal As enuSignals, ByVal fValue As Single, ByVal nRec As Integer) Implements IOTSignals.AddSignal
    Public MustOverride Sub AddSignal(ByVal nSignal As enuSignals, ByVal fValue As Single, ByVal nRec As Integer, ByVal aoPositions() As CPositionInfo)
    Public Overridable Function GetNextTrade(ByVal nStartRec As Integer, ByRef nEntryRec As Integer, ByRef nExitRec As Integer, ByRef nNextEntryRec As Integer, ByRef nLastExitRec As Integer, ByRef fEntryValue As Single, ByRef bLong As Boolean, ByRef aoPositions() As CPositionInfo) As Boolean _
        Implements IOTSignals.GetNextTrade

        ' This method does not touch the position array, so the caller gets back the array it
        ' passed in unless a subclass overrides GetNextTrade.
        Return GetNextTradeEx(nStartRec, nEntryRec, nExitRec, nNextEntryRec, nLastExitRec, fEntryValue, bLong)
    End Function
    Public MustOverride Function GetNextTradeEx(ByVal nStartRec As Integer, ByRef nEntryRec As Integer, ByRef nExitRec As Integer, ByRef nNextEntryRec As Integer, ByRef nLastExitRec As Integer, ByRef fEntryValue As Single, ByRef bLong As Boolean) As Boolean

    ' for PCD
    Public MustOverride Sub AddSignalToPlot(ByVal nSignal As enuSignals, ByVal nRec As Integer, ByVal fPlotAtValue As Single, ByVal nZone As enuPCDChartZone)
    ' type of signals to add
    Public MustOverride Property AcceptableSignals() As enumAcceptableSignals Implements IOTSignals.AcceptableSignals

    <System.Runtime.InteropServices.Guid("65368E73-7C69-44BC-8945-7688E7E5F28C")> _
    Public Enum enumAcceptableSignals
        ''' <summary>
        ''' The members take the values 0, 1 and 2 in declaration order.
        ''' </summary>
        enuLongs
        enuShorts
        enuBoth
    End Enum
End Class
