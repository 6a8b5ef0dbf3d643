' Declares the state of a genetic-algorithm rule search: table-name suffixes, run settings, filter
' and constraint thresholds with matching Enabled flags, tuning and auto-input options, long and
' short grids, and the chromosome population. Fields get their values either from their
' initializers or from the protected deserialization constructor, which first calls
' LoadInternalSettings and then reads a fixed list of named entries from a SerializationInfo.
' Because the reads come after that call, a stored value wins over anything LoadInternalSettings
' put in the same field. Fields outside the list keep their initializer or LoadInternalSettings
' value. Since the class is Serializable and implements ISerializable, a stream read by this
' constructor must carry every name it asks for.
Option Explicit On

Imports System.Security.Cryptography
Imports System.Runtime.Serialization
Imports System.Windows.Forms
Imports EldeLin
Imports OSUtility

<Serializable()> Partial Public Class CGeneticAlgorithm
    Implements ISerializable

    ''' <summary>
    ''' Raising an event with no attached handlers does nothing in Visual Basic, so code that raises
    ''' it needs no null check.
    ''' </summary>
    Public Event UpdateStatus As UpdateStatusEventHandler

    ''' <summary>
    ''' A Public Const is compiled into every assembly that references it, so changing this limit
    ''' needs those assemblies rebuilt too.
    ''' </summary>
    Public Const MAX_GENES_PER_TABLE As Integer = 220
    ''' <summary>
    ''' Table-name suffixes, each starting with an underscore. Rules, grid, info, stats and disabled
    ''' genes each come as a matching -L/-S pair. Like the constant above, these strings are baked
    ''' into any referencing assembly.
    ''' </summary>
    Public Const GENES_TABLE As String = "_GAGenes"
    Public Const DATA_TABLE As String = "_Data"
    Public Const SYMBOLS_TABLE As String = "_Symbols"
    Public Const GROUPS_TABLE As String = "_Groups"
    Public Const LONG_RULES_TABLE As String = "_Rules-L"
    Public Const SHORT_RULES_TABLE As String = "_Rules-S"
    Public Const LONG_GRID_TABLE As String = "_Grid-L"
    Public Const SHORT_GRID_TABLE As String = "_Grid-S"
    Public Const LONG_INFO_TABLE As String = "_Info-L"
    Public Const SHORT_INFO_TABLE As String = "_Info-S"
    Public Const LONG_STATS_TABLE As String = "_Stats-L"
    Public Const SHORT_STATS_TABLE As String = "_Stats-S"
    Public Const LONG_DISABLEDGENES_TABLE As String = "_DisabledGenes-L"
    Public Const SHORT_DISABLEDGENES_TABLE As String = "_DisabledGenes-S"
    Public Const SYSTEMPARAMS_TABLE As String = "_SystemParams"

    Private mbManual As Boolean
    ''' <summary>
    ''' Held as Short and restored with GetType(Int16), so the gene count is capped at 32767. Rule
    ''' count, discretization, population size and mutation rate share that range.
    ''' </summary>
    Private mnNumGenes As Short
    Private mlNumRecs As Integer
    Private mnNoOfRules As Short
    Private mnDiscretization As Short
    Private mnPopulationSize As Short
    Private mnIterations As Integer
    Private mnReinitialize As Integer
    Private mbCombineHits As Boolean
    Private mnConsecutiveBars As Integer
    Private mbCombineUpToExit As Boolean
    Private mbFrequencyDomain As Boolean
    Private mnECMaxPositions As Integer
    ''' <summary>
    ''' Filter thresholds. Each has a matching Enabled Boolean further down, and the constructor
    ''' restores the value and the flag as separate entries, so a stored threshold survives whatever
    ''' its flag holds.
    ''' </summary>
    Private mfFilterProfit As Single
    Private mfFilterAPR As Single
    Private mnFilterHits As Integer
    Private mfFilterHitRate As Single
    Private mfFilterStdDev As Single
    Private mnFilterRuleNumber As Integer
    Private mnFilterMinNumActiveGenes As Integer
    Private mnFilterMaxNumActiveGenes As Integer
    Private mfFilterMinExcursion As Single
    Private mfFilterMinWildersRisk As Single
    Private mfFilterMinSNR As Single
    Private mfFilterMinBarsInTrade As Single
    Private mfFilterMaxBarsInTrade As Single
    Private mfFilterMinUniqueness As Single
    Private mfDesiredSignals As Single
    Private mbFilterProfitEnabled As Boolean
    Private mbFilterAPREnabled As Boolean
    Private mbFilterHitsEnabled As Boolean
    Private mbFilterHitRateEnabled As Boolean
    Private mbFilterStdDevEnabled As Boolean
    Private mbFilterRuleNumberEnabled As Boolean
    Private mbFilterMinNumActiveGenesEnabled As Boolean
    Private mbFilterMaxNumActiveGenesEnabled As Boolean
    Private mbFilterMinExcursionEnabled As Boolean
    Private mbFilterMinWildersRiskEnabled As Boolean
    Private mbFilterMinSNREnabled As Boolean
    Private mbFilterMinBarsInTradeEnabled As Boolean
    Private mbFilterMaxBarsInTradeEnabled As Boolean
    Private mbFilterMinUniquenessEnabled As Boolean
    Private mbAutomaticAdjustment As Boolean
    Private mnAutomaticMetric As enuGALookupType
    Private mfAdjustedFilterValue As Single
    Private mfConstraintMinProfit As Single
    Private mfConstraintMinAPR As Single
    ''' <summary>
    ''' Public, unlike most neighbouring constraint fields, so code outside the class can read or
    ''' set the percentage settings directly.
    ''' </summary>
    Public mbConstraintMinHitsAsPercentage As Boolean
    Public mfConstraintMinHitsPercentage As Single
    Private mnConstraintMinHits As Integer
    ''' <summary>
    ''' The Adjusted hit counts are never read from the stream, so after deserialization they are
    ''' zero unless LoadInternalSettings assigns them.
    ''' </summary>
    Private mnConstraintMinHitsAdjusted As Integer
    Public mbConstraintMaxHitsAsPercentage As Boolean
    Public mfConstraintMaxHitsPercentage As Single
    Private mnConstraintMaxHits As Integer
    Private mnConstraintMaxHitsAdjusted As Integer
    Private mfConstraintMinHitRate As Single
    Private mfConstraintMinUniqueness As Single
    Private mfConstraintMaxExcursion As Single
    Private mfConstraintMinRewardRisk As Single
    Private mnConstraintMinNumActiveGenes As Integer
    Private mnConstraintMaxNumActiveGenes As Integer
    Private mfConstraintMinHRProfit As Single
    Private mfConstraintMinEC As Single
    Private mbConstraintMinProfitEnabled As Boolean
    Private mbConstraintMinAPREnabled As Boolean
    Private mbConstraintMaxGenesEnabled As Boolean
    Private mbConstraintMinHitsEnabled As Boolean
    Private mbConstraintMaxHitsEnabled As Boolean
    Private mbConstraintMinUniquenessEnabled As Boolean
    Private mbConstraintMinHitRateEnabled As Boolean
    Private mbConstraintMaxExcursionEnabled As Boolean
    Private mbConstraintMinECEnabled As Boolean
    ''' <summary>
    ''' The Prior and Actual values are Public and are not restored by the deserialization
    ''' constructor. After deserialization they hold zero unless LoadInternalSettings sets them.
    ''' </summary>
    Public mfPriorConstraintMinProfit As Single
    Public mfPriorConstraintMinAPR As Single
    Public mfPriorConstraintMinUniqueness As Single
    Public mfPriorConstraintMinEC As Single
    Public mfPriorConstraintMinHitRate As Single
    Public mnPriorConstraintMinHits As Integer
    Public mfActualConstraintMinHitRate As Single
    Private mbAutoDisableGenes As Boolean
    Private mfAutoDisablePercent As Single
    Private mbAutoDisableHighest As Boolean
    Private mnAutoDisableMetric As Integer
    Private mbShowDisableLong As Boolean
    ''' <summary>
    ''' Two-dimensional grids for the long and short sides, restored whole from the stream. Their
    ''' bounds are whatever was serialized; the constructor does not compare them with mnNumGenes or
    ''' mnDiscretization.
    ''' </summary>
    Private mafGridLong As Single(,)
    Private mafGridShort As Single(,)
    ''' <summary>
    ''' Per-side arrays of enuGeneType, restored as exact array types alongside the grids.
    ''' </summary>
    Private manTypeLong As enuGeneType()
    Private manTypeShort As enuGeneType()
    Private msPath As String
    Private msName As String
    Private mnRunFor As enuRunFor
    Private mbDynamic As Boolean
    Private mnDynamicStep As enuDynamicStepType
    Private mbDynamicLockTrainedPeriods As Boolean
    Private mbAutomaticConstraintTuning As Boolean
    Private mbAutomatic As Boolean
    Private mbDontCare As Boolean
    Private mbDataPeriod As Boolean
    Private mnBarsPriorTo As Integer
    Private mdLastDate As Date
    Private mnMutationRate As Short
    ''' <summary>
    ''' Population and good-rule arrays are not part of the serialized data. A deserialized instance
    ''' starts with both as Nothing and mnRulesFound at zero unless LoadInternalSettings assigns
    ''' them.
    ''' </summary>
    Private matPopulation As CChromosome()
    Private matGoodRules As CChromosome()
    Private mnRulesFound As Integer
    Private mnFitnessType As enuFitnessType
    Private mbRecencyWeighting As Boolean
    Private mfWeightingCoefficient As Single
    Private mbPenaltyFunction As Boolean
    Private mfPenaltyMultiplier As Single
    Private mbRerun As Boolean
    Private mbORFilters As Boolean
    ''' <summary>
    ''' Each list maps a name to an Integer. SortedList keeps keys ordered and throws on Add of a
    ''' duplicate key. Neither list is restored by the constructor.
    ''' </summary>
    Private mlistSymbols As SortedList(Of String, Integer)
    Private mlistGroups As SortedList(Of String, Integer)
    ''' <summary>
    ''' Visual Basic runs field initializers at the start of every constructor body, the
    ''' deserialization one included. So these Public knobs, none of which is read from the stream,
    ''' start from these defaults.
    ''' </summary>
    Public mnEvolve_KickSurvivorsNumIterations As Integer = 100
    Public mnEvolve_KickSurvivorsMinRules As Integer = 10
    Public mfEvolve_RuleCrossoverPercent As Single = 0.1F
    Public mbFilterInTrade As Boolean = False
    Public mbGeneReduction_Analyze As Boolean = True
    Private mbGeneReduction_Remove As Boolean = True
    Public mbGeneReduction_Log As Boolean = False
    Private manGeneUsedCount As Integer()
    Private manGeneDeleteCount As Integer()
    ''' <summary>
    ''' An array of lists: allocating the array leaves every element Nothing, so each List(Of
    ''' CDeleteEffect) has to be created before it is used.
    ''' </summary>
    Private malistGeneDeleteEffect As List(Of CDeleteEffect)()
    Public mfGeneReduction_MinDeltaFitnessPerc As Single = 0.0F
    Public mnTuning_MinRulesFoundToEnableTuning As Integer = 100
    Public mnTuning_DeltaRules As Integer = 20
    Public mnTuning_DeltaIterations As Integer = 10
    Public mnTuning_PopulationIndex As Integer = 20
    Public mnTuning_RestoreAfterNIterations As Integer = 100
    Public mbTuning_TunePPT As Boolean = True
    Public mbTuning_TuneHR As Boolean = True
    Public mbTuning_TuneEC As Boolean = False
    Public mbTuning_TuneAPR As Boolean = False
    Public mbTuning_TuneUniqueness As Boolean = False
    Public mbTuning_TuneHits As Boolean = False
    ''' <summary>
    ''' Private tuning defaults. Like the Public tuning fields above, none is read from the stream,
    ''' so a deserialized object gets these values unless LoadInternalSettings changes them.
    ''' </summary>
    Private mnTuningMethod_HitsHR As enuTuningMode = enuTuningMode.enuHitsHRRatchet
    Private mnTuning_HRMax As Integer = 95
    Private mnTuning_HRIncrement As Integer = 5
    Private mbTuning_BasedOnReset As Boolean = False
    Private mbUploadInputStats As Boolean
    Private mbAutoInputs As Boolean
    Private mnAutoInputsMaxInputs As Integer
    Private mnAutoInputsNumInputReplacement As Integer
    Public mbAutoInputs_Log As Boolean
    Public mfAutoInputs_ExploratoryPercent As Single = 0.4F
    Public mbAutoInputs_DeleteByUsedStatistic As Boolean = False
    ''' <summary>
    ''' Table selections from CGAServer.enuTable, with enuDirty for saving and enuClean for
    ''' downloading by default. Neither is serialized.
    ''' </summary>
    Private mnAutoInputs_SaveToTable As CGAServer.enuTable = CGAServer.enuTable.enuDirty
    Private mnAutoInputs_DownloadTable As CGAServer.enuTable = CGAServer.enuTable.enuClean
    ''' <summary>
    ''' These five validation fields are all read back by the constructor. Their initializers
    ''' (False, enuTimeSlices, 1, 20, 20) only hold until the constructor body overwrites them.
    ''' </summary>
    Public mbTraining_EnableValidation As Boolean = False
    Public mnDataSetValidationMethod As CGADataSet.EnumDataSetMethod = CGADataSet.EnumDataSetMethod.enuTimeSlices
    Public mnNumValidationDataSets As Integer = 1
    Public mnValidateNumBars As Integer = 20
    Public mnValidationTrainingNumBars As Integer = 20

    ''' <summary>
    ''' The runtime calls this constructor to deserialize an ISerializable type; being Protected,
    ''' only this class and derived classes can call it directly. GetValue finds each entry by its
    ''' exact name and throws SerializationException if the name is absent. So every key listed here
    ''' must exist in the stream, and renaming one stops older streams from loading.
    ''' </summary>
    Protected Sub New(ByVal oData As SerializationInfo, ByVal oContext As StreamingContext)
        ' Called first so the GetValue assignments below override anything it sets for the same
        ' fields.
        Call LoadInternalSettings()

        ' GetValue returns an Object converted to the requested type, or throws
        ' InvalidCastException if it can't convert it. The result is assigned without a cast,
        ' relying on Visual Basic's implicit conversion from Object.
        mnNumGenes = oData.GetValue("mnNumGenes", GetType(Int16))
        ' Arrays are not IConvertible, so the stored value must already be an enuGeneType array
        ' for this request to succeed.
        manTypeLong = oData.GetValue("manTypeLong", GetType(enuGeneType()))
        manTypeShort = oData.GetValue("manTypeShort", GetType(enuGeneType()))
        mafGridLong = oData.GetValue("mafGridLong", GetType(Single(,)))
        mafGridShort = oData.GetValue("mafGridShort", GetType(Single(,)))
        mnDiscretization = oData.GetValue("mnDiscretization", GetType(Int16))
        mbManual = oData.GetValue("mbManual", GetType(Boolean))
        mnNoOfRules = oData.GetValue("mnNoOfRules", GetType(Int16))
        mnPopulationSize = oData.GetValue("mnPopulationSize", GetType(Int16))
        mnIterations = oData.GetValue("mnIterations", GetType(Int32))
        mnReinitialize = oData.GetValue("mnReinitialize", GetType(Int32))
        mbCombineHits = oData.GetValue("mbCombineHits", GetType(Boolean))
        mbCombineUpToExit = oData.GetValue("mbCombineUpToExit", GetType(Boolean))
        mnConsecutiveBars = oData.GetValue("mnConsecutiveBars", GetType(Int32))
        mbFrequencyDomain = oData.GetValue("mbFrequencyDomain", GetType(Boolean))
        mnRunFor = oData.GetValue("mnRunFor", GetType(enuRunFor))
        mbDynamic = oData.GetValue("mbDynamic", GetType(Boolean))
        ' Requested as Int32 rather than as enuDynamicStepType and converted into the enum field
        ' on assignment. Any stored integer is accepted, including one that matches no member of
        ' the enum.
        mnDynamicStep = oData.GetValue("mnDynamicStep", GetType(Int32))
        mbDynamicLockTrainedPeriods = oData.GetValue("mbDynamicLockTrainedPeriods", GetType(Boolean))
        mbDontCare = oData.GetValue("mbDontCare", GetType(Boolean))
        mbDataPeriod = oData.GetValue("mbDataPeriod", GetType(Boolean))
        mnBarsPriorTo = oData.GetValue("mnBarsPriorTo", GetType(Int32))
        mdLastDate = oData.GetValue("mdLastDate", GetType(Date))
        mnMutationRate = oData.GetValue("mnMutationRate", GetType(Int16))
        mnFitnessType = oData.GetValue("mnFitnessType", GetType(enuFitnessType))
        mbRecencyWeighting = oData.GetValue("mbRecencyWeighting", GetType(Boolean))
        mfWeightingCoefficient = oData.GetValue("mfWeightingCoefficient", GetType(Single))
        mbPenaltyFunction = oData.GetValue("mbPenaltyFunction", GetType(Boolean))
        mfPenaltyMultiplier = oData.GetValue("mfPenaltyMultiplier", GetType(Single))
        mbORFilters = oData.GetValue("mbORFilters", GetType(Boolean))
        mfConstraintMinProfit = oData.GetValue("mfConstraintMinProfit", GetType(Single))
        mfConstraintMinAPR = oData.GetValue("mfConstraintMinAPR", GetType(Single))
        ' Set to False rather than read, so a percentage mode active when the object was saved is
        ' not restored. Only the absolute count on the next line comes back, and
        ' mfConstraintMinHitsPercentage is not read at all.
        mbConstraintMinHitsAsPercentage = False
        mnConstraintMinHits = oData.GetValue("mnConstraintMinHits", GetType(Int32))
        mfConstraintMinHitRate = oData.GetValue("mfConstraintMinHitRate", GetType(Single))
        mfConstraintMaxExcursion = oData.GetValue("mfConstraintMaxExcursion", GetType(Single))
        mnConstraintMinNumActiveGenes = oData.GetValue("mnConstraintMinNumActiveGenes", GetType(Int32))
        mnConstraintMaxNumActiveGenes = oData.GetValue("mnConstraintMaxNumActiveGenes", GetType(Int32))
        mfConstraintMinHRProfit = oData.GetValue("mfConstraintMinHRProfit", GetType(Single))
        mfConstraintMinUniqueness = oData.GetValue("mfConstraintMinUniqueness", GetType(Single))
        mfConstraintMinEC = oData.GetValue("mfConstraintMinEC", GetType(Single))
        ' The same forced reset for the maximum-hits mode. mfConstraintMaxHitsPercentage is
        ' likewise left unread.
        mbConstraintMaxHitsAsPercentage = False
        mnConstraintMaxHits = oData.GetValue("mnConstraintMaxHits", GetType(Int32))
        mbConstraintMinProfitEnabled = oData.GetValue("mbConstraintMinProfitEnabled", GetType(Boolean))
        mbConstraintMinAPREnabled = oData.GetValue("mbConstraintMinAPREnabled", GetType(Boolean))
        mbConstraintMinHitsEnabled = oData.GetValue("mbConstraintMinHitsEnabled", GetType(Boolean))
        mbConstraintMaxHitsEnabled = oData.GetValue("mbConstraintMaxHitsEnabled", GetType(Boolean))
        mbConstraintMaxGenesEnabled = oData.GetValue("mbConstraintMaxGenesEnabled", GetType(Boolean))
        mbConstraintMinHitRateEnabled = oData.GetValue("mbConstraintMinHitRateEnabled", GetType(Boolean))
        mbConstraintMaxExcursionEnabled = oData.GetValue("mbConstraintMaxExcursionEnabled", GetType(Boolean))
        mbConstraintMinUniquenessEnabled = oData.GetValue("mbConstraintMinUniquenessEnabled", GetType(Boolean))
        mbConstraintMinECEnabled = oData.GetValue("mbConstraintMinECEnabled", GetType(Boolean))
        mbAutoDisableGenes = oData.GetValue("mbAutoDisableGenes", GetType(Boolean))
        mfAutoDisablePercent = oData.GetValue("mfAutoDisablePercent", GetType(Single))
        mbAutoDisableHighest = oData.GetValue("mbAutoDisableHighest", GetType(Boolean))
        ' Restored as a plain Int32, while mnAutomaticMetric below is requested directly as
        ' enuGALookupType.
        mnAutoDisableMetric = oData.GetValue("mnAutoDisableMetric", GetType(Int32))
        mbShowDisableLong = oData.GetValue("mbShowDisableLong", GetType(Boolean))
        ' SerializationInfo looks entries up by name, not by position, so these reads can be
        ' reordered freely. The constructor doesn't need to match the order in which entries were
        ' written.
        mfFilterProfit = oData.GetValue("mfFilterProfit", GetType(Single))
        mfFilterAPR = oData.GetValue("mfFilterAPR", GetType(Single))
        mnFilterHits = oData.GetValue("mnFilterHits", GetType(Int32))
        mfFilterHitRate = oData.GetValue("mfFilterHitRate", GetType(Single))
        mnFilterMinNumActiveGenes = oData.GetValue("mnFilterMinNumActiveGenes", GetType(Int32))
        mnFilterMaxNumActiveGenes = oData.GetValue("mnFilterMaxNumActiveGenes", GetType(Int32))
        mfFilterMinSNR = oData.GetValue("mfFilterMinSNR", GetType(Single))
        mfFilterMinExcursion = oData.GetValue("mfFilterMinExcursion", GetType(Single))
        mfFilterMinWildersRisk = oData.GetValue("mfFilterMinWildersRisk", GetType(Single))
        mfFilterMinBarsInTrade = oData.GetValue("mfFilterMinBarsInTrade", GetType(Single))
        mfFilterMaxBarsInTrade = oData.GetValue("mfFilterMaxBarsInTrade", GetType(Single))
        mfFilterStdDev = oData.GetValue("mfFilterStdDev", GetType(Single))
        mfFilterMinUniqueness = oData.GetValue("mfFilterMinUniqueness", GetType(Single))
        mfDesiredSignals = oData.GetValue("mfDesiredSignals", GetType(Single))
        mbFilterProfitEnabled = oData.GetValue("mbFilterProfitEnabled", GetType(Boolean))
        mbFilterAPREnabled = oData.GetValue("mbFilterAPREnabled", GetType(Boolean))
        mbFilterHitsEnabled = oData.GetValue("mbFilterHitsEnabled", GetType(Boolean))
        mbFilterHitRateEnabled = oData.GetValue("mbFilterHitRateEnabled", GetType(Boolean))
        mbFilterMinNumActiveGenesEnabled = oData.GetValue("mbFilterMinNumActiveGenesEnabled", GetType(Boolean))
        mbFilterMaxNumActiveGenesEnabled = oData.GetValue("mbFilterMaxNumActiveGenesEnabled", GetType(Boolean))
        mbFilterMinSNREnabled = oData.GetValue("mbFilterMinSNREnabled", GetType(Boolean))
        mbFilterMinExcursionEnabled = oData.GetValue("mbFilterMinExcursionEnabled", GetType(Boolean))
        mbFilterMinWildersRiskEnabled = oData.GetValue("mbFilterMinWildersRiskEnabled", GetType(Boolean))
        mbFilterMinBarsInTradeEnabled = oData.GetValue("mbFilterMinBarsInTradeEnabled", GetType(Boolean))
        mbFilterMaxBarsInTradeEnabled = oData.GetValue("mbFilterMaxBarsInTradeEnabled", GetType(Boolean))
        mbFilterStdDevEnabled = oData.GetValue("mbFilterStdDevEnabled", GetType(Boolean))
        mbFilterMinUniquenessEnabled = oData.GetValue("mbFilterMinUniquenessEnabled", GetType(Boolean))
        ' The automatic-adjustment flag and metric are restored, but mfAdjustedFilterValue is not
        ' read, so it starts at zero unless LoadInternalSettings sets it.
        mbAutomaticAdjustment = oData.GetValue("mbAutomaticAdjustment", GetType(Boolean))
        mnAutomaticMetric = oData.GetValue("mnAutomaticMetric", GetType(enuGALookupType))
        mbTraining_EnableValidation = oData.GetValue("mbTraining_EnableValidation", GetType(Boolean))
        ' CInt turns the boxed value into an Integer, which is then assigned into the
        ' EnumDataSetMethod field without checking that it names a defined member.
        mnDataSetValidationMethod = CInt(oData.GetValue("mnDataSetValidationMethod", GetType(Int32)))
        mnNumValidationDataSets = oData.GetValue("mnNumValidationDataSets", GetType(Int32))

        ' The 20-bar initializers are overwritten here, so a stored zero or negative count is
        ' taken as is. Nothing in the constructor checks the range.
        mnValidateNumBars = oData.GetValue("mnValidateNumBars", GetType(Int32))
        mnValidationTrainingNumBars = oData.GetValue("mnValidationTrainingNumBars", GetType(Int32))

        ' Auto-input settings are the last entries read. mbAutoInputs_Log, the exploratory
        ' percent, the delete-by-statistic flag and the two table selections stay at their
        ' initializer or default values unless LoadInternalSettings assigns them.
        mbUploadInputStats = oData.GetValue("mbUploadInputStats", GetType(Boolean))
        mbAutoInputs = oData.GetValue("mbAutoInputs", GetType(Boolean))
        mnAutoInputsMaxInputs = oData.GetValue("mnAutoInputsMaxInputs", GetType(Int32))
        mnAutoInputsNumInputReplacement = oData.GetValue("mnAutoInputsNumInputReplacement", GetType(Int32))

    End Sub


End Class
