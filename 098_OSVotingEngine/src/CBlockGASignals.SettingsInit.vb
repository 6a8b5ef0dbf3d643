' Turns a block's gene list into generated input scripts and compiles them, reports the block to
' the script notification system, and loads its genetic algorithm settings from an ini object.
' ApplySettings is the entry point for loading: it sets up stops and the gene and filter input
' collections, and loads the symbol filter. When bInitIni is true it also calls InitGA and then
' InitMiscSettings. InitGA reads four canned filter sets through LoadFilter and copies the
' selected one into the algorithm with SetFilterValues. SaveFilter writes those sets back under
' the same key names. InitMiscSettings runs after InitGA and rereads several of the same keys, so
' where the two pass different defaults, the InitMiscSettings default is the one that sticks.
Option Strict Off
Option Explicit On

Imports EldeLin.modPublic
Imports EldeLin.modOTError
Imports EldeLin
Imports OSUtility.modAITypes
Imports OSUtility.modUtilityMain
Imports OSUtility
Imports OSConsensusMatrixSolver
Imports OSVBA
Imports OSGeneticAlgorithmSolver

Partial Public Class CBlockGASignals
    Inherits CStrategyBlockBase
    Implements System.Runtime.Serialization.ISerializable, IDisposable

    'these are the timeframes for the non-triggering data

    'true is the timeframe's value will static tracked with the triggering data (timeframe is dynamic with the ChartFrame's tf)
    'false if it is independant [e.g. triggering data is @Bars of daily, the long data filter could be 10 min (dynamic so false)]

    Private Shared Sub CompileNewInputs(sStrategy As String, sUniqueID As String, colInputs As SortedList(Of String, CInputTracking))

        ' The module name is built once and used for saving the scripts and for deleting them, so
        ' both calls work on the same script name prefix.
        Dim sModuleName As String
        ' One set is shared by SaveInputScripts and DeleteScriptsOfThisBlock, which links what is
        ' saved to which of this block's scripts are deleted; it compares names without regard to
        ' case.
        Dim hshSigSet As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

        ' The table only carries the genes into SaveInputScripts, and the Using block disposes it
        ' once the scripts have been saved, pruned and compiled.
        Using dtGAGenes As DataTable = New DataTable
            'build datatable for saving
            dtGAGenes.Columns.Add("Measurement", GetType(String))
            ' Each row pairs an input's text with its type code; rows are added in the
            ' SortedList's key order, not in insertion order.
            dtGAGenes.Columns.Add("Type", GetType(Integer))
            For Each oInputTracking As CInputTracking In colInputs.Values
                ' An empty colInputs still reaches the save, delete and compile steps, with an
                ' empty table.
                dtGAGenes.Rows.Add(oInputTracking.msInput, oInputTracking.mnInputType)
            Next

            'for extra/removed gene scripts just SaveInputScripts again:
            'save scripts
            sModuleName = OSVBA.CIDE.ScriptNameFix(sStrategy & "_" & sUniqueID & "_")
            ' The script prefix is strategy_uniqueID_ passed through ScriptNameFix, and gene
            ' scripts take that prefix plus "Gene". Compilation runs last, after the save and
            ' delete steps have updated the script set.
            modAIUtils.SaveInputScripts(dtGAGenes, Nothing, Nothing, sModuleName, sModuleName & "Gene", sStrategy, enuAIType.eGeneticAlgorithm, True, False, hshSigSet)
            'delete nonexistent scripts (deleted genes)
            CStrategyManager.DeleteScriptsOfThisBlock(sStrategy, sModuleName, hshSigSet)

            'compile scripts
            modAIUtils.CompileInputScripts(sStrategy, True)
        End Using

    End Sub

#Region "Script Notification"
    ' if true then script will be notified and VBAScriptChanged event called
    Public Overrides ReadOnly Property VBAScriptNotifyName() As String
        Get
            ' Every property here logs an exception that passes the native exception filter
            ' instead of rethrowing it.
            Const METHOD_NAME As String = "VBAScriptNotifyName"
            Dim sError As String = String.Empty
            Try

                ' The notify name is the block's own Name. If Name throws and the error is logged,
                ' the property returns Nothing.
                VBAScriptNotifyName = Name()

            Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sError)
                ' The log entry appends the native exception details that the filter collected in
                ' sError to the managed stack trace.
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sError, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property VBAScriptNotifyPriority() As EldeLin.enumNotifyPriority
        Get
            Const METHOD_NAME As String = "VBAScriptNotifyPriority"
            Dim sError As String = String.Empty
            Try

                ' The priority is fixed at medium; nothing in the block's state changes it.
                VBAScriptNotifyPriority = enumNotifyPriority.enuMedium

            Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sError)
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sError, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Script deletion notices are received but cause no action in this block.
    ''' </summary>
    Public Overrides Sub VBAScriptDeleted(ByVal nType As enumVBAScriptType, ByVal sProgID As String)

    End Sub

    ''' <summary>
    ''' Change notices are accepted but ignored here, even though the arrays are passed by
    ''' reference.
    ''' </summary>
    Public Overrides Sub VBAScriptChanged(ByRef anType() As enumVBAScriptType, ByRef asProgID() As String)

    End Sub

    ''' <summary>
    ''' The end-of-notification call is a no-op for this block.
    ''' </summary>
    Public Overrides Sub VBAScriptChangedFinalCall()

    End Sub

