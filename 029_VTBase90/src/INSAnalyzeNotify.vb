' Defines a named receiver of analysis results: NotifyVote gets current and previous signals for
' one symbol, periodicity, compression, profile and strategy, NotifyPattern gets an array of
' pattern records, and NotifyThrottle takes no arguments.
Option Strict Off
Option Explicit On 

Imports System.Runtime.InteropServices

<Guid("D441CCA5-EF18-47F8-B908-389FDB1259BA")> _
Public Interface INSAnalyzeNotify
	ReadOnly Property Name() As String

	Sub NotifyVote(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sProfile As String, ByVal sStrategy As String, ByVal nCurrentSignal As Integer, ByVal nCurrentAdv As Short, ByVal nPreviousSignal As Integer, ByVal nPreviousAdv As Short, ByVal nCurrentSignalOP As Integer, ByVal nPreviousSignalOP As Integer, ByVal nCurrentSignalEnum As enuSignals, ByVal nPrevSignalEnum As enuSignals)
	''' <summary>
	''' tPatternInfo is passed ByRef, so the receiver can modify or replace the caller's array.
	''' </summary>
	Sub NotifyPattern(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sProfile As String, ByRef tPatternInfo() As TypePatternInfo)

	Sub NotifyThrottle()
End Interface
