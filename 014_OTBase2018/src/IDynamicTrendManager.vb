' Holds the collection of dynamic trends. It loads them from a path and saves, compiles and edits
' them, with lookup by name through the default indexer or TryGetTrend. CodeTimeframe and
' DecodeTimeframe turn a periodicity and compression into a string code and back. ExtractDrawInfo
' unpacks a trend data string for the active timeframe into colors and values.
Imports System.Runtime.InteropServices

<Guid("E6CDE070-018A-4F23-82D9-188C73566448")> _
Public Interface IDynamicTrendManager

    Property DefaultTrend() As String
    ReadOnly Property Trends() As System.Collections.Generic.IList(Of IDynamicTrend)
    Default ReadOnly Property Trend(ByVal sName As String) As IDynamicTrend

    Sub Load(ByVal sPath As String)
    Sub Save()
    Sub Compile()
    Sub Dispose()
    Function Edit() As Boolean
    ''' <summary>
    ''' Try-style lookup: the trend comes back in ByRef oTrend and the Boolean gives the status.
    ''' </summary>
    Function TryGetTrend(ByVal sName As String, ByRef oTrend As IDynamicTrend) As Boolean
    Function CodeTimeframe(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As String
    Function DecodeTimeframe(ByVal sCode As String, ByRef nPeriodicity As enuPeriodicity, ByRef nCompression As Short) As Boolean
    Function ExtractDrawInfo(ByVal nActivePeriodicity As enuPeriodicity, ByVal nActiveCompression As Integer, ByVal sDynamicTrendData As String, ByRef bDisplayNumericValues As Boolean, ByRef anColors() As Integer, ByRef anValues() As Integer) As Integer

End Interface
