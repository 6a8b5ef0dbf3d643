' Listener for analysis results. NotifyVote reports current and previous signals for one symbol,
' timeframe, profile and strategy. NotifyPattern delivers pattern info, and NotifyThrottle carries
' no data.
Imports System.Runtime.InteropServices

<Guid("93D87377-0031-46FF-A61F-48632E646712")> _
Public Interface INSAnalyzeNotify

    ReadOnly Property Name() As String
    ''' <summary>
    ''' Each signal arrives three ways, as Integer, OP Integer and enuSignals value, for both
    ''' current and previous.
    ''' </summary>
    Sub NotifyVote(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sProfile As String, ByVal sStrategy As String, ByVal nCurrentSignal As Integer, ByVal nCurrentAdv As Short, ByVal nPreviousSignal As Integer, ByVal nPreviousAdv As Short, ByVal nCurrentSignalOP As Integer, ByVal nPreviousSignalOP As Integer, ByVal nCurrentSignalEnum As enuSignals, ByVal nPrevSignalEnum As enuSignals)
    ''' <summary>
    ''' tPatternInfo is ByRef, so the listener may replace the caller's array.
    ''' </summary>
    Sub NotifyPattern(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sProfile As String, ByRef tPatternInfo() As TypePatternInfo)
    Sub NotifyThrottle()

End Interface
