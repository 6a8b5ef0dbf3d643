' Runs the data store engine as a tray application: Main creates the engine, opens its remoting
' channel, runs the status form's default instance as the message loop and disposes the engine
' once that loop ends. The form hides itself instead of closing, so the engine keeps serving until
' a real exit. Only the Exit menu item and a confirmed Windows session end set mbClosing, which
' Closing reads to decide between removing the tray icon and hiding. Double-clicking the tray icon
' and the Show menu item bring the window back, and mnuShow's caption is kept in step with the
' window's visibility.
Option Explicit On

Imports System.ComponentModel
Imports System.Runtime.InteropServices

Imports EldeLin


Public Class frmStatus

#Region " Member Variables "

    ''' <summary>
    ''' Set only by the Exit menu and by a confirmed session end; while it is False, Closing cancels
    ''' every close and just hides the window.
    ''' </summary>
    Private mbClosing As Boolean

#End Region

#Region " Form Methods & Handlers "

    <STAThread()> _
    Public Shared Sub Main()
        ' The engine is created before the message loop and disposed only after Run returns, so
        ' hiding the window never stops it.
        Dim oEngine As New CStoreEngine
        ' The engine serves its clients over its remoting channel while the program runs.
        oEngine.InitializeRemoteChannel()
        ' Run blocks until the form really closes, which happens only after mbClosing has been
        ' set.
        System.Windows.Forms.Application.Run(frmStatus)
        oEngine.Dispose1()
    End Sub

    Private Sub frmStatus_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Const sPROC_NAME As String = "frmStatus_Load"
        Dim sStack As String = String.Empty

        Try

            Me.Text = "OSDataStoreEngine"
            NotifyIcon.Text = Me.Text
            ' The tray icon takes the form's title and popup menu, so Show/Hide and Exit stay
            ' reachable while the window is hidden.
            NotifyIcon.ContextMenu = ContextMenuPopup

            'Start a timer to periodically refresh our status page
            TimerStatus.Enabled = True

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStack)
            ' The filter fills sStack with native exception details before this block runs;
            ' exceptions the filter rejects are not caught here.
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStack, True)
        End Try

    End Sub

    Private Sub frmStatus_Closing(ByVal sender As Object, ByVal e As CancelEventArgs) Handles MyBase.Closing

        Const sPROC_NAME As String = "frmStatus_Closing"
        Dim sStack As String = String.Empty

        Try

            If mbClosing Then
                ' On a real exit the tray icon is removed first so no stale icon is left behind.
                NotifyIcon.Visible = False
                NotifyIcon.Dispose()
            Else
                ' Any other close, such as the title-bar button, is cancelled and turned into a
                ' hide, and the menu item is relabelled to offer Show.
                e.Cancel = True
                Me.Hide()
                Me.mnuShow.Text = "Show"
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStack)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStack, True)
        End Try

    End Sub

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        ' WM_ENDSESSION carries a zero wParam when the session does not end (a cancelled logoff).
        If m.Msg = &H16 AndAlso m.WParam <> IntPtr.Zero Then
            ' The flag must be set before Close so that Closing accepts the close instead of
            ' cancelling it and blocking the logoff.
            mbClosing = True
            Me.Close()
        End If
        ' The message still reaches the base handler after the form has closed.
        MyBase.WndProc(m)
    End Sub

#End Region

#Region " Key Handlers "

    Private Sub frmStatus_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        Const sPROC_NAME As String = "frmStatus_KeyDown"
        Dim sStack As String = String.Empty

    End Sub

#End Region

#Region " Updater Methods "

    Private Sub TimerStatus_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimerStatus.Tick

        Const sPROC_NAME As String = "TimerStatus_Tick"
        Dim sStack As String = String.Empty

    End Sub

#End Region

#Region " Context Menu Methods/Handlers "

    Private Sub NotifyIcon_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles NotifyIcon.DoubleClick

        Const sPROC_NAME As String = "NotifyIcon_DoubleClick"
        Dim sStack As String = String.Empty

        Try

            ' Double-clicking restores, centres and shows the window whatever state it was in.
            Me.WindowState = FormWindowState.Normal
            Me.CenterToScreen()
            MyBase.Show()
            Me.Activate()
            Me.mnuShow.Text = "Hide"

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStack)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStack, True)
        End Try


    End Sub

    Private Sub mnuExit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuExit.Click

        Const sPROC_NAME As String = "mnuExit_Click"
        Dim sStack As String = String.Empty

        Try
            ' Closing reads this flag, so it must be set before Close is called.
            mbClosing = True
            Me.Close()

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStack)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStack, True)
        End Try

    End Sub

    Private Sub mnuShow_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuShow.Click

        Const sPROC_NAME As String = "mnuShow_Click"
        Dim sStack As String = String.Empty

        Try

            ' A window hidden by Closing keeps its Normal state, and Show must bring it back too.
            If Me.WindowState = FormWindowState.Minimized OrElse Not Me.Visible Then
                Me.WindowState = FormWindowState.Normal
                Me.Activate()
                Me.CenterToScreen()
                MyBase.Show()
                Me.mnuShow.Text = "Hide"
            Else
                ' A visible, non-minimized window is minimized rather than hidden.
                Me.WindowState = FormWindowState.Minimized
                Me.mnuShow.Text = "Show"
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStack)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStack, True)
        End Try

    End Sub

#End Region

End Class
