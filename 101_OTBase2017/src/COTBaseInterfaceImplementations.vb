' Abstract bases that bind the signal and seasonality interfaces to overridable members, so a
' derived class writes each behavior once. CSignalsBase leaves signal recording, trade stepping
' and reset to derived classes, and its GetNextTrade routes to GetNextTradeEx. CSignalsExBase adds
' array views of the recorded signals. It satisfies IOTSignalsEx through private members that
' forward to the same public overrides, so one implementation serves both interfaces.
' CSeasonalityBase only declares a commodity name, a data array and a record count for derived
' classes to supply.
Option Explicit On
Imports System.Runtime.InteropServices

Public MustInherit Class CSignalsBase
    Implements OTBase2017.IOTSignals

#Region " Interface Method Declarations "
    ''' <summary>
    ''' The GUID gives the enum a fixed identity when it is exposed through COM. With no explicit
    ''' values, enuLongs is 0, enuShorts is 1 and enuBoth is 2.
    ''' </summary>
    <Guid("0F2A5C9F-974E-40A1-BDA6-F3BA62DBAC77")>
    Public Enum enumAcceptableSignals As Integer
        enuLongs
        enuShorts
        enuBoth
    End Enum
    ''' <summary>
    ''' The four AddSignal overloads differ only by an optional Single value and an optional
    ''' positions array, and all of them are left to the derived class.
    ''' </summary>
    Public MustOverride Sub AddSignal(ByVal nSignal As OTBase2017.enuSignals,
                ByVal nRec As Integer) Implements OTBase2017.IOTSignals.AddSignal
    Public MustOverride Sub AddSignal(ByVal nSignal As OTBase2017.enuSignals,
               ByVal nRec As Integer,
               ByVal aoPositions() As CPositionInfo) Implements OTBase2017.IOTSignals.AddSignal
    Public MustOverride Sub AddSignal(ByVal nSignal As OTBase2017.enuSignals,
                ByVal fValue As Single,
                ByVal nRec As Integer) Implements OTBase2017.IOTSignals.AddSignal
    Public MustOverride Sub AddSignal(ByVal nSignal As OTBase2017.enuSignals,
                ByVal fValue As Single,
                ByVal nRec As Integer,
                ByVal aoPositions() As CPositionInfo) Implements OTBase2017.IOTSignals.AddSignal
    ''' <summary>
    ''' Unlike AddSignal, this also takes the value to plot at and the chart zone.
    ''' </summary>
    Public MustOverride Sub AddSignalToPlot(ByVal nSignal As enuSignals,
                ByVal nRec As Integer,
                ByVal fPlotAtValue As Single,
                ByVal nZone As enuPCDChartZone) Implements OTBase2017.IOTSignals.AddSignalToPlot
    Public MustOverride Property AcceptableSignals() As enumAcceptableSignals Implements OTBase2017.IOTSignals.AcceptableSignals
    ''' <summary>
    ''' This default ignores aoPositions and passes the other arguments to GetNextTradeEx, so the
    ''' caller's positions array comes back unchanged. A derived class can override it to use the
    ''' positions.
    ''' </summary>
    Public Overridable Function GetNextTrade(ByVal nStartRec As Integer, ByRef nEntryRec As Integer, ByRef nExitRec As Integer, ByRef nNextEntryRec As Integer, ByRef nLastExitRec As Integer, ByRef fEntryValue As Single, ByRef bLong As Boolean, ByRef aoPositions() As CPositionInfo) As Boolean Implements OTBase2017.IOTSignals.GetNextTrade
        Return Me.GetNextTradeEx(nStartRec, nEntryRec, nExitRec, nNextEntryRec, nLastExitRec, fEntryValue, bLong)
    End Function
    ''' <summary>
    ''' Results come back through the ByRef arguments, and the Boolean return value is decided by
    ''' the derived class.
    ''' </summary>
    Public MustOverride Function GetNextTradeEx(ByVal nStartRec As Integer, ByRef nEntryRec As Integer, ByRef nExitRec As Integer, ByRef nNextEntryRec As Integer, ByRef nLastExitRec As Integer, ByRef fEntryValue As Single, ByRef bLong As Boolean) As Boolean Implements OTBase2017.IOTSignals.GetNextTradeEx
    Public MustOverride Sub Reset() Implements OTBase2017.IOTSignals.Reset

