' Reports every setting the genetic-algorithm signal block accepts into a sorted list supplied by
' the caller, pairing each name with its field type. The gene part of the list has one boolean
' switch per entry of mcolGenes, so its length depends on how many genes the block holds at call
' time. A licence check splits the names into a base group and a second group of target,
' constraint, validation and tuning settings. SetParameters in the same class reads these names
' back as keys, and it also accepts a few keys never offered here, such as ConstraintMinEC and
' CombineUpToExit.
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

        ' strError starts empty and is handed to FilterNativeException in the Catch filter.
        ' Whatever text it holds then is appended to the logged stack trace under the
        ' native-exception heading.
        Dim strError As String = ""

        ' An exception is caught only when FilterNativeException returns True. If it returns
        ' False, the exception leaves this method, and the caller still holds every entry added
        ' before the failing Add.
        Try
            ' These four keys form the auto-disable group. In SetParameters each one marks the
            ' settings as changed, which rewrites the saved gene statistics.
            colList.Add("AutoDisable", enuFieldType.enuFieldTypeBoolean)
            colList.Add("PercentDisabled", enuFieldType.enuFieldTypeDouble)
            colList.Add("AutoDisableLowest", enuFieldType.enuFieldTypeBoolean)
            colList.Add("AutoDisableMetric", enuFieldType.enuFieldTypeLong)

            ' SetParameters uses CannedLevel as the index of the entry in the preset filter table
            ' matCannedSettings that its filter edits apply to.
            colList.Add("CannedLevel", enuFieldType.enuFieldTypeLong)

            ' Every filter value is declared as a Double here. SetParameters converts FilterHits,
            ' FilterMinActiveGenes, FilterMaxActiveGenes and FilterMaxBarsInTrade with CInt and
            ' the rest with CSng, so an entry of 2.5 for FilterHits reaches the engine as 2.
            colList.Add("FilterPPT", enuFieldType.enuFieldTypeDouble)
            colList.Add("FilterHitRate", enuFieldType.enuFieldTypeDouble)
            colList.Add("FilterAPR", enuFieldType.enuFieldTypeDouble)
            colList.Add("FilterHits", enuFieldType.enuFieldTypeDouble)
            colList.Add("FilterStDeviation", enuFieldType.enuFieldTypeDouble)
            colList.Add("FilterUniqueness", enuFieldType.enuFieldTypeDouble)
            colList.Add("FilterSNR", enuFieldType.enuFieldTypeDouble)
            colList.Add("FilterExcursion", enuFieldType.enuFieldTypeDouble)
            colList.Add("FilterWildersRisk", enuFieldType.enuFieldTypeDouble)
            colList.Add("FilterMinActiveGenes", enuFieldType.enuFieldTypeDouble)
            colList.Add("FilterMaxActiveGenes", enuFieldType.enuFieldTypeDouble)
            colList.Add("FilterMinBarsInTrade", enuFieldType.enuFieldTypeDouble)
            colList.Add("FilterMaxBarsInTrade", enuFieldType.enuFieldTypeDouble)

            colList.Add("FilterAutoAdjust", enuFieldType.enuFieldTypeBoolean)
            ' SetParameters casts FilterMetric to the lookup-type enumeration and reads it before
            ' the individual filter keys.
            colList.Add("FilterMetric", enuFieldType.enuFieldTypeLong)


            colList.Add("FilterDesiredSignals", enuFieldType.enuFieldTypeDouble)

            ' Gene switches are numbered from 1 to match the collection's 1-based indexing. Three
            ' genes give "Gene 1" to "Gene 3", and an empty collection adds none.
            For i As Integer = 1 To mcolGenes.Count
                ' The name is the text "Gene " joined with the number, with no padding.
                ' SetParameters looks each gene up with the same text, so the two must build it
                ' the same way.
                colList.Add("Gene " & i, enuFieldType.enuFieldTypeBoolean)
            Next i

            ' Users without the wizard licence get only the entries added above this point. Those
            ' entries stay in the list, and every setting below is left out.
            If goSecurity.AuthorizedStrategyWizard5() = False Then Exit Sub

            ' These keys contain spaces while most others do not, so any code that looks them up
            ' must spell them exactly as written here.
            colList.Add("Target Calculation", enuFieldType.enuFieldTypeLong)
            colList.Add("Target", enuFieldType.enuFieldTypeLong)
            colList.Add("Target Number of Bars", enuFieldType.enuFieldTypeLong)
            colList.Add("Target NPP Term", enuFieldType.enuFieldTypeLong)
            colList.Add("Penalty", enuFieldType.enuFieldTypeBoolean)
            colList.Add("Penalty Multiplier", enuFieldType.enuFieldTypeDouble)
            colList.Add("Weighting", enuFieldType.enuFieldTypeBoolean)
            colList.Add("Weighting Coefficient", enuFieldType.enuFieldTypeDouble)
            colList.Add("Dynamic", enuFieldType.enuFieldTypeBoolean)
            colList.Add("DynamicInterval", enuFieldType.enuFieldTypeLong)
            colList.Add("BarsPrior", enuFieldType.enuFieldTypeLong)


            colList.Add("Backtest", enuFieldType.enuFieldTypeBoolean)
            colList.Add("ReqProfit", enuFieldType.enuFieldTypeBoolean)
            colList.Add("MinProfit", enuFieldType.enuFieldTypeDouble)
            colList.Add("ReqHitRate", enuFieldType.enuFieldTypeBoolean)
            colList.Add("MinHitRate", enuFieldType.enuFieldTypeDouble)
            colList.Add("MinHRProfit", enuFieldType.enuFieldTypeDouble)

            colList.Add("ReqAPR", enuFieldType.enuFieldTypeBoolean)
            colList.Add("MinAPR", enuFieldType.enuFieldTypeDouble)

            colList.Add("ReqMinHits", enuFieldType.enuFieldTypeBoolean)
            colList.Add("MinHits", enuFieldType.enuFieldTypeLong)
            colList.Add("ReqMaxHits", enuFieldType.enuFieldTypeBoolean)
            colList.Add("MaxHits", enuFieldType.enuFieldTypeLong)
            colList.Add("ReqUniqueness", enuFieldType.enuFieldTypeBoolean)
            colList.Add("Uniqueness", enuFieldType.enuFieldTypeDouble)
            colList.Add("Automatic", enuFieldType.enuFieldTypeBoolean)

            colList.Add("DontCare", enuFieldType.enuFieldTypeBoolean)

            colList.Add("FrequencyDomain", enuFieldType.enuFieldTypeBoolean)
            colList.Add("CombineHits", enuFieldType.enuFieldTypeBoolean)

            ' MinGenes and MaxGenes set the engine's active-gene constraints, and MaxGenesEnabled
            ' is a separate switch. Setting one of the three leaves the other two as they were.
            colList.Add("MinGenes", enuFieldType.enuFieldTypeLong)
            colList.Add("MaxGenes", enuFieldType.enuFieldTypeLong)
            colList.Add("MaxGenesEnabled", enuFieldType.enuFieldTypeBoolean)

            colList.Add("NumRules", enuFieldType.enuFieldTypeLong)
            colList.Add("Discretization", enuFieldType.enuFieldTypeLong)
            colList.Add("PopulationSize", enuFieldType.enuFieldTypeLong)
            ' MutationRate is listed as a Double, but SetParameters converts it with CShort, so a
            ' fractional rate is rounded to a whole number: 1.5 becomes 2.
            colList.Add("MutationRate", enuFieldType.enuFieldTypeDouble)
            colList.Add("ConsecutiveBars", enuFieldType.enuFieldTypeLong)

            colList.Add("Iterations", enuFieldType.enuFieldTypeLong)
            colList.Add("ReInitPopulation", enuFieldType.enuFieldTypeLong)

            colList.Add("KickSurvivorsNumIterations", enuFieldType.enuFieldTypeLong)
            colList.Add("KickSurvivorsMinRules", enuFieldType.enuFieldTypeLong)

            colList.Add("RuleCrossoverPercent", enuFieldType.enuFieldTypeLong)
            colList.Add("FilterInTrade", enuFieldType.enuFieldTypeBoolean)

            colList.Add("MinDeltaFitnessPercent", enuFieldType.enuFieldTypeDouble)
            colList.Add("DeletionMethod", enuFieldType.enuFieldTypeLong)
            colList.Add("DumpGene", enuFieldType.enuFieldTypeBoolean)
            colList.Add("EnableValidation", enuFieldType.enuFieldTypeBoolean)
            colList.Add("ValidationMethod", enuFieldType.enuFieldTypeLong)
            colList.Add("NumValidationDataSets", enuFieldType.enuFieldTypeLong)
            colList.Add("ValidationPeriodsNumBars", enuFieldType.enuFieldTypeLong)


            colList.Add("MinRulesFoundToEnableTuning", enuFieldType.enuFieldTypeLong)
            colList.Add("DeltaRules", enuFieldType.enuFieldTypeLong)
            colList.Add("DeltaIterations", enuFieldType.enuFieldTypeLong)
            colList.Add("PopulationIndex", enuFieldType.enuFieldTypeLong)
            colList.Add("RestoreAfterNIterations", enuFieldType.enuFieldTypeLong)

            colList.Add("TunePPT", enuFieldType.enuFieldTypeBoolean)
            colList.Add("TuneHR", enuFieldType.enuFieldTypeBoolean)
            colList.Add("TuneEC", enuFieldType.enuFieldTypeBoolean)
            colList.Add("TuneAPR", enuFieldType.enuFieldTypeBoolean)
            colList.Add("TuneUniqueness", enuFieldType.enuFieldTypeBoolean)
            colList.Add("TuneHits", enuFieldType.enuFieldTypeBoolean)
            colList.Add("ExploratoryPercent", enuFieldType.enuFieldTypeLong)

            ' DebugAutoInput is the last entry. When the licence check passes, every name from
            ' AutoDisable through here is in the list.
            colList.Add("DebugAutoInput", enuFieldType.enuFieldTypeBoolean)

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), strError)
            ' The error is logged and not rethrown, so the caller gets back a list holding only
            ' the entries added before the failure.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + strError, False)
        End Try
    End Sub

End Class
