' Receiver identified by Name for analysis results: vote changes per security, timeframe, profile
' and strategy, pattern arrays, and an argument-less throttle call.
Imports System.Runtime.InteropServices

<GuidAttribute("420499C2-02E7-4C04-8D00-02EF25576692")> _
Public Interface INSAnalyzeNotify

#Region "Properties"

    ReadOnly Property Name() As String

#End Region

#Region "Methods"
    ''' <summary>
    ''' Both current and previous values are passed for signal, adv and OP, plus both as enuSignals,
    ''' so a receiver can compare them without holding its own earlier state.
    ''' </summary>
    Sub NotifyVote(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sProfile As String, ByVal sStrategy As String, ByVal nCurrentSignal As Integer, ByVal nCurrentAdv As Short, ByVal nPreviousSignal As Integer, ByVal nPreviousAdv As Short, ByVal nCurrentSignalOP As Integer, ByVal nPreviousSignalOP As Integer, ByVal nCurrentSignalEnum As enuSignals, ByVal nPrevSignalEnum As enuSignals)
    Sub NotifyPattern(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sProfile As String, ByRef tPatternInfo() As TypePatternInfo)
    Sub NotifyThrottle()
#End Region

End Interface
