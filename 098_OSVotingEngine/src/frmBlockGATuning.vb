' A dialog that shows six tuning checkboxes: Initialize fills them and stores an optional
' delegate, and the caller reads them back with GetValues after the dialog returns OK. When a
' delegate is given, releasing the mouse on any checkbox sends that setting's name to the delegate
' through AddStrategyWizardBoolParam. The OK button runs ValidateData first and closes only if it
' passes. Every handler logs failures through the same native-exception filter, which fills a
' local Stack string that is then appended to the logged trace.
Option Explicit On

Imports System.Runtime.InteropServices.Marshal
Imports EldeLin.modLocalize
Imports EldeLin.CStrategyBlockBase
Imports EldeLin.modGlobal
Imports EldeLin.modOTError
Imports EldeLin.enuFieldType


Public Class frmBlockGATuning

    ''' <summary>
    ''' Delegate from Initialize. While it is Nothing, the checkboxes keep their default cursor and
    ''' the mouse-up handlers send nothing.
    ''' </summary>
    Private mdelAddParam As DelegateAddStrategyFinderParameter

    ''' <summary>
    ''' Left empty because the form has none of the listed controls to set up.
    ''' </summary>
    Protected Overrides Sub InitializeNSComponents()
        'optional method - graphs, trees, grids, and ActiveBars require initialization

    End Sub

    ''' <summary>
    ''' Only the caption and the two buttons go through TL; the checkbox texts are not changed here.
    ''' </summary>
    Protected Overrides Sub TranslateForm()
        Me.Text = TL("ARM6 Tuning Settings")

        cmdOK.Text = TL("&OK")
        cmdCancel.Text = TL("&Cancel")

    End Sub

    ''' <summary>
    ''' Call this before showing the form, because the mouse-up handlers depend on the delegate it
    ''' stores. For example, passing True only for bTuning_TuneHR leaves just chkTuneHR checked.
    ''' </summary>
    Public Sub Initialize(ByVal bTuning_TunePPT As Boolean,
                          ByVal bTuning_TuneHR As Boolean,
                          ByVal bTuning_TuneEC As Boolean,
                          ByVal bTuning_TuneAPR As Boolean,
                          ByVal bTuning_TuneUniqueness As Boolean,
                          ByVal bTuning_TuneHits As Boolean,
                          ByVal delAddParam As DelegateAddStrategyFinderParameter)

        Dim Stack As String = String.Empty

        Try
            ' Stored before the checkboxes are set so that the cursor check below sees the new
            ' delegate.
            mdelAddParam = delAddParam


            chkTunePPT.Checked = bTuning_TunePPT
            chkTuneHR.Checked = bTuning_TuneHR
            chkTuneEC.Checked = bTuning_TuneEC
            chkTuneAPR.Checked = bTuning_TuneAPR
            chkTuneUniqueness.Checked = bTuning_TuneUniqueness
            chkTuneHits.Checked = bTuning_TuneHits

            ' The hand cursor marks the checkboxes as clickable to send a setting, and it is set
            ' only when there is a delegate to receive it.
            If Not mdelAddParam Is Nothing Then
                chkTunePPT.Cursor = Cursors.Hand
                chkTuneHR.Cursor = Cursors.Hand
                chkTuneEC.Cursor = Cursors.Hand
                chkTuneAPR.Cursor = Cursors.Hand
                chkTuneUniqueness.Cursor = Cursors.Hand
                chkTuneHits.Cursor = Cursors.Hand
            End If

        Catch ex As Exception When FilterNativeException(GetExceptionPointers(), Stack)
            ' Unlike the click handlers, this call passes False as the last argument.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & Stack, False)

        End Try
    End Sub

    ''' <summary>
    ''' Copies each checkbox's state into the matching ByRef argument, in the same order that
    ''' Initialize takes them. It is meant to be read after ShowDialog returns OK.
    ''' </summary>
    Friend Sub GetValues(ByRef bTuning_TunePPT As Boolean,
                         ByRef bTuning_TuneHR As Boolean,
                         ByRef bTuning_TuneEC As Boolean,
                         ByRef bTuning_TuneAPR As Boolean,
                         ByRef bTuning_TuneUniqueness As Boolean,
                         ByRef bTuning_TuneHits As Boolean)

        bTuning_TunePPT = chkTunePPT.Checked
        bTuning_TuneHR = chkTuneHR.Checked
        bTuning_TuneEC = chkTuneEC.Checked
        bTuning_TuneAPR = chkTuneAPR.Checked
        bTuning_TuneUniqueness = chkTuneUniqueness.Checked
        bTuning_TuneHits = chkTuneHits.Checked

    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click

        Dim Stack As String = String.Empty

        Try
            Dim sErrorMsg As String = ""
            ' On failure the message box shows and the sub exits without setting DialogResult, so
            ' the form stays open for correction.
            If ValidateData(sErrorMsg) = False Then
                MsgBox(sErrorMsg, MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "Invalid Value")
                Exit Sub
            End If

            ' DialogResult is set before Close so that ShowDialog hands OK back to the caller.
            DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()

        Catch ex As Exception When FilterNativeException(GetExceptionPointers(), Stack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & Stack, True)

        End Try
    End Sub

    ''' <summary>
    ''' Always returns True with an empty message, so the message box in cmdOK_Click cannot appear
    ''' yet.
    ''' </summary>
    Private Function ValidateData(ByRef sErrorMsg As String) As Boolean

        sErrorMsg = ""
        Return (True)

    End Function

    ''' <summary>
    ''' Shared by all six mouse-up handlers, each of which passes its own setting name.
    ''' </summary>
    Private Sub AddStrategyWizardBoolParam(sParam As String)

        Const cFALSE_FLAG As Boolean = False
        '^used if-and-only-if the wizard is NOT closing

        If Not mdelAddParam Is Nothing Then
            ' Only the third slot carries the setting name; the first two stay Nothing. The field
            ' type is boolean and the three numbers are zero because a bool setting sends no value
            ' here.
            mdelAddParam(New String() {Nothing, Nothing, sParam}, EldeLin.enuFieldType.enuFieldTypeBoolean, cFALSE_FLAG, 0, 0, 0)
        End If

    End Sub

    ''' <summary>
    ''' MouseUp is raised for any mouse button, but toggling with the keyboard raises no MouseUp, so
    ''' such changes send nothing to the delegate.
    ''' </summary>
    Private Sub chkTunePPT_MouseUp(sender As Object, e As System.EventArgs) Handles chkTunePPT.MouseUp

        Dim Stack As String = String.Empty

        Try
            AddStrategyWizardBoolParam("TunePPT")

        Catch ex As Exception When FilterNativeException(GetExceptionPointers(), Stack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & Stack, True)

        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as chkTunePPT_MouseUp, sending "TuneHR".
    ''' </summary>
    Private Sub chkTuneHR_MouseUp(sender As Object, e As System.EventArgs) Handles chkTuneHR.MouseUp

        Dim Stack As String = String.Empty

        Try
            AddStrategyWizardBoolParam("TuneHR")

        Catch ex As Exception When FilterNativeException(GetExceptionPointers(), Stack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & Stack, True)

        End Try
    End Sub

    ''' <summary>
    ''' Takes plain EventArgs, as the two handlers above do; the handlers below take MouseEventArgs,
    ''' and both forms bind to MouseUp.
    ''' </summary>
    Private Sub chkTuneEC_MouseUp(sender As Object, e As System.EventArgs) Handles chkTuneEC.MouseUp

        Dim Stack As String = String.Empty

        Try
            AddStrategyWizardBoolParam("TuneEC")

        Catch ex As Exception When FilterNativeException(GetExceptionPointers(), Stack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & Stack, True)

        End Try
    End Sub

    ''' <summary>
    ''' Sends "TuneAPR" through the shared helper.
    ''' </summary>
    Private Sub chkTuneAPR_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles chkTuneAPR.MouseUp

        Dim Stack As String = String.Empty

        Try
            AddStrategyWizardBoolParam("TuneAPR")

        Catch ex As Exception When FilterNativeException(GetExceptionPointers(), Stack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & Stack, True)

        End Try
    End Sub

    ''' <summary>
    ''' Sends "TuneUniqueness"; errors are logged with the same True flag as the other click
    ''' handlers.
    ''' </summary>
    Private Sub chkTuneUniqueness_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles chkTuneUniqueness.MouseUp

        Dim Stack As String = String.Empty

        Try
            AddStrategyWizardBoolParam("TuneUniqueness")

        Catch ex As Exception When FilterNativeException(GetExceptionPointers(), Stack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & Stack, True)

        End Try
    End Sub

    ''' <summary>
    ''' The last of the six handlers, sending "TuneHits"; the name must match the setting that
    ''' GetValues reports through bTuning_TuneHits.
    ''' </summary>
    Private Sub chkTuneHits_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles chkTuneHits.MouseUp

        Dim Stack As String = String.Empty

        Try
            AddStrategyWizardBoolParam("TuneHits")

        Catch ex As Exception When FilterNativeException(GetExceptionPointers(), Stack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & Stack, True)

        End Try
    End Sub
End Class
