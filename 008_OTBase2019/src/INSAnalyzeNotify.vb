' Callback sink for analysis results. Name identifies the listener. NotifyVote delivers one
' strategy's current and previous signal for a symbol, timeframe and profile, and NotifyPattern
' hands over a TypePatternInfo array. NotifyThrottle carries no data.
Option Strict On
Imports System.Runtime.InteropServices

<Guid("275AF47D-7792-4D4B-9259-F7A7699348C9")> _
Public Interface INSAnalyzeNotify
    ReadOnly Property Name() As String
    ''' <summary>
    ''' Each signal arrives twice: as an Integer (with a separate OP Integer) and as an enuSignals
    ''' value, with an advance Short for both current and previous.
    ''' </summary>
    Sub NotifyVote(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sProfile As String, ByVal sStrategy As String, ByVal nCurrentSignal As Integer, ByVal nCurrentAdv As Short, ByVal nPreviousSignal As Integer, ByVal nPreviousAdv As Short, ByVal nCurrentSignalOP As Integer, ByVal nPreviousSignalOP As Integer, ByVal nCurrentSignalEnum As enuSignals, ByVal nPrevSignalEnum As enuSignals)
    Sub NotifyPattern(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sProfile As String, ByRef tPatternInfo() As TypePatternInfo)
    Sub NotifyThrottle()
End Interface
