' Describes a dynamic-trend definition: a named formula, optionally bound to a symbol, with a
' timeframe, segment count and method, low, middle and high colours, and display and scaling
' options. GetColors returns Boolean and passes back a colour string and sort value for a data
' object and a segment data object, and ConvertValuesToColors maps an Integer array to colours.
Imports EldeLin.CIndicatorLibBase

Imports System.Drawing
Imports System.Runtime.InteropServices

<Guid("6E192EC0-B324-477A-92B0-DAA6F0CA8DCC")>
Public Interface IDynamicTrend
  Property Name As String
  Property Formula As String
  Property UseSymbol As Boolean
  Property Symbol As String
  Property Timeframe As Integer

  Property Segments As Integer
  Property SegmentTimeframe As Integer
  Property Method As enuDynamicTrendMethod

  Property LowColor As Color
  Property MiddleColor As Color
  Property HighColor As Color


  Property SegmentsToDisplay As Integer
  Property SegmentsToSortOn As Integer
  Property DisplayNumericValues As Boolean
  Property AutomaticScaling As Boolean
  Property AutomaticBars As Integer
  Property MinimumValue As Single
  Property MaximumValue As Single

  Function GetColors(ByVal oDP As CNSDPBase,
                     ByVal oSegmentDP As CNSDPBase,
                     ByRef sColors As String,
                     ByRef fSortValue As Single) As Boolean

  Function ConvertValuesToColors(ByVal anValues() As Integer,
                                 ByRef anColors() As Integer) As Boolean

End Interface
