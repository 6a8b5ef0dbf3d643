' Hosts the system-testing block control in a dialog and turns its buttons into a DialogResult for
' the caller. The control's mdelAddParam field switches the form between an edit mode with OK and
' Cancel and a view mode with a single Close button. When mbBlockReadOnly is set, OK returns
' Cancel in either mode. The control is sized in InitializeNSComponents and released through
' Terminate when the form closes.
Imports EldeLin

Friend Class frmBlockSystemTesting
    Inherits EldeLin.frmBase

    Public Sub New()
        InitializeComponent()
    End Sub

    Protected Overrides Sub InitializeNSComponents()
        ' Sizes the embedded control using the placeholder label lblctlBlockSystemTesting.
        ctlBlockSystemTesting1.SetControlSize(lblctlBlockSystemTesting)
    End Sub

    Protected Overrides Sub TranslateForm()
        Me.Text = TL("Systems")

        ' Nothing means edit mode with both buttons. Any delegate puts the form in view mode,
        ' where OK only dismisses the form (see cmdOK_Click) and Cancel is hidden.
        If ctlBlockSystemTesting1.mdelAddParam Is Nothing Then
            cmdOK.Text = TL("&OK")
            cmdCancel.Text = TL("&Cancel")
            ToolTip1.SetToolTip(cmdOK, TL("Accept the changes."))
            ToolTip1.SetToolTip(cmdCancel, TL("Cancel any changes made."))
        Else
            cmdOK.Text = TL("&Close")
            cmdCancel.Visible = False
            ToolTip1.SetToolTip(cmdOK, TL("Closes the form."))
            ToolTip1.SetToolTip(cmdCancel, TL("Cancel any changes made."))
        End If
    End Sub

    Private Sub frmSystemTestingBlock_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Closed
        Dim gsStackTrace As String = String.Empty
        Try
            ctlBlockSystemTesting1.Terminate()
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), gsStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & gsStackTrace, True)
        End Try
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim gsStackTrace As String = String.Empty
        Try
            ' Read-only and view mode both return Cancel before any validation. ValidateInput
            ' therefore runs only in edit mode, and OK is reported only for input the control
            ' accepts.
            If mbBlockReadOnly Then
                Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
                Exit Sub
            End If

            ' Closing the form.
            If Not ctlBlockSystemTesting1.mdelAddParam Is Nothing Then
                Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
                Exit Sub
            End If

            ' When validation fails, DialogResult is left unchanged, so the dialog does not close
            ' with OK.
            If ctlBlockSystemTesting1.ValidateInput Then
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
            End If
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), gsStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & gsStackTrace, True)
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Dim gsStackTrace As String = String.Empty
        Try
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), gsStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & gsStackTrace, True)
        End Try
    End Sub

    Private Sub frmBlockSystemTesting_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim gsStackTrace As String = String.Empty
        Try
            ' In read-only mode the one remaining button is relabelled Cancel, which matches
            ' cmdOK_Click returning Cancel in that mode.
            If mbBlockReadOnly Then
                cmdOK.Text = TL("Cancel")
                cmdCancel.Visible = False
            End If
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), gsStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & gsStackTrace, True)
        End Try
    End Sub

    ''' <summary>
    ''' Delegates to the embedded control's validation, the same check cmdOK_Click calls directly.
    ''' </summary>
    Private Function ValidateInput() As Boolean
        ValidateInput = ctlBlockSystemTesting1.ValidateInput
    End Function

End Class
