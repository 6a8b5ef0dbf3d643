' Listener contract that a named receiver implements to be told analysis results for one symbol,
' time frame, profile and strategy.
Imports System.Runtime.InteropServices

<Guid("BD8464F6-9A87-44E9-B260-04C0D14389A1")> _
Public Interface INSAnalyzeNotify

    ReadOnly Property Name() As String

    ''' <summary>
    ''' Carries the current and previous signal values with their Short adv values, plus separate
    ''' current and previous OP signals.
    ''' </summary>
    Sub NotifyVote(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
                ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sProfile As String, ByVal sStrategy As String, _
                ByVal nCurrentSignal As Integer, ByVal nCurrentAdv As Short, ByVal nPreviousSignal As Integer, _
                ByVal nPreviousAdv As Short, ByVal nCurrentSignalOP As Integer, ByVal nPreviousSignalOP As Integer)

    ''' <summary>
    ''' The pattern array is passed ByRef, so an implementation can resize or replace the caller's
    ''' array.
    ''' </summary>
    Sub NotifyPattern(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
                    ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sProfile As String, ByRef tPatternInfo() As TypePatternInfo)

End Interface
