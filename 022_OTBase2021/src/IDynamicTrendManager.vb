' Loads, edits, compiles and saves the named dynamic trends, which are found by name through the
' indexer or TryGetTrend. CodeTimeframe and DecodeTimeframe turn a timeframe into a string and
' back. ExtractDrawInfo unpacks stored trend data for the active timeframe.
Imports System.Runtime.InteropServices

<GuidAttribute("4A28A8B6-F685-4421-9BE1-00A43EDE25A4")> _
Public Interface IDynamicTrendManager

    Property DefaultTrend() As String
    ReadOnly Property Trends() As System.Collections.Generic.IList(Of IDynamicTrend)
    Default ReadOnly Property Trend(ByVal sName As String) As IDynamicTrend

    Sub Load(ByVal sPath As String)
    Sub Save()
    Sub Compile()
    ''' <summary>
    ''' Dispose is declared here without inheriting IDisposable, so a Using block cannot take this
    ''' type.
    ''' </summary>
    Sub Dispose()
    Function Edit() As Boolean

    Function TryGetTrend(ByVal sName As String, ByRef oTrend As IDynamicTrend) As Boolean

    Function CodeTimeframe(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As String
    Function DecodeTimeframe(ByVal sCode As String, ByRef nPeriodicity As enuPeriodicity, ByRef nCompression As Short) As Boolean

    Function ExtractDrawInfo(ByVal nActivePeriodicity As enuPeriodicity, ByVal nActiveCompression As Integer, ByVal sDynamicTrendData As String, ByRef bDisplayNumericValues As Boolean, ByRef anColors() As Integer, ByRef anValues() As Integer) As Integer

End Interface
