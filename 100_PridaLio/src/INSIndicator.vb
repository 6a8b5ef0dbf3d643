' Indicator with a fixed type. It plots onto a system plot from a data provider and indicator
' library, and returns long and short entry-filter arrays through ByRef with a separate-arrays
' flag.
Imports System.Runtime.InteropServices

<GuidAttribute("C296E7D8-CC0B-435C-8DCC-3768AFD0A69A")> _
Public Interface INSIndicator

#Region "Properties"
    ReadOnly Property IndicatorType() As enuIndicatorType
#End Region

#Region "Methods"
    Sub Plot(ByVal oDP As INSDP, ByVal oIndicators As INSIndicatorLib, ByVal oPlot As IOTSystemPlot, ByVal oSignals As INSVoteLine)
    Function GetEntryFilterData(ByVal oDP As INSDP, ByVal oIndicators As INSIndicatorLib, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
#End Region

End Interface
