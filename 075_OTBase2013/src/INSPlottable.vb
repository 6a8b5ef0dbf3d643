''' <summary>
''' Declares two Guid-tagged contracts for plottable objects. INSPlottableSettings exposes parameter
''' and line settings as whole arrays and, for all but parameter values, as per-index reads.
''' INSPlottable is the full read/write surface: identity strings, per-index parameter type, value,
''' range, increment and display bounds, heatmap bounds and colours, line styling with defaults, the
''' bound symbol and a CSystemPlotBase parent. Every indexed member takes an Integer nIndex.
''' </summary>
<System.Runtime.InteropServices.Guid("41FE5B83-7F56-4810-88CD-5B91690D071C")> _
Public Interface INSPlottableSettings
    ReadOnly Property ArrParameterValue() As Single()
    ReadOnly Property ArrParameterValueString() As String()
    ReadOnly Property ParameterValueString(ByVal nIndex As Integer) As String
    ReadOnly Property ArrParameterType() As enuParamType()
    ReadOnly Property ParameterType(ByVal nIndex As Integer) As enuParamType
    ReadOnly Property ArrLineColor() As Integer()
    ReadOnly Property LineColor(ByVal nIndex As Integer) As Integer
    ReadOnly Property ArrLineStyle() As enuLineStyle()
    ReadOnly Property LineStyle(ByVal nIndex As Integer) As enuLineStyle
    ReadOnly Property ArrLineWidth() As Short()
    ReadOnly Property LineWidth(ByVal nIndex As Integer) As Short
End Interface
''' <summary>
''' The fixed Guid is the COM interface identifier, so clients built against it stop matching if it
''' or the member order changes.
''' </summary>
<System.Runtime.InteropServices.Guid("1B6C1CE6-7A21-4575-B724-16EC2F96349D")> _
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
    ''' NumParameters is writable here, unlike NumLines, so the parameter count can be changed
    ''' through the interface; the brackets do not change the member name.
    ''' </summary>
    Property [NumParameters]() As Integer
    ReadOnly Property ParameterType(ByVal nIndex As Integer) As enuParamType
    Property ParameterValue(ByVal nIndex As Integer) As Single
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
    ''' Besides its Integer result, this hands back two ByRef arrays, anValues and asNames, for the
    ''' parameter at nIndex.
    ''' </summary>
    Function ParameterDisplayEnum(ByVal nIndex As Integer, ByRef anValues() As Integer, ByRef asNames() As String) As Integer
    Property HeatmapParameterIndex() As Integer
    Property HeatmapParameterMinimum() As Single
    Property HeatmapParameterMaximum() As Single
    Property HeatmapParameterIncrement() As Single
    Property HeatmapLowColor() As System.Drawing.Color
    Property HeatmapMiddleColor() As System.Drawing.Color
    Property HeatmapHighColor() As System.Drawing.Color
    Sub MakeHeatmap()
    ReadOnly Property ParameterUsesUnit(ByVal nIndex As Integer) As Boolean
    ''' <summary>
    ''' The ByRef afMaxParm array lets the implementation fill or replace an array of Single values
    ''' alongside the Integer result.
    ''' </summary>
    Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
    ''' <summary>
    ''' Any failure text comes back through the ByRef sErrorDescription alongside the Boolean
    ''' result.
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
    ''' <summary>
    ''' Symbol, Country, Exchange and SymbolType are read-only here, so within this interface
    ''' SetSymbol is the one way to set them.
    ''' </summary>
    Sub SetSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    ReadOnly Property Symbol() As String
    ReadOnly Property Country() As String
    ReadOnly Property Exchange() As String
    ReadOnly Property SymbolType() As enuSymbolType
    Function CompareTo(ByVal oPlottable As INSPlottable) As Integer
    ReadOnly Property ShortNameParam() As String
    Property Parent() As CSystemPlotBase
    Property CrosshairValue() As Single
    Sub Dispose()
End Interface
