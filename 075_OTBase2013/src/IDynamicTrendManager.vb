Option Strict Off
Option Explicit On

Imports System.Collections.Generic

''' <summary>
''' Interface to be used for DynamicTrend Manager
''' </summary>
<System.Runtime.InteropServices.Guid("04C93D25-789C-42ff-9E6A-D9244E810F59")>
Public Interface IDynamicTrendManager

    ''' <summary>
    ''' DefaultTrend is a name, not an object; to get the trend itself, pass it to the default Trend
    ''' property or to TryGetTrend.
    ''' </summary>
    Property DefaultTrend() As String

    ReadOnly Property Trends() As IList(Of IDynamicTrend)

    Default ReadOnly Property Trend(ByVal sName As String) As IDynamicTrend

    Sub Load(ByVal sPath As String)

    Sub Save()

    Sub Compile()

    ''' <summary>
    ''' Dispose is declared here, not inherited from IDisposable, so a Using block cannot take this
    ''' interface.
    ''' </summary>
    Sub Dispose()

    Function Edit() As Boolean

    ''' <summary>
    ''' The Boolean result lets a caller test a name before using oTrend, which comes back ByRef.
    ''' </summary>
    Function TryGetTrend(ByVal sName As String, ByRef oTrend As IDynamicTrend) As Boolean

    Function CodeTimeframe(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As String

    ''' <summary>
    ''' Periodicity and compression come back through the ByRef arguments; the Boolean result is the
    ''' only parse status.
    ''' </summary>
    Function DecodeTimeframe(ByVal sCode As String, ByRef nPeriodicity As enuPeriodicity, ByRef nCompression As Short) As Boolean

    ''' <summary>
    ''' extract from a string (sDynamicTrendData) the data to draw the dynamic trend
    ''' </summary>
    ''' <param name="nActivePeriodicity">nCompression and nPeriodicity : the current timeframe</param>
    ''' <param name="sDynamicTrendData">the string to parse</param>
    ''' <param name="bDisplayNumericValues">numeric data or colors ??</param>
    ''' <param name="anColors">the colors to display</param>
    ''' <param name="anValues">the values to display</param>
    ''' <returns>The number of subcolumns extracted</returns>
    Function ExtractDrawInfo(ByVal nActivePeriodicity As enuPeriodicity, ByVal nActiveCompression As Integer, ByVal sDynamicTrendData As String, ByRef bDisplayNumericValues As Boolean, ByRef anColors() As Integer, ByRef anValues() As Integer) As Integer

End Interface
