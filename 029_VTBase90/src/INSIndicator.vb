' Defines an indicator that reports its type, plots from a data provider, indicator library, plot
' target and vote line, and returns entry-filter data through ByRef long and short arrays plus a
' flag.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("B3E28706-9D78-4949-A588-843B88345872")> _
Public Interface INSIndicator
	ReadOnly Property IndicatorType() As enuIndicatorType
	Sub Plot(ByVal oDP As INSDP, ByVal oIndicators As INSIndicatorLib, ByVal oPlot As IOTSystemPlot, ByVal oSignals As VTBase90.INSVoteLine)
	Function GetEntryFilterData(ByVal oDP As INSDP, ByVal oIndicators As INSIndicatorLib, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
End Interface
