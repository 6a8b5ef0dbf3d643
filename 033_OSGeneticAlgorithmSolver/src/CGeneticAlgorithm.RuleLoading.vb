' Loads stored genetic-algorithm rules (chromosomes) from the rule database and decides which ones
' to keep. LoadRulesFromDB returns a main DataTable with the statistics and the first
' MAX_GENES_PER_TABLE gene columns, plus an array of overflow tables holding the remaining genes.
' Each loader reads the overflow tables with the same row index, so their rows must line up with
' the main table. LoadRules screens rows with CheckFilters or CheckRequirements and drops rules
' that use flagged genes, and LoadGoodRules copies every row into matGoodRules. FindSurvivingRules
' re-scores each rule over a date range, then saves and keeps only the unique rules that pass
' their constraints.
Option Strict Off
Option Explicit On


Imports EldeLin.modMain
Imports EldeLin.modOTError
Imports OSUtility.modDBUtils
Imports OSUtility.modStatistics
Imports OSUtility.modMath
Imports OSUtility.modAITypes
Imports OSUtility.Arithmetic
Imports OSUtility.modResources

Partial Public Class CGeneticAlgorithm

#Region "Declarations"

    '--- Good Rule Storage ---

#End Region

#Region "Load/Save Rules"

    ''' <summary>
    ''' Decides whether a rule row passes the class's own filter fields. If a single rule number is
    ''' requested, the ID match is the only test applied. Otherwise each metric is checked in turn
    ''' and the first failure returns False. A metric selected by automatic adjustment is compared
    ''' with mfAdjustedFilterValue even when its own enable flag is off. Any other metric uses its
    ''' fixed threshold, and only when that threshold is enabled.
    ''' </summary>
    Private Function CheckRequirements(ByVal drDataRow As DataRow, ByVal bLong As Boolean) As Boolean
        ' With the rule-number filter on, every statistic filter below is skipped.
        If mbFilterRuleNumberEnabled Then
            If CInt(drDataRow.Item("ID")) <> mnFilterRuleNumber Then Return False
        Else
            'Check each enabled filter for rule acceptance
            If mbAutomaticAdjustment AndAlso mnAutomaticMetric = enuGALookupType.enuPPT Then
                ' Automatic adjustment replaces the fixed PPT threshold with
                ' mfAdjustedFilterValue, so the fixed profit check only runs when PPT is not the
                ' automatic metric.
                If CSng(drDataRow.Item("Profit")) < mfAdjustedFilterValue Then Return False
            Else
                If mbFilterProfitEnabled AndAlso CSng(drDataRow.Item("Profit")) < mfFilterProfit Then Return False
            End If

            If mbAutomaticAdjustment AndAlso mnAutomaticMetric = enuGALookupType.enuAPR Then
                If CSng(drDataRow.Item("APR")) < mfAdjustedFilterValue Then Return False
            Else
                If mbFilterAPREnabled AndAlso CSng(drDataRow.Item("APR")) < mfFilterAPR Then Return False
            End If

            ' Standard deviation is an upper bound: a row fails when its value exceeds the
            ' threshold, unlike the lower-bound metrics around it.
            If mbAutomaticAdjustment AndAlso mnAutomaticMetric = enuGALookupType.enuStDev Then
                If CSng(drDataRow.Item("StDeviation")) > mfAdjustedFilterValue Then Return False
            Else
                If mbFilterStdDevEnabled AndAlso CSng(drDataRow.Item("StDeviation")) > mfFilterStdDev Then Return False
            End If

            If mbAutomaticAdjustment AndAlso mnAutomaticMetric = enuGALookupType.enuHR Then
                If CSng(drDataRow.Item("HitRate")) < mfAdjustedFilterValue Then Return False
            Else
                If mbFilterHitRateEnabled AndAlso CSng(drDataRow.Item("HitRate")) < mfFilterHitRate Then Return False
            End If

            If mbAutomaticAdjustment AndAlso mnAutomaticMetric = enuGALookupType.enuHits Then
                ' The integer hit count is compared with the Single adjusted value, so a
                ' fractional threshold such as 10.5 rejects a row with 10 hits and accepts one
                ' with 11.
                If CInt(drDataRow.Item("Hits")) < mfAdjustedFilterValue Then Return False
            Else
                If mbFilterHitsEnabled AndAlso CInt(drDataRow.Item("Hits")) < mnFilterHits Then Return False
            End If

            ' NumActiveGenes is tested twice, once as a lower bound here and once as an upper
            ' bound below, so both limits can apply to the same column.
            If mbAutomaticAdjustment AndAlso mnAutomaticMetric = enuGALookupType.enuMinActiveGenes Then
                If CInt(drDataRow.Item("NumActiveGenes")) < mfAdjustedFilterValue Then Return False
            Else
                If mbFilterMinNumActiveGenesEnabled AndAlso CInt(drDataRow.Item("NumActiveGenes")) < mnFilterMinNumActiveGenes Then Return False
            End If

            If mbAutomaticAdjustment AndAlso mnAutomaticMetric = enuGALookupType.enuMaxActiveGenes Then
                If CInt(drDataRow.Item("NumActiveGenes")) > mfAdjustedFilterValue Then Return False
            Else
                If mbFilterMaxNumActiveGenesEnabled AndAlso CInt(drDataRow.Item("NumActiveGenes")) > mnFilterMaxNumActiveGenes Then Return False
            End If

            If mbAutomaticAdjustment AndAlso mnAutomaticMetric = enuGALookupType.enuExcursion Then
                If CSng(drDataRow.Item("Excursion")) < mfAdjustedFilterValue Then Return False
            Else
                If mbFilterMinExcursionEnabled AndAlso CSng(drDataRow.Item("Excursion")) < mfFilterMinExcursion Then Return False
            End If

            If mbAutomaticAdjustment AndAlso mnAutomaticMetric = enuGALookupType.enuWildersRisk Then
                If CSng(drDataRow.Item("WildersRisk")) < mfAdjustedFilterValue Then Return False
            Else
                If mbFilterMinWildersRiskEnabled AndAlso CSng(drDataRow.Item("WildersRisk")) < mfFilterMinWildersRisk Then Return False
            End If

            If mbAutomaticAdjustment AndAlso mnAutomaticMetric = enuGALookupType.enuSNR Then
                If CSng(drDataRow.Item("SNR")) < mfAdjustedFilterValue Then Return False
            Else
                If mbFilterMinSNREnabled AndAlso CSng(drDataRow.Item("SNR")) < mfFilterMinSNR Then Return False
            End If

            If mbAutomaticAdjustment AndAlso mnAutomaticMetric = enuGALookupType.enuMinBIT Then
                If CSng(drDataRow.Item("AvgBarsInTrade")) < mfAdjustedFilterValue Then Return False
            Else
                If mbFilterMinBarsInTradeEnabled AndAlso CSng(drDataRow.Item("AvgBarsInTrade")) < mfFilterMinBarsInTrade Then Return False
            End If

            ' Average bars in trade likewise has separate minimum and maximum checks on one
            ' column.
            If mbAutomaticAdjustment AndAlso mnAutomaticMetric = enuGALookupType.enuMaxBIT Then
                If CSng(drDataRow.Item("AvgBarsInTrade")) > mfAdjustedFilterValue Then Return False
            Else
                If mbFilterMaxBarsInTradeEnabled AndAlso CSng(drDataRow.Item("AvgBarsInTrade")) > mfFilterMaxBarsInTrade Then Return False
            End If

            If mbAutomaticAdjustment AndAlso mnAutomaticMetric = enuGALookupType.enuUniqueness Then
                If CSng(drDataRow.Item("Uniqueness")) < mfAdjustedFilterValue Then Return False
            Else
                If mbFilterMinUniquenessEnabled AndAlso CSng(drDataRow.Item("Uniqueness")) < mfFilterMinUniqueness Then Return False
            End If
        End If
        ' Reached only when no enabled or automatic check rejected the row.
        Return True
    End Function

    ''' <summary>
    ''' Decides whether a rule row passes the filters in a caller-supplied TypeGALookup. Each metric
    ''' is tested only when its Enable flag is set, and the first failure returns False. When
    ''' bExcludeStats is True, the one metric named by nLookup is skipped. For example, with nLookup
    ''' = enuAPR, a row below MinAPR can still pass.
    ''' </summary>
    Private Function CheckFilters(ByVal drDataRow As DataRow, ByVal tFilter As TypeGALookup, ByVal bExcludeStats As Boolean, ByVal nLookup As enuGALookupType) As Boolean
        'Check each enabled filter for rule acceptance
        If Not bExcludeStats OrElse nLookup <> enuGALookupType.enuPPT Then
            ' When bExcludeStats is False, the condition above is always true and every enabled
            ' filter applies.
            If tFilter.EnableMinPPT AndAlso CSng(drDataRow.Item("Profit")) < tFilter.MinPPT Then Return False
        End If

        If Not bExcludeStats OrElse nLookup <> enuGALookupType.enuAPR Then
            If tFilter.EnableMinAPR AndAlso CSng(drDataRow.Item("APR")) < tFilter.MinAPR Then Return False
        End If

        If Not bExcludeStats OrElse nLookup <> enuGALookupType.enuStDev Then
            ' Maximum deviation, maximum active genes and maximum bars in trade reject values
            ' above their limit; the other filters reject values below.
            If tFilter.EnableMaxDeviation AndAlso CSng(drDataRow.Item("StDeviation")) > tFilter.MaxDeviation Then Return False
        End If

        If Not bExcludeStats OrElse nLookup <> enuGALookupType.enuHR Then
            If tFilter.EnableMinHitRate AndAlso CSng(drDataRow.Item("HitRate")) < tFilter.MinHitRate Then Return False
        End If

        If Not bExcludeStats OrElse nLookup <> enuGALookupType.enuHits Then
            If tFilter.EnableMinHits AndAlso CInt(drDataRow.Item("Hits")) < tFilter.MinHits Then Return False
        End If

        If Not bExcludeStats OrElse nLookup <> enuGALookupType.enuMinActiveGenes Then
            If tFilter.EnableMinNumActiveGenes AndAlso CInt(drDataRow.Item("NumActiveGenes")) < tFilter.MinNumActiveGenes Then Return False
        End If

        If Not bExcludeStats OrElse nLookup <> enuGALookupType.enuMaxActiveGenes Then
            If tFilter.EnableMaxNumActiveGenes AndAlso CInt(drDataRow.Item("NumActiveGenes")) > tFilter.MaxNumActiveGenes Then Return False
        End If

        If Not bExcludeStats OrElse nLookup <> enuGALookupType.enuExcursion Then
            If tFilter.EnableMinExcursion AndAlso CSng(drDataRow.Item("Excursion")) < tFilter.MinExcursion Then Return False
        End If

        If Not bExcludeStats OrElse nLookup <> enuGALookupType.enuWildersRisk Then
            If tFilter.EnableMinWildersRisk AndAlso CSng(drDataRow.Item("WildersRisk")) < tFilter.MinWildersRisk Then Return False
        End If

        If Not bExcludeStats OrElse nLookup <> enuGALookupType.enuSNR Then
            If tFilter.EnableMinSNR AndAlso CSng(drDataRow.Item("SNR")) < tFilter.MinSNR Then Return False
        End If

        If Not bExcludeStats OrElse nLookup <> enuGALookupType.enuMinBIT Then
            If tFilter.EnableMinBarsInTrade AndAlso CSng(drDataRow.Item("AvgBarsInTrade")) < tFilter.MinBarsInTrade Then Return False
        End If

        If Not bExcludeStats OrElse nLookup <> enuGALookupType.enuMaxBIT Then
            If tFilter.EnableMaxBarsInTrade AndAlso CSng(drDataRow.Item("AvgBarsInTrade")) > tFilter.MaxBarsInTrade Then Return False
        End If

        If Not bExcludeStats OrElse nLookup <> enuGALookupType.enuUniqueness Then
            If tFilter.EnableMinUniqueness AndAlso CSng(drDataRow.Item("Uniqueness")) < tFilter.MinUniqueness Then Return False
        End If

        ' All enabled, non-excluded filters were satisfied.
        Return True
    End Function

    ''' <summary>
    ''' Builds an SQL WHERE clause, with a leading space, that limits rows by date, or returns an
    ''' empty string when no limit applies. Dates are written with DateFormatToUS inside #
    ''' delimiters. The Long/Short suffix picks which target-date column bounds the end of the
    ''' range.
    ''' </summary>
    Private Function AddWhereStatement(ByVal dStartDate As Date, ByVal dEndDate As Date, ByVal bDataTable As Boolean,
                                       ByVal bLong As Boolean) As String
        Dim sSQL As String
        Dim sLongShort As String

        sSQL = ""
        ' Selects the column name suffix, giving TargetDateLong or TargetDateShort.
        sLongShort = If(bLong, "Long", "Short")
        If mbDynamic Then
            sSQL += " WHERE "
            If bDataTable Then
                ' In dynamic mode a data-table query spans from the start date up to, but not
                ' including, the end date on the direction's target-date column.
                sSQL += "[Date] >= #" & DateFormatToUS(dStartDate) & "# And TargetDate" & sLongShort & " < #" & DateFormatToUS(dEndDate) & "#"
            Else
                ' Otherwise the dynamic query covers only the calendar day of dEndDate. An end
                ' time of 15:30 becomes midnight of that day up to midnight of the next, so the
                ' start date is ignored.
                sSQL += "[Date] >= #" & DateFormatToUS(dEndDate.Date) & "# And [Date] < #" & DateFormatToUS(dEndDate.Date.AddDays(1)) & "#"
            End If
        Else
            If bDataTable Then
                ' In non-dynamic mode a clause is added only when both dates differ from Nothing
                ' (Date.MinValue). Non-data-table queries get no clause at all.
                If dStartDate <> Nothing AndAlso dEndDate <> Nothing Then sSQL += " WHERE DATE >= #" & DateFormatToUS(dStartDate) & "# And TargetDate" & sLongShort & " < #" & DateFormatToUS(dEndDate) & "#"
            End If
        End If
        ' Empty when no branch above added a clause.
        Return sSQL
    End Function

    ''' <summary>
    ''' Loads rules for one direction into atRules and returns True whenever the main table was
    ''' loaded, even if no rule survives. Each row must pass CheckFilters when bFilters is set, or
    ''' CheckRequirements otherwise. It must also use none of the genes flagged in abRequired. It
    ''' returns False when LoadRulesFromDB gives Nothing, or when an exception is caught and logged.
    ''' </summary>
    Public Function LoadRules(ByVal colGenes As Collection, ByVal bLong As Boolean, ByVal sFileName As String, ByVal nGenes As Integer,
                              ByVal dDate As Date, ByVal bFilters As Boolean, ByVal tFilters As TypeGALookup, ByVal bExcludeStats As Boolean,
                              ByVal nLookup As enuGALookupType, ByVal anDisabled() As Integer, ByRef atRules() As CChromosome) As Boolean

        Dim nIndex, nRuleIndex, nGene, nTable, nGeneValue As Integer
        Dim bValid As Boolean
        Dim tInput As TypeInput
        Dim bConstraintNeeded As Boolean
        Dim daData() As DataTable = Nothing
        Dim daTable As DataTable
        Dim abRequired() As Boolean
        Dim bGoodRuleFound As Boolean
        Dim bLoaded As Boolean
        Dim sNativeException As String = String.Empty

        Try
            With Me
                ' Flags come from the disabled-gene list when running dynamically or when genes
                ' overflow into extra tables. Otherwise they come from each input's own disabled
                ' flags.
                bConstraintNeeded = mbDynamic OrElse colGenes.Count > MAX_GENES_PER_TABLE
                ' The list is fetched only when the caller did not supply one. Because anDisabled
                ' is a local ByVal copy, whatever the call places in it is visible only inside
                ' this method.
                If bConstraintNeeded AndAlso anDisabled Is Nothing Then DisabledGenes(dDate, bLong, anDisabled)

                ' Holds one flag per gene of this direction. Flags left at False never exclude a
                ' rule.
                ReDim abRequired(nGenes)

                'Set disabled switches
                If Not bConstraintNeeded OrElse Not anDisabled Is Nothing Then

                    nGene = 0
                    ' colGenes is a 1-based Collection, hence nIndex + 1. Inputs dedicated to the
                    ' opposite direction are skipped, so nGene counts only the genes of this
                    ' direction.
                    For nIndex = 0 To colGenes.Count - 1
                        tInput = colGenes.Item(nIndex + 1)

                        If bLong Then
                            If tInput.nSignal <> enuAISignalType.enuShort Then
                                If bConstraintNeeded Then
                                    If Not anDisabled Is Nothing Then
                                        ' The disabled list holds 1-based input positions in
                                        ' colGenes, not gene positions. A match flags the gene
                                        ' that this input maps to.
                                        abRequired(nGene) = anDisabled.Contains(nIndex + 1)
                                    End If

                                Else
                                    ' Without constraints, the input's own per-direction disabled
                                    ' flag is used directly.
                                    abRequired(nGene) = tInput.bDisabledLong
                                End If
                                nGene = nGene + 1
                            End If
                        Else
                            If tInput.nSignal <> enuAISignalType.enuLong Then
                                If bConstraintNeeded Then
                                    If Not anDisabled Is Nothing Then
                                        abRequired(nGene) = anDisabled.Contains(nIndex + 1)
                                    End If
                                Else
                                    abRequired(nGene) = tInput.bDisabledShort
                                End If
                                nGene = nGene + 1
                            End If
                        End If
                    Next nIndex
                End If

                ' Returns the main rule table and fills daData with the overflow gene tables, if
                ' there are any.
                daTable = LoadRulesFromDB(bLong, dDate, False, daData)
                If Not daTable Is Nothing Then
                    ' Sized for every row first. Accepted rules are packed from the start of the
                    ' array and the array is trimmed after the loop.
                    ReDim atRules(daTable.Rows.Count - 1)
                    For nIndex = 0 To daTable.Rows.Count - 1

                        ' CheckFilters uses the caller's TypeGALookup, while CheckRequirements
                        ' uses the class's own filter settings.
                        If bFilters Then
                            bValid = .CheckFilters(daTable.Rows(nIndex), tFilters, bExcludeStats, nLookup)
                        Else
                            bValid = .CheckRequirements(daTable.Rows(nIndex), bLong)
                        End If

                        If bValid Then
                            atRules(nRuleIndex) = New CChromosome(bLong)
                            ' Gene count is nGenes even when the table holds fewer gene columns.
                            atRules(nRuleIndex).Genes = New Integer(nGenes - 1) {}
                            bGoodRuleFound = False
                            ' The main table supplies at most MAX_GENES_PER_TABLE genes, read from
                            ' columns Gene1 onward.
                            For nGene = 0 To Math.Min(nGenes, MAX_GENES_PER_TABLE) - 1
                                nGeneValue = CInt(daTable.Rows(nIndex).Item("Gene" & nGene + 1))
                                ' A rule is marked when any flagged gene has a value other than
                                ' -1, meaning it uses a disabled gene.
                                bGoodRuleFound = bGoodRuleFound OrElse (abRequired(nGene) And nGeneValue <> -1)
                                atRules(nRuleIndex).Genes(nGene) = nGeneValue
                            Next nGene
                            If Not daData Is Nothing AndAlso daData.Length > 0 Then
                                For nTable = 1 To daData.Length
                                    ' Overflow table k (1-based) supplies genes k·MAX to
                                    ' (k+1)·MAX−1, capped at nGenes. Its columns continue the
                                    ' numbering, so table 1 starts at column Gene(MAX+1).
                                    For nGene = nTable * MAX_GENES_PER_TABLE To Math.Min(nGenes, (nTable + 1) * MAX_GENES_PER_TABLE) - 1
                                        nGeneValue = CInt(daData(nTable - 1).Rows(nIndex).Item("Gene" & nGene + 1))
                                        bGoodRuleFound = bGoodRuleFound Or (abRequired(nGene) And nGeneValue <> -1)
                                        atRules(nRuleIndex).Genes(nGene) = nGeneValue
                                    Next nGene
                                Next nTable
                            End If

                            atRules(nRuleIndex).mbLong = bLong
                            atRules(nRuleIndex).RuleNumber = daTable.Rows(nIndex).Item("ID")
                            atRules(nRuleIndex).Fitness = CSng(daTable.Rows(nIndex).Item("Fitness"))
                            atRules(nRuleIndex).HitRate = CSng(daTable.Rows(nIndex).Item("HitRate"))
                            atRules(nRuleIndex).StandardDeviation = CSng(daTable.Rows(nIndex).Item("StDeviation"))
                            atRules(nRuleIndex).APR = CSng(daTable.Rows(nIndex).Item("APR"))
                            atRules(nRuleIndex).Hits = CInt(daTable.Rows(nIndex).Item("Hits"))
                            atRules(nRuleIndex).Profit = CSng(daTable.Rows(nIndex).Item("Profit"))
                            atRules(nRuleIndex).WildersRisk = CSng(daTable.Rows(nIndex).Item("WildersRisk"))
                            atRules(nRuleIndex).AvgBarsInTrade = CSng(daTable.Rows(nIndex).Item("AvgBarsInTrade"))
                            atRules(nRuleIndex).Excursion = CSng(daTable.Rows(nIndex).Item("Excursion"))
                            atRules(nRuleIndex).SignalToNoiseRatio = CSng(daTable.Rows(nIndex).Item("SNR"))
                            atRules(nRuleIndex).NumActiveGenes = CInt(daTable.Rows(nIndex).Item("NumActiveGenes"))
                            atRules(nRuleIndex).Uniqueness = CSng(daTable.Rows(nIndex).Item("Uniqueness"))
                            ' Start and end dates exist only on dynamic rule rows, and the end
                            ' date is read from the Date column.
                            If mbDynamic Then atRules(nRuleIndex).StartDate = CDate(daTable.Rows(nIndex).Item("StartDate"))
                            If mbDynamic Then atRules(nRuleIndex).EndDate = CDate(daTable.Rows(nIndex).Item("Date"))
                            ' Loaded rules are treated as already meeting constraints; this method
                            ' does not re-evaluate them.
                            atRules(nRuleIndex).ConstraintsOK = True

                            ' A rule using a flagged gene does not advance the index, so the next
                            ' accepted row overwrites its slot. If it is the last one, the trim
                            ' below drops it.
                            If Not bGoodRuleFound Then nRuleIndex = nRuleIndex + 1
                        End If
                    Next nIndex
                    bLoaded = True

                    ' Trims to the accepted count. With zero accepted rules this becomes an empty
                    ' array.
                    ReDim Preserve atRules(nRuleIndex - 1)

                    'Clean up
                    daTable.Dispose()
                    daTable = Nothing
                    If Not daData Is Nothing AndAlso daData.Length > 0 Then
                        For nTable = 1 To daData.Length
                            daData(nTable - 1).Dispose()
                        Next
                    End If
                End If

            End With
            ' The function result stays False unless the main table was loaded.
            LoadRules = bLoaded

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeException)
            ' Only exceptions for which FilterNativeException returns True are caught and logged
            ' here, along with the native details it collects. Any other exception propagates to
            ' the caller.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeException, False)
        End Try
    End Function

    ''' <summary>
    ''' Copies every stored rule for one direction into matGoodRules with no filtering and sets
    ''' mnRulesFound to the row count. Unlike LoadRules, it leaves mbLong, ConstraintsOK and the
    ''' rule dates unset.
    ''' </summary>
    Public Sub LoadGoodRules(ByVal bLong As Boolean, ByVal dEndDate As Date, ByVal nGenes As Integer)
        Dim nIndex, nGene, nTable As Integer
        Dim colTables() As DataTable = Nothing
        Dim daTable As DataTable
        Dim sNativeException As String = String.Empty

        Try
            ' The False argument matches the call in LoadRules, in contrast to the True passed by
            ' FindSurvivingRules.
            daTable = LoadRulesFromDB(bLong, dEndDate, False, colTables)
            ' matGoodRules is emptied before the Nothing check, so a failed load leaves it empty
            ' while mnRulesFound keeps its previous value.
            ReDim matGoodRules(-1)
            If daTable Is Nothing Then Exit Sub

            mnRulesFound = daTable.Rows.Count

            For nIndex = 0 To mnRulesFound - 1
                ' The array grows by one element per row.
                ReDim Preserve matGoodRules(nIndex)
                matGoodRules(nIndex) = New CChromosome(bLong)
                matGoodRules(nIndex).Genes = New Integer(nGenes - 1) {}
                For nGene = 0 To Math.Min(nGenes, MAX_GENES_PER_TABLE) - 1
                    matGoodRules(nIndex).Genes(nGene) = CInt(daTable.Rows(nIndex).Item("Gene" & CStr(nGene + 1)))
                Next nGene
                ' Overflow genes are stitched in by the same row index and column numbering as in
                ' LoadRules.
                If Not colTables Is Nothing AndAlso colTables.Length > 0 Then
                    For nTable = 1 To colTables.Length
                        For nGene = nTable * MAX_GENES_PER_TABLE To Math.Min(nGenes, (nTable + 1) * MAX_GENES_PER_TABLE) - 1
                            matGoodRules(nIndex).Genes(nGene) = CInt(colTables(nTable - 1).Rows(nIndex).Item("Gene" & CStr(nGene + 1)))
                        Next nGene
                    Next nTable
                End If
                ' RuleNumber is assigned from the raw ID value without an explicit conversion.
                matGoodRules(nIndex).RuleNumber = daTable.Rows(nIndex).Item("ID")
                matGoodRules(nIndex).Fitness = CSng(daTable.Rows(nIndex).Item("Fitness"))
                matGoodRules(nIndex).Hits = CInt(daTable.Rows(nIndex).Item("Hits"))
                matGoodRules(nIndex).StandardDeviation = CSng(daTable.Rows(nIndex).Item("StDeviation"))
                matGoodRules(nIndex).Profit = CSng(daTable.Rows(nIndex).Item("Profit"))
                matGoodRules(nIndex).APR = CSng(daTable.Rows(nIndex).Item("APR"))
                matGoodRules(nIndex).HitRate = CSng(daTable.Rows(nIndex).Item("HitRate"))
                matGoodRules(nIndex).WildersRisk = CSng(daTable.Rows(nIndex).Item("WildersRisk"))
                matGoodRules(nIndex).AvgBarsInTrade = CSng(daTable.Rows(nIndex).Item("AvgBarsInTrade"))
                matGoodRules(nIndex).Excursion = CSng(daTable.Rows(nIndex).Item("Excursion"))
                matGoodRules(nIndex).SignalToNoiseRatio = CSng(daTable.Rows(nIndex).Item("SNR"))
                matGoodRules(nIndex).NumActiveGenes = CInt(daTable.Rows(nIndex).Item("NumActiveGenes"))
                matGoodRules(nIndex).Uniqueness = CSng(daTable.Rows(nIndex).Item("Uniqueness"))
            Next nIndex

            'Clean up
            daTable.Dispose()
            ' The DataTables are disposed only on the normal path; an exception skips this
            ' cleanup.
            daTable = Nothing
            If Not colTables Is Nothing AndAlso colTables.Length > 0 Then
                For nTable = 1 To colTables.Length
                    colTables(nTable - 1).Dispose()
                Next nTable
            End If

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeException)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeException, False)
        End Try
    End Sub

    ''' <summary>
    ''' Re-evaluates every stored rule over dStartDate to dEndDate against oDataSet. Rules that
    ''' still satisfy their constraints and are unique are kept. Survivors are written back through
    ''' SaveRules and replace matGoodRules and mnRulesFound. If nothing survives, nothing is saved
    ''' and both fields keep their previous values.
    ''' </summary>
    Public Sub FindSurvivingRules(ByVal bLong As Boolean, ByVal oDataSet As CGADataSet, ByVal abRequired() As Boolean, ByVal nGenes As Integer,
                                  ByVal dStartDate As Date, ByVal dEndDate As Date, ByVal colGenes As Collection)
        Dim nIndex, nGene, nIndex2, nUniqueRules As Integer
        Dim nRules As Integer
        Dim daData() As DataTable = Nothing
        Dim daTable As DataTable
        Dim antValidHits As List(Of Integer)
        Dim tRule As CChromosome
        Dim atUniqueRules() As CChromosome = Nothing
        Dim bNotUnique As Boolean
        Dim sNativeException As String = String.Empty

        Try
            With Me
                ' Passes True as the third argument, whereas the other loaders pass False.
                daTable = LoadRulesFromDB(bLong, dEndDate, True, daData)
                If Not daTable Is Nothing Then
                    nRules = daTable.Rows.Count
                    For nIndex = 0 To nRules - 1
                        ' Lets goProcess handle events once per rule, since this loop can run
                        ' long.
                        goProcess.DoEvents(True)
                        tRule = New CChromosome(bLong)
                        tRule.Genes = New Integer(nGenes - 1) {}
                        For nGene = 0 To Math.Min(nGenes, MAX_GENES_PER_TABLE) - 1
                            tRule.Genes(nGene) = CInt(daTable.Rows(nIndex).Item("Gene" & CStr(nGene + 1)))
                        Next
                        If Not daData Is Nothing AndAlso daData.Length > 0 Then
                            For nIndex2 = 1 To daData.Length
                                For nGene = nIndex2 * MAX_GENES_PER_TABLE To Math.Min(nGenes, (nIndex2 + 1) * MAX_GENES_PER_TABLE) - 1
                                    tRule.Genes(nGene) = CInt(daData(nIndex2 - 1).Rows(nIndex).Item("Gene" & CStr(nGene + 1)))
                                Next nGene
                            Next nIndex2
                        End If
                        ' Clears the rule's previous state before it is re-scored.
                        tRule.Reset()
                        ' FindHits returns the list of hits for the rule on this data set, using
                        ' the class's in-trade filter, don't-care, minimum active gene and
                        ' discretization settings.
                        antValidHits = .FindHits(tRule, Nothing, .mbFilterInTrade, True, oDataSet, nGenes, mbDontCare, mnConstraintMinNumActiveGenes, mnDiscretization)
                        ' The hit list feeds the fitness calculation for the date range, and the
                        ' result of that calculation decides ConstraintsOK below.
                        .CalculateFitnessByIndividual(tRule, Nothing, False, True, False, antValidHits, oDataSet, nGenes, mnECMaxPositions, False, dStartDate, dEndDate)

                        ' Rules failing their constraints are dropped without being stored.
                        If tRule.ConstraintsOK Then
                            bNotUnique = False
                            If Not atUniqueRules Is Nothing Then
                                ' nGene is reused here as an index into the kept rules, and each
                                ' new rule is compared with every kept one.
                                For nGene = 0 To atUniqueRules.Count - 1
                                    ' A True result from CompareTo counts as a duplicate, so only
                                    ' the first rule of each equal group is kept.
                                    If tRule.CompareTo(atUniqueRules(nGene)) Then
                                        bNotUnique = True
                                        Exit For
                                    End If
                                Next nGene
                            End If

                            ' Keeps the rule, growing the array by one element.
                            If Not bNotUnique Then
                                ReDim Preserve atUniqueRules(nUniqueRules)
                                atUniqueRules(nUniqueRules) = tRule
                                nUniqueRules = nUniqueRules + 1
                            End If
                        End If
                    Next nIndex

                    'Clean up
                    daTable.Dispose()
                    daTable = Nothing
                    If Not daData Is Nothing AndAlso daData.Length > 0 Then
                        For nIndex2 = 1 To daData.Length
                            daData(nIndex2 - 1).Dispose()
                        Next
                    End If

                    'Update rules in the gene database with updates stats
                    If Not atUniqueRules Is Nothing AndAlso atUniqueRules.Count > 0 Then
                        ' Saves the survivors with refreshed statistics before they become the
                        ' good-rule set.
                        SaveRules(bLong, atUniqueRules, mnRulesFound, nGenes, dEndDate, dStartDate, True)
                        ' The saved array itself becomes matGoodRules, and the count is re-read
                        ' from it.
                        matGoodRules = atUniqueRules
                        mnRulesFound = matGoodRules.Count
                    End If
                End If

            End With

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeException)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeException, False)
        End Try
    End Sub

#End Region

End Class
