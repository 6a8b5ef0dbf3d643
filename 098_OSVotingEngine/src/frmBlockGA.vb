' Drives the dialog for a genetic-algorithm signals block. Initialize copies the caller's
' settings, gene collection and CGeneticAlgorithm object into fields and fills the gene editor,
' accuracy, curve and information displays; GetValues hands the possibly edited state back after
' the dialog closes. Choosing another training date or switching between the long and short view
' redraws rule info, gene information and fitness curves for mdDate. cmdUpdate_Click applies the
' auto-disable settings to the GA and writes gene stats, and Cancel restores the auto-disable
' values captured at Initialize and applies them again. When a parameter delegate is passed in,
' the form becomes read-only, and clicks on selected controls report parameter names and ranges
' through that delegate instead of editing anything.
#Region "Imports"
Imports EldeLin
Imports OSGeneticAlgorithmSolver
Imports OSStopsEngine
Imports OSGlobals
Imports OSConditionEditor
Imports System.Windows.Forms.Form
Imports OSUtility
Imports OSDataFilterAPI
#End Region

Partial Friend Class frmBlockGA
    Inherits EldeLin.frmBase

#Region "Member Variables"
    ''' <summary>
    ''' Sized and placed over lblctlCurvePlot1 by InitializeNSComponents; DisplayCurves loads it
    ''' with the fitness history for mdDate.
    ''' </summary>
    Dim ctlCurvePlot1 As New ctlCurvePlot
    Private msPath As String
    Private msUniqueID As String
    ''' <summary>
    ''' "Gene" is appended to this base name to form the prefix that every ctlAIEditor1.Initialize
    ''' call receives.
    ''' </summary>
    Private msVBABaseName As String
    Private moGA As CGeneticAlgorithm
    Private moStopNBar As CStopBase
    Private moStopNPP As CStopBase
    ''' <summary>
    ''' One-based Collection of TypeInput gene entries shared with the editor, the accuracy control
    ''' and the GA calls. It is replaced wholesale after the settings or KB editors return.
    ''' </summary>
    Private mcolGenes As Collection
    Private mcolDataFilters As Collection
    Private mnCannedSetting As CBlockGASignals.enuCannedAccuracy
    ''' <summary>
    ''' Canned accuracy lookups; they are pulled back from ctlGAAccuracy before the KB editor opens
    ''' and in GetValues, so the on-screen edits win.
    ''' </summary>
    Private matCannedSettings() As CGeneticAlgorithm.TypeGALookup
    Private mtSymbolFilter As CBlockGASignals.TypeSymbolFilter
    Private msVBATargetLong As String
    Private msVBATargetShort As String
    ''' <summary>
    ''' Training date whose rules, fitness and disabled genes are displayed. For dynamic GAs it is
    ''' set from lstDate; GetValues returns it.
    ''' </summary>
    Private mdDate As Date
    ''' <summary>
    ''' These four hold the auto-disable settings as they were at Initialize. cmdCancel compares the
    ''' controls with them and restores them, whereas AutoDisableDirty compares the controls with
    ''' the values currently applied to moGA.
    ''' </summary>
    Private mbAutoDisableGenes As Boolean
    Private mfAutoDisablePercent As Single
    Private mbAutoDisableHighest As Boolean
    Private mnAutoDisableMetric As Integer
    ''' <summary>
    ''' Copied from oGA at Initialize and set from optLongs after every cmdUpdate_Click run.
    ''' </summary>
    Private mbShowDisableLong As Boolean
    ''' <summary>
    ''' True only while cmdCancel_Click restores the controls. It makes cmdUpdate_Click skip its
    ''' dirty and validation checks so the restored values are always written.
    ''' </summary>
    Private mbReverting As Boolean

    ''' <summary>
    ''' When this is not Nothing the form runs in parameter mode: it is read-only, key presses in
    ''' its text boxes are suppressed, and MouseUp on selected controls invokes this delegate.
    ''' </summary>
    Private mdelAddParam As EldeLin.CStrategyBlockBase.DelegateAddStrategyFinderParameter
    Private mbSemaphore As Boolean
    ''' <summary>
    ''' Stays False during Initialize, so that control changes made while the form is filled do not
    ''' trigger the date and side redraw handler.
    ''' </summary>
    Private mbInitialized As Boolean
    ''' <summary>
    ''' Set once an auto-disable change has been applied with the Update button; Cancel then reverts
    ''' even if the controls already match the original values.
    ''' </summary>
    Private mbAutoDisableUpdated As Boolean
    ''' <summary>
    ''' Declared WithEvents so this form handles the control's UpdateCalculations and AdjustFilter
    ''' events.
    ''' </summary>
    Private WithEvents ctlGAAccuracy As New ctlGAAccuracy
    Friend ctlAIEditor1 As New ctlAIEditor
#End Region

