' Builds and stores a genetic-algorithm solver's settings, and seeds its starting population of
' random chromosomes. GetObjectData writes the configurable fields into serialization info by
' name. LoadInternalSettings reads tuning values from an ini file in the user application folder,
' and SaveInternalSettings writes back only those that differ from what a fresh instance reads
' from that file. InitializeSettings sets defaults, some derived from the frequency-domain count.
' InitializePopulation then fills matPopulation through CreateRandomChromosome, which randomizes
' genes, prunes each frequency-domain group and retries to meet the active-gene limits.
#Region "Imports"

Imports OSUtility
Imports EldeLin

Imports System.Runtime.Serialization
Imports System.ServiceModel

#End Region

Partial Public Class CGeneticAlgorithm
	Implements System.Runtime.Serialization.ISerializable

#Region "Serialization"

	''' <summary>
	''' The attribute demands serialization-formatter permission from callers. Each key is the
	''' field's own name written with an explicit type, so a reader must ask for the same name and a
	''' compatible type. Only the values added here travel with a serialized instance; the
	''' ini-backed fields handled by LoadInternalSettings are not among them.
	''' </summary>
	<System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityAction.Demand, SerializationFormatter:=True)>
	Protected Sub GetObjectData(ByVal oData As System.Runtime.Serialization.SerializationInfo, ByVal oContext As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData

		oData.AddValue("mnNumGenes", mnNumGenes, GetType(Short))

		' Both grids are two-dimensional Short arrays, stored whole under a single key each.
		oData.AddValue("mafGridLong", mafGridLong, GetType(Short(,)))
		oData.AddValue("mafGridShort", mafGridShort, GetType(Short(,)))

		oData.AddValue("manTypeLong", manTypeLong, GetType(enuGeneType()))
		oData.AddValue("manTypeShort", manTypeShort, GetType(enuGeneType()))

		oData.AddValue("mnDiscretization", mnDiscretization, GetType(Short))
		oData.AddValue("mbManual", mbManual, GetType(Boolean))
		oData.AddValue("mnNoOfRules", mnNoOfRules, GetType(Short))
		oData.AddValue("mnPopulationSize", mnPopulationSize, GetType(Short))
		oData.AddValue("mnIterations", mnIterations, GetType(Integer))
		oData.AddValue("mnReinitialize", mnReinitialize, GetType(Integer))
		oData.AddValue("mbCombineHits", mbCombineHits, GetType(Boolean))
		oData.AddValue("mbCombineUpToExit", mbCombineUpToExit, GetType(Boolean))
		oData.AddValue("mnConsecutiveBars", mnConsecutiveBars, GetType(Integer))
		oData.AddValue("mbFrequencyDomain", mbFrequencyDomain, GetType(Boolean))
		oData.AddValue("mnRunFor", mnRunFor, GetType(enuRunFor))
		oData.AddValue("mbDynamic", mbDynamic, GetType(Boolean))
		oData.AddValue("mnDynamicStep", mnDynamicStep, GetType(Integer))
		oData.AddValue("mbDynamicLockTrainedPeriods", mbDynamicLockTrainedPeriods, GetType(Boolean))
		oData.AddValue("mbDontCare", mbDontCare, GetType(Boolean))
		oData.AddValue("mbDataPeriod", mbDataPeriod, GetType(Boolean))
		oData.AddValue("mnBarsPriorTo", mnBarsPriorTo, GetType(Integer))
		oData.AddValue("mdLastDate", mdLastDate, GetType(DateTime))
		oData.AddValue("mnMutationRate", mnMutationRate, GetType(Short))
		oData.AddValue("mnFitnessType", mnFitnessType, GetType(enuFitnessType))
		oData.AddValue("mbRecencyWeighting", mbRecencyWeighting, GetType(Boolean))
		oData.AddValue("mfWeightingCoefficient", mfWeightingCoefficient, GetType(Single))
		oData.AddValue("mbPenaltyFunction", mbPenaltyFunction, GetType(Boolean))
		oData.AddValue("mfPenaltyMultiplier", mfPenaltyMultiplier, GetType(Single))
		oData.AddValue("mbORFilters", mbORFilters, GetType(Boolean))

		oData.AddValue("mfConstraintMinProfit", mfConstraintMinProfit, GetType(Single))
		oData.AddValue("mfConstraintMinAPR", mfConstraintMinAPR, GetType(Single))
		oData.AddValue("mnConstraintMinHits", mnConstraintMinHits, GetType(Integer))
		oData.AddValue("mnConstraintMaxHits", mnConstraintMaxHits, GetType(Integer))
		oData.AddValue("mfConstraintMinHitRate", mfConstraintMinHitRate, GetType(Single))
		oData.AddValue("mfConstraintMaxExcursion", mfConstraintMaxExcursion, GetType(Single))
		oData.AddValue("mnConstraintMinNumActiveGenes", mnConstraintMinNumActiveGenes, GetType(Integer))
		oData.AddValue("mnConstraintMaxNumActiveGenes", mnConstraintMaxNumActiveGenes, GetType(Integer))
		oData.AddValue("mfConstraintMinHRProfit", mfConstraintMinHRProfit, GetType(Single))
		oData.AddValue("mfConstraintMinUniqueness", mfConstraintMinUniqueness, GetType(Single))
		oData.AddValue("mfConstraintMinEC", mfConstraintMinEC, GetType(Single))

		oData.AddValue("mbConstraintMinProfitEnabled", mbConstraintMinProfitEnabled, GetType(Boolean))
		oData.AddValue("mbConstraintMinAPREnabled", mbConstraintMinAPREnabled, GetType(Boolean))
		oData.AddValue("mbConstraintMinHitsEnabled", mbConstraintMinHitsEnabled, GetType(Boolean))
		oData.AddValue("mbConstraintMaxHitsEnabled", mbConstraintMaxHitsEnabled, GetType(Boolean))
		oData.AddValue("mbConstraintMaxGenesEnabled", mbConstraintMaxGenesEnabled, GetType(Boolean))
		oData.AddValue("mbConstraintMinHitRateEnabled", mbConstraintMinHitRateEnabled, GetType(Boolean))
		oData.AddValue("mbConstraintMaxExcursionEnabled", mbConstraintMaxExcursionEnabled, GetType(Boolean))
		oData.AddValue("mbConstraintMinUniquenessEnabled", mbConstraintMinUniquenessEnabled, GetType(Boolean))
		oData.AddValue("mbConstraintMinECEnabled", mbConstraintMinECEnabled, GetType(Boolean))

		oData.AddValue("mbAutoDisableGenes", mbAutoDisableGenes, GetType(Boolean))
		oData.AddValue("mfAutoDisablePercent", mfAutoDisablePercent, GetType(Single))
		oData.AddValue("mbAutoDisableHighest", mbAutoDisableHighest, GetType(Boolean))
		oData.AddValue("mnAutoDisableMetric", mnAutoDisableMetric, GetType(Integer))
		oData.AddValue("mbShowDisableLong", mbShowDisableLong, GetType(Boolean))

		oData.AddValue("mfFilterProfit", mfFilterProfit, GetType(Single))
		oData.AddValue("mfFilterAPR", mfFilterAPR, GetType(Single))
		oData.AddValue("mnFilterHits", mnFilterHits, GetType(Integer))
		oData.AddValue("mfFilterHitRate", mfFilterHitRate, GetType(Single))
		oData.AddValue("mnFilterMinNumActiveGenes", mnFilterMinNumActiveGenes, GetType(Integer))
		oData.AddValue("mnFilterMaxNumActiveGenes", mnFilterMaxNumActiveGenes, GetType(Integer))
		oData.AddValue("mfFilterMinExcursion", mfFilterMinExcursion, GetType(Single))
		oData.AddValue("mfFilterMinWildersRisk", mfFilterMinWildersRisk, GetType(Single))
		oData.AddValue("mfFilterMinSNR", mfFilterMinSNR, GetType(Single))
		oData.AddValue("mfFilterMinBarsInTrade", mfFilterMinBarsInTrade, GetType(Single))
		oData.AddValue("mfFilterMaxBarsInTrade", mfFilterMaxBarsInTrade, GetType(Single))
		oData.AddValue("mfFilterStdDev", mfFilterStdDev, GetType(Single))
		oData.AddValue("mfFilterMinUniqueness", mfFilterMinUniqueness, GetType(Single))
		oData.AddValue("mfDesiredSignals", mfDesiredSignals, GetType(Single))

		oData.AddValue("mbFilterProfitEnabled", mbFilterProfitEnabled, GetType(Boolean))
		oData.AddValue("mbFilterAPREnabled", mbFilterAPREnabled, GetType(Boolean))
		oData.AddValue("mbFilterHitsEnabled", mbFilterHitsEnabled, GetType(Boolean))
		oData.AddValue("mbFilterHitRateEnabled", mbFilterHitRateEnabled, GetType(Boolean))
		oData.AddValue("mbFilterMinNumActiveGenesEnabled", mbFilterMinNumActiveGenesEnabled, GetType(Boolean))
		oData.AddValue("mbFilterMaxNumActiveGenesEnabled", mbFilterMaxNumActiveGenesEnabled, GetType(Boolean))
		oData.AddValue("mbFilterMinExcursionEnabled", mbFilterMinExcursionEnabled, GetType(Boolean))
		oData.AddValue("mbFilterMinWildersRiskEnabled", mbFilterMinWildersRiskEnabled, GetType(Boolean))
		oData.AddValue("mbFilterMinSNREnabled", mbFilterMinSNREnabled, GetType(Boolean))
		oData.AddValue("mbFilterMinBarsInTradeEnabled", mbFilterMinBarsInTradeEnabled, GetType(Boolean))
		oData.AddValue("mbFilterMaxBarsInTradeEnabled", mbFilterMaxBarsInTradeEnabled, GetType(Boolean))
		oData.AddValue("mbFilterStdDevEnabled", mbFilterStdDevEnabled, GetType(Boolean))
		oData.AddValue("mbFilterMinUniquenessEnabled", mbFilterMinUniquenessEnabled, GetType(Boolean))

		oData.AddValue("mbAutomaticAdjustment", mbAutomaticAdjustment, GetType(Boolean))
		oData.AddValue("mnAutomaticMetric", mnAutomaticMetric, GetType(enuGALookupType))

		oData.AddValue("mbTraining_EnableValidation", mbTraining_EnableValidation, GetType(Boolean))
		' The enum is stored as its underlying Integer rather than as the enum type, so a reader
		' gets an Integer back and must cast it to CGADataSet.EnumDataSetMethod.
		oData.AddValue("mnDataSetValidationMethod", CInt(mnDataSetValidationMethod), GetType(Integer))
		oData.AddValue("mnNumValidationDataSets", mnNumValidationDataSets, GetType(Integer))
		oData.AddValue("mnValidateNumBars", mnValidateNumBars, GetType(Integer))
		oData.AddValue("mnValidationTrainingNumBars", mnValidationTrainingNumBars, GetType(Integer))

		oData.AddValue("mbUploadInputStats", mbUploadInputStats, GetType(Boolean))

		oData.AddValue("mbAutoInputs", mbAutoInputs, GetType(Boolean))
		oData.AddValue("mnAutoInputsMaxInputs", mnAutoInputsMaxInputs, GetType(Integer))
		oData.AddValue("mnAutoInputsNumInputReplacement", mnAutoInputsNumInputReplacement, GetType(Integer))

	End Sub

#End Region

	''' <summary>
	''' Does nothing when the ini file is absent, so every field keeps whatever value it had before.
	''' Missing keys fall back to the defaults passed to each read.
	''' </summary>
	Public Sub LoadInternalSettings()
		Dim sHeader As String = String.Empty
		Try

			Dim sINIPath As String = UserAppPath() & "\ARM6.ini"

			If FileExists(sINIPath) Then
				Try
					' The file holds a whole percentage, and the field holds a fraction: "5"
					' becomes 0.05, and the default "0" becomes 0.
					mfGeneReduction_MinDeltaFitnessPerc = CSng(CIni.LoadStringFromIni(sINIPath, "InputReduction", "MinDeltaFitnessPercent", "0")) / 100
					' Accepts either form of true: whatever LoadStringBooleanFromIni reads, or the
					' raw text trimmed to "1". Or does not short-circuit, so both reads always
					' happen.
					mbGeneReduction_Analyze = CIni.LoadStringBooleanFromIni(sINIPath, "InputReduction", "Analyze", True) Or (CIni.LoadStringFromIni(sINIPath, "InputReduction", "Analyze", "1").Trim = "1")
					mbGeneReduction_Remove = CIni.LoadStringBooleanFromIni(sINIPath, "InputReduction", "Remove", True)
					mbGeneReduction_Log = CIni.LoadStringBooleanFromIni(sINIPath, "InputReduction", "Dump", False) Or (CIni.LoadStringFromIni(sINIPath, "InputReduction", "Dump", "0").Trim = "1")

					mbAutoInputs_Log = CIni.LoadStringBooleanFromIni(sINIPath, "AutoInputs", "DebugAutoInput", False)
					' The percentage is parsed as an integer, then scaled to a fraction: the
					' default "40" gives 0.4.
					mfAutoInputs_ExploratoryPercent = CInt(CIni.LoadStringFromIni(sINIPath, "AutoInputs", "ExploratoryPercent", "40")) / 100.0F
					mbAutoInputs_DeleteByUsedStatistic = CIni.LoadStringBooleanFromIni(sINIPath, "AutoInputs", "DeleteByUsedStatistic", False)
					mnAutoInputs_SaveToTable = CInt(CIni.LoadStringFromIni(sINIPath, "AutoInputs", "SaveToTable", "1"))
					mnAutoInputs_DownloadTable = CInt(CIni.LoadStringFromIni(sINIPath, "AutoInputs", "DownloadTable", "1"))

					' These strings are assigned straight to the fields and rely on implicit
					' conversion to each field's type. Text that cannot convert throws and lands
					' in the inner Catch below.
					mnEvolve_KickSurvivorsNumIterations = CIni.LoadStringFromIni(sINIPath, "Evolve", "KickSurvivorsNumIterations", "100")
					mnEvolve_KickSurvivorsMinRules = CIni.LoadStringFromIni(sINIPath, "Evolve", "KickSurvivorsMinRules", "10")
					mfEvolve_RuleCrossoverPercent = CInt(CIni.LoadStringFromIni(sINIPath, "Evolve", "RuleCrossoverPercent", "10")) / 100.0F
					mbFilterInTrade = CIni.LoadStringBooleanFromIni(sINIPath, "Evolve", "FilterInTrade", False)

					mnTuning_MinRulesFoundToEnableTuning = CIni.LoadStringFromIni(sINIPath, "Tuning", "MinRulesFoundToEnableTuning", "100")
					mnTuning_DeltaRules = CIni.LoadStringFromIni(sINIPath, "Tuning", "DeltaRules", "20")
					mnTuning_DeltaIterations = CIni.LoadStringFromIni(sINIPath, "Tuning", "DeltaIterations", "10")
					mnTuning_PopulationIndex = CIni.LoadStringFromIni(sINIPath, "Tuning", "PopulationIndex", "20")
					mnTuning_RestoreAfterNIterations = CIni.LoadStringFromIni(sINIPath, "Tuning", "RestoreAfterNIterations", "100")
					mnTuningMethod_HitsHR = CInt(CIni.LoadStringFromIni(sINIPath, "Tuning", "TuningMethod", "2"))
					mnTuning_HRMax = CIni.LoadStringFromIni(sINIPath, "Tuning", "MaxHR", "95")
					mnTuning_HRIncrement = CIni.LoadStringFromIni(sINIPath, "Tuning", "IncrementHR", "5")
					' The text "False" or "True" is converted implicitly to the Boolean field.
					mbTuning_BasedOnReset = CIni.LoadStringFromIni(sINIPath, "Tuning", "RatchetRangeBasedOnReset", "False")
				Catch ex As Exception
					' A failure here shows the message and stops reading. Fields read before the
					' bad key keep their new values, and later ones keep their earlier values.
					MsgBox("Exception while loading ARM6.ini. Please check the format: " & ex.ToString)
				End Try
			End If
		Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sHeader)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sHeader, False)
		End Try
	End Sub

	''' <summary>
	''' Writes back only a subset of what LoadInternalSettings reads. Analyze, Remove, SaveToTable,
	''' DownloadTable and the tuning-method and hit-rate keys are never written here.
	''' </summary>
	Public Sub SaveInternalSettings()
		Dim sHeader As String = String.Empty
		Try
			' The comparison instance reads the same file, so a key is written only when this
			' instance's value differs from what the file currently yields. If the file is absent,
			' the comparison is against the new instance's own starting values.
			Dim oDefaultGA As New CGeneticAlgorithm
			oDefaultGA.LoadInternalSettings()

			Dim sINIPath As String = UserAppPath() & "\ARM6.ini"

			' Converts the fraction back to the percentage form the loader divides: 0.05 is
			' written as 5.
			If mfGeneReduction_MinDeltaFitnessPerc <> oDefaultGA.mfGeneReduction_MinDeltaFitnessPerc Then CIni.SaveStringToIni(sINIPath, "InputReduction", "MinDeltaFitnessPercent", (mfGeneReduction_MinDeltaFitnessPerc * 100).ToString)
			If mbGeneReduction_Log <> oDefaultGA.mbGeneReduction_Log Then CIni.SaveStringBooleanToIni(sINIPath, "InputReduction", "Dump", mbGeneReduction_Log)

			If mbAutoInputs_Log <> oDefaultGA.mbAutoInputs_Log Then CIni.SaveStringBooleanToIni(sINIPath, "AutoInputs", "DebugAutoInput", mbAutoInputs_Log)
			' CInt rounds the scaled value to a whole number, so 0.4 is written as 40, matching
			' the integer parse in LoadInternalSettings.
			If mfAutoInputs_ExploratoryPercent <> oDefaultGA.mfAutoInputs_ExploratoryPercent Then CIni.SaveStringToIni(sINIPath, "AutoInputs", "ExploratoryPercent", CInt(mfAutoInputs_ExploratoryPercent * 100).ToString)
			If mbAutoInputs_DeleteByUsedStatistic <> oDefaultGA.mbAutoInputs_DeleteByUsedStatistic Then CIni.SaveStringBooleanToIni(sINIPath, "AutoInputs", "DeleteByUsedStatistic", mbAutoInputs_DeleteByUsedStatistic)

			If mnEvolve_KickSurvivorsNumIterations <> oDefaultGA.mnEvolve_KickSurvivorsNumIterations Then CIni.SaveStringToIni(sINIPath, "Evolve", "KickSurvivorsNumIterations", mnEvolve_KickSurvivorsNumIterations.ToString)
			If mnEvolve_KickSurvivorsMinRules <> oDefaultGA.mnEvolve_KickSurvivorsMinRules Then CIni.SaveStringToIni(sINIPath, "Evolve", "KickSurvivorsMinRules", mnEvolve_KickSurvivorsMinRules.ToString)
			If mfEvolve_RuleCrossoverPercent <> oDefaultGA.mfEvolve_RuleCrossoverPercent Then CIni.SaveStringToIni(sINIPath, "Evolve", "RuleCrossoverPercent", CInt(mfEvolve_RuleCrossoverPercent * 100).ToString)
			If mbFilterInTrade <> oDefaultGA.mbFilterInTrade Then CIni.SaveStringBooleanToIni(sINIPath, "Evolve", "FilterInTrade", mbFilterInTrade)

			If mnTuning_MinRulesFoundToEnableTuning <> oDefaultGA.mnTuning_MinRulesFoundToEnableTuning Then CIni.SaveStringToIni(sINIPath, "Tuning", "MinRulesFoundToEnableTuning", mnTuning_MinRulesFoundToEnableTuning.ToString)
			If mnTuning_DeltaRules <> oDefaultGA.mnTuning_DeltaRules Then CIni.SaveStringToIni(sINIPath, "Tuning", "DeltaRules", mnTuning_DeltaRules.ToString)
			If mnTuning_DeltaIterations <> oDefaultGA.mnTuning_DeltaIterations Then CIni.SaveStringToIni(sINIPath, "Tuning", "DeltaIterations", mnTuning_DeltaIterations.ToString)
			If mnTuning_PopulationIndex <> oDefaultGA.mnTuning_PopulationIndex Then CIni.SaveStringToIni(sINIPath, "Tuning", "PopulationIndex", mnTuning_PopulationIndex.ToString)
			If mnTuning_RestoreAfterNIterations <> oDefaultGA.mnTuning_RestoreAfterNIterations Then CIni.SaveStringToIni(sINIPath, "Tuning", "RestoreAfterNIterations", mnTuning_RestoreAfterNIterations.ToString)
		Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sHeader)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sHeader, False)
		End Try
	End Sub

	''' <summary>
	''' Always sets the core GA, frequency-domain, validation and auto-input defaults. The
	''' constraint and time-period block runs only when bConstraints is True; otherwise those fields
	''' keep their current values.
	''' </summary>
	Public Sub InitializeSettings(ByVal bConstraints As Boolean, ByVal nNumFDs As Integer)
		Dim sHeader As String = String.Empty
		Try
			mnNumGenes = Genes
			mbAutomatic = True
			mbAutomaticConstraintTuning = True
			mnECMaxPositions = 1
			mbDynamic = False
			mnDynamicStep = enuDynamicStepType.enuQuarterly
			mbDynamicLockTrainedPeriods = True
			mbDontCare = True
			mnNoOfRules = 100
			' The division is floating-point, so the result is rounded when stored. Examples:
			' nNumFDs=6 gives 8; 30 gives 7; 54 gives 6; 18 gives 7.5, stored as 8; 150 gives 2,
			' which is raised to the floor of 4; and 0 gives 8.25, stored as 8.
			mnDiscretization = Math.Max(4, 8 - (nNumFDs - 6) / 24)
			mnMutationRate = 20
			mnPopulationSize = 1000
			' mbDontCare was set True just above, so the first branch always runs. Examples:
			' nNumFDs=2 gives a minimum of 2, and 10 gives 3.
			If mbDontCare = True Then mnConstraintMinNumActiveGenes = Math.Min(3, nNumFDs) Else mnConstraintMinNumActiveGenes = 1
			mnConstraintMaxNumActiveGenes = 5
			mbCombineHits = True
			mnConsecutiveBars = 2
			mbCombineUpToExit = True
			mbFrequencyDomain = True

			If bConstraints Then
				mbManual = False
				mnIterations = 1000
				mnReinitialize = 1000
				mbDataPeriod = False
				If Not goProfileIni Is Nothing Then
					' Uses the profile's fixed end date when a profile is loaded, with today as
					' the fallback for a missing key; with no profile at all, today is used.
					mdLastDate = goProfileIni.LoadData("Time Periods", "FixedEndDate", Today)
				Else
					mdLastDate = Today
				End If
				mnBarsPriorTo = 1000
				mnRunFor = enuRunFor.enuBoth
				mbConstraintMinHitRateEnabled = True
				mfConstraintMinHitRate = 50
				mbConstraintMinHitsAsPercentage = False
				mfConstraintMinHRProfit = 0
				mbConstraintMinHitsEnabled = True
				mnConstraintMinHits = 10
				mbConstraintMaxHitsEnabled = False
				mbConstraintMaxGenesEnabled = False
				mbConstraintMaxHitsAsPercentage = False
				mnConstraintMaxHits = 1000
				mbConstraintMinProfitEnabled = True
				mfConstraintMinProfit = 2
				mbConstraintMaxExcursionEnabled = False
				mfConstraintMaxExcursion = 10
				mbConstraintMinUniquenessEnabled = False
				mfConstraintMinUniqueness = 50
				mbConstraintMinECEnabled = False
				mfConstraintMinEC = 0
			End If

			' These validation and auto-input defaults are applied whether or not bConstraints is
			' set.
			mbTraining_EnableValidation = False
			mnDataSetValidationMethod = CGADataSet.EnumDataSetMethod.enuTimeSlices
			mnNumValidationDataSets = 1
			mnValidateNumBars = 20
			mnValidationTrainingNumBars = 20

			mbUploadInputStats = True
			mbAutoInputs = False
			mnAutoInputsMaxInputs = 50
			mnAutoInputsNumInputReplacement = 10
		Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sHeader)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sHeader, False)
		End Try
	End Sub

	''' <summary>
	''' abRequired and anFrequencyDomain must have at least nGenes entries, since
	''' CreateRandomChromosome indexes them per gene. mnPopulationSize and mnNoOfRules must already
	''' be set, by InitializeSettings or deserialization.
	''' </summary>
	Public Sub InitializePopulation(ByVal bResetRules As Boolean, ByVal nGenes As Integer, ByVal bLong As Boolean, ByVal abRequired() As Boolean, ByVal anFrequencyDomain() As Integer, ByVal anFDCount() As Integer, ByVal bAnyFD As Boolean)
		Dim sHeader As String = String.Empty
		Try

			' The array holds the population plus room for the rules: 1000 + 100 gives indexes 0
			' to 1099.
			ReDim matPopulation(mnPopulationSize + mnNoOfRules - 1)
			If bResetRules = True Then
				'Initialize the Good Rules collector.
				Erase matGoodRules
				' ReDim to -1 leaves an empty array rather than Nothing, so code reading
				' matGoodRules sees a length of 0. When bResetRules is False, collected rules and
				' mnRulesFound carry over.
				ReDim matGoodRules(-1)
				mnRulesFound = 0
			End If

			' Seeds Rnd from the system timer, so each call produces a different population;
			' CheckFrequencyDomain draws from Rnd.
			Randomize()
			'info: create () random rules (chromosomes)
			Dim nIndex As Integer

			'info: loop through all chromosomes
			For nIndex = 0 To mnPopulationSize + mnNoOfRules - 1
				matPopulation(nIndex) = CreateRandomChromosome(nGenes, bLong, abRequired, anFrequencyDomain)
			Next
		Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sHeader)
			' This method passes True as the final LogError argument, while the other methods here
			' pass False.
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sHeader, True)
		End Try
	End Sub

	''' <summary>
	''' ReDim without Preserve discards earlier contents, so counts restart at zero and list entries
	''' start at their default. An nNumGenes of 0 yields empty arrays.
	''' </summary>
	Public Sub InitializePreTraining(ByVal nNumGenes As Integer)
		Dim sHeader As String = String.Empty
		Try
			ReDim manGeneUsedCount(nNumGenes - 1)
			ReDim manGeneDeleteCount(nNumGenes - 1)
			ReDim malistGeneDeleteEffect(nNumGenes - 1)
		Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sHeader)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sHeader, False)
		End Try
	End Sub

	''' <summary>
	''' Makes at most 10 attempts. An attempt is rejected if it has no active genes, or, when
	''' mbDontCare is on, fewer than the minimum or (with the max-genes constraint enabled) more
	''' than the maximum active genes. On the tenth attempt the chromosome is returned even if it
	''' still breaks these limits.
	''' </summary>
	Private Function CreateRandomChromosome(ByVal nNumGenes As Integer, ByVal bLong As Boolean, ByVal abRequired() As Boolean, ByVal anFrequencyDomain() As Integer) As CChromosome
		Dim i As Integer
		Dim oChromosome As New CChromosome(bLong)
		'info: for each chromosome create genes to each
		'chromosome as specified by NumGenes
		oChromosome.Genes = New Integer(nNumGenes - 1) {}

		Dim nAttempts As Integer
		Do
			nAttempts += 1

			For i = 0 To nNumGenes - 1
				RandomizeGene(oChromosome, i, bLong, nNumGenes, abRequired(i))
			Next

			' Pruning can switch genes off, so the active-gene checks below must come after it and
			' after Reset.
			CheckFrequencyDomain(oChromosome, nNumGenes, anFrequencyDomain)

			oChromosome.Reset()
			If nAttempts < 10 Then

				' The empty Then branch means the chromosome is rejected and the loop tries again;
				' only the Else branch accepts it.
				If oChromosome.NumActiveGenes = 0 OrElse _
			(mbDontCare AndAlso oChromosome.NumActiveGenes < mnConstraintMinNumActiveGenes) OrElse _
			(mbDontCare AndAlso mbConstraintMaxGenesEnabled AndAlso oChromosome.NumActiveGenes > mnConstraintMaxNumActiveGenes) Then
				Else
					Exit Do
				End If
			Else
				Exit Do
			End If
		Loop

		Return oChromosome
	End Function

	''' <summary>
	''' Applies the frequency-domain pruning to the population entry at nPopulationIndex; that entry
	''' must already exist in matPopulation.
	''' </summary>
	Private Sub CheckFrequencyDomain(ByVal nPopulationIndex As Integer, ByVal nNumGenes As Integer, ByVal anFrequencyDomain() As Integer)
		CheckFrequencyDomain(matPopulation(nPopulationIndex), nNumGenes, anFrequencyDomain)
	End Sub

	''' <summary>
	''' Treats runs of consecutive genes with the same anFrequencyDomain value as a group, so the
	''' groups are assumed to be contiguous. In each group with more than one active gene (not -1),
	''' one is kept at random and the rest are set to -1. For example, values 1,1,2,2,2 form groups
	''' 0-1 and 2-4.
	''' </summary>
	Private Sub CheckFrequencyDomain(ByVal oChromosome As CChromosome, ByVal nNumGenes As Integer, ByVal anFrequencyDomain() As Integer)
		Dim listToggleGeneIndex As New List(Of Integer)
		Dim nRandom As Integer
		Dim bChange As Boolean

		' With frequency-domain mode off, the chromosome is left untouched.
		If Not mbFrequencyDomain Then Exit Sub
		For i As Integer = 0 To nNumGenes - 1
			If oChromosome.Genes(i) <> -1 Then listToggleGeneIndex.Add(i)
			' A group closes where the next gene's domain differs, or at the last gene; the
			' current gene's index is added before this test, so it belongs to the closing group.
			If (i < nNumGenes - 1 AndAlso anFrequencyDomain(i) <> anFrequencyDomain(i + 1)) OrElse _
			i = nNumGenes - 1 Then
				If listToggleGeneIndex.Count > 1 Then
					' Rnd is in [0,1), so the product minus 0.5 lies in [-0.5, Count-0.5); CInt
					' rounds, and the clamp keeps the result in 0..Count-1. With Count=3: Rnd 0.1
					' gives -0.2, so index 0; Rnd 0.5 gives 1.0, so index 1; Rnd 0.99 gives 2.47,
					' so index 2. Each index gets roughly a third of the draws.
					nRandom = Math.Min(listToggleGeneIndex.Count - 1, Math.Max(0, CInt(Rnd() * listToggleGeneIndex.Count - 0.5)))
					For Each nToggleGeneIndex As Integer In listToggleGeneIndex
						' Gene indexes in the list are unique, so exactly one gene survives: the
						' one at position nRandom.
						If nToggleGeneIndex <> listToggleGeneIndex(nRandom) Then
							oChromosome.Genes(nToggleGeneIndex) = -1
							bChange = True
						End If
					Next
				End If
				' Cleared at every boundary, so the next group starts empty, including groups with
				' only one active gene.
				listToggleGeneIndex.Clear()
			End If
		Next

		' Reset runs only when a gene was switched off.
		If bChange Then oChromosome.Reset()
	End Sub

	''' <summary>
	''' Forwards to the overload that takes a chromosome, using the population entry at nChromosome,
	''' so matPopulation must be filled first.
	''' </summary>
	Private Sub RandomizeGene(ByVal nChromosome As Integer, ByVal nGene As Integer, ByVal bLong As Boolean, ByVal nTotGenes As Integer, ByVal bRequired As Boolean)
		RandomizeGene(matPopulation(nChromosome), nGene, bLong, nTotGenes, bRequired)
	End Sub

End Class
