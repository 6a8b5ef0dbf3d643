' Edits an ARM2 Release 3 voting block through a dialog that hosts two embedded block controls,
' one for voting settings and one for ARM2R3 settings, and accepts the result only when both
' controls validate. OK and Cancel end the dialog through DialogResult and Close. The read-only
' flag mbBlockReadOnly makes OK return Cancel and hides the Cancel button. Each event handler
' wraps its work in a filtered Try, so only exceptions that FilterNativeException accepts are
' logged, together with their native details.
Imports System.Runtime.InteropServices
Imports OSEditor.modEditor
Imports EldeLin.modLocalize
Imports EldeLin.clsOSRTL
Imports EldeLin.modOTFunctions
Imports EldeLin.modOTError

Friend Class frmBlockClassicARM2R3Voting

	''' <summary>
	''' Both embedded controls are created with the form; InitializeNSComponents pairs each one with
	''' its designer label, and ValidateInput checks both.
	''' </summary>
	Friend ctlBlockVoting1 As New ctlBlockVoting
	Friend ctlBlockARM2R31 As New ctlBlockARM2R3

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

	End Sub

	Protected Overrides Sub InitializeNSComponents()
		ctlBlockVoting1.SetControlSize(Me.lblctlBlockVoting1)
		ctlBlockARM2R31.SetControlSize(Me.lblctlBlockARM2R31)
	End Sub
	Protected Overrides Sub TranslateForm()
		Me.Text = TL("ARM2 Release 3")
		cmdOK.Text = TL("&OK")
		cmdCancel.Text = TL("&Cancel")

		ToolTip1.SetToolTip(cmdOK, TL("Accept the changes."))
		ToolTip1.SetToolTip(cmdCancel, TL("Cancel any changes made."))
	End Sub

	Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
		Dim sProcName As String = "cmdOK_Click"
		Dim errDescription As String = String.Empty

		Try
			' In read-only mode OK returns Cancel without validating anything, which matches the
			' Load handler relabelling OK as Cancel.
			If mbBlockReadOnly Then
				Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
				Exit Sub
			End If

			If ValidateInput() Then
				Me.DialogResult = System.Windows.Forms.DialogResult.OK
				Me.Close()
			End If

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), errDescription) = True
			LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + Chr(13) + Chr(10) + errDescription, True)
		End Try
	End Sub

	Private Sub frmBlockClassicARM2R3Voting_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Dim sProcName As String = "frmBlockClassicARM2R3Voting_Load"
		Dim errDescription As String = String.Empty

		Try
			If mbBlockReadOnly Then
				cmdOK.Text = TL("Cancel")
				cmdCancel.Visible = False
			End If

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), errDescription) = True
			LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + Chr(13) + Chr(10) + errDescription, True)
		End Try
	End Sub

	Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
		Dim sProcName As String = "cmdCancel_Click"
		Dim errDescription As String = String.Empty

		Try
			Me.Close()

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), errDescription) = True
			LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + Chr(13) + Chr(10) + errDescription, True)
		End Try
	End Sub

	Private Function ValidateInput() As Boolean
		Dim sProcName As String = "ValidateInput"

		' AndAlso stops at the first failure, so the ARM2R3 control is not validated at all when
		' the voting control fails.
		If (ctlBlockVoting1.ValidateInput = True AndAlso ctlBlockARM2R31.ValidateInput = True) Then
			Return True
		Else
			Return False
		End If

	End Function
End Class
