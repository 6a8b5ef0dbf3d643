' Two abstract bases for signal collections. CSignalsBase binds the IOTSignals members to
' MustOverride members, except GetNextTrade, which has a default that forwards to GetNextTradeEx.
' CSignalsExBase adds IOTSignalsEx through private forwarders that call the same overridable
' members. A subclass therefore writes each behaviour once and serves both interfaces. It also
' supplies abstract read-only arrays, a count and a last signal.
Imports System.Runtime.InteropServices

Public MustInherit Class CSignalsBase
    Implements IOTSignals


    Public MustOverride Sub Reset() Implements IOTSignals.Reset

    ''' <summary>
    ''' The four AddSignal overloads all implement IOTSignals.AddSignal. They differ in whether a
    ''' Single value, a CPositionInfo array, or both are passed.
    ''' </summary>
    Public MustOverride Sub AddSignal(ByVal nSignal As enuSignals, ByVal nRec As Integer) Implements IOTSignals.AddSignal

    Public MustOverride Sub AddSignal(ByVal nSignal As enuSignals, ByVal nRec As Integer, ByVal aoPositions As CPositionInfo()) Implements IOTSignals.AddSignal

    Public MustOverride Sub AddSignal(ByVal nSignal As enuSignals, ByVal fValue As Single, ByVal nRec As Integer) Implements IOTSignals.AddSignal

    Public MustOverride Sub AddSignal(ByVal nSignal As enuSignals, ByVal fValue As Single, ByVal nRec As Integer, ByVal aoPositions As CPositionInfo()) Implements IOTSignals.AddSignal

    Public MustOverride Sub AddSignalToPlot(ByVal nSignal As enuSignals, ByVal nRec As Integer, ByVal fPlotAtValue As Single, ByVal nZone As enuPCDChartZone) Implements IOTSignals.AddSignalToPlot

    Public MustOverride Sub AddSignalToPlot(ByVal nSignal As enuSignals, ByVal nRec As Integer, ByVal tPatternInfo As TypePatternSystemInfo, ByVal fPlotAtValue As Single, ByVal nZone As enuPCDChartZone) Implements IOTSignals.AddSignalToPlot

    Public MustOverride Function GetNextTradeEx(ByVal nStartRec As Integer, ByRef nEntryRec As Integer, ByRef nExitRec As Integer, ByRef nNextEntryRec As Integer, ByRef nLastExitRec As Integer, ByRef fEntryValue As Single, ByRef bLong As Boolean) As Boolean Implements IOTSignals.GetNextTradeEx

    ''' <summary>
    ''' The Guid attribute fixes this enum's COM identity. The values 0 to 2 are what
    ''' AcceptableSignals holds.
    ''' </summary>
    <Guid("98C1BF14-3369-4187-8CC8-22CA5C424689")> _
    Public Enum enumAcceptableSignals
        enuLongs = 0
        enuShorts = 1
        enuBoth = 2
    End Enum

    Public MustOverride Property AcceptableSignals() As enumAcceptableSignals Implements IOTSignals.AcceptableSignals

    ''' <summary>
    ''' By default every argument except aoPositions goes to GetNextTradeEx. So aoPositions comes
    ''' back as passed unless a subclass overrides this, while the other ByRef outputs are whatever
    ''' GetNextTradeEx writes.
    ''' </summary>
    Public Overloads Overridable Function GetNextTrade(ByVal nStartRec As Integer, ByRef nEntryRec As Integer, ByRef nExitRec As Integer, ByRef nNextEntryRec As Integer, ByRef nLastExitRec As Integer, ByRef fEntryValue As Single, ByRef bLong As Boolean, ByRef aoPositions As CPositionInfo()) As Boolean Implements IOTSignals.GetNextTrade

        GetNextTrade = GetNextTradeEx(nStartRec, nEntryRec, nExitRec, nNextEntryRec, nLastExitRec, fEntryValue, bLong)

    End Function

End Class


Public MustInherit Class CSignalsExBase
    Inherits CSignalsBase
    Implements IOTSignalsEx


    ''' <summary>
    ''' Only the two-argument AddSignal is mapped into IOTSignalsEx. The call reaches the subclass
    ''' override through normal virtual dispatch.
    ''' </summary>
    Private Sub IOTSignalsEx_AddSignal(ByVal nSignal As enuSignals, ByVal nRec As Integer) Implements IOTSignalsEx.AddSignal

        AddSignal(nSignal, nRec)

    End Sub

    ''' <summary>
    ''' Routes the interface call to the same abstract member that serves IOTSignals.
    ''' </summary>
    Private Sub IOTSignalsEx_AddSignalToPlot(ByVal nSignal As enuSignals, ByVal nRec As Integer, ByVal fPlotAtValue As Single, ByVal nZone As enuPCDChartZone) Implements IOTSignalsEx.AddSignalToPlot

        AddSignalToPlot(nSignal, nRec, fPlotAtValue, nZone)

    End Sub

    ''' <summary>
    ''' Same routing for the overload that also carries pattern information.
    ''' </summary>
    Private Sub IOTSignalsEx_AddSignalToPlot(ByVal nSignal As enuSignals, ByVal nRec As Integer, ByVal tPatternInfo As TypePatternSystemInfo, ByVal fPlotAtValue As Single, ByVal nZone As enuPCDChartZone) Implements IOTSignalsEx.AddSignalToPlot

        AddSignalToPlot(nSignal, nRec, tPatternInfo, fPlotAtValue, nZone)

    End Sub

    ''' <summary>
    ''' Callers through either interface get identical ByRef results from the one subclass
    ''' implementation.
    ''' </summary>
    Private Function IOTSignalsEx_GetNextTradeEx(ByVal nStartRec As Integer, ByRef nEntryRec As Integer, ByRef nExitRec As Integer, ByRef nNextEntryRec As Integer, ByRef nLastExitRec As Integer, ByRef fEntryValue As Single, ByRef bLong As Boolean) As Boolean Implements IOTSignalsEx.GetNextTradeEx

        IOTSignalsEx_GetNextTradeEx = GetNextTradeEx(nStartRec, nEntryRec, nExitRec, nNextEntryRec, nLastExitRec, fEntryValue, bLong)

    End Function

    ''' <summary>
    ''' Bound directly to IOTSignalsEx with no forwarder, since CSignalsBase declares no such
    ''' member.
    ''' </summary>
    Public MustOverride ReadOnly Property LastSignal() As enuSignals Implements IOTSignalsEx.LastSignal

    ''' <summary>
    ''' Lets one subclass Reset clear state for callers of both interfaces.
    ''' </summary>
    Private Sub IOTSignalsEx_Reset() Implements IOTSignalsEx.Reset

        Reset()

    End Sub

    Public MustOverride ReadOnly Property NumberOfSignals() As Integer Implements IOTSignalsEx.NumberOfSignals

    ''' <summary>
    ''' Each subclass decides how its stored signals are exposed through these abstract arrays.
    ''' </summary>
    Public MustOverride ReadOnly Property ArrPlotAtValues() As Single() Implements IOTSignalsEx.ArrPlotAtValues

    Public MustOverride ReadOnly Property ArrRecordNumbers() As Integer() Implements IOTSignalsEx.ArrRecordNumbers

    Public MustOverride ReadOnly Property ArrPatternInfo() As TypePatternSystemInfo() Implements IOTSignalsEx.ArrPatternInfo

    Public MustOverride ReadOnly Property ArrSignals() As enuSignals() Implements IOTSignalsEx.ArrSignals

    Public MustOverride ReadOnly Property ArrZone() As enuPCDChartZone() Implements IOTSignalsEx.ArrZone

End Class
