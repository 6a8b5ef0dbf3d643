' Computes per-bar training targets and matches genetic-algorithm rules against discretized
' indicator data for a voting strategy block. CalculateTarget sizes the constraint arrays and, for
' each backtest bar, calls CalculateTargetPerRecord for the long side and then the short side,
' which fills seven constraint rows from that bar's target order. SetGeneTypes gives each input in
' mcolGenes a continuous or binary gene slot on the long side, the short side, or both.
' SearchMatches walks the filtered and voted bars, picks each bar's rule set from matGA through
' anDynamicIndex, and hands the bar to the shared SearchMatches overload, which uses SetVoteProbe
' and CalculateAIIndicator. SearchMatchesOld does a comparable search inline over the same shared
' fields.
Imports EldeLin
Imports OSUtility.modGlobals
Imports System.Diagnostics.CodeAnalysis
Imports OSUtility
Imports OSUtility.modAITypes
Imports EldeLin.CSystemBase
Imports OSUtility.modMiningUtils
Imports System.IO
Imports System.Runtime.Serialization
Imports OSGeneticAlgorithmSolver

Partial Public Class CBlockGASignals
    Inherits CStrategyBlockBase
    Implements ISerializable, IDisposable


#Region " Target Calculation"

    ''' <summary>
    ''' Decides whether a series passes the symbol filter. Commodity and fund series count as
    ''' commodities for the group and list checks. Example: with a SymbolList filter, if oDP.Symbol
    ''' is not in the list but the series is a commodity, the trimmed oSymbol.Commodity is looked up
    ''' instead, and a hit returns True.
    ''' </summary>
    Private Function SymbolFilter(oSymbol As INSSymbol, _
                                  oDP As CNSDPBase, _
                                  tSymbolFilter As TypeSymbolFilter) As Boolean
        Dim bValid As Boolean
        Dim sCommGroup As String
        Dim bCommodity As Boolean

        sCommGroup = ""
        bCommodity = oDP.SymbolType = enuSymbolType.enuSymbolTypeCommodity Or oDP.SymbolType = enuSymbolType.enuSymbolTypeFund

        Select Case tSymbolFilter.nFilter
            Case enuSymbolFilter.enuSymbolFilterAll
                bValid = True
            Case enuSymbolFilter.enuSymbolFilterCommodityGroup
                If bCommodity Then
                    If Not oSymbol Is Nothing Then
                        sCommGroup = oSymbol.GetString("comgroup").Trim
                    End If
                    ' CompareMethod.Text makes the group match case-insensitive, so "Metals"
                    ' matches "METALS".
                    bValid = StrComp(sCommGroup, tSymbolFilter.sCommodityGroup, CompareMethod.Text) = 0
                Else
                    bValid = False
                End If
            Case enuSymbolFilter.enuSymbolFilterSymbolList
                ' Array.BinarySearch only gives correct answers if asCommodities is sorted with
                ' the default comparer. The list must also be non-null whenever this filter type
                ' is selected.
                If Array.BinarySearch(tSymbolFilter.asCommodities, oDP.Symbol) >= 0 Then
                    bValid = True
                ElseIf bCommodity AndAlso oSymbol IsNot Nothing Then
                    ' The fallback lookup uses the commodity root only for commodity or fund
                    ' series, and only when a symbol object is available.
                    bValid = Array.BinarySearch(tSymbolFilter.asCommodities, oSymbol.Commodity.Trim) >= 0
                Else
                    bValid = False
                End If
            ' Any filter type not handled above rejects the series.
            Case Else
                bValid = False
        End Select


        Return bValid
    End Function

    ''' <summary>
    ''' Computes long and short targets for every bar in the backtest window
    ''' nStartBT..nStartBT+nNumBT-1. The output arrays cover indices 0..nStartRec+nNumRec-1, so that
    ''' window must lie inside them. Example: nStartRec=100 and nNumRec=50 give 7x150 constraint
    ''' arrays and 150-element bar arrays.
    ''' </summary>
    Private Sub CalculateTarget(ByVal oDP As CNSDPBase, _
                                ByVal oSymbol As INSSymbol, _
                                ByVal nStartRec As Integer, ByVal nNumRec As Integer, _
                                ByVal nStartBT As Integer, ByVal nNumBT As Integer, _
                                ByRef anBarsInTradeLong() As Integer, ByRef anBarsInTradeShort() As Integer, _
                                ByRef afConstraintsLong(,) As Single, ByRef afConstraintsShort(,) As Single, _
                                ByVal tSettings As TypeAnalyzeSettings, _
                                oResult As CVotingResultBase, _
                                anLongScore() As Short, _
                                anShortScore() As Short)

        Dim nNumBarsPerYear As Integer
        Dim nRec As Integer

        ' The cast throws InvalidCastException unless oDP is a COTDPBase.
        nNumBarsPerYear = CType(oDP, COTDPBase).TradePeriodPC.NumBarsPerYear

        'Resize the constraint result arrays
        ReDim afConstraintsLong(6, nStartRec + nNumRec - 1)
        ' ReDim without Preserve discards earlier contents, so bars that are not trades keep zeros
        ' in all rows.
        ReDim afConstraintsShort(6, nStartRec + nNumRec - 1)
        ReDim anBarsInTradeLong(nStartRec + nNumRec - 1)
        ReDim anBarsInTradeShort(nStartRec + nNumRec - 1)

        'Calculate the target AI signal for the series over the date range
        For nRec = nStartBT To nStartBT + nNumBT - 1

            ' Both sides write to their own constraint and bars-in-trade arrays. The long and
            ' short score arrays are passed to both calls.
            CalculateTargetPerRecord(True, oDP, oSymbol, nRec, nNumBarsPerYear, afConstraintsLong, anBarsInTradeLong, tSettings, oResult, anLongScore, anShortScore)

            CalculateTargetPerRecord(False, oDP, oSymbol, nRec, nNumBarsPerYear, afConstraintsShort, anBarsInTradeShort, tSettings, oResult, anLongScore, anShortScore)

        Next nRec

    End Sub

    ''' <summary>
    ''' Fills column nRec of afConstraints only when GetTargetOrders reports that the bar starts a
    ''' trade; otherwise the column keeps the zeros left by CalculateTarget. Row 0 holds bars in
    ''' trade, 1 gross profit percent, 2 APR, 3 signal-to-noise, 4 excursion, 5 Wilder's risk, and 6
    ''' the formula target.
    ''' </summary>
    Private Sub CalculateTargetPerRecord(ByVal bLong As Boolean, ByVal oDP As CNSDPBase, _
                                         ByVal oSymbol As INSSymbol, ByVal nRec As Integer, _
                                         ByVal nNumBarsPerYear As Integer, _
                                         ByRef afConstraints(,) As Single, ByRef anBarsInTrade() As Integer, _
                                         tSettings As TypeAnalyzeSettings, _
                                         oResult As CVotingResultBase, _
                                         anLongScore() As Short, _
                                         anShortScore() As Short)
        Dim nBarsInTrade As Integer
        Dim oOrder As COrderStrategy        ' Stand-in order used to calculate the rec's target orders.
        Dim anBarsBetweenTrades(oDP.NumRec - 1) As Integer
        Dim fProfitPctGross As Single
        Dim fAPR As Single
        Dim sStrategyFileName As String

        'Fix for IR#19419
        sStrategyFileName = Path.GetFileNameWithoutExtension(msStrategyPath)

        ' GetTargetOrders returns the trade length and the order through its ByRef arguments. It
        ' receives the strategy file name without folder or extension, e.g. "Trend.stg" becomes
        ' "Trend".
        If modAIUtils.GetTargetOrders(bLong, nRec, oDP, oSymbol, _
                                      mbTradePlan, moTradePlans, moStops, tSettings, _
                                      oResult, anLongScore, anShortScore, _
                                      msUniqueID, _
                                      sStrategyFileName, _
                                      nBarsInTrade, oOrder) Then

            'The rec corresponds to a trade
            anBarsInTrade(nRec) = nBarsInTrade
            ' Bars in trade are stored twice: as an Integer for the caller and as a Single in
            ' constraint row 0.
            afConstraints(0, nRec) = nBarsInTrade

            fProfitPctGross = oOrder.fProfitPctGross
            fAPR = oOrder.fAPR
            afConstraints(1, nRec) = fProfitPctGross
            afConstraints(2, nRec) = fAPR
            ' Rows 3 to 5 are derived from the trade length starting at nRec, and the excursion
            ' also uses the gross profit just stored.
            afConstraints(3, nRec) = modAIUtils.SignalToNoiseRatio(bLong, nRec, nBarsInTrade, CType(oDP, COTDPBase))
            afConstraints(4, nRec) = modAIUtils.Excursion(bLong, nRec, nBarsInTrade, fProfitPctGross, CType(oDP, COTDPBase))
            afConstraints(5, nRec) = modAIUtils.WildersRisk(bLong, nRec, nBarsInTrade, CType(oDP, COTDPBase))

            ' Row 6 is filled only for the OmniLanguage formula fitness type. For other fitness
            ' types it stays zero.
            If moGeneticAlgorithm.FitnessType = CGeneticAlgorithm.enuFitnessType.enuOmniLanguageFormula Then
                afConstraints(6, nRec) = modAIUtils.VBATarget(bLong, nRec, nBarsInTrade, oDP, msVBARootName)
            End If
        End If


    End Sub


