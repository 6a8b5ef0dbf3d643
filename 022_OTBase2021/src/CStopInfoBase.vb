' Abstract base meeting INSStopInfo by leaving every per-stop query MustOverride for subclasses;
' only the interface's AddStop is bridged here, casting the plottable to CStopBase and forwarding
' it.
Option Explicit On
Public MustInherit Class CStopInfoBase
    Implements INSStopInfo
    Public MustOverride Sub Dispose()
    Public MustOverride Sub AddStop(ByVal oStop As CStopBase)
    Public MustOverride ReadOnly Property NumStops() As Integer

    Private Function INSStopInfo_AddStop(ByVal oStop As INSPlottable) As Integer Implements INSStopInfo.AddStop
        ' CType throws InvalidCastException when the plottable is not a CStopBase.
        AddStop(CType(oStop, CStopBase))
    End Function

    Public MustOverride ReadOnly Property Unit(ByVal nStop As Integer) As enuPriceUnit Implements INSStopInfo.Unit

    Public MustOverride ReadOnly Property UsesClose(ByVal nStop As Integer) As Boolean Implements INSStopInfo.UsesClose

    Public MustOverride ReadOnly Property EntryCalcOption(ByVal nStop As Integer) As INSStops.enuEntryCalcOptions Implements INSStopInfo.EntryCalcOption

    Public MustOverride ReadOnly Property NumParams(ByVal nStop As Integer) As Integer Implements INSStopInfo.NumParams

    ''' <summary>
    ''' Subclasses define the valid nStop and nParam ranges through NumStops and NumParams(nStop).
    ''' </summary>
    Public MustOverride ReadOnly Property ParamValue(ByVal nStop As Integer, ByVal nParam As Integer) As Single Implements INSStopInfo.ParamValue
End Class
