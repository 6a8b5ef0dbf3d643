' Holds the settings of a named dynamic trend: formula, optional symbol, timeframe, segments,
' method, three colors, and display and scaling options. Two calls turn data or values into
' colors.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices
Imports System.Drawing


<Guid("03E56340-06B3-4E55-8A6D-4E3A2CDBA971")>
Public Interface IDynamicTrend

#Region "Properties"
    Property Name() As String

    Property Formula() As String

    Property UseSymbol() As Boolean

    Property Symbol() As String

    Property Timeframe() As Integer

    Property Segments() As Integer

    Property SegmentTimeframe() As Integer


    Property Method() As CIndicatorLibBase.enuDynamicTrendMethod

    Property LowColor() As Color


    Property MiddleColor() As Color


    Property HighColor() As Color

    Property SegmentsToDisplay() As Integer
    Property SegmentsToSortOn() As Integer

    Property DisplayNumericValues() As Boolean

    Property AutomaticScaling() As Boolean

    Property AutomaticBars() As Integer

    Property MinimumValue() As Single

    Property MaximumValue() As Single

#End Region


#Region "Methods"
    ''' <summary>
    ''' sColors and fSortValue are ByRef, so the implementation can hand back a color string and a
    ''' sort value alongside the Boolean result.
    ''' </summary>
    Function GetColors(ByVal oDP As CNSDPBase, ByVal oSegmentDP As CNSDPBase, ByRef sColors As String, ByRef fSortValue As Single) As Boolean

    Function ConvertValuesToColors(ByVal anValues() As Integer, ByRef anColors() As Integer) As Boolean

#End Region


End Interface
