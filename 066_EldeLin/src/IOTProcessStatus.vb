' Status sink that a running process reports into. It sets major text and percentages, done and
' cancel flags, and timing and debug figures, and it uses PauseQueue, DoEvents and PauseDataServer
' to hold queued work or the data server while it runs.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("3904DEAA-1FD9-407B-AF98-376305771E93")> _
Public Interface IOTProcessStatus
    ' process status
    Sub ProcessError(ByVal sErrorMessage As String)
    Property ProcessMajor() As String
    Property LockProcessMajor() As Boolean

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
    ''' Timings are given in milliseconds as Int32.
    ''' </summary>
    Sub AnalyzeTime(ByVal nNumMiliSeconds As Int32)

    Sub PatternsTime(ByVal nNumMiliSeconds As Int32)

    Sub DebugStats(ByVal sStats As String)

    Sub RTTimeSinceLastUpdate(ByVal nNumSecond As Int32)
End Interface
