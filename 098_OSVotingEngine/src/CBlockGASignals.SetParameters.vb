' Applies named settings from a sorted list to the block's genetic-algorithm engine, its preset
' filter table, its two stops and its gene list, then saves what changed. The work runs in a fixed
' order: a guard on the save path and, in dynamic mode, on trained dates; the auto-disable keys
' and a rewrite of the saved gene statistics; edits to a local copy of the selected preset lookup;
' a rebuild of mcolGenes from the gene switches; and the licence-gated training keys. Three flags
' gathered along the way then decide whether the preset is written back and pushed to the engine,
' whether training data is reset, whether the rule and gene tables are rebuilt, and whether
' settings are saved. The keys match the names GetParameterList produces, plus several it never
' lists.
Option Strict Off
Option Explicit On


Imports dao
Imports System.Runtime.InteropServices
Imports System.Runtime.Serialization
Imports EldeLin
Imports EldeLin.SystemModule.LinearAlgebra
Imports EldeLin.SystemModule.Statistics
Imports EldeLin.SignalModule
Imports EldeLin.StopModule
Imports EldeLin.SystemModule.DateAndTime
Imports EldeLin.SystemModule
Imports OSUtility
Imports OSVotingEngineResource
Imports OSStops.SystemModule.Doubles
Imports OSGeneticAlgorithmSolver
Imports OSGeneticAlgorithmSolver.SystemModule
Imports OSNeuralNetworkSolver
Imports OSConsensusMatrixSolver
Imports OSIndicators.SystemModule
Imports C1.Win.C1Chart

Partial Public Class CBlockGASignals
    Inherits CStrategyBlockBase
    Implements ISerializable, IDisposable

