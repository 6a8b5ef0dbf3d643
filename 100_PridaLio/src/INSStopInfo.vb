' Collects stops added as INSPlottable objects and reports, per stop index, close usage, entry
' option, price unit, parameter count and parameter values.
Imports System.Runtime.InteropServices
<Guid("758AFBEB-E52F-48B7-9DFF-BABE808A2B14")> _
Public Interface INSStopInfo
   
   Function AddStop(ByVal oStop As PridaLio.INSPlottable) As Integer
   ReadOnly Property NumStops() As Integer
   ReadOnly Property UsesClose(ByVal nStop As Integer) As Boolean
   ReadOnly Property EntryCalcOption(ByVal nStop As Integer) As INSStops.enuEntryCalcOptions
ReadOnly Property Unit(ByVal nStop As Integer) As PridaLio.enuPriceUnit
ReadOnly Property NumParams(ByVal nStop As Integer) As Integer
   ReadOnly Property ParamValue(ByVal nStop As Integer, ByVal nParam As Integer) As Single

End Interface