#Region "Form Events"
    ''' <summary>
    ''' Places the custom controls at the positions of their placeholder labels.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub InitializeNSComponents()
        ctlCurvePlot1.SetControlSize(lblctlCurvePlot1)
        ctlAIEditor1.SetControlSize(lblctlAIEditor)
        ctlGAAccuracy.SetControlSize(lblctlGAAccuracy)
    End Sub

    ''' <summary>
    ''' Initial translation of items on the Form.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub TranslateForm()
        Me.Text = modLocalize.TL("Genetic Algorithm")
        fraSymbolFilter.Text = modLocalize.TL("Generate Signals for:")
        fraGAInfo.Text = modLocalize.TL("GA Information")
        fraFitnessResults.Text = modLocalize.TL("Fitness Results")
        optSymbolFilterAll.Text = modLocalize.TL("All Symbols")
        optSymbolFilterCommodityGroup.Text = modLocalize.TL("Commodity Group:")
        optSymbolFilterList.Text = modLocalize.TL("Specific Symbols:")
        cmdOK.Text = modLocalize.TL("&OK")
        cmdCancel.Text = modLocalize.TL("&Cancel")
        cmdEditSettings.Text = modLocalize.TL("&Settings")
        ToolTip1.SetToolTip(optSymbolFilterAll, modLocalize.TL("GA generates signals for all symbols."))
        ToolTip1.SetToolTip(optSymbolFilterCommodityGroup, modLocalize.TL("GA generates signals for futures contracts in this commodity group."))
        ToolTip1.SetToolTip(optSymbolFilterList, modLocalize.TL("GA generates signals for symbols in this list, or for futures contracts with these commodity bases."))
        ToolTip1.SetToolTip(cmdOK, modLocalize.TL("Accept the changes."))
        ToolTip1.SetToolTip(cmdCancel, modLocalize.TL("Cancel any changes made."))
        ToolTip1.SetToolTip(cmdEditSettings, modLocalize.TL("Edit the settings of the Genetic Algorithm."))
    End Sub

    ''' <summary>
    ''' Reacts to changes of the auto-disable controls.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub ControlChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAutomaticDisable.CheckedChanged, txtPercentDisable.TextChanged, optHighest.CheckedChanged, _
        optLowest.CheckedChanged, cmbMetric.SelectedIndexChanged
        Dim sKey As String = String.Empty
    End Sub
    ''' <summary>
    ''' Validates input and closes the form.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim sNativeCode As String = String.Empty

        Try
            ' A read-only block only closes. It reports Cancel without validating input or
            ' applying auto-disable changes.
            If mbBlockReadOnly Then
                DialogResult() = System.Windows.Forms.DialogResult.Cancel
                Exit Sub
            End If

            If ValidateInput() = False Then
                Exit Sub
            End If

            ' Applies pending auto-disable edits before closing. Passing Nothing as sender makes
            ' cmdUpdate_Click write the GA settings and stats but skip the accuracy refresh.
            If AutoDisableDirty() Then
                cmdUpdate_Click(Nothing, Nothing)
            End If

            ' A chosen commodity group or symbol list must not be blank, and whitespace-only text
            ' counts as blank.
            If optSymbolFilterCommodityGroup.Checked Then
                If Len(Trim(txtCommodityGroup.Text)) = 0 Then
                    MsgBox(modLocalize.TL("You must enter a valid commodity group!"), MsgBoxStyle.Exclamation, "GA Signals")
                    Exit Sub
                End If
            ElseIf optSymbolFilterList.Checked Then
                If Len(Trim(txtSymbolList.Text)) = 0 Then
                    MsgBox(modLocalize.TL("You must enter at least one symbol!"), MsgBoxStyle.Exclamation, "GA Signals")
                    Exit Sub
                End If
            End If

            ' The dialog closes only if the accuracy control also accepts its own input; otherwise
            ' it stays open with nothing reported.
            If ctlGAAccuracy.ValidateInput Then
                DialogResult() = System.Windows.Forms.DialogResult.OK
                Me.Close()
            End If
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeCode)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNativeCode, True)
        End Try
    End Sub
    ''' <summary>
    ''' Handle special read only processing.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub frmBlockGA_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim sNativeCode As String = String.Empty

        Try
            If mbBlockReadOnly Then
                cmdOK.Text = modLocalize.TL("Close")
                cmdCancel.Visible = False
            End If
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeCode)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNativeCode, True)
        End Try
    End Sub
    ''' <summary>
    ''' Reverts the auto-disable settings and closes the block.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Dim sNativeCode As String = String.Empty
        Dim bDirtyAutoDisable As Boolean

        Try
            ' The comparison is against the values captured at Initialize, not against moGA,
            ' because cmdUpdate_Click may already have written newer values into the GA.
            If chkAutomaticDisable.Checked <> mbAutoDisableGenes Then
                bDirtyAutoDisable = True
            End If

            ' Percent, direction and metric count as changed only while the checkbox is on.
            ' Percent is compared as text against the stored Single's ToString, so "10.0" against
            ' a stored 10 counts as a change.
            If chkAutomaticDisable.Checked Then
                If txtPercentDisable.Text <> mfAutoDisablePercent.ToString Then
                    bDirtyAutoDisable = True
                End If
                If optHighest.Checked <> mbAutoDisableHighest Then
                    bDirtyAutoDisable = True
                End If
                If cmbMetric.SelectedIndex <> mnAutoDisableMetric Then
                    bDirtyAutoDisable = True
                End If
            End If

            ' Example: the user changes the percent from 10 to 20 and presses Update, which writes
            ' 20. On Cancel the controls go back to 10 and cmdUpdate_Click runs with mbReverting
            ' set, so 10 is written back to the GA and its stats.
            If bDirtyAutoDisable Or mbAutoDisableUpdated Then
                mbReverting = True
                chkAutomaticDisable.Checked = mbAutoDisableGenes
                txtPercentDisable.Text = mfAutoDisablePercent.ToString
                optHighest.Checked = mbAutoDisableHighest
                cmbMetric.SelectedIndex = mnAutoDisableMetric
                ' Passing sender Nothing skips the accuracy refresh, since the form is closing.
                cmdUpdate_Click(Nothing, Nothing)
                mbReverting = False
            End If

            Me.Close()
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeCode)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNativeCode, True)
        End Try
    End Sub
    ''' <summary>
    ''' Sets Genetic Algorithm settings
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub cmdEditSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEditSettings.Click
        Dim sNativeCode As String = String.Empty

        Try
            Dim nInd As Integer
            Dim oGASettings As New frmBlockGASignals

            ' Clears leftover backup tables before the settings dialog opens. If that dialog is
            ' cancelled, the tables are restored from the backups and the backups are deleted
            ' again.
            moGA.DeleteBackupTables(True, True, True)

            oGASettings.BlockReadOnly = mbBlockReadOnly

            oGASettings.Initialize(msPath, msUniqueID, mcolGenes, mcolDataFilters, moStopNBar, moStopNPP, moGA, msVBABaseName, msVBATargetLong, msVBATargetShort, mdelAddParam)
            If oGASettings.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                ' GetValues overwrites the genes, data filters, stops, GA object and VBA targets
                ' through its ByRef parameters.
                oGASettings.GetValues(mcolGenes, mcolDataFilters, moStopNBar, moStopNPP, moGA, msVBATargetLong, msVBATargetShort)


                ' After a reset, each gene's long and short disabled flags are cleared. The
                ' modified entries go into a fresh collection that replaces mcolGenes.
                If oGASettings.Reset Then
                    Dim colGenes As New Collection
                    Dim oInput As TypeInput
                    For nInd = 1 To mcolGenes.Count
                        oInput = mcolGenes.Item(nInd)
                        oInput.bDisabledLong = False
                        oInput.bDisabledShort = False
                        colGenes.Add(oInput)
                    Next
                    mcolGenes = colGenes
                End If

                ctlAIEditor1.Initialize(mcolGenes, IO.Path.GetFileNameWithoutExtension(msPath), msVBABaseName & "Gene", True, OSUtility.enuAIType.eGeneticAlgorithm, False, False, True, False, moGA.Dynamic, Nothing, Nothing)
                ' Dates are listed only when there are genes; otherwise mdDate keeps its previous
                ' value.
                If mcolGenes.Count > 0 Then
                    InitDates(mdDate)
                End If

                ctlGAAccuracy.Initialize(mnCannedSetting, matCannedSettings, True, moGA, mcolGenes, mdelAddParam)
                ctlGAAccuracy.DisplayRuleInfo(mdDate)
                DisplayGAInfo()
                DisplayCurves()

                ' Uses the same enable rule as InitAutoDisableMetric: the GA is dynamic or has
                ' more than 220 genes, and DontCare is set.
                fraAutoDisable.Enabled = (moGA.Dynamic OrElse mcolGenes.Count > 220) AndAlso moGA.DontCare
            Else
                goMouse.Busy()
                moGA.RestoreTables(True, True, True)
                moGA.DeleteBackupTables(True, True, True)
                goMouse.Done()
            End If

            oGASettings.Dispose()
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeCode)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNativeCode, True)
        End Try
    End Sub
    Private Sub cmdIniSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdIniSettings.Click
        Dim sNativeCode As String = String.Empty

        Try
            ' The Using block disposes the dialog once ShowDialog returns.
            Using oARMSettings As New frmBlockGAIniSettings
                oARMSettings.Initialize(mdelAddParam)
                oARMSettings.ShowDialog()
            End Using
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeCode)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNativeCode, True)
        End Try
    End Sub
    ''' <summary>
    ''' Edits the KBs used by the Genetic Algorithm.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub cmdEditKBs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEditKBs.Click
        Dim sNativeCode As String = String.Empty
        Dim bRulesExist As Boolean
        Dim bClassesExist As Boolean

        Try
            ' In parameter mode the KB editor is never opened; cmdEditKBs_MouseUp reports the
            ' "Auto Prune" parameter instead.
            If mdelAddParam IsNot Nothing Then Exit Sub

            moGA.CheckKBs(Nothing, bRulesExist, bClassesExist, False, Nothing, Nothing, Nothing, 0, 0)

            ' Reads the canned accuracy settings from the control first, so the KB editor starts
            ' from what is shown.
            ctlGAAccuracy.GetValues(mnCannedSetting, matCannedSettings)

            Dim bSupportsRuleAdaptation As Boolean
            ' Rule adaptation is offered only for APR, hit-rate and profit fitness types; every
            ' other fitness type passes False.
            bSupportsRuleAdaptation = (moGA.FitnessType = CGeneticAlgorithm.enuFitnessType.enuAPR Or moGA.FitnessType = CGeneticAlgorithm.enuFitnessType.enuHitRate Or moGA.FitnessType = CGeneticAlgorithm.enuFitnessType.enuProfit)
            Dim ofrmBlockGAKBEditor As New frmBlockGAKBEditor(moGA, mcolGenes, msPath, msUniqueID, bRulesExist, msVBABaseName, moGA.Discretization, moGA.ConstraintMinNumActiveGenes, mnCannedSetting, matCannedSettings, bSupportsRuleAdaptation)
            ofrmBlockGAKBEditor.ShowDialog()
            ' The genes and canned settings are read back whatever result the editor dialog
            ' returned.
            ofrmBlockGAKBEditor.GetValues(mcolGenes, mnCannedSetting, matCannedSettings)

            ' Passes False for the dynamic flag. DisplayGAInfo shows this button only for
            ' non-dynamic GAs, so this matches moGA.Dynamic.
            ctlAIEditor1.Initialize(mcolGenes, IO.Path.GetFileNameWithoutExtension(msPath), msVBABaseName & "Gene", True, OSUtility.enuAIType.eGeneticAlgorithm, False, False, True, False, False, Nothing, Nothing)
            ctlGAAccuracy.Initialize(mnCannedSetting, matCannedSettings, True, moGA, mcolGenes, Nothing)
            ctlGAAccuracy.DisplayRuleInfo(mdDate)
            DisplayGAInfo()
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeCode)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNativeCode, True)
        End Try
    End Sub

    ''' <summary>
    ''' Raised by the accuracy control. Passing sender Nothing lets the update write the GA settings
    ''' and stats without calling back into that control's info refresh.
    ''' </summary>
    Private Sub ctlGAAccuracy_UpdateCalculations() Handles ctlGAAccuracy.UpdateCalculations
        Dim sNativeCode As String = String.Empty

        Try
            cmdUpdate_Click(Nothing, Nothing)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeCode)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNativeCode, True)
        End Try
    End Sub

    ''' <summary>
    ''' Buffer of key names released while Ctrl, Alt and Shift are all held; frmBlockGA_KeyUp builds
    ''' and clears it.
    ''' </summary>
    Dim t As String

    Private Sub frmBlockGA_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        Dim sNativeCode As String = String.Empty

        Try
            ' Example: with Ctrl+Alt+Shift held, releasing R, U, L and E builds "RULE", which
            ' toggles the rule filter box and empties the buffer. Any key-up without all three
            ' modifiers empties it.
            If e.Control And e.Alt And e.Shift Then
                t &= e.KeyCode.ToString

                If StrComp(t, "RULE", CompareMethod.Text) = 0 Then
                    txtRuleFilter.Visible = Not txtRuleFilter.Visible
                    t = ""
                End If
            Else
                t = ""
            End If
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeCode)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNativeCode, True)
        End Try
    End Sub

    ''' <summary>
    ''' Answers the accuracy control's request for a filter value that yields about fDesiredSignals
    ''' signals. fAdjustedValue changes only when the GA's AdjustFilter reports success; otherwise
    ''' the caller's value is left as it was.
    ''' </summary>
    Private Sub ctlGAAccuracy_AdjustFilter(ByVal nLookup As CGeneticAlgorithm.enuGALookupType, ByVal fDesiredSignals As Single, ByVal bSilent As Boolean, ByRef fAdjustedValue As Single) Handles ctlGAAccuracy.AdjustFilter
        Dim sNativeCode As String = String.Empty

        Try
            If mcolGenes Is Nothing Then
                Exit Sub
            End If

            Dim lLookup As CGeneticAlgorithm.TypeGALookup
            ' Takes the filter lookup currently set in the accuracy control.
            ctlGAAccuracy.GetFilterValues(lLookup, False)

            Dim sDisabledLong As String
            Dim sDisabledShort As String
            ' Builds the long and short disabled-gene statements for mdDate, which both CheckKBs
            ' and AdjustFilter receive.
            modAIUtils.DisabledGenesStatement(mcolGenes, moGA, mdDate, sDisabledLong, sDisabledShort)

            Dim bRulesExist As Boolean
            Dim nNumClasses As Integer
            Dim nNumRules As Integer
            Dim nAllRulesCount As Integer
            Dim bClassesExist As Boolean
            Dim nNumActiveRules As Integer
            Dim nNumAdaptedRules As Integer
            Dim nNumRuleSets As Integer


            moGA.CheckKBs(mcolGenes, lLookup, mdDate, sDisabledLong, sDisabledShort, nAllRulesCount, bRulesExist, nNumRules, nNumClasses, bClassesExist, nNumActiveRules, nNumAdaptedRules, nNumRuleSets)
            ' Neither rules nor classes means the block is untrained. bSilent suppresses the
            ' warning, and in either case no value is returned.
            If Not bRulesExist And Not bClassesExist Then
                If Not bSilent Then
                    MsgBox(modLocalize.TL("This GA Signals block was not trained yet!"), MsgBoxStyle.Exclamation, "GA Signals")
                End If
                Exit Sub
            End If

            Dim fVal As Single
            If moGA.AdjustFilter(mcolGenes, lLookup, mdDate, nLookup, sDisabledLong, sDisabledShort, fDesiredSignals, nAllRulesCount, fVal) Then
                fAdjustedValue = fVal
            End If

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeCode)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNativeCode, True)
        End Try
    End Sub

    ''' <summary>
    ''' Also handles the long/short options, so switching sides redraws the same displays for the
    ''' current date.
    ''' </summary>
    Private Sub lstDate_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstDate.SelectedIndexChanged, optLongs.CheckedChanged, optShorts.CheckedChanged
        Dim sNativeCode As String = String.Empty

        Try
            ' Ignores events raised while Initialize fills the controls, and any that arrive
            ' before a GA has been assigned.
            If mbInitialized = False Then Exit Sub
            If moGA Is Nothing Then Exit Sub

            goMouse.Busy()
            ' The list items are the date strings that InitDates wrote; they are converted back to
            ' a Date here.
            mdDate = CType(lstDate.SelectedItem, Date)
            ctlGAAccuracy.DisplayRuleInfo(mdDate)
            DisplayGAInfo()
            DisplayCurves()

            ' The filter is reinitialized after the redraw, so it reflects the newly selected
            ' date.
            ctlGAAccuracy.InitFilter(True)
            goMouse.Done()
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeCode)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNativeCode, True)
        End Try
    End Sub


#Region "demo"

    ''' <summary>
    ''' In parameter mode these MouseUp handlers report a parameter through the delegate. Its name
    ''' is the third element of the string array, with the first two left Nothing, followed by a
    ''' field type, a flag and three numbers.
    ''' </summary>
    Private Sub cmdEditKBs_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cmdEditKBs.MouseUp
        Dim sNativeCode As String = String.Empty

        Try
            If mdelAddParam Is Nothing Then Exit Sub

            ' "Auto Prune" is reported as a Long, with all three numbers set to the gene count;
            ' for example, 40 genes give 40, 40, 40.
            Dim lDisabledCount As Integer = mcolGenes.Count
            Dim sParam As String() = New String() {Nothing, Nothing, "Auto Prune"}
            mdelAddParam.Invoke(sParam, EldeLin.enuFieldType.enuFieldTypeLong, False, lDisabledCount, lDisabledCount, lDisabledCount)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeCode)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNativeCode, True)
        End Try
    End Sub

    Private Sub chkAutomaticDisable_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles chkAutomaticDisable.MouseUp
        Dim sNativeCode As String = String.Empty

        Try
            If mdelAddParam Is Nothing Then Exit Sub

            Dim sParam As String() = New String() {Nothing, Nothing, "AutoDisable"}
            ' The on/off switch is reported as a Boolean with the numbers -1, 0 and 1.
            mdelAddParam.Invoke(sParam, EldeLin.enuFieldType.enuFieldTypeBoolean, True, -1, 0, 1)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeCode)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNativeCode, True)
        End Try
    End Sub
    Private Sub txtPercentDisable_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtPercentDisable.MouseUp
        Dim sNativeCode As String = String.Empty

        Try
            If mdelAddParam Is Nothing Then Exit Sub

            Dim sParam As String() = New String() {Nothing, Nothing, "PercentDisabled"}
            ' The percent is reported as a Single with 0, 100 and 10. The 0 and 100 pair matches
            ' the range ValidateInput enforces.
            mdelAddParam.Invoke(sParam, EldeLin.enuFieldType.enuFieldTypeSingle, False, 0, 100, 10)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeCode)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNativeCode, True)
        End Try
    End Sub
    Private Sub chkAutoDisableLowest_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles optLowest.MouseUp, optHighest.MouseUp
        Dim sNativeCode As String = String.Empty

        Try
            If mdelAddParam Is Nothing Then Exit Sub

            Dim sParam As String() = New String() {Nothing, Nothing, "AutoDisableLowest"}
            ' Both radio buttons report the same "AutoDisableLowest" parameter.
            mdelAddParam.Invoke(sParam, EldeLin.enuFieldType.enuFieldTypeBoolean, True, -1, 0, 1)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeCode)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNativeCode, True)
        End Try
    End Sub
    Private Sub cmbMetric_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cmbMetric.MouseUp
        Dim sNativeCode As String = String.Empty

        Try
            If mdelAddParam Is Nothing Then Exit Sub

            Dim sParam As String() = New String() {Nothing, Nothing, "AutoDisableMetric"}
            ' The numbers 0 and 11 are the first and last indexes of the twelve metrics that
            ' InitAutoDisableMetric lists.
            mdelAddParam.Invoke(sParam, EldeLin.enuFieldType.enuFieldTypeLong, False, 0, 11, 1)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeCode)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNativeCode, True)
        End Try
    End Sub

