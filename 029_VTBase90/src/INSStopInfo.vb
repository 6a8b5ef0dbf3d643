''' <summary>
''' Collects stops added as INSPlottable objects and exposes each stop's close usage, entry option,
''' price unit and parameters by stop number. Parameter values are addressed by both stop and
''' parameter index, and NumParams gives the parameter count for each stop.
''' </summary>
<System.Runtime.InteropServices.Guid("B6772A1C-605F-4B79-9A96-526431FFE108")> _
Public Interface INSStopInfo
    Function AddStop(ByVal oStop As INSPlottable) As Integer

    ReadOnly Property NumStops() As Integer
    ReadOnly Property UsesClose(ByVal nStop As Integer) As Boolean
    ReadOnly Property EntryCalcOption(ByVal nStop As Integer) As INSStops.enuEntryCalcOptions
    ReadOnly Property Unit(ByVal nStop As Integer) As enuPriceUnit
    ReadOnly Property NumParams(ByVal nStop As Integer) As Integer
    ReadOnly Property ParamValue(ByVal nStop As Integer, ByVal nParam As Integer) As Single
End Interface
