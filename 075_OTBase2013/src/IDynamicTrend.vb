' Declares the settings of a dynamic trend display: formula, symbol, timeframe, segments, method,
' a three-color scale and value bounds. It also declares two conversions that turn data or values
' into colors.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
Imports System.Drawing

<Guid("B2F54249-C169-40e3-9BCA-21DF987F7A7A")> Public Interface IDynamicTrend

    Property Name() As String
    Property Formula() As String
    Property UseSymbol() As Boolean
    Property Symbol() As String
    Property Timeframe() As Integer
    Property Segments() As Integer
    Property SegmentTimeframe() As Integer      ' Can also be "Points"
    Property Method() As CIndicatorLibBase.enuDynamicTrendMethod
    Property LowColor() As Color
    Property MiddleColor() As Color
    Property HighColor() As Color
    Property SegmentsToDisplay() As Integer
    Property SegmentsToSortOn() As Integer
    Property DisplayNumericValues() As Boolean
    Property AutomaticScaling() As Boolean
    Property AutomaticBars() As Integer      ' Can also be "Points"
    Property MinimumValue() As Single
    Property MaximumValue() As Single

    ''' <summary>
    ''' Results come back through ByRef arguments, a color string and a Single sort value, with the
    ''' Boolean result returned separately.
    ''' </summary>
    Function GetColors(ByVal oDP As CNSDPBase, ByVal oSegmentDP As CNSDPBase, ByRef sColors As String, ByRef fSortValue As Single) As Boolean
    ''' <summary>
    ''' Converts the input Integer array into the ByRef color array.
    ''' </summary>
    Function ConvertValuesToColors(ByVal anValues() As Integer, ByRef anColors() As Integer) As Boolean

End Interface
