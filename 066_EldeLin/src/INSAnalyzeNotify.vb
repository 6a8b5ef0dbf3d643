' Declares a COM-visible listener contract. An implementer reports a Name and receives signal
' votes, detected patterns and a parameterless throttle notice. Votes and patterns are keyed by
' instrument, periodicity, compression and profile, and each vote carries the current and previous
' signal as an integer, an OP variant and an enuSignals value.
Imports System.Runtime.InteropServices

<Guid("D29C47A5-CC24-4945-9E3D-ADD5EC2A4395")> _
Public Interface INSAnalyzeNotify
    ' This interface allows new applications to register into the main analysis engine
    ' classes. This concept is already used in OSDayTradeLS (See CNotStops for example)

    ReadOnly Property Name As String

    ' Notify methods
    Sub NotifyVote(ByVal sSymbol As String, _
                   ByVal sCountry As String, _
                   ByVal sExchange As String, _
                   ByVal nSymbolType As enuSymbolType, _
                   ByVal nPeriodicity As enuPeriodicity, _
                   ByVal nCompression As Short, _
                   ByVal sProfile As String, _
                   ByVal sStrategy As String, _
                   ByVal nCurrentSignal As Integer, _
                   ByVal nCurrentAdv As Short, _
                   ByVal nPreviousSignal As Integer, _
                   ByVal nPreviousAdv As Short, _
                   ByVal nCurrentSignalOP As Integer, _
                   ByVal nPreviousSignalOP As Integer, _
                   ByVal nCurrentSignalEnum As enuSignals, _
                   ByVal nPrevSignalEnum As enuSignals)

    ''' <summary>
    ''' Patterns arrive as a TypePatternInfo array passed ByRef, so an implementation can replace or
    ''' resize the caller's array as well as read its elements.
    ''' </summary>
    Sub NotifyPattern(ByVal sSymbol As String, _
                      ByVal sCountry As String, _
                      ByVal sExchange As String, _
                      ByVal nSymbolType As enuSymbolType, _
                      ByVal nPeriodicity As enuPeriodicity, _
                      ByVal nCompression As Short, _
                      ByVal sProfile As String, _
                      ByRef tPatternInfo() As TypePatternInfo)

    ''' <summary>
    ''' Carries no arguments, so any state the implementer needs when handling it must already be
    ''' held on the implementing object.
    ''' </summary>
    Sub NotifyThrottle()

End Interface
