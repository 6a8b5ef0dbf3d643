Imports EldeLin

''' <summary>
''' Vote probe of the classic confirmation block.
''' </summary>
Friend Class frmBlockClassicConfirmationProbe
    Inherits EldeLin.frmBase

    Private ctlBlockConfirmationProbe1 As ctlBlockConfirmationProbe = New ctlBlockConfirmationProbe

    ''' <summary>
    ''' The parameters are ByRef, so on return the caller's variables point at this form's own probe
    ''' panels and the caller can fill them before showing the form.
    ''' </summary>
    Public Sub New(ByRef oBlockConfirmationProbe As ctlBlockConfirmationProbe)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        oBlockConfirmationProbe = ctlBlockConfirmationProbe1

    End Sub

    Protected Overrides Sub InitializeNSComponents()
        ctlBlockConfirmationProbe1.SetControlSize(lblctlBlockConfirmationProbe1)
    End Sub

    Protected Overrides Sub TranslateForm()
        Me.Text = TL("Confirmation Vote Probe")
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
