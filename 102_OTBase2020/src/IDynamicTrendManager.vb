Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices
Imports System.Collections.Generic


''' <summary>
''' The Guid fixes the COM identity. Dispose is declared as a plain Sub, not inherited from
''' IDisposable, so a Using block cannot be written against this interface type. Codes from
''' CodeTimeframe are meant to be read back by DecodeTimeframe, so change both together.
''' </summary>
<Guid("4269E7BD-7123-4EB1-B9A7-5BC0AF18B040")>
Public Interface IDynamicTrendManager


#Region "Properties"

    ''' <summary>
    ''' Holds a trend name, the same kind of key the default Trend(sName) property and TryGetTrend
    ''' take.
    ''' </summary>
    Property DefaultTrend() As String

    ''' <summary>
    ''' ReadOnly only stops the list reference being replaced. IList itself still exposes Add and
    ''' Remove.
    ''' </summary>
    ReadOnly Property Trends() As IList(Of IDynamicTrend)

    ''' <summary>
    ''' Default indexable property for Trend
    ''' </summary>
    ''' <param name="sName"></param>
    ''' <value>The specific IDynamicTrend object</value>
    ''' <returns>The IDynamic object</returns>
    ''' <remarks></remarks>
    Default ReadOnly Property Trend(ByVal sName As String) As IDynamicTrend

#End Region


#Region "Methods"
    ''' <summary>
    ''' Load takes a path. Save has none, so the location must already be known to the
    ''' implementation.
    ''' </summary>
    Sub Load(ByVal sPath As String)
    Sub Save()

    ''' <summary>
    ''' It compiles and calculates the trends
    ''' </summary>
    ''' <remarks></remarks>
    Sub Compile()

    ''' <summary>
    ''' Dispose trend (release resources)
    ''' </summary>
    ''' <remarks></remarks>
    Sub Dispose()

    ''' <summary>
    ''' Launches a trend edition window
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function Edit() As Boolean

    ''' <summary>
    ''' Tries to get a trend collection item
    ''' </summary>
    ''' <param name="sName"></param>
    ''' <param name="oTrend"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function TryGetTrend(ByVal sName As String, ByRef oTrend As IDynamicTrend) As Boolean

    ''' <summary>
    ''' Builds a custom unique code for a timeframe. Include it in the rule strings. 
    ''' </summary>
    ''' <param name="nPeriodicity"></param>
    ''' <param name="nCompression"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function CodeTimeframe(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As String

    ''' <summary>
    ''' Maps a timeframe code with the original periodicity and compression
    ''' </summary>
    ''' <param name="sCode"></param>
    ''' <param name="nPeriodicity"></param>
    ''' <param name="nCompression"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function DecodeTimeframe(ByVal sCode As String, ByRef nPeriodicity As enuPeriodicity, ByRef nCompression As Short) As Boolean

    ''' <summary>
    ''' Extracts all draw information for Dynamic Trends from the vStartCol
    ''' </summary>
    ''' <param name="nActivePeriodicity"></param>
    ''' <param name="nActiveCompression"></param>
    ''' <param name="sDynamicTrendData"></param>
    ''' <param name="bDisplayNumericValues"></param>
    ''' <param name="anColors"></param>
    ''' <param name="anValues"></param>
    ''' <returns>The number of columns to advance</returns>
    ''' <remarks></remarks>
    Function ExtractDrawInfo(ByVal nActivePeriodicity As enuPeriodicity, ByVal nActiveCompression As Integer,
                             ByVal sDynamicTrendData As String,
                             ByRef bDisplayNumericValues As Boolean,
                             ByRef anColors() As Integer,
                             ByRef anValues() As Integer) As Integer

#End Region


End Interface
