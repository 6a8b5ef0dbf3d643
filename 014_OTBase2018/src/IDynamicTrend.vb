' Defines one named dynamic trend. It holds a formula that may be tied to a specific symbol and is
' evaluated over a timeframe split into segments. Three colors run from low to high, with options
' for scaling and numeric display. GetColors turns a data source and its segment data source into
' a color string and a sort value. ConvertValuesToColors maps an integer value array to an integer
' color array.
Imports System.Runtime.InteropServices

<Guid("75C544B5-70DB-4521-8FAB-1F48835EF4BA")> _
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

    ''' <summary>
    ''' Results come back through the ByRef sColors and fSortValue arguments rather than through the
    ''' return value.
    ''' </summary>
    Function GetColors(ByVal oDP As CNSDPBase, ByVal oSegmentDP As CNSDPBase, ByRef sColors As String, ByRef fSortValue As Single) As Boolean
    Function ConvertValuesToColors(ByVal anValues() As Integer, ByRef anColors() As Integer) As Boolean

End Interface
