Option Explicit On 
Option Strict On
Imports System.Runtime.InteropServices

''' <summary>
''' Interface for indicators, trading signals and stops that allows customization of the way the indicator/signal/stop 
''' is calculated and also allows for information to be utilized by the chart component for display.
''' </summary>
''' <remarks></remarks>
<Guid("663BA8A7-0B9B-4878-A215-BC4ED328E1B3")> _
Public Interface INSPlottable

    '---------------- Identification properties
    ''' <summary>
    ''' ID of an indicator/signal/stop in the Nightshift Indicator Library or -1 if this is a custom one.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property LibraryID() As Integer
    ''' <summary>
    ''' True if indicator if proprietary per Nightshift license.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property Proprietary() As Boolean
    ''' <summary>
    ''' Returns or sets if the indicator/signal/stop is enabled
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property Enabled() As Boolean
    ''' <summary>
    ''' Short name of an indicator, signal, or stop. Example: "ADX", "RSIvsMA", "ADXrCriterion".  
    ''' Does not include the class name that appears at the beginning of the ProgID in the form "indADX"
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property ShortName() As String
    ''' <summary>
    ''' Returns the abbreviation used for characterizing this plottable. 
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property Abbreviation() As String
    ''' <summary>
    ''' Returns the full name (description) for the current indicator or technical tool. 
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property Description() As String
    ''' <summary>
    ''' Brief summary of the indicator for quick reference
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property Summary() As String
    ''' <summary>
    ''' Returns true if the current object is based on a trading signal
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property SignalsBased() As Boolean

    '------------ Parameters
    ''' <summary>
    ''' Returns or sets the number of parameters used in the plottable
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property NumParameters() As Integer
    ''' <summary>
    ''' Returns the current type of parameter value by index
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property ParameterType(ByVal nIndex As Integer) As enuParamType
    ''' <summary>
    ''' Returns or sets the current value of the parameter
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property ParameterValue(ByVal nIndex As Integer) As Single
    ''' <summary>
    ''' Returns or sets the current value of the parameter as string, not necessarily identical to what
    ''' is saved in the property bag since for enumerators, empty bag may have meaning of the default value.
    ''' Setting a null value will set to the default.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property ParameterValueString(ByVal nIndex As Integer) As String
    ''' <summary>
    ''' Returns fixed representation of this parameter such as "Period" or "S &lt;-&gt; V"
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property ParameterFixedValueString(ByVal nIndex As Integer) As String
    ''' <summary>
    ''' Returns if this parameter should be optimized by default 
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property ParameterOptimized(ByVal nIndex As Integer) As Boolean
    ''' <summary>
    ''' Return minimum value to represent this parameter at (for numeric parameters only)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property ParameterMinValue(ByVal nIndex As Integer) As Single
    ''' <summary>
    ''' Return maximum value to represent this parameter at (for numeric parameters only)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property ParameterMaxValue(ByVal nIndex As Integer) As Single
    ''' <summary>
    ''' Parameter increment value to be used for optimization
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property ParameterIncrementValue(ByVal nIndex As Integer) As Single
    ''' <summary>
    ''' Represents a fixed parameter value. Mainly used for yes/no options
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property ParameterFixedValue(ByVal nIndex As Integer) As Single
    ''' <summary>
    ''' Display minimum value to be used (optionally redefined by indicators)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property ParameterDisplayMin(ByVal nIndex As Integer) As Single
    ''' <summary>
    ''' Display maximum value to be used (optionally redefined by indicators)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property ParameterDisplayMax(ByVal nIndex As Integer) As Single
    ''' <summary>
    ''' Returns string representing optional enumeration. Returns number of elements
    ''' </summary>
    ''' <param name="nIndex"></param>
    ''' <param name="anValues"></param>
    ''' <param name="asNames"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function ParameterDisplayEnum(ByVal nIndex As Integer, ByRef anValues() As Integer, ByRef asNames() As String) As Integer
    ''' <summary>
    ''' Returns bool indicating if this parameter uses units or not
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property ParameterUsesUnit(ByVal nIndex As Integer) As Boolean
    ''' <summary>
    ''' Calculates maximum warm-up period. Also returns array of the maximum parameters by index
    ''' </summary>
    ''' <param name="afMaxParm"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
    ''' <summary>
    ''' Ensures parameters are valid against other parameters and against other criteria
    ''' </summary>
    ''' <param name="sErrorDescription"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function ValidParameters(ByRef sErrorDescription As String) As Boolean


    '------- Plotting properties
    ''' <summary>
    ''' Returns number of plot lines for this plottable
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property NumLines() As Integer
    ''' <summary>
    ''' Returns the name of a plot line for a given index. For user-defined indicators not stored 
    ''' in library returns default value.
    ''' </summary>
    ''' <param name="nIndex"></param>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property LineName(ByVal nIndex As Integer) As String
    ''' <summary>
    ''' Returns the default value of the line style (used for resetting)
    ''' </summary>
    ''' <param name="nIndex"></param>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property LineStyleDefault(ByVal nIndex As Integer) As enuLineStyle
    ''' <summary>
    ''' Returns the default value of the line width (used for resetting)
    ''' </summary>
    ''' <param name="nIndex"></param>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property LineWidthDefault(ByVal nIndex As Integer) As Short
    ''' <summary>
    ''' Returns or sets the line style 
    ''' </summary>
    ''' <param name="nIndex"></param>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property LineStyle(ByVal nIndex As Integer) As enuLineStyle
    ''' <summary>
    ''' Returns or sets the line width
    ''' </summary>
    ''' <param name="nIndex"></param>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property LineWidth(ByVal nIndex As Integer) As Short
    ''' <summary>
    ''' Returns the type of plot that the indicator can be represented in
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property PlotType() As enuPlotType

    '----- Misc None plottable properties
    ''' <summary>
    ''' Sets the symbol information to be referenced by this plottable.
    ''' </summary>
    ''' <param name="sSymbol"></param>
    ''' <param name="sCountry"></param>
    ''' <param name="sExchange"></param>
    ''' <param name="nSymbolType"></param>
    ''' <remarks></remarks>
    Sub SetSymbol(ByVal sSymbol As String, ByVal sCountry As String, _
                  ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    ''' <summary>
    ''' Returns current symbol
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property Symbol() As String
    ''' <summary>
    ''' Returns current symbol's country
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property Country() As String
    ''' <summary>
    ''' Returns current symbol's exchange
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property Exchange() As String
    ''' <summary>
    ''' Returns current symbol's type
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property SymbolType() As enuSymbolType
    ''' <summary>
    ''' Returns if this compares to another indicator (usually by shown value and for optimization purposes)
    ''' </summary>
    ''' <param name="oPlottable"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function CompareTo(ByVal oPlottable As INSPlottable) As Integer
    ''' <summary>
    ''' Short name + oPlottable parameter that makes sense
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property ShortNameParam() As String
    ''' <summary>
    ''' Disposes of any objects created by the plottable.
    ''' </summary>
    ''' <remarks></remarks>
    Sub Dispose()

End Interface
