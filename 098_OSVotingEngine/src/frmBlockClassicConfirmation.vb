' Shows a confirmation dialog that hosts a system-testing control and a confirmation control, and
' passes timeframe changes from the first control to the second. Its mode depends on
' ctlBlockSystemTesting1.mdelAddParam. When that is Nothing, the dialog is an OK/Cancel editor
' that returns OK only if both controls validate. Otherwise it is a view with a single Close
' button that returns Cancel. mbBlockReadOnly also forces a Cancel result. Once the form has
' closed, the system-testing control is terminated.
Imports OSLanguage.modLanguage
Imports EldeLin.modLocalize
Imports EldeLin.clsOSRTL
Imports EldeLin.modOTError

Friend Class frmBlockClassicConfirmation

	Public Sub New()
		MyBase.New()


		'This call is required by the Windows Form Designer.
		InitializeComponent()

	End Sub

	#Region "#### Public Objects Declarations ####"

	''' <summary>
	''' WithEvents is what lets the TimeframeChanged handler below attach to this control through
	''' its Handles clause.
	''' </summary>
	Friend WithEvents ctlBlockSystemTesting1 As New ctlBlockSystemTesting
	Friend ctlBlockConfirmation1 As New ctlBlockConfirmation

	#End Region


	Protected Overrides Sub InitializeNSComponents()
		ctlBlockSystemTesting1.SetControlSize(Me.lblctlBlockSystemTesting1)
		ctlBlockConfirmation1.SetControlSize(Me.lblctlBlockConfirmation1)
	End Sub
	Protected Overrides Sub TranslateForm()
		Me.Text = TL("Confirm")

		' The buttons chosen here must agree with cmdOK_Click, which tests the same mdelAddParam
		' condition to pick the dialog result.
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
		Dim sProcName As String = "frmSystemTestingBlock_Closed"
		Dim errDescription As String = String.Empty

		Try
			' This runs in Closed, so the control is terminated after the form has closed, whether
			' OK, Close, Cancel or the window frame ended it.
			ctlBlockSystemTesting1.Terminate()

		Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), errDescription) = True
			LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + Chr(13) + Chr(10) + errDescription, True)
		End Try
	End Sub

	Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
		Dim sProcName As String = "cmdOK_Click"
		Dim errDescription As String = String.Empty

		Try
			If mbBlockReadOnly Then
				Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
				Exit Sub
			End If

			' Setting DialogResult on a modal form closes it, so no Close call is needed here;
			' when validation fails, DialogResult stays unset and the dialog remains open.
			If ctlBlockSystemTesting1.mdelAddParam Is Nothing Then
				' And, unlike AndAlso, evaluates both ValidateInput calls, so the confirmation
				' control runs its checks even when the system-testing control has already failed.
				If ctlBlockSystemTesting1.ValidateInput = True And ctlBlockConfirmation1.ValidateInput Then
					Me.DialogResult = System.Windows.Forms.DialogResult.OK
				End If
			Else
				Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
			End If

		Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), errDescription) = True
			LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + Chr(13) + Chr(10) + errDescription, True)
		End Try
	End Sub

	Private Sub frmBlockClassicConfirmation_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Dim sProcName As String = "frmBlockClassicConfirmation_Load"
		Dim errDescription As String = String.Empty

		Try
			If mbBlockReadOnly Then
				cmdOK.Text = TL("Cancel")
				cmdCancel.Visible = False
			End If

		Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), errDescription) = True
			LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + Chr(13) + Chr(10) + errDescription, True)
		End Try
	End Sub

	Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
		Dim sProcName As String = "cmdCancel_Click"
		Dim errDescription As String = String.Empty

		Try
			Me.DialogResult = System.Windows.Forms.DialogResult.Cancel

		Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), errDescription) = True
			LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + Chr(13) + Chr(10) + errDescription, True)
		End Try
	End Sub

	Private Sub ctlBlockSystemTesting1_Click(ByVal sender As Object, ByVal e As System.EventArgs)

		Dim sProcName As String = "ctlBlockSystemTesting1_Click"
		Dim errDescription As String = String.Empty

		Try

			ctlBlockSystemTesting1.Select()

		Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), errDescription) = True
			LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + Chr(13) + Chr(10) + errDescription, True)
		End Try
	End Sub

	Private Sub ctlBlockSystemTesting1_TimeframeChanged(ByVal nNewTimeframe As Integer) Handles ctlBlockSystemTesting1.TimeframeChanged
		Dim sProcName As String = "ctlBlockSystemTesting1_TimeframeChanged"
		Dim errDescription As String = String.Empty

		Try
			' The new timeframe is passed on unchanged; for example, if TimeframeChanged is raised
			' with 5, the confirmation control receives UpdateToleranceUI(5).
			ctlBlockConfirmation1.UpdateToleranceUI(nNewTimeframe)

		Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), errDescription) = True
			LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + Chr(13) + Chr(10) + errDescription, True)
		End Try
	End Sub

	Private Function ValidateInput() As Boolean
		Return ctlBlockSystemTesting1.ValidateInput
	End Function

End Class
