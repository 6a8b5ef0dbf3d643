' Declares an item that can be drawn on a chart: identity and text, a parameter set addressed by
' position with type, range, increment and display bounds, styling for each line, optional heatmap
' settings and the symbol it is bound to. Parameters and lines are read through indexed
' properties, and NumParameters and NumLines give their counts. The heatmap is configured through
' properties and then built by MakeHeatmap. The Guid fixes its COM identity.
Imports System.Drawing

<System.Runtime.InteropServices.Guid("BBD60EF4-DF99-41A3-8330-0D5924049BCD")> _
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

    ''' <summary>
    ''' Settable, unlike NumLines, so the parameter count can be changed from outside the
    ''' implementation.
    ''' </summary>
    Property NumParameters() As Integer
    ReadOnly Property ParameterType(ByVal nIndex As Integer) As enuParamType
    Property ParameterValue(ByVal nIndex As Integer) As Single
    Property ParameterValueString(ByVal nIndex As Integer) As String 'This one has special rules
    ReadOnly Property ParameterFixedValueString(ByVal nIndex As Integer) As String 'No special rules
    ReadOnly Property ParameterOptimized(ByVal nIndex As Integer) As Boolean
    ReadOnly Property ParameterMinValue(ByVal nIndex As Integer) As Single
    ReadOnly Property ParameterMaxValue(ByVal nIndex As Integer) As Single
    ReadOnly Property ParameterIncrementValue(ByVal nIndex As Integer) As Single
    ReadOnly Property ParameterFixedValue(ByVal nIndex As Integer) As Single
    ReadOnly Property ParameterDisplayMin(ByVal nIndex As Integer) As Single
    ReadOnly Property ParameterDisplayMax(ByVal nIndex As Integer) As Single
    Function ParameterDisplayEnum(ByVal nIndex As Integer, ByRef anValues() As Integer, ByRef asNames() As String) As Integer  'Returns # of values

    ''' <summary>
    ''' The heatmap settings are held as properties, and MakeHeatmap takes no arguments, so the
    ''' index, range, increment and colors must be set before MakeHeatmap is called.
    ''' </summary>
    Property HeatmapParameterIndex() As Integer
    Property HeatmapParameterMinimum() As Single
    Property HeatmapParameterMaximum() As Single
    Property HeatmapParameterIncrement() As Single
    Property HeatmapLowColor() As Color
    Property HeatmapMiddleColor() As Color
    Property HeatmapHighColor() As Color
    Sub MakeHeatmap()

    ReadOnly Property ParameterUsesUnit(ByVal nIndex As Integer) As Boolean
    ''' <summary>
    ''' afMaxParm is ByRef, so the implementation may replace the caller's array; the result is an
    ''' Integer count.
    ''' </summary>
    Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
    ''' <summary>
    ''' Returns Boolean and passes the reason back through sErrorDescription, so a caller can show
    ''' the message when validation fails.
    ''' </summary>
    Function ValidParameters(ByRef sErrorDescription As String) As Boolean

    ReadOnly Property NumLines() As Integer   'Indexed from zero
    ReadOnly Property LineName(ByVal nIndex As Integer) As String
    ReadOnly Property LineStyleDefault(ByVal nIndex As Integer) As enuLineStyle
    ReadOnly Property LineWidthDefault(ByVal nIndex As Integer) As Short
    Property LineStyle(ByVal nIndex As Integer) As enuLineStyle
    Property LineWidth(ByVal nIndex As Integer) As Short
    ReadOnly Property PlotType() As enuPlotType

    ReadOnly Property SupportsHeatmap() As Boolean

    ''' <summary>
    ''' Symbol, Country, Exchange and SymbolType are read-only, so this call is the only way to
    ''' change them through this interface.
    ''' </summary>
    Sub SetSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)

    ReadOnly Property Symbol() As String
    ReadOnly Property Country() As String
    ReadOnly Property Exchange() As String
    ReadOnly Property SymbolType() As enuSymbolType
    Function CompareTo(ByVal oPlottable As INSPlottable) As Integer

    ReadOnly Property ShortNameParam() As String

    ''' <summary>
    ''' Settable link to a CSystemPlotBase owner, so the owner can be assigned after the plottable
    ''' is created.
    ''' </summary>
    Property Parent() As CSystemPlotBase

    ' Used for crosshair values
    Property CrosshairValue() As Single

    ''' <summary>
    ''' Not part of IDisposable, so callers must call it explicitly; a Using block will not.
    ''' </summary>
    Sub Dispose()

End Interface
