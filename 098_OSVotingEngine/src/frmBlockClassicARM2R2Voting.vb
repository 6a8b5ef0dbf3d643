' Combines the voting control and the ARM2 Release 2 knowledge base control in one dialog, which
' accepts only when both validate. A read-only flag changes the flow: Load turns OK into a Cancel
' button and hides the real Cancel, and the OK handler then returns Cancel without validating.
' Otherwise OK checks the voting settings first and the knowledge base second, and closes with
' DialogResult OK only when both pass.
Imports EldeLin

''' <summary>
''' Dialog for the ARM2 Release 2 vote: the voting settings (ctlBlockVoting1) and the knowledge
''' base settings (ctlBlockARM2R21).
''' </summary>
Friend Class frmBlockClassicARM2R2Voting
    Inherits EldeLin.frmBase

    Friend ctlBlockVoting1 As New ctlBlockVoting
    Friend ctlBlockARM2R21 As New ctlBlockARM2R2

    Public Sub New()
        InitializeComponent()
    End Sub

#Region " Private Procedures "
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim gsStackTrace As String = String.Empty
        Try
            ' In read-only mode OK returns Cancel without validating; Load relabels the button.
            If mbBlockReadOnly Then
                ' Setting DialogResult on a modally shown form hides it, so no Close call is
                ' needed before Exit Sub.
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
            Me.Close()
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), gsStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & gsStackTrace, True)
        End Try
    End Sub

    Private Sub frmBlockClassicARM2R2Voting_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim gsStackTrace As String = String.Empty
        Try
            ' Load runs before the form first appears, so in read-only mode the relabelled OK is
            ' the only exit button the user sees.
            If mbBlockReadOnly Then
                ' There is no ampersand here, so the relabelled button gets no access key.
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
        ' Each control is passed its own like-named designer label.
        ctlBlockARM2R21.SetControlSize(lblctlBlockARM2R21)
    End Sub

    Protected Overrides Sub TranslateForm()
        Me.Text = TL("ARM2 Release 2")
        cmdOK.Text = TL("&OK")
        cmdCancel.Text = TL("&Cancel")
        ToolTip1.SetToolTip(cmdOK, TL("Accept the changes."))
        ToolTip1.SetToolTip(cmdCancel, TL("Cancel any changes made."))
    End Sub

    Private Function ValidateInput() As Boolean
        ' AndAlso short-circuits. If the voting settings fail, the knowledge base control's
        ' ValidateInput is never called on that click, and the result is False.
        ValidateInput = ctlBlockVoting1.ValidateInput() AndAlso ctlBlockARM2R21.ValidateInput()
    End Function

End Class
