Option Strict Off
Option Explicit On

Imports VTBase100.MVTEnums

''' <summary>
''' Base for signal stores. Derived classes supply the storage, and the IOTSignals members map
''' straight onto the abstract members below.
''' </summary>
Public MustInherit Class CSignalsBase
    Implements IOTSignals

    ' Acceptable signals
    <System.Runtime.InteropServices.Guid("B415FA7D-5A7A-4354-BE95-91029365B009")>
    Public Enum enumAcceptableSignals
        ''' <summary>
        ''' Selects which trade direction a store accepts: longs, shorts or both.
        ''' </summary>
        enuLongs
        enuShorts
        enuBoth
    End Enum

    ' The acceptable signals property
    Public MustOverride Property AcceptableSignals() As CSignalsBase.enumAcceptableSignals
    ' Add a signal into the store at the given record number
    Public MustOverride Sub AddSignal(ByVal nSignal As MVTEnums.enuSignals, ByVal nRec As Integer) Implements IOTSignals.AddSignal
    ' Add a signal into the store at the given record number
    Public MustOverride Sub AddSignal(ByVal nSignal As MVTEnums.enuSignals, ByVal nRec As Integer, ByVal aoPositions() As CPositionInfo)

    ' Add a signal into the store at the given record number with a specific value
    Public MustOverride Sub AddSignal(ByVal nSignal As MVTEnums.enuSignals, ByVal fValue As Single, ByVal nRec As Integer)
    ' Add a signal into the store at the given record number with a specific value
    Public MustOverride Sub AddSignal(ByVal nSignal As MVTEnums.enuSignals, ByVal fValue As Single, ByVal nRec As Integer, ByVal aoPositions() As CPositionInfo)

    ' Add a signal into the store at a given record number and a given value for plotting
    Public MustOverride Sub AddSignalToPlot(ByVal nSignal As MVTEnums.enuSignals, ByVal nRec As Integer, ByVal fPlotAtValue As Single, ByVal nZone As enuPCDChartZone) Implements IOTSignals.AddSignalToPlot
    ' Get the next trade record number
    Public MustOverride Function GetNextTradeEx(ByVal nStartRec As Integer, ByRef nEntryRec As Integer, ByRef nExitRec As Integer, ByRef nNextEntryRec As Integer, ByRef nLastExitRec As Integer, ByRef fEntryValue As Single, ByRef bLong As Boolean) As Boolean Implements IOTSignals.GetNextTradeEx

    ' Get the non positions based version
    Public Overridable Function GetNextTrade(ByVal nStartRec As Integer, ByRef nEntryRec As Integer, ByRef nExitRec As Integer, ByRef nNextEntryRec As Integer, ByRef nLastExitRec As Integer, ByRef fEntryValue As Single, ByRef bLong As Boolean, ByRef aoPositions() As CPositionInfo) As Boolean
        ' Delegates to GetNextTradeEx, so a derived class that overrides only GetNextTradeEx also
        ' answers this call. The out values come from that method alone.
        Return Me.GetNextTradeEx(nStartRec, nEntryRec, nExitRec, nNextEntryRec, nLastExitRec, fEntryValue, bLong)
    End Function

    ' Reset the signal store
    Public MustOverride Sub Reset() Implements IOTSignals.Reset
End Class
