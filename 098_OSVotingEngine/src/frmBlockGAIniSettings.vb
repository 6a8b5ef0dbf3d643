''' <summary>
''' Shows the genetic-algorithm solver's internal settings in a dialog and saves the user's edits
''' back. Initialize fills the controls by having a new OSGeneticAlgorithmSolver.CGeneticAlgorithm
''' load its settings. OK runs ValidateData and then SaveData, which loads the settings again,
''' overwrites the edited fields, saves them and closes the form. Fractional settings are shown as
''' whole percentages and divided by 100 on save. When Initialize receives a delegate, it is kept in
''' mdelAddParam, and clicking a field also sends that field's parameter name to the delegate
''' through the MouseUp handlers, mostly via the AddStrategyWizard helpers.
''' </summary>
Public Class frmBlockGAIniSettings
    Inherits EldeLin.frmBase

    ''' <summary>
    ''' Set only by Initialize; every MouseUp path checks it for Nothing before invoking, so the
    ''' dialog still works as a plain settings editor when no delegate is given.
    ''' </summary>
    Private mdelAddParam As EldeLin.CStrategyBlockBase.DelegateAddStrategyFinderParameter

    Protected Overrides Sub InitializeNSComponents()

    End Sub

    ''' <summary>
    ''' Sets the window caption and both button labels from modLocalize.TL, called with the English
    ''' text, instead of assigning literals directly.
    ''' </summary>
    Protected Overrides Sub TranslateForm()
        Me.Text = EldeLin.modLocalize.TL("ARM6 INI settings")
        cmdOK.Text = EldeLin.modLocalize.TL("&OK")
        cmdCancel.Text = EldeLin.modLocalize.TL("&Cancel")
    End Sub



    ''' <summary>
    ''' Call this before showing the form. It stores the delegate, fills every control from the
    ''' loaded settings, and only when the delegate is present switches the fields to a hand cursor.
    ''' </summary>
    Public Sub Initialize(ByVal delAddParam As EldeLin.CStrategyBlockBase.DelegateAddStrategyFinderParameter)
        Dim sErrMsg As String = String.Empty

        Try
            mdelAddParam = delAddParam

            ' Runs before the Nothing check, so the settings are displayed even when no delegate
            ' was passed.
            DisplaySettings(OSUtility.modAppUtils.AppPath & "\arm6.ini")

            ' Without a delegate the MouseUp handlers forward nothing, so the fields keep their
            ' default cursor.
            If mdelAddParam Is Nothing Then
                Exit Sub
            End If

            ' The hand cursor goes on exactly the fourteen controls that have MouseUp handlers
            ' below: ten text boxes, three check boxes and the deletion-method combo.
            txtDeltaIterations.Cursor = Cursors.Hand
            txtDeltaRules.Cursor = Cursors.Hand
            txtExploratoryPercent.Cursor = Cursors.Hand
            txtKickSurvivorsMinRules.Cursor = Cursors.Hand
            txtKickSurvivorsNumIterations.Cursor = Cursors.Hand
            txtMinDeltaFitnessPercent.Cursor = Cursors.Hand
            txtMinRulesFoundToEnableTuning.Cursor = Cursors.Hand
            txtPopulationIndex.Cursor = Cursors.Hand
            txtRestoreAfterNIterations.Cursor = Cursors.Hand
            txtRuleCrossoverPercent.Cursor = Cursors.Hand
            chkFilterInTrade.Cursor = Cursors.Hand
            chkDumpGeneOutput.Cursor = Cursors.Hand
            chkDebugAutoInput.Cursor = Cursors.Hand
            cmbDeletionMethod.Cursor = Cursors.Hand


        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sErrMsg)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrMsg, False)
        End Try
    End Sub


    ''' <summary>
    ''' Validation comes first, so SaveData's CInt calls only see text that passed IsNumeric and
    ''' range checks. On failure the first failing field's message is shown, nothing is saved, and
    ''' the form stays open for correction.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim sErrMsg As String = String.Empty

        Try

            Dim sErrorMsg As String = ""

            If ValidateData(sErrorMsg) = False Then
                MsgBox(sErrorMsg, MsgBoxStyle.Exclamation, "Invalid Value")
                Exit Sub
            End If

            SaveData()
            ' Reached only after SaveData returns; an exception during saving skips the close.
            Me.Close()

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sErrMsg)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrMsg, True)
        End Try
    End Sub

    ''' <summary>
    ''' Values come from a new CGeneticAlgorithm after LoadInternalSettings. Counts are shown as
    ''' they are, and Single fractions are multiplied by 100. For example, 0.25 is shown as "25",
    ''' and 0.125 is shown as "12.5", which ValidateData and SaveData later round through CInt.
    ''' </summary>
    Private Sub DisplaySettings(ByVal sIniPath As String)

        Dim ga As New OSGeneticAlgorithmSolver.CGeneticAlgorithm
        ga.LoadInternalSettings()

        txtKickSurvivorsMinRules.Text = ga.mnEvolve_KickSurvivorsMinRules.ToString()
        txtKickSurvivorsNumIterations.Text = ga.mnEvolve_KickSurvivorsNumIterations.ToString()

        txtRuleCrossoverPercent.Text = (ga.mfEvolve_RuleCrossoverPercent * 100.0F).ToString()
        chkFilterInTrade.Checked = ga.mbFilterInTrade


        txtMinDeltaFitnessPercent.Text = (ga.mfGeneReduction_MinDeltaFitnessPerc * 100.0F).ToString()
        chkDumpGeneOutput.Checked = ga.mbGeneReduction_Log

        ' Rebuilt on each call so the two entries appear once. These strings must match, ignoring
        ' case, the ones SaveData's Select Case compares against.
        cmbDeletionMethod.Items.Clear()
        cmbDeletionMethod.Items.Add("Used/Iteration")
        cmbDeletionMethod.Items.Add("Delta Fitness")


        txtExploratoryPercent.Text = (ga.mfAutoInputs_ExploratoryPercent * 100.0F).ToString()
        ' True selects "Used/Iteration" and False selects "Delta Fitness"; SaveData maps the text
        ' back to the flag the same way.
        cmbDeletionMethod.Text = If(ga.mbAutoInputs_DeleteByUsedStatistic, "Used/Iteration", "Delta Fitness")
        chkDebugAutoInput.Checked = ga.mbAutoInputs_Log

        txtMinRulesFoundToEnableTuning.Text = ga.mnTuning_MinRulesFoundToEnableTuning.ToString()
        txtDeltaRules.Text = ga.mnTuning_DeltaRules.ToString()
        txtDeltaIterations.Text = ga.mnTuning_DeltaIterations.ToString()
        txtPopulationIndex.Text = ga.mnTuning_PopulationIndex.ToString()
        txtRestoreAfterNIterations.Text = ga.mnTuning_RestoreAfterNIterations.ToString()


    End Sub


    ''' <summary>
    ''' Writes the form's values to the solver's stored settings. It relies on ValidateData having
    ''' accepted every text box, because each CInt below would throw on text it cannot convert.
    ''' </summary>
    Private Sub SaveData()
        Dim ga As New OSGeneticAlgorithmSolver.CGeneticAlgorithm
        ' Starts from freshly loaded values, then overwrites only the fields this form edits
        ' before calling SaveInternalSettings.
        ga.LoadInternalSettings()

        ' CInt rounds half to even, so "7.5" is stored as 8 and "6.5" as 6.
        ga.mnEvolve_KickSurvivorsMinRules = CInt(txtKickSurvivorsMinRules.Text)
        ga.mnEvolve_KickSurvivorsNumIterations = CInt(txtKickSurvivorsNumIterations.Text)

        ' Converts a whole percent back to a fraction: "25" gives 25 / 100.0F = 0.25. A displayed
        ' "12.5" is first rounded by CInt to 12 and is saved as 0.12.
        ga.mfEvolve_RuleCrossoverPercent = CInt(txtRuleCrossoverPercent.Text) / 100.0F
        ga.mbFilterInTrade = chkFilterInTrade.Checked

        ga.mfGeneReduction_MinDeltaFitnessPerc = CInt(txtMinDeltaFitnessPercent.Text) / 100.0F
        ga.mbGeneReduction_Log = chkDumpGeneOutput.Checked

        ' Repopulates the combo with the same two entries before its Text is read below.
        cmbDeletionMethod.Items.Clear()
        cmbDeletionMethod.Items.Add("Used/Iteration")
        cmbDeletionMethod.Items.Add("Delta Fitness")

        ga.mfAutoInputs_ExploratoryPercent = CInt(txtExploratoryPercent.Text) / 100.0F

        ' Lower-casing makes the comparison case-insensitive. Text matching neither Case leaves
        ' mbAutoInputs_DeleteByUsedStatistic at its loaded value.
        Dim sTest As String = cmbDeletionMethod.Text.ToLower()

        Select Case sTest
            Case "used/iteration"
                ga.mbAutoInputs_DeleteByUsedStatistic = True
            Case "delta fitness"
                ga.mbAutoInputs_DeleteByUsedStatistic = False
        End Select

        ga.mbAutoInputs_Log = chkDebugAutoInput.Checked
        ga.mnTuning_MinRulesFoundToEnableTuning = CInt(txtMinRulesFoundToEnableTuning.Text)

        ga.mnTuning_DeltaRules = CInt(txtDeltaRules.Text)
        ga.mnTuning_DeltaIterations = CInt(txtDeltaIterations.Text)
        ga.mnTuning_PopulationIndex = CInt(txtPopulationIndex.Text)
        ga.mnTuning_RestoreAfterNIterations = CInt(txtRestoreAfterNIterations.Text)

        ' Until this call, every assignment above changes only the in-memory object.
        ga.SaveInternalSettings()
    End Sub


    ''' <summary>
    ''' Checks the fields in a fixed order and stops at the first failure, putting that field's
    ''' message in sErrorMsg and returning False. On success it returns True with sErrorMsg empty.
    ''' Each field is tested with IsNumeric before any CInt, so the conversion never receives
    ''' non-numeric text.
    ''' </summary>
    Private Function ValidateData(ByRef sErrorMsg As String) As Boolean
        sErrorMsg = ""

        If IsNumeric(txtKickSurvivorsMinRules.Text) = False Then
            sErrorMsg = "'Kick Survivors Min Rules' needs to be a numeric value."
            Return False
        End If

        ' Count fields must be at least 1 after CInt rounding. For example, "0.4" rounds to 0 and
        ' is rejected, while "0.6" rounds to 1 and passes.
        If CInt(txtKickSurvivorsMinRules.Text) <= 0 Then
            sErrorMsg = "'Kick Survivors Min Rules' needs to be a positive value."
            Return False
        End If

        If IsNumeric(txtKickSurvivorsNumIterations.Text) = False Then
            sErrorMsg = "'Kick Survivors Num Iterations' needs to be a numeric value."
            Return False
        End If
        If CInt(txtKickSurvivorsNumIterations.Text) <= 0 Then
            sErrorMsg = "'Kick Survivors Num Iterations' needs to be a positive value."
            Return False
        End If


        If IsNumeric(txtRuleCrossoverPercent.Text) = False Then
            sErrorMsg = "'Rule Crossover Percent' needs to be a numeric value."
            Return False
        End If

        ' Percent fields accept 0 through 100 inclusive after rounding. For example, "100.4"
        ' passes as 100 and "-0.4" passes as 0, matching what SaveData will store.
        If CInt(txtRuleCrossoverPercent.Text) < 0 OrElse CInt(txtRuleCrossoverPercent.Text) > 100 Then
            sErrorMsg = "'Rule Crossover Percent' needs to be between 0 and 100."
            Return False
        End If


        If IsNumeric(txtMinDeltaFitnessPercent.Text) = False Then
            sErrorMsg = "'Min Delta Fitness Percent' needs to be a numeric value."
            Return False
        End If

        If CInt(txtMinDeltaFitnessPercent.Text) < 0 OrElse CInt(txtMinDeltaFitnessPercent.Text) > 100 Then
            sErrorMsg = "'Min Delta Fitness Percent' needs to be between 0 and 100."
            Return False
        End If


        If IsNumeric(txtExploratoryPercent.Text) = False Then
            sErrorMsg = "'Exploratory Percent needs to be a numeric value."
            Return False
        End If

        If CInt(txtExploratoryPercent.Text) < 0 OrElse CInt(txtExploratoryPercent.Text) > 100 Then
            sErrorMsg = "'Exploratory Percent' needs to be between 0 and 100."
            Return False
        End If

        ' The five tuning counts that follow use the same numeric-then-positive pattern as the
        ' Kick Survivors counts.
        If IsNumeric(txtMinRulesFoundToEnableTuning.Text) = False Then
            sErrorMsg = "'Min Rules to Start Tuning' needs to be a numeric value."
            Return False
        End If

        If CInt(txtMinRulesFoundToEnableTuning.Text) <= 0 Then
            sErrorMsg = "'Min Rules to Start Tuning' needs to be a positive value."
            Return False
        End If

        If IsNumeric(txtDeltaRules.Text) = False Then
            sErrorMsg = "'Delta Rules' needs to be a numeric value."
            Return False
        End If

        If CInt(txtDeltaRules.Text) <= 0 Then
            sErrorMsg = "'Delta Rules' needs to be a positive value."
            Return False
        End If

        If IsNumeric(txtDeltaIterations.Text) = False Then
            sErrorMsg = "'Delta Iterations' needs to be a numeric value."
            Return False
        End If

        If CInt(txtDeltaIterations.Text) <= 0 Then
            sErrorMsg = "'Delta Iterations' needs to be a positive value."
            Return False
        End If

        If IsNumeric(txtPopulationIndex.Text) = False Then
            sErrorMsg = "'Population Index' needs to be a numeric value."
            Return False
        End If

        If CInt(txtPopulationIndex.Text) <= 0 Then
            sErrorMsg = "'Population Index' needs to be a positive value."
            Return False
        End If


        If IsNumeric(txtRestoreAfterNIterations.Text) = False Then
            sErrorMsg = "'Restore After N-Iterations' needs to be a numeric value."
            Return False
        End If

        If CInt(txtRestoreAfterNIterations.Text) <= 0 Then
            sErrorMsg = "'Restore After N-Iterations' needs to be a positive value."
            Return False
        End If

        Return True
    End Function


    ''' <summary>
    ''' Builds a three-element array with the parameter name at index 2 and Nothing in the first two
    ''' slots. It passes the delegate that array, a field type, False and three zeros, and does
    ''' nothing when no delegate is set. It passes enuFieldTypeSingle, the same as
    ''' AddStrategyWizardSingleParam, so the two helpers send identical arguments.
    ''' </summary>
    Private Sub AddStrategyWizardIntParam(ByVal sParam As String)

        If mdelAddParam IsNot Nothing Then
            Dim sVars() As String = {Nothing, Nothing, sParam}
            mdelAddParam.Invoke(sVars, EldeLin.enuFieldType.enuFieldTypeSingle, False, 0.0F, 0.0F, 0.0F)
        End If
    End Sub

    ''' <summary>
    ''' Called only by the MinDeltaFitnessPercent handler; every other numeric text box goes through
    ''' AddStrategyWizardIntParam.
    ''' </summary>
    Private Sub AddStrategyWizardSingleParam(ByVal sParam As String)
        If mdelAddParam IsNot Nothing Then
            Dim sVars() As String = {Nothing, Nothing, sParam}
            mdelAddParam.Invoke(sVars, EldeLin.enuFieldType.enuFieldTypeSingle, False, 0.0F, 0.0F, 0.0F)
        End If
    End Sub

    ''' <summary>
    ''' Same argument layout as the other helpers but with enuFieldTypeBoolean. It is used by the
    ''' three check boxes.
    ''' </summary>
    Private Sub AddStrategyWizardBoolParam(ByVal sParam As String)
        If mdelAddParam IsNot Nothing Then
            Dim sVars() As String = {Nothing, Nothing, sParam}
            mdelAddParam.Invoke(sVars, EldeLin.enuFieldType.enuFieldTypeBoolean, False, 0.0F, 0.0F, 0.0F)
        End If
    End Sub


    ''' <summary>
    ''' Most MouseUp handlers below follow this shape: send one fixed parameter name through a
    ''' helper, and log through modOTError.LogError only when FilterNativeException returns True for
    ''' the exception. If the filter returns False, the exception is not handled here.
    ''' </summary>
    Private Sub txtKickSurvivorsNumIterations_MouseUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKickSurvivorsNumIterations.MouseUp
        Dim sErrMsg As String = String.Empty

        Try

            AddStrategyWizardIntParam("KickSurvivorsNumIterations")

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sErrMsg)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrMsg, True)
        End Try
    End Sub

    Private Sub txtKickSurvivorsMinRules_MouseUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKickSurvivorsMinRules.MouseUp
        Dim sErrMsg As String = String.Empty

        Try

            AddStrategyWizardIntParam("KickSurvivorsMinRules")

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sErrMsg)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrMsg, True)
        End Try

    End Sub

    ''' <summary>
    ''' Although the value is a percentage, it is sent through the Int helper, as the
    ''' ExploratoryPercent handler also does.
    ''' </summary>
    Private Sub txtRuleCrossoverPercent_MouseUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRuleCrossoverPercent.MouseUp
        Dim sErrMsg As String = String.Empty

        Try

            AddStrategyWizardIntParam("RuleCrossoverPercent")

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sErrMsg)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrMsg, True)
        End Try
    End Sub

    Private Sub chkFilterInTrade_MouseUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkFilterInTrade.MouseUp
        Dim sErrMsg As String = String.Empty

        Try

            AddStrategyWizardBoolParam("FilterInTrade")

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sErrMsg)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrMsg, True)
        End Try
    End Sub

    Private Sub txtMinDeltaFitnessPercent_MouseUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMinDeltaFitnessPercent.MouseUp
        Dim sErrMsg As String = String.Empty

        Try

            AddStrategyWizardSingleParam("MinDeltaFitnessPercent")

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sErrMsg)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrMsg, True)
        End Try
    End Sub

    ''' <summary>
    ''' The name sent is "DumpGene", not the control's full name. The delegate receives these fixed
    ''' strings, not anything derived from control names.
    ''' </summary>
    Private Sub chkDumpGeneOutput_MouseUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkDumpGeneOutput.MouseUp
        Dim sErrMsg As String = String.Empty

        Try

            AddStrategyWizardBoolParam("DumpGene")

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sErrMsg)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrMsg, True)
        End Try
    End Sub

    Private Sub txtMinRulesFoundToEnableTuning_MouseUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMinRulesFoundToEnableTuning.MouseUp
        Dim sErrMsg As String = String.Empty

        Try

            AddStrategyWizardIntParam("MinRulesFoundToEnableTuning")

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sErrMsg)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrMsg, True)
        End Try
    End Sub

    Private Sub txtDeltaRules_MouseUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDeltaRules.MouseUp
        Dim sErrMsg As String = String.Empty

        Try

            AddStrategyWizardIntParam("DeltaRules")

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sErrMsg)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrMsg, True)
        End Try
    End Sub


    Private Sub txtDeltaIterations_MouseUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDeltaIterations.MouseUp
        Dim sErrMsg As String = String.Empty

        Try

            AddStrategyWizardIntParam("DeltaIterations")

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sErrMsg)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrMsg, True)
        End Try
    End Sub

    Private Sub txtPopulationIndex_MouseUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPopulationIndex.MouseUp
        Dim sErrMsg As String = String.Empty

        Try

            AddStrategyWizardIntParam("PopulationIndex")

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sErrMsg)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrMsg, True)
        End Try
    End Sub

    Private Sub txtRestoreAfterNIterations_MouseUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRestoreAfterNIterations.MouseUp
        Dim sErrMsg As String = String.Empty

        Try

            AddStrategyWizardIntParam("RestoreAfterNIterations")

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sErrMsg)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrMsg, True)
        End Try
    End Sub

    Private Sub txtExploratoryPercent_MouseUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtExploratoryPercent.MouseUp
        Dim sErrMsg As String = String.Empty

        Try

            AddStrategyWizardIntParam("ExploratoryPercent")

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sErrMsg)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrMsg, True)
        End Try
    End Sub

    ''' <summary>
    ''' The only handler that calls the delegate directly. It passes True and 0, 1, 1 where the
    ''' helpers pass False and three zeros, still with enuFieldTypeSingle.
    ''' </summary>
    Private Sub cmbDeletionMethod_MouseUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbDeletionMethod.MouseUp
        Dim sErrMsg As String = String.Empty

        Try

            ' Needs its own Nothing check because it bypasses the helpers, which normally perform
            ' that check.
            If mdelAddParam Is Nothing Then
                Exit Sub
            End If


            ' Same three-slot layout as the helpers, with the name at index 2.
            Dim sVars() As String = {Nothing, Nothing, "DeletionMethod"}
            mdelAddParam.Invoke(sVars, EldeLin.enuFieldType.enuFieldTypeSingle, True, 0.0F, 1.0F, 1.0F)

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sErrMsg)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrMsg, True)
        End Try
    End Sub

    ''' <summary>
    ''' Third Boolean field; like the other check boxes it sends its name through
    ''' AddStrategyWizardBoolParam.
    ''' </summary>
    Private Sub chkDebugAutoInput_MouseUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkDebugAutoInput.MouseUp
        Dim sErrMsg As String = String.Empty

        Try

            AddStrategyWizardBoolParam("DebugAutoInput")

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sErrMsg)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrMsg, True)
        End Try
    End Sub

End Class
