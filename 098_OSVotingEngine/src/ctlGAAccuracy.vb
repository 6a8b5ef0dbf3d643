' Edits a genetic algorithm's knowledge-base lookup filter, which is a set of optional rule
' thresholds. It lets the user switch among canned filter settings and reports how many rules and
' signals per 1000 bars pass the filter. Initialize stores the canned-setting array and the GA,
' and InitFilter copies the current slot into the text boxes. GetFilterValues reads the boxes back
' into a TypeGALookup, and DisplayRuleInfo or UpdateAccuracy run CheckKBs with it and print the
' counts. Threshold tuning goes to the host through the AdjustFilter event. mbSemaphore mutes the
' change handlers while code writes to controls, and a strategy delegate turns field clicks into
' parameter registration.
Option Explicit On

Imports OSGeneticAlgorithmSolver
Imports OSGeneticAlgorithmSolver.CGeneticAlgorithm
Imports VB = Microsoft.VisualBasic
Imports EldeLin

Friend Class ctlGAAccuracy

    ''' <summary>
    ''' Raised by cmdInfo_Click before the counts are refreshed, so the host can recompute its own
    ''' results first. It is not raised when that method is called with a null sender.
    ''' </summary>
    Public Event UpdateCalculations()
    ''' <summary>
    ''' The handler fills the ByRef array with the strategies whose GAs UpdateAccuracy totals. If it
    ''' leaves the array Nothing, UpdateAccuracy reports zero rules and no signal line.
    ''' </summary>
    Public Event GetGAsFromStrategies(ByRef aoGAs() As CBlockGASignals)
    ''' <summary>
    ''' Raised only in import-genes mode with chkComputeGenes checked. The handler must set
    ''' listAllGenes, because UpdateAccuracy reads its Count as soon as the event returns. bLong
    ''' carries the current ShowLong side.
    ''' </summary>
    Public Event ComputeGenes(ByVal bLong As Boolean, ByRef listAllGenes As System.Collections.Generic.List(Of OSUtility.TypeInput), ByRef listRules As System.Collections.Generic.SortedList(Of String, CChromosome()), ByRef listGenes As System.Collections.Generic.SortedList(Of String, Collection))
    ''' <summary>
    ''' Raised after a canned-setting switch has reloaded the fields and the rule info, so the host
    ''' can refresh statistics that depend on the new filter.
    ''' </summary>
    Public Event DisplayStats()
    ''' <summary>
    ''' The handler tunes the threshold named by nLookup toward fDesiredSignals and returns the new
    ''' threshold in fAdjustedValue. CalibrateFilter treats a returned 0 as no change. bSilent is
    ''' True for the automatic run from InitFilter and False for a button click.
    ''' </summary>
    Public Event AdjustFilter(ByVal nLookup As enuGALookupType, ByVal fDesiredSignals As Single, ByVal bSilent As Boolean, ByRef fAdjustedValue As Single)

    ''' <summary>
    ''' Currently selected canned level. It is used directly as the index into matCannedSettings, so
    ''' every value it can take must be a valid index of that array.
    ''' </summary>
    Private mnCannedSetting As CBlockGASignals.enuCannedAccuracy
    ''' <summary>
    ''' One TypeGALookup per canned level. GetFilterValues writes edits back into the slot of the
    ''' level being left, and GetValues hands this same array object back to the caller.
    ''' </summary>
    Private matCannedSettings() As TypeGALookup
    ''' <summary>
    ''' GA whose CheckKBs DisplayRuleInfo runs with the on-screen filter; it is also passed to
    ''' DisabledGenesStatement.
    ''' </summary>
    Private moGA As CGeneticAlgorithm
    ''' <summary>
    ''' Gene collection checked by DisplayRuleInfo. While it is Nothing, DisplayRuleInfo only
    ''' records the date and shows nothing.
    ''' </summary>
    Private mcolGenes As Collection
    ''' <summary>
    ''' Last date passed to DisplayRuleInfo. Every later refresh reuses it, and it keeps the default
    ''' Date until the host supplies one.
    ''' </summary>
    Private mdDate As Date
    ''' <summary>
    ''' When not Nothing, the control is in add-to-strategy mode. The change handlers exit at once,
    ''' the adjust and Update buttons are hidden, and a MouseUp on a field registers that field as a
    ''' strategy parameter through this delegate.
    ''' </summary>
    Private mdelAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter
    ''' <summary>
    ''' True while code rather than the user writes to the buttons, check box, list and boxes, and
    ''' while the save-confirmation box is open. Handlers and GetFilterValues return at once while
    ''' it is set, so they cannot re-enter InitFilter or save half-loaded values.
    ''' </summary>
    Private mbSemaphore As Boolean
    ''' <summary>
    ''' False until Initialize has finished setting up the controls. DisplayRuleInfo does nothing
    ''' before that, so the InitFilter call inside Initialize never reaches CheckKBs.
    ''' </summary>
    Private mbInitialized As Boolean
    ''' <summary>
    ''' Switches UpdateAccuracy to totalling over every strategy returned by GetGAsFromStrategies.
    ''' It also makes cmdInfo_Click ignore the threshold boxes' Leave events.
    ''' </summary>
    Private mbImportGenes As Boolean
    ''' <summary>
    ''' In import-genes mode, selects whether the long or the short totals are displayed; it is also
    ''' passed to ComputeGenes.
    ''' </summary>
    Private mbShowLong As Boolean

    Public Sub New()

        MyBase.New()
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Sets every caption and tooltip through modLocalize.TL so the control follows the current UI
    ''' language. It changes only text, never filter state.
    ''' </summary>
    Protected Overrides Sub TranslateForm()

        fraLookup.Text = modLocalize.TL("Knowledge Base Lookup")
        fraCannedSettings.Text = modLocalize.TL("Canned Settings")
        fraSignalsPerBar.Text = modLocalize.TL("Signals / Bar / 1000 Symbols")
        lblMinValues.Text = modLocalize.TL("Minimum Requirements:")
        lblProfitPerTrade.Text = modLocalize.TL("Profit per Trade:")
        lblHitRate.Text = modLocalize.TL("Hit Rate:")
        lblAPR.Text = modLocalize.TL("APR:")
        lblHits.Text = modLocalize.TL("Hits:")
        lblStdDeviation.Text = modLocalize.TL("Max Std. Deviation:")
        lblUniqueness.Text = modLocalize.TL("Min Uniqueness:")
        lblSNR.Text = modLocalize.TL("Signal to Noise Ratio:")
        lblExcursion.Text = modLocalize.TL("Profit vs. Excursion:")
        lblWildersRisk.Text = modLocalize.TL("Signal vs. Wilders Risk:")
        lblMinBarsInTrade.Text = modLocalize.TL("Min Bars in Trade:")
        lblBarsInTrade.Text = modLocalize.TL("Max Bars in Trade:")
        lblActiveGenes.Text = modLocalize.TL("Min Active Genes:")
        lblMaxActiveGenes.Text = modLocalize.TL("Max Active Genes:")
        optCannedHigh.Text = modLocalize.TL("High")
        optCannedMedium.Text = modLocalize.TL("Medium")
        optCannedLow.Text = modLocalize.TL("Low")
        optCannedCustom.Text = modLocalize.TL("Custom")
        cmdInfo.Text = modLocalize.TL("&Update")
        lbltargetAccuracy.Text = modLocalize.TL("Target Accuracy")
        ToolTip1.SetToolTip(txtAPR, modLocalize.TL("Enter the minimum APR to consider a KB rule."))
        ToolTip1.SetToolTip(txtHitRate, modLocalize.TL("Enter the minimum HitRate to consider a KB rule."))
        ToolTip1.SetToolTip(txtHits, modLocalize.TL("Enter the minimum Number of Hist to consider a KB rule."))
        ToolTip1.SetToolTip(txtProfitPerTrade, modLocalize.TL("Enter the minimum Profit per Trade to consider a KB rule."))
        ToolTip1.SetToolTip(txtStdDeviation, modLocalize.TL("Enter the maximum standard deviation to consider a KB rule."))
        ToolTip1.SetToolTip(txtUniqueness, modLocalize.TL("Enter the minimum uniqueness to consider a KB rule."))
        ToolTip1.SetToolTip(cmdPPT, modLocalize.TL("Automatically adjust PPT to obtain the desired Signal Frequency."))
        ToolTip1.SetToolTip(cmdAPR, modLocalize.TL("Automatically adjust APR to obtain the desired Signal Frequency."))
        ToolTip1.SetToolTip(cmdHits, modLocalize.TL("Automatically adjust Hits to obtain the desired Signal Frequency."))
        ToolTip1.SetToolTip(cmdHR, modLocalize.TL("Automatically adjust Hit Rate to obtain the desired Signal Frequency."))
        ToolTip1.SetToolTip(cmdStDev, modLocalize.TL("Automatically adjust Max St. Deviation to obtain the desired Signal Frequency."))
        ToolTip1.SetToolTip(cmdUniqueness, modLocalize.TL("Automatically adjust Min Uniqueness to obtain the desired Signal Frequency."))
        ToolTip1.SetToolTip(cmdSNR, modLocalize.TL("Automatically adjust Signal to Noise Ratio to obtain the desired Signal Frequency."))
        ToolTip1.SetToolTip(cmdWildersRisk, modLocalize.TL("Automatically adjust Signal vs Wilders' Risk to obtain the desired Signal Frequency."))
        ToolTip1.SetToolTip(cmdMinBIT, modLocalize.TL("Automatically adjust Min Bars in Trade to obtain the desired Signal Frequency."))
        ToolTip1.SetToolTip(cmdMaxBIT, modLocalize.TL("Automatically adjust Max Bars in Trade to obtain the desired Signal Frequency."))
        ToolTip1.SetToolTip(cmdExcursion, modLocalize.TL("Automatically adjust Profit vs Excursion to obtain the desired Signal Frequency."))
        ToolTip1.SetToolTip(cmdMinActiveGenes, modLocalize.TL("Automatically adjust Min Active Genes to obtain the desired Signal Frequency."))
        ToolTip1.SetToolTip(cmdMaxActiveGenes, modLocalize.TL("Automatically adjust Max Active Genes to obtain the desired Signal Frequency."))
        ToolTip1.SetToolTip(optCannedHigh, modLocalize.TL("Canned settings producing the lowest number of signals with the highest profit/accuracy."))
        ToolTip1.SetToolTip(optCannedMedium, modLocalize.TL("Canned settings producing a medium number of signals with a high profit/accuracy."))
        ToolTip1.SetToolTip(optCannedLow, modLocalize.TL("Canned settings producing the highest number of signals with a high profit/accuracy."))
        ToolTip1.SetToolTip(optCannedCustom, modLocalize.TL("Custom settings"))
        ToolTip1.SetToolTip(cmdInfo, modLocalize.TL("Update the displayed information"))

    End Sub

    ''' <summary>
    ''' Must run before the control is used. It stores the caller's settings, GA, genes and
    ''' delegate, fills the metric list, and loads the current canned slot when settings are
    ''' supplied. It then shows or hides the tuning controls and, in add-to-strategy mode, switches
    ''' the control to parameter registration.
    ''' </summary>
    Friend Sub Initialize(ByVal nCannedSetting As CBlockGASignals.enuCannedAccuracy, _
                          ByVal atCannedSettings() As TypeGALookup, _
                          ByVal bEnableAdjustFilter As Boolean, _
                          ByVal oGA As CGeneticAlgorithm, _
                          ByVal colGenes As Collection, _
                          ByVal delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter)

        ' Reset first so that a second call also suppresses rule refreshes while the controls are
        ' being reconfigured.
        mbInitialized = False

        mnCannedSetting = nCannedSetting
        matCannedSettings = atCannedSettings
        moGA = oGA
        mcolGenes = colGenes
        mdelAddParam = delAddParam

        ' The list order defines the index stored in AutomaticMetric and compared with
        ' enuGALookupType values in InitFilter and CalibrateFilter. The entries must therefore
        ' stay in the same order as that enum's numbering.
        lstAutoMetric.Items.Clear()
        lstAutoMetric.Items.Add("Profit per Trade")
        lstAutoMetric.Items.Add("Hit Rate")
        lstAutoMetric.Items.Add("APR")
        lstAutoMetric.Items.Add("Hits")
        lstAutoMetric.Items.Add("Max St. Deviation")
        lstAutoMetric.Items.Add("Min Uniqueness")
        lstAutoMetric.Items.Add("Signal to Noise Ratio")
        lstAutoMetric.Items.Add("Profit vs. Excursion")
        lstAutoMetric.Items.Add("Signal vs. Wilders Risk")
        lstAutoMetric.Items.Add("Min Active Genes")
        lstAutoMetric.Items.Add("Max Active Genes")
        lstAutoMetric.Items.Add("Min Bars in Trade")
        lstAutoMetric.Items.Add("Max Bars in Trade")

        ' Without a canned-setting array nothing is loaded into the fields. The canned frame is
        ' hidden and the lookup frame moves left into its place.
        If atCannedSettings IsNot Nothing Then
            InitFilter(False)
        Else
            fraCannedSettings.Visible = False
            fraLookup.Left = fraCannedSettings.Left
        End If

        ' One flag switches the whole automatic-tuning interface together: the per-metric buttons,
        ' the desired-signals box, the automatic check box, the metric list and the signals frame.
        cmdPPT.Visible = bEnableAdjustFilter
        cmdHR.Visible = bEnableAdjustFilter
        cmdAPR.Visible = bEnableAdjustFilter
        cmdStDev.Visible = bEnableAdjustFilter
        cmdHits.Visible = bEnableAdjustFilter
        cmdUniqueness.Visible = bEnableAdjustFilter
        cmdSNR.Visible = bEnableAdjustFilter
        cmdExcursion.Visible = bEnableAdjustFilter
        cmdWildersRisk.Visible = bEnableAdjustFilter
        cmdMinActiveGenes.Visible = bEnableAdjustFilter
        cmdMaxActiveGenes.Visible = bEnableAdjustFilter
        cmdMinBIT.Visible = bEnableAdjustFilter
        cmdMaxBIT.Visible = bEnableAdjustFilter
        lblDesiredSignals.Visible = bEnableAdjustFilter
        txtDesiredSignals.Visible = bEnableAdjustFilter
        chkAutomaticAdjustment.Visible = bEnableAdjustFilter
        lblMetric.Visible = bEnableAdjustFilter
        lstAutoMetric.Visible = bEnableAdjustFilter
        fraSignalsPerBar.Visible = bEnableAdjustFilter

        ' Set only after all visibility changes, so later calls to DisplayRuleInfo can run
        ' CheckKBs.
        mbInitialized = True

        ' In add-to-strategy mode the hand cursor marks each field that registers a parameter on
        ' MouseUp. Every button that would compute or tune is hidden, overriding
        ' bEnableAdjustFilter.
        If mdelAddParam IsNot Nothing Then

            optCannedHigh.Cursor = Cursors.Hand
            optCannedMedium.Cursor = Cursors.Hand
            optCannedLow.Cursor = Cursors.Hand
            optCannedCustom.Cursor = Cursors.Hand
            txtProfitPerTrade.Cursor = Cursors.Hand
            txtHitRate.Cursor = Cursors.Hand
            txtAPR.Cursor = Cursors.Hand
            txtHits.Cursor = Cursors.Hand
            txtStdDeviation.Cursor = Cursors.Hand
            txtUniqueness.Cursor = Cursors.Hand
            txtSNR.Cursor = Cursors.Hand
            txtExcursion.Cursor = Cursors.Hand
            txtWildersRisk.Cursor = Cursors.Hand
            txtMinActiveGenes.Cursor = Cursors.Hand
            txtMaxActiveGenes.Cursor = Cursors.Hand
            txtMinBarsInTrade.Cursor = Cursors.Hand
            txtMaxBarsInTrade.Cursor = Cursors.Hand
            chkAutomaticAdjustment.Cursor = Cursors.Hand
            lstAutoMetric.Cursor = Cursors.Hand
            txtDesiredSignals.Cursor = Cursors.Hand

            cmdPPT.Visible = False
            cmdHR.Visible = False
            cmdAPR.Visible = False
            cmdHits.Visible = False
            cmdStDev.Visible = False
            cmdUniqueness.Visible = False
            cmdSNR.Visible = False
            cmdExcursion.Visible = False
            cmdWildersRisk.Visible = False
            cmdMinActiveGenes.Visible = False
            cmdMaxActiveGenes.Visible = False
            cmdMinBIT.Visible = False
            cmdMaxBIT.Visible = False
            cmdInfo.Visible = False

        End If

    End Sub
    ''' <summary>
    ''' Returns the level chosen by the radio buttons and the settings array, after writing the
    ''' on-screen values into that level's slot. No confirmation is asked because bConfirmSave is
    ''' False. The returned array is the same object held in matCannedSettings, not a copy.
    ''' </summary>
    Friend Sub GetValues(ByRef nCannedSetting As CBlockGASignals.enuCannedAccuracy, _
                         ByRef atCannedSettings() As TypeGALookup)

        Dim tFilter As TypeGALookup

        ' Reading the radio buttons first makes the slot written below the one for the level shown
        ' on screen, not a level cached earlier.
        GetCannedValue()
        GetFilterValues(tFilter, False)

        matCannedSettings(mnCannedSetting) = tFilter

        nCannedSetting = mnCannedSetting
        atCannedSettings = matCannedSettings

    End Sub
    ''' <summary>
    ''' With bAutoOnly False, loads the current canned slot into every control first. With True, the
    ''' existing text is kept. In both cases it then sets which threshold fields are editable,
    ''' starts automatic calibration if it is on, and refreshes the rule counts.
    ''' </summary>
    Public Sub InitFilter(ByVal bAutoOnly As Boolean)

        Dim bAuto As Boolean
        Dim nMetric As enuGALookupType

        Try

            ' Writing to the option buttons, check box and list raises their change events. The
            ' flag makes those handlers return, so they do not recurse into InitFilter or save a
            ' half-loaded slot.
            mbSemaphore = True

            If Not bAutoOnly Then

                ' A level not listed falls back to checking the Custom button, but the fields
                ' below are still loaded from the slot at mnCannedSetting.
                Select Case mnCannedSetting
                    Case CBlockGASignals.enuCannedAccuracy.enuCustom
                        optCannedCustom.Checked = True
                    Case CBlockGASignals.enuCannedAccuracy.enuLow
                        optCannedLow.Checked = True
                    Case CBlockGASignals.enuCannedAccuracy.enuMedium
                        optCannedMedium.Checked = True
                    Case CBlockGASignals.enuCannedAccuracy.enuHigh
                        optCannedHigh.Checked = True
                    Case Else
                        optCannedCustom.Checked = True
                End Select

                ' Each box shows its number only when the slot's Enable flag is set; otherwise it
                ' gets the result of modLocalize.TL on no text. GetFilterValues later sets the
                ' flag purely from whether the trimmed text is non-empty.
                If matCannedSettings(mnCannedSetting).EnableMinAPR Then
                    txtAPR.Text = matCannedSettings(mnCannedSetting).MinAPR.ToString()
                Else
                    txtAPR.Text = modLocalize.TL("")
                End If
                If matCannedSettings(mnCannedSetting).EnableMinHitRate Then
                    txtHitRate.Text = matCannedSettings(mnCannedSetting).MinHitRate.ToString()
                Else
                    txtHitRate.Text = modLocalize.TL("")
                End If
                If matCannedSettings(mnCannedSetting).EnableMinHits Then
                    txtHits.Text = matCannedSettings(mnCannedSetting).MinHits.ToString()
                Else
                    txtHits.Text = modLocalize.TL("")
                End If
                If matCannedSettings(mnCannedSetting).EnableMinPPT Then
                    txtProfitPerTrade.Text = matCannedSettings(mnCannedSetting).MinPPT.ToString()
                Else
                    txtProfitPerTrade.Text = modLocalize.TL("")
                End If
                If matCannedSettings(mnCannedSetting).EnableMaxDeviation Then
                    txtStdDeviation.Text = matCannedSettings(mnCannedSetting).MaxDeviation.ToString()
                Else
                    txtStdDeviation.Text = modLocalize.TL("")
                End If
                If matCannedSettings(mnCannedSetting).EnableMinSNR Then
                    txtSNR.Text = matCannedSettings(mnCannedSetting).MinSNR.ToString()
                Else
                    txtSNR.Text = modLocalize.TL("")
                End If
                If matCannedSettings(mnCannedSetting).EnableMinExcursion Then
                    txtExcursion.Text = matCannedSettings(mnCannedSetting).MinExcursion.ToString()
                Else
                    txtExcursion.Text = modLocalize.TL("")
                End If
                If matCannedSettings(mnCannedSetting).EnableMinWildersRisk Then
                    txtWildersRisk.Text = matCannedSettings(mnCannedSetting).MinWildersRisk.ToString()
                Else
                    txtWildersRisk.Text = modLocalize.TL("")
                End If
                If matCannedSettings(mnCannedSetting).EnableMinBarsInTrade Then
                    txtMinBarsInTrade.Text = matCannedSettings(mnCannedSetting).MinBarsInTrade.ToString()
                Else
                    txtMinBarsInTrade.Text = modLocalize.TL("")
                End If
                If matCannedSettings(mnCannedSetting).EnableMaxBarsInTrade Then
                    txtMaxBarsInTrade.Text = matCannedSettings(mnCannedSetting).MaxBarsInTrade.ToString()
                Else
                    txtMaxBarsInTrade.Text = modLocalize.TL("")
                End If
                If matCannedSettings(mnCannedSetting).EnableMinNumActiveGenes Then
                    txtMinActiveGenes.Text = matCannedSettings(mnCannedSetting).MinNumActiveGenes.ToString()
                Else
                    txtMinActiveGenes.Text = modLocalize.TL("")
                End If
                If matCannedSettings(mnCannedSetting).EnableMaxNumActiveGenes Then
                    txtMaxActiveGenes.Text = matCannedSettings(mnCannedSetting).MaxNumActiveGenes.ToString()
                Else
                    txtMaxActiveGenes.Text = modLocalize.TL("")
                End If
                If matCannedSettings(mnCannedSetting).EnableMinUniqueness Then
                    txtUniqueness.Text = matCannedSettings(mnCannedSetting).MinUniqueness.ToString()
                Else
                    txtUniqueness.Text = modLocalize.TL("")
                End If

                ' The automatic settings are restored too. Assigning SelectedIndex raises the
                ' list's change event, which mbSemaphore suppresses.
                chkAutomaticAdjustment.Checked = matCannedSettings(mnCannedSetting).AutomaticAdjustment
                lstAutoMetric.SelectedIndex = matCannedSettings(mnCannedSetting).AutomaticMetric
                txtDesiredSignals.Text = matCannedSettings(mnCannedSetting).DesiredSignals.ToString

            End If

            ' Read after loading, so it reflects the slot just applied, or the user's current
            ' check in auto-only mode.
            bAuto = chkAutomaticAdjustment.Checked

            ' A field and its adjust button are disabled only when automatic adjustment is on and
            ' the metric list points at that field, because calibration writes it. Example: with
            ' auto on and SelectedIndex 2, only the field whose enuGALookupType value is 2 is
            ' locked. With auto off, every field from 0 through enuMaxBIT is enabled.
            For nMetric = 0 To enuGALookupType.enuMaxBIT

                Select Case nMetric

                    Case enuGALookupType.enuPPT
                        txtProfitPerTrade.Enabled = (Not bAuto) OrElse (lstAutoMetric.SelectedIndex <> nMetric)
                        cmdPPT.Enabled = txtProfitPerTrade.Enabled
                    Case enuGALookupType.enuHR
                        txtHitRate.Enabled = (Not bAuto) OrElse (lstAutoMetric.SelectedIndex <> nMetric)
                        cmdHR.Enabled = txtHitRate.Enabled
                    Case enuGALookupType.enuAPR
                        txtAPR.Enabled = (Not bAuto) OrElse (lstAutoMetric.SelectedIndex <> nMetric)
                        cmdAPR.Enabled = txtAPR.Enabled
                    Case enuGALookupType.enuHits
                        txtHits.Enabled = (Not bAuto) OrElse (lstAutoMetric.SelectedIndex <> nMetric)
                        cmdHits.Enabled = txtHits.Enabled
                    Case enuGALookupType.enuStDev
                        txtStdDeviation.Enabled = (Not bAuto) OrElse (lstAutoMetric.SelectedIndex <> nMetric)
                        cmdStDev.Enabled = txtStdDeviation.Enabled
                    Case enuGALookupType.enuUniqueness
                        txtUniqueness.Enabled = (Not bAuto) OrElse (lstAutoMetric.SelectedIndex <> nMetric)
                        cmdUniqueness.Enabled = txtUniqueness.Enabled
                    Case enuGALookupType.enuSNR
                        txtSNR.Enabled = (Not bAuto) OrElse (lstAutoMetric.SelectedIndex <> nMetric)
                        cmdSNR.Enabled = txtSNR.Enabled
                    Case enuGALookupType.enuExcursion
                        txtExcursion.Enabled = (Not bAuto) OrElse (lstAutoMetric.SelectedIndex <> nMetric)
                        cmdExcursion.Enabled = txtExcursion.Enabled
                    Case enuGALookupType.enuWildersRisk
                        txtWildersRisk.Enabled = (Not bAuto) OrElse (lstAutoMetric.SelectedIndex <> nMetric)
                        cmdWildersRisk.Enabled = txtWildersRisk.Enabled
                    Case enuGALookupType.enuMinActiveGenes
                        txtMinActiveGenes.Enabled = (Not bAuto) OrElse (lstAutoMetric.SelectedIndex <> nMetric)
                        cmdMinActiveGenes.Enabled = txtMinActiveGenes.Enabled
                    Case enuGALookupType.enuMaxActiveGenes
                        txtMaxActiveGenes.Enabled = (Not bAuto) OrElse (lstAutoMetric.SelectedIndex <> nMetric)
                        cmdMaxActiveGenes.Enabled = txtMaxActiveGenes.Enabled
                    Case enuGALookupType.enuMaxBIT
                        txtMaxBarsInTrade.Enabled = (Not bAuto) OrElse (lstAutoMetric.SelectedIndex <> nMetric)
                        cmdMaxBIT.Enabled = txtMaxBarsInTrade.Enabled
                    Case enuGALookupType.enuMinBIT
                        txtMinBarsInTrade.Enabled = (Not bAuto) OrElse (lstAutoMetric.SelectedIndex <> nMetric)
                        cmdMinBIT.Enabled = txtMinBarsInTrade.Enabled

                End Select

            Next nMetric

        Finally

            ' Cleared in Finally so an exception while loading cannot leave every handler muted.
            mbSemaphore = False

        End Try

        ' Runs after the flag is cleared because CalibrateFilter ends in DisplayRuleInfo. That
        ' calls GetFilterValues, which reads nothing while the flag is set.
        If bAuto Then

            'kick off computation based on current metric
            CalibrateFilter(lstAutoMetric.SelectedIndex, True)

        End If

        ' Refreshes the counts using the last stored date; it has no effect until Initialize
        ' completes and genes are present.
        DisplayRuleInfo(mdDate)

    End Sub
    ''' <summary>
    ''' Parses every threshold box into tCannedSetting. An empty or non-numeric box gives 0, and
    ''' each Enable flag is True whenever the trimmed text is non-empty. If bConfirmSave is True and
    ''' any value differs from the passed-in struct, the user must confirm first; declining leaves
    ''' the struct unchanged. While mbSemaphore is set, the method returns at once without touching
    ''' the struct.
    ''' </summary>
    Public Sub GetFilterValues(ByRef tCannedSetting As TypeGALookup, _
                               ByVal bConfirmSave As Boolean)

        Dim fAPR As Single, fHitRate As Single
        Dim lHits As Integer
        Dim fProfitPerTrade As Single, fStDev As Single, fSNR As Single
        Dim fExcursion As Single, fWildersRisk As Single
        Dim iMinActiveGenes As Integer, iMaxActiveGenes As Integer
        Dim fUniqueness As Single
        Dim fMinBarsInTrade As Single, fMaxBarsInTrade As Single
        Dim fDesiredSignals As Single
        Dim eMsgBtn As Microsoft.VisualBasic.MsgBoxResult
        Dim sMsg As String

        If mbSemaphore Then Exit Sub

        ' Every threshold follows the same steps: trim, require some text, require IsNumeric, then
        ' convert. A box failing either test leaves its local at 0, while a non-numeric but
        ' non-empty box still yields an enabled flag below.
        If VB.Len(txtAPR.Text.Trim) > 0 Then
            If VB.IsNumeric(txtAPR.Text.Trim) Then
                fAPR = CSng(txtAPR.Text.Trim)
            End If
        End If

        If VB.Len(txtHitRate.Text.Trim) > 0 Then
            If VB.IsNumeric(txtHitRate.Text.Trim) Then
                fHitRate = CSng(txtHitRate.Text.Trim)
            End If
        End If

        If VB.Len(txtHits.Text.Trim) > 0 Then
            If VB.IsNumeric(txtHits.Text.Trim) Then
                ' CInt rounds to the nearest integer with ties to even, so 12.5 gives 12 and 13.5
                ' gives 14.
                lHits = CInt(txtHits.Text.Trim)
            End If
        End If

        If VB.Len(txtProfitPerTrade.Text.Trim) > 0 Then
            If VB.IsNumeric(txtProfitPerTrade.Text.Trim) Then
                fProfitPerTrade = CSng(txtProfitPerTrade.Text.Trim)
            End If
        End If

        If VB.Len(txtStdDeviation.Text.Trim) > 0 Then
            If VB.IsNumeric(txtStdDeviation.Text.Trim) Then
                fStDev = CSng(txtStdDeviation.Text.Trim)
            End If
        End If

        If VB.Len(txtUniqueness.Text.Trim) > 0 Then
            If VB.IsNumeric(txtUniqueness.Text.Trim) Then
                fUniqueness = CSng(txtUniqueness.Text.Trim)
            End If
        End If

        If VB.Len(txtSNR.Text.Trim) > 0 Then
            If VB.IsNumeric(txtSNR.Text.Trim) Then
                fSNR = CSng(txtSNR.Text.Trim)
            End If
        End If

        If VB.Len(txtExcursion.Text.Trim) > 0 Then
            If VB.IsNumeric(txtExcursion.Text.Trim) Then
                fExcursion = CSng(txtExcursion.Text.Trim)
            End If
        End If

        If VB.Len(txtWildersRisk.Text.Trim) > 0 Then
            If VB.IsNumeric(txtWildersRisk.Text.Trim) Then
                fWildersRisk = CSng(txtWildersRisk.Text.Trim)
            End If
        End If

        If VB.Len(txtMinBarsInTrade.Text.Trim) > 0 Then
            If VB.IsNumeric(txtMinBarsInTrade.Text.Trim) Then
                fMinBarsInTrade = CSng(txtMinBarsInTrade.Text.Trim)
            End If
        End If

        If VB.Len(txtMaxBarsInTrade.Text.Trim) > 0 Then
            If VB.IsNumeric(txtMaxBarsInTrade.Text.Trim) Then
                fMaxBarsInTrade = CSng(txtMaxBarsInTrade.Text.Trim)
            End If
        End If

        If VB.Len(txtMinActiveGenes.Text.Trim) > 0 Then
            If VB.IsNumeric(txtMinActiveGenes.Text.Trim) Then
                ' Gene counts are floored by Int before conversion, so 7.8 becomes 7 and -2.5
                ' becomes -3, where CInt alone would round.
                iMinActiveGenes = CInt(Int(CSng(txtMinActiveGenes.Text.Trim)))
            End If
        End If

        If VB.Len(txtMaxActiveGenes.Text.Trim) > 0 Then
            If VB.IsNumeric(txtMaxActiveGenes.Text.Trim) Then
                iMaxActiveGenes = CInt(Int(CSng(txtMaxActiveGenes.Text.Trim)))
            End If
        End If

        If VB.Len(txtDesiredSignals.Text.Trim) > 0 Then
            If VB.IsNumeric(txtDesiredSignals.Text.Trim) Then
                fDesiredSignals = CSng(txtDesiredSignals.Text.Trim)
            End If
        End If

        ' Compares the parsed values with the struct passed in, including thresholds whose Enable
        ' flag is off. Only a real change to a number, the automatic check, the metric or the
        ' desired signals prompts. The prompt is skipped whenever bConfirmSave is False or the
        ' current canned level has numeric value 0.
        If ((tCannedSetting.MinAPR <> fAPR) Or _
            (tCannedSetting.MinPPT <> fProfitPerTrade) Or _
            (tCannedSetting.MinHitRate <> fHitRate) Or _
            (tCannedSetting.MinHits <> lHits) Or _
            (tCannedSetting.MaxDeviation <> fStDev) Or _
            (tCannedSetting.MinSNR <> fSNR) Or _
            (tCannedSetting.MinExcursion <> fExcursion) Or _
            (tCannedSetting.MinWildersRisk <> fWildersRisk) Or _
            (tCannedSetting.MinBarsInTrade <> fMinBarsInTrade) Or _
            (tCannedSetting.MaxBarsInTrade <> fMaxBarsInTrade) Or _
            (tCannedSetting.MinNumActiveGenes <> iMinActiveGenes) Or _
            (tCannedSetting.MaxNumActiveGenes <> iMaxActiveGenes) Or _
            (tCannedSetting.MinUniqueness <> fUniqueness) Or _
            (tCannedSetting.AutomaticAdjustment <> chkAutomaticAdjustment.Checked) Or _
            (tCannedSetting.AutomaticMetric <> lstAutoMetric.SelectedIndex) Or _
            (tCannedSetting.DesiredSignals <> fDesiredSignals)) And _
             bConfirmSave And _
             (mnCannedSetting <> 0) Then

            ' Muted while the modal box is open, so events raised by focus changes during it
            ' cannot re-enter GetFilterValues or the change handlers.
            mbSemaphore = True

            Select Case mnCannedSetting
                Case CBlockGASignals.enuCannedAccuracy.enuLow
                    sMsg = modLocalize.TL("Do you really want to update the low accuracy canned setting?")
                Case CBlockGASignals.enuCannedAccuracy.enuMedium
                    sMsg = modLocalize.TL("Do you really want to update the medium accuracy canned setting?")
                Case CBlockGASignals.enuCannedAccuracy.enuHigh
                    sMsg = modLocalize.TL("Do you really want to update the high accuracy canned setting?")
                Case Else
                    sMsg = modLocalize.TL("Do you really want to update the canned setting?")
            End Select
            eMsgBtn = VB.MsgBox(sMsg, MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Question, modLocalize.TL("Canned setting update confirmation"))

            mbSemaphore = False

            ' No and Cancel both abandon the save and keep the struct as it was.
            ' CannedSettingChanged still goes on to load the newly chosen level, so the unsaved
            ' edits are dropped.
            If eMsgBtn <> MsgBoxResult.Yes Then
                Exit Sub
            End If

        End If

        ' The struct is rebuilt entirely from the screen, including the automatic settings, so no
        ' earlier value survives. The argument order must match the TypeGALookup constructor.
        tCannedSetting = New TypeGALookup(VB.Len(txtAPR.Text.Trim) > 0, fAPR, _
                                       VB.Len(txtProfitPerTrade.Text.Trim) > 0, fProfitPerTrade, _
                                       VB.Len(txtHitRate.Text.Trim) > 0, fHitRate, _
                                       VB.Len(txtHits.Text.Trim) > 0, lHits, _
                                       VB.Len(txtStdDeviation.Text.Trim) > 0, fStDev, _
                                       VB.Len(txtSNR.Text.Trim) > 0, fSNR, _
                                       VB.Len(txtWildersRisk.Text.Trim) > 0, fWildersRisk, _
                                       VB.Len(txtExcursion.Text.Trim) > 0, fExcursion, _
                                       VB.Len(txtMinBarsInTrade.Text.Trim) > 0, fMinBarsInTrade, _
                                       VB.Len(txtMaxBarsInTrade.Text.Trim) > 0, fMaxBarsInTrade, _
                                       VB.Len(txtMinActiveGenes.Text.Trim) > 0, iMinActiveGenes, _
                                       VB.Len(txtMaxActiveGenes.Text.Trim) > 0, iMaxActiveGenes, _
                                       VB.Len(txtUniqueness.Text.Trim) > 0, fUniqueness, _
                                       chkAutomaticAdjustment.Checked, lstAutoMetric.SelectedIndex, fDesiredSignals)

    End Sub
    ''' <summary>
    ''' Maps the checked radio button to a canned level, testing Custom, Low, Medium and High in
    ''' that order. If none is checked, the level becomes Custom.
    ''' </summary>
    Private Sub GetCannedValue()

        Select Case True
            Case optCannedCustom.Checked
                mnCannedSetting = CBlockGASignals.enuCannedAccuracy.enuCustom
            Case optCannedLow.Checked
                mnCannedSetting = CBlockGASignals.enuCannedAccuracy.enuLow
            Case optCannedMedium.Checked
                mnCannedSetting = CBlockGASignals.enuCannedAccuracy.enuMedium
            Case optCannedHigh.Checked
                mnCannedSetting = CBlockGASignals.enuCannedAccuracy.enuHigh
            Case Else
                mnCannedSetting = CBlockGASignals.enuCannedAccuracy.enuCustom
        End Select

    End Sub

    ''' <summary>
    ''' Asks the host, through AdjustFilter, for the threshold of metric nLookup that gives the
    ''' desired signal frequency. A non-zero answer is written into the matching box and the counts
    ''' are refreshed. CSng expects txtDesiredSignals to hold a number; the button and check-box
    ''' paths test it with ValidateDesiredSignals first.
    ''' </summary>
    Private Sub CalibrateFilter(ByVal nLookup As enuGALookupType, ByVal bSilent As Boolean)

        Dim fDesiredSignals As Single, fAdjustedValue As Single

        fDesiredSignals = CSng(txtDesiredSignals.Text.Trim)

        ' fAdjustedValue starts at 0 and is passed ByRef. If no handler is attached, or the
        ' handler leaves it alone, it stays 0 and the screen is unchanged.
        RaiseEvent AdjustFilter(nLookup, fDesiredSignals, bSilent, fAdjustedValue)

        'set the value on screen
        If fAdjustedValue <> 0 Then
            ' Only the box for nLookup changes, and nothing else on screen is written.
            Select Case nLookup
                Case enuGALookupType.enuPPT
                    txtProfitPerTrade.Text = fAdjustedValue.ToString
                Case enuGALookupType.enuHR
                    txtHitRate.Text = fAdjustedValue.ToString
                Case enuGALookupType.enuAPR
                    txtAPR.Text = fAdjustedValue.ToString
                Case enuGALookupType.enuHits
                    txtHits.Text = fAdjustedValue.ToString
                Case enuGALookupType.enuStDev
                    txtStdDeviation.Text = fAdjustedValue.ToString
                Case enuGALookupType.enuUniqueness
                    txtUniqueness.Text = fAdjustedValue.ToString
                Case enuGALookupType.enuSNR
                    txtSNR.Text = fAdjustedValue.ToString
                Case enuGALookupType.enuExcursion
                    txtExcursion.Text = fAdjustedValue.ToString
                Case enuGALookupType.enuWildersRisk
                    txtWildersRisk.Text = fAdjustedValue.ToString
                Case enuGALookupType.enuMinActiveGenes
                    txtMinActiveGenes.Text = fAdjustedValue.ToString
                Case enuGALookupType.enuMaxActiveGenes
                    txtMaxActiveGenes.Text = fAdjustedValue.ToString
                Case enuGALookupType.enuMaxBIT
                    txtMaxBarsInTrade.Text = fAdjustedValue.ToString
                Case enuGALookupType.enuMinBIT
                    txtMinBarsInTrade.Text = fAdjustedValue.ToString
            End Select
            ' The refresh reads the new text back through GetFilterValues, so the counts shown
            ' reflect the adjusted threshold.
            DisplayRuleInfo(mdDate)
        End If

    End Sub

    ''' <summary>
    ''' Accepts only non-empty numeric text greater than 0 and warns otherwise. The OrElse chain
    ''' runs CSng only after IsNumeric has passed, so text like abc reaches the message instead of
    ''' raising a conversion error. For example, 0 and -3 are rejected, while 0.5 is accepted.
    ''' </summary>
    Public Function ValidateDesiredSignals() As Boolean

        If (VB.Len(txtDesiredSignals.Text.Trim) <= 0) OrElse _
            Not (VB.IsNumeric(txtDesiredSignals.Text.Trim)) OrElse _
            CSng(txtDesiredSignals.Text.Trim) <= 0 Then
            VB.MsgBox(modLocalize.TL("Signal Frequency must be a positive numeric value!"), MsgBoxStyle.Exclamation, "GA Signals")
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Checks each non-empty box in screen order and stops at the first failure with a message,
    ''' returning False. Empty boxes pass because they mean the threshold is off. Beyond being
    ''' numeric, only hit rate, hits, uniqueness and desired signals have range checks.
    ''' </summary>
    Public Function ValidateInput() As Boolean

        'Validator group for GAs screen
        Dim nHitRate As Integer, fAverageDD As Single

        ValidateInput = False

        If VB.Len(VB.Trim(txtProfitPerTrade.Text)) > 0 Then
            If Not VB.IsNumeric(VB.Trim(txtProfitPerTrade.Text)) Then
                VB.MsgBox(modLocalize.TL("The minimum profit per trade needs to be a numeric value!"), MsgBoxStyle.Exclamation, "GA Signals")
                Exit Function
            End If
        End If

        If VB.Len(VB.Trim(txtHitRate.Text)) > 0 Then
            If Not VB.IsNumeric(VB.Trim(txtHitRate.Text)) Then
                VB.MsgBox(modLocalize.TL("The minimum hitrate needs to be a numeric value!"), MsgBoxStyle.Exclamation, "GA Signals")
                Exit Function
            Else
                ' The text is rounded by CInt, ties to even, before the 0 to 100 test. So 100.4
                ' and 100.5 both become 100 and pass, while 100.6 becomes 101 and fails.
                nHitRate = CInt(VB.Trim(txtHitRate.Text))
                If nHitRate < 0 Or nHitRate > 100 Then
                    VB.MsgBox(modLocalize.TL("The minimum hitrate needs to be between 0 and 100!"), MsgBoxStyle.Exclamation, "GA Signals")
                    Exit Function
                End If
            End If
        End If


        If VB.Len(VB.Trim(txtAPR.Text)) > 0 Then
            If Not VB.IsNumeric(VB.Trim(txtAPR.Text)) Then
                VB.MsgBox(modLocalize.TL("The minimum APR needs to be a numeric value!"), MsgBoxStyle.Exclamation, "GA Signals")
                Exit Function
            End If
        End If

        If VB.Len(VB.Trim(txtHits.Text)) > 0 Then
            If Not VB.IsNumeric(VB.Trim(txtHits.Text)) Then
                VB.MsgBox(modLocalize.TL("The minimum number of hits needs to be a numeric value!"), MsgBoxStyle.Exclamation, "GA Signals")
                Exit Function
            Else
                ' Hits are rounded by CInt first, so -0.4 and -0.5 become 0 and pass, while -0.6
                ' becomes -1 and is rejected.
                If CInt(VB.Trim(txtHits.Text)) < 0 Then
                    VB.MsgBox(modLocalize.TL("The minimum number of hits cannot be negative!"), MsgBoxStyle.Exclamation, "GA Signals")
                    Exit Function
                End If
            End If
        End If

        If VB.Len(VB.Trim(txtStdDeviation.Text)) > 0 Then
            If Not VB.IsNumeric(VB.Trim(txtStdDeviation.Text)) Then
                VB.MsgBox(modLocalize.TL("The maximum standard deviation needs to be a numeric value!"), MsgBoxStyle.Exclamation, "GA Signals")
                Exit Function
            End If
        End If

        If VB.Len(VB.Trim(txtUniqueness.Text)) > 0 Then
            If Not VB.IsNumeric(VB.Trim(txtUniqueness.Text)) Then
                VB.MsgBox(modLocalize.TL("The minimum uniqueness needs to be a numeric value!"), MsgBoxStyle.Exclamation, "GA Signals")
                Exit Function
            End If
            ' Uniqueness is rounded by CInt before the 0 to 100 range test, the same way the hit
            ' rate is.
            fAverageDD = CInt(VB.Trim(txtUniqueness.Text))
            If fAverageDD < 0 Or fAverageDD > 100 Then
                VB.MsgBox(modLocalize.TL("The minimum uniqueness needs to be between 0 and 100!"), MsgBoxStyle.Exclamation, "GA Signals")
                Exit Function
            End If
        End If

        If VB.Len(VB.Trim(txtSNR.Text)) > 0 Then
            If Not VB.IsNumeric(VB.Trim(txtSNR.Text)) Then
                VB.MsgBox(modLocalize.TL("The minimum signal to noise ratio needs to be a numeric value!"), MsgBoxStyle.Exclamation, "GA Signals")
                Exit Function
            End If
        End If

        If VB.Len(VB.Trim(txtExcursion.Text)) > 0 Then
            If Not VB.IsNumeric(VB.Trim(txtExcursion.Text)) Then
                VB.MsgBox(modLocalize.TL("The minimum profit vs. excursion needs to be a numeric value!"), MsgBoxStyle.Exclamation, "GA Signals")
                Exit Function
            End If
        End If

        If VB.Len(VB.Trim(txtWildersRisk.Text)) > 0 Then
            If Not VB.IsNumeric(VB.Trim(txtWildersRisk.Text)) Then
                VB.MsgBox(modLocalize.TL("The minimum signal vs. Wilders risk needs to be a numeric value!"), MsgBoxStyle.Exclamation, "GA Signals")
                Exit Function
            End If
        End If

        If VB.Len(VB.Trim(txtMinActiveGenes.Text)) > 0 Then
            If Not VB.IsNumeric(VB.Trim(txtMinActiveGenes.Text)) Then
                VB.MsgBox(modLocalize.TL("The minimum number of active genes needs to be a numeric value!"), MsgBoxStyle.Exclamation, "GA Signals")
                Exit Function
            End If
        End If

        If VB.Len(VB.Trim(txtMaxActiveGenes.Text)) > 0 Then
            If Not VB.IsNumeric(VB.Trim(txtMaxActiveGenes.Text)) Then
                VB.MsgBox(modLocalize.TL("The maximum number of active genes needs to be a numeric value!"), MsgBoxStyle.Exclamation, "GA Signals")
                Exit Function
            End If
        End If

        If VB.Len(VB.Trim(txtMinBarsInTrade.Text)) > 0 Then
            If Not VB.IsNumeric(VB.Trim(txtMinBarsInTrade.Text)) Then
                VB.MsgBox(modLocalize.TL("The minimum average numbers of bars in trade needs to be a numeric value!"), MsgBoxStyle.Exclamation, "GA Signals")
                Exit Function
            End If
        End If

        If VB.Len(VB.Trim(txtMaxBarsInTrade.Text)) > 0 Then
            If Not VB.IsNumeric(VB.Trim(txtMaxBarsInTrade.Text)) Then
                VB.MsgBox(modLocalize.TL("The maximum average numbers of bars in trade needs to be a numeric value!"), MsgBoxStyle.Exclamation, "GA Signals")
                Exit Function
            End If
        End If

        ' Desired signals must also be strictly greater than 0, the same rule
        ' ValidateDesiredSignals applies.
        If VB.Len(VB.Trim(txtDesiredSignals.Text)) > 0 Then
            If Not VB.IsNumeric(VB.Trim(txtDesiredSignals.Text)) Then
                VB.MsgBox(modLocalize.TL("The desired signals needs to be a numeric value!"), MsgBoxStyle.Exclamation, "GA Signals")
                Exit Function
            ElseIf CSng(VB.Trim(txtDesiredSignals.Text)) <= 0 Then
                VB.MsgBox(modLocalize.TL("The minimum uniqueness needs to be a positive number!"), MsgBoxStyle.Exclamation, "GA Signals")
                Exit Function
            End If
        End If

        ValidateInput = True

    End Function

    ''' <summary>
    ''' Records dDate, then returns unless genes are present and Initialize has finished. Otherwise
    ''' it runs CheckKBs with the on-screen filter and the disabled-gene lists for that date. It
    ''' writes the long and short rule counts and signals per 1000 bars into lblSignalsPerBar, and
    ''' enables the Update button only when either side has rules.
    ''' </summary>
    Public Sub DisplayRuleInfo(ByVal dDate As Date)

        'used to obtain filter options
        Dim tFilter As TypeGALookup
        Dim bHasRulesLong As Boolean
        Dim iRulesCountLong As Integer, iSignalsCountLong As Integer
        Dim bHasRulesShort As Boolean
        Dim iRulesCountShort As Integer
        Dim iSignalsCountShort As Integer
        Dim iNumberOfBars As Integer
        Dim sInfo As String = ""

        'for disabled genes
        Dim sSysGenesList As String
        Dim sCustomGenesList As String
        Dim iExtraCount As Integer

        ' Stored before the early exit, so a date given before Initialize, or before genes exist,
        ' is still used by later refreshes.
        mdDate = dDate

        If (mcolGenes Is Nothing) OrElse Not mbInitialized Then
            Exit Sub
        End If

        ' Returns nothing if mbSemaphore is set, which is why InitFilter clears the flag before
        ' reaching this method.
        GetFilterValues(tFilter, False)

        ' Builds the system and custom disabled-gene lists for this date; CheckKBs receives them
        ' together with the filter.
        modAIUtils.DisabledGenesStatement(mcolGenes, moGA, dDate, sSysGenesList, sCustomGenesList)

        'run GA against param grid
        moGA.CheckKBs(mcolGenes, tFilter, mdDate, sSysGenesList, sCustomGenesList, iNumberOfBars, bHasRulesLong, iRulesCountLong, iSignalsCountLong, bHasRulesShort, iRulesCountShort, iSignalsCountShort, iExtraCount)


        ' Signals are scaled to a rate per 1000 bars and rounded by CInt. For example, 25 signals
        ' over 5000 bars show 5, and 3 over 2000 bars give 1.5, which shows 2. The signal line is
        ' left out when the bar count is 0, so the division never runs with a zero divisor.
        If bHasRulesLong Or bHasRulesShort Then

            If bHasRulesLong Then
                sInfo = sInfo & modLocalize.TL("Long Signals\nNumber of rules: %1", iRulesCountLong)
                If iNumberOfBars > 0 Then
                    sInfo = sInfo & vbCrLf & modLocalize.TL("Number of signals: %1", CInt((iSignalsCountLong / iNumberOfBars) * 1000))
                End If
            Else
                sInfo = sInfo & modLocalize.TL("No rules for Long Signals.")
            End If

            sInfo = sInfo & vbCrLf & vbCrLf

            If bHasRulesShort Then
                sInfo = sInfo & modLocalize.TL("Short Signals\nNumber of rules: %1", iRulesCountShort)
                If iNumberOfBars > 0 Then
                    sInfo = sInfo & vbCrLf & modLocalize.TL("Number of signals: %1", CInt((iSignalsCountShort / iNumberOfBars) * 1000))
                End If
            Else
                sInfo = sInfo & modLocalize.TL("No rules for Short Signals.")
            End If

        Else
            ' Neither side has rules, and the message reports that case as an untrained GA.
            sInfo = modLocalize.TL("The GA has not been trained yet.")
        End If


        ' The Update button only makes sense when there is something to count, so it follows the
        ' rule flags from this run.
        cmdInfo.Enabled = bHasRulesLong Or bHasRulesShort

        lblSignalsPerBar.Text = sInfo

    End Sub
    ''' <summary>
    ''' Runs when the automatic check box or the metric list changes. Turning automatic adjustment
    ''' on requires valid desired signals. If validation fails, a check-box change is undone, while
    ''' a list change keeps its new selection but skips the refresh. Otherwise InitFilter(True)
    ''' recomputes the locked field and recalibrates.
    ''' </summary>
    Private Sub chkAutomaticAdjustment_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkAutomaticAdjustment.CheckedChanged, lstAutoMetric.SelectedIndexChanged

        Dim sNativeStack As String = String.Empty

        Try

            'This is a separate control, not part of the strategy,
            'so ignore the mdelAddParam delegate which was created for strategies
            If (mdelAddParam IsNot Nothing) Then Exit Sub

            If mbSemaphore Then Exit Sub

            If chkAutomaticAdjustment.Checked Then
                If Not ValidateDesiredSignals() Then
                    ' Undoing the check raises CheckedChanged again. That nested call sees the box
                    ' unchecked, skips validation and runs InitFilter(True), so the screen
                    ' refreshes with automatic adjustment off.
                    If sender Is chkAutomaticAdjustment Then
                        chkAutomaticAdjustment.Checked = Not chkAutomaticAdjustment.Checked
                    End If
                    Exit Sub
                End If
            End If

            InitFilter(True)

        Catch e_Error As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            modOTError.LogError(e_Error, Err.Number, Err.Description, e_Error.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
        End Try

    End Sub
    ''' <summary>
    ''' Handles a switch of canned level. CheckedChanged fires for both the button losing the check
    ''' and the one gaining it, and only the gaining one proceeds. The outgoing level's slot is
    ''' saved first, with confirmation, while mnCannedSetting still names it. Then the new level is
    ''' read, loaded, counted and announced through DisplayStats.
    ''' </summary>
    Private Sub CannedSettingChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optCannedHigh.CheckedChanged, optCannedMedium.CheckedChanged, optCannedLow.CheckedChanged, optCannedCustom.CheckedChanged

        Dim sNativeStack As String = String.Empty
        Dim optChanged As System.Windows.Forms.RadioButton

        Try

            'This is a separate control, not part of the strategy,
            'so ignore the mdelAddParam delegate which was created for strategies
            optChanged = CType(sender, System.Windows.Forms.RadioButton)

            If (mdelAddParam IsNot Nothing) Then Exit Sub

            If mbSemaphore Then Exit Sub

            If optChanged.Checked Then

                ' The array element is passed ByRef. Confirming writes the edits straight into the
                ' old level's slot, and declining leaves that slot as it was.
                GetFilterValues(matCannedSettings(mnCannedSetting), True)

                GetCannedValue()

                InitFilter(False)

                ' InitFilter already ends with DisplayRuleInfo, so the counts are computed a
                ' second time here before DisplayStats is raised.
                DisplayRuleInfo(mdDate)

                RaiseEvent DisplayStats()

            End If

        Catch e_Error As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            modOTError.LogError(e_Error, Err.Number, Err.Description, e_Error.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
        End Try

    End Sub
    ''' <summary>
    ''' All thirteen adjust buttons share this handler. The sender is matched by reference to choose
    ''' the metric, and calibration runs non-silent so the host may report to the user. Nothing is
    ''' calibrated when the desired signals are invalid.
    ''' </summary>
    Private Sub AdjustFilterClicked(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPPT.Click, cmdAPR.Click, cmdHR.Click, cmdHits.Click, cmdStDev.Click, cmdUniqueness.Click, cmdSNR.Click, cmdWildersRisk.Click, cmdExcursion.Click, cmdMinActiveGenes.Click, cmdMaxActiveGenes.Click, cmdMinBIT.Click, cmdMaxBIT.Click

        Dim sNativeStack As String = String.Empty
        Dim oButton As System.Windows.Forms.Button
        Dim nMetric As enuGALookupType

        Try

            oButton = CType(sender, System.Windows.Forms.Button)

            ' Ignored while code is writing to the controls.
            If mbSemaphore Then Exit Sub

            If Not ValidateDesiredSignals() Then
                Exit Sub
            End If

            Select Case True
                Case oButton Is cmdPPT
                    nMetric = enuGALookupType.enuPPT
                Case oButton Is cmdHR
                    nMetric = enuGALookupType.enuHR
                Case oButton Is cmdAPR
                    nMetric = enuGALookupType.enuAPR
                Case oButton Is cmdHits
                    nMetric = enuGALookupType.enuHits
                Case oButton Is cmdStDev
                    nMetric = enuGALookupType.enuStDev
                Case oButton Is cmdUniqueness
                    nMetric = enuGALookupType.enuUniqueness
                Case oButton Is cmdSNR
                    nMetric = enuGALookupType.enuSNR
                Case oButton Is cmdExcursion
                    nMetric = enuGALookupType.enuExcursion
                Case oButton Is cmdWildersRisk
                    nMetric = enuGALookupType.enuWildersRisk
                Case oButton Is cmdMinActiveGenes
                    nMetric = enuGALookupType.enuMinActiveGenes
                Case oButton Is cmdMaxActiveGenes
                    nMetric = enuGALookupType.enuMaxActiveGenes
                Case oButton Is cmdMaxBIT
                    nMetric = enuGALookupType.enuMaxBIT
                Case oButton Is cmdMinBIT
                    nMetric = enuGALookupType.enuMinBIT
            End Select


            CalibrateFilter(nMetric, False)

        Catch e_Error As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            modOTError.LogError(e_Error, Err.Number, Err.Description, e_Error.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
        End Try

    End Sub
    ''' <summary>
    ''' Friend, so the host can call it directly. It runs on the Update button and when any
    ''' threshold box loses focus; in import-genes mode only the button acts and focus changes are
    ''' ignored. A non-null sender raises UpdateCalculations first, while a null sender skips that
    ''' event and only runs UpdateAccuracy.
    ''' </summary>
    Friend Sub cmdInfo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdInfo.Click, txtHits.Leave, txtStdDeviation.Leave, txtAPR.Leave, txtHitRate.Leave, txtProfitPerTrade.Leave, txtSNR.Leave, txtExcursion.Leave, txtWildersRisk.Leave, txtUniqueness.Leave, txtMinActiveGenes.Leave, txtMaxActiveGenes.Leave, txtMinBarsInTrade.Leave, txtMaxBarsInTrade.Leave

        Dim sNativeStack As String = String.Empty

        Try

            If (sender IsNot cmdInfo) AndAlso (mbImportGenes) Then
                Exit Sub
            End If

            If Not (sender Is Nothing) Then
                RaiseEvent UpdateCalculations()
            End If

            UpdateAccuracy()

        Catch e_Error As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            modOTError.LogError(e_Error, Err.Number, Err.Description, e_Error.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
        End Try

    End Sub
    ''' <summary>
    ''' Chooses one of three refreshes. In import-genes mode it totals rules and per-1000-bar
    ''' signals over every strategy GA the host returns. With automatic adjustment on and valid
    ''' desired signals, it reruns InitFilter(True) to recalibrate. Otherwise it calls
    ''' DisplayRuleInfo for the single GA.
    ''' </summary>
    Friend Sub UpdateAccuracy()

        Dim oStrategy As CBlockGASignals, oGAs() As CBlockGASignals
        Dim colGenes As Collection
        Dim tFilter As TypeGALookup
        Dim iRulesCountLong As Integer
        Dim iRulesCountShort As Integer
        Dim iSignalsCountLong As Integer
        Dim iSignalsCountShort As Integer
        Dim iNumberOfBars As Integer
        Dim bHasRulesLong As Boolean
        Dim bHasRulesShort As Boolean
        Dim iNumRulesLong As Integer
        Dim iNumRulesShort As Integer
        Dim iNumSignalsLong As Integer
        Dim iNumSignalsShort As Integer
        Dim iNumOfBars As Integer
        Dim bHasBars As Boolean
        Dim sInfo As String
        Dim iNumberOfGenes As Integer
        Dim listAllGenes As System.Collections.Generic.List(Of OSUtility.TypeInput)
        Dim listRules As System.Collections.Generic.SortedList(Of String, CChromosome())
        Dim listGenes As System.Collections.Generic.SortedList(Of String, Microsoft.VisualBasic.Collection)

        sInfo = ""
        If mbImportGenes Then
            ' The busy cursor covers the whole aggregation and is restored by Done at the end of
            ' this branch.
            EldeLin.modMain.goMouse.Busy()

            RaiseEvent GetGAsFromStrategies(oGAs)

            ' A single filter taken from the screen is applied to every strategy's GA.
            GetFilterValues(tFilter, False)

            If oGAs IsNot Nothing Then

                For Each oStrategy In oGAs

                    ' Strategies without genes are skipped and add nothing to the totals.
                    colGenes = oStrategy.GetGenes()
                    If colGenes Is Nothing Then
                        Continue For
                    End If

                    ' Each strategy is checked against its own GA and gene collection, using the
                    ' date stored by the last DisplayRuleInfo call.
                    oStrategy.GetGAObject().CheckKBs(colGenes, tFilter, mdDate, "", "", iNumOfBars, bHasRulesLong, iRulesCountLong, iSignalsCountLong, bHasRulesShort, iRulesCountShort, iSignalsCountShort, iNumberOfBars)

                    iNumRulesLong = iNumRulesLong + iRulesCountLong
                    iNumRulesShort = iNumRulesShort + iRulesCountShort
                    ' Signals are scaled per strategy before summing, so strategies with different
                    ' bar counts add their rates. For example, 10 long signals over 2000 bars give
                    ' 5 and 6 over 3000 give 2, for a total of 7. Rule counts are summed even when
                    ' a strategy reports no bars, and bHasBars decides whether any signal line is
                    ' shown.
                    If iNumOfBars > 0 Then
                        bHasBars = True
                        iNumSignalsLong = iNumSignalsLong + CInt((iSignalsCountLong / iNumOfBars) * 1000)
                        iNumSignalsShort = iNumSignalsShort + CInt((iSignalsCountShort / iNumOfBars) * 1000)
                    End If

                Next

            End If

            ' Only one side is displayed, chosen by ShowLong; the other side's totals are computed
            ' but not shown.
            If mbShowLong Then
                sInfo = sInfo & modLocalize.TL("Long Signals\nNumber of rules: %1", iNumRulesLong)
                If bHasBars Then
                    sInfo = sInfo & vbCrLf & modLocalize.TL("Number of signals: %1", iNumSignalsLong)
                End If
            Else
                sInfo = sInfo & modLocalize.TL("Short Signals\nNumber of rules: %1", iNumRulesShort)
                If bHasBars Then
                    sInfo = sInfo & vbCrLf & modLocalize.TL("Number of signals: %1", iNumSignalsShort)
                End If
            End If

            sInfo = sInfo & vbCrLf
            ' Gene counting is optional and goes through the host, which must return a non-null
            ' listAllGenes so its count can be read.
            If chkComputeGenes.Checked Then
                RaiseEvent ComputeGenes(mbShowLong, listAllGenes, listRules, listGenes)
                iNumberOfGenes = listAllGenes.Count
                sInfo = sInfo & vbCrLf & modLocalize.TL("Number of genes: %1", iNumberOfGenes)
            End If

            lblSignalsPerBar.Text = sInfo

            EldeLin.modMain.goMouse.Done()

        ElseIf chkAutomaticAdjustment.Checked Then
            ' Recalibration only happens with a valid frequency; if it is invalid, the warning is
            ' shown and the display is left as it was.
            If ValidateDesiredSignals() Then
                InitFilter(True)
            End If
        Else

            DisplayRuleInfo(mdDate)

        End If

    End Sub

#Region "Add To Strategy"

    ''' <summary>
    ''' In add-to-strategy mode, clicking any canned button registers the canned level as a
    ''' long-integer strategy parameter. The level array has three entries, and only index 2 is set,
    ''' to the parameter name.
    ''' </summary>
    Private Sub optCanned_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles optCannedLow.MouseUp, optCannedMedium.MouseUp, optCannedHigh.MouseUp, optCannedCustom.MouseUp

        Dim sNativeStack As String = String.Empty
        Dim sLevel(2) As String

        Try

            ' Outside add-to-strategy mode, clicks only edit the control as usual.
            If mdelAddParam Is Nothing Then Exit Sub

            sLevel(2) = "CannedLevel"
            mdelAddParam(sLevel, enuFieldType.enuFieldTypeLong, True, 0, 4, 1)

        Catch e_Error As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            modOTError.LogError(e_Error, Err.Number, Err.Description, e_Error.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
        End Try

    End Sub
    ''' <summary>
    ''' Registers the profit-per-trade threshold as a single-precision strategy parameter. Like
    ''' every MouseUp handler here, it exits at once outside add-to-strategy mode and fills only
    ''' index 2 of the level array.
    ''' </summary>
    Private Sub txtProfitPerTrade_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtProfitPerTrade.MouseUp

        Dim sNativeStack As String = String.Empty
        Dim sLevel(2) As String

        Try

            If mdelAddParam Is Nothing Then Exit Sub

            sLevel(2) = "FilterPPT"
            mdelAddParam(sLevel, enuFieldType.enuFieldTypeSingle, False, 0, 2, 0.1)

        Catch e_Error As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            modOTError.LogError(e_Error, Err.Number, Err.Description, e_Error.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
        End Try

    End Sub
    ''' <summary>
    ''' Same registration for the hit-rate threshold; its 0 and 100 arguments coincide with the
    ''' range ValidateInput enforces.
    ''' </summary>
    Private Sub txtHitRate_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtHitRate.MouseUp

        Dim sNativeStack As String = String.Empty
        Dim sLevel(2) As String

        Try

            If mdelAddParam Is Nothing Then Exit Sub

            sLevel(2) = "FilterHitRate"
            mdelAddParam(sLevel, enuFieldType.enuFieldTypeSingle, False, 0, 100, 10)

        Catch e_Error As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            modOTError.LogError(e_Error, Err.Number, Err.Description, e_Error.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
        End Try

    End Sub
    ''' <summary>
    ''' Same registration for the APR threshold.
    ''' </summary>
    Private Sub txtAPR_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtAPR.MouseUp

        Dim sNativeStack As String = String.Empty
        Dim sLevel(2) As String

        Try

            If mdelAddParam Is Nothing Then Exit Sub

            sLevel(2) = "FilterAPR"
            mdelAddParam(sLevel, enuFieldType.enuFieldTypeSingle, False, 0, 100, 10)

        Catch e_Error As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            modOTError.LogError(e_Error, Err.Number, Err.Description, e_Error.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
        End Try

    End Sub
    ''' <summary>
    ''' Same registration for the minimum hits threshold, also as single precision.
    ''' </summary>
    Private Sub txtHits_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtHits.MouseUp

        Dim sNativeStack As String = String.Empty
        Dim sLevel(2) As String

        Try

            If mdelAddParam Is Nothing Then Exit Sub

            sLevel(2) = "FilterHits"
            mdelAddParam(sLevel, enuFieldType.enuFieldTypeSingle, False, 0, 100, 10)

        Catch e_Error As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            modOTError.LogError(e_Error, Err.Number, Err.Description, e_Error.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
        End Try

    End Sub
    ''' <summary>
    ''' Same registration for the maximum standard deviation threshold.
    ''' </summary>
    Private Sub txtStdDeviation_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtStdDeviation.MouseUp

        Dim sNativeStack As String = String.Empty
        Dim sLevel(2) As String

        Try

            If mdelAddParam Is Nothing Then Exit Sub

            sLevel(2) = "FilterStDeviation"
            mdelAddParam(sLevel, enuFieldType.enuFieldTypeSingle, False, 0, 100, 10)

        Catch e_Error As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            modOTError.LogError(e_Error, Err.Number, Err.Description, e_Error.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
        End Try

    End Sub
    ''' <summary>
    ''' Same registration for the uniqueness threshold; its 0 and 100 arguments match the range
    ''' ValidateInput checks.
    ''' </summary>
    Private Sub txtUniqueness_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtUniqueness.MouseUp

        Dim sNativeStack As String = String.Empty
        Dim sLevel(2) As String

        Try

            If mdelAddParam Is Nothing Then Exit Sub

            sLevel(2) = "FilterUniqueness"
            mdelAddParam(sLevel, enuFieldType.enuFieldTypeSingle, False, 0, 100, 10)

        Catch e_Error As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            modOTError.LogError(e_Error, Err.Number, Err.Description, e_Error.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
        End Try

    End Sub
    ''' <summary>
    ''' Same registration for the signal-to-noise threshold.
    ''' </summary>
    Private Sub txtSNR_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtSNR.MouseUp

        Dim sNativeStack As String = String.Empty
        Dim sLevel(2) As String

        Try

            If mdelAddParam Is Nothing Then Exit Sub

            sLevel(2) = "FilterSNR"
            mdelAddParam(sLevel, enuFieldType.enuFieldTypeSingle, False, 0, 100, 10)

        Catch e_Error As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            modOTError.LogError(e_Error, Err.Number, Err.Description, e_Error.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
        End Try

    End Sub
    ''' <summary>
    ''' Same registration for the profit-versus-excursion threshold.
    ''' </summary>
    Private Sub txtExcursion_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtExcursion.MouseUp

        Dim sNativeStack As String = String.Empty
        Dim sLevel(2) As String

        Try

            If mdelAddParam Is Nothing Then Exit Sub

            sLevel(2) = "FilterExcursion"
            mdelAddParam(sLevel, enuFieldType.enuFieldTypeSingle, False, 0, 100, 10)

        Catch e_Error As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            modOTError.LogError(e_Error, Err.Number, Err.Description, e_Error.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
        End Try

    End Sub
    ''' <summary>
    ''' Same registration for the signal-versus-Wilders-risk threshold.
    ''' </summary>
    Private Sub txtWildersRisk_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtWildersRisk.MouseUp

        Dim sNativeStack As String = String.Empty
        Dim sLevel(2) As String

        Try

            If mdelAddParam Is Nothing Then Exit Sub

            sLevel(2) = "FilterWildersRisk"
            mdelAddParam(sLevel, enuFieldType.enuFieldTypeSingle, False, 0, 100, 10)

        Catch e_Error As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            modOTError.LogError(e_Error, Err.Number, Err.Description, e_Error.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
        End Try

    End Sub
    ''' <summary>
    ''' Same registration for the minimum active genes, as single precision even though
    ''' GetFilterValues floors the on-screen value to an integer.
    ''' </summary>
    Private Sub txtMinActiveGenes_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtMinActiveGenes.MouseUp

        Dim sNativeStack As String = String.Empty
        Dim sLevel(2) As String

        Try

            If mdelAddParam Is Nothing Then Exit Sub

            sLevel(2) = "FilterMinActiveGenes"
            mdelAddParam(sLevel, enuFieldType.enuFieldTypeSingle, False, 0, 100, 10)

        Catch e_Error As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            modOTError.LogError(e_Error, Err.Number, Err.Description, e_Error.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
        End Try

    End Sub
    ''' <summary>
    ''' Same registration for the maximum active genes.
    ''' </summary>
    Private Sub txtMaxActiveGenes_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtMaxActiveGenes.MouseUp

        Dim sNativeStack As String = String.Empty
        Dim sLevel(2) As String

        Try

            If mdelAddParam Is Nothing Then Exit Sub

            sLevel(2) = "FilterMaxActiveGenes"
            mdelAddParam(sLevel, enuFieldType.enuFieldTypeSingle, False, 0, 100, 10)

        Catch e_Error As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            modOTError.LogError(e_Error, Err.Number, Err.Description, e_Error.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
        End Try

    End Sub
    ''' <summary>
    ''' Same registration for the minimum bars in trade.
    ''' </summary>
    Private Sub txtMinBarsInTrade_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtMinBarsInTrade.MouseUp

        Dim sNativeStack As String = String.Empty
        Dim sLevel(2) As String

        Try

            If mdelAddParam Is Nothing Then Exit Sub

            sLevel(2) = "FilterMinBarsInTrade"
            mdelAddParam(sLevel, enuFieldType.enuFieldTypeSingle, False, 0, 100, 10)

        Catch e_Error As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            modOTError.LogError(e_Error, Err.Number, Err.Description, e_Error.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
        End Try

    End Sub
    ''' <summary>
    ''' Same registration for the maximum bars in trade.
    ''' </summary>
    Private Sub txtMaxBarsInTrade_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtMaxBarsInTrade.MouseUp

        Dim sNativeStack As String = String.Empty
        Dim sLevel(2) As String

        Try

            If mdelAddParam Is Nothing Then Exit Sub

            sLevel(2) = "FilterMaxBarsInTrade"
            mdelAddParam(sLevel, enuFieldType.enuFieldTypeSingle, False, 0, 100, 10)

        Catch e_Error As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            modOTError.LogError(e_Error, Err.Number, Err.Description, e_Error.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
        End Try

    End Sub
    ''' <summary>
    ''' Registers the automatic-adjustment check box as a Boolean parameter; it is the only handler
    ''' here that uses that field type.
    ''' </summary>
    Private Sub chkAutomaticAdjustment_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles chkAutomaticAdjustment.MouseUp

        Dim sNativeStack As String = String.Empty
        Dim sLevel(2) As String

        Try

            If mdelAddParam Is Nothing Then Exit Sub

            sLevel(2) = "FilterAutoAdjust"
            mdelAddParam(sLevel, enuFieldType.enuFieldTypeBoolean, False, -1, 0, 1)

        Catch e_Error As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            modOTError.LogError(e_Error, Err.Number, Err.Description, e_Error.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
        End Try

    End Sub
    ''' <summary>
    ''' Registers the metric list as a long-integer parameter. Its 0 and 12 arguments coincide with
    ''' the index range of the thirteen metrics added in Initialize.
    ''' </summary>
    Private Sub lstAutoMetric_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstAutoMetric.MouseUp

        Dim sNativeStack As String = String.Empty
        Dim sLevel(2) As String

        Try

            If mdelAddParam Is Nothing Then Exit Sub

            sLevel(2) = "FilterMetric"
            mdelAddParam(sLevel, enuFieldType.enuFieldTypeLong, True, 0, 12, 1)

        Catch e_Error As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            modOTError.LogError(e_Error, Err.Number, Err.Description, e_Error.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
        End Try

    End Sub
    ''' <summary>
    ''' Registers the desired signal frequency as a single-precision parameter.
    ''' </summary>
    Private Sub txtDesiredSignals_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtDesiredSignals.MouseUp

        Dim sNativeStack As String = String.Empty
        Dim sLevel(2) As String

        Try

            If mdelAddParam Is Nothing Then Exit Sub

            sLevel(2) = "FilterDesiredSignals"
            mdelAddParam(sLevel, enuFieldType.enuFieldTypeSingle, False, 0, 100, 10)

        Catch e_Error As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            modOTError.LogError(e_Error, Err.Number, Err.Description, e_Error.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
        End Try

    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' Changes UpdateAccuracy's mode and which events cmdInfo_Click acts on. Setting it does not
    ''' refresh the display.
    ''' </summary>
    Public Property ImportGenes() As Boolean
        Get
            ImportGenes = mbImportGenes
        End Get
        Set(ByVal Value As Boolean)
            mbImportGenes = Value
        End Set
    End Property

    ''' <summary>
    ''' Read only by UpdateAccuracy's import-genes branch. Changing it takes effect at the next
    ''' refresh, not immediately.
    ''' </summary>
    Public Property ShowLong() As Boolean
        Get
            ShowLong = mbShowLong
        End Get
        Set(ByVal Value As Boolean)
            mbShowLong = Value
        End Set
    End Property

#End Region

End Class
