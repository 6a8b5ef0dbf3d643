' A modal dialog that hosts the voting panel and the advisor-filtering panel. OK closes it with an
' OK result only when both panels validate. In read-only mode, Load reduces the dialog to a single
' button that returns Cancel.
Imports EldeLin

''' <summary>
''' Dialog for the classic vote: the voting settings (ctlBlockVoting1) and the advisor cut-offs
''' (ctlAdvisorFiltering1).
''' </summary>
Friend Class frmBlockClassicOTVoting
    Inherits EldeLin.frmBase

    ''' <summary>
    ''' Both panels are Friend, so code elsewhere in the assembly can reach them before and after
    ''' the dialog runs.
    ''' </summary>
    Friend ctlBlockVoting1 As New ctlBlockVoting
    Friend ctlAdvisorFiltering1 As New ctlAdvisorFiltering

    Public Sub New()
        InitializeComponent()
    End Sub

#Region " Private Procedures "
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim gsStackTrace As String = String.Empty
        Try
            ' In read-only mode OK returns Cancel without validating; Load relabels the button.
            If mbBlockReadOnly Then
                Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
                Exit Sub
            End If

            ' If validation fails, no result is set and the form stays open.
            If ValidateInput() Then
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
                Me.Close()
            End If
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), gsStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & gsStackTrace, True)
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Dim gsStackTrace As String = String.Empty
        Try
            ' Closing a modal form without a DialogResult returns Cancel, so the caller sees the
            ' same result as in read-only mode.
            Me.Close()
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), gsStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & gsStackTrace, True)
        End Try
    End Sub

    Private Sub frmBlockClassicOTVoting_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim gsStackTrace As String = String.Empty
        Try
            ' The relabelled OK button becomes the only way out, because Cancel is hidden.
            If mbBlockReadOnly Then
                cmdOK.Text = TL("Cancel")
                cmdCancel.Visible = False
            End If
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), gsStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & gsStackTrace, True)
        End Try
    End Sub
#End Region

    Protected Overrides Sub InitializeNSComponents()
        ctlBlockVoting1.SetControlSize(lblctlBlockVoting1)
        ctlAdvisorFiltering1.SetControlSize(lblctlAdvisorFiltering1)
    End Sub

    Protected Overrides Sub TranslateForm()
        Me.Text = TL("Vote")
        ' The block may have turned OK into Close before the form is shown, so the current caption
        ' is translated.
        cmdOK.Text = TL(cmdOK.Text)
        cmdCancel.Text = TL("&Cancel")
        ToolTip1.SetToolTip(cmdOK, TL("Accept the changes."))
        ToolTip1.SetToolTip(cmdCancel, TL("Cancel any changes made."))
    End Sub

    Private Function ValidateInput() As Boolean
        ' AndAlso stops at the first failure. If the voting panel fails, the advisor panel is not
        ' validated, so only the voting panel's complaints appear.
        ValidateInput = ctlBlockVoting1.ValidateInput() AndAlso ctlAdvisorFiltering1.ValidateInput()
    End Function

End Class
