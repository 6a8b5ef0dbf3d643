''' <summary>
''' Abstract base that satisfies INSStopInfo by leaving stop storage and every per-stop query to
''' subclasses. The one concrete member routes the interface's loosely typed AddStop to the typed
''' overload.
''' </summary>
Public MustInherit Class CStopInfoBase
    Implements INSStopInfo

    Public MustOverride Sub Dispose()

    Public MustOverride Sub AddStop(oStop As CStopBase)

    Public MustOverride ReadOnly Property NumStops As Integer

    ''' <summary>
    ''' DirectCast throws InvalidCastException when the plottable is not a CStopBase, so only
    ''' CStopBase-derived stops can be added through the interface.
    ''' </summary>
    Private Function AddStop1(ByVal oStop As INSPlottable) As Integer Implements INSStopInfo.AddStop
        Call AddStop(DirectCast(oStop, CStopBase))
    End Function

    ''' <summary>
    ''' The per-stop queries take a stop index; its range and base are set by the subclass.
    ''' </summary>
    Public MustOverride ReadOnly Property Unit(ByVal nStop As Integer) As enuPriceUnit Implements INSStopInfo.Unit

    Public MustOverride ReadOnly Property UsesClose(ByVal nStop As Integer) As Boolean Implements INSStopInfo.UsesClose

    Public MustOverride ReadOnly Property EntryCalcOption(ByVal nStop As Integer) As INSStops.enuEntryCalcOptions Implements INSStopInfo.EntryCalcOption

    Public MustOverride ReadOnly Property NumParams(ByVal nStop As Integer) As Integer Implements INSStopInfo.NumParams

    Public MustOverride ReadOnly Property ParamValue(ByVal nStop As Integer, ByVal nParam As Integer) As Single Implements INSStopInfo.ParamValue
End Class