#End Region


#End Region

#Region "Auto Disable"
    ''' <summary>
    ''' Applies the auto-disable settings to moGA and saves the gene stats for both the long and the
    ''' short side. A sender that is not Nothing means the Update button was pressed. Callers
    ''' passing Nothing (OK, Cancel and the accuracy event) get the write without the display
    ''' refresh.
    ''' </summary>
    Private Sub cmdUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUpdate.Click
        Dim sNativeCode As String = String.Empty

        Try
            ' Without a GA path there is nothing to update.
            If moGA.Path Is Nothing Then Exit Sub

            Dim adDates() As Date
            Dim bRulesExist As Boolean
            Dim bClassesExist As Boolean
            Dim bRuleReqRetraining As Boolean

            ' For a dynamic GA, rules exist if there are trained dates, and each date gets its own
            ' stats. For a static GA, either rules or classes count.
            If moGA.Dynamic Then
                ' if the Genetic Algorithm is dynamic, get all the dates.
                bRulesExist = moGA.GetTrainedDates(msUniqueID, adDates)
            Else
                moGA.CheckKBs(bRulesExist, bClassesExist, bRuleReqRetraining)
                bRulesExist = bRulesExist OrElse bClassesExist
            End If

            If bRulesExist = False Then Exit Sub

            ' Outside a revert, unchanged or invalid settings stop here. For example, a percent of
            ' 150 is rejected by ValidateInput before anything is saved.
            If mbReverting = False Then
                If AutoDisableDirty() = False Then Exit Sub
                If ValidateInput() = False Then Exit Sub
            End If

            moGA.AutoDisableGenes = chkAutomaticDisable.Checked
            moGA.AutoDisablePercent = CType(txtPercentDisable.Text, Single)
            moGA.AutoDisableHighest = optHighest.Checked
            moGA.AutoDisableMetric = cmbMetric.SelectedIndex

            ' save genes to stats file
            Dim nInd As Integer
            Dim nGene As Integer
            ' The array is sized Count+1 so that gene n sits at index n, as in the one-based
            ' Collection; index 0 stays empty.
            Dim aoGene(mcolGenes.Count) As TypeInput
            For nGene = 1 To mcolGenes.Count
                aoGene(nGene) = CType(mcolGenes.Item(nGene), TypeInput)
            Next

            goMouse.Busy()
            If moGA.Dynamic Then
                ' Two SaveStats calls are made per date, True for long and False for short; three
                ' trained dates therefore give six calls.
                For nInd = 0 To adDates.Length - 1
                    moGA.SaveStats(aoGene, True, adDates(nInd), False)
                    moGA.SaveStats(aoGene, False, adDates(nInd), False)
                Next
            Else
                moGA.SaveStats(aoGene, True, Nothing, False)
                moGA.SaveStats(aoGene, False, Nothing, False)
            End If

            If sender IsNot Nothing Then
                ' We came here by updating the Auto-Disable-Assessment. We need to re-calculate the accuracy when disabling has changed.
                ctlGAAccuracy.cmdInfo_Click(Nothing, Nothing)
                DisplayGAInfo()
                ' Tells cmdCancel_Click that stats were rewritten, so it reverts even when the
                ' controls now match the original values.
                mbAutoDisableUpdated = True
            End If
            goMouse.Done()

            mbShowDisableLong = optLongs.Checked
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeCode)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNativeCode, True)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' In parameter mode every key press in these text boxes is discarded, so their text cannot
    ''' change; otherwise keys pass through unchanged.
    ''' </summary>
    Private Sub SuppressKeyPressEvent(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtSymbolList.KeyDown, txtCommodityGroup.KeyDown, txtRuleFilter.KeyDown, txtPercentDisable.KeyDown
        Dim sNativeCode As String = String.Empty

        Try
            If mdelAddParam Is Nothing Then Exit Sub

            e.SuppressKeyPress = True
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeCode)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNativeCode, True)
        End Try
    End Sub

