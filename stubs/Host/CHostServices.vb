''' <summary>
''' The host's mouse pointer (goMouse). A console host has no pointer to change, so every call is a no-op.
''' </summary>
Public Class CHostMouse
    Implements INSMouse

    Public Sub Busy() Implements INSMouse.Busy
    End Sub
    Public Sub Done() Implements INSMouse.Done
    End Sub
    Public Sub Reset() Implements INSMouse.Reset
    End Sub
    Public Sub HourGlass() Implements INSMouse.HourGlass
    End Sub
    Public Sub AddNotify(ByVal oMouseCB As INSMouseCB, ByVal sKey As String) Implements INSMouse.AddNotify
    End Sub
    Public Sub RemoveNotify(ByVal sKey As String) Implements INSMouse.RemoveNotify
    End Sub

    Public Property DefaultMousePointer() As enuMousePointers Implements INSMouse.DefaultMousePointer
    Public Property MouseIcon() As Cursor Implements INSMouse.MouseIcon
    Public Property Pointer() As enuMousePointers Implements INSMouse.Pointer
    Public Property Dragging() As Boolean Implements INSMouse.Dragging
    Public Property DropSupported() As Boolean Implements INSMouse.DropSupported
    Public Property Locked() As Boolean Implements INSMouse.Locked
End Class

''' <summary>
''' The host's process status bar (goProcess). Nothing is shown and nothing is ever canceled.
''' </summary>
Public Class CHostProcess
    Implements IOTProcessStatus

    Public Property ProcessMajor() As String Implements IOTProcessStatus.ProcessMajor
    Public Property LockProcessMajor() As Boolean Implements IOTProcessStatus.LockProcessMajor
    Public Property ProcessPercent() As Single Implements IOTProcessStatus.ProcessPercent
    Public Property ProcessMinorPercent() As Single Implements IOTProcessStatus.ProcessMinorPercent
    Public Property ProcessIsDone() As Boolean Implements IOTProcessStatus.ProcessIsDone
    Public Property ProcessIsCanceled() As Boolean Implements IOTProcessStatus.ProcessIsCanceled
    Public Property ProcessIsCancelable() As Boolean Implements IOTProcessStatus.ProcessIsCancelable
    Public Property GameSymbol() As String Implements IOTProcessStatus.GameSymbol

    Public Sub ProcessError(ByVal sErrorMessage As String) Implements IOTProcessStatus.ProcessError
    End Sub
    Public Sub CancelProcess() Implements IOTProcessStatus.CancelProcess
    End Sub
    Public Sub PauseQueue(ByVal bPause As Boolean) Implements IOTProcessStatus.PauseQueue
    End Sub
    Public Sub DoEvents(ByVal bPauseQueue As Boolean) Implements IOTProcessStatus.DoEvents
    End Sub
    Public Sub PauseDataServer(ByVal bPause As Boolean) Implements IOTProcessStatus.PauseDataServer
    End Sub
    Public Sub AnalyzeTime(ByVal nNumMiliSeconds As Integer) Implements IOTProcessStatus.AnalyzeTime
    End Sub
    Public Sub PatternsTime(ByVal nNumMiliSeconds As Integer) Implements IOTProcessStatus.PatternsTime
    End Sub
    Public Sub DebugStats(ByVal sStats As String) Implements IOTProcessStatus.DebugStats
    End Sub
    Public Sub RTTimeSinceLastUpdate(ByVal nNumSecond As Integer) Implements IOTProcessStatus.RTTimeSinceLastUpdate
    End Sub
End Class
