' Declares a progress sink: a major caption, overall and minor percentages as Single, done and
' cancel flags, error reporting, pausing of the queue and data server, and timing and debug
' reports.
Imports System
Imports System.Runtime.InteropServices

<Guid("03F736D3-0160-4A55-B087-001239D7BB7B")> Public Interface IOTProcessStatus
    Sub ProcessError(ByVal sErrorMessage As String)
    Property ProcessMajor() As String
    Property ProcessPercent() As Single
    Property ProcessMinorPercent() As Single
    Property ProcessIsDone() As Boolean
    Property ProcessIsCanceled() As Boolean
    Property ProcessIsCancelable() As Boolean
    Sub CancelProcess()
    Property GameSymbol() As String
    Sub PauseQueue(ByVal bPause As Boolean)
    Sub DoEvents(ByVal bPauseQueue As Boolean)
    Sub PauseDataServer(ByVal bPause As Boolean)
    ''' <summary>
    ''' AnalyzeTime and PatternsTime take milliseconds, while RTTimeSinceLastUpdate takes seconds.
    ''' </summary>
    Sub AnalyzeTime(ByVal nNumMiliSeconds As Integer)
    Sub PatternsTime(ByVal nNumMiliSeconds As Integer)
    Sub DebugStats(ByVal sStats As String)
    Sub RTTimeSinceLastUpdate(ByVal nNumSecond As Integer)
End Interface
