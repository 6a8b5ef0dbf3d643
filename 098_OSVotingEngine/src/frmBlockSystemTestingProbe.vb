' Shows a vote-probe control in a simple dialog whose only button closes it. The constructor hands
' the form's own control instance back through its ByRef argument, so the caller can work with the
' control shown on this form.
Imports EldeLin

Friend Class frmBlockSystemTestingProbe
    Inherits EldeLin.frmBase

    Private ctlBlockSystemTestingProbe1 As ctlBlockSystemTestingProbe = New ctlBlockSystemTestingProbe

    Public Sub New(ByRef ctlBlockSystemTestingProbe As ctlBlockSystemTestingProbe)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        ctlBlockSystemTestingProbe = ctlBlockSystemTestingProbe1

    End Sub

    Protected Overrides Sub InitializeNSComponents()
        ctlBlockSystemTestingProbe1.SetControlSize(lblctlBlockSystemTestingProbe1)
    End Sub

    Protected Overrides Sub TranslateForm()
        Me.Text = TL("Trading Systems Vote Probe")
        cmdOK.Text = TL("&OK")
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim gsStackTrace As String = String.Empty
        Try
            Me.Close()
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), gsStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & gsStackTrace, True)
        End Try
    End Sub
End Class
