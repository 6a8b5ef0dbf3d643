' Callback contract for receivers of analysis results: voting signals, pattern information and a
' throttle notice, each receiver identified by Name.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("C1C8B001-9D81-4E0F-B517-7F1A4C3B0EF2")> _
Public Interface INSAnalyzeNotify

    ReadOnly Property Name() As String

    ''' <summary>
    ''' Each symbol and timeframe carries both its current and previous signal values, each in raw
    ''' integer form and as enuSignals, so a receiver can detect a change without keeping state of
    ''' its own.
    ''' </summary>
    Sub NotifyVote(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sProfile As String, ByVal sStrategy As String, ByVal nCurrentSignal As Integer, ByVal nCurrentAdv As Short, ByVal nPreviousSignal As Integer, ByVal nPreviousAdv As Short, ByVal nCurrentSignalOP As Integer, ByVal nPreviousSignalOP As Integer, ByVal nCurrentSignalEnum As enuSignals, ByVal nPrevSignalEnum As enuSignals)

    'new method to notify data collection agents of patterns
    Sub NotifyPattern(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sProfile As String, ByRef tPatternInfo() As TypePatternInfo)

    Sub NotifyThrottle()

End Interface
