' Settings for one dynamic trend display: formula, optional symbol, timeframes and segments, low,
' middle and high colours, sorting and scaling. GetColors reads two CNSDPBase objects and passes
' back a colour string and a sort value. ConvertValuesToColors maps an integer array to a colour
' array.
Imports System.Runtime.InteropServices

<GuidAttribute("59AAB71E-E8EA-4563-8EED-766A9ED0147C")> _
Public Interface IDynamicTrend

    Property Name As String
    Property Formula As String

    Property UseSymbol As Boolean
    Property Symbol As String

    Property Timeframe As Integer
    Property Segments As Integer
    Property SegmentTimeframe As Integer

    Property Method As CIndicatorLibBase.enuDynamicTrendMethod
    Property LowColor As System.Drawing.Color
    Property MiddleColor As System.Drawing.Color
    Property HighColor As System.Drawing.Color

    Property SegmentsToDisplay As Integer
    Property SegmentsToSortOn As Integer

    Property DisplayNumericValues As Boolean

    Property AutomaticScaling As Boolean
    Property AutomaticBars As Integer

    Property MinimumValue As Single
    Property MaximumValue As Single

    Function GetColors(oDP As CNSDPBase, oSegmentDP As CNSDPBase, ByRef sColors As String, ByRef fSortValue As Single) As Boolean
    Function ConvertValuesToColors(anValues() As Integer, ByRef anColors() As Integer) As Boolean
End Interface
