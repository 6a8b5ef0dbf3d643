' Abstract base class that fulfils the IOTSignals contract while leaving signal storage, trade
' search, reset and the long/short filter to subclasses. GetNextTrade is the only member with a
' body; it forwards to the abstract GetNextTradeEx, so one subclass override serves both entry
' points. The class holds no fields.
Option Explicit On

Public MustInherit Class CSignalsBase : Implements IOTSignals
    ''' <summary>
    ''' The fixed Guid gives the enum a stable identity when it is exposed through COM.
    ''' </summary>
    <Runtime.InteropServices.Guid("D6EA6DDE-04B3-4528-8BF1-5A3FA51F1A23")>
    Public Enum enumAcceptableSignals
        ''' <summary>
        ''' The values are set explicitly (0, 1, 2), so an integer 2 always maps to enuBoth.
        ''' </summary>
        enuLongs = 0
        enuShorts = 1
        enuBoth = 2
    End Enum

#Region "IOTSignals"
    ''' <summary>
    ''' Subclasses must implement all four overloads, which differ only in whether a value and a
    ''' positions array are supplied.
    ''' </summary>
    Public MustOverride Sub AddSignal(ByVal nSignal As enuSignals, ByVal nRec As Integer) Implements IOTSignals.AddSignal
    Public MustOverride Sub AddSignal(ByVal nSignal As enuSignals, ByVal nRec As Integer, ByVal aoPositions() As CPositionInfo) Implements IOTSignals.AddSignal
    Public MustOverride Sub AddSignal(ByVal nSignal As enuSignals, ByVal fValue As Single, ByVal nRec As Integer) Implements IOTSignals.AddSignal
    Public MustOverride Sub AddSignal(ByVal nSignal As enuSignals, ByVal fValue As Single, ByVal nRec As Integer, ByVal aoPositions() As CPositionInfo) Implements IOTSignals.AddSignal
    ''' <summary>
    ''' Has no Implements clause, so IOTSignals callers can't reach it. CSignalsExBase exposes it
    ''' through IOTSignalsEx.
    ''' </summary>
    Public MustOverride Sub AddSignalToPlot(ByVal nSignal As enuSignals, ByVal nRec As Integer, ByVal fPlotAtValue As Single, ByVal nZone As enuPCDChartZone)

    Public MustOverride Function GetNextTradeEx(ByVal nStartRec As Integer, ByRef nEntryRec As Integer, ByRef nExitRec As Integer, ByRef nNextEntryRec As Integer, ByRef nLastExitRec As Integer, ByRef fEntryValue As Single, ByRef bLong As Boolean) As Boolean Implements IOTSignals.GetNextTradeEx
    ''' <summary>
    ''' aoPositions is ignored here and stays as passed. Override this to fill positions; otherwise
    ''' it only repeats GetNextTradeEx.
    ''' </summary>
    Public Overridable Function GetNextTrade(ByVal nStartRec As Integer, ByRef nEntryRec As Integer, ByRef nExitRec As Integer, ByRef nNextEntryRec As Integer, ByRef nLastExitRec As Integer, ByRef fEntryValue As Single, ByRef bLong As Boolean, ByRef aoPositions() As CPositionInfo) As Boolean Implements IOTSignals.GetNextTrade
        Return GetNextTradeEx(nStartRec, nEntryRec, nExitRec, nNextEntryRec, nLastExitRec, fEntryValue, bLong)
    End Function


    ''' <summary>
    ''' No fields live here, so what Reset clears is decided entirely by the subclass.
    ''' </summary>
    Public MustOverride Sub Reset() Implements IOTSignals.Reset


    ''' <summary>
    ''' The subclass supplies the storage behind this property, typed by the enum above.
    ''' </summary>
    Public MustOverride Property AcceptableSignals() As enumAcceptableSignals Implements IOTSignals.AcceptableSignals
#End Region

End Class
