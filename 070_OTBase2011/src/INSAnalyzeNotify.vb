' Callback contract through which analysis results for one symbol, periodicity, compression and
' profile are pushed to a named listener, either as vote signals or as an array of pattern
' records.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("72D1C981-5A72-4730-B6B2-A82211908E1F")> _
Public Interface INSAnalyzeNotify
    ReadOnly Property Name() As String

    Sub NotifyVote(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sProfile As String, ByVal sStrategy As String, ByVal nCurrentSignal As Integer, ByVal nCurrentAdv As Short, ByVal nPreviousSignal As Integer, ByVal nPreviousAdv As Short, ByVal nCurrentSignalOP As Integer, ByVal nPreviousSignalOP As Integer)
    ''' <summary>
    ''' tPatternInfo is a ByRef array, so the listener can resize or replace the caller's array
    ''' variable.
    ''' </summary>
    Sub NotifyPattern(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sProfile As String, ByRef tPatternInfo() As TypePatternInfo)
End Interface