#End Region

End Class

Public MustInherit Class CSeasonalityBase
    Implements OTBase2017.IOTSeasonalityData
#Region " Interface Method Declarations "
    Public MustOverride ReadOnly Property Commodity() As String Implements OTBase2017.IOTSeasonalityData.Commodity
    Public MustOverride ReadOnly Property Data() As Single() Implements OTBase2017.IOTSeasonalityData.Data
    Public MustOverride ReadOnly Property NumRecs() As Integer Implements OTBase2017.IOTSeasonalityData.NumRecs

#End Region
End Class

Partial Public MustInherit Class CSignalsExBase
    Inherits CSignalsBase
    Implements OTBase2017.IOTSignalsEx
#Region " Interface Declarations & Delegations "
    ''' <summary>
    ''' These are read-only views; the derived class decides how the arrays are built and how
    ''' NumberOfSignals relates to their length.
    ''' </summary>
    Public MustOverride ReadOnly Property NumberOfSignals As Integer Implements OTBase2017.IOTSignalsEx.NumberOfSignals
    Public MustOverride ReadOnly Property ArrPlotAtValues As Single() Implements OTBase2017.IOTSignalsEx.ArrPlotAtValues
    Public MustOverride ReadOnly Property ArrRecordNumbers As Integer() Implements OTBase2017.IOTSignalsEx.ArrRecordNumbers
    Public MustOverride ReadOnly Property ArrSignals As OTBase2017.enuSignals() Implements OTBase2017.IOTSignalsEx.ArrSignals
    Public MustOverride ReadOnly Property ArrZone As OTBase2017.enuPCDChartZone() Implements OTBase2017.IOTSignalsEx.ArrZone
    ''' <summary>
    ''' These are private explicit implementations, so a caller holding an IOTSignalsEx reference
    ''' reaches the public overrides inherited from CSignalsBase. Derived classes therefore override
    ''' each member only once.
    ''' </summary>
    Private Sub IOTSignalsEx_AddSignal(nSignal As OTBase2017.enuSignals, nRec As Integer) Implements OTBase2017.IOTSignalsEx.AddSignal
        Me.AddSignal(nSignal, nRec)
    End Sub
    Private Sub IOTSignalsEx_AddSignalToPlot(nSignal As OTBase2017.enuSignals, nRec As Integer, fPlotAtValue As Single, nZone As OTBase2017.enuPCDChartZone) Implements OTBase2017.IOTSignalsEx.AddSignalToPlot
        Me.AddSignalToPlot(nSignal, nRec, fPlotAtValue, nZone)
    End Sub
    Private Function IOTSignalsEx_GetNextTradeEx(nStartRec As Integer, ByRef nEntryRec As Integer, ByRef nExitRec As Integer, ByRef nNextEntryRec As Integer, ByRef nLastExitRec As Integer, ByRef fEntryValue As Single, ByRef bLong As Boolean) As Boolean Implements OTBase2017.IOTSignalsEx.GetNextTradeEx
        Return Me.GetNextTradeEx(nStartRec, nEntryRec, nExitRec, nNextEntryRec, nLastExitRec, fEntryValue, bLong)
    End Function
    ''' <summary>
    ''' Forwards to this class's own LastSignal member.
    ''' </summary>
    Private ReadOnly Property IOTSignalsEx_LastSignal As OTBase2017.enuSignals Implements OTBase2017.IOTSignalsEx.LastSignal
        Get
            Return Me.LastSignal
        End Get
    End Property
    Private Sub IOTSignalsEx_Reset() Implements OTBase2017.IOTSignalsEx.Reset
        Me.Reset()
    End Sub

#End Region

End Class