#End Region

    ''' <summary>
    ''' Settings are reloaded in two tiers. Stops, inputs and the symbol filter load on every call,
    ''' while the algorithm and miscellaneous settings load only when bInitIni is true. bInitStops
    ''' is passed straight through to InitStops.
    ''' </summary>
    Private Sub ApplySettings(ByVal oIni As CIni, ByVal bInitIni As Boolean, bInitStops As Boolean)

        modAIUtils.InitStops(oIni, msStrategyPath, moTradePlans, moStops, moStopNBar, moStopNPP, mbTradePlan, bInitStops)

        ' Gene inputs and their parameters fill mcolGenes. The boolean argument is False here and
        ' True on the next line, which separates ordinary genes from data filter inputs.
        modAIUtils.InitInputs(mdtGAGenes, mdtSystemParams, enuAIType.eGeneticAlgorithm, False, mcolGenes)
        modAIUtils.InitInputs(mdtFilters, mdtFiltersParams, enuAIType.eGeneticAlgorithm, True, mcolDataFilters)

        ' With bInitIni false, every algorithm parameter and miscellaneous field keeps the value
        ' it had before this call.
        If bInitIni Then
            InitGA(oIni, moGeneticAlgorithm)
        End If

        ' The symbol filter is read from the "SymbolFilter" section regardless of bInitIni.
        mtSymbolFilter.Load(oIni, "SymbolFilter")

        ' This call has to come after InitGA. It reloads ReRun, FitnessType, the recency and
        ' penalty settings, and the data filter fields, so its defaults override the ones InitGA
        ' used.
        If bInitIni Then
            InitMiscSettings(oIni)
        End If

    End Sub

    ''' <summary>
    ''' Loads training sample state and the per-side script and data filter settings into fields,
    ''' and reapplies some algorithm settings on moGeneticAlgorithm itself.
    ''' </summary>
    Private Sub InitMiscSettings(ByVal oIni As CIni)
        ' The ReRun default here is True, while InitGA uses False for the same key. When the key
        ' is absent, the block therefore ends with ReRun True.
        moGeneticAlgorithm.ReRun = oIni.LoadData("Rerun", "Value", True)
        ' The collected flag, the bar count and the date window describe training data that has
        ' already been gathered.
        mbDataCollectionComplete = oIni.LoadData("Samples", "Collected", False)
        mnTrainBarsCount = oIni.LoadData("TrainBarsCount", "Value", 0)
        ' When both keys are missing, the end date (1970) falls before the start date (today).
        mdTrainDateStart = oIni.LoadData("Samples", "StartDate", Today)
        mdTrainDateEnd = oIni.LoadData("Samples", "EndDate", #1/1/1970#)

        ' The stored value is read with the current enum default and then cast explicitly, because
        ' the property expects the enum type.
        moGeneticAlgorithm.FitnessType = CType(oIni.LoadData("FitnessType", "Value", CGeneticAlgorithm.enuFitnessType.enuProfit), CGeneticAlgorithm.enuFitnessType)
        moGeneticAlgorithm.RecencyWeighting = oIni.LoadData("GASettings", "RecencyWeighting", False) 'SC 5.2.8.15
        ' The defaults here are Single literals, while InitGA reads the same keys with Double
        ' literals.
        moGeneticAlgorithm.WeightingCoefficient = oIni.LoadData("GASettings", "WeightingCoefficient", 0.5F) 'SC 5.2.8.15
        moGeneticAlgorithm.PenaltyFunction = oIni.LoadData("GASettings", "PenaltyFunction", False) 'SC 5.2.8.15
        moGeneticAlgorithm.PenaltyMultiplier = oIni.LoadData("GASettings", "PenaltyMultiplier", 10.0F) 'SC 5.2.8.15

        'load trade software settings
        msVBATargetLong = oIni.LoadData("Settings", "VBATargetLong", "")
        ' The long and short VBA targets and the data filter fields below are also loaded by
        ' InitGA with the same keys and defaults.
        msVBATargetShort = oIni.LoadData("Settings", "VBATargetShort", "")

        'load data filters
        msDataFilterLong = oIni.LoadData("Settings", "DataFilterLong", "")
        msDataFilterShort = oIni.LoadData("Settings", "DataFilterShort", "")
        msDataFilterLongSymbol = oIni.LoadData("Settings", "DataFilterLongSymbol", "")
        msDataFilterShortSymbol = oIni.LoadData("Settings", "DataFilterShortSymbol", "")
        ' A timeframe of 0 is what a block gets when no long or short filter timeframe was saved.
        mnDataFilterLongTimeframe = oIni.LoadData("Settings", "DataFilterLongTimeframe", 0)
        mnDataFilterShortTimeframe = oIni.LoadData("Settings", "DataFilterShortTimeframe", 0)
        ' Both TFDynamic flags default to True, which ties each filter's timeframe to the
        ' triggering data as the class comment describes.
        mbDataFilterLongTFDynamic = oIni.LoadData("Settings", "DataFilterLongTFDynamic", True)
        mbDataFilterShortTFDynamic = oIni.LoadData("Settings", "DataFilterShortTFDynamic", True)

        moGeneticAlgorithm.ORFilters = oIni.LoadData("GASettings", "ORFilters", False)
        ' Periodicity falls back to the enuPeriodInvalid member when the block has never saved
        ' one.
        mnTrainPeriodicity = oIni.LoadData("Train", "Periodicity", enuPeriodicity.enuPeriodInvalid)
        mnTrainCompression = oIni.LoadData("Train", "Compression", 0) 'SC-2654: set default value to 0 (not 1) so that new blocks implicitly use the new (1.1.31) Education Tab compression logic

    End Sub

    ''' <summary>
    ''' Copies every algorithm option from the ini into oGA, then loads the canned filter sets and
    ''' applies one of them. It also sets several block fields along the way, so it is not purely a
    ''' setter on oGA.
    ''' </summary>
    Private Sub InitGA(ByVal oIni As CIni, ByVal oGA As CGeneticAlgorithm)

        oGA.AutomaticConstraintTuning = oIni.LoadData("GASettings", "AutomaticConstraintTuning", True)
        oGA.ECMaxPositions = oIni.LoadData("GASettings", "ECMaxPositions", 10)
        oGA.Automatic = oIni.LoadData("GASettings", "Automatic", True)
        oGA.Genes = oIni.LoadData("GASettings", "NoOfGenes", 0)
        ' RunFor defaults to enuBoth when the block has no saved value.
        oGA.RunFor = oIni.LoadData("GASettings", "RunFor", CGeneticAlgorithm.enuRunFor.enuBoth)
        oGA.Dynamic = oIni.LoadData("GASettings", "Dynamic", False)
        oGA.DynamicStep = oIni.LoadData("GASettings", "DynamicStep", CGeneticAlgorithm.enuDynamicStepType.enuDaily)
        oGA.DynamicLockTrainedPeriods = oIni.LoadData("GASettings", "DynamicLockTrainedPeriods", True)
        oGA.DataPeriod = oIni.LoadData("GASettings", "DataPeriod", False)
        oGA.BarsPriorTo = oIni.LoadData("GASettings", "BarsPriorTo", 0)

        'figure out last date
        If Not goProfileIni Is Nothing Then
            ' LastDate falls back in steps: the block's own LastDate, then the profile's
            ' FixedEndDate, then today.
            oGA.LastDate = oIni.LoadData("GASettings", "LastDate", goProfileIni.LoadData("Time Periods", "FixedEndDate", Today))
        Else
            ' Without a profile ini, LastDate is set to today and the block's saved LastDate is
            ' not read.
            oGA.LastDate = Today
        End If

        oGA.DontCare = oIni.LoadData("GASettings", "DontCare", True)
        oGA.Discretization = oIni.LoadData("GASettings", "Discretization", 8)
        ' NoOfRules is filled from the key named NoOfSurvivors.
        oGA.NoOfRules = oIni.LoadData("GASettings", "NoOfSurvivors", 100)
        oGA.PopulationSize = oIni.LoadData("GASettings", "PopulationSize", 1000)
        oGA.MutationRate = oIni.LoadData("GASettings", "MutationRate", 20)
        oGA.CombineHits = oIni.LoadData("GASettings", "CombineHits", True)
        oGA.CombineUpToExit = oIni.LoadData("GASettings", "CombineUpToExit", False)
        oGA.ConsecutiveBars = oIni.LoadData("GASettings", "ConsecutiveBars", 2)
        oGA.FrequencyDomain = oIni.LoadData("GASettings", "FrequencyDomain", True)
        oGA.Manual = oIni.LoadData("GASettings", "Manual", False)
        ' Iterations is stored under the key MaxIter.
        oGA.Iterations = oIni.LoadData("GASettings", "MaxIter", 1000)
        oGA.Reinitialize = oIni.LoadData("GASettings", "Reinitialize", 100)
        oGA.ReRun = oIni.LoadData("Rerun", "Value", False)
        ' The default is the current FitnessType of moGeneticAlgorithm. When oGA is that same
        ' object, as it is from ApplySettings, a missing key leaves the fitness type unchanged.
        oGA.FitnessType = oIni.LoadData("FitnessType", "Value", CInt(moGeneticAlgorithm.FitnessType))
        oGA.RecencyWeighting = oIni.LoadData("GASettings", "RecencyWeighting", False) 'SC 5.2.8.15
        oGA.WeightingCoefficient = oIni.LoadData("GASettings", "WeightingCoefficient", 0.5R) 'SC 5.2.8.15
        oGA.PenaltyFunction = oIni.LoadData("GASettings", "PenaltyFunction", False) 'SC 5.2.8.15
        oGA.PenaltyMultiplier = oIni.LoadData("GASettings", "PenaltyMultiplier", 10.0R) 'SC 5.2.8.15
        oGA.ORFilters = oIni.LoadData("GASettings", "ORFilters", False)
        oGA.ConstraintMinProfit = oIni.LoadData("Constraints", "Profit", 0.0R)
        oGA.ConstraintMinAPR = oIni.LoadData("Constraints", "APR", 0.0R)
        oGA.ConstraintMinHits = oIni.LoadData("Constraints", "Hits", 1)
        oGA.ConstraintMaxHits = oIni.LoadData("Constraints", "MaxHits", 1000)
        ' The hit percentage limits are stored as fractions: 0.0075 is 0.75% and 0.075 is 7.5%.
        oGA.mfConstraintMinHitsPercentage = oIni.LoadData("Constraints", "HitsPercentage", 0.0075F)
        oGA.mfConstraintMaxHitsPercentage = oIni.LoadData("Constraints", "MaxHitsPercentage", 0.075F)
        oGA.mbConstraintMinHitsAsPercentage = oIni.LoadData("Constraints", "ConstraintMinHitsAsPercentage", False)
        oGA.mbConstraintMaxHitsAsPercentage = oIni.LoadData("Constraints", "ConstraintMaxHitsAsPercentage", False)
        oGA.ConstraintMinHitRate = oIni.LoadData("Constraints", "HitRate", 0.0R)
        oGA.ConstraintMinUniqueness = oIni.LoadData("Constraints", "Uniqueness", 0.0R)
        oGA.ConstraintMaxExcursion = oIni.LoadData("Constraints", "MaxExcursion", 0.0R)
        oGA.ConstraintMinNumActiveGenes = oIni.LoadData("Constraints", "NumActiveGenes", 0)
        ' The maximum active gene count is read from "MaxGenes", and its enable flag from
        ' "EnableMaxGenes".
        oGA.ConstraintMaxNumActiveGenes = oIni.LoadData("Constraints", "MaxGenes", 0)
        oGA.ConstraintMinRewardRisk = oIni.LoadData("Constraints", "RewardRisk", 0.0R)
        oGA.ConstraintMinHRProfit = oIni.LoadData("Constraints", "HRProfit", 0.0R)
        oGA.ConstraintMinEC = oIni.LoadData("Constraints", "MinEC", 0.0R)
        oGA.ConstraintMinProfitEnabled = oIni.LoadData("Constraints", "EnableProfit", False)
        oGA.ConstraintMinAPREnabled = oIni.LoadData("Constraints", "EnableAPR", False)
        ' Among the constraint enable flags, only the minimum hits flag defaults to on.
        oGA.ConstraintMinHitsEnabled = oIni.LoadData("Constraints", "EnableHits", True)
        oGA.ConstraintMaxHitsEnabled = oIni.LoadData("Constraints", "EnableMaxHits", False)
        oGA.ConstraintMaxGenesEnabled = oIni.LoadData("Constraints", "EnableMaxGenes", False)
        oGA.ConstraintMinUniquenessEnabled = oIni.LoadData("Constraints", "EnableUniqueness", False)
        oGA.ConstraintMinHitRateEnabled = oIni.LoadData("Constraints", "EnableHitRate", False)
        oGA.ConstraintMaxExcursionEnabled = oIni.LoadData("Constraints", "EnableMaxExcursion", False)
        oGA.ConstraintMinECEnabled = oIni.LoadData("Constraints", "EnableMinEC", False)

        oGA.AutoDisableGenes = oIni.LoadData("Settings", "AutoDisableGenes", False)
        ' AutoDisablePercent defaults to 50 and is only one part of the auto-disable options read
        ' here.
        oGA.AutoDisablePercent = oIni.LoadData("Settings", "AutoDisablePercent", 50.0R)
        oGA.AutoDisableHighest = oIni.LoadData("Settings", "AutoDisableHighest", False)
        oGA.AutoDisableMetric = oIni.LoadData("Settings", "AutoDisableMetric", 0)
        oGA.ShowDisableLong = oIni.LoadData("Settings", "ShowDisableLong", True)

        'load trade software settings
        msVBATargetLong = oIni.LoadData("Settings", "VBATargetLong", "")
        ' Loading these fields here means they are set even when InitGA is used without
        ' InitMiscSettings.
        msVBATargetShort = oIni.LoadData("Settings", "VBATargetShort", "")

        'load data filters
        msDataFilterLong = oIni.LoadData("Settings", "DataFilterLong", "")
        msDataFilterShort = oIni.LoadData("Settings", "DataFilterShort", "")
        msDataFilterLongSymbol = oIni.LoadData("Settings", "DataFilterLongSymbol", "")
        msDataFilterShortSymbol = oIni.LoadData("Settings", "DataFilterShortSymbol", "")
        mnDataFilterLongTimeframe = oIni.LoadData("Settings", "DataFilterLongTimeframe", 0)
        mnDataFilterShortTimeframe = oIni.LoadData("Settings", "DataFilterShortTimeframe", 0)
        mbDataFilterLongTFDynamic = oIni.LoadData("Settings", "DataFilterLongTFDynamic", True)
        mbDataFilterShortTFDynamic = oIni.LoadData("Settings", "DataFilterShortTFDynamic", True)

        ' The canned setting is used directly as the index into matCannedSettings in the
        ' SetFilterValues call below.
        mnCannedSetting = oIni.LoadData("General", "CannedSetting", enuCannedAccuracy.enuCustom)
        ' Slot 0 comes from "Filters" and slots 1 to 3 from the Low, Medium and High sections.
        ' Each LoadFilter call replaces its array element through ByRef.
        LoadFilter(matCannedSettings(0), oIni, "Filters")
        LoadFilter(matCannedSettings(1), oIni, "Filters_Low")
        LoadFilter(matCannedSettings(2), oIni, "Filters_Medium")
        LoadFilter(matCannedSettings(3), oIni, "Filters_High")
        ' Only the selected set reaches the algorithm. For example, a stored CannedSetting of 2
        ' applies the thresholds loaded from "Filters_Medium".
        SetFilterValues(oGA, matCannedSettings(mnCannedSetting))

        ' ShowDate is read only for dynamic runs; otherwise mdSelectedDate keeps its earlier
        ' value.
        If oGA.Dynamic Then
            mdSelectedDate = oIni.LoadData("Settings", "ShowDate", #1/1/1970#)
        End If

        oGA.mbTraining_EnableValidation = oIni.LoadData("GASettings", "Training_EnableValidation", False)
        oGA.mnDataSetValidationMethod = oIni.LoadData("GASettings", "DataSetValidationMethod", CGADataSet.EnumDataSetMethod.enuTimeSlices)
        ' A saved symbol-based validation method is replaced with time slices, so enuSymbol never
        ' stays on oGA from this load.
        If oGA.mnDataSetValidationMethod = CGADataSet.EnumDataSetMethod.enuSymbol Then
            oGA.mnDataSetValidationMethod = CGADataSet.EnumDataSetMethod.enuTimeSlices
        End If
        ' The validation defaults are one data set, with 20 bars for validation training and 20
        ' bars for validation.
        oGA.mnNumValidationDataSets = oIni.LoadData("GASettings", "NumValidationDataSets", 1)
        oGA.mnValidationTrainingNumBars = oIni.LoadData("GASettings", "ValidationTrainingNumBars", 20)
        oGA.mnValidateNumBars = oIni.LoadData("GASettings", "ValidateNumBars", 20)

        ' By default the automatic tuning targets only PPT and hit rate.
        oGA.mbTuning_TunePPT = oIni.LoadData("Tuning", "TunePPT", True)
        oGA.mbTuning_TuneHR = oIni.LoadData("Tuning", "TuneHR", True)
        oGA.mbTuning_TuneEC = oIni.LoadData("Tuning", "TuneEC", False)
        oGA.mbTuning_TuneAPR = oIni.LoadData("Tuning", "TuneAPR", False)
        oGA.mbTuning_TuneUniqueness = oIni.LoadData("Tuning", "TuneUniqueness", False)
        oGA.mbTuning_TuneHits = oIni.LoadData("Tuning", "TuneHits", False)

        oGA.AutoInputs = oIni.LoadData("GASettings", "AutoInputs", False) 'SC 27227
        oGA.UploadInputStatsEnabled = oIni.LoadData("GASettings", "UploadInputStats", False) 'SC 27227
        ' AutoInputsMaxInputs defaults to 50, and AutoInputsNumInputReplacement below defaults to
        ' 10.
        oGA.AutoInputsMaxInputs = oIni.LoadData("GASettings", "AutoInputsMaxInputs", 50) 'SC 32487
        oGA.AutoInputsNumInputReplacement = oIni.LoadData("GASettings", "AutoInputsNumInputReplacement", 10)
    End Sub

    ''' <summary>
    ''' Builds a new lookup from one ini section and assigns it to tFilter by reference, replacing
    ''' the caller's value. Each threshold is paired with its enable flag in the constructor order.
    ''' By default only the hits check is on, with a value of 1, and the other thresholds start at
    ''' 0. The exceptions are MaxNumActiveGenes, which defaults to 10, and DesiredSignals, which
    ''' defaults to 1000.
    ''' </summary>
    Private Sub LoadFilter(ByRef tFilter As CGeneticAlgorithm.TypeGALookup, ByVal oIni As CIni, ByVal sSection As String)
        tFilter = New CGeneticAlgorithm.TypeGALookup( _
            oIni.LoadData(sSection, "EnableAPR", False), oIni.LoadData(sSection, "APR", 0.0F), _
            oIni.LoadData(sSection, "EnableProfit", False), oIni.LoadData(sSection, "Profit", 0.0F), _
            oIni.LoadData(sSection, "EnableHitRate", False), oIni.LoadData(sSection, "HitRate", 0.0F), _
            oIni.LoadData(sSection, "EnableHits", True), oIni.LoadData(sSection, "Hits", 1), _
            oIni.LoadData(sSection, "EnableDeviation", False), oIni.LoadData(sSection, "Deviation", 0.0F), _
            oIni.LoadData(sSection, "EnableMinSNR", False), oIni.LoadData(sSection, "MinSNR", 0.0F), _
            oIni.LoadData(sSection, "EnableMinWildersRisk", False), oIni.LoadData(sSection, "MinWildersRisk", 0.0F), _
            oIni.LoadData(sSection, "EnableMinExcursion", False), oIni.LoadData(sSection, "MinExcursion", 0.0F), _
            oIni.LoadData(sSection, "EnableMinBarsInTrade", False), oIni.LoadData(sSection, "MinBarsInTrade", 0.0F), _
            oIni.LoadData(sSection, "EnableMaxBarsInTrade", False), oIni.LoadData(sSection, "MaxBarsInTrade", 0.0F), _
            oIni.LoadData(sSection, "EnableMinNumActiveGenes", False), oIni.LoadData(sSection, "MinNumActiveGenes", 0), _
            oIni.LoadData(sSection, "EnableMaxNumActiveGenes", False), oIni.LoadData(sSection, "MaxNumActiveGenes", 10), _
            oIni.LoadData(sSection, "EnableUniqueness", False), oIni.LoadData(sSection, "Uniqueness", 0.0F), _
            oIni.LoadData(sSection, "AutomaticAdjustment", False), _
            oIni.LoadData(sSection, "AutomaticMetric", CGeneticAlgorithm.enuGALookupType.enuPPT), _
            oIni.LoadData(sSection, "DesiredSignals", 1000.0F))
    End Sub

    ''' <summary>
    ''' Writes a lookup under the same key names that LoadFilter reads, so a section saved here can
    ''' be loaded back by LoadFilter.
    ''' </summary>
    Private Sub SaveFilter(ByVal tFilter As CGeneticAlgorithm.TypeGALookup, ByVal oIni As CIni, ByVal sSection As String)
        ' The key "Profit" holds MinPPT, matching how LoadFilter and SetFilterValues treat profit.
        oIni.SaveData(sSection, "Profit", tFilter.MinPPT)
        oIni.SaveData(sSection, "APR", tFilter.MinAPR)
        oIni.SaveData(sSection, "Hits", tFilter.MinHits)
        oIni.SaveData(sSection, "Uniqueness", tFilter.MinUniqueness)
        oIni.SaveData(sSection, "HitRate", tFilter.MinHitRate)
        ' "Deviation" stores the maximum deviation, which SetFilterValues copies to FilterStdDev.
        oIni.SaveData(sSection, "Deviation", tFilter.MaxDeviation)
        oIni.SaveData(sSection, "MinSNR", tFilter.MinSNR)
        oIni.SaveData(sSection, "MinWildersRisk", tFilter.MinWildersRisk)
        oIni.SaveData(sSection, "MinExcursion", tFilter.MinExcursion)
        oIni.SaveData(sSection, "MinBarsInTrade", tFilter.MinBarsInTrade)
        oIni.SaveData(sSection, "MaxBarsInTrade", tFilter.MaxBarsInTrade)
        oIni.SaveData(sSection, "MinNumActiveGenes", tFilter.MinNumActiveGenes)
        oIni.SaveData(sSection, "MaxNumActiveGenes", tFilter.MaxNumActiveGenes)
        oIni.SaveData(sSection, "EnableProfit", tFilter.EnableMinPPT)
        oIni.SaveData(sSection, "EnableAPR", tFilter.EnableMinAPR)
        oIni.SaveData(sSection, "EnableHits", tFilter.EnableMinHits)
        oIni.SaveData(sSection, "EnableUniqueness", tFilter.EnableMinUniqueness)
        oIni.SaveData(sSection, "EnableHitRate", tFilter.EnableMinHitRate)
        oIni.SaveData(sSection, "EnableDeviation", tFilter.EnableMaxDeviation)
        oIni.SaveData(sSection, "EnableMinSNR", tFilter.EnableMinSNR)
        oIni.SaveData(sSection, "EnableMinWildersRisk", tFilter.EnableMinWildersRisk)
        oIni.SaveData(sSection, "EnableMinExcursion", tFilter.EnableMinExcursion)
        oIni.SaveData(sSection, "EnableMinBarsInTrade", tFilter.EnableMinBarsInTrade)
        oIni.SaveData(sSection, "EnableMaxBarsInTrade", tFilter.EnableMaxBarsInTrade)
        oIni.SaveData(sSection, "EnableMinNumActiveGenes", tFilter.EnableMinNumActiveGenes)
        oIni.SaveData(sSection, "EnableMaxNumActiveGenes", tFilter.EnableMaxNumActiveGenes)
        oIni.SaveData(sSection, "AutomaticAdjustment", tFilter.AutomaticAdjustment)
        ' The metric enum is written as an integer, and LoadFilter reads it back with an enum
        ' default.
        oIni.SaveData(sSection, "AutomaticMetric", CInt(tFilter.AutomaticMetric))
        oIni.SaveData(sSection, "DesiredSignals", tFilter.DesiredSignals)
    End Sub

    ''' <summary>
    ''' Copies one lookup onto the algorithm's active filter properties: thresholds first, then
    ''' enable flags, then the automatic adjustment settings.
    ''' </summary>
    Private Sub SetFilterValues(ByVal oGA As CGeneticAlgorithm, ByVal tFilter As CGeneticAlgorithm.TypeGALookup)
        ' MinPPT becomes the algorithm's profit filter.
        oGA.FilterProfit = tFilter.MinPPT
        oGA.FilterAPR = tFilter.MinAPR
        oGA.FilterHits = tFilter.MinHits
        oGA.FilterHitRate = tFilter.MinHitRate
        oGA.FilterStdDev = tFilter.MaxDeviation
        oGA.FilterMinNumActiveGenes = tFilter.MinNumActiveGenes
        oGA.FilterMaxNumActiveGenes = tFilter.MaxNumActiveGenes
        oGA.FilterMinExcursion = tFilter.MinExcursion
        oGA.FilterMinWildersRisk = tFilter.MinWildersRisk
        oGA.FilterMinSNR = tFilter.MinSNR
        oGA.FilterMinBarsInTrade = tFilter.MinBarsInTrade
        oGA.FilterMaxBarsInTrade = tFilter.MaxBarsInTrade
        oGA.FilterMinUniqueness = tFilter.MinUniqueness
        ' DesiredSignals is copied here with the thresholds, while AutomaticAdjustment and
        ' AutomaticMetric are set at the end.
        oGA.DesiredSignals = tFilter.DesiredSignals

        ' Each enable flag below matches a threshold assigned above; a threshold whose flag is off
        ' is still copied.
        oGA.FilterProfitEnabled = tFilter.EnableMinPPT
        oGA.FilterAPREnabled = tFilter.EnableMinAPR
        oGA.FilterHitsEnabled = tFilter.EnableMinHits
        oGA.FilterHitRateEnabled = tFilter.EnableMinHitRate
        oGA.FilterStdDevEnabled = tFilter.EnableMaxDeviation
        oGA.FilterMinNumActiveGenesEnabled = tFilter.EnableMinNumActiveGenes
        oGA.FilterMaxNumActiveGenesEnabled = tFilter.EnableMaxNumActiveGenes
        oGA.FilterMinExcursionEnabled = tFilter.EnableMinExcursion
        oGA.FilterMinWildersRiskEnabled = tFilter.EnableMinWildersRisk
        oGA.FilterMinSNREnabled = tFilter.EnableMinSNR
        oGA.FilterMinBarsInTradeEnabled = tFilter.EnableMinBarsInTrade
        oGA.FilterMaxBarsInTradeEnabled = tFilter.EnableMaxBarsInTrade
        oGA.FilterMinUniquenessEnabled = tFilter.EnableMinUniqueness

        ' The automatic adjustment flag and metric are taken from the same lookup, so choosing a
        ' canned set also changes how automatic adjustment behaves.
        oGA.AutomaticAdjustment = tFilter.AutomaticAdjustment
        oGA.AutomaticMetric = tFilter.AutomaticMetric
    End Sub

End Class
