' Declares a plottable item with indexed parameters, line settings, symbol binding and heatmap
' options. Every parameter property takes the same nIndex, so one index across ParameterType,
' ParameterValue and the min, max, increment and fixed properties describes one parameter. Line
' properties are likewise indexed, and NumLines gives their count.
Imports System.Runtime.InteropServices
Imports System.Drawing
Imports Microsoft.VisualBasic
Imports System
Imports System.Windows.Forms

<Guid("F75C23A7-C151-49C9-AB1E-8580517C0AB0")>
Public Interface INSPlottable

    ReadOnly Property LibraryID() As Integer
    ReadOnly Property Proprietary() As Boolean
    ReadOnly Property Heatmap() As Boolean
    Property Enabled() As Boolean
    ReadOnly Property ShortName() As String
    ReadOnly Property Abbreviation() As String
    ReadOnly Property Description() As String
    ReadOnly Property Summary() As String
    ReadOnly Property SignalsBased() As Boolean
    Property NumParameters() As Integer

    ReadOnly Property ParameterType(ByVal nIndex As Integer) As enuParamType
    Property ParameterValue(ByVal nIndex As Integer) As Single
    Property ParameterValueString(ByVal nIndex As Integer) As String 'used with INSSystemPlots
    ReadOnly Property ParameterFixedValueString(ByVal nIndex As Integer) As String

    ReadOnly Property ParameterOptimized(ByVal nIndex As Integer) As Boolean
    ReadOnly Property ParameterMinValue(ByVal nIndex As Integer) As Single
    ReadOnly Property ParameterMaxValue(ByVal nIndex As Integer) As Single
    ReadOnly Property ParameterIncrementValue(ByVal nIndex As Integer) As Single
    ReadOnly Property ParameterFixedValue(ByVal nIndex As Integer) As Single

    'enum values for a parm
    ReadOnly Property ParameterDisplayMin(ByVal nIndex As Integer) As Single
    ReadOnly Property ParameterDisplayMax(ByVal nIndex As Integer) As Single
    ''' <summary>
    ''' Fills a parallel pair of value and name arrays through ByRef arguments and also returns an
    ''' Integer.
    ''' </summary>
    Function ParameterDisplayEnum(ByVal nIndex As Integer, ByRef anValues() As Integer, ByRef asNames() As String) As Integer

    'Heatmap
    Property HeatmapParameterIndex() As Integer
    Property HeatmapParameterMinimum() As Single
    Property HeatmapParameterMaximum() As Single
    Property HeatmapParameterIncrement() As Single
    Property HeatmapLowColor() As Color
    Property HeatmapMiddleColor() As Color
    Property HeatmapHighColor() As Color
    Sub MakeHeatmap()

    'for use with INSSystemPlots
    ReadOnly Property ParameterUsesUnit(ByVal nIndex As Integer) As Boolean

    ''' <summary>
    ''' afMaxParm is ByRef, so the implementation can read it or replace it; the result is an
    ''' Integer.
    ''' </summary>
    Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
    ''' <summary>
    ''' Returns failure text through the ByRef sErrorDescription alongside the Boolean result.
    ''' </summary>
    Function ValidParameters(ByRef sErrorDescription As String) As Boolean

    ReadOnly Property NumLines() As Integer
    ReadOnly Property LineName(ByVal nIndex As Integer) As String
    ReadOnly Property LineStyleDefault(ByVal nIndex As Integer) As enuLineStyle
    ReadOnly Property LineWidthDefault(ByVal nIndex As Integer) As Short
    Property LineStyle(ByVal nIndex As Integer) As enuLineStyle
    Property LineWidth(ByVal nIndex As Integer) As Short

    ReadOnly Property PlotType() As enuPlotType
    ReadOnly Property SupportsHeatmap() As Boolean

    Sub SetSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    ReadOnly Property Symbol() As String
    ReadOnly Property Country() As String
    ReadOnly Property Exchange() As String
    ReadOnly Property SymbolType() As enuSymbolType
    Function CompareTo(ByVal oPlottable As INSPlottable) As Integer
    ReadOnly Property ShortNameParam() As String

    ''' <summary>
    ''' Parent is typed as the concrete class CSystemPlotBase rather than as an interface, so every
    ''' implementer depends on that class.
    ''' </summary>
    Property Parent() As CSystemPlotBase
    Property CrosshairValue() As Single
    Sub Dispose()

End Interface
