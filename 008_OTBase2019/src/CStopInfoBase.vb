' Satisfies INSStopInfo by routing each interface member to an abstract member that a subclass
' must supply, so derived classes hold the stops and answer the per-stop queries. The interface's
' AddStop, which takes an INSPlottable, is forwarded to the class's own AddStop, which takes a
' CStopBase.
Option Strict Off
Option Explicit On

Imports OTBase2019.INSStops

Public MustInherit Class CStopInfoBase
    Implements INSStopInfo

Public MustOverride Sub Dispose()

Public MustOverride Sub AddStop(ByVal oStop As CStopBase)

Public MustOverride ReadOnly Property NumStops As Integer Implements INSStopInfo.NumStops
Public MustOverride ReadOnly Property Unit(nStop As Integer) As enuPriceUnit Implements INSStopInfo.Unit
Public MustOverride ReadOnly Property UsesClose(nStop As Integer) As Boolean Implements INSStopInfo.UsesClose
Public MustOverride ReadOnly Property EntryCalcOption(ByVal nStop As Integer) As INSStops.enuEntryCalcOptions Implements INSStopInfo.EntryCalcOption
Public MustOverride ReadOnly Property NumParams(nStop As Integer) As Integer Implements INSStopInfo.NumParams

Public MustOverride ReadOnly Property ParamValue(nStop As Integer, nParam As Integer) As Single Implements INSStopInfo.ParamValue

''' <summary>
''' With Option Strict Off, the INSPlottable is converted to CStopBase at run time, so passing an
''' object that is not a CStopBase raises an InvalidCastException.
''' </summary>
Private Function INSStopInfo_AddStop(ByVal oStop As INSPlottable) As Integer Implements INSStopInfo.AddStop
    AddStop(oStop)
End Function

End Class
