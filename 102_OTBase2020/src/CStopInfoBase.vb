''' <summary>
''' Abstract base that meets the INSStopInfo contract by leaving every per-stop query and disposal
''' to subclasses. The interface's AddStop, which takes an INSPlottable, is routed privately to the
''' overridable AddStop taking CStopBase, so any object added through the interface must convert to
''' CStopBase.
''' </summary>
Public MustInherit Class CStopInfoBase
    Implements INSStopInfo
    Public MustOverride ReadOnly Property NumStops As Int32 Implements INSStopInfo.NumStops
    Public MustOverride ReadOnly Property EntryCalcOption(nStop As Integer) As INSStops.enuEntryCalcOptions Implements INSStopInfo.EntryCalcOption
    Public MustOverride Sub Dispose() Implements INSStopInfo.Dispose
    Public MustOverride Sub AddStop(oStop As CStopBase)
    Private Function _AddStop(oStop As INSPlottable) As Integer Implements INSStopInfo.AddStop
        Me.AddStop(oStop)
    End Function
    Public MustOverride ReadOnly Property NumParams(nStop As Integer) As Int32 Implements INSStopInfo.NumParams
    Public MustOverride ReadOnly Property ParamValue(nStop As Integer, nParam As Integer) As Single Implements INSStopInfo.ParamValue
    Public MustOverride ReadOnly Property Unit(nStop As Integer) As enuPriceUnit Implements INSStopInfo.Unit
    Public MustOverride ReadOnly Property UsesClose(nStop As Integer) As Boolean Implements INSStopInfo.UsesClose
End Class
