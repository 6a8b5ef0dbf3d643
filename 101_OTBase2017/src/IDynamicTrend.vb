' Describes one named dynamic trend: a formula, an optional fixed symbol, timeframe and segment
' settings, a low, middle and high color scale, and manual or automatic value scaling. Its two
' methods turn data into colors.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
<Guid("53C8863E-3188-4D78-8347-EE7F6C7281ED")> Public Interface IDynamicTrend
    Property Name() As String
    Property Formula() As String
    Property UseSymbol() As Boolean
    Property Symbol() As String
    Property Timeframe() As Integer
    Property Segments() As Integer
    Property SegmentTimeframe() As Integer
    Property Method() As CIndicatorLibBase.enuDynamicTrendMethod
    Property LowColor() As System.Drawing.Color
    Property MiddleColor() As System.Drawing.Color
    Property HighColor() As System.Drawing.Color
    Property SegmentsToDisplay() As Integer
    Property SegmentsToSortOn() As Integer
    Property DisplayNumericValues() As Boolean
    Property AutomaticScaling() As Boolean
    Property AutomaticBars() As Integer
    Property MinimumValue() As Single
    Property MaximumValue() As Single

    ''' <summary>
    ''' Reads one DP plus a segment DP and hands back a color string and a sort value through the
    ''' ByRef arguments. The Boolean return is the call's outcome.
    ''' </summary>
    Function GetColors(ByVal oDP As CNSDPBase, ByVal oSegmentDP As CNSDPBase, ByRef sColors As String, ByRef fSortValue As Single) As Boolean
    ''' <summary>
    ''' Maps each entry of anValues into anColors, which comes back through ByRef.
    ''' </summary>
    Function ConvertValuesToColors(ByVal anValues() As Integer, ByRef anColors() As Integer) As Boolean
End Interface
