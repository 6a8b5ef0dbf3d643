' Two abstract bases let concrete signal classes satisfy the IOTSignals and IOTSignalsEx
' interfaces by overriding ordinary class members. CSignalsBase binds its must-override members
' directly to IOTSignals and routes GetNextTrade through GetNextTradeEx. CSignalsExBase adds
' IOTSignalsEx, whose private forwarders call the inherited members, so one subclass override
' serves both interfaces.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

Public MustInherit Class CSignalsBase
    Implements IOTSignals
    ''' <summary>
    ''' Values for the AcceptableSignals property: longs, shorts or both; nothing in these bases
    ''' reads it.
    ''' </summary>
    <Guid("C257AEC9-455A-426B-B042-5B640B4D94FB")> _
    Enum enumAcceptableSignals
        enuLongs
        enuShorts
        enuBoth
    End Enum

    ''' <summary>
    ''' Four overloads all satisfy IOTSignals.AddSignal and differ only in whether a value and a
    ''' positions array come with the signal and record number.
    ''' </summary>
    MustOverride Sub AddSignal(ByVal nSignal As enuSignals, ByVal nRec As Integer) Implements IOTSignals.AddSignal
    MustOverride Sub AddSignal(ByVal nSignal As enuSignals, ByVal nRec As Integer, ByVal aoPositions() As CPositionInfo) Implements IOTSignals.AddSignal
    MustOverride Sub AddSignal(ByVal nSignal As enuSignals, ByVal fValue As Single, ByVal nRec As Integer) Implements IOTSignals.AddSignal
    MustOverride Sub AddSignal(ByVal nSignal As enuSignals, ByVal fValue As Single, ByVal nRec As Integer, ByVal aoPositions() As CPositionInfo) Implements IOTSignals.AddSignal
    MustOverride Sub AddSignalToPlot(ByVal nSignal As enuSignals, ByVal nRec As Integer, ByVal fPlotAtValue As Single, ByVal nZone As enuPCDChartZone) Implements IOTSignals.AddSignalToPlot
    MustOverride Sub Reset() Implements IOTSignals.Reset

    ''' <summary>
    ''' Ignores aoPositions and leaves the caller's array as it was, then delegates to
    ''' GetNextTradeEx; a subclass that tracks positions must override this to fill it.
    ''' </summary>
    Public Overridable Function GetNextTrade(ByVal nStartRec As Integer, ByRef nEntryRec As Integer, ByRef nExitRec As Integer, ByRef nNextEntryRec As Integer, ByRef nLastExitRec As Integer, ByRef fEntryValue As Single, ByRef bLong As Boolean, ByRef aoPositions() As CPositionInfo) As Boolean
        GetNextTrade = GetNextTradeEx(nStartRec, nEntryRec, nExitRec, nNextEntryRec, nLastExitRec, fEntryValue, bLong)
    End Function

    MustOverride Function GetNextTradeEx(ByVal nStartRec As Integer, ByRef nEntryRec As Integer, ByRef nExitRec As Integer, ByRef nNextEntryRec As Integer, ByRef nLastExitRec As Integer, ByRef fEntryValue As Single, ByRef bLong As Boolean) As Boolean

    MustOverride Property AcceptableSignals() As enumAcceptableSignals

End Class

Public MustInherit Class CSignalsExBase
    Inherits CSignalsBase
    Implements IOTSignalsEx
    ''' <summary>
    ''' Forwards to the two-argument AddSignal overload through virtual dispatch, so the subclass
    ''' override also handles calls made via IOTSignalsEx.
    ''' </summary>
    Private Sub IOTSignalsEx_AddSignal(ByVal nSignal As enuSignals, ByVal nRec As Integer) Implements IOTSignalsEx.AddSignal
        AddSignal(nSignal, nRec)
    End Sub
    Private Sub IOTSignalsEx_AddSignalToPlot(ByVal nSignal As enuSignals, ByVal nRec As Integer, ByVal fPlotAtValue As Single, ByVal nZone As enuPCDChartZone) Implements IOTSignalsEx.AddSignalToPlot
        AddSignalToPlot(nSignal, nRec, fPlotAtValue, nZone)
    End Sub
    Private Function IOTSignalsEx_GetNextTradeEx(ByVal nStartRec As Integer, ByRef nEntryRec As Integer, ByRef nExitRec As Integer, ByRef nNextEntryRec As Integer, ByRef nLastExitRec As Integer, ByRef fEntryValue As Single, ByRef bLong As Boolean) As Boolean Implements IOTSignalsEx.GetNextTradeEx
        ' This False is always replaced by the result on the next statement.
        IOTSignalsEx_GetNextTradeEx = False

        IOTSignalsEx_GetNextTradeEx = GetNextTradeEx(nStartRec, nEntryRec, nExitRec, nNextEntryRec, nLastExitRec, fEntryValue, bLong)

    End Function
    ''' <summary>
    ''' These must-override members have no forwarder; the subclass implementation is bound to
    ''' IOTSignalsEx directly.
    ''' </summary>
    MustOverride ReadOnly Property LastSignal() As enuSignals Implements IOTSignalsEx.LastSignal
    Private Sub IOTSignalsEx_Reset() Implements IOTSignalsEx.Reset
        Reset()
    End Sub
    MustOverride ReadOnly Property NumberOfSignals() As Integer Implements IOTSignalsEx.NumberOfSignals
    MustOverride ReadOnly Property ArrPlotAtValues() As Single() Implements IOTSignalsEx.ArrPlotAtValues
    MustOverride ReadOnly Property ArrRecordNumbers() As Integer() Implements IOTSignalsEx.ArrRecordNumbers
    MustOverride ReadOnly Property ArrSignals() As enuSignals() Implements IOTSignalsEx.ArrSignals
    MustOverride ReadOnly Property ArrZone() As enuPCDChartZone() Implements IOTSignalsEx.ArrZone

End Class
