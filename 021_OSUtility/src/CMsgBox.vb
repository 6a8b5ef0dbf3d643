' Shows a message box through MsgBox and, when a window description is given, first installs a CBT
' hook on the current thread so the box is centred over that window when it activates. The
' mtMBoxParams field links the two methods: MessageBox stores the target window and hook handle
' there, and MsgBoxHookProc reads them to centre the box and remove the hook. The hook must be set
' before MsgBox is called, because the box activates inside that call.
Option Explicit On

Imports System.Runtime.InteropServices
Imports EldeLin

''' <summary>
''' COM-visible message box helper. A missing title falls back to a fixed default.
''' </summary>
<ComClass("2B065CC3-3308-4690-8E08-905094B7E7D1", "5F0BE4CE-2A56-410F-BF79-A2DCC13A2B06")> _
Public Class CMsgBox
    
    ''' <summary>
    ''' WH_CBT selects the computer-based-training hook, whose callback gets HCBT_ACTIVATE just
    ''' before a window on the hooked thread is activated.
    ''' </summary>
    Private Const WH_CBT As Int32 = 5
    Private Const GWL_HINSTANCE As Int32 = (-6)
    
    Private Const HCBT_ACTIVATE As Int32 = 5
    
    ''' <summary>
    ''' Set by MessageBox before the hook exists and read by the hook callback for the window to
    ''' centre on and the handle to unhook.
    ''' </summary>
    Private Structure MSGBOX_HOOK_PARAMS
        Friend lHook As Int32
        Friend oWindow As EldeLin.IWindowInfo
    End Structure
    ''' <summary>
    ''' Field order follows the Win32 RECT layout, because GetWindowRect fills it by position.
    ''' </summary>
    Private Structure RECT
        Friend lLeft As Int32
        Friend lTop As Int32
        Friend lRight As Int32
        Friend lBottom As Int32
    End Structure
    ''' <summary>
    ''' For HCBT_ACTIVATE, the second argument carries the handle of the window being activated.
    ''' </summary>
    Private Delegate Function MsgBoxHookCB(ByVal uMsg As Int32, ByVal lWindowParam As IntPtr, ByVal lParam As Int32) As Int32
    Private mtMBoxParams As MSGBOX_HOOK_PARAMS
    
    Private Declare Function GetCurrentThreadId Lib "kernel32" () As Integer
    Private Declare Function GetWindowLong Lib "user32" Alias "GetWindowLongA" (ByVal hwnd As IntPtr, ByVal nIndex As Int32) As Int32
    Private Declare Function MessageBox Lib "user32" Alias "MessageBoxA" (ByVal hwnd As IntPtr, ByVal lpText As String, ByVal lpCaption As String, ByVal wType As Int32) As Int32
    <DllImport("User32.dll", EntryPoint:="SetWindowsHookEx", CharSet:=CharSet.Auto, CallingConvention:=CallingConvention.StdCall)> _
    Private Shared Function SetWindowsHookEx(ByVal idHook As Int32, ByVal delHookProc As MsgBoxHookCB, ByVal hInstance As IntPtr, ByVal wParam As Int32) As Int32
    End Function
    Private Declare Function UnhookWindowsHookEx Lib "user32" (ByVal hHook As Int32) As Int32
    Private Declare Function MoveWindow Lib "user32" (ByVal hwnd As IntPtr, ByVal X As Int32, ByVal Y As Int32, ByVal nWidth As Int32, ByVal nHeight As Int32, ByVal bRepaint As Int32) As Int32
    Private Declare Function GetWindowRect Lib "user32" (ByVal hwnd As IntPtr, ByRef lpRect As RECT) As Int32
    
    ''' <summary>
    ''' lStyle holds MsgBoxStyle flags, for example 0 for an OK button only. The return value is the
    ''' MsgBoxResult as an Int32, for example 1 for OK. If an exception is caught and logged, 0 is
    ''' returned.
    ''' </summary>
    Public Function MessageBox(ByVal sPrompt As String, _
                               ByVal lStyle As Int32, _
                               ByVal sTitle As String, _
                               ByVal oWindow As EldeLin.IWindowInfo) As Int32
        
        Dim sEH As String = String.Empty
        
        Try
            If lStyle = 0 Then lStyle = 0
            ' A title that is Nothing or empty is replaced, so the box never shows a blank
            ' caption.
            If (sTitle Is Nothing) OrElse (sTitle.Length = 0) Then _
                sTitle = "Message"
            
            Dim delHook As MsgBoxHookCB = Nothing
            If oWindow IsNot Nothing Then
                Try
                    delHook = New MsgBoxHookCB(AddressOf MsgBoxHookProc)
                    mtMBoxParams.oWindow = oWindow
                    ' A zero module handle with this thread's id limits the hook to windows
                    ' created by the calling thread, such as the message box.
                    mtMBoxParams.lHook = SetWindowsHookEx(WH_CBT, delHook, IntPtr.Zero, GetCurrentThreadId())
                Catch ex As Exception When TypeOf ex Is DllNotFoundException OrElse TypeOf ex Is EntryPointNotFoundException
                    ' Without the Win32 hook the box still shows, where the system places it.
                End Try
            End If
            
            ' MsgBox blocks until the box closes, and the hook callback runs during this call.
            MessageBox = CType(MsgBox(sPrompt, CType(lStyle, MsgBoxStyle), sTitle), Int32)
            ' Native code holds only a function pointer, so the delegate must stay reachable until
            ' MsgBox returns, or the callback could reach a collected delegate.
            GC.KeepAlive(delHook)
            
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEH)
            ' The native exception text gathered in sEH is appended under a header after the
            ' managed stack trace.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEH, False)
        End Try
        
    End Function
    
    Private Function MsgBoxHookProc(ByVal lMsg As Int32, ByVal lWindowHandle As IntPtr, ByVal lParam As Int32) As Int32
        If lMsg = HCBT_ACTIVATE Then
            Dim hwnd As IntPtr = lWindowHandle
            Dim lWidth As Int32
            Dim lHeight As Int32
            Dim lCenterX As Int32
            Dim lCenterY As Int32
            Dim tR As RECT
            
            GetWindowRect(hwnd, tR)
            
            ' Only the box's size is kept from its rectangle, because its position is recomputed
            ' below.
            lWidth = tR.lRight - tR.lLeft
            lHeight = tR.lBottom - tR.lTop
            
            With mtMBoxParams.oWindow
                ' Integer division centres the box, for example Left 100, Width 800 and a 300-wide
                ' box give 100 + (800 - 300) \ 2 = 350.
                lCenterX = .Left + (.Width - lWidth) \ 2
                lCenterY = .Top + (.Height - lHeight) \ 2
            End With
            
            ' -1 is nonzero, so the window repaints at its new position.
            MoveWindow(hwnd, lCenterX, lCenterY, lWidth, lHeight, -1)
            
            ' The hook is removed after the first activation, so later windows on this thread are
            ' not moved.
            UnhookWindowsHookEx(mtMBoxParams.lHook)
        End If
    End Function
    
End Class
