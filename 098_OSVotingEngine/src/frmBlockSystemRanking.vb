' Hosts a ctlBlockSystemRanking control in a dialog whose OK and Cancel buttons change role with
' the mbBlockReadOnly flag and with whether the control's mdelAddParam is set. OK returns Cancel
' unvalidated when read-only, closes with Cancel when mdelAddParam is set, and otherwise returns
' OK only after the control's ValidateInput succeeds.
Imports EldeLin.modLocalize
Imports EldeLin.modOTError

Friend Class frmBlockSystemRanking
    Inherits EldeLin.frmBase

    Friend ctlBlockSystemRanking1 As New ctlBlockSystemRanking

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        'Attempt to validate the info before entering it

        Dim strStack As String = String.Empty
        Try
            ' In read-only mode OK was relabelled Cancel on load, so it returns Cancel without
            ' validating.
            If mbBlockReadOnly Then
                DialogResult = Windows.Forms.DialogResult.Cancel
                Exit Sub
            End If


            ' When mdelAddParam is set, OK is labelled Close; the control is told its parent is
            ' closing before the form closes with Cancel.
            If ctlBlockSystemRanking1.mdelAddParam IsNot Nothing Then
                ctlBlockSystemRanking1.ParentFormClosing = True
                DialogResult = Windows.Forms.DialogResult.Cancel
                Me.Close()
            Else
                ' If validation fails, the dialog stays open with no result set.
                If ctlBlockSystemRanking1.ValidateInput = True Then
                    DialogResult = Windows.Forms.DialogResult.OK
                    Me.Close()
                End If
            End If
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, strStack)
            ' Only exceptions the filter accepts are logged here; strStack is passed to the filter
            ' and its contents are appended to the log text.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStack, True)
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Dim strStack As String = String.Empty
        Try
            Me.Close()
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, strStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStack, True)
        End Try
    End Sub

    Private Sub frmBlockSystemRanking_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim strStack As String = String.Empty
        Try
            ' Read-only leaves OK as the single exit button.
            If mbBlockReadOnly Then
                cmdOK.Text = TL("Cancel")
                cmdCancel.Visible = False
            End If
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, strStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStack, True)
        End Try
    End Sub

    Protected Overrides Sub InitializeNSComponents()
        ' The embedded control is sized against the lblctlBlockSystemRanking1 label.
        ctlBlockSystemRanking1.SetControlSize(lblctlBlockSystemRanking1)
    End Sub

    Protected Overrides Sub TranslateForm()
        Text = TL("Performance")
        ' The same mdelAddParam test as in cmdOK_Click decides the labels, so the button text
        ' matches the click behaviour.
        If ctlBlockSystemRanking1.mdelAddParam Is Nothing Then
            cmdOK.Text = TL("&OK")
            cmdCancel.Text = TL("&Cancel")
        Else
            cmdOK.Text = TL("&Close")
            cmdCancel.Visible = False
        End If

        ToolTip1.SetToolTip(cmdOK, TL("Accept the changes."))
        ToolTip1.SetToolTip(cmdCancel, TL("Cancel any changes made."))
    End Sub
End Class
