' Contract for an indicator that can be drawn and used as an entry filter. Plot receives the price
' data, the indicator library, a plot target and a vote line. GetEntryFilterData returns long and
' short arrays through ByRef parameters. IndicatorType and CustomScale describe the indicator to
' the host.
Imports System.Runtime.InteropServices

''--------------------------------------------------------------------------------------------------
''--------------------------------------------------------------------------------------------------
''--------------------------------------------------------------------------------------------------
''-------------------------------------INTERFACES---------------------------------------------------
''--------------------------------------------------------------------------------------------------
''--------------------------------------------------------------------------------------------------
''--------------------------------------------------------------------------------------------------

''--------------------------------------------------------------------------------------------------
'' DISPLAY INDICATOR
''--------------------------------------------------------------------------------------------------
<Guid("1183411F-E5A5-4189-B4F1-9B83F88604E8")> _
Public Interface INSIndicator

#Region "Properties & Methods"

	ReadOnly Property IndicatorType() As enuIndicatorType

	Property CustomScale() As String

	Sub Plot(ByVal oDP As INSDP, ByVal oIndicators As INSIndicatorLib, ByVal oPlot As IOTSystemPlot, ByVal oSignals As INSVoteLine)

	''' <summary>
	''' The long and short arrays and bSeperateArrays are all ByRef outputs. The caller must read
	''' bSeperateArrays to know how to treat the two arrays, and check the Boolean result first.
	''' </summary>
	Function GetEntryFilterData(ByVal oDP As INSDP, ByVal oIndicators As INSIndicatorLib, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

#End Region

End Interface
