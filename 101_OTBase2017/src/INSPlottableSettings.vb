Option Strict On

Imports System.Runtime.InteropServices

''' <summary>
''' An interface that can set indicator parameters
''' Usually implemented by plottables
''' </summary>
<Guid("DAFFEC14-E9AF-4BDB-A62A-7EEF43B7BA7B")>
Public Interface INSPlottableSettings

    ''' <summary>
    ''' Every member here is read-only. Each array property pairs with an indexed accessor that
    ''' reads one element.
    ''' </summary>
    ReadOnly Property ArrParameterValue() As Single()
    ReadOnly Property ArrParameterValueString() As String()
    ReadOnly Property ParameterValueString(nIndex As Integer) As String
    ReadOnly Property ArrParameterType() As enuParamType()
    ReadOnly Property ParameterType(nIndex As Integer) As enuParamType
    ''' <summary>
    ''' Colors here are plain Integers, unlike the System.Drawing.Color heatmap colors on
    ''' INSPlottable.
    ''' </summary>
    ReadOnly Property ArrLineColor() As Integer()
    ReadOnly Property LineColor(nIndex As Integer) As Integer
    ''' <summary>Style of all lines to be plotted.  If nlineIndex is 0 then all lines are of the same type.</summary>
    ReadOnly Property ArrLineStyle() As enuLineStyle()
    ReadOnly Property LineStyle(nIndex As Integer) As enuLineStyle
    ''' <summary>Width (in pixels) of lines that will be plotted if PlotType is one of the line plot types</summary>
    ReadOnly Property ArrLineWidth() As Short()
    ReadOnly Property LineWidth(nIndex As Integer) As Short

End Interface
