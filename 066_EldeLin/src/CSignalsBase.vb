' Abstract base for signal collections that implements IOTSignals and leaves storage, reset and
' trade extraction to subclasses. Both GetNextTrade overloads end in GetNextTradeEx, which fills
' the ByRef entry, exit and direction outputs. The eight-argument form wraps that call in the same
' native-exception filter and LogError handling used elsewhere. The seven-argument form passes
' Nothing for the positions argument.
Option Strict On
Option Explicit On
Public MustInherit Class CSignalsBase
    Implements EldeLin.IOTSignals

    Public MustOverride Property AcceptableSignals() As enumAcceptableSignals Implements EldeLin.IOTSignals.AcceptableSignals

    ''' <summary>
    ''' The fixed Guid gives the enum a stable COM identity, so COM clients can keep using the
    ''' values 0, 1 and 2.
    ''' </summary>
    <Runtime.InteropServices.Guid("A16D0880-2524-4DD2-9453-BCE46A5798A1")> _
        Public Enum enumAcceptableSignals
        enuLongs = 0
        enuShorts = 1
        enuBoth = 2
    End Enum

    ''' <summary>
    ''' aoPositions is accepted to satisfy IOTSignals but is not passed on. If an exception is
    ''' caught and logged before the assignment, the result stays at the Boolean default False, and
    ''' the ByRef outputs keep whatever values they held.
    ''' </summary>
    Public Overloads Overridable Function GetNextTrade(ByVal nStartRec As Integer, ByRef nEntryRec As Integer, ByRef nExitRec As Integer, ByRef nNextEntryRec As Integer, ByRef nLastExitRec As Integer, ByRef fEntryValue As Single, ByRef bLong As Boolean, ByRef aoPositions() As CPositionInfo) As Boolean Implements EldeLin.IOTSignals.GetNextTrade
        Const cProcName As String = "SI1_GetNextTrade"
        Dim sNatErrStack As String = String.Empty

        Try
            GetNextTrade = GetNextTradeEx(nStartRec, nEntryRec, nExitRec, nNextEntryRec, nLastExitRec, fEntryValue, bLong)

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNatErrStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNatErrStack, False)
        End Try
    End Function
    ''' <summary>
    ''' The form the plug-ins call, without the positions list.
    ''' </summary>
    Public Overloads Function GetNextTrade(ByVal nStartRec As Integer, ByRef nEntryRec As Integer, ByRef nExitRec As Integer, ByRef nNextEntryRec As Integer, ByRef nLastExitRec As Integer, ByRef fEntryValue As Single, ByRef bLong As Boolean) As Boolean
        ' Because this overload passes Nothing for positions, any subclass that overrides the
        ' eight-argument form must handle a Nothing aoPositions.
        Return GetNextTrade(nStartRec, nEntryRec, nExitRec, nNextEntryRec, nLastExitRec, fEntryValue, bLong, Nothing)
    End Function
    ''' <summary>
    ''' Subclasses implement the actual trade search here, starting at nStartRec and reporting
    ''' results through the ByRef arguments.
    ''' </summary>
    Public MustOverride Function GetNextTradeEx(ByVal nStartRec As Integer, ByRef nEntryRec As Integer, ByRef nExitRec As Integer, ByRef nNextEntryRec As Integer, ByRef nLastExitRec As Integer, ByRef fEntryValue As Single, ByRef bLong As Boolean) As Boolean Implements EldeLin.IOTSignals.GetNextTradeEx
    Public MustOverride Sub Reset() Implements EldeLin.IOTSignals.Reset
    ''' <summary>
    ''' The four AddSignal overloads differ only in whether a Single value and a positions array
    ''' come with the signal and its record number.
    ''' </summary>
    Public MustOverride Sub AddSignal(ByVal nSignal As EldeLin.enuSignals, ByVal nRec As Integer) Implements EldeLin.IOTSignals.AddSignal
    Public MustOverride Sub AddSignal(ByVal nSignal As EldeLin.enuSignals, ByVal nRec As Integer, ByVal aoPositions() As CPositionInfo) Implements EldeLin.IOTSignals.AddSignal
    Public MustOverride Sub AddSignal(ByVal nSignal As EldeLin.enuSignals, ByVal fValue As Single, ByVal nRec As Integer) Implements EldeLin.IOTSignals.AddSignal
    Public MustOverride Sub AddSignal(ByVal nSignal As EldeLin.enuSignals, ByVal fValue As Single, ByVal nRec As Integer, ByVal aoPositions() As CPositionInfo) Implements EldeLin.IOTSignals.AddSignal
    ''' <summary>
    ''' The plotting overloads add a price level to draw at and a chart zone; the second overload
    ''' also carries pattern information.
    ''' </summary>
    Public MustOverride Sub AddSignalToPlot(ByVal nSignal As enuSignals, ByVal nRec As Integer, ByVal fPlotAtValue As Single, ByVal nZone As enuPCDChartZone) Implements EldeLin.IOTSignals.AddSignalToPlot
    Public MustOverride Sub AddSignalToPlot(ByVal nSignal As enuSignals, ByVal nRec As Integer, ByVal tPatternInfo As TypePatternSystemInfo, ByVal fPlotAtValue As Single, ByVal nZone As enuPCDChartZone) Implements EldeLin.IOTSignals.AddSignalToPlot
End Class
