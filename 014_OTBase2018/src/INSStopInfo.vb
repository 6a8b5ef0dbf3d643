' Collects stop definitions through AddStop, whose return value is the index nStop of the new
' stop. Each indexed property below takes that index. ParamValue also takes a second index,
' nParam, to select one of that stop's parameters.
Imports System.Runtime.InteropServices

<Guid("77598A75-493F-498B-B102-A112CAE883A0")> _
Public Interface INSStopInfo

    ' Returns nStop, the index of the newly added stop.
    Function AddStop(ByVal oStop As INSPlottable) As Integer

    ReadOnly Property NumStops() As Integer

    ReadOnly Property UsesClose(ByVal nStop As Integer) As Boolean
    ReadOnly Property EntryCalcOption(ByVal nStop As Integer) As INSStops.enuEntryCalcOptions
    ReadOnly Property Unit(ByVal nStop As Integer) As enuPriceUnit
    ReadOnly Property NumParams(ByVal nStop As Integer) As Integer
    ReadOnly Property ParamValue(ByVal nStop As Integer, ByVal nParam As Integer) As Single


End Interface