#Region "Custom Initialization"
    ''' <summary>
    ''' Initializes the form for viewing.
    ''' </summary>
    ''' <param name="sPath"></param>
    ''' <param name="nCannedSetting"></param>
    ''' <param name="atCannedSettings"></param>
    ''' <param name="tSymbolFilter"></param>
    ''' <param name="colGenes"></param>
    ''' <param name="oStopNBar"></param>
    ''' <param name="oStopNPP"></param>
    ''' <param name="oGA"></param>
    ''' <remarks>
    ''' </remarks>
    Public Sub Initialize(ByVal sPath As String, ByVal sUniqueID As String, ByVal nCannedSetting As CBlockGASignals.enuCannedAccuracy, ByVal atCannedSettings As CGeneticAlgorithm.TypeGALookup(), ByVal tSymbolFilter As CBlockGASignals.TypeSymbolFilter, ByVal colGenes As Collection, ByVal colDataFilters As Collection, _
            ByVal oStopNBar As CStopBase, ByVal oStopNPP As CStopBase, ByVal oGA As CGeneticAlgorithm, ByVal sVBABaseName As String, ByVal sVBATargetLong As String, ByVal sVBATargetShort As String, ByVal dSelectedDate As Date, ByVal delAddParam As EldeLin.CStrategyBlockBase.DelegateAddStrategyFinderParameter)

        ' Keeps lstDate_SelectedIndexChanged inactive until every control has been filled.
        mbInitialized = False
        mdelAddParam = delAddParam

        msPath = sPath
        msUniqueID = sUniqueID
        msVBABaseName = sVBABaseName
        msVBATargetLong = sVBATargetLong
        msVBATargetShort = sVBATargetShort
        mnCannedSetting = nCannedSetting
        matCannedSettings = atCannedSettings
        mtSymbolFilter = tSymbolFilter
        ' Keeps the auto-disable values as received, so Cancel can restore them later.
        mbAutoDisableGenes = oGA.AutoDisableGenes
        mfAutoDisablePercent = oGA.AutoDisablePercent
        mbAutoDisableHighest = oGA.AutoDisableHighest
        mnAutoDisableMetric = oGA.AutoDisableMetric
        mbShowDisableLong = oGA.ShowDisableLong
        moGA = oGA
        moStopNBar = oStopNBar
        moStopNPP = oStopNPP
        mcolGenes = colGenes
        mcolDataFilters = colDataFilters

        goMouse.Busy()

        ' The editor gets the gene collection before any disabled-gene data; DisplayGAInfo
        ' reinitializes it later with the disabled genes for the current side.
        ctlAIEditor1.Initialize(colGenes, IO.Path.GetFileNameWithoutExtension(msPath), msVBABaseName & "Gene", True, OSUtility.enuAIType.eGeneticAlgorithm, False, False, True, False, moGA.Dynamic, Nothing, Nothing)

        ctlGAAccuracy.Initialize(nCannedSetting, atCannedSettings, True, oGA, colGenes, mdelAddParam)
        ' The date list is built only when genes exist; otherwise mdDate is not set here.
        If mcolGenes.Count > 0 Then
            InitDates(dSelectedDate)
        End If
        InitSymbolFilter()
        ' Must run before the display calls, because it sets optLongs, which DisplayGAInfo reads
        ' to choose the long or short side.
        InitAutoDisableMetric()
        ctlGAAccuracy.DisplayRuleInfo(mdDate)
        DisplayGAInfo()
        DisplayCurves()

        goMouse.Done()

        ' From here on, date and side changes trigger redraws.
        mbInitialized = True

        ' Parameter mode: the block becomes read-only, OK turns into Close, and a hand cursor
        ' marks the controls that report a parameter when clicked.
        If mdelAddParam IsNot Nothing Then
            BlockReadOnly = True

            cmdOK.Text = "Close"
            cmdCancel.Visible = False

            cmdEditKBs.Cursor = Cursors.Hand
            chkAutomaticDisable.Cursor = Cursors.Hand
            txtPercentDisable.Cursor = Cursors.Hand
            optLowest.Cursor = Cursors.Hand
            optHighest.Cursor = Cursors.Hand
            cmbMetric.Cursor = Cursors.Hand

            cmdEditKBs.Text = "Auto Prune"
            cmdEditKBs.AutoSize = True

            ' Settings stay usable in parameter mode only if goSecurity authorizes it. The button
            ' is moved into the slot of the hidden Cancel button.
            cmdEditSettings.Enabled = goSecurity.AuthorizedStrategyWizard5()
            cmdEditSettings.Left = cmdCancel.Left
            cmdEditSettings.Cursor = Cursors.Hand

            cmdIniSettings.Cursor = Cursors.Hand
            ' The symbol filter cannot be changed in parameter mode.
            fraSymbolFilter.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Fills lstDate with the GA's trained dates for dynamic GAs and selects dSelectedDate, or
    ''' falls back to another date. For static GAs, or when there is no path, the date frame stays
    ''' disabled and the list is left untouched.
    ''' </summary>
    Private Sub InitDates(ByVal dSelectedDate As Date)
        fraDynamic.Enabled = False
        If moGA.Path Is Nothing OrElse Not moGA.Dynamic Then Exit Sub

        Dim adDates() As Date

        ' The list is cleared before the query, so a failed GetTrainedDates leaves it empty and
        ' mdDate unchanged.
        lstDate.Items.Clear()
        If moGA.GetTrainedDates(msUniqueID, adDates) Then
            mdDate = dSelectedDate

            If Not adDates Is Nothing Then
                fraDynamic.Enabled = True

                Dim dDate As Date
                For Each dDate In adDates
                    lstDate.Items.Add(dDate.ToString)
                Next
            End If

            ' Falls back to the last listed date when the saved date is not in the list.
            If Not lstDate.Items.Contains(mdDate.ToString) AndAlso lstDate.Items.Count > 0 Then
                ' The match is on the string form, so a saved date is found only if its ToString
                ' text is identical. Example: with dates A, B, C listed and a saved date D, C is
                ' selected.
                mdDate = CType(lstDate.Items(lstDate.Items.Count - 1), Date)
            End If
            ' Setting SelectedItem raises SelectedIndexChanged. During Initialize that event is
            ' ignored; after the settings dialog it redraws the displays.
            lstDate.SelectedItem = mdDate.ToString
        End If
    End Sub

    ''' <summary>
    ''' Hands the form's state back through ByRef parameters after the dialog closes. It also writes
    ''' the rule filter and the on-screen auto-disable settings onto the GA object it returns.
    ''' </summary>
    Public Sub GetValues(ByRef nCannedSetting As CBlockGASignals.enuCannedAccuracy, ByRef atCannedSettings As CGeneticAlgorithm.TypeGALookup(), ByRef tSymbolFilter As CBlockGASignals.TypeSymbolFilter, ByRef colGenes As Collection, ByRef colDataFilters As Collection, _
            ByRef oStopNBar As CStopBase, ByRef oStopNPP As CStopBase, ByRef oGA As CGeneticAlgorithm, ByRef sVBATargetLong As String, ByRef sVBATargetShort As String, ByRef dSelectedDate As Date)

        colGenes = mcolGenes
        colDataFilters = mcolDataFilters
        oStopNBar = moStopNBar
        oStopNPP = moStopNPP
        oGA = moGA
        sVBATargetLong = msVBATargetLong
        sVBATargetShort = msVBATargetShort

        ' The canned settings are read from the accuracy control, so edits made there are
        ' returned.
        ctlGAAccuracy.GetValues(mnCannedSetting, matCannedSettings)
        atCannedSettings = matCannedSettings
        nCannedSetting = mnCannedSetting


        GetSymbolFilterValues(tSymbolFilter)

        ' Example: "12" sets FilterRuleNumber to 12 and enables it, while blank text or "abc" sets
        ' 0 and disables it.
        If txtRuleFilter.Text.Trim.Length > 0 And IsNumeric(txtRuleFilter.Text.Trim) Then
            oGA.FilterRuleNumber = CInt(txtRuleFilter.Text.Trim)
            oGA.FilterRuleNumberEnabled = True
        Else
            oGA.FilterRuleNumber = 0
            oGA.FilterRuleNumberEnabled = False
        End If

        dSelectedDate = mdDate

        ' The values are written straight from the controls, so the returned GA matches the screen
        ' even if Update was never pressed.
        oGA.AutoDisableGenes = chkAutomaticDisable.Checked
        oGA.AutoDisablePercent = CType(txtPercentDisable.Text, Single)
        oGA.AutoDisableHighest = optHighest.Checked
        oGA.AutoDisableMetric = cmbMetric.SelectedIndex
        oGA.ShowDisableLong = optLongs.Checked
    End Sub

    ''' <summary>
    ''' Recalculates accuracy in the control, then returns its hit-rate text parsed as a Single.
    ''' Non-numeric text yields False and a result of 0.
    ''' </summary>
    Public Function AdjustGASignalsAccuracy(ByVal nLookupType As CGeneticAlgorithm.enuGALookupType, ByVal fValue As Single, ByRef fResult As Single) As Boolean
        ctlGAAccuracy.UpdateAccuracy()

        If Not Single.TryParse(ctlGAAccuracy.txtHitRate.Text, fResult) Then
            fResult = 0
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' The disable percentage must be numeric and lie between 0 and 100 inclusive: "100" passes,
    ''' while "-5" and "150" fail with a message.
    ''' </summary>
    Private Function ValidateInput() As Boolean
        If Not IsNumeric(txtPercentDisable.Text) Then
            MsgBox(modLocalize.TL("The Percentage of Disabled Genes needs to be a numeric value!"), MsgBoxStyle.Exclamation, "GA Signals")
            Return False
        ElseIf CType(txtPercentDisable.Text, Single) < 0 OrElse CType(txtPercentDisable.Text, Single) > 100 Then
            MsgBox(modLocalize.TL("The Percentage of Disabled Genes needs to be a between 0 and 100."), MsgBoxStyle.Exclamation, "Ga Signals")
            Return False
        End If

        Return True
    End Function

