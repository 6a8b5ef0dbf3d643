' Runs the dialog for a block's genetic-algorithm signal settings: translated captions and
' tooltips, sizing of the embedded editor, filter and target controls, and handlers for OK,
' Cancel, Reset, the long/short view switch and the requirement and configuration checkboxes. OK
' collects the genes from the editor, counts their distinct frequency domains and validates them.
' If the changes require it, it asks before deleting knowledge bases and/or samples through moGA,
' then compacts the database and stores the gene count. Every handler returns early while mbInit
' is set. When mdelAddParam is assigned, checkbox clicks are undone and forwarded as parameter
' requests instead of changing settings.
Imports EldeLin
Imports OSUtility
Imports OSUtility.modAITypes
Imports OSUtility.modDBUtils
Imports OSGeneticAlgorithmSolver

Partial Friend Class frmBlockGASignals
	Inherits EldeLin.frmBase

#Region "Windows Form Designer generated code "
    ''' <summary>
    ''' Every caption and tooltip passes through TL, so the text shown is whatever TL returns for
    ''' these English strings.
    ''' </summary>
    Protected Overrides Sub TranslateForm()
        Me.Text = TL("GA Signals")
        '.. Buttons
        cmdCancel.Text = TL("&Cancel")
        '.. Signal Settings
        Me.ToolTip1.SetToolTip(Me.optLongs, TL("Train the GA for longs only."))
        Me.ToolTip1.SetToolTip(Me.optShorts, TL("Train the GA for shorts only."))
        Me.ToolTip1.SetToolTip(Me.optBoth, TL("Train the GA for both longs and shorts."))
        Me.ToolTip1.SetToolTip(Me.optBacktest, TL("Use the baktest period for data collection."))
        Me.ToolTip1.SetToolTip(Me.optCustomDate, TL("Use a custom data collection period."))
        Me.ToolTip1.SetToolTip(Me.txtBarsPriorTo, TL("Number of bars used for data collection."))
        Me.ToolTip1.SetToolTip(Me.tpLastDate, TL("Date of the last bar used for data collection."))
        Me.ToolTip1.SetToolTip(Me.chkProfit, TL("Enable the Profit requirement for training."))
        Me.ToolTip1.SetToolTip(Me.chkHitRate, TL("Enable the Hit Rate requirement for training."))
        Me.ToolTip1.SetToolTip(Me.chkAPR, TL("Enable the APR requirement for training."))
        Me.ToolTip1.SetToolTip(Me.chkMinHits, TL("Enable the Min Hits requirement for training."))
        Me.ToolTip1.SetToolTip(Me.chkMaxHits, TL("Enable the Max Hits requirement for training."))
        Me.ToolTip1.SetToolTip(Me.txtProfit, TL("Specify the minimum required Average Profit for rules."))
        Me.ToolTip1.SetToolTip(Me.txtHitRate, TL("Specify the minimum required Average Hit Rate for rules."))
        Me.ToolTip1.SetToolTip(Me.txtMinEC, TL("Specify the minimum required Equity Curve daily gain for rules."))
        Me.ToolTip1.SetToolTip(Me.txtMinProfit, TL("Specify the minimum Profit required for successful hits."))
        Me.ToolTip1.SetToolTip(Me.txtAPR, TL("Specify the minimum required Average APR for rules."))
        Me.ToolTip1.SetToolTip(Me.txtMinHits, TL("Specify the minimum required number of Hits for rules."))
        Me.ToolTip1.SetToolTip(Me.txtMaxHits, TL("Specify the maximum number of Hits for rules."))
        Me.ToolTip1.SetToolTip(Me.txtUniqueness, TL("Specify the minimum required Uniqueness for rules."))
        Me.ToolTip1.SetToolTip(Me.chkAutomatic, TL("Automatically conifgure the GA."))
        Me.ToolTip1.SetToolTip(Me.chkDontCare, TL("Allow Don't Care genes during training."))
        Me.ToolTip1.SetToolTip(Me.chkFrequencyDomain, TL("Only Allow one Active Gene for each Frequency Domain."))
        Me.ToolTip1.SetToolTip(Me.txtMinGenes, TL("Specify the minimum number of active genes when Don't Care genes are allowed."))
        Me.ToolTip1.SetToolTip(Me.txtNumRules, TL("Specify the number of surviving chromosomes at the end of each iteration."))
        Me.ToolTip1.SetToolTip(Me.txtDiscretization, TL("Specify the number of intervals in which to discretize the continuous measurements."))
        Me.ToolTip1.SetToolTip(Me.txtPopSize, TL("Specify the total number of population size."))
        Me.ToolTip1.SetToolTip(Me.txtMutation, TL("Specify the percentage of chromosomes that undergo mutation at each iteration."))
        Me.ToolTip1.SetToolTip(Me.txtConsecutiveBars, TL("Specify the number of consecutive bars which constitute one hit on a given symbol."))
        Me.ToolTip1.SetToolTip(Me.optManual, TL("Manually stop the training session."))
        Me.ToolTip1.SetToolTip(Me.optMaxIter, TL("Stop training after a set number of iterations."))
        Me.ToolTip1.SetToolTip(Me.txtIterations, TL("Specify the total number of iterations."))
        Me.ToolTip1.SetToolTip(Me.txtReInitialize, TL("Specify the number of iteration after which the population is randomly reinitialized."))
        Me.ToolTip1.SetToolTip(Me.chkRerun, TL("Enable training."))
        '.. Buttons
        Me.ToolTip1.SetToolTip(Me.cmdReset, TL("Delete current Knowledge Bases and/or collected Samples."))
        Me.ToolTip1.SetToolTip(Me.cmdCancel, TL("Cancel any changes made."))
        Me.ToolTip1.SetToolTip(Me.cmdOK, TL("Accept the changes."))

    End Sub
	''' <summary>
	''' Gives each embedded control its matching placeholder label through SetControlSize.
	''' </summary>
	Protected Overrides Sub InitializeNSComponents()
		ctlAIEditor1.SetControlSize(Me.lblctlAIEditor)
		ctlAIDataFilters1.SetControlSize(Me.lblctlAIDataFilters)
		ctlAITarget1.SetControlSize(Me.lblctlAITarget)
	End Sub
#End Region

    ''' <summary>
    ''' CheckExistance also runs after Reset, so load and reset finish with the same check.
    ''' </summary>
    Private Sub frmBlockGASignals_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim sDetails As String = ""
        Try
            Call CheckExistance()
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sDetails)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sDetails, True)
        End Try
    End Sub
    Private Sub frmBlockGASignals_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Closed
        Dim sDetails As String = ""
        Try
            ' Needs both msPath and msUniqueID to be non-empty. Because And does not
            ' short-circuit, both Len calls always run.
            If Len(msPath) > 0 And Len(msUniqueID) > 0 Then Call (New CIni(msPath, msUniqueID)).Dispose()
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sDetails)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sDetails, True)
        End Try
    End Sub
    ''' <summary>
    ''' Nothing is deleted or closed until the gene list passes ValidateInput and the user confirms
    ''' any deletion. Answering No leaves the dialog open with nothing changed.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim sDetails As String = ""
        Try
            Dim oFDs As SortedList(Of Integer, Integer) = New SortedList(Of Integer, Integer)
            Dim nGenes As Integer
            Dim sMsg As String
            Dim colGenes As Collection = Nothing
            ' In read-only mode the dialog closes with Cancel without reading or validating
            ' anything.
            If mbBlockReadOnly Then
                Me.DialogResult = DialogResult.Cancel
                Exit Sub
            End If
            ' GetValues fills colGenes, which is Nothing until this call.
            Call ctlAIEditor1.GetValues(colGenes)
            nGenes = colGenes.Count
            If nGenes = 0 Then
                Call MsgBox(TL("No genes were specified!"), MsgBoxStyle.OkOnly, BLOCK)
                Exit Sub
            End If
            ' The SortedList is used only as a set of distinct frequency domains. For example,
            ' genes in domains 1, 1 and 3 give oFDs.Count = 2.
            For Each vGene As TypeInput In colGenes
                If Not oFDs.ContainsKey(vGene.nFrequencyDomain) Then Call oFDs.Add(vGene.nFrequencyDomain, vGene.nFrequencyDomain)
            Next
            ' ValidateInput receives both the total gene count and the distinct-domain count.
            If ValidateInput(nGenes, oFDs.Count) Then 'Only change if input is valid
                ' Changes made in the target control also count toward needing new samples and
                ' toward the settings being dirty.
                mbNeedNewSamples = mbNeedNewSamples Or ctlAITarget1.NeedSamples
                mbDirty = mbDirty Or ctlAITarget1.Dirty
                sMsg = TL("The changes you have made require that you delete the ")
                ' The branches are checked in order. Both KBs and samples are deleted only when
                ' new samples are needed, samples exist, settings are dirty and a long or short
                ' side is trained. Dirty with a trained side deletes only KBs. Needing samples
                ' with samples present deletes only samples. Example: mbDirty=True,
                ' mbNeedNewSamples=False, mbLong=True takes the KB-only branch.
                If mbNeedNewSamples And mbSamples And mbDirty And (mbLong Or mbShort) Then
                    sMsg = sMsg & TL("knowledge bases and data samples. Are you sure?")
                    If MsgBox(sMsg, MsgBoxStyle.YesNo, BLOCK) = MsgBoxResult.Yes Then 'delete KBs
                        Call moGA.DeleteKBs(colGenes, False)
                        Call moGA.DeleteSamples()
                        ' The info table is deleted with both argument values, True and False.
                        Call moGA.DeleteInfoTable(True)
                        Call moGA.DeleteInfoTable(False)
                        ' Checking chkRerun turns training back on, since the deleted data has to
                        ' be rebuilt.
                        Me.chkRerun.Checked = True
                        ' mbReset is set only on the paths that delete KBs, not on the
                        ' samples-only path.
                        mbReset = True
                    Else
                        Exit Sub
                    End If
                ElseIf mbDirty And (mbLong Or mbShort) Then
                    sMsg = sMsg & TL("knowledge bases. Are you sure?")
                    If MsgBox(sMsg, MsgBoxStyle.YesNo, BLOCK) = MsgBoxResult.Yes Then
                        Call moGA.DeleteKBs(colGenes, False)
                        Call moGA.DeleteInfoTable(True)
                        Call moGA.DeleteInfoTable(False)
                        Me.chkRerun.Checked = True
                        mbReset = True
                    Else
                        Exit Sub
                    End If
                ElseIf mbNeedNewSamples And mbSamples Then
                    sMsg = sMsg & TL("data samples. Are you sure?")
                    If MsgBox(sMsg, MsgBoxStyle.YesNo, BLOCK) = MsgBoxResult.Yes Then
                        Call moGA.DeleteSamples()
                        Me.chkRerun.Checked = True
                    Else
                        Exit Sub
                    End If
                End If
                Call goMouse.Busy()
                ' The database is compacted on every accepted OK, even when nothing was deleted.
                Call DBCompact(msPath)
                Call goMouse.Done()
                '==============================================================================================
                If moGA.Genes = 0 Or moGA.ConstraintMinNumActiveGenes = 0 Then Call moGA.InitializeSettings(True, 0)
                ' CShort throws an OverflowException if there are more than 32767 genes.
                moGA.Genes = CShort(nGenes)
                Me.DialogResult = Windows.Forms.DialogResult.OK
                Me.Close()
            End If
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sDetails)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sDetails, True)
        End Try
    End Sub
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Dim sDetails As String = ""
        Try
            Me.Close()
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sDetails)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sDetails, True)
        End Try
    End Sub
    ''' <summary>
    ''' Reset runs only when no parameter callback is set. The reset dialog is told whether any side
    ''' is trained and whether samples exist.
    ''' </summary>
    Private Sub cmdReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdReset.Click
        Dim sDetails As String = ""
        Try
            Dim oResetForm As frmGAReset = New frmGAReset
            Dim colGenes As Collection = Nothing
            Dim bKBs As Boolean, bSamples As Boolean
            If mdelAddParam IsNot Nothing Then Exit Sub
            Call oResetForm.Initialize(mbLong Or mbShort, mbSamples)
            If oResetForm.ShowDialog() = Windows.Forms.DialogResult.OK Then
                Call oResetForm.GetValues(bKBs, bSamples)
                If bKBs Then
                    Call ctlAIEditor1.GetValues(colGenes)
                    ' OK calls DeleteKBs with False, while this call passes True.
                    Call moGA.DeleteKBs(colGenes, True)
                    ' Reloads the editor with the same gene collection after the KBs are deleted,
                    ' using the side currently chosen by optViewLong.
                    Call ctlAIEditor1.Initialize(colGenes, IO.Path.GetFileNameWithoutExtension(msPath), msVBABaseName & "Gene", False, OSUtility.enuAIType.eGeneticAlgorithm, False, False, True, Me.optViewLong.Checked, False, moGA.Dynamic, False, Nothing, Nothing)
                    mbReset = True
                End If
                If bSamples Then Call moGA.DeleteSamples()
                If bKBs Or bSamples Then Me.chkRerun.Checked = True
            End If
            ' The reset form is disposed whether the user confirmed or cancelled.
            Call oResetForm.Dispose()
            ' Runs the existence check again after any deletion.
            Call CheckExistance()
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sDetails)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sDetails, True)
        End Try
    End Sub
    ''' <summary>
    ''' CheckedChanged fires for both radio buttons when the view switches. Leaving early for the
    ''' button being unchecked means the controls are rebuilt once, not twice.
    ''' </summary>
    Private Sub optViewLong_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optViewLong.CheckedChanged
        Dim sDetails As String = ""
        Try
            Dim colTmpParams As Collection = Nothing, colFltrs As Collection = Nothing
            If mbInit Then Exit Sub
            If Not Me.optViewLong.Checked Then Exit Sub
            ' The current edits are read back and fed into Initialize, so the editor redraws for
            ' the selected side without losing unsaved gene changes.
            Call ctlAIEditor1.GetValues(colTmpParams)
            Call ctlAIEditor1.Initialize(colTmpParams, IO.Path.GetFileNameWithoutExtension(msPath), msVBABaseName & "Gene", False, OSUtility.enuAIType.eGeneticAlgorithm, False, mbLong Or mbShort, True, Me.optViewLong.Checked, False, moGA.Dynamic, False, Nothing, Nothing)
            Call ctlAIDataFilters1.GetValues(colFltrs)
            ' Filters go through the same read-and-reinitialize round trip so they match the
            ' selected side.
            Call ctlAIDataFilters1.Initialize(colFltrs, IO.Path.GetFileNameWithoutExtension(msPath), msVBABaseName & "Filter", False, OSUtility.enuAIType.eGeneticAlgorithm, True, False, Me.optViewLong.Checked, False, False, Nothing, Nothing)
            ' The count comes from CountInputs for the selected side, not from colTmpParams.Count. An
            ' empty collection shows the plain caption.
            If colTmpParams.Count = 0 Then tabGenes.Text = String.Format("Genes") Else tabGenes.Text = String.Format("Genes ({0})", CountInputs(colTmpParams, Me.optViewLong.Checked))
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sDetails)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sDetails, True)
        End Try
    End Sub
    ''' <summary>
    ''' Mirrors the long-view handler. Here optViewLong.Checked is False, so the view arguments
    ''' passed to both controls are False.
    ''' </summary>
    Private Sub optViewShort_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optViewShort.CheckedChanged
        Dim sDetails As String = ""
        Try
            Dim colTmpParams As Collection = Nothing, colFltrs As Collection = Nothing
            If mbInit Then Exit Sub
            If Not Me.optViewShort.Checked Then Exit Sub
            Call ctlAIEditor1.GetValues(colTmpParams)
            ' Unlike the long handler, which passes True in this position, this call passes
            ' optViewLong.Checked, so the value is False for the short view.
            Call ctlAIEditor1.Initialize(colTmpParams, IO.Path.GetFileNameWithoutExtension(msPath), msVBABaseName & "Gene", False, OSUtility.enuAIType.eGeneticAlgorithm, False, mbLong Or mbShort, Me.optViewLong.Checked, Me.optViewLong.Checked, False, moGA.Dynamic, False, Nothing, Nothing)
            Call ctlAIDataFilters1.GetValues(colFltrs)
            Call ctlAIDataFilters1.Initialize(colFltrs, IO.Path.GetFileNameWithoutExtension(msPath), msVBABaseName & "Filter", False, OSUtility.enuAIType.eGeneticAlgorithm, True, False, Me.optViewLong.Checked, False, False, Nothing, Nothing)
            If colTmpParams.Count = 0 Then tabGenes.Text = String.Format("Genes") Else tabGenes.Text = String.Format("Genes ({0})", CountInputs(colTmpParams, Me.optViewLong.Checked))
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sDetails)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sDetails, True)
        End Try
    End Sub
    ''' <summary>
    ''' Handles Click rather than CheckedChanged. Click fires after the checkbox has already
    ''' toggled, so Checked holds the new state.
    ''' </summary>
    Private Sub chkAutomatic_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAutomatic.Click
        Dim sDetails As String = ""
        Try
            If mbInit Then Exit Sub
            ' With no parameter callback this is normal editing. Otherwise the click is undone and
            ' turned into a parameter request.
            If mdelAddParam Is Nothing Then
                ' InitializeSettings receives the editor's frequency-domain count.
                ' InitSettings(True) then reloads the form fields from the recalculated settings.
                ' Both run only when automatic mode is switched on.
                If moGA IsNot Nothing And Me.chkAutomatic.Checked Then
                    Call moGA.InitializeSettings(False, ctlAIEditor1.GetNumFDs())
                    Call InitSettings(True)
                End If
                ' Switching automatic on enables chkDontCare. Switching it off leaves chkDontCare
                ' as it was.
                If Me.chkAutomatic.Checked Then Me.chkDontCare.Enabled = True
                ' Min Genes is editable only when configuration is manual and Don't Care genes are
                ' allowed. For example, automatic off and DontCare on enables it, while either
                ' automatic on or DontCare off disables it.
                Me.txtMinGenes.Enabled = Not Me.chkAutomatic.Checked And Me.chkDontCare.Checked
                Me.txtNumRules.Enabled = Not Me.chkAutomatic.Checked
                Me.txtPopSize.Enabled = Not Me.chkAutomatic.Checked
                Me.txtDiscretization.Enabled = Not Me.chkAutomatic.Checked
                Me.txtMutation.Enabled = Not Me.chkAutomatic.Checked
                ' Any change here marks the settings dirty, which later makes OK ask to delete the
                ' knowledge bases.
                mbDirty = True
            Else
                ' Flips the checkbox back so its displayed state is unchanged. The click only
                ' triggers the parameter request.
                CType(sender, System.Windows.Forms.CheckBox).Checked = Not CType(sender, System.Windows.Forms.CheckBox).Checked
                ' A three-element array is passed. Only index 2 is filled, with the setting key,
                ' and indexes 0 and 1 stay Nothing.
                Dim sAddParam(2) As String
                sAddParam(2) = "Automatic"
                ' The setting is sent as a Boolean field with the fixed numbers -1, 0 and 1.
                Call mdelAddParam.Invoke(sAddParam, EldeLin.enuFieldType.enuFieldTypeBoolean, False, -1.0F, 0.0F, 1.0F)
            End If
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sDetails)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sDetails, True)
        End Try
    End Sub
    ''' <summary>
    ''' Recomputes the same enablement rules as the Automatic handler and also ties Iterations to
    ''' the manual-stop option. Unlike Automatic, it does not set mbDirty.
    ''' </summary>
    Private Sub chkDontCare_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkDontCare.Click
        Dim sDetails As String = ""
        Try
            If mbInit Then Exit Sub
            If mdelAddParam Is Nothing Then
                Me.txtMinGenes.Enabled = Not Me.chkAutomatic.Checked And Me.chkDontCare.Checked
                Me.txtNumRules.Enabled = Not Me.chkAutomatic.Checked
                Me.txtPopSize.Enabled = Not Me.chkAutomatic.Checked
                Me.txtDiscretization.Enabled = Not Me.chkAutomatic.Checked
                Me.txtMutation.Enabled = Not Me.chkAutomatic.Checked
                Me.txtIterations.Enabled = Not Me.optManual.Checked
            Else
                ' Same undo-and-forward pattern as Automatic, using the key DontCare.
                CType(sender, System.Windows.Forms.CheckBox).Checked = Not CType(sender, System.Windows.Forms.CheckBox).Checked
                Dim sAddParam(2) As String
                sAddParam(2) = "DontCare"
                Call mdelAddParam.Invoke(sAddParam, EldeLin.enuFieldType.enuFieldTypeBoolean, False, -1.0F, 0.0F, 1.0F)
            End If
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sDetails)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sDetails, True)
        End Try
    End Sub
    ''' <summary>
    ''' The Profit value box is enabled exactly when its requirement checkbox is checked.
    ''' </summary>
    Private Sub chkProfit_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkProfit.Click
        Dim sDetails As String = ""
        Try
            If mbInit Then Exit Sub
            If mdelAddParam Is Nothing Then
                Me.txtProfit.Enabled = Me.chkProfit.Checked
            Else
                ' Same undo-and-forward pattern, using the key ReqProfit.
                CType(sender, System.Windows.Forms.CheckBox).Checked = Not CType(sender, System.Windows.Forms.CheckBox).Checked
                Dim sAddParam(2) As String
                sAddParam(2) = "ReqProfit"
                Call mdelAddParam.Invoke(sAddParam, EldeLin.enuFieldType.enuFieldTypeBoolean, False, -1.0F, 0.0F, 1.0F)
            End If
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sDetails)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sDetails, True)
        End Try
    End Sub
    ''' <summary>
    ''' The Hit Rate requirement controls two boxes: the hit-rate threshold and the minimum profit
    ''' per hit.
    ''' </summary>
    Private Sub chkHitRate_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkHitRate.Click
        Dim sDetails As String = ""
        Try
            If mbInit Then Exit Sub
            If mdelAddParam Is Nothing Then
                Me.txtHitRate.Enabled = Me.chkHitRate.Checked
                Me.txtMinProfit.Enabled = Me.chkHitRate.Checked
            Else
                ' Same undo-and-forward pattern, using the key ReqHitRate.
                CType(sender, System.Windows.Forms.CheckBox).Checked = Not CType(sender, System.Windows.Forms.CheckBox).Checked
                Dim sAddParam(2) As String
                sAddParam(2) = "ReqHitRate"
                Call mdelAddParam.Invoke(sAddParam, EldeLin.enuFieldType.enuFieldTypeBoolean, False, -1.0F, 0.0F, 1.0F)
            End If
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sDetails)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sDetails, True)
        End Try
    End Sub
    ''' <summary>
    ''' The APR value box follows its requirement checkbox.
    ''' </summary>
    Private Sub chkAPR_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAPR.Click
        Dim sDetails As String = ""
        Try
            If mbInit Then Exit Sub
            If mdelAddParam Is Nothing Then
                Me.txtAPR.Enabled = Me.chkAPR.Checked
            Else
                ' Same undo-and-forward pattern, using the key ReqAPR.
                CType(sender, System.Windows.Forms.CheckBox).Checked = Not CType(sender, System.Windows.Forms.CheckBox).Checked
                Dim sAddParam(2) As String
                sAddParam(2) = "ReqAPR"
                Call mdelAddParam.Invoke(sAddParam, EldeLin.enuFieldType.enuFieldTypeBoolean, False, -1.0F, 0.0F, 1.0F)
            End If
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sDetails)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sDetails, True)
        End Try
    End Sub

End Class
