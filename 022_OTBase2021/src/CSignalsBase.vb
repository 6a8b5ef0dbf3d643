' Abstract base for a signal collection. Derived classes must supply signal recording, plot
' registration, reset, trade lookup and the accepted-direction setting. GetNextTrade is the one
' concrete member: it calls GetNextTradeEx inside an exception filter, so a native fault that the
' filter accepts is logged with extra detail instead of propagating.
Option Explicit On

Imports System.Runtime.InteropServices

Public MustInherit Class CSignalsBase
    Implements IOTSignals

    ''' <summary>
    ''' The fixed Guid gives the enum a stable identity when it is exposed through COM interop.
    ''' </summary>
    <Guid("C26A51FE-5A28-4AB5-A161-57BC3CB1DAC5")>
    Public Enum enumAcceptableSignals
        enuLongs
        enuShorts
        enuBoth
    End Enum

    ''' <summary>
    ''' These overloads record a signal at a record index, optionally with a Single value and a
    ''' CPositionInfo array; storage is up to the implementer.
    ''' </summary>
    Public MustOverride Sub AddSignal(ByVal nSignal As enuSignals, ByVal nRec As Integer)
    Public MustOverride Sub AddSignal(ByVal nSignal As enuSignals, ByVal nRec As Integer, ByVal aoPositions() As CPositionInfo)
    Public MustOverride Sub AddSignal(ByVal nSignal As enuSignals, ByVal fValue As Single, ByVal nRec As Integer)
    Public MustOverride Sub AddSignal(ByVal nSignal As enuSignals, ByVal fValue As Single, ByVal nRec As Integer, ByVal aoPositions() As CPositionInfo)

    Public MustOverride Sub AddSignalToPlot(ByVal nSignal As enuSignals, ByVal nRec As Integer, ByVal fPlotAtValue As Single, ByVal nZone As enuPCDChartZone)
    Public MustOverride Sub AddSignalToPlot(ByVal nSignal As enuSignals, ByVal nRec As Integer, ByVal tPatternInfo As TypePatternSystemInfo, ByVal fPlotAtValue As Single, ByVal nZone As enuPCDChartZone)

    Public MustOverride Sub Reset() Implements IOTSignals.Reset

    ''' <summary>
    ''' Bound directly to IOTSignals; results come back through the ByRef arguments, and the Boolean
    ''' result is decided by the implementer.
    ''' </summary>
    Public MustOverride Function GetNextTradeEx(ByVal nStartRec As Integer, ByRef nEntryRec As Integer, ByRef nExitRec As Integer, ByRef nNextEntryRec As Integer, ByRef nLastExitRec As Integer, ByRef fEntryValue As Single, ByRef bLong As Boolean) As Boolean Implements IOTSignals.GetNextTradeEx

    Public Overridable Function GetNextTrade(ByVal nStartRec As Integer, ByRef nEntryRec As Integer, ByRef nExitRec As Integer, ByRef nNextEntryRec As Integer, ByRef nLastExitRec As Integer, ByRef fEntryValue As Single, ByRef bLong As Boolean, ByRef aoPositions() As CPositionInfo) As Boolean

        Dim sErrDesc As String = String.Empty

        Try

            ' The return value is assigned only after GetNextTradeEx returns, so a caught
            ' exception leaves the function's default result of False, while the ByRef outputs may
            ' already hold partial values.
            GetNextTrade = GetNextTradeEx(nStartRec, nEntryRec, nExitRec, nNextEntryRec, nLastExitRec, fEntryValue, bLong)


        Catch exc As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sErrDesc)

            ' The When filter runs before the stack unwinds, so it can read the native exception
            ' pointers into sErrDesc; if it returns False the exception propagates uncaught,
            ' otherwise that text is appended to the managed stack trace.
            Call modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sErrDesc, False)

        End Try

    End Function

    Public MustOverride Property AcceptableSignals() As enumAcceptableSignals

End Class
