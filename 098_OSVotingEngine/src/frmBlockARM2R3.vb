' Hosts the ARM2 Release 3 network control in a dialog. OK sets DialogResult OK and closes only
' after the control's ValidateInput passes, and Cancel closes without touching the result. Errors
' in either handler go through a native-exception filter before being logged.
Imports EldeLin

''' <summary>
''' Dialog for the ARM2 Release 3 network settings in ctlBlockARM2R31.
''' </summary>
Friend Class frmBlockARM2R3
    Inherits EldeLin.frmBase

    ''' <summary>
    ''' Initialised at declaration, so the control exists before the constructor body runs
    ''' InitializeComponent.
    ''' </summary>
    Friend ctlBlockARM2R31 As New ctlBlockARM2R3

    Public Sub New()
        InitializeComponent()
    End Sub

#Region " Private Procedures "
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim gsStackTrace As String = String.Empty
        Try
            ' If validation fails, no result is set and the form stays open.
            If ValidateInput() Then
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
                Me.Close()
            End If
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), gsStackTrace)
            ' Err.Number and Err.Description are taken from the caught exception. The text passed
            ' to the filter is appended below the managed stack after a blank line and a heading.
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
#End Region

    Protected Overrides Sub InitializeNSComponents()
        ctlBlockARM2R31.SetControlSize(lblctlBlockARM2R31)
    End Sub

    Protected Overrides Sub TranslateForm()
        Me.Text = TL("ARM2 Release 3")
        cmdOK.Text = TL("&OK")
        cmdCancel.Text = TL("&Cancel")
        ToolTip1.SetToolTip(cmdOK, TL("Accept the changes."))
        ToolTip1.SetToolTip(cmdCancel, TL("Cancel any changes made."))
    End Sub

    Private Function ValidateInput() As Boolean
        ' The dialog has no checks of its own: it accepts whatever the control accepts.
        ValidateInput = ctlBlockARM2R31.ValidateInput()
    End Function

End Class
