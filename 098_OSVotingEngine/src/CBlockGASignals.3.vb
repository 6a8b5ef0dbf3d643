Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic

Imports EldeLin.CSystem
Imports EldeLin.CData
Imports OSDataStoreAPI
Imports EldeLin
Imports OSStops

Imports OSVotingEngine.modGAConstants
Imports OSVotingEngine.modSignalConstants
Imports Microsoft.VisualBasic.CallType

Partial Public Class CBlockGASignals
    Inherits CStrategyBlockBase

    ''' <summary>
    ''' Fills colList with each setting name mapped to its field type. SortedList.Add throws
    ''' ArgumentException on a key already present, so the caller must pass a list that holds none
    ''' of these names. SortedList keeps keys in sorted order, not in the order added, so "Gene 10"
    ''' comes before "Gene 2".
    ''' </summary>
    Public Overrides Sub GetParameterList(ByVal colList As System.Collections.SortedList)

        Dim strError As String = ""

        Try
            colList.Add("AutoDisable", enuFieldType.conBoolean)
            colList.Add("PercentDisabled", enuFieldType.conDouble)
            colList.Add("AutoDisableLowest", enuFieldType.conBoolean)
            colList.Add("AutoDisableMetric", enuFieldType.conInteger)

            colList.Add("CannedLevel", enuFieldType.conInteger)

            colList.Add("FilterPPT", enuFieldType.conDouble)
            colList.Add("FilterHitRate", enuFieldType.conDouble)
            colList.Add("FilterAPR", enuFieldType.conDouble)
            colList.Add("FilterHits", enuFieldType.conDouble)
            colList.Add("FilterStDeviation", enuFieldType.conDouble)
            colList.Add("FilterUniqueness", enuFieldType.conDouble)
            colList.Add("FilterSNR", enuFieldType.conDouble)
            colList.Add("FilterExcursion", enuFieldType.conDouble)
            colList.Add("FilterWildersRisk", enuFieldType.conDouble)
            colList.Add("FilterMinActiveGenes", enuFieldType.conDouble)
            colList.Add("FilterMaxActiveGenes", enuFieldType.conDouble)
            colList.Add("FilterMinBarsInTrade", enuFieldType.conDouble)
            colList.Add("FilterMaxBarsInTrade", enuFieldType.conDouble)

            colList.Add("FilterAutoAdjust", enuFieldType.conBoolean)
            colList.Add("FilterMetric", enuFieldType.conInteger)


            colList.Add("FilterDesiredSignals", enuFieldType.conDouble)

            ' Gene switches are numbered from 1 to match the collection's 1-based indexing. Three
            ' genes give "Gene 1" to "Gene 3", and an empty collection adds none.
            For i As Integer = 1 To mcolGenes.Count
                colList.Add("Gene " & i, enuFieldType.conBoolean)
            Next i

            ' Users without the wizard licence get only the entries added above this point. Those
            ' entries stay in the list, and every setting below is left out.
            If goSecurity.AuthorizedStrategyWizard5() = False Then Exit Sub

            ' These keys contain spaces while most others do not, so any code that looks them up
            ' must spell them exactly as written here.
            colList.Add("Target Calculation", enuFieldType.conInteger)
            colList.Add("Target", enuFieldType.conInteger)
            colList.Add("Target Number of Bars", enuFieldType.conInteger)
            colList.Add("Target NPP Term", enuFieldType.conInteger)
            colList.Add("Penalty", enuFieldType.conBoolean)
            colList.Add("Penalty Multiplier", enuFieldType.conDouble)
            colList.Add("Weighting", enuFieldType.conBoolean)
            colList.Add("Weighting Coefficient", enuFieldType.conDouble)
            colList.Add("Dynamic", enuFieldType.conBoolean)
            colList.Add("DynamicInterval", enuFieldType.conInteger)
            colList.Add("BarsPrior", enuFieldType.conInteger)


            colList.Add("Backtest", enuFieldType.conBoolean)
            colList.Add("ReqProfit", enuFieldType.conBoolean)
            colList.Add("MinProfit", enuFieldType.conDouble)
            colList.Add("ReqHitRate", enuFieldType.conBoolean)
            colList.Add("MinHitRate", enuFieldType.conDouble)
            colList.Add("MinHRProfit", enuFieldType.conDouble)

            colList.Add("ReqAPR", enuFieldType.conBoolean)
            colList.Add("MinAPR", enuFieldType.conDouble)

            colList.Add("ReqMinHits", enuFieldType.conBoolean)
            colList.Add("MinHits", enuFieldType.conInteger)
            colList.Add("ReqMaxHits", enuFieldType.conBoolean)
            colList.Add("MaxHits", enuFieldType.conInteger)
            colList.Add("ReqUniqueness", enuFieldType.conBoolean)
            colList.Add("Uniqueness", enuFieldType.conDouble)
            colList.Add("Automatic", enuFieldType.conBoolean)

            colList.Add("DontCare", enuFieldType.conBoolean)

            colList.Add("FrequencyDomain", enuFieldType.conBoolean)
            colList.Add("CombineHits", enuFieldType.conBoolean)

            colList.Add("MinGenes", enuFieldType.conInteger)
            colList.Add("MaxGenes", enuFieldType.conInteger)
            colList.Add("MaxGenesEnabled", enuFieldType.conBoolean)

            colList.Add("NumRules", enuFieldType.conInteger)
            colList.Add("Discretization", enuFieldType.conInteger)
            colList.Add("PopulationSize", enuFieldType.conInteger)
            colList.Add("MutationRate", enuFieldType.conDouble)
            colList.Add("ConsecutiveBars", enuFieldType.conInteger)

            colList.Add("Iterations", enuFieldType.conInteger)
            colList.Add("ReInitPopulation", enuFieldType.conInteger)

            colList.Add("KickSurvivorsNumIterations", enuFieldType.conInteger)
            colList.Add("KickSurvivorsMinRules", enuFieldType.conInteger)

            colList.Add("RuleCrossoverPercent", enuFieldType.conInteger)
            colList.Add("FilterInTrade", enuFieldType.conBoolean)

            colList.Add("MinDeltaFitnessPercent", enuFieldType.conDouble)
            colList.Add("DeletionMethod", enuFieldType.conInteger)
            colList.Add("DumpGene", enuFieldType.conBoolean)
            colList.Add("EnableValidation", enuFieldType.conBoolean)
            colList.Add("ValidationMethod", enuFieldType.conInteger)
            colList.Add("NumValidationDataSets", enuFieldType.conInteger)
            colList.Add("ValidationPeriodsNumBars", enuFieldType.conInteger)


            colList.Add("MinRulesFoundToEnableTuning", enuFieldType.conInteger)
            colList.Add("DeltaRules", enuFieldType.conInteger)
            colList.Add("DeltaIterations", enuFieldType.conInteger)
            colList.Add("PopulationIndex", enuFieldType.conInteger)
            colList.Add("RestoreAfterNIterations", enuFieldType.conInteger)

            colList.Add("TunePPT", enuFieldType.conBoolean)
            colList.Add("TuneHR", enuFieldType.conBoolean)
            colList.Add("TuneEC", enuFieldType.conBoolean)
            colList.Add("TuneAPR", enuFieldType.conBoolean)
            colList.Add("TuneUniqueness", enuFieldType.conBoolean)
            colList.Add("TuneHits", enuFieldType.conBoolean)
            colList.Add("ExploratoryPercent", enuFieldType.conInteger)

            colList.Add("DebugAutoInput", enuFieldType.conBoolean)

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), strError)
            ' The error is logged and not rethrown, so the caller gets back a list holding only
            ' the entries added before the failure.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + strError, False)
        End Try
    End Sub

End Class
