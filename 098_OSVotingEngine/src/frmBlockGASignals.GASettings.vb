' Moves genetic-algorithm settings back and forth between a solver object and this form's
' controls. InitGA builds the form's working solver moGA, either with automatic defaults when
' nCount is 0 or by copying every setting from a passed solver. InitSettings then loads moGA into
' the checkboxes, option buttons and text boxes and sets which dependent fields are editable.
' GetValues gathers genes, filters and target options from the child editors, returns moGA itself
' as oGA, and calls GetSettings to parse the controls back into it. Validation and tuning options
' have no controls here, so they pass through form-level fields between load and save.
Imports OSUtility.modErrorHandler
Imports OSUtility
Imports System.Windows.Forms
Imports OSGeneticAlgorithmSolver.CGADataSet


Partial Friend Class frmBlockGASignals
	Inherits EldeLin.frmBase


#Region "Local Variables"

#Region "New Variables"


#End Region

#End Region

#Region "New Local Variables"
#End Region


#Region "New Local Variables For Constraint Tuning"

#End Region

	''' <summary>
	''' Replaces moGA with a new solver. oGA is read only in the Else branch, so it can be Nothing
	''' when nCount is 0.
	''' </summary>
	Private Sub InitGA(ByVal sUniqueID As String, ByVal nCount As Short, ByVal sPath As String, ByVal oGA As OSGeneticAlgorithmSolver.CGeneticAlgorithm)

		moGA = New OSGeneticAlgorithmSolver.CGeneticAlgorithm(sUniqueID, nCount, sPath)

		'general data
		If nCount = 0 Then
			' With a count of 0 only these two flags are set, and every other setting keeps the
			' constructor's default.
			moGA.Automatic = True
			moGA.AutomaticConstraintTuning = True
		Else
			'note ga set all other params in solve ga
			moGA.ORFilters = oGA.ORFilters

			moGA.AutomaticConstraintTuning = oGA.AutomaticConstraintTuning
			moGA.Automatic = oGA.Automatic
			moGA.RunFor = oGA.RunFor

			moGA.Dynamic = oGA.Dynamic
			moGA.DynamicStep = oGA.DynamicStep
			moGA.DynamicLockTrainedPeriods = oGA.DynamicLockTrainedPeriods
			moGA.DataPeriod = oGA.DataPeriod
			moGA.BarsPriorTo = oGA.BarsPriorTo
			moGA.LastDate = oGA.LastDate

			moGA.ConstraintMinProfitEnabled = oGA.ConstraintMinProfitEnabled
			moGA.ConstraintMinProfit = oGA.ConstraintMinProfit

			moGA.ConstraintMinAPREnabled = oGA.ConstraintMinAPREnabled
			moGA.ConstraintMinAPR = oGA.ConstraintMinAPR

			moGA.ConstraintMinHitsEnabled = oGA.ConstraintMinHitsEnabled
			moGA.ConstraintMinHits = oGA.ConstraintMinHits

			' The percentage value and its flag are copied along with the plain count, so
			' InitSettings can choose which form to display.
			moGA.mfConstraintMinHitsPercentage = oGA.mfConstraintMinHitsPercentage
			moGA.mbConstraintMinHitsAsPercentage = oGA.mbConstraintMinHitsAsPercentage


			moGA.ConstraintMaxHitsEnabled = oGA.ConstraintMaxHitsEnabled
			moGA.ConstraintMaxHits = oGA.ConstraintMaxHits

			moGA.mfConstraintMaxHitsPercentage = oGA.mfConstraintMaxHitsPercentage
			moGA.mbConstraintMaxHitsAsPercentage = oGA.mbConstraintMaxHitsAsPercentage

			moGA.ConstraintMinHitRateEnabled = oGA.ConstraintMinHitRateEnabled
			moGA.ConstraintMinHitRate = oGA.ConstraintMinHitRate
			moGA.ConstraintMinHRProfit = oGA.ConstraintMinHRProfit

			moGA.ConstraintMinUniquenessEnabled = oGA.ConstraintMinUniquenessEnabled
			moGA.ConstraintMinUniqueness = oGA.ConstraintMinUniqueness

			moGA.ConstraintMinEC = oGA.ConstraintMinEC
			moGA.ConstraintMinECEnabled = oGA.ConstraintMinECEnabled

			moGA.Manual = oGA.Manual
			moGA.Iterations = oGA.Iterations
			moGA.Reinitialize = oGA.Reinitialize

			moGA.Genes = oGA.Genes
			moGA.Discretization = oGA.Discretization
			moGA.PopulationSize = oGA.PopulationSize
			moGA.NoOfRules = oGA.NoOfRules
			moGA.MutationRate = oGA.MutationRate
			moGA.DontCare = oGA.DontCare
			moGA.ConstraintMinNumActiveGenes = oGA.ConstraintMinNumActiveGenes
			moGA.ConstraintMaxNumActiveGenes = oGA.ConstraintMaxNumActiveGenes
			moGA.ConstraintMaxGenesEnabled = oGA.ConstraintMaxGenesEnabled
			moGA.CombineHits = oGA.CombineHits
			moGA.CombineUpToExit = oGA.CombineUpToExit
			moGA.ConsecutiveBars = oGA.ConsecutiveBars
			moGA.FrequencyDomain = oGA.FrequencyDomain
			moGA.Path = oGA.Path
			moGA.ECMaxPositions = oGA.ECMaxPositions
			moGA.mbTraining_EnableValidation = oGA.mbTraining_EnableValidation		'Use Double DataSet Method true/false
			moGA.mnDataSetValidationMethod = oGA.mnDataSetValidationMethod		'Data set  Method Used For validation runs.
			moGA.mnNumValidationDataSets = oGA.mnNumValidationDataSets	'Number of datasets to use for validation on internal runs
			moGA.mnValidationTrainingNumBars = oGA.mnValidationTrainingNumBars	'Number of bars to use for the training set that examines walkforward on datasets.
			moGA.mnValidateNumBars = oGA.mnValidateNumBars
			moGA.mbTuning_TunePPT = oGA.mbTuning_TunePPT
			moGA.mbTuning_TuneHR = oGA.mbTuning_TuneHR
			moGA.mbTuning_TuneEC = oGA.mbTuning_TuneEC
			moGA.mbTuning_TuneAPR = oGA.mbTuning_TuneAPR
			moGA.mbTuning_TuneUniqueness = oGA.mbTuning_TuneUniqueness
			moGA.mbTuning_TuneHits = oGA.mbTuning_TuneHits
			' Auto-input settings are copied too; InitSettings may still show AutoInputs
			' unchecked, depending on the ini file.
			moGA.AutoInputs = oGA.AutoInputs
			moGA.UploadInputStatsEnabled = oGA.UploadInputStatsEnabled
			moGA.AutoInputsMaxInputs = oGA.AutoInputsMaxInputs
			moGA.AutoInputsNumInputReplacement = oGA.AutoInputsNumInputReplacement
		End If
	End Sub
	''' <summary>
	''' Requires InitGA to have set moGA first. When bOnlyGASettings is True, the filter, run,
	''' data-period, constraint and iteration controls are skipped. The core GA parameters,
	''' validation and tuning fields, and auto-input controls are still refreshed.
	''' </summary>
	Private Sub InitSettings(ByVal bOnlyGASettings As Boolean)


		chkAutomatic.Checked = moGA.Automatic
		If bOnlyGASettings = False Then
			optFilterAll.Checked = Not (moGA.ORFilters)
			optFilterAny.Checked = moGA.ORFilters
			' RunFor 0, 1 and 2 select both, longs and shorts. Any other value leaves the current
			' selection, and GetSettings then saves whichever option is checked.
			Select Case moGA.RunFor
				Case 0 : optBoth.Select()
				Case 1 : optLongs.Select()
				Case 2 : optShorts.Select()
				Case Else
			End Select
			optStatic.Checked = Not (moGA.Dynamic)
			optDynamic.Checked = moGA.Dynamic
			' DynamicStep is used directly as a list index, so it must be -1 or within
			' lstDynamicStep's item count, or SelectedIndex throws.
			lstDynamicStep.SelectedIndex = moGA.DynamicStep
			chkDynamicLockTrainedPeriods.Checked = moGA.DynamicLockTrainedPeriods

			' DataPeriod False means backtest mode and True means custom-date mode.
			optBacktest.Checked = Not (moGA.DataPeriod)
			optCustomDate.Checked = moGA.DataPeriod
			txtBarsPriorTo.Text = CStr(moGA.BarsPriorTo)
			' mbWindows10 chooses which of two date controls is used; GetSettings reads back from
			' the same one.
			If mbWindows10 Then
				txtLastDate.Text = CStr(moGA.LastDate)
			Else
				tpLastDate.Text = CStr(moGA.LastDate)
			End If

			chkAutomaticTuning.Checked = moGA.AutomaticConstraintTuning
			chkProfit.Checked = moGA.ConstraintMinProfitEnabled
			txtProfit.Text = CStr(moGA.ConstraintMinProfit)

			chkAPR.Checked = moGA.ConstraintMinAPREnabled
			txtAPR.Text = CStr(moGA.ConstraintMinAPR)

			chkMinHits.Checked = moGA.ConstraintMinHitsEnabled


			' Percentage mode shows the stored fraction as a percent, e.g. 0.125 appears as
			' "12.5%". GetSettings sees the "%" and divides by 100 to get 0.125 back.
			If moGA.mbConstraintMinHitsAsPercentage = True Then
				txtMinHits.Text = Format(moGA.mfConstraintMinHitsPercentage, "0.###%")
			Else
				txtMinHits.Text = CStr(moGA.ConstraintMinHits)
			End If

			chkMaxHits.Checked = moGA.ConstraintMaxHitsEnabled


			If moGA.mbConstraintMaxHitsAsPercentage = True Then
				txtMaxHits.Text = Format(moGA.mfConstraintMaxHitsPercentage, "0.###%")
			Else
				txtMaxHits.Text = CStr(moGA.ConstraintMaxHits)
			End If

			chkUniqueness.Checked = moGA.ConstraintMinUniquenessEnabled
			txtUniqueness.Text = CStr(moGA.ConstraintMinUniqueness)

			chkHitRate.Checked = moGA.ConstraintMinHitRateEnabled
			txtHitRate.Text = CStr(moGA.ConstraintMinHitRate)
			txtMinProfit.Text = CStr(moGA.ConstraintMinHRProfit)

			chkMinEC.Checked = moGA.ConstraintMinECEnabled
			txtMinEC.Text = CStr(moGA.ConstraintMinEC)

			chkMaxGenesEnabled.Checked = moGA.ConstraintMaxGenesEnabled

			optManual.Checked = moGA.Manual
			optMaxIter.Checked = Not (moGA.Manual)
			txtIterations.Text = CStr(moGA.Iterations)

			txtReInitialize.Text = CStr(moGA.Reinitialize)

			' Enabled states are set only when mdelAddParam is Nothing; otherwise the controls
			' keep whatever state they already have.
			If mdelAddParam Is Nothing Then

				' The bars and date inputs are editable only in custom-date mode.
				txtBarsPriorTo.Enabled = moGA.DataPeriod
				If mbWindows10 Then
					txtLastDate.Enabled = moGA.DataPeriod
				Else
					tpLastDate.Enabled = moGA.DataPeriod
				End If
				txtProfit.Enabled = chkProfit.Checked
				txtAPR.Enabled = chkAPR.Checked

				txtMinHits.Enabled = chkMinHits.Checked
				txtMaxHits.Enabled = chkMaxHits.Checked

				txtMaxGenes.Enabled = chkMaxGenesEnabled.Checked

				txtUniqueness.Enabled = chkUniqueness.Checked

				txtHitRate.Enabled = chkHitRate.Checked
				' Both hit-rate boxes follow one checkbox, matching GetSettings, which reads both
				' only when that box is checked.
				txtMinProfit.Enabled = chkHitRate.Checked

				txtIterations.Enabled = Not (optManual.Checked)
			End If
		End If

		txtPopSize.Text = CStr(moGA.PopulationSize)

		txtNumRules.Text = CStr(moGA.NoOfRules)
		txtDiscretization.Text = CStr(moGA.Discretization)
		txtMutation.Text = CStr(moGA.MutationRate)
		chkDontCare.Checked = moGA.DontCare


		' The displayed minimum is at least 1, so a stored 0 shows as 1 and is saved back as 1 by
		' GetSettings.
		txtMinGenes.Text = CStr(Math.Max(moGA.ConstraintMinNumActiveGenes, 1))
		txtMaxGenes.Text = CStr(moGA.ConstraintMaxNumActiveGenes)


		chkCombineHits.Checked = moGA.CombineHits
		txtConsecutiveBars.Text = CStr(moGA.ConsecutiveBars)
		optCombineBars.Checked = Not moGA.CombineUpToExit
		optCombineExit.Checked = moGA.CombineUpToExit
		chkFrequencyDomain.Checked = moGA.FrequencyDomain

		If mdelAddParam Is Nothing Then

			' When Automatic is checked, the core GA parameters are read-only.
			txtPopSize.Enabled = Not (chkAutomatic.Checked)

			txtNumRules.Enabled = Not (chkAutomatic.Checked)
			txtDiscretization.Enabled = Not (chkAutomatic.Checked)
			txtMutation.Enabled = Not (chkAutomatic.Checked)
			chkDontCare.Enabled = Not (chkAutomatic.Checked)

		End If

		chkInternalValidation.Checked = moGA.mbTraining_EnableValidation		'Use Double DataSet Method true/false
		' These values live in form fields rather than controls, and GetSettings copies them back
		' into the solver as they stand.
		mnDataSetValidationMethod = moGA.mnDataSetValidationMethod		'Data set  Method Used For validation runs.
		mnNumValidationDataSets = moGA.mnNumValidationDataSets	'Number of datasets to use for validation on internal runs
		mnValidateNumBars = moGA.mnValidateNumBars
		mnValidationTrainNumBars = moGA.mnValidationTrainingNumBars	'Number of bars to use for the training set that examines walkforward on datasets.

		mbTuning_TunePPT = moGA.mbTuning_TunePPT
		mbTuning_TuneHR = moGA.mbTuning_TuneHR
		mbTuning_TuneEC = moGA.mbTuning_TuneEC
		mbTuning_TuneAPR = moGA.mbTuning_TuneAPR
		mbTuning_TuneUniqueness = moGA.mbTuning_TuneUniqueness
		mbTuning_TuneHits = moGA.mbTuning_TuneHits

		' The auto-input UI turns on only if ARM6.ini exists under UserAppPath and its
		' AutoInputs/EnableAutoInputUI entry reads true. A missing file leaves it False.
		Dim sAIDefaultPath As String = UserAppPath & "\ARM6.ini"
		Dim bAutoInputUIEnabled As Boolean
		If FileExists(sAIDefaultPath) = True Then
			bAutoInputUIEnabled = OSUtility.CIni.LoadStringBooleanFromIni(sAIDefaultPath, "AutoInputs", "EnableAutoInputUI", False)
		End If

		chkUploadInputStats.Checked = moGA.UploadInputStatsEnabled
		' With the UI disabled the box stays unchecked and its panel is hidden. GetSettings then
		' saves AutoInputs as False even if moGA had it True.
		chkAutoInputs.Checked = (bAutoInputUIEnabled = True AndAlso moGA.AutoInputs = True)
		txtNumMaxInputs.Text = moGA.AutoInputsMaxInputs.ToString
		txtNumInputReplacement.Text = moGA.AutoInputsNumInputReplacement.ToString
		pnlAutoReplaceInputs.Visible = bAutoInputUIEnabled


	End Sub

	''' <summary>
	''' Child editors fill the ByRef arguments. oGA gets a reference to moGA, not a copy, so later
	''' changes to either affect both.
	''' </summary>
	Public Sub GetValues(ByRef colGenes As Collection, ByRef colFilters As Collection, ByRef oStopNBar As EldeLin.CStopBase, ByRef oStopNPP As EldeLin.CStopBase, ByRef oGA As OSGeneticAlgorithmSolver.CGeneticAlgorithm _
	, ByRef sVBATargetLong As String, ByRef sVBATargetShort As String)

		ctlAIEditor1.GetValues(colGenes)
		ctlAIDataFilters1.GetValues(colFilters)
		Dim enuRatedBy As Integer
		Dim bRecencyWeighting As Boolean
		Dim fWeightingCoefficient As Single
		Dim bPenaltyFunction As Boolean
		Dim fDrawdownCoefficient As Single
		Dim fEC As Single
		Dim nECMaxPositions As Integer
		ctlAITarget1.GetValues(oStopNBar, oStopNPP, enuRatedBy, fEC, sVBATargetLong, sVBATargetShort, nECMaxPositions, bRecencyWeighting, fWeightingCoefficient, bPenaltyFunction, fDrawdownCoefficient)

		oGA = moGA
		' The integer rating chosen in the target editor is cast to the solver's fitness enum.
		oGA.FitnessType = CType(enuRatedBy, OSGeneticAlgorithmSolver.CGeneticAlgorithm.enuFitnessType)
		oGA.ECMaxPositions = nECMaxPositions

		oGA.RecencyWeighting = bRecencyWeighting
		oGA.WeightingCoefficient = fWeightingCoefficient

		oGA.PenaltyFunction = bPenaltyFunction
		oGA.PenaltyMultiplier = fDrawdownCoefficient

		' ReRun is set only here, not in GetSettings.
		oGA.ReRun = chkRerun.Checked

		GetSettings(oGA)

	End Sub

	''' <summary>
	''' Parses the controls into oGA. Only BarsPriorTo, LastDate and Iterations are checked first
	''' with IsNumeric or IsDate, and invalid text there keeps the old value. The other numeric
	''' boxes go straight through CSng, CInt or CShort, which throw InvalidCastException on
	''' non-numeric text.
	''' </summary>
	Private Sub GetSettings(ByVal oGA As OSGeneticAlgorithmSolver.CGeneticAlgorithm)

		oGA.AutomaticConstraintTuning = chkAutomaticTuning.Checked


		oGA.Automatic = chkAutomatic.Checked
		' Select Case True takes the first checked option; if none is checked, RunFor falls back
		' to 0.
		Select Case True
			Case optBoth.Checked : oGA.RunFor = 0
			Case optLongs.Checked : oGA.RunFor = 1
			Case optShorts.Checked : oGA.RunFor = 2
			Case Else : oGA.RunFor = 0
		End Select
		oGA.Dynamic = optDynamic.Checked
		oGA.DynamicStep = lstDynamicStep.SelectedIndex
		oGA.DynamicLockTrainedPeriods = chkDynamicLockTrainedPeriods.Checked
		' Reading optCustomDate mirrors InitSettings, where DataPeriod True checks that option.
		oGA.DataPeriod = optCustomDate.Checked
		If IsNumeric(txtBarsPriorTo.Text) = True Then
			oGA.BarsPriorTo = CInt(txtBarsPriorTo.Text)
		End If

		If mbWindows10 Then
			If IsDate(txtLastDate.Text) Then oGA.LastDate = CDate(txtLastDate.Text)
		Else
			If IsDate(tpLastDate.Text) Then oGA.LastDate = CDate(tpLastDate.Text)
		End If

		oGA.AutomaticConstraintTuning = chkAutomaticTuning.Checked

		oGA.ConstraintMinProfitEnabled = chkProfit.Checked
		' Constraint values are parsed only while their checkbox is on, so a disabled box may hold
		' any text without error.
		If oGA.ConstraintMinProfitEnabled Then
			oGA.ConstraintMinProfit = CSng(txtProfit.Text)
		End If

		oGA.ConstraintMinAPREnabled = chkAPR.Checked
		If oGA.ConstraintMinAPREnabled Then
			oGA.ConstraintMinAPR = CSng(txtAPR.Text)
		End If

		oGA.ConstraintMinHitsEnabled = chkMinHits.Checked
		If oGA.ConstraintMinHitsEnabled Then

			' A "%" switches to percentage mode: "12.5 %" becomes "12.5", then 0.125, with the
			' flag True. Plain "40" sets ConstraintMinHits to 40 with the flag False, and the
			' unused stored value is left as it was.
			If txtMinHits.Text.Contains("%") Then
				oGA.mbConstraintMinHitsAsPercentage = True
				oGA.mfConstraintMinHitsPercentage = CSng(txtMinHits.Text.Replace("%", "").Trim) / 100.0F
			Else
				oGA.mbConstraintMinHitsAsPercentage = False
				oGA.ConstraintMinHits = CInt(txtMinHits.Text)
			End If

		End If

		oGA.ConstraintMaxHitsEnabled = chkMaxHits.Checked
		If oGA.ConstraintMaxHitsEnabled Then

			If txtMaxHits.Text.Contains("%") Then
				oGA.mbConstraintMaxHitsAsPercentage = True
				oGA.mfConstraintMaxHitsPercentage = CSng(txtMaxHits.Text.Replace("%", "").Trim) / 100.0F
			Else
				oGA.mbConstraintMaxHitsAsPercentage = False
				oGA.ConstraintMaxHits = CInt(txtMaxHits.Text)
			End If

		End If

		oGA.ConstraintMinUniquenessEnabled = chkUniqueness.Checked
		If oGA.ConstraintMinUniquenessEnabled Then oGA.ConstraintMinUniqueness = CSng(txtUniqueness.Text)

		oGA.ConstraintMinHitRateEnabled = chkHitRate.Checked
		If oGA.ConstraintMinHitRateEnabled Then
			oGA.ConstraintMinHitRate = CSng(txtHitRate.Text)
			oGA.ConstraintMinHRProfit = CSng(txtMinProfit.Text)
		End If

		oGA.ConstraintMinECEnabled = chkMinEC.Checked
		If oGA.ConstraintMinECEnabled Then oGA.ConstraintMinEC = CSng(txtMinEC.Text)

		oGA.Manual = optManual.Checked
		If IsNumeric(txtIterations.Text) = True Then
			oGA.Iterations = CInt(txtIterations.Text)
		End If

		' Reinitialize and the CShort fields below have no guard. CShort also throws
		' OverflowException above 32767.
		oGA.Reinitialize = CInt(txtReInitialize.Text)

		oGA.PopulationSize = CShort(txtPopSize.Text)

		oGA.NoOfRules = CShort(txtNumRules.Text)
		oGA.Discretization = CShort(txtDiscretization.Text)
		oGA.MutationRate = CShort(txtMutation.Text)
		oGA.DontCare = chkDontCare.Checked

		' Min and max active genes are always parsed, even when the max-genes checkbox is off.
		oGA.ConstraintMinNumActiveGenes = CShort(txtMinGenes.Text)
		oGA.ConstraintMaxNumActiveGenes = CShort(txtMaxGenes.Text)
		oGA.ConstraintMaxGenesEnabled = chkMaxGenesEnabled.Checked


		oGA.CombineHits = chkCombineHits.Checked
		oGA.ConsecutiveBars = CInt(txtConsecutiveBars.Text)
		oGA.CombineUpToExit = optCombineExit.Checked
		oGA.FrequencyDomain = chkFrequencyDomain.Checked

		' Writes back the validation and tuning fields loaded by InitSettings.
		oGA.mbTraining_EnableValidation = chkInternalValidation.Checked
		oGA.mnDataSetValidationMethod = mnDataSetValidationMethod
		oGA.mnNumValidationDataSets = mnNumValidationDataSets
		oGA.mnValidateNumBars = mnValidateNumBars
		oGA.mnValidationTrainingNumBars = mnValidationTrainNumBars

		oGA.mbTuning_TunePPT = mbTuning_TunePPT
		oGA.mbTuning_TuneHR = mbTuning_TuneHR
		oGA.mbTuning_TuneEC = mbTuning_TuneEC
		oGA.mbTuning_TuneAPR = mbTuning_TuneAPR
		oGA.mbTuning_TuneUniqueness = mbTuning_TuneUniqueness
		oGA.mbTuning_TuneHits = mbTuning_TuneHits

		' ORFilters is True when the "any" option is chosen, matching InitSettings.
		oGA.ORFilters = optFilterAny.Checked

		oGA.UploadInputStatsEnabled = chkUploadInputStats.Checked
		oGA.AutoInputs = chkAutoInputs.Checked
		' Both auto-input counts are parsed even when AutoInputs is unchecked or its panel is
		' hidden.
		oGA.AutoInputsMaxInputs = CInt(txtNumMaxInputs.Text)
		oGA.AutoInputsNumInputReplacement = CInt(txtNumInputReplacement.Text)


	End Sub


End Class
