' A dialog for editing four internal-validation settings: a data-set method chosen as Symbol or
' Time Slice, a number of validation data sets, and bar counts for the training and validation
' periods. The caller first calls Initialize to fill the controls, shows the dialog, and after an
' OK result reads the edited values back with GetValues. OK closes the form only once ValidateData
' accepts all three text boxes. When Initialize receives a non-null parameter delegate, clicking a
' field sends that field's name to the delegate instead of just editing it.
Imports EldeLin.modLocalize
Imports EldeLin
Imports OSGeneticAlgorithmSolver
Public Class frmBlockGAInternaValidation
    Inherits EldeLin.frmBase

    ''' <summary>
    ''' Set by Initialize and checked by every click handler; while it is Nothing, clicking a field
    ''' does nothing beyond normal editing.
    ''' </summary>
    Private mdelAddParam As EldeLin.CStrategyBlockBase.DelegateAddStrategyFinderParameter

    Protected Overrides Sub InitializeNSComponents()

    End Sub

    Protected Overrides Sub TranslateForm()
        Me.Text = TL("ARM6 Internal Validation Settings")

        cmdOK.Text = TL("&OK")
        cmdCancel.Text = TL("&Cancel")
    End Sub

    ''' <summary>
    ''' The values are displayed before the delegate check, so the fields are filled whether or not
    ''' a delegate was supplied.
    ''' </summary>
    Public Sub Initialize(ByVal nDataSetValidationMethod As CGADataSet.EnumDataSetMethod, ByVal nNumValidationDataSets As Integer, _
                          ByVal nValidationTrainNumBars As Integer, ByVal nValidationNumBars As Integer, ByVal delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter)
        Dim sNativeExceptionInfo As String = String.Empty
        Try
            mdelAddParam = delAddParam

            DisplaySettings(nDataSetValidationMethod, nNumValidationDataSets, nValidationTrainNumBars, nValidationNumBars)

            If (mdelAddParam Is Nothing) = True Then
                Exit Sub
            End If

            ' The hand cursors appear only when a delegate exists, marking the fields whose clicks
            ' will report a parameter name.
            cmbValidationMethod.Cursor = Cursors.Hand
            txtNumValidationDataSets.Cursor = Cursors.Hand
            txtTrainingPeriodsNumBars.Cursor = Cursors.Hand
            txtValidationPeriodsNumBars.Cursor = Cursors.Hand

        Catch exception As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeExceptionInfo)
            modOTError.LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)
        End Try
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim sNativeExceptionInfo As String = String.Empty
        Try
            Dim sErrorMsg As String = ""
            ' On failure the form stays open with the user's text unchanged, so the first bad
            ' field can be corrected.
            If ValidateData(sErrorMsg) = False Then
                MsgBox(sErrorMsg, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Invalid Value")
                Exit Sub
            End If
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        Catch exception As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeExceptionInfo)
            modOTError.LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, True)
        End Try
    End Sub

    ''' <summary>
    ''' The combo is cleared before its two entries are added, so calling this again does not
    ''' duplicate them.
    ''' </summary>
    Private Sub DisplaySettings(ByVal nDataSetValidationMethod As OSGeneticAlgorithmSolver.CGADataSet.EnumDataSetMethod, ByVal nNumValidationDataSets As Integer, ByVal nValidationTrainNumBars As Integer, ByVal nValidationNumBars As Integer)
        cmbValidationMethod.Items.Clear()
        cmbValidationMethod.Items.Add("Symbol")
        cmbValidationMethod.Items.Add("Time Slice")

        ' Any method value other than these two leaves the combo with no selection. GetValues then
        ' reads empty text and returns enuDefault.
        Select Case nDataSetValidationMethod
            Case CGADataSet.EnumDataSetMethod.enuSymbol
                cmbValidationMethod.SelectedItem = "Symbol"
            Case CGADataSet.EnumDataSetMethod.enuTimeSlices
                cmbValidationMethod.SelectedItem = "Time Slice"
        End Select

        txtNumValidationDataSets.Text = nNumValidationDataSets.ToString
        txtTrainingPeriodsNumBars.Text = nValidationTrainNumBars.ToString
        txtValidationPeriodsNumBars.Text = nValidationNumBars.ToString
    End Sub

    ''' <summary>
    ''' Call this only after the dialog closed with OK; the CInt conversions rely on ValidateData
    ''' having accepted each text box.
    ''' </summary>
    Friend Sub GetValues(ByRef nDataSetValidationMethod As CGADataSet.EnumDataSetMethod, ByRef nNumValidationDataSets As Integer, _
                         ByRef nValidationTrainNumBars As Integer, ByRef nValidateNumBars As Integer)
        ' The text is lower-cased before matching, so "Time Slice" matches "time slice". Text that
        ' matches none of the three cases leaves the caller's ByRef method value unchanged.
        Select Case CStr(cmbValidationMethod.Text.ToLower)
            Case ""
                nDataSetValidationMethod = CGADataSet.EnumDataSetMethod.enuDefault
            Case "symbol"
                nDataSetValidationMethod = CGADataSet.EnumDataSetMethod.enuSymbol
            Case "time slice"
                nDataSetValidationMethod = CGADataSet.EnumDataSetMethod.enuTimeSlices
        End Select

        nNumValidationDataSets = CInt(txtNumValidationDataSets.Text)
        nValidationTrainNumBars = CInt(txtTrainingPeriodsNumBars.Text)
        nValidateNumBars = CInt(txtValidationPeriodsNumBars.Text)

    End Sub

    ''' <summary>
    ''' The fields are checked in display order and the first failure is reported, so only one
    ''' message is shown at a time.
    ''' </summary>
    Private Function ValidateData(ByRef sErrorMsg As String) As Boolean
        sErrorMsg = ""

        ' IsNumeric is tested first so that CInt in the ElseIf never sees non-numeric text.
        If IsNumeric(txtNumValidationDataSets.Text) = False Then
            sErrorMsg = "'Num Validation Data Sets' needs to be a numeric value."
            ValidateData = False
            Exit Function
        ElseIf CInt(txtNumValidationDataSets.Text) <= 0 Then
            sErrorMsg = "'Num Validation Data Sets' needs to be a positive value."
            ValidateData = False
            Exit Function
        End If

        If IsNumeric(txtTrainingPeriodsNumBars.Text) = False Then
            sErrorMsg = "'Training Periods Num Bars' needs to be a numeric value."
            ValidateData = False
            Exit Function
        ElseIf CInt(txtTrainingPeriodsNumBars.Text) <= 0 Then
            sErrorMsg = "'Training Periods Num Bars' needs to be a positive value."
            ValidateData = False
            Exit Function
        End If

        If IsNumeric(txtValidationPeriodsNumBars.Text) = False Then
            sErrorMsg = "'Validation Periods Num Bars' needs to be a numeric value."
            ValidateData = False
            Exit Function
        ElseIf CInt(txtValidationPeriodsNumBars.Text) <= 0 Then
            sErrorMsg = "'Validation Periods Num Bars' needs to be a positive value."
            ValidateData = False
            Exit Function
        End If

        ValidateData = True
    End Function


    ''' <summary>
    ''' Registers the field as a Long-typed parameter. The three-slot array carries the name in its
    ''' last slot, with the first two left Nothing.
    ''' </summary>
    Private Sub AddStrategyWizardIntParam(ByVal sParam As String)
        If (mdelAddParam Is Nothing) = False Then
            Call mdelAddParam(New String() {Nothing, Nothing, sParam}, enuFieldType.enuFieldTypeLong, False, 0, 0, 0)
        End If
    End Sub

    ''' <summary>
    ''' Same as the Int helper, but registers a Single-typed parameter.
    ''' </summary>
    Private Sub AddStrategyWizardSingleParam(ByVal sParam As String)
        If (mdelAddParam Is Nothing) = False Then
            Call mdelAddParam(New String() {Nothing, Nothing, sParam}, enuFieldType.enuFieldTypeSingle, False, 0, 0, 0)
        End If
    End Sub

    ''' <summary>
    ''' Same as the Int helper, but registers a Boolean-typed parameter.
    ''' </summary>
    Private Sub AddStrategyWizardBoolParam(ByVal sParam As String)
        If (mdelAddParam Is Nothing) = False Then
            Call mdelAddParam(New String() {Nothing, Nothing, sParam}, enuFieldType.enuFieldTypeBoolean, False, 0, 0, 0)
        End If
    End Sub

    Private Sub cmbValidationMethod_MouseUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbValidationMethod.MouseUp
        Dim sNativeExceptionInfo As String = String.Empty
        Try
            If (mdelAddParam Is Nothing) = True Then
                Exit Sub
            End If

            ' Unlike the text-box fields, the method combo registers with True and the values 1, 2
            ' and 1 instead of False and zeros; the combo holds two entries.
            Call mdelAddParam(New String() {Nothing, Nothing, "ValidationMethod"}, enuFieldType.enuFieldTypeLong, True, 1, 2, 1)
        Catch exception As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeExceptionInfo)
            modOTError.LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, True)
        End Try
    End Sub

    ''' <summary>
    ''' Reports "NumValidationDataSets" when the data-set count box is clicked; the helper skips the
    ''' call when no delegate is set.
    ''' </summary>
    Private Sub txtNumValidationDataSets_MouseUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNumValidationDataSets.MouseUp
        Dim sNativeExceptionInfo As String = String.Empty
        Try
            AddStrategyWizardIntParam("NumValidationDataSets")
        Catch exception As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeExceptionInfo)
            modOTError.LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, True)
        End Try
    End Sub

    ''' <summary>
    ''' This handler is wired to the validation-periods box and reports "ValidationPeriodsNumBars".
    ''' </summary>
    Private Sub txtTrainingPeriodsNumBars_MouseUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtValidationPeriodsNumBars.MouseUp
        Dim sNativeExceptionInfo As String = String.Empty
        Try
            AddStrategyWizardIntParam("ValidationPeriodsNumBars")
        Catch exception As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeExceptionInfo)
            modOTError.LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, True)
        End Try
    End Sub

    ''' <summary>
    ''' This handler is wired to the training-periods box and reports "TrainingPeriodsNumBars".
    ''' </summary>
    Private Sub txtValidationPeriodsNumBars_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtTrainingPeriodsNumBars.MouseUp
        Dim sNativeExceptionInfo As String = String.Empty
        Try
            AddStrategyWizardIntParam("TrainingPeriodsNumBars")
        Catch exception As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeExceptionInfo)
            modOTError.LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, True)
        End Try
    End Sub
End Class