#Region "SymbolFilter"
    ''' <summary>
    ''' Builds the symbol filter from the option buttons and text boxes. If no option is checked,
    ''' the filter falls back to All.
    ''' </summary>
    Private Sub GetSymbolFilterValues(ByRef tSymbolFilter As CBlockGASignals.TypeSymbolFilter)
        Dim anCommodityPos As Integer
        Dim nCommodity As Integer
        Dim antextBuff() As String

        With tSymbolFilter
            Select Case True
                Case optSymbolFilterAll.Checked
                    .nFilter = CBlockGASignals.enuSymbolFilter.enuSymbolFilterAll
                Case optSymbolFilterCommodityGroup.Checked
                    .nFilter = CBlockGASignals.enuSymbolFilter.enuSymbolFilterCommodityGroup
                Case optSymbolFilterList.Checked
                    .nFilter = CBlockGASignals.enuSymbolFilter.enuSymbolFilterSymbolList
                Case Else
                    .nFilter = CBlockGASignals.enuSymbolFilter.enuSymbolFilterAll
            End Select

            ' The commodity group is stored trimmed and upper-cased even when a different option
            ' is chosen.
            .sCommodityGroup = txtCommodityGroup.Text.Trim.ToUpper

            If Len(txtSymbolList.Text.Trim.Length) > 0 Then
                ' CRLF is collapsed to CR, so each line break yields a single split point.
                antextBuff = txtSymbolList.Text.Replace(vbCrLf, vbCr).Split(vbCrLf)
                ' The array gets one spare slot, blank lines are skipped, and ReDim Preserve then
                ' trims it to the used count. Example: lines "es", "" and " nq " give ["ES", "NQ"]
                ' with a count of 2; if every line is blank, the upper bound becomes -1, giving an
                ' empty array and a count of 0.
                ReDim .asCommodities(antextBuff.Length)

                For nCommodity = 0 To antextBuff.Length - 1
                    If antextBuff(nCommodity).Trim.Length > 0 Then
                        .asCommodities(anCommodityPos) = antextBuff(nCommodity).Trim.ToUpper
                        anCommodityPos += 1
                    End If
                Next nCommodity

                ReDim Preserve .asCommodities(anCommodityPos - 1)
                Array.Sort(.asCommodities)
                .nNumCommodities = .asCommodities.Length
            Else
                .nNumCommodities = 0
            End If
        End With
    End Sub

    ''' <summary>
    ''' Each option button is checked only if it matches the stored filter. The list text is rebuilt
    ''' joined with CRLF, the same form GetSymbolFilterValues splits.
    ''' </summary>
    Private Sub InitSymbolFilter()
        optSymbolFilterAll.Checked = mtSymbolFilter.nFilter = CBlockGASignals.enuSymbolFilter.enuSymbolFilterAll
        optSymbolFilterCommodityGroup.Checked = (mtSymbolFilter.nFilter = CBlockGASignals.enuSymbolFilter.enuSymbolFilterCommodityGroup)
        optSymbolFilterList.Checked = (mtSymbolFilter.nFilter = CBlockGASignals.enuSymbolFilter.enuSymbolFilterSymbolList)

        txtCommodityGroup.Text = mtSymbolFilter.sCommodityGroup
        If mtSymbolFilter.nNumCommodities > 0 Then txtSymbolList.Text = String.Join(vbCrLf, mtSymbolFilter.asCommodities)
    End Sub

