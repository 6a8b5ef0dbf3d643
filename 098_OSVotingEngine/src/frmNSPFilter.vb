' Shows the NSP settings dialog with a single checkbox whose caption and tooltip depend on the
' NSP41 flag passed to Initialize. GetValues reads the checkbox state back. When mbBlockReadOnly
' is set, the form acts as view-only: Load relabels OK as Cancel and hides the real Cancel button,
' and pressing it returns a Cancel result, so callers that act only on OK ignore any change.
Imports EldeLin.modLocalize
Imports EldeLin
Friend Class frmNSPFilter
    Inherits EldeLin.frmBase


    Protected Overrides Sub TranslateForm()
        Me.Text = TL("NSP Settings")
        cmdOK.Text = TL("&OK")
        cmdCancel.Text = TL("&Cancel")

        ' Tool Tips
        ToolTip1.SetToolTip(cmdOK, TL("Accept the changes."))
        ToolTip1.SetToolTip(cmdCancel, TL("Cancel any changes made."))
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim sSourceCodeStack As String = String.Empty

        Try

            If mbBlockReadOnly Then
                ' When the form is shown modally, assigning DialogResult alone closes it, so no
                ' Close call is needed before leaving.
                Me.DialogResult = Windows.Forms.DialogResult.Cancel
                Exit Sub
            End If

            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()

        Catch ex As System.Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sSourceCodeStack)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sSourceCodeStack, True)
        End Try
    End Sub

    
    ''' <summary>
    ''' Runs before the form is displayed, so the read-only relabelling is in place when the user
    ''' first sees the buttons.
    ''' </summary>
    Private Sub frmBlockConsensusSettings_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim sSourceCodeStack As String = String.Empty

        Try

            If mbBlockReadOnly Then
                cmdOK.Text = TL("Cancel")
                cmdCancel.Visible = False
            End If

        Catch ex As System.Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sSourceCodeStack)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sSourceCodeStack, True)
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Dim sSourceCodeStack As String = String.Empty

        Try

            Me.Close()

        Catch ex As System.Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sSourceCodeStack)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sSourceCodeStack, True)
        End Try
    End Sub
    Friend Sub Initialize(ByVal bNSPFilter As Boolean, ByVal bNSP41 As Boolean)
        ' The same checkbox means "allow short signals" for NSP41 and "filter signals" otherwise;
        ' only its wording changes, and GetValues returns the checked state either way.
        If bNSP41 Then
            Me.chkNSPFilter.Text = TL("Allow Short Signals")
            Me.ToolTip1.SetToolTip(Me.chkNSPFilter, TL("Generate long and short signals."))
        Else
            Me.chkNSPFilter.Text = TL("Filter Signals")
            Me.ToolTip1.SetToolTip(Me.chkNSPFilter, TL("Internal filtering is disabled to allow more signals for Neural Network training."))
        End If
        Me.chkNSPFilter.Checked = bNSPFilter
    End Sub
    Friend Sub GetValues(ByRef bNSPFilter As Boolean)
        bNSPFilter = Me.chkNSPFilter.Checked
    End Sub

End Class
