Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
''' <summary>
''' GetEntryFilterData can reassign both arrays and bSeperateArrays through ByRef, so read them only
''' after the call returns.
''' </summary>
<Guid("864084AE-E436-4790-8D00-D3D5C7BE5AA5")> Public Interface INSIndicator
	''' Returns the IndicatorType for this indicator.
	ReadOnly Property IndicatorType() As enuIndicatorType
	
	''' Used only for indicators that filter market entries.
	'''   All signals must have an sItem equal to the Signal name found in oSignals parameter.
	Sub Plot(ByVal oDP As INSDP, ByVal oIndicators As INSIndicatorLib, ByVal oPlot As IOTSystemPlot, ByVal oSignals As INSVoteLine)
	
	''' Used only for indicators that filter market entries.
	'''   All signals must have an sItem equal to the Signal name found in oSignals parameter.
	Function GetEntryFilterData(ByVal oDP As INSDP, ByVal oIndicators As INSIndicatorLib, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
End Interface
