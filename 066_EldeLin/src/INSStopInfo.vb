'***************************************************************************************************************************
'*  INSStopInfo.vbc- Interface for Stop Info
'***************************************************************************************************************************
Option Strict On
Imports System.Math

<Runtime.InteropServices.Guid("6612D90A-75AB-44B6-A534-1C0633F747FD")> Public Interface INSStopInfo

  Function AddStop(oStop As INSPlottable) As Integer
  ReadOnly Property NumStops As Integer
  ReadOnly Property UsesClose(nStop As Integer) As Boolean
  ''' <summary>
  ''' This returns the enum nested inside INSStops, so its numbers follow that enum's declaration
  ''' order.
  ''' </summary>
  ReadOnly Property EntryCalcOption(nStop As Integer) As EldeLin.INSStops.enuEntryCalcOptions
  ReadOnly Property Unit(nStop As Integer) As enuPriceUnit
  ReadOnly Property NumParams(nStop As Integer) As Integer
  ''' <summary>
  ''' A value is addressed by both a stop index and a parameter index, and NumParams takes the same
  ''' nStop argument.
  ''' </summary>
  ReadOnly Property ParamValue(nStop As Integer, nParam As Integer) As Single

End Interface
