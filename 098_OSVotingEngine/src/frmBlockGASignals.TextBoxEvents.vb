' Handles the events of the genetic-algorithm block settings form. It also fills the form through
' Initialize and switches it between an editing mode and a read-only mode. The mode rests on
' mdelAddParam: Initialize stores it, and every text box MouseUp handler and the key-suppression
' handler check it first. When it is set, the form is read-only, typing into the settings boxes is
' blocked, and clicking a box hands that setting's name and numeric type to the delegate. The two
' sub-dialogs copy their values back into this form's fields only when closed with OK.
Imports EldeLin
Imports OSUtility
Imports OSDataStoreAPI
Imports OSVBA
Imports OSIndicators
Imports OSNeuralNetworkSolver
Imports OSConsensusMatrixSolver
Imports OSGeneticAlgorithmSolver
Imports MiviVio
Imports MiviVio.CReportingModule
Imports OSStops
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports Microsoft.Win32

Partial Friend Class frmBlockGASignals
    Inherits EldeLin.frmBase

#Region "Textbox Event Handlers"

    ''' <summary>
    ''' Acts only in read-only mode, since mdelAddParam is set only then. A click passes a
    ''' three-element name array to the delegate; only the last slot holds a name, "MinHitRate". The
    ''' enuFieldTypeSingle flag marks the value as a floating-point setting.
    ''' </summary>
    Private Sub txtHitRate_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles txtHitRate.MouseUp
        ' Starts empty so the log text built in the Catch block always has a defined value to
        ' append.
        Dim strSource As String = String.Empty
        Try
            ' In editing mode the delegate is Nothing and the click does nothing more.
            If mdelAddParam Is Nothing Then Exit Sub
            mdelAddParam(New String() {Nothing, Nothing, "MinHitRate"}, enuFieldType.enuFieldTypeSingle, False, 0, 0, 0)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), strSource)
            ' The When filter runs before the stack unwinds, which is why
            ' Marshal.GetExceptionPointers can still return pointers for the current exception.
            ' Only exceptions for which FilterNativeException returns True reach this LogError
            ' call. Any others go on up to the caller.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strSource, True)
        End Try
    End Sub

    Private Sub txtMinProfit_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles txtMinProfit.MouseUp
        Dim strSource As String = String.Empty
        Try
            If mdelAddParam Is Nothing Then Exit Sub
            ' "MinHRProfit" is sent as a Single, the same type as the hit-rate box above.
            mdelAddParam(New String() {Nothing, Nothing, "MinHRProfit"}, enuFieldType.enuFieldTypeSingle, False, 0, 0, 0)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), strSource)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strSource, True)
        End Try
    End Sub

    Private Sub txtAPR_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles txtAPR.MouseUp
        Dim strSource As String = String.Empty
        Try
            If mdelAddParam Is Nothing Then Exit Sub
            mdelAddParam(New String() {Nothing, Nothing, "MinAPR"}, enuFieldType.enuFieldTypeSingle, False, 0, 0, 0)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), strSource)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strSource, True)
        End Try
    End Sub

    Private Sub txtMinHits_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles txtMinHits.MouseUp
        Dim strSource As String = String.Empty
        Try
            If mdelAddParam Is Nothing Then Exit Sub
            ' Hit counts are whole numbers, so this and the MaxHits box pass enuFieldTypeLong
            ' instead of the Single type used for the rate and profit boxes.
            mdelAddParam(New String() {Nothing, Nothing, "MinHits"}, enuFieldType.enuFieldTypeLong, False, 0, 0, 0)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), strSource)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strSource, True)
        End Try
    End Sub

    Private Sub txtMaxHits_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles txtMaxHits.MouseUp
        Dim strSource As String = String.Empty
        Try
            If mdelAddParam Is Nothing Then Exit Sub
            mdelAddParam(New String() {Nothing, Nothing, "MaxHits"}, enuFieldType.enuFieldTypeLong, False, 0, 0, 0)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), strSource)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strSource, True)
        End Try
    End Sub

    Private Sub txtUniqueness_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles txtUniqueness.MouseUp
        Dim strSource As String = String.Empty
        Try
            If mdelAddParam Is Nothing Then Exit Sub
            ' Uniqueness is passed as a Single, like the rate-style settings, not as a count.
            mdelAddParam(New String() {Nothing, Nothing, "Uniqueness"}, enuFieldType.enuFieldTypeSingle, False, 0, 0, 0)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), strSource)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strSource, True)
        End Try
    End Sub

    Private Sub txtMinGenes_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles txtMinGenes.MouseUp
        Dim strSource As String = String.Empty
        Try
            If mdelAddParam Is Nothing Then Exit Sub
            ' Gene limits are counts and go through as Long. MinGenes and MaxGenes are sent as two
            ' separate names.
            mdelAddParam(New String() {Nothing, Nothing, "MinGenes"}, enuFieldType.enuFieldTypeLong, False, 0, 0, 0)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), strSource)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strSource, True)
        End Try
    End Sub

    Private Sub txtMaxGenes_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles txtMaxGenes.MouseUp
        Dim strSource As String = String.Empty
        Try
            If mdelAddParam Is Nothing Then Exit Sub
            mdelAddParam(New String() {Nothing, Nothing, "MaxGenes"}, enuFieldType.enuFieldTypeLong, False, 0, 0, 0)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), strSource)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strSource, True)
        End Try
    End Sub

    Private Sub txtNumRules_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles txtNumRules.MouseUp
        Dim strSource As String = String.Empty
        Try
            If mdelAddParam Is Nothing Then Exit Sub
            mdelAddParam(New String() {Nothing, Nothing, "NumRules"}, enuFieldType.enuFieldTypeLong, False, 0, 0, 0)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), strSource)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strSource, True)
        End Try
    End Sub

    Private Sub txtDiscretization_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles txtDiscretization.MouseUp
        Dim strSource As String = String.Empty
        Try
            If mdelAddParam Is Nothing Then Exit Sub
            ' Discretization is sent as a Long, so it is treated as a whole-number setting.
            mdelAddParam(New String() {Nothing, Nothing, "Discretization"}, enuFieldType.enuFieldTypeLong, False, 0, 0, 0)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), strSource)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strSource, True)
        End Try
    End Sub

    Private Sub txtPopSize_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles txtPopSize.MouseUp
        Dim strSource As String = String.Empty
        Try
            If mdelAddParam Is Nothing Then Exit Sub
            ' The parameter name "PopulationSize" differs from the control name txtPopSize.
            ' Whatever reads the delegate's input sees only the string given here.
            mdelAddParam(New String() {Nothing, Nothing, "PopulationSize"}, enuFieldType.enuFieldTypeLong, False, 0, 0, 0)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), strSource)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strSource, True)
        End Try
    End Sub

    Private Sub txtMutation_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles txtMutation.MouseUp
        Dim strSource As String = String.Empty
        Try
            If mdelAddParam Is Nothing Then Exit Sub
            ' The mutation rate is the only genetic-algorithm tuning value here sent as a Single.
            ' Population size, rules, iterations and re-initialisation are all Long.
            mdelAddParam(New String() {Nothing, Nothing, "MutationRate"}, enuFieldType.enuFieldTypeSingle, False, 0, 0, 0)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), strSource)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strSource, True)
        End Try
    End Sub

    Private Sub txtConsecutiveBars_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles txtConsecutiveBars.MouseUp
        Dim strSource As String = String.Empty
        Try
            If mdelAddParam Is Nothing Then Exit Sub
            mdelAddParam(New String() {Nothing, Nothing, "ConsecutiveBars"}, enuFieldType.enuFieldTypeLong, False, 0, 0, 0)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), strSource)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strSource, True)
        End Try
    End Sub

    Private Sub txtIterations_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles txtIterations.MouseUp
        Dim strSource As String = String.Empty
        Try
            If mdelAddParam Is Nothing Then Exit Sub
            mdelAddParam(New String() {Nothing, Nothing, "Iterations"}, enuFieldType.enuFieldTypeLong, False, 0, 0, 0)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), strSource)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strSource, True)
        End Try
    End Sub

    Private Sub txtReInitialize_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles txtReInitialize.MouseUp
        Dim strSource As String = String.Empty
        Try
            If mdelAddParam Is Nothing Then Exit Sub
            ' The control is txtReInitialize, but the name sent is "ReInitPopulation".
            mdelAddParam(New String() {Nothing, Nothing, "ReInitPopulation"}, enuFieldType.enuFieldTypeLong, False, 0, 0, 0)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), strSource)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strSource, True)
        End Try
    End Sub

    ''' <summary>
    ''' A single handler serves the KeyDown of 18 text boxes. Besides the boxes above, it covers
    ''' txtProfit, txtBarsPriorTo and txtLastDate.
    ''' </summary>
    Private Sub SuppressKeyPressEvent(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles _
        txtDiscretization.KeyDown, _
        txtMutation.KeyDown, _
        txtPopSize.KeyDown, _
        txtNumRules.KeyDown, _
        txtIterations.KeyDown, _
        txtHitRate.KeyDown, _
        txtMinHits.KeyDown, _
        txtProfit.KeyDown, _
        txtAPR.KeyDown, _
        txtReInitialize.KeyDown, _
        txtMinGenes.KeyDown, _
        txtMaxGenes.KeyDown, _
        txtMinProfit.KeyDown, _
        txtBarsPriorTo.KeyDown, _
        txtUniqueness.KeyDown, _
        txtMaxHits.KeyDown, _
        txtConsecutiveBars.KeyDown, _
        txtLastDate.KeyDown
        Dim strSource As String = String.Empty
        Try
            ' In editing mode the delegate is Nothing, so keys pass through and the boxes can be
            ' typed into normally.
            If mdelAddParam Is Nothing Then Exit Sub
            ' SuppressKeyPress also stops the KeyPress and KeyUp that would follow. In read-only
            ' mode the box contents therefore stay unchanged, while clicks still reach the MouseUp
            ' handlers.
            e.SuppressKeyPress = True
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), strSource)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strSource, True)
        End Try
    End Sub

    Private Sub chkAutoInput_CheckedChanged(sender As Object, e As System.EventArgs) Handles chkAutoInputs.CheckedChanged
        Dim strSource As String = String.Empty
        Try
            ' Together with the next handler, this keeps one rule: auto inputs checked means
            ' upload-input-stats checked. Setting chkUploadInputStats to True raises its
            ' CheckedChanged only when the value changes, and that handler does nothing when it is
            ' checked, so the two handlers cannot loop.
            If chkAutoInputs.Checked = True Then chkUploadInputStats.Checked = True
            ' The replacement-count and max-inputs boxes can be used only while auto inputs is on.
            ' This line runs on every change, not just when the box is checked.
            txtNumInputReplacement.Enabled = chkAutoInputs.Checked
            txtNumMaxInputs.Enabled = chkAutoInputs.Checked
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), strSource)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strSource, True)
        End Try
    End Sub

    Private Sub chkUploadInputStats_CheckedChanged(sender As Object, e As System.EventArgs) Handles chkUploadInputStats.CheckedChanged
        Dim strSource As String = String.Empty
        Try
            ' Turning upload stats off clears auto inputs. That raises
            ' chkAutoInput_CheckedChanged, which then disables txtNumInputReplacement and
            ' txtNumMaxInputs.
            If chkUploadInputStats.Checked = False Then
                If chkAutoInputs.Checked = True Then chkAutoInputs.Checked = False
            End If
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), strSource)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strSource, True)
        End Try
    End Sub

    Private Sub cmdInternalValidationSettings_Click(sender As Object, e As System.EventArgs) Handles cmdInternalValidationSettings.Click
        Dim strSource As String = String.Empty
        Try

            ' Using disposes the dialog when the block ends, whichever way ShowDialog returned.
            Using frmGAInternalValid As New frmBlockGAInternaValidation
                ' The dialog is seeded with the current validation fields and the same delegate,
                ' so it receives whatever mode this form is in.
                frmGAInternalValid.Initialize(mnDataSetValidationMethod, mnNumValidationDataSets, _
                                              mnValidationTrainNumBars, mnValidateNumBars, mdelAddParam)
                If frmGAInternalValid.ShowDialog = Windows.Forms.DialogResult.OK Then
                    ' The four validation fields are overwritten only on OK. Cancel or closing the
                    ' dialog leaves mnDataSetValidationMethod and the others as they were.
                    frmGAInternalValid.GetValues(mnDataSetValidationMethod, mnNumValidationDataSets, _
                                              mnValidationTrainNumBars, mnValidateNumBars)
                End If
            End Using
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), strSource)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strSource, True)
        End Try
    End Sub

    Private Sub cmdTuningSettings_Click(sender As Object, e As System.EventArgs) Handles cmdTuningSettings.Click
        Dim strSource As String = String.Empty
        Try
            ' Works the same way as the validation dialog: the six tuning flags and the delegate
            ' go in, and the flags are read back only on OK.
            Using frmGATune As New frmBlockGATuning
                frmGATune.Initialize(mbTuning_TunePPT, mbTuning_TuneHR, mbTuning_TuneEC, mbTuning_TuneAPR, _
                                    mbTuning_TuneUniqueness, mbTuning_TuneHits, mdelAddParam)
                If frmGATune.ShowDialog = Windows.Forms.DialogResult.OK Then
                    ' GetValues receives the same six fields in the same order as Initialize.
                    ' Reordering one call without the other would swap flags.
                    frmGATune.GetValues(mbTuning_TunePPT, mbTuning_TuneHR, mbTuning_TuneEC, mbTuning_TuneAPR, _
                         mbTuning_TuneUniqueness, mbTuning_TuneHits)
                End If
            End Using
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), strSource)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strSource, True)
        End Try
    End Sub


#End Region

    ''' <summary>
    ''' Must be called before the form is shown. The order of steps matters: the delegate and the
    ''' identity fields come first, then the genetic-algorithm settings, then the editor controls,
    ''' and the read-only switch comes last.
    ''' </summary>
    Public Sub Initialize(ByVal sPath As String, _
                          ByVal sUniqueID As String, _
                          ByVal colInputs As Collection, _
                          ByVal colFilters As Collection, _
                          ByVal oStopNBar As EldeLin.CStopBase, _
                          ByVal oStopNPP As EldeLin.CStopBase, _
                          ByVal oGA As OSGeneticAlgorithmSolver.CGeneticAlgorithm, _
                          ByVal sVBABaseName As String, _
                          ByVal sVBATargetLong As String, _
                          ByVal sVBATargetShort As String, _
                          ByVal delAddParam As EldeLin.CStrategyBlockBase.DelegateAddStrategyFinderParameter)

        ' Stored first, because every MouseUp and KeyDown handler above reads this field to decide
        ' between read-only and editing behaviour.
        mdelAddParam = delAddParam
        msPath = sPath
        msUniqueID = sUniqueID
        msVBABaseName = sVBABaseName
        ' Reads the Windows product name from the local machine registry. mbWindows10 is True only
        ' when that name starts with the text "Windows 10".
        Using rkVersion As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows NT\CurrentVersion")
            mbWindows10 = CStr(rkVersion.GetValue("ProductName")).StartsWith("Windows 10")
        End Using
        ' The last-date box is shown only when mbWindows10 is True.
        txtLastDate.Visible = mbWindows10
        ' The list is cleared before the items are added, so calling Initialize twice does not
        ' duplicate entries. The add order fixes each step's index: Daily is 0 and Yearly is 5.
        lstDynamicStep.Items.Clear()
        lstDynamicStep.Items.Add(EldeLin.modLocalize.TL("Daily"))
        lstDynamicStep.Items.Add(EldeLin.modLocalize.TL("Weekly"))
        lstDynamicStep.Items.Add(EldeLin.modLocalize.TL("Monthly"))
        lstDynamicStep.Items.Add(EldeLin.modLocalize.TL("Quarterly"))
        lstDynamicStep.Items.Add(EldeLin.modLocalize.TL("Biyearly"))
        lstDynamicStep.Items.Add(EldeLin.modLocalize.TL("Yearly"))

        ' InitGA receives the input count. With no inputs, the GA settings are then reset through
        ' InitializeSettings with True, using the frequency-domain count from ctlAIEditor1.
        InitGA(sUniqueID, colInputs.Count, sPath, oGA)
        If colInputs.Count = 0 Then
            moGA.InitializeSettings(True, ctlAIEditor1.GetNumFDs())
        End If
        InitSettings(False)
        CheckExistance()

        ' The file name without extension from msPath identifies the block to each control. The
        ' VBA base name gets a different suffix per control: "Gene", "Filter" or "Target".
        ctlAIEditor1.Initialize(colInputs, System.IO.Path.GetFileNameWithoutExtension(msPath), _
                                msVBABaseName & "Gene", False, enuAIType.eGeneticAlgorithm, False, _
                                mbLong Or mbShort, True, optViewLong.Checked, False, oGA.Dynamic, False, Nothing, Nothing)
        ctlAIDataFilters1.Initialize(colFilters, System.IO.Path.GetFileNameWithoutExtension(msPath), _
                              msVBABaseName & "Filter", False, enuAIType.eGeneticAlgorithm, True, False, _
                              True, False, oGA.Dynamic, Nothing, Nothing)
        ' The target control gets both stops and the GA's fitness, position, weighting and penalty
        ' settings, plus the delegate, so it can follow the same read-only mode.
        ctlAITarget1.Initialize(System.IO.Path.GetFileNameWithoutExtension(msPath), _
                               msVBABaseName & "Target", oStopNBar, oStopNPP, oGA.FitnessType, True, _
                               False, 0, sVBATargetLong, sVBATargetShort, oGA.ECMaxPositions, _
                               oGA.RecencyWeighting, oGA.WeightingCoefficient, oGA.PenaltyFunction, _
                               oGA.PenaltyMultiplier, mdelAddParam)
        ' The re-run flag comes straight from the GA object, not from InitSettings.
        chkRerun.Checked = oGA.ReRun

        ' Tab captions get a count only when there is something to count. With zero inputs or
        ' filters, the captions keep their designer text.
        If colInputs.Count <> 0 Then
            ' The gene count depends on the long/short view choice: CountInputs is given
            ' optViewLong.Checked, not just the collection size.
            tabGenes.Text = String.Format("Genes ({0})", CountInputs(colInputs, optViewLong.Checked))
        End If
        If colFilters.Count <> 0 Then
            tabFilters.Text = String.Format("Data Filters ({0})", colFilters.Count)
        End If
        ' Both flags are cleared after all the loading above. Values set while the form is being
        ' filled do not leave it marked as changed or needing new samples.
        mbDirty = False
        mbNeedNewSamples = False
        ' The load-inputs button is shown only when the security object's customer number equals
        ' this one value. For every other number it stays hidden.
        cmdLoadInputs.Visible = modMain.goSecurity.CustomerNumber = 202750

        'A non-nothing function pointer indicates "read only" mode because there is no sense allowing
        'rule definition changes if there are no results.
        If Not mdelAddParam Is Nothing Then
            ' From here on, every editing control is disabled or turned into a click target, and
            ' OK becomes a plain "Close" with Cancel and Reset hidden. This means no edit can be
            ' saved in this mode.
            BlockReadOnly = True
            cmdOK.Text = "Close"
            cmdCancel.Visible = False
            cmdReset.Visible = False
            chkRerun.Enabled = False
            ctlAIEditor1.Enabled = False
            ctlAIDataFilters1.cmdAdd.Enabled = False
            ctlAIEditor1.cmdAdd.Enabled = False
            ctlAIDataFilters1.Enabled = False
            fraGenRules.Enabled = False
            tpLastDate.Enabled = False
            txtLastDate.Enabled = False
            ' Controls that stay enabled get a hand cursor to show they respond to clicks. The
            ' text boxes among them send their parameter name through the MouseUp handlers above.
            optStatic.Cursor = Cursors.Hand
            optDynamic.Cursor = Cursors.Hand
            lstDynamicStep.Cursor = Cursors.Hand
            optBacktest.Cursor = Cursors.Hand
            optCustomDate.Cursor = Cursors.Hand
            txtBarsPriorTo.Cursor = Cursors.Hand
            chkProfit.Cursor = Cursors.Hand
            txtProfit.Cursor = Cursors.Hand
            chkHitRate.Cursor = Cursors.Hand
            txtHitRate.Cursor = Cursors.Hand
            txtMinProfit.Cursor = Cursors.Hand
            chkAPR.Cursor = Cursors.Hand
            txtAPR.Cursor = Cursors.Hand
            chkMinHits.Cursor = Cursors.Hand
            txtMinHits.Cursor = Cursors.Hand
            chkMaxHits.Cursor = Cursors.Hand
            txtMaxHits.Cursor = Cursors.Hand
            chkUniqueness.Cursor = Cursors.Hand
            txtUniqueness.Cursor = Cursors.Hand
            chkAutomatic.Cursor = Cursors.Hand
            chkDontCare.Cursor = Cursors.Hand
            txtMinGenes.Cursor = Cursors.Hand
            txtNumRules.Cursor = Cursors.Hand
            txtDiscretization.Cursor = Cursors.Hand
            txtPopSize.Cursor = Cursors.Hand
            txtMutation.Cursor = Cursors.Hand
            chkCombineHits.Cursor = Cursors.Hand
            txtConsecutiveBars.Cursor = Cursors.Hand
            chkFrequencyDomain.Cursor = Cursors.Hand
            ' The two iteration mode options are disabled rather than given a hand cursor, while
            ' the iteration and re-initialise boxes next to them stay clickable.
            optManual.Enabled = False
            optMaxIter.Enabled = False
            txtIterations.Cursor = Cursors.Hand
            txtReInitialize.Cursor = Cursors.Hand
            ' The two settings buttons remain clickable. Their dialogs receive the delegate, so
            ' they open in the same read-only mode.
            cmdTuningSettings.Cursor = Cursors.Hand
            cmdInternalValidationSettings.Cursor = Cursors.Hand
        End If


    End Sub

End Class