#End Region  'Target Calculation


    ''' <summary>
    ''' Makes two passes over the 1-based mcolGenes collection. The first pass counts each side's
    ''' genes so that SetGeneType receives the side total; the second pass assigns zero-based slots
    ''' in input order. An input that is neither short-only nor long-only takes a slot on both
    ''' sides. Example: inputs Long, Both, Short give two long and two short genes; the long slots 0
    ''' and 1 go to inputs 1 and 2, and the short slots 0 and 1 go to inputs 2 and 3.
    ''' </summary>
    Private Sub SetGeneTypes()
        Dim nSig As Integer
        Dim nLongGene As Integer
        Dim nShortGene As Integer
        Dim tInput As TypeInput
        Dim nNumLongSignals As Integer
        Dim nNumShortSignals As Integer
        Dim nGeneType As CGeneticAlgorithm.enuGeneType

        'Determine the number of long and short signals
        For nSig = 1 To mcolGenes.Count()
            'Get the signal type
            tInput = CType(mcolGenes(nSig), TypeInput)
            ' An input counts toward a side unless it is marked only for the other side.
            If tInput.nSignal <> enuAISignalType.enuShort Then nNumLongSignals = nNumLongSignals + 1
            If tInput.nSignal <> enuAISignalType.enuLong Then nNumShortSignals = nNumShortSignals + 1
        Next nSig

        'Loop through all the indicators/signals used in the rule book and assign them to their respective gene slot
        For nSig = 1 To mcolGenes.Count()
            tInput = CType(mcolGenes(nSig), TypeInput)
            ' Measurements and custom prices become continuous genes, and system inputs become
            ' binary genes. An unlisted type keeps the gene type chosen for the previous input.
            Select Case tInput.nType
                Case enuAIMeasurementType.enuMeasurement
                    nGeneType = CGeneticAlgorithm.enuGeneType.enuContinuous
                Case enuAIMeasurementType.enuExternalCustomPrice
                    nGeneType = CGeneticAlgorithm.enuGeneType.enuContinuous
                Case enuAIMeasurementType.enuSystem
                    nGeneType = CGeneticAlgorithm.enuGeneType.enuBinary
                Case enuAIMeasurementType.enuMeasurement
                    nGeneType = CGeneticAlgorithm.enuGeneType.enuBinary
                Case enuAIMeasurementType.enuMeasurement
                    nGeneType = CGeneticAlgorithm.enuGeneType.enuContinuous
                Case enuAIMeasurementType.enuCustomPrice
                    nGeneType = CGeneticAlgorithm.enuGeneType.enuContinuous
            End Select

            'Set the gene type for both the long and the short positions
            If tInput.nSignal <> enuAISignalType.enuShort Then
                ' The slot counters advance only for inputs on that side, so long and short slots
                ' are numbered independently. The last argument tells SetGeneType which side the
                ' slot belongs to.
                Call moGeneticAlgorithm.SetGeneType(nLongGene, nGeneType, nNumLongSignals, True)
                nLongGene = nLongGene + 1
            End If

            If tInput.nSignal <> enuAISignalType.enuLong Then
                Call moGeneticAlgorithm.SetGeneType(nShortGene, nGeneType, nNumShortSignals, False)
                nShortGene = nShortGene + 1
            End If
        Next nSig

    End Sub

    ''' <summary>
    ''' Scans bars nStartRec..nStartRec+nNumRec-1 that pass abDataFilter and, unless every bar is
    ''' allowed, were voted for this side. Each rule is tested against the bar's discrete bins. A
    ''' match adds a signal, sets the score and probe, and in AI-indicator mode feeds a per-bar
    ''' statistic into anGARules. Returns True when at least one signal was added.
    ''' </summary>
    Private Function SearchMatchesOld(ByVal oDP As INSDP, _
                                      ByVal nStartRec As Integer, ByVal nNumRec As Integer, _
                                      ByRef oSignals As INSVotingSignals, _
                                      ByVal afData(,) As Single, _
                                      ByVal abDataFilter() As Boolean, _
                                      ByVal anDiscreteData(,) As Integer, _
                                      ByVal nPeriodicity As enuPeriodicity, _
                                      ByVal nCompression As Short, _
                                      ByVal bLong As Boolean, _
                                      ByVal nGenes As Integer, _
                                      ByVal anDynamicIndex() As Integer, _
                                      ByRef anSig() As Integer, ByRef anRec() As Integer, _
                                      ByRef anScore() As Short, _
                                      ByRef aoGAProbe() As CAIProbe, _
                                      ByRef anGARules() As Integer) As Boolean
        Dim nNumRules As Integer
        Dim anVoteSig() As Integer
        Dim anVoteRec() As Integer
        Dim atRules() As CChromosome
        Dim bAIIndicator As Boolean
        Dim anStatistic() As Integer
        Dim nRec As Integer
        Dim nRule As Integer
        Dim nGene As Integer
        Dim nBin As Integer
        Dim nGeneIndex As Integer
        Dim nSignals As Integer
        Dim bMatch As Boolean
        Dim bInvalidData As Boolean
        Dim bAllRecs As Boolean
        Dim anSigTypes() As Integer
        Dim nRuleIndex As Integer
        Dim nStatistic As Integer
        Dim nDynamic As Integer

        ' With no voting signals the method works as an AI indicator: every filtered bar is tested
        ' and anGARules is reallocated. Otherwise only the voted bars are tested, unless there are
        ' no child signals.
        If oSignals Is Nothing Then
            bAIIndicator = True
            bAllRecs = True
            ReDim anGARules(nStartRec + nNumRec - 1)
        Else
            bAllRecs = oSignals.NumChildSignals <= 0
            oSignals.VotedSignals(nPeriodicity, CType(oDP, CNSDPBase).Compression, anVoteSig, anVoteRec, Nothing, Nothing, Nothing)
        End If

        anSigTypes = GetSignalTypes(mcolGenes)
        ReDim anScore(nStartRec + nNumRec - 1)
        nSignals = 0

        ' In dynamic mode the first GA result set is loaded up front. Otherwise nDynamic is -1, so
        ' the first bar with a non-negative dynamic index loads its set below.
        If moGeneticAlgorithm.Dynamic Then
            nDynamic = 0
            If bLong Then
                atRules = matGA(0).LongRules
            Else
                atRules = matGA(0).ShortRules
            End If
        Else
            nDynamic = -1
        End If

        For nRec = nStartRec To nStartRec + nNumRec - 1
            If abDataFilter(nRec) Then
                If bAllRecs OrElse modAIUtils.IsVotedRec(nRec, anVoteSig, anVoteRec, bLong) Then
                    bInvalidData = False
                    nRuleIndex = 0
                    If oSignals Is Nothing Then
                        anGARules(nRec) = 0
                    End If
                    Dim dtRecDate = oDP.Date(nRec)

                    ' In dynamic mode an index of -1 means the bar has no rules. The index only
                    ' moves forward, so a later bar with a smaller index keeps the set already
                    ' loaded.
                    If nDynamic >= 0 AndAlso anDynamicIndex(nRec) = -1 Then
                        atRules = Nothing
                        nNumRules = 0
                    ElseIf anDynamicIndex(nRec) > nDynamic Then
                        nDynamic = anDynamicIndex(nRec)
                        If bLong Then
                            atRules = matGA(nDynamic).LongRules
                        Else
                            atRules = matGA(nDynamic).ShortRules
                        End If
                    End If

                    If atRules IsNot Nothing Then
                        nNumRules = atRules.Length
                    End If
                    ' Without continuous data no rule can be checked, so the bar is skipped.
                    If afData Is Nothing Then
                        nNumRules = 0
                    End If

                    For nRule = 0 To nNumRules - 1
                        If atRules(nRule).Genes IsNot Nothing Then
                            bMatch = True
                            nGeneIndex = 0
                            For nGene = 1 To moGeneticAlgorithm.Genes
                                ' Signal type 0 applies to both sides, 1 to long and 2 to short.
                                ' nGeneIndex counts only this side's genes, so it is the column in
                                ' the rule genes and in anDiscreteData.
                                If anSigTypes(nGene) = 0 Or CBool(IIf(bLong, anSigTypes(nGene) = 1, anSigTypes(nGene) = 2)) Then
                                    ' A value at either Single limit, or NaN (which fails both
                                    ' comparisons), marks the bar's data invalid. That stops every
                                    ' remaining rule for the bar.
                                    If Not afData(nGene, nRec) > Single.MinValue Or Not afData(nGene, nRec) < Single.MaxValue Then
                                        bMatch = False
                                        bInvalidData = True
                                        Exit For
                                    End If
                                    ' A gene value of -1 is a wildcard; any other value must equal
                                    ' the bar's discrete bin.
                                    If atRules(nRule).Genes(nGeneIndex) <> -1 AndAlso anDiscreteData(nRec, nGeneIndex) <> atRules(nRule).Genes(nGeneIndex) Then
                                        bMatch = False
                                        Exit For
                                    End If
                                    nGeneIndex = nGeneIndex + 1
                                End If
                            Next nGene

                            If bInvalidData Then Exit For

                            If bMatch Then
                                modAIUtils.AddSignal(nRec, bLong, anSig, anRec, nSignals)
                                ' The score is the hit rate truncated to a Short. When several
                                ' rules match, the last one wins.
                                anScore(nRec) = CShort(atRules(nRule).HitRate)

                                ' In AI-indicator mode every rule is scanned so that statistics
                                ' can be combined. Otherwise the first match ends the rule loop
                                ' for this bar.
                                If bAIIndicator Then
                                    nRuleIndex = nRuleIndex + 1
                                    If mnStatistic < 0 Then
                                        anGARules(nRec) = nRuleIndex
                                    Else
                                        nStatistic = 0
                                        Select Case mnStatistic
                                            Case 0
                                                ' The scaling keeps decimals in integer form; e.g.
                                                ' Fitness 0.4567 becomes 45.67, and CInt rounds it
                                                ' to 46, with halves going to even.
                                                nStatistic = CInt(atRules(nRule).Fitness * 100.0)
                                            Case 1
                                                nStatistic = CInt(atRules(nRule).Profit * 100.0)
                                            Case 2
                                                nStatistic = CInt(atRules(nRule).APR * 100.0)
                                            Case 3
                                                nStatistic = CInt(atRules(nRule).HitRate * 100.0)
                                            Case 4
                                                nStatistic = CInt(atRules(nRule).SignalToNoiseRatio * 100000.0)
                                            Case 5
                                                nStatistic = CInt(atRules(nRule).WildersRisk * 100000.0)
                                            Case 6
                                                nStatistic = CInt(atRules(nRule).Excursion * 100.0)
                                            Case 7
                                                nStatistic = CInt(atRules(nRule).AvgBarsInTrade * 100.0)
                                            Case 8
                                                nStatistic = atRules(nRule).NumActiveGenes
                                            Case 9
                                                nStatistic = atRules(nRule).Hits
                                            Case 10
                                                nStatistic = CInt(atRules(nRule).StandardDeviation * 1000.0)
                                            Case 11
                                                nStatistic = atRules(nRule).RuleNumber
                                        End Select

                                        ' Calculation 0 sums the values (averaged after the loop),
                                        ' 1 collects them for a median, 2 keeps the maximum and 3
                                        ' the minimum. For 2 and 3 the first matching rule seeds
                                        ' the value.
                                        Select Case mnCalculation
                                            Case 0
                                                anGARules(nRec) = anGARules(nRec) + nStatistic
                                            Case 1
                                                ReDim Preserve anStatistic(nRuleIndex - 1)
                                                anStatistic(nRuleIndex - 1) = nStatistic
                                            Case 2
                                                anGARules(nRec) = IIf(nRuleIndex > 1, Math.Max(nStatistic, anGARules(nRec)), nStatistic)
                                            Case 3
                                                anGARules(nRec) = IIf(nRuleIndex > 1, Math.Min(nStatistic, anGARules(nRec)), nStatistic)
                                        End Select
                                    End If
                                End If

                                ' An existing probe is reused, and each matching rule overwrites
                                ' its fields, so the probe describes the last match.
                                If aoGAProbe(nRec) Is Nothing Then
                                    aoGAProbe(nRec) = New CAIProbe
                                End If
                                aoGAProbe(nRec).Rule = atRules(nRule).RuleNumber
                                aoGAProbe(nRec).HitRate = atRules(nRule).HitRate
                                aoGAProbe(nRec).Fitness = CSng(atRules(nRule).Fitness)
                                aoGAProbe(nRec).StdDev = CSng(atRules(nRule).StandardDeviation)
                                aoGAProbe(nRec).ProfitPerTrade = CSng(atRules(nRule).Profit)
                                aoGAProbe(nRec).Hits = atRules(nRule).Hits
                                aoGAProbe(nRec).APR = CSng(atRules(nRule).APR)
                                aoGAProbe(nRec).LongSig = bLong
                                aoGAProbe(nRec).Dynamic = moGeneticAlgorithm.Dynamic
                                aoGAProbe(nRec).Rec = nRec
                                If moGeneticAlgorithm.Dynamic Then
                                    aoGAProbe(nRec).DynamicDate = matGA(nDynamic).EndDataCollection
                                    aoGAProbe(nRec).DynamicStartDate = atRules(nRule).StartDate
                                End If
                                aoGAProbe(nRec).RuleReqBin = New Integer(nGenes - 1) {}
                                For nBin = 0 To nGenes - 1
                                    aoGAProbe(nRec).RuleReqBin(nBin) = atRules(nRule).Genes(nBin)
                                Next nBin

                                If Not bAIIndicator Then Exit For
                            End If
                        End If
                    Next nRule

                    ' Average example: sums of 300 over three rules give 100. Median example:
                    ' sorted [5,9,12] reads index CInt(1)=1, giving 9. With four values CInt(1.5)
                    ' rounds to 2, the third element.
                    If nRuleIndex > 0 And mnStatistic >= 0 Then
                        If mnCalculation = 0 Then
                            anGARules(nRec) = CInt(anGARules(nRec) / nRuleIndex)
                        ElseIf mnCalculation = 1 Then
                            Array.Sort(anStatistic)
                            anGARules(nRec) = anStatistic(CInt((nRuleIndex - 1) / 2))
                        End If
                    End If
                End If
            End If
        Next nRec

        Return nSignals > 0
    End Function

    ''' <summary>
    ''' Runs the per-bar matcher over the range, writing into private arrays sized
    ''' nStartRec+nNumRec, then copies them into the ByRef outputs. Bars with a signal are compacted
    ''' into anSig and anRec in ascending bar order, with atPatternInfo aligned to them. Returns
    ''' False when afData is Nothing or no bar matched.
    ''' </summary>
    Private Function SearchMatches(ByVal nStartRec As Integer, ByVal nNumRec As Integer, _
                                   ByVal oSignals As INSVotingSignals, _
                                   ByVal afData(,) As Single, _
                                   ByVal abDataFilter() As Boolean, _
                                   ByVal anDiscreteData(,) As Integer, _
                                   ByVal nPeriodicity As enuPeriodicity, _
                                   ByVal nCompression As Short, _
                                   ByVal bLong As Boolean, _
                                   ByVal nGenes As Integer, _
                                   ByVal anDynamicIndex() As Integer, _
                                   ByRef anSig() As Integer, ByRef anRec() As Integer, _
                                   ByRef atPatternInfo() As TypePatternSystemInfo, _
                                   ByRef anScore() As Short, _
                                   ByRef aoGAProbe() As CAIProbe, _
                                   ByRef anGARules() As Integer) As Boolean
        Dim bResult As Boolean
        Dim atPatternSystemInfo() As TypePatternSystemInfo
        Dim anVoteSig() As Integer
        Dim anVoteRec() As Integer
        Dim anSigTypes() As enuAISignalType
        Dim bAllRecs As Boolean
        Dim bAIIndicator As Boolean
        Dim anSignals() As Integer
        Dim anScores() As Short
        Dim aoProbes() As CAIProbe
        Dim anRules() As Integer
        Dim nGeneIndex As Integer
        Dim nIndex As Integer

        ' This Static local keeps its value across calls on the same instance and chooses between
        ' the serial loop and Parallel.For.
        Static bSerial As Boolean = True

        Dim colGeneMapping As New SortedList(Of Integer, Integer)
        Dim colSignals As New SortedList(Of Integer, Integer)
        Dim lstPatternInfo As New List(Of TypePatternSystemInfo)

        ' The signal outputs are cleared first, so the no-data path returns False with anSig and
        ' anRec set to Nothing. In that path the other ByRef arrays are left unchanged.
        anSig = Nothing
        anRec = Nothing

        If afData Is Nothing Then
            bResult = False
        Else
            ReDim anSignals(nStartRec + nNumRec - 1)
            ReDim anScore(nStartRec + nNumRec - 1)
            ReDim anScores(nStartRec + nNumRec - 1)
            ReDim aoProbes(nStartRec + nNumRec - 1)
            ReDim anRules(nStartRec + nNumRec - 1)
            ' Earlier probes are copied over so their objects are reused. aoGAProbe must be
            ' non-null and no longer than nStartRec+nNumRec, or Array.Copy throws.
            Array.Copy(aoGAProbe, aoProbes, aoGAProbe.Length)

            bAIIndicator = oSignals Is Nothing
            If bAIIndicator Then
                bAllRecs = True
                ReDim anGARules(nStartRec + nNumRec - 1)
            Else
                bAllRecs = oSignals.NumChildSignals <= 0
                ' atPatternSystemInfo runs parallel to anVoteRec and is looked up by position when
                ' the results are compacted.
                oSignals.VotedSignals(nPeriodicity, nCompression, anVoteSig, anVoteRec, atPatternSystemInfo, Nothing, Nothing)
            End If

            anSigTypes = GetSignalTypes(mcolGenes)

            'Map each gene used by this side to its position in the rule
            nGeneIndex = 0
            ' The key is the 1-based gene number and the value is its zero-based column for this
            ' side. Example: with types 0,1,2,0 for genes 1 to 4, the long side maps 1→0, 2→1 and
            ' 4→2, and the short side maps 1→0, 3→1 and 4→2.
            For nGene As Integer = 1 To moGeneticAlgorithm.Genes
                If anSigTypes(nGene) = 0 OrElse anSigTypes(nGene) = If(bLong, 1, 2) Then
                    colGeneMapping.Add(nGene, nGeneIndex)
                    nGeneIndex = nGeneIndex + 1
                End If
            Next nGene

            If bSerial Then
                For nRec As Integer = nStartRec To nStartRec + nNumRec - 1
                    If abDataFilter(nRec) Then
                        If bAllRecs OrElse modAIUtils.IsVotedRec(nRec, anVoteSig, anVoteRec, bLong) Then
                            ' A bar with a negative dynamic index, or no GA result at that index,
                            ' is not searched and keeps zero signal, score and rule values.
                            If anDynamicIndex(nRec) >= 0 AndAlso matGA(anDynamicIndex(nRec)) IsNot Nothing Then
                                SearchMatches(bLong, If(bLong, matGA(anDynamicIndex(nRec)).LongRules, matGA(anDynamicIndex(nRec)).ShortRules), _
                                              nRec, bAIIndicator, moGeneticAlgorithm.Dynamic, afData, anDiscreteData, anSigTypes, _
                                              colGeneMapping, nGenes, mnStatistic, mnCalculation, _
                                              anSignals(nRec), anScores(nRec), aoProbes(nRec), anRules(nRec))
                            End If
                        End If
                    End If
                Next nRec
            Else
                ' The upper bound of Parallel.For is exclusive, so it covers the same bars as the
                ' serial loop. Each iteration writes only the array elements at its own nRec.
                Parallel.For(nStartRec, nStartRec + nNumRec, _
                    Sub(nRec As Integer)
                        If abDataFilter(nRec) Then
                            If bAllRecs OrElse modAIUtils.IsVotedRec(nRec, anVoteSig, anVoteRec, bLong) Then
                                If anDynamicIndex(nRec) >= 0 AndAlso matGA(anDynamicIndex(nRec)) IsNot Nothing Then
                                    SearchMatches(bLong, If(bLong, matGA(anDynamicIndex(nRec)).LongRules, matGA(anDynamicIndex(nRec)).ShortRules), _
                                                  nRec, bAIIndicator, moGeneticAlgorithm.Dynamic, afData, anDiscreteData, anSigTypes, _
                                                  colGeneMapping, nGenes, mnStatistic, mnCalculation, _
                                                  anSignals(nRec), anScores(nRec), aoProbes(nRec), anRules(nRec))
                                End If
                            End If
                        End If
                    End Sub)
            End If

            ' The new arrays replace the callers' arrays, so every bar outside the searched ones
            ' reads zero or Nothing.
            anScore = anScores
            aoGAProbe = aoProbes
            anGARules = anRules

            ' The SortedList is keyed by bar, so keys come out ascending. Pattern info is appended
            ' in the same ascending loop order, which keeps lstPatternInfo aligned with
            ' colSignals.
            For nRec As Integer = nStartRec To nStartRec + nNumRec - 1
                If anSignals(nRec) <> 0 Then
                    colSignals.Add(nRec, anSignals(nRec))
                    ' The lookup expects anVoteRec sorted ascending. A bar that is not found, or
                    ' any bar when every bar is allowed, gets Nothing so that the positions still
                    ' line up.
                    nIndex = If(bAllRecs, -1, Array.BinarySearch(anVoteRec, nRec))
                    If nIndex >= 0 Then
                        lstPatternInfo.Add(atPatternSystemInfo(nIndex))
                    Else
                        lstPatternInfo.Add(Nothing)
                    End If
                End If
            Next nRec

            If colSignals.Count > 0 Then
                anSig = colSignals.Values.ToArray()
                anRec = colSignals.Keys.ToArray()
                atPatternInfo = lstPatternInfo.ToArray()
            Else
                anSig = Nothing
                anRec = Nothing
                atPatternInfo = Nothing
            End If

            bResult = anSig IsNot Nothing AndAlso anSig.Length > 0
        End If

        Return bResult
    End Function

    ''' <summary>
    ''' Tests the rules in order against one bar and reports through its ByRef arguments. nSignal is
    ''' 1 for long and 2 for short. Without AI-indicator mode the first match ends the search; with
    ''' it, every matching rule feeds CalculateAIIndicator, and the score and probe come from the
    ''' last match.
    ''' </summary>
    Private Shared Sub SearchMatches(ByVal bLong As Boolean, _
                                     ByVal atRules() As CChromosome, _
                                     ByVal nRec As Integer, _
                                     ByVal bAIIndicator As Boolean, _
                                     ByVal bDynamic As Boolean, _
                                     ByVal afData(,) As Single, _
                                     ByVal anDiscreteData(,) As Integer, _
                                     ByVal anSigTypes() As enuAISignalType, _
                                     ByVal colGeneMapping As SortedList(Of Integer, Integer), _
                                     ByVal nGenes As Integer, _
                                     ByVal nStatisticMethod As Integer, _
                                     ByVal nCalculationMethod As Integer, _
                                     ByRef nSignal As Integer, _
                                     ByRef nScore As Short, _
                                     ByRef oGAProbe As CAIProbe, _
                                     ByRef nGARules As Integer)
        ' Starts as Nothing on each call; CalculateAIIndicator grows it with ReDim Preserve when
        ' calculation method 1 collects per-rule values.
        Dim anStatistic() As Integer

        nSignal = 0
        nScore = 0
        nGARules = 0

        If atRules IsNot Nothing AndAlso atRules.Length <> 0 Then
            Dim oRule As CChromosome
            Dim bMatch As Boolean
            Dim nRuleIndex As Integer = 0

            For nRule As Integer = 0 To atRules.Length - 1
                oRule = atRules(nRule)
                bMatch = True

                ' Only this side's columns are checked. A non-wildcard gene fails the rule if the
                ' bin differs or the value sits at a Single limit, and failing rejects only this
                ' rule, not the bar.
                For Each nGene As Integer In colGeneMapping.Values
                    If oRule.Genes(nGene) <> -1 Then
                        If anDiscreteData(nRec, nGene) <> oRule.Genes(nGene) OrElse afData(nGene, nRec) <= Single.MinValue OrElse afData(nGene, nRec) >= Single.MaxValue Then
                            bMatch = False
                            Exit For
                        End If
                    End If
                Next nGene

                If bMatch Then
                    nSignal = If(bLong, 1, 2)
                    nScore = CShort(oRule.HitRate)
                    SetVoteProbe(oGAProbe, nRec, bLong, oRule, bDynamic)
                    ' The probe is set before the exit, so outside AI-indicator mode it records
                    ' the first matching rule.
                    If Not bAIIndicator Then Exit For
                    CalculateAIIndicator(oRule, nStatisticMethod, nCalculationMethod, nRuleIndex, anStatistic, nGARules)
                End If
            Next nRule

            ' Averaging divides the sum by the number of matches, and the median reads index
            ' CInt((n-1)/2) of the sorted values. Example: [4,7] gives CInt(0.5)=0, so the median
            ' is 4.
            If bAIIndicator AndAlso nRuleIndex > 0 AndAlso nStatisticMethod >= 0 Then
                If nCalculationMethod = 0 Then
                    nGARules = CInt(nGARules / nRuleIndex)
                ElseIf nCalculationMethod = 1 Then
                    Array.Sort(anStatistic)
                    nGARules = anStatistic(CInt((nRuleIndex - 1) / 2))
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Creates the probe if the slot is empty, then overwrites it with the rule's statistics and
    ''' the bar it matched. RuleReqBin is a new array filled element by element, so the probe holds
    ''' its own copy of the required bins. Dynamic start and end dates come from the rule itself.
    ''' </summary>
    Private Shared Sub SetVoteProbe(ByRef oProbe As CAIProbe, ByVal nRec As Integer, ByVal bLong As Boolean, _
                                    ByVal oRule As CChromosome, ByVal bDynamic As Boolean)
        If oProbe Is Nothing Then
            oProbe = New CAIProbe
        End If
        oProbe.Rule = oRule.RuleNumber
        oProbe.HitRate = oRule.HitRate
        oProbe.Fitness = CSng(oRule.Fitness)
        oProbe.StdDev = CSng(oRule.StandardDeviation)
        oProbe.ProfitPerTrade = CSng(oRule.Profit)
        oProbe.Hits = oRule.Hits
        oProbe.APR = CSng(oRule.APR)
        oProbe.LongSig = bLong
        oProbe.Dynamic = bDynamic
        oProbe.Rec = nRec
        If bDynamic Then
            oProbe.DynamicDate = oRule.EndDate
            oProbe.DynamicStartDate = oRule.StartDate
        End If
        oProbe.RuleReqBin = New Integer(oRule.Genes.Length - 1) {}
        For nBin As Integer = 0 To oRule.Genes.Length - 1
            oProbe.RuleReqBin(nBin) = oRule.Genes(nBin)
        Next nBin
    End Sub

    ''' <summary>
    ''' Counts one more matching rule and folds that rule's chosen statistic into nGARules. A
    ''' negative statistic method stores the running match count instead. Values are scaled to
    ''' integers: most by 100, signal-to-noise and Wilder's risk by 100000 (0.00123 becomes 123),
    ''' and standard deviation by 1000; counts and the rule number are not scaled. A method number
    ''' above 11 contributes 0.
    ''' </summary>
    Private Shared Sub CalculateAIIndicator(ByVal oRule As CChromosome, _
                                            ByVal nStatisticMethod As Integer, _
                                            ByVal nCalculationMethod As Integer, _
                                            ByRef nRuleIndex As Integer, _
                                            ByRef anStatistic() As Integer, _
                                            ByRef nGARules As Integer)
        nRuleIndex = nRuleIndex + 1

        If nStatisticMethod < 0 Then
            nGARules = nRuleIndex
        Else
            Dim nStatistic As Integer = 0

            Select Case nStatisticMethod
                Case 0
                    nStatistic = CInt(oRule.Fitness * 100.0)
                Case 1
                    nStatistic = CInt(oRule.Profit * 100.0)
                Case 2
                    nStatistic = CInt(oRule.APR * 100.0)
                Case 3
                    nStatistic = CInt(oRule.HitRate * 100.0)
                Case 4
                    nStatistic = CInt(oRule.SignalToNoiseRatio * 100000.0)
                Case 5
                    nStatistic = CInt(oRule.WildersRisk * 100000.0)
                Case 6
                    nStatistic = CInt(oRule.Excursion * 100.0)
                Case 7
                    nStatistic = CInt(oRule.AvgBarsInTrade * 100.0)
                Case 8
                    nStatistic = oRule.NumActiveGenes
                Case 9
                    nStatistic = oRule.Hits
                Case 10
                    nStatistic = CInt(oRule.StandardDeviation * 1000.0)
                Case 11
                    nStatistic = oRule.RuleNumber
            End Select

            ' Method 1 only stores the value; the caller sorts the values and picks the median
            ' after all rules are seen. Methods 2 and 3 let the first rule seed the value, then
            ' keep the maximum or the minimum.
            Select Case nCalculationMethod
                Case 0
                    nGARules = nGARules + nStatistic
                Case 1
                    ReDim Preserve anStatistic(nRuleIndex - 1)
                    anStatistic(nRuleIndex - 1) = nStatistic
                Case 2
                    nGARules = IIf(nRuleIndex > 1, Math.Max(nStatistic, nGARules), nStatistic)
                Case 3
                    nGARules = IIf(nRuleIndex > 1, Math.Min(nStatistic, nGARules), nStatistic)
            End Select
        End If
    End Sub

End Class