#Region "Background Optimization"
    ''' <summary>
    ''' Applies only the keys present in colList; a missing key leaves that setting unchanged. A
    ''' value that cannot be converted by CBool, CInt or CSng throws partway through. Settings
    ''' already assigned then stay on the engine, and nothing is saved.
    ''' </summary>
    Public Overrides Sub SetParameters(ByVal colList As SortedList, ByVal bResetTraining As Boolean)
        ' sError is passed to FilterNativeException in the Catch filter, and its text is appended
        ' to the logged stack trace.
        Dim sError As String = String.Empty
        Dim lGene As Integer
        ' lGeneCnt counts the genes copied into the new collection. It is also the next free slot
        ' in aiPrevGenes, which is why it starts at 0.
        Dim lGeneCnt As Integer
        Dim bEnable As Boolean
        Dim tiGene As OSUtility.TypeInput
        ' coll stays Nothing until the first gene key is found. This lets the code below tell a
        ' call with no gene keys apart from one that keeps some genes.
        Dim coll As Collection = Nothing
        Dim tiGenes() As OSUtility.TypeInput
        ' ldtTrained is filled only on the dynamic path. In static mode it stays Nothing and is
        ' never indexed.
        Dim ldtTrained() As DateTime = Nothing
        ' bSettingsChanged is set only by the four auto-disable keys, and it triggers the
        ' statistics rewrite.
        Dim bSettingsChanged As Boolean
        Dim bFound As Boolean
        ' bRefreshGui is set by the auto-disable, preset, filter and gene keys. It leads to the
        ' rule and data-table rebuild at the end and to the final save.
        Dim bRefreshGui As Boolean
        ' bResultsChanged is set by CannedLevel and by every filter key. It causes the local
        ' lookup to be stored back into the preset table, pushed to the engine and saved.
        Dim bResultsChanged As Boolean
        Dim tLookup As CGeneticAlgorithm.TypeGALookup
        ' aiPrevGenes records the original 1-based position of each kept gene. Keys for genes 2
        ' and 5 give the array {2, 5}.
        Dim aiPrevGenes() As Integer = Nothing
        ' bDoTraining is set by each key inside the licence-gated block. Together with
        ' bResetTraining it decides whether training data is discarded.
        Dim bDoTraining As Boolean
        Dim nCounter As Integer

        ' All the work sits in one Try. An exception the filter accepts is logged and not
        ' rethrown, so settings assigned before the failing line remain on the engine. The preset
        ' write-back, the training reset, the table rebuild and the saves that follow do not run.
        Try
            ' Without a path the engine has nowhere to save, so nothing is applied.
            If moGeneticAlgorithm.Path Is Nothing Then Exit Sub

            ' Dynamic is read here before the "Dynamic" key below can change it. The trained-date
            ' check and the statistics rewrite therefore follow the mode in effect when this
            ' method was entered.
            If moGeneticAlgorithm.Dynamic Then
                ' ldtTrained is passed here and indexed in the dynamic statistics branch below.
                ' When this call returns True, ldtTrained must therefore hold the trained dates
                ' for msUniqueID.
                bFound = moGeneticAlgorithm.GetTrainedDates(msUniqueID, ldtTrained)
            Else
                ' Static mode needs no trained dates, so this guard always passes.
                bFound = True
            End If
            ' In dynamic mode, nothing is applied unless trained dates exist for this block's ID.
            ' The statistics rewrite below loops over those dates.
            If Not bFound Then Exit Sub

            ' The four auto-disable keys set bSettingsChanged, which triggers the statistics
            ' rewrite below.
            If colList.Contains("AutoDisable") Then
                ' CBool accepts Boolean values, numbers (0 is False, anything else True) and the
                ' strings "True" and "False". Other text, such as "yes", throws
                ' InvalidCastException and ends the call here.
                moGeneticAlgorithm.AutoDisableGenes = CBool(colList("AutoDisable"))
                bSettingsChanged = True
                ' bRefreshGui is also set, so the gene tables are rebuilt and the final save runs
                ' even when no other key is present.
                bRefreshGui = True
            End If

            If colList.Contains("PercentDisabled") Then
                ' CSng converts the value to Single, so a Double such as 0.1 is kept only to
                ' Single precision.
                moGeneticAlgorithm.AutoDisablePercent = CSng(colList("PercentDisabled"))
                bSettingsChanged = True
                bRefreshGui = True
            End If

            If colList.Contains("AutoDisableLowest") Then
                ' The incoming key is phrased as "lowest", so it is inverted into
                ' AutoDisableHighest. True here means the engine is told False.
                moGeneticAlgorithm.AutoDisableHighest = Not CBool(colList("AutoDisableLowest"))
                bSettingsChanged = True
                bRefreshGui = True
            End If

            If colList.Contains("AutoDisableMetric") Then
                ' CInt rounds to the nearest whole number, and a half goes to the even neighbour:
                ' 2.5 becomes 2 and 3.5 becomes 4.
                moGeneticAlgorithm.AutoDisableMetric = CInt(colList("AutoDisableMetric"))
                bSettingsChanged = True
                bRefreshGui = True
            End If

            ' Any auto-disable change rewrites the saved gene statistics. This happens before the
            ' "Gene n" keys are applied, so the statistics use the gene list as it stood on entry.
            If bSettingsChanged Then
                ' The collection is 1-based, so the array is sized Count + 1 and slot 0 stays
                ' empty. For example, 5 genes give indices 0 to 5, with genes stored in 1 to 5.
                ReDim tiGenes(mcolGenes.Count)

                For lGene = 1 To mcolGenes.Count
                    ' Each entry must be a TypeInput. Any other type makes CType throw
                    ' InvalidCastException, which ends the call after the auto-disable settings
                    ' have already been applied.
                    tiGenes(lGene) = CType(mcolGenes(lGene), OSUtility.TypeInput)
                Next lGene

                If moGeneticAlgorithm.Dynamic Then
                    ' Each trained date is saved twice, once with True and once with False as the
                    ' second argument. The static branch below does the same with no date.
                    For nCounter = 0 To ldtTrained.Length - 1
                        ' If ldtTrained holds no dates, the loop runs zero times and no statistics
                        ' are saved, although the auto-disable settings have already been changed.
                        moGeneticAlgorithm.SaveStats(tiGenes, True, ldtTrained(nCounter), False)
                        moGeneticAlgorithm.SaveStats(tiGenes, False, ldtTrained(nCounter), False)
                    Next nCounter
                Else
                    ' Static mode makes the same two calls once, passing Nothing where the dynamic
                    ' branch passes a trained date.
                    moGeneticAlgorithm.SaveStats(tiGenes, True, Nothing, False)
                    moGeneticAlgorithm.SaveStats(tiGenes, False, Nothing, False)
                End If
            End If

            ' Changing the preset level also forces the current lookup to be written back to the
            ' new level at the end.
            If colList.Contains("CannedLevel") Then
                ' No range check is made here. A level outside the bounds of matCannedSettings
                ' makes the table read just below throw, and mnCannedSetting keeps the new value.
                mnCannedSetting = CInt(colList("CannedLevel"))
                bResultsChanged = True
                ' Choosing a level alone, with no filter key, still writes the lookup for that
                ' level back into the table, pushes it to the engine and saves the settings.
                bRefreshGui = True
            End If

            ' The lookup is read after CannedLevel may have changed mnCannedSetting, so the filter
            ' edits below apply to the newly selected preset level. The changes are written back
            ' into the preset table only at the end.
            tLookup = matCannedSettings(mnCannedSetting)

            If colList.Contains("FilterAutoAdjust") Then
                ' The engine property is set first and then read back into the lookup. The preset
                ' therefore holds whatever AutomaticAdjustment reports after the assignment. Every
                ' filter key below follows the same pattern with its own property.
                moGeneticAlgorithm.AutomaticAdjustment = CBool(colList("FilterAutoAdjust"))
                ' The lookup is rebuilt through its constructor, carrying every other field over
                ' unchanged. Only the automatic-adjustment flag comes from the engine.
                tLookup = New CGeneticAlgorithm.TypeGALookup(tLookup.EnableMinAPR, tLookup.MinAPR, tLookup.EnableMinPPT, tLookup.MinPPT, _
                    tLookup.EnableMinHitRate, tLookup.MinHitRate, tLookup.EnableMinHits, tLookup.MinHits, _
                    tLookup.EnableMaxDeviation, tLookup.MaxDeviation, tLookup.EnableMinSNR, tLookup.MinSNR, _
                    tLookup.EnableMinWildersRisk, tLookup.MinWildersRisk, tLookup.EnableMinExcursion, tLookup.MinExcursion, _
                    tLookup.EnableMinBarsInTrade, tLookup.MinBarsInTrade, tLookup.EnableMaxBarsInTrade, tLookup.MaxBarsInTrade, _
                    tLookup.EnableMinNumActiveGenes, tLookup.MinNumActiveGenes, tLookup.EnableMaxNumActiveGenes, tLookup.MaxNumActiveGenes, _
                    tLookup.EnableMinUniqueness, tLookup.MinUniqueness, moGeneticAlgorithm.AutomaticAdjustment, tLookup.AutomaticMetric, tLookup.DesiredSignals)
                ' Without this flag the edits to tLookup would be lost when the method ends,
                ' because tLookup is only a local copy of the table entry.
                bResultsChanged = True
                bRefreshGui = True
            End If

            ' This rebuilds the lookup with every enable flag off except the chosen metric's. Any
            ' filter key handled below turns its own flag back on. For example, FilterMetric set
            ' to eAPR together with FilterPPT leaves both the APR and PPT filters enabled. A
            ' metric value that matches no case leaves the lookup unchanged, but the results are
            ' still marked as changed.
            If colList.Contains("FilterMetric") Then
                ' CInt converts the metric. The same engine property is then cast to the
                ' lookup-type enumeration to choose the case.
                moGeneticAlgorithm.AutomaticMetric = CInt(colList("FilterMetric"))
                Select Case CType(moGeneticAlgorithm.AutomaticMetric, CGeneticAlgorithm.enuGALookupType)
                    Case CGeneticAlgorithm.enuGALookupType.enuAPR
                        ' Each case keeps every threshold value, the AutomaticAdjustment flag
                        ' already in tLookup, and DesiredSignals, and it takes the metric from the
                        ' engine. Because FilterAutoAdjust is handled first, a change to that flag
                        ' made in the same call survives this rebuild.
                        tLookup = New CGeneticAlgorithm.TypeGALookup(True, tLookup.MinAPR, False, tLookup.MinPPT, _
                            False, tLookup.MinHitRate, False, tLookup.MinHits, _
                            False, tLookup.MaxDeviation, False, tLookup.MinSNR, _
                            False, tLookup.MinWildersRisk, False, tLookup.MinExcursion, _
                            False, tLookup.MinBarsInTrade, False, tLookup.MaxBarsInTrade, _
                            False, tLookup.MinNumActiveGenes, False, tLookup.MaxNumActiveGenes, _
                            False, tLookup.MinUniqueness, tLookup.AutomaticAdjustment, moGeneticAlgorithm.AutomaticMetric, tLookup.DesiredSignals)
                    Case CGeneticAlgorithm.enuGALookupType.enuPPT
                        tLookup = New CGeneticAlgorithm.TypeGALookup(False, tLookup.MinAPR, True, tLookup.MinPPT, _
                            False, tLookup.MinHitRate, False, tLookup.MinHits, _
                            False, tLookup.MaxDeviation, False, tLookup.MinSNR, _
                            False, tLookup.MinWildersRisk, False, tLookup.MinExcursion, _
                            False, tLookup.MinBarsInTrade, False, tLookup.MaxBarsInTrade, _
                            False, tLookup.MinNumActiveGenes, False, tLookup.MaxNumActiveGenes, _
                            False, tLookup.MinUniqueness, tLookup.AutomaticAdjustment, moGeneticAlgorithm.AutomaticMetric, tLookup.DesiredSignals)
                    Case CGeneticAlgorithm.enuGALookupType.enuHR
                        tLookup = New CGeneticAlgorithm.TypeGALookup(False, tLookup.MinAPR, False, tLookup.MinPPT, _
                            True, tLookup.MinHitRate, False, tLookup.MinHits, _
                            False, tLookup.MaxDeviation, False, tLookup.MinSNR, _
                            False, tLookup.MinWildersRisk, False, tLookup.MinExcursion, _
                            False, tLookup.MinBarsInTrade, False, tLookup.MaxBarsInTrade, _
                            False, tLookup.MinNumActiveGenes, False, tLookup.MaxNumActiveGenes, _
                            False, tLookup.MinUniqueness, tLookup.AutomaticAdjustment, moGeneticAlgorithm.AutomaticMetric, tLookup.DesiredSignals)
                    Case CGeneticAlgorithm.enuGALookupType.enuHits
                        tLookup = New CGeneticAlgorithm.TypeGALookup(False, tLookup.MinAPR, False, tLookup.MinPPT, _
                            False, tLookup.MinHitRate, True, tLookup.MinHits, _
                            False, tLookup.MaxDeviation, False, tLookup.MinSNR, _
                            False, tLookup.MinWildersRisk, False, tLookup.MinExcursion, _
                            False, tLookup.MinBarsInTrade, False, tLookup.MaxBarsInTrade, _
                            False, tLookup.MinNumActiveGenes, False, tLookup.MaxNumActiveGenes, _
                            False, tLookup.MinUniqueness, tLookup.AutomaticAdjustment, moGeneticAlgorithm.AutomaticMetric, tLookup.DesiredSignals)
                    Case CGeneticAlgorithm.enuGALookupType.enuStDev
                        tLookup = New CGeneticAlgorithm.TypeGALookup(False, tLookup.MinAPR, False, tLookup.MinPPT, _
                            False, tLookup.MinHitRate, False, tLookup.MinHits, _
                            True, tLookup.MaxDeviation, False, tLookup.MinSNR, _
                            False, tLookup.MinWildersRisk, False, tLookup.MinExcursion, _
                            False, tLookup.MinBarsInTrade, False, tLookup.MaxBarsInTrade, _
                            False, tLookup.MinNumActiveGenes, False, tLookup.MaxNumActiveGenes, _
                            False, tLookup.MinUniqueness, tLookup.AutomaticAdjustment, moGeneticAlgorithm.AutomaticMetric, tLookup.DesiredSignals)
                    Case CGeneticAlgorithm.enuGALookupType.enuSNR
                        tLookup = New CGeneticAlgorithm.TypeGALookup(False, tLookup.MinAPR, False, tLookup.MinPPT, _
                            False, tLookup.MinHitRate, False, tLookup.MinHits, _
                            False, tLookup.MaxDeviation, True, tLookup.MinSNR, _
                            False, tLookup.MinWildersRisk, False, tLookup.MinExcursion, _
                            False, tLookup.MinBarsInTrade, False, tLookup.MaxBarsInTrade, _
                            False, tLookup.MinNumActiveGenes, False, tLookup.MaxNumActiveGenes, _
                            False, tLookup.MinUniqueness, tLookup.AutomaticAdjustment, moGeneticAlgorithm.AutomaticMetric, tLookup.DesiredSignals)
                    Case CGeneticAlgorithm.enuGALookupType.enuWildersRisk
                        tLookup = New CGeneticAlgorithm.TypeGALookup(False, tLookup.MinAPR, False, tLookup.MinPPT, _
                            False, tLookup.MinHitRate, False, tLookup.MinHits, _
                            False, tLookup.MaxDeviation, False, tLookup.MinSNR, _
                            True, tLookup.MinWildersRisk, False, tLookup.MinExcursion, _
                            False, tLookup.MinBarsInTrade, False, tLookup.MaxBarsInTrade, _
                            False, tLookup.MinNumActiveGenes, False, tLookup.MaxNumActiveGenes, _
                            False, tLookup.MinUniqueness, tLookup.AutomaticAdjustment, moGeneticAlgorithm.AutomaticMetric, tLookup.DesiredSignals)
                    Case CGeneticAlgorithm.enuGALookupType.enuExcursion
                        tLookup = New CGeneticAlgorithm.TypeGALookup(False, tLookup.MinAPR, False, tLookup.MinPPT, _
                            False, tLookup.MinHitRate, False, tLookup.MinHits, _
                            False, tLookup.MaxDeviation, False, tLookup.MinSNR, _
                            False, tLookup.MinWildersRisk, True, tLookup.MinExcursion, _
                            False, tLookup.MinBarsInTrade, False, tLookup.MaxBarsInTrade, _
                            False, tLookup.MinNumActiveGenes, False, tLookup.MaxNumActiveGenes, _
                            False, tLookup.MinUniqueness, tLookup.AutomaticAdjustment, moGeneticAlgorithm.AutomaticMetric, tLookup.DesiredSignals)
                    Case CGeneticAlgorithm.enuGALookupType.enuMinBIT
                        tLookup = New CGeneticAlgorithm.TypeGALookup(False, tLookup.MinAPR, False, tLookup.MinPPT, _
                            False, tLookup.MinHitRate, False, tLookup.MinHits, _
                            False, tLookup.MaxDeviation, False, tLookup.MinSNR, _
                            False, tLookup.MinWildersRisk, False, tLookup.MinExcursion, _
                            True, tLookup.MinBarsInTrade, False, tLookup.MaxBarsInTrade, _
                            False, tLookup.MinNumActiveGenes, False, tLookup.MaxNumActiveGenes, _
                            False, tLookup.MinUniqueness, tLookup.AutomaticAdjustment, moGeneticAlgorithm.AutomaticMetric, tLookup.DesiredSignals)
                    Case CGeneticAlgorithm.enuGALookupType.enuMaxBIT
                        tLookup = New CGeneticAlgorithm.TypeGALookup(False, tLookup.MinAPR, False, tLookup.MinPPT, _
                            False, tLookup.MinHitRate, False, tLookup.MinHits, _
                            False, tLookup.MaxDeviation, False, tLookup.MinSNR, _
                            False, tLookup.MinWildersRisk, False, tLookup.MinExcursion, _
                            False, tLookup.MinBarsInTrade, True, tLookup.MaxBarsInTrade, _
                            False, tLookup.MinNumActiveGenes, False, tLookup.MaxNumActiveGenes, _
                            False, tLookup.MinUniqueness, tLookup.AutomaticAdjustment, moGeneticAlgorithm.AutomaticMetric, tLookup.DesiredSignals)
                    Case CGeneticAlgorithm.enuGALookupType.enuMinActiveGenes
                        tLookup = New CGeneticAlgorithm.TypeGALookup(False, tLookup.MinAPR, False, tLookup.MinPPT, _
                            False, tLookup.MinHitRate, False, tLookup.MinHits, _
                            False, tLookup.MaxDeviation, False, tLookup.MinSNR, _
                            False, tLookup.MinWildersRisk, False, tLookup.MinExcursion, _
                            False, tLookup.MinBarsInTrade, False, tLookup.MaxBarsInTrade, _
                            True, tLookup.MinNumActiveGenes, False, tLookup.MaxNumActiveGenes, _
                            False, tLookup.MinUniqueness, tLookup.AutomaticAdjustment, moGeneticAlgorithm.AutomaticMetric, tLookup.DesiredSignals)
                    Case CGeneticAlgorithm.enuGALookupType.enuMaxActiveGenes
                        tLookup = New CGeneticAlgorithm.TypeGALookup(False, tLookup.MinAPR, False, tLookup.MinPPT, _
                            False, tLookup.MinHitRate, False, tLookup.MinHits, _
                            False, tLookup.MaxDeviation, False, tLookup.MinSNR, _
                            False, tLookup.MinWildersRisk, False, tLookup.MinExcursion, _
                            False, tLookup.MinBarsInTrade, False, tLookup.MaxBarsInTrade, _
                            False, tLookup.MinNumActiveGenes, True, tLookup.MaxNumActiveGenes, _
                            False, tLookup.MinUniqueness, tLookup.AutomaticAdjustment, moGeneticAlgorithm.AutomaticMetric, tLookup.DesiredSignals)
                    Case CGeneticAlgorithm.enuGALookupType.enuUniqueness
                        tLookup = New CGeneticAlgorithm.TypeGALookup(False, tLookup.MinAPR, False, tLookup.MinPPT, _
                            False, tLookup.MinHitRate, False, tLookup.MinHits, _
                            False, tLookup.MaxDeviation, False, tLookup.MinSNR, _
                            False, tLookup.MinWildersRisk, False, tLookup.MinExcursion, _
                            False, tLookup.MinBarsInTrade, False, tLookup.MaxBarsInTrade, _
                            False, tLookup.MinNumActiveGenes, False, tLookup.MaxNumActiveGenes, _
                            True, tLookup.MinUniqueness, tLookup.AutomaticAdjustment, moGeneticAlgorithm.AutomaticMetric, tLookup.DesiredSignals)
                End Select
                bResultsChanged = True
                bRefreshGui = True
            End If

            If colList.Contains("FilterDesiredSignals") Then
                ' This keeps every filter as it is and replaces only the desired signal count.
                moGeneticAlgorithm.DesiredSignals = CSng(colList("FilterDesiredSignals"))
                ' This runs after FilterMetric and before the individual filter keys. Each of
                ' those later rebuilds carries tLookup.DesiredSignals forward, so the new count
                ' survives them.
                tLookup = New CGeneticAlgorithm.TypeGALookup(tLookup.EnableMinAPR, tLookup.MinAPR, tLookup.EnableMinPPT, tLookup.MinPPT, _
                    tLookup.EnableMinHitRate, tLookup.MinHitRate, tLookup.EnableMinHits, tLookup.MinHits, _
                    tLookup.EnableMaxDeviation, tLookup.MaxDeviation, tLookup.EnableMinSNR, tLookup.MinSNR, _
                    tLookup.EnableMinWildersRisk, tLookup.MinWildersRisk, tLookup.EnableMinExcursion, tLookup.MinExcursion, _
                    tLookup.EnableMinBarsInTrade, tLookup.MinBarsInTrade, tLookup.EnableMaxBarsInTrade, tLookup.MaxBarsInTrade, _
                    tLookup.EnableMinNumActiveGenes, tLookup.MinNumActiveGenes, tLookup.EnableMaxNumActiveGenes, tLookup.MaxNumActiveGenes, _
                    tLookup.EnableMinUniqueness, tLookup.MinUniqueness, tLookup.AutomaticAdjustment, tLookup.AutomaticMetric, moGeneticAlgorithm.DesiredSignals)
                bResultsChanged = True
                bRefreshGui = True
            End If

            If colList.Contains("FilterPPT") Then
                ' FilterPPT is stored on the engine as FilterProfit and fills the lookup's MinPPT
                ' pair, the third and fourth constructor arguments.
                moGeneticAlgorithm.FilterProfit = CSng(colList("FilterPPT"))
                ' Setting a filter value always enables that filter in the lookup. The remaining
                ' filter keys below follow the same rule, each for its own field.
                tLookup = New CGeneticAlgorithm.TypeGALookup(tLookup.EnableMinAPR, tLookup.MinAPR, True, moGeneticAlgorithm.FilterProfit, _
                    tLookup.EnableMinHitRate, tLookup.MinHitRate, tLookup.EnableMinHits, tLookup.MinHits, _
                    tLookup.EnableMaxDeviation, tLookup.MaxDeviation, tLookup.EnableMinSNR, tLookup.MinSNR, _
                    tLookup.EnableMinWildersRisk, tLookup.MinWildersRisk, tLookup.EnableMinExcursion, tLookup.MinExcursion, _
                    tLookup.EnableMinBarsInTrade, tLookup.MinBarsInTrade, tLookup.EnableMaxBarsInTrade, tLookup.MaxBarsInTrade, _
                    tLookup.EnableMinNumActiveGenes, tLookup.MinNumActiveGenes, tLookup.EnableMaxNumActiveGenes, tLookup.MaxNumActiveGenes, _
                    tLookup.EnableMinUniqueness, tLookup.MinUniqueness, tLookup.AutomaticAdjustment, tLookup.AutomaticMetric, tLookup.DesiredSignals)
                bResultsChanged = True
                bRefreshGui = True
            End If

            ' Each rebuild starts from the current tLookup, so several filter keys in one call add
            ' up. FilterPPT and FilterHitRate together leave both filters enabled with their new
            ' values.
            If colList.Contains("FilterHitRate") Then
                moGeneticAlgorithm.FilterHitRate = CSng(colList("FilterHitRate"))
                tLookup = New CGeneticAlgorithm.TypeGALookup(tLookup.EnableMinAPR, tLookup.MinAPR, tLookup.EnableMinPPT, tLookup.MinPPT, _
                    True, moGeneticAlgorithm.FilterHitRate, tLookup.EnableMinHits, tLookup.MinHits, _
                    tLookup.EnableMaxDeviation, tLookup.MaxDeviation, tLookup.EnableMinSNR, tLookup.MinSNR, _
                    tLookup.EnableMinWildersRisk, tLookup.MinWildersRisk, tLookup.EnableMinExcursion, tLookup.MinExcursion, _
                    tLookup.EnableMinBarsInTrade, tLookup.MinBarsInTrade, tLookup.EnableMaxBarsInTrade, tLookup.MaxBarsInTrade, _
                    tLookup.EnableMinNumActiveGenes, tLookup.MinNumActiveGenes, tLookup.EnableMaxNumActiveGenes, tLookup.MaxNumActiveGenes, _
                    tLookup.EnableMinUniqueness, tLookup.MinUniqueness, tLookup.AutomaticAdjustment, tLookup.AutomaticMetric, tLookup.DesiredSignals)
                bResultsChanged = True
                bRefreshGui = True
            End If

            If colList.Contains("FilterAPR") Then
                ' FilterAPR fills the first pair of constructor arguments, EnableMinAPR and
                ' MinAPR.
                moGeneticAlgorithm.FilterAPR = CSng(colList("FilterAPR"))
                tLookup = New CGeneticAlgorithm.TypeGALookup(True, moGeneticAlgorithm.FilterAPR, tLookup.EnableMinPPT, tLookup.MinPPT, _
                    tLookup.EnableMinHitRate, tLookup.MinHitRate, tLookup.EnableMinHits, tLookup.MinHits, _
                    tLookup.EnableMaxDeviation, tLookup.MaxDeviation, tLookup.EnableMinSNR, tLookup.MinSNR, _
                    tLookup.EnableMinWildersRisk, tLookup.MinWildersRisk, tLookup.EnableMinExcursion, tLookup.MinExcursion, _
                    tLookup.EnableMinBarsInTrade, tLookup.MinBarsInTrade, tLookup.EnableMaxBarsInTrade, tLookup.MaxBarsInTrade, _
                    tLookup.EnableMinNumActiveGenes, tLookup.MinNumActiveGenes, tLookup.EnableMaxNumActiveGenes, tLookup.MaxNumActiveGenes, _
                    tLookup.EnableMinUniqueness, tLookup.MinUniqueness, tLookup.AutomaticAdjustment, tLookup.AutomaticMetric, tLookup.DesiredSignals)
                bResultsChanged = True
                bRefreshGui = True
            End If

            If colList.Contains("FilterHits") Then
                ' FilterHits is converted with CInt, so 12.5 becomes 12 and 13.5 becomes 14 before
                ' it reaches the engine and the lookup.
                moGeneticAlgorithm.FilterHits = CInt(colList("FilterHits"))
                tLookup = New CGeneticAlgorithm.TypeGALookup(tLookup.EnableMinAPR, tLookup.MinAPR, tLookup.EnableMinPPT, tLookup.MinPPT, _
                    tLookup.EnableMinHitRate, tLookup.MinHitRate, True, moGeneticAlgorithm.FilterHits, _
                    tLookup.EnableMaxDeviation, tLookup.MaxDeviation, tLookup.EnableMinSNR, tLookup.MinSNR, _
                    tLookup.EnableMinWildersRisk, tLookup.MinWildersRisk, tLookup.EnableMinExcursion, tLookup.MinExcursion, _
                    tLookup.EnableMinBarsInTrade, tLookup.MinBarsInTrade, tLookup.EnableMaxBarsInTrade, tLookup.MaxBarsInTrade, _
                    tLookup.EnableMinNumActiveGenes, tLookup.MinNumActiveGenes, tLookup.EnableMaxNumActiveGenes, tLookup.MaxNumActiveGenes, _
                    tLookup.EnableMinUniqueness, tLookup.MinUniqueness, tLookup.AutomaticAdjustment, tLookup.AutomaticMetric, tLookup.DesiredSignals)
                bResultsChanged = True
                bRefreshGui = True
            End If

            If colList.Contains("FilterStDeviation") Then
                ' FilterStDeviation is stored on the engine as FilterStdDev and fills the
                ' MaxDeviation pair, the fifth and sixth constructor arguments.
                moGeneticAlgorithm.FilterStdDev = CSng(colList("FilterStDeviation"))
                tLookup = New CGeneticAlgorithm.TypeGALookup(tLookup.EnableMinAPR, tLookup.MinAPR, tLookup.EnableMinPPT, tLookup.MinPPT, _
                    tLookup.EnableMinHitRate, tLookup.MinHitRate, tLookup.EnableMinHits, tLookup.MinHits, _
                    True, moGeneticAlgorithm.FilterStdDev, tLookup.EnableMinSNR, tLookup.MinSNR, _
                    tLookup.EnableMinWildersRisk, tLookup.MinWildersRisk, tLookup.EnableMinExcursion, tLookup.MinExcursion, _
                    tLookup.EnableMinBarsInTrade, tLookup.MinBarsInTrade, tLookup.EnableMaxBarsInTrade, tLookup.MaxBarsInTrade, _
                    tLookup.EnableMinNumActiveGenes, tLookup.MinNumActiveGenes, tLookup.EnableMaxNumActiveGenes, tLookup.MaxNumActiveGenes, _
                    tLookup.EnableMinUniqueness, tLookup.MinUniqueness, tLookup.AutomaticAdjustment, tLookup.AutomaticMetric, tLookup.DesiredSignals)
                bResultsChanged = True
                bRefreshGui = True
            End If

            If colList.Contains("FilterUniqueness") Then
                ' FilterUniqueness fills the last filter pair, which comes just before the
                ' automatic-adjustment flag, the metric and the desired signal count.
                moGeneticAlgorithm.FilterMinUniqueness = CSng(colList("FilterUniqueness"))
                tLookup = New CGeneticAlgorithm.TypeGALookup(tLookup.EnableMinAPR, tLookup.MinAPR, tLookup.EnableMinPPT, tLookup.MinPPT, _
                    tLookup.EnableMinHitRate, tLookup.MinHitRate, tLookup.EnableMinHits, tLookup.MinHits, _
                    tLookup.EnableMaxDeviation, tLookup.MaxDeviation, tLookup.EnableMinSNR, tLookup.MinSNR, _
                    tLookup.EnableMinWildersRisk, tLookup.MinWildersRisk, tLookup.EnableMinExcursion, tLookup.MinExcursion, _
                    tLookup.EnableMinBarsInTrade, tLookup.MinBarsInTrade, tLookup.EnableMaxBarsInTrade, tLookup.MaxBarsInTrade, _
                    tLookup.EnableMinNumActiveGenes, tLookup.MinNumActiveGenes, tLookup.EnableMaxNumActiveGenes, tLookup.MaxNumActiveGenes, _
                    True, moGeneticAlgorithm.FilterMinUniqueness, tLookup.AutomaticAdjustment, tLookup.AutomaticMetric, tLookup.DesiredSignals)
                bResultsChanged = True
                bRefreshGui = True
            End If

            If colList.Contains("FilterSNR") Then
                ' FilterSNR is stored as FilterMinSNR and fills the MinSNR pair.
                moGeneticAlgorithm.FilterMinSNR = CSng(colList("FilterSNR"))
                tLookup = New CGeneticAlgorithm.TypeGALookup(tLookup.EnableMinAPR, tLookup.MinAPR, tLookup.EnableMinPPT, tLookup.MinPPT, _
                    tLookup.EnableMinHitRate, tLookup.MinHitRate, tLookup.EnableMinHits, tLookup.MinHits, _
                    tLookup.EnableMaxDeviation, tLookup.MaxDeviation, True, moGeneticAlgorithm.FilterMinSNR, _
                    tLookup.EnableMinWildersRisk, tLookup.MinWildersRisk, tLookup.EnableMinExcursion, tLookup.MinExcursion, _
                    tLookup.EnableMinBarsInTrade, tLookup.MinBarsInTrade, tLookup.EnableMaxBarsInTrade, tLookup.MaxBarsInTrade, _
                    tLookup.EnableMinNumActiveGenes, tLookup.MinNumActiveGenes, tLookup.EnableMaxNumActiveGenes, tLookup.MaxNumActiveGenes, _
                    tLookup.EnableMinUniqueness, tLookup.MinUniqueness, tLookup.AutomaticAdjustment, tLookup.AutomaticMetric, tLookup.DesiredSignals)
                bResultsChanged = True
                bRefreshGui = True
            End If

            If colList.Contains("FilterExcursion") Then
                moGeneticAlgorithm.FilterMinExcursion = CSng(colList("FilterExcursion"))
                tLookup = New CGeneticAlgorithm.TypeGALookup(tLookup.EnableMinAPR, tLookup.MinAPR, tLookup.EnableMinPPT, tLookup.MinPPT, _
                    tLookup.EnableMinHitRate, tLookup.MinHitRate, tLookup.EnableMinHits, tLookup.MinHits, _
                    tLookup.EnableMaxDeviation, tLookup.MaxDeviation, tLookup.EnableMinSNR, tLookup.MinSNR, _
                    tLookup.EnableMinWildersRisk, tLookup.MinWildersRisk, True, moGeneticAlgorithm.FilterMinExcursion, _
                    tLookup.EnableMinBarsInTrade, tLookup.MinBarsInTrade, tLookup.EnableMaxBarsInTrade, tLookup.MaxBarsInTrade, _
                    tLookup.EnableMinNumActiveGenes, tLookup.MinNumActiveGenes, tLookup.EnableMaxNumActiveGenes, tLookup.MaxNumActiveGenes, _
                    tLookup.EnableMinUniqueness, tLookup.MinUniqueness, tLookup.AutomaticAdjustment, tLookup.AutomaticMetric, tLookup.DesiredSignals)
                bResultsChanged = True
                bRefreshGui = True
            End If

            If colList.Contains("FilterWildersRisk") Then
                ' FilterWildersRisk fills the MinWildersRisk pair. In the constructor that pair
                ' comes before the excursion pair, although its key is handled after
                ' FilterExcursion.
                moGeneticAlgorithm.FilterMinWildersRisk = CSng(colList("FilterWildersRisk"))
                tLookup = New CGeneticAlgorithm.TypeGALookup(tLookup.EnableMinAPR, tLookup.MinAPR, tLookup.EnableMinPPT, tLookup.MinPPT, _
                    tLookup.EnableMinHitRate, tLookup.MinHitRate, tLookup.EnableMinHits, tLookup.MinHits, _
                    tLookup.EnableMaxDeviation, tLookup.MaxDeviation, tLookup.EnableMinSNR, tLookup.MinSNR, _
                    True, moGeneticAlgorithm.FilterMinWildersRisk, tLookup.EnableMinExcursion, tLookup.MinExcursion, _
                    tLookup.EnableMinBarsInTrade, tLookup.MinBarsInTrade, tLookup.EnableMaxBarsInTrade, tLookup.MaxBarsInTrade, _
                    tLookup.EnableMinNumActiveGenes, tLookup.MinNumActiveGenes, tLookup.EnableMaxNumActiveGenes, tLookup.MaxNumActiveGenes, _
                    tLookup.EnableMinUniqueness, tLookup.MinUniqueness, tLookup.AutomaticAdjustment, tLookup.AutomaticMetric, tLookup.DesiredSignals)
                bResultsChanged = True
                bRefreshGui = True
            End If

            If colList.Contains("FilterMinActiveGenes") Then
                ' The active-gene limits use CInt, so a list value of 4.5 reaches the engine as 4.
                moGeneticAlgorithm.FilterMinNumActiveGenes = CInt(colList("FilterMinActiveGenes"))
                tLookup = New CGeneticAlgorithm.TypeGALookup(tLookup.EnableMinAPR, tLookup.MinAPR, tLookup.EnableMinPPT, tLookup.MinPPT, _
                    tLookup.EnableMinHitRate, tLookup.MinHitRate, tLookup.EnableMinHits, tLookup.MinHits, _
                    tLookup.EnableMaxDeviation, tLookup.MaxDeviation, tLookup.EnableMinSNR, tLookup.MinSNR, _
                    tLookup.EnableMinWildersRisk, tLookup.MinWildersRisk, tLookup.EnableMinExcursion, tLookup.MinExcursion, _
                    tLookup.EnableMinBarsInTrade, tLookup.MinBarsInTrade, tLookup.EnableMaxBarsInTrade, tLookup.MaxBarsInTrade, _
                    True, moGeneticAlgorithm.FilterMinNumActiveGenes, tLookup.EnableMaxNumActiveGenes, tLookup.MaxNumActiveGenes, _
                    tLookup.EnableMinUniqueness, tLookup.MinUniqueness, tLookup.AutomaticAdjustment, tLookup.AutomaticMetric, tLookup.DesiredSignals)
                bResultsChanged = True
                bRefreshGui = True
            End If

            If colList.Contains("FilterMaxActiveGenes") Then
                moGeneticAlgorithm.FilterMaxNumActiveGenes = CInt(colList("FilterMaxActiveGenes"))
                tLookup = New CGeneticAlgorithm.TypeGALookup(tLookup.EnableMinAPR, tLookup.MinAPR, tLookup.EnableMinPPT, tLookup.MinPPT, _
                    tLookup.EnableMinHitRate, tLookup.MinHitRate, tLookup.EnableMinHits, tLookup.MinHits, _
                    tLookup.EnableMaxDeviation, tLookup.MaxDeviation, tLookup.EnableMinSNR, tLookup.MinSNR, _
                    tLookup.EnableMinWildersRisk, tLookup.MinWildersRisk, tLookup.EnableMinExcursion, tLookup.MinExcursion, _
                    tLookup.EnableMinBarsInTrade, tLookup.MinBarsInTrade, tLookup.EnableMaxBarsInTrade, tLookup.MaxBarsInTrade, _
                    tLookup.EnableMinNumActiveGenes, tLookup.MinNumActiveGenes, True, moGeneticAlgorithm.FilterMaxNumActiveGenes, _
                    tLookup.EnableMinUniqueness, tLookup.MinUniqueness, tLookup.AutomaticAdjustment, tLookup.AutomaticMetric, tLookup.DesiredSignals)
                bResultsChanged = True
                bRefreshGui = True
            End If

            If colList.Contains("FilterMinBarsInTrade") Then
                ' The minimum bars in trade use CSng, while the maximum below uses CInt. A value
                ' of 3.6 is kept as 3.6 for the minimum but becomes 4 for the maximum.
                moGeneticAlgorithm.FilterMinBarsInTrade = CSng(colList("FilterMinBarsInTrade"))
                tLookup = New CGeneticAlgorithm.TypeGALookup(tLookup.EnableMinAPR, tLookup.MinAPR, tLookup.EnableMinPPT, tLookup.MinPPT, _
                    tLookup.EnableMinHitRate, tLookup.MinHitRate, tLookup.EnableMinHits, tLookup.MinHits, _
                    tLookup.EnableMaxDeviation, tLookup.MaxDeviation, tLookup.EnableMinSNR, tLookup.MinSNR, _
                    tLookup.EnableMinWildersRisk, tLookup.MinWildersRisk, tLookup.EnableMinExcursion, tLookup.MinExcursion, _
                    True, moGeneticAlgorithm.FilterMinBarsInTrade, tLookup.EnableMaxBarsInTrade, tLookup.MaxBarsInTrade, _
                    tLookup.EnableMinNumActiveGenes, tLookup.MinNumActiveGenes, tLookup.EnableMaxNumActiveGenes, tLookup.MaxNumActiveGenes, _
                    tLookup.EnableMinUniqueness, tLookup.MinUniqueness, tLookup.AutomaticAdjustment, tLookup.AutomaticMetric, tLookup.DesiredSignals)
                bResultsChanged = True
                bRefreshGui = True
            End If

            If colList.Contains("FilterMaxBarsInTrade") Then
                moGeneticAlgorithm.FilterMaxBarsInTrade = CInt(colList("FilterMaxBarsInTrade"))
                tLookup = New CGeneticAlgorithm.TypeGALookup(tLookup.EnableMinAPR, tLookup.MinAPR, tLookup.EnableMinPPT, tLookup.MinPPT, _
                    tLookup.EnableMinHitRate, tLookup.MinHitRate, tLookup.EnableMinHits, tLookup.MinHits, _
                    tLookup.EnableMaxDeviation, tLookup.MaxDeviation, tLookup.EnableMinSNR, tLookup.MinSNR, _
                    tLookup.EnableMinWildersRisk, tLookup.MinWildersRisk, tLookup.EnableMinExcursion, tLookup.MinExcursion, _
                    tLookup.EnableMinBarsInTrade, tLookup.MinBarsInTrade, True, moGeneticAlgorithm.FilterMaxBarsInTrade, _
                    tLookup.EnableMinNumActiveGenes, tLookup.MinNumActiveGenes, tLookup.EnableMaxNumActiveGenes, tLookup.MaxNumActiveGenes, _
                    tLookup.EnableMinUniqueness, tLookup.MinUniqueness, tLookup.AutomaticAdjustment, tLookup.AutomaticMetric, tLookup.DesiredSignals)
                bResultsChanged = True
                bRefreshGui = True
            End If

            ' Builds a new collection holding only the genes named by a "Gene n" key, with n
            ' counted from 1. A gene without a key is left out of the new collection. When no gene
            ' key is present at all, mcolGenes is left as it was.
            For lGene = 1 To mcolGenes.Count
                ' The key must be "Gene " followed by the plain number with no padding, as
                ' GetParameterList builds it. "Gene 01" never matches.
                If colList.Contains("Gene " + CStr(lGene)) Then
                    ' The collection is created only on the first match. A list with no gene keys
                    ' therefore cannot replace the gene list with an empty one.
                    If coll Is Nothing Then coll = New Collection
                    ' A switch value that cannot be converted throws here. By then the filter
                    ' settings are applied, but mcolGenes has not been replaced, so the gene list
                    ' stays as it was and no preset write-back happens.
                    bEnable = CBool(colList("Gene " + CStr(lGene)))
                    ' The gene is read from the old list by its original position. The same
                    ' position is recorded in aiPrevGenes just below.
                    tiGene = CType(mcolGenes(lGene), OSUtility.TypeInput)
                    ' One switch drives both directions: enabling a gene clears both its long and
                    ' short disable flags, and disabling it sets both.
                    tiGene.bDisabledLong = Not bEnable
                    tiGene.bDisabledShort = Not bEnable
                    ' ReDim Preserve grows the array by one slot for each kept gene, so after n
                    ' kept genes it has indices 0 to n - 1.
                    ReDim Preserve aiPrevGenes(lGeneCnt)
                    aiPrevGenes(lGeneCnt) = lGene
                    ' The new collection is numbered from 1 in the order genes are added, so
                    ' positions shift. With keys only for genes 2 and 5, old gene 5 becomes item
                    ' 2, and the next GetParameterList reports only "Gene 1" and "Gene 2".
                    coll.Add(tiGene)
                    lGeneCnt += 1
                End If
            Next lGene

            If Not coll Is Nothing Then
                ' The edited entries go into the new collection, and that collection replaces
                ' mcolGenes. This is how the enable changes take effect.
                mcolGenes = coll
                bRefreshGui = True
            End If

            ' Target, constraint, validation and tuning keys are applied only when this
            ' authorization check passes. Otherwise they are ignored without any error.
            If goSecurity.AuthorizedStrategyWizard5() Then
                If colList.Contains("Target Calculation") Then
                    ' Target Calculation is stored on the engine as FitnessType, using the integer
                    ' as given.
                    moGeneticAlgorithm.FitnessType = CInt(colList("Target Calculation"))
                    ' Every key in this block sets bDoTraining. Applying any one of them marks the
                    ' training as out of date.
                    bDoTraining = True
                End If

                If colList.Contains("Target") Then
                    ' CInt rounds the value first, so 1.5 becomes 2 and selects the trade plan.
                    Dim nTarget As Integer = CInt(colList("Target"))

                    ' 0 selects the N-bar stop, 1 selects the NPP stop, and 2 turns off both stops
                    ' in favour of the trade plan. Any other value leaves the stops and the
                    ' trade-plan flag unchanged, but training is still flagged.
                    Select Case nTarget
                        Case 0
                            ' After a matched value, at most one stop is enabled: cases 0 and 1
                            ' each turn one stop on and the other off, and case 2 turns both off.
                            moStopNBar.Enabled = True
                            moStopNPP.Enabled = False
                            mbTradePlan = False
                        Case 1
                            moStopNBar.Enabled = False
                            moStopNPP.Enabled = True
                            mbTradePlan = False
                        Case 2
                            moStopNBar.Enabled = False
                            moStopNPP.Enabled = False
                            mbTradePlan = True
                    End Select

                    bDoTraining = True
                End If

                If colList.Contains("Target Number of Bars") Then
                    ' Only the first parameter of the N-bar stop is set here.
                    moStopNBar.ParameterValue(0) = CInt(colList("Target Number of Bars"))
                    bDoTraining = True
                End If

                If colList.Contains("Target NPP Term") Then
                    ' The incoming integer is cast straight to the term enumeration.
                    moStopNPP.Term = CType(CInt(colList("Target NPP Term")), enuTerm)
                    bDoTraining = True
                End If

                If colList.Contains("Penalty") Then
                    moGeneticAlgorithm.PenaltyFunction = CBool(colList("Penalty"))
                    bDoTraining = True
                End If

                ' Penalty and Penalty Multiplier are independent keys. A multiplier applied
                ' without Penalty leaves the engine's penalty switch as it was. Weighting and
                ' Weighting Coefficient below behave the same way.
                If colList.Contains("Penalty Multiplier") Then
                    moGeneticAlgorithm.PenaltyMultiplier = CSng(colList("Penalty Multiplier"))
                    bDoTraining = True
                End If

                If colList.Contains("Weighting") Then
                    moGeneticAlgorithm.RecencyWeighting = CBool(colList("Weighting"))
                    bDoTraining = True
                End If

                If colList.Contains("Weighting Coefficient") Then
                    moGeneticAlgorithm.WeightingCoefficient = CSng(colList("Weighting Coefficient"))
                    bDoTraining = True
                End If

                If colList.Contains("Dynamic") Then
                    ' The new mode takes effect for the trained-date guard only on the next call.
                    ' This call has already passed that guard, and has already rewritten the
                    ' statistics, under the old mode.
                    moGeneticAlgorithm.Dynamic = CBool(colList("Dynamic"))
                    bDoTraining = True
                End If

                If colList.Contains("DynamicInterval") Then
                    ' DynamicInterval is stored on the engine as DynamicStep, and BarsPrior below
                    ' is stored as BarsPriorTo.
                    moGeneticAlgorithm.DynamicStep = CInt(colList("DynamicInterval"))
                    bDoTraining = True
                End If

                If colList.Contains("BarsPrior") Then
                    moGeneticAlgorithm.BarsPriorTo = CInt(colList("BarsPrior"))
                    bDoTraining = True
                End If

                If colList.Contains("Backtest") Then
                    ' The incoming key is phrased as "backtest", so it is inverted into
                    ' DataPeriod. A true Backtest sets DataPeriod to False.
                    moGeneticAlgorithm.DataPeriod = Not CBool(colList("Backtest"))
                    bDoTraining = True
                End If

                ' Each constraint has its own enable key and value key. Either can arrive alone,
                ' and the other keeps its current value on the engine.
                If colList.Contains("ReqProfit") Then
                    moGeneticAlgorithm.ConstraintMinProfitEnabled = CBool(colList("ReqProfit"))
                    bDoTraining = True
                End If

                If colList.Contains("MinProfit") Then
                    moGeneticAlgorithm.ConstraintMinProfit = CSng(colList("MinProfit"))
                    bDoTraining = True
                End If

                If colList.Contains("ReqHitRate") Then
                    moGeneticAlgorithm.ConstraintMinHitRateEnabled = CBool(colList("ReqHitRate"))
                    bDoTraining = True
                End If

                If colList.Contains("MinHitRate") Then
                    moGeneticAlgorithm.ConstraintMinHitRate = CSng(colList("MinHitRate"))
                    bDoTraining = True
                End If

                If colList.Contains("MinHRProfit") Then
                    ' MinHRProfit has no enable key of its own in this method.
                    moGeneticAlgorithm.ConstraintMinHRProfit = CSng(colList("MinHRProfit"))
                    bDoTraining = True
                End If

                If colList.Contains("ReqAPR") Then
                    moGeneticAlgorithm.ConstraintMinAPREnabled = CBool(colList("ReqAPR"))
                    bDoTraining = True
                End If

                If colList.Contains("MinAPR") Then
                    moGeneticAlgorithm.ConstraintMinAPR = CSng(colList("MinAPR"))
                    bDoTraining = True
                End If

                If colList.Contains("ReqMinHits") Then
                    moGeneticAlgorithm.ConstraintMinHitsEnabled = CBool(colList("ReqMinHits"))
                    bDoTraining = True
                End If

                If colList.Contains("MinHits") Then
                    moGeneticAlgorithm.ConstraintMinHits = CInt(colList("MinHits"))
                    bDoTraining = True
                End If

                If colList.Contains("ReqMaxHits") Then
                    moGeneticAlgorithm.ConstraintMaxHitsEnabled = CBool(colList("ReqMaxHits"))
                    bDoTraining = True
                End If

                If colList.Contains("MaxHits") Then
                    moGeneticAlgorithm.ConstraintMaxHits = CInt(colList("MaxHits"))
                    bDoTraining = True
                End If

                If colList.Contains("ReqUniqueness") Then
                    moGeneticAlgorithm.ConstraintMinUniquenessEnabled = CBool(colList("ReqUniqueness"))
                    bDoTraining = True
                End If

                If colList.Contains("Uniqueness") Then
                    moGeneticAlgorithm.ConstraintMinUniqueness = CSng(colList("Uniqueness"))
                    bDoTraining = True
                End If

                ' The keys from here through AutomaticConstraintTuning are not among the names
                ' GetParameterList lists, so only a caller that builds its own list sets them.
                If colList.Contains("ConstraintMinEC") Then
                    moGeneticAlgorithm.ConstraintMinEC = CSng(colList("ConstraintMinEC"))
                    bDoTraining = True
                End If

                If colList.Contains("ConstraintMinECEnabled") Then
                    moGeneticAlgorithm.ConstraintMinECEnabled = CBool(colList("ConstraintMinECEnabled"))
                    bDoTraining = True
                End If

                If colList.Contains("ECMaxPositions") Then
                    moGeneticAlgorithm.ECMaxPositions = CInt(colList("ECMaxPositions"))
                    bDoTraining = True
                End If
                If colList.Contains("AutomaticConstraintTuning") Then
                    moGeneticAlgorithm.AutomaticConstraintTuning = CBool(colList("AutomaticConstraintTuning"))
                    bDoTraining = True
                End If

                If colList.Contains("Automatic") Then
                    ' Automatic is a separate engine property from AutomaticAdjustment, which is
                    ' set by FilterAutoAdjust, and from AutomaticConstraintTuning just above.
                    moGeneticAlgorithm.Automatic = CBool(colList("Automatic"))
                    bDoTraining = True
                End If


                If colList.Contains("DontCare") Then
                    moGeneticAlgorithm.DontCare = CBool(colList("DontCare"))
                    bDoTraining = True
                End If

                If colList.Contains("FrequencyDomain") Then
                    moGeneticAlgorithm.FrequencyDomain = CBool(colList("FrequencyDomain"))
                    bDoTraining = True
                End If

                If colList.Contains("CombineHits") Then
                    moGeneticAlgorithm.CombineHits = CBool(colList("CombineHits"))
                    bDoTraining = True
                End If

                ' CombineUpToExit is another key that GetParameterList never lists.
                If colList.Contains("CombineUpToExit") Then
                    moGeneticAlgorithm.CombineUpToExit = CBool(colList("CombineUpToExit"))
                    bDoTraining = True
                End If

                If colList.Contains("MinGenes") Then
                    moGeneticAlgorithm.ConstraintMinNumActiveGenes = CInt(colList("MinGenes"))
                    bDoTraining = True
                End If

                If colList.Contains("MaxGenes") Then
                    moGeneticAlgorithm.ConstraintMaxNumActiveGenes = CInt(colList("MaxGenes"))
                    bDoTraining = True
                End If

                If colList.Contains("MaxGenesEnabled") Then
                    moGeneticAlgorithm.ConstraintMaxGenesEnabled = CBool(colList("MaxGenesEnabled"))
                    bDoTraining = True
                End If

                If colList.Contains("NumRules") Then
                    ' CShort throws OverflowException for values outside -32768 to 32767. That
                    ' ends the call with the earlier settings already applied and no settings save
                    ' made.
                    moGeneticAlgorithm.NoOfRules = CShort(colList("NumRules"))
                    bDoTraining = True
                End If

                If colList.Contains("Discretization") Then
                    moGeneticAlgorithm.Discretization = CShort(colList("Discretization"))
                    bDoTraining = True
                End If

                If colList.Contains("PopulationSize") Then
                    ' PopulationSize and Discretization above are narrowed with CShort in the same
                    ' way, and they are rounded to whole numbers.
                    moGeneticAlgorithm.PopulationSize = CShort(colList("PopulationSize"))
                    bDoTraining = True
                End If

                If colList.Contains("MutationRate") Then
                    ' MutationRate is listed as a Double but is converted with CShort, so a
                    ' fractional rate is rounded to a whole number: 0.5 becomes 0 and 1.5 becomes
                    ' 2.
                    moGeneticAlgorithm.MutationRate = CShort(colList("MutationRate"))
                    bDoTraining = True
                End If

                If colList.Contains("ConsecutiveBars") Then
                    moGeneticAlgorithm.ConsecutiveBars = CInt(colList("ConsecutiveBars"))
                    bDoTraining = True
                End If

                If colList.Contains("Iterations") Then
                    moGeneticAlgorithm.Iterations = CInt(colList("Iterations"))
                    bDoTraining = True
                End If

                If colList.Contains("ReInitPopulation") Then
                    ' ReInitPopulation is stored on the engine as Reinitialize.
                    moGeneticAlgorithm.Reinitialize = CInt(colList("ReInitPopulation"))
                    bDoTraining = True
                End If

                If colList.Contains("KickSurvivorsNumIterations") Then
                    moGeneticAlgorithm.mnEvolve_KickSurvivorsNumIterations = CInt(colList("KickSurvivorsNumIterations"))
                    bDoTraining = True
                End If

                If colList.Contains("KickSurvivorsMinRules") Then
                    moGeneticAlgorithm.mnEvolve_KickSurvivorsMinRules = CInt(colList("KickSurvivorsMinRules"))
                    bDoTraining = True
                End If

                If colList.Contains("RuleCrossoverPercent") Then
                    ' The percent arrives as a whole number and is stored as a fraction. For
                    ' example, 25 becomes 0.25. CInt rounds first, so 12.5 becomes 12 and is
                    ' stored as 0.12.
                    moGeneticAlgorithm.mfEvolve_RuleCrossoverPercent = CInt(colList("RuleCrossoverPercent")) / 100.0F
                    bDoTraining = True
                End If

                If colList.Contains("FilterInTrade") Then
                    ' FilterInTrade sits in the licence-gated block, so it marks training as out
                    ' of date rather than marking the preset results as changed.
                    moGeneticAlgorithm.mbFilterInTrade = CBool(colList("FilterInTrade"))
                    bDoTraining = True
                End If

                If colList.Contains("MinDeltaFitnessPercent") Then
                    ' This uses the same percent-to-fraction conversion. For example, 5 becomes
                    ' 0.05.
                    moGeneticAlgorithm.mfGeneReduction_MinDeltaFitnessPerc = CInt(colList("MinDeltaFitnessPercent")) / 100.0F
                    bDoTraining = True
                End If

                If colList.Contains("DumpGene") Then
                    ' DumpGene is stored on the engine as mbGeneReduction_Log.
                    moGeneticAlgorithm.mbGeneReduction_Log = CBool(colList("DumpGene"))
                    bDoTraining = True
                End If

                If colList.Contains("EnableValidation") Then
                    moGeneticAlgorithm.mbTraining_EnableValidation = CBool(colList("EnableValidation"))
                    bDoTraining = True
                End If

                ' Only the two known data-set methods are accepted here. Any other value leaves
                ' the method unchanged but still flags training.
                If colList.Contains("ValidationMethod") Then
                    ' The value is rounded by CInt before it is compared with the two enumeration
                    ' members, so 1.5 is compared as 2.
                    Select Case CInt(colList("ValidationMethod"))
                        Case CGADataSet.EnumDataSetMethod.enuDefault
                            moGeneticAlgorithm.mnDataSetValidationMethod = CGADataSet.EnumDataSetMethod.enuDefault
                        Case CGADataSet.EnumDataSetMethod.enuTimeSlices
                            moGeneticAlgorithm.mnDataSetValidationMethod = CGADataSet.EnumDataSetMethod.enuTimeSlices
                    End Select
                    bDoTraining = True
                End If

                ' NumValidationDataSets is handled a second time further down with the same key,
                ' so the same value is assigned twice to the same field.
                If colList.Contains("NumValidationDataSets") Then
                    moGeneticAlgorithm.mnNumValidationDataSets = CInt(colList("NumValidationDataSets"))
                    bDoTraining = True
                End If

                If colList.Contains("ValidationPeriodsNumBars") Then
                    moGeneticAlgorithm.mnValidateNumBars = CInt(colList("ValidationPeriodsNumBars"))
                    bDoTraining = True
                End If

                ' Each tuning count here is stored with CInt, and each key sets no other state
                ' besides marking training.
                If colList.Contains("MinRulesFoundToEnableTuning") Then
                    moGeneticAlgorithm.mnTuning_MinRulesFoundToEnableTuning = CInt(colList("MinRulesFoundToEnableTuning"))
                    bDoTraining = True
                End If

                If colList.Contains("DeltaRules") Then
                    moGeneticAlgorithm.mnTuning_DeltaRules = CInt(colList("DeltaRules"))
                    bDoTraining = True
                End If

                If colList.Contains("DeltaIterations") Then
                    moGeneticAlgorithm.mnTuning_DeltaIterations = CInt(colList("DeltaIterations"))
                    bDoTraining = True
                End If

                If colList.Contains("PopulationIndex") Then
                    moGeneticAlgorithm.mnTuning_PopulationIndex = CInt(colList("PopulationIndex"))
                    bDoTraining = True
                End If

                If colList.Contains("RestoreAfterNIterations") Then
                    moGeneticAlgorithm.mnTuning_RestoreAfterNIterations = CInt(colList("RestoreAfterNIterations"))
                    bDoTraining = True
                End If

                ' The Tune flags are independent switches, and each is copied straight from its
                ' own key.
                If colList.Contains("TunePPT") Then
                    moGeneticAlgorithm.mbTuning_TunePPT = CBool(colList("TunePPT"))
                    bDoTraining = True
                End If

                If colList.Contains("TuneHR") Then
                    moGeneticAlgorithm.mbTuning_TuneHR = CBool(colList("TuneHR"))
                    bDoTraining = True
                End If

                If colList.Contains("TuneEC") Then
                    moGeneticAlgorithm.mbTuning_TuneEC = CBool(colList("TuneEC"))
                    bDoTraining = True
                End If

                If colList.Contains("TuneAPR") Then
                    moGeneticAlgorithm.mbTuning_TuneAPR = CBool(colList("TuneAPR"))
                    bDoTraining = True
                End If

                If colList.Contains("TuneUniqueness") Then
                    moGeneticAlgorithm.mbTuning_TuneUniqueness = CBool(colList("TuneUniqueness"))
                    bDoTraining = True
                End If

                If colList.Contains("TuneHits") Then
                    moGeneticAlgorithm.mbTuning_TuneHits = CBool(colList("TuneHits"))
                    bDoTraining = True
                End If

                ' This writes the same field as EnableValidation above. When both keys are
                ' present, this later one wins.
                If colList.Contains("Training_EnableValidation") Then
                    moGeneticAlgorithm.mbTraining_EnableValidation = CBool(colList("Training_EnableValidation"))
                    bDoTraining = True
                End If

                ' This assigns the raw value with no check. It runs after ValidationMethod, so if
                ' both keys are present this one wins.
                If colList.Contains("DataSetValidationMethod") Then
                    moGeneticAlgorithm.mnDataSetValidationMethod = CInt(colList("DataSetValidationMethod"))
                    bDoTraining = True
                End If

                If colList.Contains("NumValidationDataSets") Then
                    moGeneticAlgorithm.mnNumValidationDataSets = CInt(colList("NumValidationDataSets"))
                    bDoTraining = True
                End If

                ' This writes the same field as ValidationPeriodsNumBars above. When both keys are
                ' present, this later one wins.
                If colList.Contains("ValidateNumBars") Then
                    moGeneticAlgorithm.mnValidateNumBars = CInt(colList("ValidateNumBars"))
                    bDoTraining = True
                End If

                If colList.Contains("ValidationTrainingNumBars") Then
                    ' ValidationTrainingNumBars has no earlier counterpart in this block and is
                    ' not listed by GetParameterList.
                    moGeneticAlgorithm.mnValidationTrainingNumBars = CInt(colList("ValidationTrainingNumBars"))
                    bDoTraining = True
                End If

                If colList.Contains("ExploratoryPercent") Then
                    ' This uses the same percent-to-fraction conversion. For example, 40 becomes
                    ' 0.4.
                    moGeneticAlgorithm.mfAutoInputs_ExploratoryPercent = CInt(colList("ExploratoryPercent")) / 100.0F
                    bDoTraining = True
                End If

                If colList.Contains("DeletionMethod") Then
                    ' 0 deletes by the used statistic and 1 does not. Any other value leaves the
                    ' choice unchanged.
                    Select Case CInt(colList("DeletionMethod"))
                        Case 0
                            ' A DeletionMethod of 0 maps to True, so the integer reads as the
                            ' inverse of the stored flag.
                            moGeneticAlgorithm.mbAutoInputs_DeleteByUsedStatistic = True
                        Case 1
                            moGeneticAlgorithm.mbAutoInputs_DeleteByUsedStatistic = False
                    End Select
                    ' Training is flagged even when the value matches neither case.
                    bDoTraining = True
                End If

                If colList.Contains("DebugAutoInput") Then
                    moGeneticAlgorithm.mbAutoInputs_Log = CBool(colList("DebugAutoInput"))
                    bDoTraining = True
                End If
            End If

            ' The edited lookup is stored back into the preset table first. It is then pushed to
            ' the engine from that table, so the engine and the table hold the same values.
            If bResultsChanged Then
                matCannedSettings(mnCannedSetting) = tLookup
                ' Each filter property on the engine is therefore set twice in one call: first
                ' directly when its key is read, then again from the stored preset.
                SetFilterValues(moGeneticAlgorithm, matCannedSettings(mnCannedSetting))
                ' A call can save settings up to three times: here, after a training reset, and at
                ' the end. With CannedLevel, any training key and bResetTraining all present, all
                ' three saves run.
                SaveSettings(msStrategyPath, False)
            End If

            ' Training data is discarded only when a training-related key was applied and the
            ' caller asked for a reset. Otherwise the new settings are kept, but existing training
            ' results stay in place.
            If bDoTraining Then
                If bResetTraining Then
                    ' The reset comes after the preset has been written back and saved, and its
                    ' own save runs straight after it so the cleared state is stored.
                    ResetGAData()
                    SaveSettings(msStrategyPath, False)
                End If
            End If

            ' Gene switches and auto-disable changes take effect in the rule tables and the gene
            ' data tables only here. Those tables are rebuilt for the buy side.
            If bRefreshGui Then
                ' GetRules runs after mcolGenes has been replaced, so it works from only the genes
                ' kept by the gene keys.
                GetRules(Nothing)

                ' The collection passed here is the replaced one, so the data tables are updated
                ' from the kept genes in their new order.
                Call modAIUtils.UpdateAIDataTables(mcolGenes, OSUtility.enuAIType.eGeneticAlgorithm, False, mdtGAGenes, mdtSystemParams)
            End If

            ' This final save is the only one that covers gene switches and auto-disable changes.
            ' Those set bRefreshGui but not bResultsChanged or bDoTraining.
            If bResultsChanged OrElse bDoTraining OrElse bRefreshGui Then
                SaveSettings(msStrategyPath, False)
            End If
            ' The settings date is stamped whenever this point is reached, even if colList held no
            ' known key. The early exits above skip it.
            mdSettingsDate = Now()
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sError)
            ' Inside a Catch block, the Visual Basic runtime fills the Err object from the caught
            ' exception, which is why Err.Number and Err.Description are logged alongside it.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, False)
        End Try
    End Sub

#End Region
End Class