#End Region

    Private Sub InitAutoDisableMetric()
        With cmbMetric
            ' The list position is what AutoDisableMetric stores, so reordering or inserting items
            ' changes the meaning of saved values. The twelve items occupy indexes 0 to 11.
            .Items.Clear()
            .Items.Add(modLocalize.TL("Number of Rules"))  'enuAutoDisableMetric.NumRules
            .Items.Add(modLocalize.TL("Hits"))             'enuAutoDisableMetric.Hits
            .Items.Add(modLocalize.TL("Fitness"))          'enuAutoDisableMetric.Fitness
            .Items.Add(modLocalize.TL("Standard Deviation"))
            .Items.Add(modLocalize.TL("Profit per Trade")) 'enuAutoDisableMetric.ProfitPerTrade
            .Items.Add(modLocalize.TL("Hit Rate"))         'enuAutoDisableMetric.HitRate
            .Items.Add(modLocalize.TL("APR"))              'enuAutoDisableMetric.APR
            .Items.Add(modLocalize.TL("Signal to Noise Ratio"))              'enuAutoDisableMetric.SignalToNoiseRatio
            .Items.Add(modLocalize.TL("Profit vs. Excursion")) 'enuAutoDisableMetric.ProfitVsExcursion
            .Items.Add(modLocalize.TL("Signal vs. Wilders Risk")) 'enuAutoDisableMetric.SignalVsWildersRisk
            .Items.Add(modLocalize.TL("Bars in Trade"))    'enuAutoDisableMetric.BarsInTrade
            .Items.Add(modLocalize.TL("Uniqueness"))       'enuAutoDisableMetric.Uniqueness
        End With


        ' The checkbox mirrors the stored flag only for dynamic GAs or more than 220 genes.
        ' Otherwise it is forced off, so AutoDisableDirty reports a change whenever the stored
        ' flag is True.
        If moGA.Dynamic OrElse mcolGenes.Count > 220 Then
            chkAutomaticDisable.Checked = moGA.AutoDisableGenes
        Else
            ' With no more than a certain number of genes, genes are not disabled automatically.
            chkAutomaticDisable.Checked = False
        End If
        txtPercentDisable.Text = moGA.AutoDisablePercent.ToString
        optHighest.Checked = moGA.AutoDisableHighest
        cmbMetric.SelectedIndex = moGA.AutoDisableMetric
        optLongs.Checked = moGA.ShowDisableLong
        ' Exactly one of the two side options ends up checked.
        optShorts.Checked = Not optLongs.Checked

        fraAutoDisable.Enabled = (moGA.Dynamic OrElse mcolGenes.Count > 220) AndAlso moGA.DontCare
    End Sub

    ''' <summary>
    ''' Refreshes the gene editor and the information labels for mdDate, then picks one of four
    ''' messages: modified rules, trained results, samples collected, or the count of possible
    ''' chromosome configurations.
    ''' </summary>
    Private Sub DisplayGAInfo()

        Dim sDisabledLong As String
        Dim sDisabledShort As String
        Dim sRulesInfo As String
        Dim bRulesExist As Boolean
        Dim bClassesExist As Boolean
        Dim bRulesRequireRetraining As Boolean
        Dim anDisabledGenes() As Integer
        Dim sDisabledLong2 As String = ""
        Dim sDisabledShort2 As String = ""

        ' CheckKBs reports for mdDate whether rules and classes exist, whether retraining is
        ' needed, and the disabled-gene and rule texts.
        moGA.CheckKBs(mdDate, bRulesExist, bClassesExist, bRulesRequireRetraining, sDisabledLong, sDisabledShort, sRulesInfo, 0, 0)

        ' Disabled gene indexes are fetched only in the auto-disable cases. The long side needs
        ' rules and the short side needs classes; otherwise anDisabledGenes stays Nothing.
        If moGA.Dynamic OrElse mcolGenes.Count > 220 Then
            If optLongs.Checked Then
                If bRulesExist Then
                    moGA.DisabledGenes(mdDate, True, anDisabledGenes)
                End If
            ElseIf bClassesExist Then
                moGA.DisabledGenes(mdDate, False, anDisabledGenes)
            End If
        End If
        ctlAIEditor1.Initialize(mcolGenes, IO.Path.GetFileNameWithoutExtension(msPath), msVBABaseName & "Gene", True, OSUtility.enuAIType.eGeneticAlgorithm, False, False, optLongs.Checked, False, moGA.Dynamic, anDisabledGenes, Nothing)


        ' Resets the long label to the short label's look, so a red bold warning from an earlier
        ' call does not persist.
        lblInformationLong.Font = lblInformationShort.Font
        lblInformationLong.ForeColor = lblInformationShort.ForeColor

        If moGA.ModifiedRulesExist() Then
            lblInformationLong.Text = modLocalize.TL("Signal generation has been disabled. Rules were modified " & vbNewLine & "due to gene deletions. Train for at least 1 iteration to " & vbNewLine & "re-evaluate rules and to re-enable signal generation.")
            lblInformationLong.Font = New Drawing.Font(lblInformationLong.Font.FontFamily, 10, FontStyle.Bold)
            lblInformationLong.ForeColor = Drawing.Color.Red

            lblInformationShort.Text = ""
        Else
            ' A trained block shows its disabled-gene texts and rule info.
            If bRulesExist Or bClassesExist Then
                lblInformationLong.Text = sDisabledLong & sDisabledLong2 & sRulesInfo
                lblInformationShort.Text = sDisabledShort & sDisabledShort2
            Else
                lblInformationShort.Text = ""
                If bRulesRequireRetraining Then ' do we have data to process?
                    lblInformationLong.Text = modLocalize.TL("The Genetic Algorithm has not been run yet." & vbNewLine & "Data samples were collected.")
                Else
                    ' With no rules, no classes and no collected samples, the label shows the size
                    ' of the search space from CalculatePermutations.
                    Dim nNumPermutations As Double
                    nNumPermutations = CalculatePermutations()
                    lblInformationLong.Text = modLocalize.TL("The Genetic Algorithm has not been run yet." & vbNewLine & vbNewLine & "There are %1 possible chromosome configurations.", nNumPermutations)
                End If
            End If
        End If
        ' The KB editor button appears only for a trained, non-dynamic GA with DontCare set and no
        ' more than 220 genes.
        cmdEditKBs.Visible = ((bRulesExist OrElse bClassesExist) AndAlso moGA.DontCare AndAlso moGA.Dynamic = False) AndAlso Not (mcolGenes.Count > 220)
    End Sub

    ''' <summary>
    ''' Multiplies the choices per gene into the number of chromosome configurations, returned as a
    ''' Double because the product grows quickly. Example: with DontCare on and a Discretization of
    ''' 5, one boolean, one measurement and one system gene give 3 × 6 × 4 = 72. No genes gives 0,
    ''' and gene types not listed contribute a factor of 1.
    ''' </summary>
    Private Function CalculatePermutations() As Double
        Dim nNumPerms As Double = 1
        Dim nDontCare As Integer = CInt(IIf(moGA.DontCare, 1, 0))
        Dim nInd As Integer
        Dim nNumGenes As Integer = mcolGenes.Count

        If nNumGenes = 0 Then
            Return 0
        End If

        For nInd = 1 To nNumGenes
            With CType(mcolGenes.Item(nInd), TypeInput)
                Select Case .nType
                    Case OSUtility.enuAIMeasurementType.enuBoolean
                        nNumPerms = nNumPerms * (2 + nDontCare)

                    Case OSUtility.enuAIMeasurementType.enuMeasurement, OSUtility.enuAIMeasurementType.enuMeasurement
                        nNumPerms = nNumPerms * (moGA.Discretization + nDontCare)

                    Case OSUtility.enuAIMeasurementType.enuSystem
                        nNumPerms = nNumPerms * (3 + nDontCare)

                    Case OSUtility.enuAIMeasurementType.enuFilter
                        ' Filter genes add no don't-care choice, and they are skipped entirely
                        ' when the GA has no data filters.
                        If moGA.NumAllDataFilters() >= 1 Then nNumPerms = nNumPerms * moGA.NumAllDataFilters()
                End Select
            End With
        Next

        Return nNumPerms
    End Function

    ''' <summary>
    ''' True when the checkbox differs from moGA, or, while it is checked, when the percent text,
    ''' direction or metric differs. If the checkbox is off on both sides, the other fields are
    ''' ignored.
    ''' </summary>
    Private Function AutoDisableDirty() As Boolean
        If chkAutomaticDisable.Checked <> moGA.AutoDisableGenes Then
            Return True
        ElseIf chkAutomaticDisable.Checked Then
            If txtPercentDisable.Text <> moGA.AutoDisablePercent.ToString Then
                Return True
            ElseIf optHighest.Checked <> moGA.AutoDisableHighest Then
                Return True
            ElseIf cmbMetric.SelectedIndex <> moGA.AutoDisableMetric Then
                Return True
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Labels the plot's Y axis by fitness type, using "?" for unlisted types, and loads the
    ''' fitness history and rule counts for mdDate.
    ''' </summary>
    Private Sub DisplayCurves()
        Dim sYLabel As String
        Select Case moGA.FitnessType
            Case CGeneticAlgorithm.enuFitnessType.enuProfit
                sYLabel = modLocalize.TL("Profit per Trade")
            Case CGeneticAlgorithm.enuFitnessType.enuAPR
                sYLabel = modLocalize.TL("APR")
            Case CGeneticAlgorithm.enuFitnessType.enuHitRate
                sYLabel = modLocalize.TL("Hit Rate")
            Case CGeneticAlgorithm.enuFitnessType.enuSignalToNoise
                sYLabel = modLocalize.TL("Signal To Noise Ratio")
            Case CGeneticAlgorithm.enuFitnessType.enuExcursion
                sYLabel = modLocalize.TL("Profit vs.Excursion")
            Case CGeneticAlgorithm.enuFitnessType.enuWildersRisk
                sYLabel = modLocalize.TL("Signal vs. Wilders Risk")
            Case CGeneticAlgorithm.enuFitnessType.enuOmniLanguageFormula
                sYLabel = modLocalize.TL("OmniLanguage Formula")
            Case CGeneticAlgorithm.enuFitnessType.enuEquityCurve
                sYLabel = modLocalize.TL("Equity Curve")
            Case Else
                sYLabel = "?"
        End Select


        Dim nNumSamples As Integer
        Dim anDateNum() As Integer
        Dim afFitness() As Single
        Dim afSTD() As Single
        Dim nAllRulesCount As Integer
        Dim adCurve2DateNum() As Integer
        Dim afNumRules() As Single
        Dim afNumTrades() As Single
        ' GetFitness fills the sample count, date numbers, fitness, deviation and rule arrays for
        ' mdDate; any of these arrays may come back Nothing.
        moGA.GetFitness(mdDate, nNumSamples, anDateNum, afFitness, afSTD, nAllRulesCount, adCurve2DateNum, afNumRules, afNumTrades)


        Dim afFitness2() As Single
        ' The integer date numbers are widened to Single for the plot. The arrays stay Nothing
        ' when the GA returned none.
        If Not anDateNum Is Nothing Then
            ReDim afFitness2(anDateNum.Length - 1)
            anDateNum.CopyTo(afFitness2, 0)
        End If

        Dim adCurve2DateNumSingle() As Single
        If Not adCurve2DateNum Is Nothing Then
            ReDim adCurve2DateNumSingle(adCurve2DateNum.Length - 1)
            adCurve2DateNum.CopyTo(adCurve2DateNumSingle, 0)
        End If


        ' The centered "Not Yet Trained" label is shown only when there are neither samples nor
        ' rules.
        ctlCurvePlot1.CenterLabel = (nNumSamples <= 0 AndAlso nAllRulesCount <= 0)
        ctlCurvePlot1.LabelMessage = "Not Yet Trained"

        ctlCurvePlot1.Initialize(sYLabel, modLocalize.TL("Rules Found"), modLocalize.TL("Iterations"), 0, False, nNumSamples, Nothing, afFitness2, afFitness, nAllRulesCount, adCurve2DateNumSingle, afNumRules, False)

        ctlCurvePlot1.Refresh()
    End Sub

#End Region

End Class
