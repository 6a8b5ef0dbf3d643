Option Strict Off
Option Explicit On

''' <summary>
''' This interface is used to retrieve stop level to plot in the DDE Strategies
''' </summary>
<Runtime.InteropServices.Guid("79A597B9-064A-4FAD-91FA-36C1007D70C0")> _
Public Interface INSStopInfo


	' Add stop to list
	Function AddStop(ByVal oStop As INSPlottable) As Integer
	''' <summary>
	''' Stops are addressed by the nStop index that all properties below take.
	''' </summary>
	ReadOnly Property NumStops() As Integer

	ReadOnly Property UsesClose(ByVal nStop As Integer) As Boolean
	''' <summary>
	''' The enum is nested in INSStops, hence the qualified name.
	''' </summary>
	ReadOnly Property EntryCalcOption(ByVal nStop As Integer) As INSStops.enuEntryCalcOptions
	ReadOnly Property Unit(ByVal nStop As Integer) As enuPriceUnit

	' Find the value of a param for a given stop
	ReadOnly Property NumParams(ByVal nStop As Integer) As Integer
	''' <summary>
	''' Values are Single, indexed first by stop, then by parameter.
	''' </summary>
	ReadOnly Property ParamValue(ByVal nStop As Integer, ByVal nParam As Integer) As Single

End Interface
