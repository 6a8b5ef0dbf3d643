' Hosts the advisor filtering control in a dialog. OK calls the control's ValidateInput directly
' and, on success, sets DialogResult OK and closes; Cancel only closes. Both handlers share the
' filter-then-log pattern for native exceptions.
Imports EldeLin

''' <summary>
''' Dialog for the advisor filtering settings in ctlAdvisorFiltering1. AcceptButton and
''' CancelButton map Enter and Esc to OK and Cancel.
''' </summary>
Friend Class frmBlockAdvisorFiltering
    Inherits EldeLin.frmBase

    ''' <summary>
    ''' Friend and created at declaration, so other code in the assembly can reach the settings
    ''' control through the form.
    ''' </summary>
    Friend ctlAdvisorFiltering1 As New ctlAdvisorFiltering

    Public Sub New()
        InitializeComponent()
    End Sub

#Region " Private Procedures "
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim gsStackTrace As String = String.Empty
        Try
            ' If validation fails, no result is set and the form stays open.
            If ctlAdvisorFiltering1.ValidateInput() Then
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
            ' No DialogResult of OK is set on this path, so a caller checking for OK treats it as
            ' not accepted.
            Me.Close()
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), gsStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & gsStackTrace, True)
        End Try
    End Sub
#End Region

    Protected Overrides Sub InitializeNSComponents()
        ' Runs in the frmBase hook rather than in the constructor, and passes the control its
        ' like-named designer label.
        ctlAdvisorFiltering1.SetControlSize(lblctlAdvisorFiltering1)
    End Sub

    Protected Overrides Sub TranslateForm()
        ' Every caption and tooltip goes through TL, and the & in the button texts sets their Alt
        ' access keys.
        Me.Text = TL("Advisor Filtering")
        cmdOK.Text = TL("&OK")
        cmdCancel.Text = TL("&Cancel")
        ToolTip1.SetToolTip(cmdOK, TL("Accept the changes."))
        ToolTip1.SetToolTip(cmdCancel, TL("Cancel any changes made."))
    End Sub

End Class
