' Callback contract through which analysis results are pushed to a named listener. NotifyVote
' reports current and previous signals for one instrument, keyed by symbol, country, exchange and
' type, plus periodicity, compression, profile and strategy. Each signal arrives in three forms:
' an Integer paired with a Short, an OP Integer and an enuSignals value. NotifyPattern hands over
' an array of TypePatternInfo records ByRef, so a listener can replace the caller's array, and
' NotifyThrottle carries no data. The GUID fixes the interface identity for COM callers, so member
' order and signatures must stay unchanged.
Imports System.Runtime.InteropServices

''--------------------------------------------------------------------------------------------------
'' INSAnalyzeNotify
''--------------------------------------------------------------------------------------------------
<Guid("0E40EF66-0767-4C40-B902-5CA5267C1404")> _
Public Interface INSAnalyzeNotify

#Region "Properties"

	''' <summary>
	''' Read-only here, so any name change has to come from the implementing object itself.
	''' </summary>
	ReadOnly Property Name() As String

#End Region

#Region "Methods"

	''--------------------------------------------------------------------------------------------------------
	'' NOTIFY ON VOTE
	''--------------------------------------------------------------------------------------------------------
	Sub NotifyVote(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sProfile As String, ByVal sStrategy As String, ByVal nCurrentSignal As Integer, ByVal nCurrentAdv As Short, ByVal nPreviousSignal As Integer, ByVal nPreviousAdv As Short, ByVal nCurrentSignalOP As Integer, ByVal nPreviousSignalOP As Integer, ByVal nCurrentSignalEnum As enuSignals, ByVal nPrevSignalEnum As enuSignals)

	''--------------------------------------------------------------------------------------------------------
	'' NOTIFY ON PATTERN
	''--------------------------------------------------------------------------------------------------------
	Sub NotifyPattern(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sProfile As String, ByRef tPatternInfo() As TypePatternInfo)

	''--------------------------------------------------------------------------------------------------------
	'' NOTIFY ON EXIT
	''--------------------------------------------------------------------------------------------------------
	Sub NotifyThrottle()

#End Region

End Interface
