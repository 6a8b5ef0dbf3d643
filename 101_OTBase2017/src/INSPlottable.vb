Imports System.Drawing
Imports System.Runtime.InteropServices

''' <summary>
''' An interface for data that can be plotted.  All indicators, stops, and signals implement this interface.
''' </summary>
<Guid("F1B496AC-08C2-4B77-98C3-82FD3B09D9ED")>
Public Interface INSPlottable
    ''' <summary>Unique ID. Library ID for indicators, stop ID for stops, signal ID for signals.</summary>
    ReadOnly Property LibraryID() As Integer
    ReadOnly Property Proprietary() As Boolean
    ''' <summary>Whether this indicator is to be painted as a filled spreadsheet</summary>
    ReadOnly Property Cloud() As Boolean
    ''' <summary>Whether this indicator is to be painted as a heatmap</summary>
    ReadOnly Property Heatmap() As Boolean


    'Enabled is a property not part of the PlottableSettings class which is assigned to a public variable
    'Therefore this value is never restored when a customized chart layout is read in.
    Property Enabled() As Boolean

    ReadOnly Property ShortName() As String             'User visible name
    ReadOnly Property Abbreviation() As String          'User visible name
    ReadOnly Property Description() As String
    ReadOnly Property Summary() As String

    ''' <summary>Value is returned if this Indicator is based on a quantity or percentage of Buy/Sell signals.</summary>
    ReadOnly Property SignalsBased() As Boolean


    ''' <summary>
    ''' Unlike NumLines, NumParameters is writable.
    ''' </summary>
    Property NumParameters() As Integer
    ReadOnly Property ParameterType(ByVal nIndex As Integer) As enuParamType

    ''' <summary>The value of any control parameter, cast as a Single</summary>
    Property ParameterValue(ByVal nIndex As Integer) As Single

    ''' <summary>The value of any control parameter, cast as a String</summary>
    Property ParameterValueString(ByVal nIndex As Integer) As String

    ReadOnly Property ParameterFixedValueString(ByVal nIndex As Integer) As String

    ReadOnly Property ParameterOptimized(ByVal nIndex As Integer) As Boolean
    ReadOnly Property ParameterMinValue(ByVal nIndex As Integer) As Single
    ReadOnly Property ParameterMaxValue(ByVal nIndex As Integer) As Single
    ReadOnly Property ParameterIncrementValue(ByVal nIndex As Integer) As Single
    ReadOnly Property ParameterFixedValue(ByVal nIndex As Integer) As Single
    ReadOnly Property ParameterDisplayMin(ByVal nIndex As Integer) As Single
    ReadOnly Property ParameterDisplayMax(ByVal nIndex As Integer) As Single

    ''' <summary>
    ''' The arrays are ByRef, so the implementation may replace the caller's arrays. Read them after
    ''' the call rather than through references taken before it.
    ''' </summary>
    Function ParameterDisplayEnum(ByVal nIndex As Integer, ByRef anValues() As Integer, ByRef asNames() As String) As Integer

    ''' <summary>
    ''' This selects the heatmap parameter. The Minimum, Maximum and Increment properties below hold
    ''' its range for the color legend.
    ''' </summary>
    Property HeatmapParameterIndex() As Integer
    ''' <summary>Used to store the minimum value of a heatmap parameter to be displayer by the color legend</summary>
    Property HeatmapParameterMinimum() As Single

    ''' <summary>Used to store the maximum value of a heatmap parameter to be displayed by the color legend</summary>
    Property HeatmapParameterMaximum() As Single

    ''' <summary>Used to store the value by which a heatmap parameter is incremented</summary>
    Property HeatmapParameterIncrement() As Single

    ''' <summary>
    ''' The three heatmap colors are System.Drawing.Color, not the Integer colors of
    ''' INSPlottableSettings.
    ''' </summary>
    Property HeatmapLowColor() As Color
    Property HeatmapMiddleColor() As Color
    Property HeatmapHighColor() As Color

    ''' <summary>Tells an indicator to prepare itself for drawing a heatmap; peformed for each symbol being compared.</summary>
    Sub MakeHeatmap()

    ''' <summary>Tell an indicator to prepare itself for being drawn as a cloud.</summary>
    Sub MakeCloud()

    ReadOnly Property ParameterUsesUnit(ByVal nIndex As Integer) As Boolean
    ''' <summary>
    ''' afMaxParm is ByRef, so the implementation may reassign the caller's array. The period itself
    ''' is the Integer return.
    ''' </summary>
    Overloads Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer

    ''' <summary>
    ''' sErrorDescription is ByRef, so a description can come back alongside the Boolean.
    ''' </summary>
    Function ValidParameters(ByRef sErrorDescription As String) As Boolean

    ReadOnly Property NumLines() As Integer
    ReadOnly Property LineName(ByVal nIndex As Integer) As String

    ''' <summary>
    ''' These read-only defaults are separate from the writable LineStyle and LineWidth below.
    ''' </summary>
    ReadOnly Property LineStyleDefault(ByVal nIndex As Integer) As enuLineStyle
    ReadOnly Property LineWidthDefault(ByVal nIndex As Integer) As Short

    Property LineStyle(ByVal nIndex As Integer) As enuLineStyle
    ''' <summary>
    ''' Width is a Short, matching ArrLineWidth on INSPlottableSettings.
    ''' </summary>
    Property LineWidth(ByVal nIndex As Integer) As Short

    ''' <summary>Tells charts how to display the indicator</summary>
    ReadOnly Property PlotType() As enuPlotType
    ''' <summary>Whether the indicator can be displayed as a Heatmap</summary>
    ReadOnly Property SupportsHeatmap() As Boolean

    ''' <summary>
    ''' The four symbol properties below are read-only. On this interface, SetSymbol is the only way
    ''' to change them.
    ''' </summary>
    Sub SetSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    ReadOnly Property Symbol() As String
    ReadOnly Property Country() As String
    ReadOnly Property Exchange() As String
    ReadOnly Property SymbolType() As enuSymbolType

    Function CompareTo(ByVal oPlottable As INSPlottable) As Integer

    ''' <summary>A generic string where a parameter value may be used as part of the name of the plottable</summary>
    ReadOnly Property ShortNameParam() As String

    Property Parent() As CSystemPlotBase

    ''' <summary>Value that will appear in ValueBox WITHNOFORMATTING</summary>
    Property [CrosshairValue]() As Single

    ''' <summary>
    ''' This interface does not inherit IDisposable, so Using will not accept an INSPlottable
    ''' variable. Call Dispose explicitly.
    ''' </summary>
    Sub Dispose()

End Interface
