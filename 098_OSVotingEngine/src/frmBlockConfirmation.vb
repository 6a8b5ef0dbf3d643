' Runs a confirmation dialog that hosts a ctlBlockConfirmation control and returns the user's
' decision through DialogResult. At initialisation the hosted control is sized against a label,
' and the captions and tooltips are then translated. On load, the mbBlockReadOnly flag turns the
' form into a view-only dialog: one button, labelled Cancel. OK accepts only after the hosted
' control's ValidateInput passes. Each handler passes exceptions through FilterNativeException
' before logging them.
#Region " Options "

Option Explicit On
Option Strict On

#End Region

#Region " Imports "

Imports EldeLin.modLocalize
Imports EldeLin.modOTError

#End Region

#Region " frmBlockClassicConfirmation "

Friend Class frmBlockConfirmation
    Inherits EldeLin.frmBase

#Region " Member Variables "

    Private Const CLASS_NAME As String = "frmBlockConfirmation"

    Friend ctlBlockConfirmation1 As ctlBlockConfirmation = New ctlBlockConfirmation

#End Region

#Region " Overrides "

    Protected Overrides Sub InitializeNSComponents()

        ' The hosted control's size comes from the label lblctlBlockConfirmation1.
        ctlBlockConfirmation1.SetControlSize(lblctlBlockConfirmation1)

    End Sub

    Protected Overrides Sub TranslateForm()

        Me.Text = TL("Confirm")
        Me.cmdOK.Text = TL("&OK")
        Me.cmdCancel.Text = TL("&Cancel")

        Me.ToolTip1.SetToolTip(Me.cmdOK, TL("Accept the changes."))
        Me.ToolTip1.SetToolTip(Me.cmdCancel, TL("Cancel any changes made."))

    End Sub

#End Region

#Region " Form Events "

    Private Sub frmBlockClassicConfirmation_Load( _
        ByVal sender As Object, _
        ByVal e As System.EventArgs) _
        Handles MyBase.Load

        Const THIS_PROC As String = CLASS_NAME & ".Form_Load"

        Dim sNativeStackTrace As String = String.Empty

        Try

            ' In read-only mode only cmdOK is left showing. It is relabelled Cancel to match
            ' cmdOK_Click, which returns Cancel in this mode.
            If mbBlockReadOnly Then
                cmdOK.Text = TL("Cancel")
                cmdCancel.Visible = False
            End If


        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStackTrace, True)
        End Try

    End Sub

#End Region

#Region " Control Events "

    Private Sub cmdOK_Click( _
        ByVal sender As Object, _
        ByVal e As System.EventArgs) _
        Handles cmdOK.Click

        Const THIS_PROC As String = CLASS_NAME & ".cmdOK_Click"

        Dim sNativeStackTrace As String = String.Empty

        Try

            'If this is the readonly version, then if the ok button is clicked... just close the dialog.
            If mbBlockReadOnly Then
                ' Returning Cancel in read-only mode tells the caller that nothing was accepted.
                Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
                Me.Close()
                Exit Sub
            End If

            'Ensure it passes input validation.
            If Me.ctlBlockConfirmation1.ValidateInput() Then
                Me.DialogResult = System.Windows.Forms.DialogResult.OK

                'Done... close up.
                Me.Close()
            End If

        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStackTrace, True)
        End Try

    End Sub

    Private Sub cmdCancel_Click( _
        ByVal sender As Object, _
        ByVal e As System.EventArgs) _
        Handles cmdCancel.Click

        Const THIS_PROC As String = CLASS_NAME & ".cmdCancel_Click"

        Dim sNativeStackTrace As String = String.Empty

        Try

            ' Closing a modal form this way gives the caller DialogResult.Cancel.
            Me.Close()

        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStackTrace, True)
        End Try

    End Sub

#End Region

End Class
#End Region
