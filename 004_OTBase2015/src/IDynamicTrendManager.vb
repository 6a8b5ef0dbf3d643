' Declares dynamic-trend definitions and the manager that holds them. The manager is loaded from a
' path, saved, compiled and edited. It hands out IDynamicTrend objects by name through a default
' indexer, TryGetTrend or the Trends list. Each trend carries formula, timeframe, segment, scaling
' and color settings and yields colors through GetColors and ConvertValuesToColors, while
' timeframes travel as strings built by CodeTimeframe and parsed by DecodeTimeframe.
Imports System.Collections.Generic
Imports System.Runtime.InteropServices
Imports COPPlugins
Imports OpenTick

<Guid("79340A2E-7D95-4BDC-A242-D114D6B9336E")> _
Public Interface IDynamicTrend
    Property Name() As String
    Property Formula() As String
    Property UseSymbol() As Boolean
    Property Symbol() As String
    Property Timeframe() As Integer
    Property Segments() As Integer
    Property SegmentTimeframe() As Integer
    Property Method() As CIndicatorLibBase.enuDynamicTrendMethod
    Property LowColor() As System.Drawing.Color
    Property MiddleColor() As System.Drawing.Color
    Property HighColor() As System.Drawing.Color
    Property SegmentsToDisplay() As Integer
    Property SegmentsToSortOn() As Integer
    Property DisplayNumericValues() As Boolean
    Property AutomaticScaling() As Boolean
    Property AutomaticBars() As Integer
    Property MinimumValue() As Single
    Property MaximumValue() As Single

    ''' <summary>
    ''' Both outputs are ByRef: the colors come back as one String and the sort value as a Single,
    ''' alongside the Boolean result.
    ''' </summary>
    Function GetColors(ByVal oDP As CNSDPBase, ByVal oSegmentDP As CNSDPBase, ByRef sColors As String, ByRef fSortValue As Single) As Boolean
    Function ConvertValuesToColors(ByVal anValues() As Integer, ByRef anColors() As Integer) As Boolean
End Interface

<Guid("CB25B664-3E81-4F71-BA41-EBA51DA66574")> _
Public Interface IDynamicTrendManager
    Property DefaultTrend() As String

    ReadOnly Property Trends() As IList(Of IDynamicTrend)
    Default ReadOnly Property Trend(ByVal sName As String) As IDynamicTrend

    Sub Load(ByVal sPath As String)
    ''' <summary>
    ''' Save takes no path, so the caller does not choose where it writes.
    ''' </summary>
    Sub Save()
    Sub Compile()
    ''' <summary>
    ''' Dispose is a plain member rather than IDisposable, so a Using block will not call it;
    ''' callers must call it explicitly.
    ''' </summary>
    Sub Dispose()

    Function Edit() As Boolean
    Function TryGetTrend(ByVal sName As String, ByRef oTrend As IDynamicTrend) As Boolean

    Function CodeTimeframe(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As String
    Function DecodeTimeframe(ByVal sCode As String, ByRef nPeriodicity As enuPeriodicity, ByRef nCompression As Short) As Boolean
    Function ExtractDrawInfo(ByVal nActivePeriodicity As enuPeriodicity, ByVal nActiveCompression As Integer, ByVal sDynamicTrendData As String, ByRef bDisplayNumericValues As Boolean, ByRef anColors() As Integer, ByRef anValues() As Integer) As Integer

End Interface
