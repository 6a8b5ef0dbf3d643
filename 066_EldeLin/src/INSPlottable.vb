Option Strict On
Imports System.Drawing
Imports System.Runtime.InteropServices


''' <summary>
''' The Guid fixes this interface's COM identity. COM clients bind by that GUID and by member order,
''' so changing the Guid, or reordering, inserting or removing members, breaks clients built against
''' this layout.
''' </summary>
<Guid("55C60DEA-FC01-4D4F-861C-ABBFDFFE95D6")> _
Public Interface INSPlottable

    ' Numeric ID that is stored in the database
    ReadOnly Property LibraryID() As Integer
    ' Whether the item is Proprietary. See Note.
    ReadOnly Property Proprietary() As Boolean
    ' Whether the item is available as cloud formatted
    ReadOnly Property Cloud() As Boolean
    ' Whether the item is available as heatmap formatted
    ReadOnly Property Heatmap() As Boolean
    ' Whether the item is enabled. See Note.
    Property Enabled() As Boolean
    ' Abbreviation used in AI strategies.
    ReadOnly Property Name() As String
    ReadOnly Property ShortName() As String
    ' Technical short name used to create unique ID
    ReadOnly Property Abbreviation() As String
    ' Common full name
    ReadOnly Property Description() As String
    ' Long description
    ReadOnly Property Summary() As String
    ' Whether the signals are based on a particular plot
    ReadOnly Property SignalsBased() As Boolean

    ' Number of parameters
    Property NumParameters() As Integer

    ' Parameters are zero indexed
    ReadOnly Property ParameterType(ByVal nIndex As Integer) As enuParamType

    ' main parameter value storage
    Property ParameterValue(ByVal nIndex As Integer) As Single
    ' parameter value as a string
    Property ParameterValueString(ByVal nIndex As Integer) As String
    ' parameter string that a user set (if they did)
    ReadOnly Property ParameterFixedValueString(ByVal nIndex As Integer) As String

    ''' <summary>
    ''' These per-parameter settings are zero indexed like ParameterType, so nIndex should stay
    ''' below NumParameters.
    ''' </summary>
    ReadOnly Property ParameterOptimized(ByVal nIndex As Integer) As Boolean
    ReadOnly Property ParameterMinValue(ByVal nIndex As Integer) As Single
    ReadOnly Property ParameterMaxValue(ByVal nIndex As Integer) As Single
    ReadOnly Property ParameterIncrementValue(ByVal nIndex As Integer) As Single
    ReadOnly Property ParameterFixedValue(ByVal nIndex As Integer) As Single

    ''' <summary>
    ''' Display bounds are separate from ParameterMinValue and ParameterMaxValue, so the range shown
    ''' to the user can differ from the range used for optimizing.
    ''' </summary>
    ReadOnly Property ParameterDisplayMin(ByVal nIndex As Integer) As Single
    ReadOnly Property ParameterDisplayMax(ByVal nIndex As Integer) As Single
    ''' <summary>
    ''' Both arrays are ByRef, so the implementation may replace them rather than only fill them.
    ''' </summary>
    Function ParameterDisplayEnum(ByVal nIndex As Integer, _
                                  ByRef anValues() As Integer, _
                                  ByRef asNames() As String) As Integer


    ''''''' Heatmap Parameters
    Property HeatmapParameterIndex() As Integer
    Property HeatmapParameterMinimum() As Single
    Property HeatmapParameterMaximum() As Single
    Property HeatmapParameterIncrement() As Single
    ''' <summary>
    ''' Heatmap colours are System.Drawing.Color values, unlike the Integer line colours in
    ''' INSPlottableSettings.
    ''' </summary>
    Property HeatmapLowColor() As Color
    Property HeatmapMiddleColor() As Color
    Property HeatmapHighColor() As Color

    ' forces that calculation to update the values 
    ' (they get automatically updated if ANY property is called)
    ' heatmaps - reads and writes only the currently calculated clouds.
    Sub MakeHeatmap()
    ' clouds - this forces all plots to calculate all clouds
    Sub MakeCloud()

    ReadOnly Property ParameterUsesUnit(ByVal nIndex As Integer) As Boolean

    ''' <summary>
    ''' afMaxParm is ByRef, so the implementation may resize or replace the caller's array.
    ''' </summary>
    Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer

    ' we need them to always store valid stuff
    Function ValidParameters(ByRef sErrorDescription As String) As Boolean

    ' % plots
    ReadOnly Property NumLines() As Integer
    ''' <summary>
    ''' Line-indexed members take a line index, with lines counted by NumLines.
    ''' </summary>
    ReadOnly Property LineName(ByVal nIndex As Integer) As String

    ' these two are used for initial creation of the item, and reverting to default
    ReadOnly Property LineStyleDefault(ByVal nIndex As Integer) As enuLineStyle
    ReadOnly Property LineWidthDefault(ByVal nIndex As Integer) As Short

    ' these are used for storing the users preference
    ReadOnly Property LineColorDefault(ByVal nIndex As Integer) As Integer
    Property LineColor(ByVal nIndex As Integer) As Integer
    Property LineStyle(ByVal nIndex As Integer) As enuLineStyle
    Property LineWidth(ByVal nIndex As Integer) As Short

    ReadOnly Property PlotType() As enuPlotType
    ReadOnly Property SupportsHeatmap() As Boolean

    ''' <summary>
    ''' Symbol, Country, Exchange and SymbolType are read-only on this interface, so SetSymbol is
    ''' the only way to change them here, and it sets all four together.
    ''' </summary>
    Sub SetSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    ReadOnly Property Symbol() As String
    ReadOnly Property Country() As String
    ReadOnly Property Exchange() As String
    ReadOnly Property SymbolType() As enuSymbolType

    Function CompareTo(ByVal oPlottable As INSPlottable) As Integer

    ReadOnly Property ShortNameParam() As String

    ''' <summary>
    ''' Parent is typed to the concrete class CSystemPlotBase, not to an interface.
    ''' </summary>
    Property Parent() As CSystemPlotBase

    ' this property is just an interface!  it contains the value
    ' of the bar at the point of the last crosshair movement of a plot.
    Property CrosshairValue() As Single

    ''' <summary>
    ''' Dispose is declared here directly, not through IDisposable, so a Using block cannot call it
    ''' and callers must call it themselves.
    ''' </summary>
    Sub Dispose()

End Interface
