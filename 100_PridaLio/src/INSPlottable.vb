Imports System.Runtime.InteropServices
''' <summary>
''' COM identity of the plottable contract; keep the GUID and the member order stable for COM
''' clients.
''' </summary>
<Guid("D5E87E62-BEAD-4A6F-9799-0268B0FCA511")> _
Public Interface INSPlottable

   '// Information pertaining to the library that this indicator is contained in.
   '// This should be set to 0 by the indicator.  The Indicator Library is responsible
   '// for setting the IndicatorID.  For information purposes, a libraryID of 0
   '// indicates that this indicator is part of OR. Otherwise, it represents the system
   '// ID of 3rd party library.
   ReadOnly Property LibraryID() As Integer
   ReadOnly Property Proprietary() As Boolean
   'If true both primary and secondary data streams required
   ReadOnly Property Cloud() As Boolean
   ReadOnly Property Heatmap() As Boolean
   Property Enabled() As Boolean

   '// Object used to provide information on the OptiPort Global object.  This object is used
   '// to provide services such as an array library, indicator library, data extraction from
   '// the internal data cache, messaging, and much more.

   '// Unique identification, "internal" name of the object.  This string value may consist of letters,
   '// numbers, and underscores. It must begin with a letter and may not exceed 80 characters.
   '// For internal use with OptiPort only.
   ReadOnly Property ShortName() As String
   
   ReadOnly Property Abbreviation() As String
   
   '// Description, "external" name of the object.  This string value may consist of letters,
   '// numbers, and underscores. It must begin with a letter and may not exceed 80 characters.
   '// For use with OptiPort user services only, eg. graphing, measures, and systems.
   ReadOnly Property Description() As String
   
   '// Comments for the indicator
   '// This string includes definition, formula, and return values.  It must begin with a letter and may not exceed 20000 characters.
   '// Comments are used for users information, viewable when inserting the indicator
   ReadOnly Property Summary() As String
   
   '// Is the indicator part of the signals engine within OptiPort
   ReadOnly Property SignalsBased() As Boolean

   '// Fixed number of parameters required to invoke an Indicator function.  This number
   '// should reflect the standard industry number of parameters that an indicator
   '// requires.
   Property NumParameters() As Integer

   '//The parameter type will be one of the enuParamType values. A parameter of type None indicates that
   '//the indicator may be requested with Minmax Information. In this case, the paramValue does
   '//not pass a value by reference. It is used to pass back the value back to the calling func
   '//which is either a max or a min value.
ReadOnly Property ParameterType(ByVal nIndex As Integer) As enuParamType
   ''' <summary>
   ''' All the Parameter members below take the same nIndex; the signatures do not bound it, and
   ''' NumParameters gives the count.
   ''' </summary>
   Property ParameterValue(ByVal nIndex As Integer) As Single
   Property ParameterValueString(ByVal nIndex As Integer) As String
   ReadOnly Property ParameterFixedValueString(ByVal nIndex As Integer) As String
   ReadOnly Property ParameterOptimized(ByVal nIndex As Integer) As Boolean
   ReadOnly Property ParameterMinValue(ByVal nIndex As Integer) As Single
   ReadOnly Property ParameterMaxValue(ByVal nIndex As Integer) As Single
   ReadOnly Property ParameterIncrementValue(ByVal nIndex As Integer) As Single
ReadOnly Property ParameterFixedValue(ByVal nIndex As Integer) As Single


   '// Parameter display definition, return the range of UI control defaults for a parameter ID
   ReadOnly Property ParameterDisplayMin(ByVal nIndex As Integer) As Single
   ReadOnly Property ParameterDisplayMax(ByVal nIndex As Integer) As Single

   '// Parameter unit definition, return the array of unit labels and what array index it is currently set to.
   '// Note: This will only be displayed to the user for parameters that are not of type enuParamType.NONE, and whose
   '// enuParamType is enuParamType.Unit.
   Function ParameterDisplayEnum(ByVal nIndex As Integer, ByRef anValues() As Integer, ByRef asNames() As String) As Integer
   ''' <summary>
   ''' The heatmap minimum, maximum and increment are Singles like ParameterValue, while the index
   ''' is an Integer.
   ''' </summary>
   Property HeatmapParameterIndex() as Integer
   Property HeatmapParameterMinimum() as Single
   Property HeatmapParameterMaximum() as Single
   Property HeatmapParameterIncrement() As Single
   
   Property HeatmapLowColor() as System.Drawing.Color
   Property HeatmapMiddleColor() as System.Drawing.Color
   Property HeatmapHighColor() as System.Drawing.Color
   
   Sub MakeHeatmap()
   Sub MakeCloud()

   ReadOnly Property ParameterUsesUnit(ByVal nIndex as Integer) as Boolean
   Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
   
   ''' <summary>
   ''' sErrorDescription is ByRef, so an implementation can hand back a message alongside the
   ''' Boolean.
   ''' </summary>
   Function ValidParameters(ByRef sErrorDescription As String) As Boolean
   ReadOnly Property NumLines() As Integer

   '// Line, Band, Histogram, etc in the window.
   ReadOnly Property LineName(ByVal nIndex As Integer) As String
   ''' <summary>
   ''' The defaults are read-only while LineStyle and LineWidth below can be set, so the defaults
   ''' remain readable after a user change.
   ''' </summary>
   ReadOnly Property LineStyleDefault(ByVal nIndex As Integer) As enuLineStyle
   ReadOnly Property LineWidthDefault(ByVal nIndex As Integer) As Short
   Property LineStyle(ByVal nIndex As Integer) As enuLineStyle
   Property LineWidth(ByVal nIndex As Integer) As Short
   ReadOnly Property PlotType() As enuPlotType
   ReadOnly Property SupportsHeatmap() As Boolean


   '// Set the symbol to which this measure is currently attached
   Sub SetSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
''' <summary>
''' Read-only; SetSymbol is the only member that sets symbol, country, exchange and type, and it
''' sets them together.
''' </summary>
ReadOnly Property Symbol() As String
   ReadOnly Property Country() As String
   ReadOnly Property Exchange() As String
   ReadOnly Property SymbolType() As enuSymbolType

   'Comparison of objects
   Function CompareTo(ByVal oPlottable As INSPlottable) As Integer

   'For Plotting purposes
   ReadOnly Property ShortNameParam() As String


   ''' <summary>
   ''' Typed as the class CSystemPlotBase, not as an interface.
   ''' </summary>
   Property Parent() As CSystemPlotBase
   Property CrosshairValue() As Single

   ''' <summary>
   ''' Declared directly rather than through IDisposable, so a Using block does not apply here
   ''' either.
   ''' </summary>
   Sub Dispose()

End Interface
