Imports EldeLin

''' <summary>
''' Vote probe of the ARM2 Release 2 vote: the voting probe and the knowledge base probe.
''' </summary>
Friend Class frmBlockClassicARM2R2Probe
    Inherits EldeLin.frmBase

    Private ctlBlockVotingProbe1 As ctlBlockVotingProbe = New ctlBlockVotingProbe
    Private ctlBlockARM2R2Probe1 As ctlBlockARM2R2Probe = New ctlBlockARM2R2Probe

    ''' <summary>
    ''' The parameters are ByRef, so on return the caller's variables point at this form's own probe
    ''' panels and the caller can fill them before showing the form.
    ''' </summary>
    Public Sub New(ByRef oBlockVotingProbe As ctlBlockVotingProbe, ByRef oBlockARM2R2Probe As ctlBlockARM2R2Probe)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        oBlockVotingProbe = ctlBlockVotingProbe1
        oBlockARM2R2Probe = ctlBlockARM2R2Probe1

    End Sub

    Protected Overrides Sub InitializeNSComponents()
        ctlBlockVotingProbe1.SetControlSize(lblctlBlockVotingProbe1)
        ctlBlockARM2R2Probe1.SetControlSize(lblctlBlockARM2R2Probe1)
    End Sub

    Protected Overrides Sub TranslateForm()
        Me.Text = TL("ARM2 Release 2 Vote Probe")
        cmdOK.Text = TL("&OK")
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim gsStackTrace As String = String.Empty
        Try
            ' Closes without setting a DialogResult, since this dialog only displays.
            Me.Close()
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), gsStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & gsStackTrace, True)
        End Try
    End Sub

End Class
