' Declares an indicator that plots from a data series, the indicator library, a plot and a vote
' line, and can supply long and short entry filter data.
Option Strict On
Option Explicit On
Imports System.Runtime.InteropServices
<Guid("E7DCF8F2-8294-451F-9C09-9C55E636ED0A")> _
Public Interface INSIndicator
    ReadOnly Property IndicatorType() As enuIndicatorType
    Sub Plot(ByVal oDP As INSDP, ByVal oIndicators As INSIndicatorLib, ByVal oPlot As IOTSystemPlot, ByVal oSignals As INSVoteLine)
    Function GetEntryFilterData(ByVal oDP As INSDP, ByVal oIndicators As INSIndicatorLib, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
End Interface
