' Turns genetic-algorithm population members into a table of good rules, scores rule hit lists as
' equity curves, and periodically swaps poorly performing inputs for new ones. SelectNewGoodRules
' takes each unprocessed member that passes its constraints and may trim its genes with
' GeneReduction. It then screens the member against matGoodRules, checks it on every validation
' set and rescores it on the full dataset before appending it. Scoring always runs FindHits first
' and feeds its hit list to CalculateFitnessByIndividual, so a chromosome's statistics are read
' only after that pair has run on the dataset in question. GetECStats and GetECStatsNew turn hit
' bar indices into compounded equity, drawdown and gain figures; the newer one adds a position
' limit, workday projection and a consistency weighting. DoAutoInputs reads and writes the project
' settings file, downloads server inputs at most once per seven days, and rebuilds the rule and
' grid tables around the inputs it replaces.
Option Strict On

Imports System.IO
Imports System.Runtime.Serialization
Imports EldeLin.modOTError
Imports OSUtility
Imports OSUtility.CIni
Imports OSUtility.modMiningUtils
Imports OSUtility.CTokenizer
Imports EldeLin.modMain
Imports VB = Microsoft.VisualBasic

Partial Public Class CGeneticAlgorithm
    Implements ISerializable

#Region "Members"

    ' Attributes of objects of this class

    ' Filters

    ' Gene reduction

    ' Automatically choose new inputs

#End Region

#Region "Methods"

    ''' <summary>
    ''' Each member of matPopulation is processed at most once: only a member that passes its
    ''' constraints, has hits and is not yet flagged is worked on. It is flagged afterwards whether
    ''' or not it became a good rule, so a rejected member is never retried. All reduction and
    ''' rescoring is done on tCopied rather than on the member itself. An exception is handled here
    ''' only when FilterNativeException returns True; otherwise it propagates to the caller.
    ''' </summary>
    Public Sub SelectNewGoodRules(oCachedStats As SortedList(Of String, CChromosome), _
                                  ByVal nNumGenes As Integer, _
                                  ByVal dEndDate As Date, _
                                  ByVal dStartDate As Date, _
                                  ByVal oDataSetTrain As CGADataSet, _
                                  ByVal aoDataSetValidation() As CGADataSet, _
                                  ByVal oDataSetAll As CGADataSet, _
                                  ByVal abRequired() As Boolean)
        ' Perform good rule selection for all new members of the population

        Dim tCopied As CChromosome, tValidated As CChromosome
        Dim anHits As List(Of Integer)
        ' abUsed, abDeleted and aDeleteEffect are allocated and filled only when
        ' mbGeneReduction_Analyze is set, and the gene deletion count reads them only under the
        ' same flag.
        Dim abUsed() As Boolean = Nothing
        Dim abDeleted() As Boolean = Nothing
        Dim aDeleteEffect() As CDeleteEffect = Nothing
        Dim fFoundGreaterOrEqualTvalidated, bValidateOK, bGoodRuleSelectionOK As Boolean
        Dim nInd As Integer

        ' Passed to FilterNativeException in the exception filter, and its text is appended to the
        ' logged stack trace.
        Dim sSourceCodeLocation As String = String.Empty

        ' Best Rules First includes only rules that:
        '      (A) perform well against the Training Set data and 
        '      (B) perform well in all Validation Sets.  Namely, the rule is better than existing
        '         rules (or a relative of an existing rule) with respect to fitness.  And it does not
        '         break any of the constraints against all validation sets and the full dataset.
        ' The user selects, via GUI input, how many best rules to keep as part of the GARule table.
        ' Best Rules First include performing gene reduction on the good rule and possibly
        '      selecting the best of the reduced good rule/original good rule for (B).
        '
        ' New population members only perform this when they are encountered for the first time.

        Try

            ' The population array is walked over mnPopulationSize + mnNoOfRules entries, so it
            ' must hold at least that many members.
            For nInd = 0 To mnPopulationSize + mnNoOfRules - 1
                ' bValidateOK starts as the member's own constraint result and may be replaced by
                ' the reduced rule's result below.
                bValidateOK = matPopulation(nInd).ConstraintsOK
                ' #Condition: current rules does not already have PerformedGoodRuleSelection=TRUE
                If bValidateOK AndAlso matPopulation(nInd).Hits > 0 AndAlso (Not matPopulation(nInd).PerformedGoodRuleSelection) Then

                    ' Make a copy of the population member
                    tCopied = New CChromosome(matPopulation(nInd))

                    ' The three arrays are re-created for every member, so flags left by an
                    ' earlier member cannot leak into manGeneDeleteCount.
                    If mbGeneReduction_Analyze Then
                        ' If analyzing gene reduction perform gene reduction here--but for this population member only
                        ReDim abUsed(nNumGenes - 1)
                        ReDim abDeleted(nNumGenes - 1)
                        ReDim aDeleteEffect(nNumGenes - 1)
                        ' GeneReduction runs in its non-final, cached mode here (bFinalStats
                        ' False). Every path through it returns True, so acceptance of the reduced
                        ' rule rests on bValidateOK. With mbGeneReduction_Remove set, tCopied
                        ' itself is overwritten by the reduced rule.
                        bGoodRuleSelectionOK = GeneReduction(tCopied, _
                                                             oCachedStats, _
                                                             False, _
                                                             nNumGenes, _
                                                             dEndDate, _
                                                             dStartDate, _
                                                             oDataSetTrain, _
                                                             abRequired, _
                                                             mbGeneReduction_Remove, _
                                                             abUsed, _
                                                             abDeleted, _
                                                             aDeleteEffect)
                        ' Dates are stamped after reduction, so they hold whether or not
                        ' GeneReduction reinitialised tCopied.
                        tCopied.StartDate = dStartDate
                        tCopied.EndDate = dEndDate
                        ' Only when genes were actually removed from tCopied is its constraint
                        ' result re-read; otherwise the original member's result stands.
                        If mbGeneReduction_Remove Then bValidateOK = tCopied.ConstraintsOK
                    Else
                        ' Skip gene reduction 
                        bGoodRuleSelectionOK = True
                    End If

                    ' #Condition: current rule is a good rule (does not break any constraints against the training set 
                    '    against the current time period)
                    If bValidateOK AndAlso bGoodRuleSelectionOK Then

                        ' Screen out existing good rules.  A new rule might be better than an existing good rule. Example:
                        ' fi has 10 hits and the current gen has 10 hits.  So, a new rule comes up that has 20 hits but
                        ' the same fitnes, we do not want to keep both rules.
                        fFoundGreaterOrEqualTvalidated = False
                        ' CompareTo yields a Boolean here. True means an existing good rule ranks
                        ' greater than or equal to the candidate, which rejects the candidate. The
                        ' scan stops at the first such rule, and an empty table leaves the flag
                        ' False. matGoodRules must be an allocated array, even if empty, because
                        ' its Length and UBound are read.
                        For n As Integer = 0 To matGoodRules.Length - 1
                            fFoundGreaterOrEqualTvalidated = matGoodRules(n).CompareTo(tCopied)
                            If fFoundGreaterOrEqualTvalidated Then Exit For
                        Next

                        If Not fFoundGreaterOrEqualTvalidated Then

                            ' #Condition: current rule is a good rule in all of the validation sets
                            tValidated = New CChromosome(tCopied)
                            ' tValidated is a separate chromosome, so scoring on validation sets
                            ' does not overwrite tCopied, which is rescored on the full dataset
                            ' later. bValidateOK is reset so that an empty validation array counts
                            ' as passing.
                            bValidateOK = True

                            For nValidate As Integer = 0 To aoDataSetValidation.Length - 1

                                ' Reset clears the statistics left by the previous validation set,
                                ' so each set is judged on its own.
                                tValidated.Reset()

                                ' Find hits for validation sets
                                anHits = FindHits(tValidated, _
                                                  Nothing, _
                                                  mbFilterInTrade, _
                                                  False, _
                                                  aoDataSetValidation(nValidate), _
                                                  nNumGenes, _
                                                  mbDontCare, _
                                                  mnConstraintMinNumActiveGenes, _
                                                  mnDiscretization)

                                ' Calculate fitness for the validation sets
                                CalculateFitnessByIndividual(tValidated, _
                                                             Nothing, _
                                                             False, _
                                                             False, _
                                                             False, _
                                                             anHits, _
                                                             aoDataSetValidation(nValidate), _
                                                             nNumGenes, _
                                                             mnECMaxPositions, _
                                                             False, _
                                                             dStartDate, _
                                                             dEndDate)

                                ' The first validation set that breaks a constraint ends the loop;
                                ' later sets are not scored.
                                If Not tValidated.ConstraintsOK Then
                                    ' THEN: If any constraint is false, then the validation fails
                                    bValidateOK = False
                                    Exit For
                                End If
                            Next nValidate

                            ' Passing rules are rescored on oDataSetAll with the fourth FindHits
                            ' and CalculateFitnessByIndividual arguments True, the position
                            ' GeneReduction fills with bFinalStats. The stored good rule therefore
                            ' carries full-dataset statistics rather than training ones.
                            If bValidateOK Then
                                ' The rule passes all validations

                                ' Find hits to add the rule to the goodrule table with full dataset
                                anHits = FindHits(tCopied, _
                                                  Nothing, _
                                                  mbFilterInTrade, _
                                                  True, _
                                                  oDataSetAll, _
                                                  nNumGenes, _
                                                  mbDontCare, _
                                                  mnConstraintMinNumActiveGenes, _
                                                  mnDiscretization)

                                ' Calculate fitness for all the data
                                CalculateFitnessByIndividual(tCopied, _
                                                             Nothing, _
                                                             False, _
                                                             True, _
                                                             False, _
                                                             anHits, _
                                                             oDataSetAll, _
                                                             nNumGenes, _
                                                             mnECMaxPositions, _
                                                             False, _
                                                             dStartDate, _
                                                             dEndDate)

                                ' Best rule first
                                ' Filter out alike rules from this rule set.  Rules added to matGoodRules
                                ' earlier are good because they have top fitness.
                                If NewUniqueRule(tCopied, matGoodRules) Then

                                    ' ReDim Preserve copies the array into one slot larger, so
                                    ' each addition costs time proportional to the table size.
                                    ReDim Preserve matGoodRules(UBound(matGoodRules) + 1)

                                    ' Add rule to good rule set
                                    matGoodRules(UBound(matGoodRules)) = tCopied

                                    ' Record which genes were deleted to achieve this good rule
                                    If mbGeneReduction_Analyze Then
                                        ' Add gene deletion consequences to gene deletion count
                                        ' EX: Increment gene deletion count when added rule deleted the gene
                                        For nGene As Integer = 0 To nNumGenes - 1
                                            ' Only genes that were active before reduction and
                                            ' that GeneReduction marked deleted are counted.
                                            ' Example: with genes 0 and 2 active and gene 2
                                            ' deleted, only manGeneDeleteCount(2) grows by one,
                                            ' and gene 1, never active, is untouched.
                                            If abUsed(nGene) Then
                                                If abDeleted(nGene) Then manGeneDeleteCount(nGene) += 1
                                            End If
                                        Next nGene
                                    End If

                                End If
                            End If

                        End If

                    End If

                    ' Indicate the population member has performed GoodRuleSelection 1x.  This ensures that this population
                    ' rule never goes through this process again.
                    matPopulation(nInd).PerformedGoodRuleSelection = True

                End If
            Next

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sSourceCodeLocation)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sSourceCodeLocation, False)
        End Try

    End Sub

    ''' <summary>
    ''' A candidate counts as a duplicate only when all ten statistics match an existing rule
    ''' exactly; a difference in any one, however small, makes it new. Structurally different rules
    ''' with identical statistics are treated as alike. The scan is linear, and an empty table
    ''' always returns True.
    ''' </summary>
    Private Function NewUniqueRule(ByVal oCandidate As CChromosome, _
                                   ByVal matGoodRules() As CChromosome) As Boolean
        ' Return TRUE if the rule is new.  FALSE if the rule is alike to an existing good rule

        Dim nInd As Integer

        For nInd = 0 To matGoodRules.Length - 1

            If matGoodRules(nInd).Hits = oCandidate.Hits AndAlso _
            matGoodRules(nInd).HitRate = oCandidate.HitRate AndAlso _
            matGoodRules(nInd).Fitness = oCandidate.Fitness AndAlso _
            matGoodRules(nInd).StandardDeviation = oCandidate.StandardDeviation AndAlso _
            matGoodRules(nInd).Profit = oCandidate.Profit AndAlso _
            matGoodRules(nInd).APR = oCandidate.APR AndAlso _
            matGoodRules(nInd).EC = oCandidate.EC AndAlso _
            matGoodRules(nInd).Excursion = oCandidate.Excursion AndAlso _
            matGoodRules(nInd).Uniqueness = oCandidate.Uniqueness AndAlso _
            matGoodRules(nInd).WildersRisk = oCandidate.WildersRisk Then
                Return False
            End If

        Next nInd

        Return True

    End Function

    ''' <summary>
    ''' Rules act as an OR vote: a bar is a hit of the set when any rule hits it. The array overload
    ''' of FindHits returns one hit list per rule in oRules order. The lists are merged,
    ''' FilterInTrade is applied, and the merged list is scored on a fresh chromosome whose
    ''' direction comes from bLong. Nothing or an empty list returns that chromosome unscored.
    ''' </summary>
    Private Function EvaluateGARules(ByVal oRules As List(Of CChromosome), _
                                     ByVal oDataSet As CGADataSet, _
                                     ByVal bLong As Boolean, _
                                     ByVal nNumGenes As Integer, _
                                     ByVal dStartDate As Date, _
                                     ByVal dEndDate As Date) As CChromosome
        ' Evaluate a set of rules against a Dataset.  The rules are interpreted as a set of voting rules.

        Dim osSymbols As SortedList(Of String, String) = New SortedList(Of String, String)
        Dim antHits() As List(Of Integer)
        Dim onComposite As SortedList(Of Integer, Integer) = New SortedList(Of Integer, Integer)
        Dim tHits As List(Of Integer) = New List(Of Integer)
        Dim oResult As CChromosome = New CChromosome(bLong)
        Dim nRuleInd As Integer

        ' New Integer(nNumGenes) {} sets the upper bound to nNumGenes, giving nNumGenes + 1
        ' elements.
        oResult.Genes = New Integer(nNumGenes) {}
        ' #Condition: GA rules are entered
        If oRules Is Nothing OrElse oRules.Count = 0 Then
            Return oResult
        End If

        ' Find the hits of every rule
        antHits = FindHits(oRules.ToArray, _
                           Nothing, _
                           True, _
                           True, _
                           oDataSet, _
                           nNumGenes, _
                           mbDontCare, _
                           mnConstraintMinNumActiveGenes, _
                           mnDiscretization)

        ' Union of all hits and removing duplicates
        For nRuleInd = 0 To oRules.Count - 1
            ' onComposite is keyed by bar index, so duplicates collapse and the union comes out in
            ' ascending bar order. Example: rule A hits {3, 7} and rule B hits {7, 9}, giving {3,
            ' 7, 9}.
            For Each nHit As Integer In antHits(nRuleInd)
                If Not onComposite.ContainsKey(nHit) Then
                    onComposite.Add(nHit, nHit)
                End If
            Next nHit
        Next nRuleInd

        ' Remove all but first bar in a trade and add again if exactly one bar away from exit
        tHits = FilterInTrade(New List(Of Integer)(onComposite.Values), oDataSet)

        ' Calculate the fitness
        CalculateFitnessByIndividual(oResult, Nothing, False, True, False, tHits, oDataSet, nNumGenes, mnECMaxPositions, False, dStartDate, dEndDate)

        Return oResult

    End Function

    ''' <summary>
    ''' Builds a compounded equity curve from 100000 starting equity, one step per entry date. Gain
    ''' and maximum drawdown are returned as fractions. fHR is the fraction of dates whose trades
    ''' summed to zero or more, nNumTrades the number of distinct entry dates, and fNumBarsInTrade
    ''' the sum over dates of the mean bars held. With no hits, fHR becomes 0 divided by 0, which is
    ''' NaN for Single.
    ''' </summary>
    Private Sub GetECStats(ByVal oHits As List(Of Integer), _
                           ByVal asSymbols() As String, _
                           ByVal adDates() As Date, _
                           ByVal afProfit() As Single, _
                           ByVal anBarsInTrade() As Integer, _
                           ByRef fGain As Single, _
                           ByRef fMaxDD As Single, _
                           ByRef fHR As Single, _
                           ByRef nNumTrades As Integer, _
                           ByRef fNumBarsInTrade As Single)

        Dim otFilteredHits As SortedList(Of Date, SortedList(Of Integer, String)) = New SortedList(Of Date, SortedList(Of Integer, String))
        Dim onFilteredBarInTrade As List(Of Integer) = New List(Of Integer)
        Dim fMaxEquty As Single = 100000.0F
        Dim fCurEquity As Single = 100000.0F
        Dim nLastExitBar As Integer
        Dim sLastSym As String = ""

        fGain = 0
        fMaxDD = 0
        fHR = 0
        nNumTrades = 0
        fNumBarsInTrade = 0

        Dim fAvgTrade As Single
        Dim nBarsInTrade As Integer

        ' Filter out all but first bar in trade
        For Each nHit As Integer In oHits
            ' A hit opens a trade only if it lies past the exit bar of the last kept trade or
            ' belongs to another symbol. Example: hits 10, 11 and 15 on one symbol with
            ' anBarsInTrade(10) = 3 keep 10 (exit 13), skip 11 and keep 15.
            If nHit > nLastExitBar Or asSymbols(nHit) <> sLastSym Then
                onFilteredBarInTrade.Add(nHit)
                nLastExitBar = nHit + anBarsInTrade(nHit)
                sLastSym = asSymbols(nHit)
            End If
        Next

        ' Create a sorted list of the trades by date
        For Each nBar As Integer In onFilteredBarInTrade
            ' Trades that share an entry date are grouped, and the outer SortedList yields the
            ' dates in ascending order for the curve.
            If Not otFilteredHits.ContainsKey(adDates(nBar)) Then
                otFilteredHits.Add(adDates(nBar), New SortedList(Of Integer, String))
            End If
            otFilteredHits(adDates(nBar)).Add(nBar, asSymbols(nBar))
        Next

        ' Calculate the equity curve
        For Each oDate As Date In otFilteredHits.Keys
            fAvgTrade = 0
            nBarsInTrade = 0
            For Each nBar As Integer In otFilteredHits(oDate).Keys
                fAvgTrade += afProfit(nBar)
                nBarsInTrade += anBarsInTrade(nBar)
            Next
            ' afProfit is in percent, and trades on one date share equity equally. Two trades of 2
            ' and -1 average 0.5, so 100000 becomes 100500.
            fCurEquity *= 1 + fAvgTrade / otFilteredHits(oDate).Count / 100

            If fCurEquity >= fMaxEquty Then
                fMaxEquty = fCurEquity
            Else
                ' Drawdown is measured from the highest equity reached so far, as a fraction: a
                ' peak of 110000 falling to 99000 gives 0.1.
                If (fMaxEquty - fCurEquity) / fMaxEquty > fMaxDD Then
                    fMaxDD = (fMaxEquty - fCurEquity) / fMaxEquty
                End If
            End If
            ' fAvgTrade still holds the date's sum here; its sign matches the mean, so the hit
            ' count is the same either way.
            fHR += If(fAvgTrade >= 0, 1, 0)
            nNumTrades += 1
            ' Integer / Integer in VB yields a Double, so the mean bars held is not truncated
            ' before conversion.
            fNumBarsInTrade += CSng(nBarsInTrade / otFilteredHits(oDate).Count)
        Next

        fGain = (fCurEquity - 100000.0F) / 100000.0F
        fHR = fHR / nNumTrades

    End Sub

    ''' <summary>
    ''' Simulates a portfolio of at most nMaxPositions equal slots. Each admitted trade contributes
    ''' its per-bar geometric gain, divided by nMaxPositions, on every date it is held. Daily equity
    ''' is then compounded over weekdays from dStartDate to dEndDate. The outputs are total gain,
    ''' maximum drawdown as a fraction, an annualised gain weighted by CalculateConsistency, and the
    ''' number of dates that carry an entry or a held position.
    ''' </summary>
    Private Shared Sub GetECStatsNew(ByVal oHits As List(Of Integer), _
                                     ByVal nMaxPositions As Integer, _
                                     ByVal dStartDate As Date, _
                                     ByVal dEndDate As Date, _
                                     ByVal oDataSet As CGADataSet, _
                                     ByRef fECTotalGain As Single, _
                                     ByRef ECfMaxDD As Single, _
                                     ByRef fECAvgGain As Single, _
                                     ByRef nECNumBarsInTrade As Integer)

        Dim otFilteredHits As SortedList(Of Date, SortedList(Of Integer, String)) = New SortedList(Of Date, SortedList(Of Integer, String))
        Dim nBarsInTrade As SortedList(Of Date, SortedList(Of Integer, Integer)) = New SortedList(Of Date, SortedList(Of Integer, Integer))
        Dim oProfitByDate As SortedList(Of Date, SortedList(Of Integer, Single)) = New SortedList(Of Date, SortedList(Of Integer, Single))
        Dim nNumberActive As SortedList(Of Date, Integer) = New SortedList(Of Date, Integer)
        Dim oTotalProfitByDate As SortedList(Of Date, Single) = New SortedList(Of Date, Single)
        Dim onFilteredBarInTrade As List(Of Integer) = New List(Of Integer)
        Dim afCurEquity() As Single
        Dim fMaxEquty As Single = 100000.0F
        Dim fCurEquity As Single = 100000.0F
        Dim nLastExitBar As Integer
        Dim sLastSym As String = ""

        fECTotalGain = 0
        ECfMaxDD = 0
        nECNumBarsInTrade = 0

        Dim nDateInd As Integer
        Dim oAddDate, oCurDate As Date
        Dim nTradeLen As Integer
        Dim fAvgGain As Single = 0
        Dim nInd As Integer

        ' Filter out all but first bar in trade
        For Each nHit As Integer In oHits
            ' This is the same first-bar filter as in GetECStats, except that hits with zero bars
            ' in trade are dropped, which also keeps the exponent below from dividing by zero.
            If nHit > nLastExitBar Or oDataSet.asSymbols(nHit) <> sLastSym Then
                If oDataSet.anBarsInTrade(nHit) > 0 Then
                    onFilteredBarInTrade.Add(nHit)
                    nLastExitBar = nHit + oDataSet.anBarsInTrade(nHit)
                    sLastSym = oDataSet.asSymbols(nHit)
                End If
            End If
        Next

        ' V1.52 Create a sorted list of the trades by date
        '       Include profit
        For Each nBar As Integer In onFilteredBarInTrade

            nTradeLen = oDataSet.anBarsInTrade(nBar)
            oCurDate = oDataSet.adDates(nBar)

            ' Trade profit is spread as a constant per-bar rate: 10 percent over 2 bars gives
            ' 1.1^(1/2) - 1, about 0.0488 per bar. A loss beyond 100 percent has no real root, so
            ' its rate is set to -1.
            If 1 + oDataSet.afProfit(nBar) / 100 >= 0 Then
                fAvgGain = CSng(((1 + oDataSet.afProfit(nBar) / 100) ^ (1 / oDataSet.anBarsInTrade(nBar))) - 1)
            Else
                fAvgGain = -1
            End If

            If Not otFilteredHits.ContainsKey(oCurDate) Then
                otFilteredHits.Add(oCurDate, New SortedList(Of Integer, String))
            End If
            otFilteredHits(oCurDate).Add(nBar, oDataSet.asSymbols(nBar))

            If Not nBarsInTrade.ContainsKey(oCurDate) Then
                nBarsInTrade.Add(oCurDate, New SortedList(Of Integer, Integer))
            End If
            nBarsInTrade(oCurDate).Add(nBar, oDataSet.anBarsInTrade(nBar))

            If Not oProfitByDate.ContainsKey(oDataSet.adDates(nBar)) Then
                oProfitByDate.Add(oDataSet.adDates(nBar), New SortedList(Of Integer, Single))
            End If
            oProfitByDate(oDataSet.adDates(nBar)).Add(nBar, fAvgGain)

        Next

        ' Calculate the equity curve and num bars in trade
        For Each oDate As Date In otFilteredHits.Keys
            nDateInd = nDateInd + 1

            ' Entry dates are registered even when no trade on them is admitted, so they are
            ' counted in nECNumBarsInTrade.
            If Not nNumberActive.ContainsKey(oDate) Then
                nNumberActive.Add(oDate, 0)
                oTotalProfitByDate.Add(oDate, 0)
            End If

            For Each nBar As Integer In otFilteredHits(oDate).Keys
                ' The slot limit is checked against the positions already active on the entry
                ' date. Each admitted trade adds to that date's count, because its first held bar
                ' is the entry bar, so later trades on the same date see it. With nMaxPositions of
                ' zero nothing is admitted and the division below is never reached.
                If nNumberActive(oDate) < nMaxPositions Then
                    For n As Integer = 0 To nBarsInTrade(oDate)(nBar) - 1
                        ' A held bar's date comes from the data when the bar index is in range and
                        ' its date is not earlier than the entry; otherwise it is projected n
                        ' workdays from the entry date.
                        If nBar + n < oDataSet.adDates.Length AndAlso oDataSet.adDates(nBar + n) >= oDate Then
                            oAddDate = oDataSet.adDates(nBar + n)
                        Else
                            oAddDate = ECCalcTradeDate(oDate, n)
                        End If

                        If Not nNumberActive.ContainsKey(oAddDate) Then
                            nNumberActive.Add(oAddDate, 0)
                            oTotalProfitByDate.Add(oAddDate, 0)
                        End If
                        nNumberActive(oAddDate) += 1
                        ' Each slot carries 1/nMaxPositions of equity: with 5 slots, a per-bar
                        ' gain of 0.0488 adds about 0.00976 to that day's return. Overlapping
                        ' trades sum on the same day.
                        oTotalProfitByDate(oAddDate) += oProfitByDate(oDataSet.adDates(nBar))(nBar) / nMaxPositions
                    Next n
                End If
            Next
        Next

        ' Populate array from start date to end date
        ReDim afCurEquity(Math.Max(1, CInt(dEndDate.Date.Subtract(dStartDate.Date).TotalDays)))
        ' afCurEquity was sized to the calendar-day span plus one, with at least two elements.
        ' Weekends are skipped below, so fewer elements are used, and the array is trimmed
        ' afterwards. Element 0 holds the starting 100000.
        afCurEquity(0) = fCurEquity
        oCurDate = dStartDate
        ' The walk runs at least once, steps one calendar day at a time and jumps from Saturday to
        ' Monday. Lookup is by exact Date value, so a day's return applies only when its key
        ' equals oCurDate, including the time of day.
        Do
            nInd += 1
            If oTotalProfitByDate.ContainsKey(oCurDate) Then
                fCurEquity *= 1 + oTotalProfitByDate(oCurDate)
            End If
            afCurEquity(nInd) = fCurEquity
            If fCurEquity >= fMaxEquty Then
                fMaxEquty = fCurEquity
            Else
                If (fMaxEquty - fCurEquity) / fMaxEquty > ECfMaxDD Then
                    ECfMaxDD = CSng((fMaxEquty - fCurEquity) / fMaxEquty)
                End If
            End If
            oCurDate = oCurDate.AddDays(1)
            If oCurDate.DayOfWeek = DayOfWeek.Saturday Then oCurDate = oCurDate.AddDays(2)
        Loop Until oCurDate.Date >= dEndDate.Date
        ' Trims the array to the days actually walked, so the annualisation below counts weekdays
        ' only.
        ReDim Preserve afCurEquity(nInd)

        ' This counts distinct dates that carry an entry or a held position, not bars.
        nECNumBarsInTrade = oTotalProfitByDate.Count
        fECTotalGain = CSng((fCurEquity - 100000.0F) / 100000.0F)

        If afCurEquity.Length > 0 Then
            Dim fConsistency As Single = CalculateConsistency(afCurEquity)
            ' Annualised over 260 trading days: a total gain of 0.1 across 130 points gives 1.1^2
            ' - 1 = 0.21, and a consistency of 0.5 turns that into 0.105. Fewer than 21 points
            ' give a consistency of 0, and therefore a result of 0.
            fECAvgGain = CSng((1 + fECTotalGain) ^ (260 / afCurEquity.Length) - 1)
            fECAvgGain = fECAvgGain * fConsistency
        Else
            fECAvgGain = Single.MinValue
        End If

    End Sub

    ''' <summary>
    ''' Whole groups of five workdays are jumped as seven calendar days. The remainder is then
    ''' stepped one day at a time, leaping two days past any Saturday or Sunday reached. Example:
    ''' Thursday plus 3 goes to Friday, then Saturday becomes Monday, then Tuesday. A negative count
    ''' steps backwards the same way, and zero returns dDate unchanged.
    ''' </summary>
    Private Shared Function ECCalcTradeDate(ByVal dDate As Date, _
                                            ByVal nNumDays As Integer) As Date
        ' Add the number of days to a date by counting only work days

        Dim nNumWeeks As Integer
        Dim nRemainderDays As Integer
        Dim nNumDaysAbsVal As Integer = Math.Abs(nNumDays)

        nNumWeeks = CInt(nNumDaysAbsVal \ 5)
        nRemainderDays = nNumDaysAbsVal Mod 5

        dDate = dDate.AddDays(CInt(Math.Sign(nNumDays) * nNumWeeks * 7))

        For nInd As Integer = 0 To nRemainderDays - 1
            dDate = dDate.AddDays(Math.Sign(nNumDays))
            If dDate.DayOfWeek = DayOfWeek.Sunday OrElse dDate.DayOfWeek = DayOfWeek.Saturday Then
                dDate = dDate.AddDays(Math.Sign(nNumDays) * 2)
            End If
        Next

        Return dDate

    End Function

    ''' <summary>
    ''' Splits the curve into consecutive windows of 21 points. The first point of a window is the
    ''' baseline, the 21st is compared with it, and the next point starts a new window. Example: 50
    ''' points close windows at indexes 20 and 41 and leave the last 8 points unused; one rise out
    ''' of two windows gives 0.5. Nothing, an empty array, or fewer than 21 points return 0.
    ''' </summary>
    Private Shared Function CalculateConsistency(ByVal afEquity() As Single) As Single
        ' Calculate the consistency of the positive period gains

        Dim nPeriodLen As Integer = 20
        Dim fEqBasline As Single
        Dim nNumBars As Integer
        Dim nNumPeriods As Integer
        Dim nNumPosPeriods As Integer

        If afEquity Is Nothing OrElse afEquity.Count = 0 Then
            Return 0
        End If

        For n As Integer = 0 To afEquity.Length - 1
            If nNumBars = 0 Then
                fEqBasline = afEquity(n)
            End If
            nNumBars += 1
            If nNumBars > nPeriodLen Then
                nNumBars = 0
                nNumPeriods += 1
                If afEquity(n) > fEqBasline Then
                    nNumPosPeriods += 1
                End If
            End If
        Next

        If nNumPeriods > 0 Then
            Return CSng(1.0F * nNumPosPeriods / nNumPeriods)
        Else
            Return 0
        End If

    End Function

    ''' <summary>
    ''' Greedy backward elimination: each active, non-required gene is tentatively set to -1 and the
    ''' test rule is rescored. The deletion is kept when fitness stays within
    ''' mfGeneReduction_MinDeltaFitnessPerc of the current baseline. In the normal mode accepted
    ''' deletions replace the working rule, and passes repeat until one makes no change. With
    ''' bFinalStats each gene is judged alone against the original, so only one pass runs. abUsed
    ''' and aoDeleteEffect are reset here but abDeleted is only ever set, so the caller supplies it
    ''' cleared.
    ''' </summary>
    Private Function GeneReduction(ByVal oChromosome As CChromosome, _
                                   ByVal oCachedStats As SortedList(Of String, CChromosome), _
                                   ByVal bFinalStats As Boolean, _
                                   ByVal nNumGenes As Integer, _
                                   ByVal dDate As Date, _
                                   ByVal dStartDate As Date, _
                                   ByVal oDataSet As CGADataSet, _
                                   ByVal abRequired() As Boolean, _
                                   ByVal bRemove As Boolean, _
                                   ByRef abUsed() As Boolean, _
                                   ByRef abDeleted() As Boolean, _
                                   ByRef aoDeleteEffect() As CDeleteEffect) As Boolean
        ' Run gene reduction on the population rule to generate a good rule with fewer active
        ' genes than the original population rule.
        ' ------------------------------------------------------------------------------------

        Dim oTestChromosome As CChromosome
        Dim oWorkChromosome As CChromosome
        Dim onHits As List(Of Integer)
        Dim fFitness, fProfit, fHitRate, fEC As Double
        Dim bCurrentChromosomeImproved As Boolean

        For n As Integer = 0 To nNumGenes - 1
            ' -1 marks an inactive gene, both here when filling abUsed and below when a gene is
            ' deleted.
            abUsed(n) = (oChromosome.Genes(n) <> -1)
            aoDeleteEffect(n) = New CDeleteEffect
        Next

        ' #Condition: the candidate gene reduced rule has more than one active gene
        If oChromosome.NumActiveGenes = 1 Then
            ' A rule with a single active gene is left as it is, with no deletions recorded.
            Return True
        End If

        ' Find the hits and calculate the fitness criteria for the original population rule
        ' 
        oWorkChromosome = New CChromosome(oChromosome)

        ' Only the final mode recomputes the baseline; otherwise the statistics already stored on
        ' the chromosome serve as the baseline.
        If bFinalStats Then

            ' Return "actual" statistics, not the ones computed from cached stats
            onHits = FindHits(oWorkChromosome, _
                              Nothing, _
                              mbFilterInTrade, _
                              bFinalStats, _
                              oDataSet, _
                              nNumGenes, _
                              mbDontCare, _
                              mnConstraintMinNumActiveGenes, _
                              mnDiscretization)

            CalculateFitnessByIndividual(oWorkChromosome, _
                                         Nothing, _
                                         False, _
                                         bFinalStats, _
                                         True, _
                                         onHits, _
                                         oDataSet, _
                                         nNumGenes, _
                                         mnECMaxPositions, _
                                         False, _
                                         dStartDate, _
                                         dDate)

        End If

        fFitness = oWorkChromosome.Fitness
        fProfit = oWorkChromosome.Profit
        fHitRate = oWorkChromosome.HitRate
        fEC = oWorkChromosome.EC

        Do

            bCurrentChromosomeImproved = False

            For nGene As Integer = 0 To nNumGenes - 1

                ' Find hits and calculate fitness for reduced rule
                ' 
                If oWorkChromosome.Genes(nGene) <> -1 Then
                    ' Screen out the required genes from deletion
                    If Not abRequired(nGene) Then

                        ' Make sure at least one gene remains in candidate
                        ' 
                        If oWorkChromosome.NumActiveGenes = 1 Then
                            ' The last active gene is never deleted; reaching it ends the current
                            ' pass.
                            Exit For
                        End If

                        oTestChromosome = New CChromosome(oWorkChromosome)
                        oTestChromosome.Genes(nGene) = -1
                        ' Reset clears the copied statistics so the test rule is scored from
                        ' scratch. In the normal mode oCachedStats is handed to both FindHits and
                        ' CalculateFitnessByIndividual, with the third fitness argument True.
                        oTestChromosome.Reset()

                        onHits = FindHits(oTestChromosome, _
                                          oCachedStats, _
                                          mbFilterInTrade, _
                                          bFinalStats, _
                                          oDataSet, _
                                          nNumGenes, _
                                          mbDontCare, _
                                          mnConstraintMinNumActiveGenes, _
                                          mnDiscretization)

                        CalculateFitnessByIndividual(oTestChromosome, _
                                                     oCachedStats, _
                                                     Not bFinalStats, _
                                                     bFinalStats, _
                                                     True, _
                                                     onHits, _
                                                     oDataSet, _
                                                     nNumGenes, _
                                                     mnECMaxPositions, _
                                                     False, _
                                                     dStartDate, _
                                                     dDate)


                        ' A test rule with no hits is neither recorded nor accepted, which leaves
                        ' that gene's CDeleteEffect as newly constructed.
                        If oTestChromosome.Hits > 0 Then

                            ' Record the change in the different measures
                            ' -------------------------------
                            aoDeleteEffect(nGene).dFitness = Math.Round(fFitness - oTestChromosome.Fitness, 5)
                            aoDeleteEffect(nGene).dPPT = Math.Round(fProfit - oTestChromosome.Profit, 5)
                            aoDeleteEffect(nGene).dHR = Math.Round(fHitRate - oTestChromosome.HitRate, 5)
                            aoDeleteEffect(nGene).dEC = Math.Round(fEC - oTestChromosome.EC, 5)

                            ' Example: a baseline fitness of 2.0 and
                            ' mfGeneReduction_MinDeltaFitnessPerc of 0.05 give a threshold of 1.9,
                            ' so a test fitness of 1.95 is accepted.
                            If oTestChromosome.Fitness >= fFitness * (1 - mfGeneReduction_MinDeltaFitnessPerc) Then

                                ' Note gene that was deleted
                                ' -------------------------------
                                abDeleted(nGene) = True

                                ' In final mode a passing gene is only flagged; the working rule
                                ' and the baseline stay as they were.
                                If Not bFinalStats Then

                                    ' Reduction results in an improved chromosome
                                    ' ------------------------------------------------------
                                    bCurrentChromosomeImproved = True

                                    ' Make the reduced gene set the new rule
                                    ' -----------------------------------------------------------------------
                                    oWorkChromosome = oTestChromosome

                                    fFitness = oWorkChromosome.Fitness
                                    fProfit = oWorkChromosome.Profit
                                    fHitRate = oWorkChromosome.HitRate
                                    fEC = oWorkChromosome.EC
                                End If

                            End If

                        End If

                    End If
                End If

            Next nGene

        Loop Until Not bCurrentChromosomeImproved

        ' Only with bRemove is the caller's chromosome reinitialised from the reduced rule;
        ' otherwise the caller receives only the flag and effect arrays.
        If bRemove Then
            oChromosome.Initialize(oWorkChromosome)
        End If

        ' Every path through this function returns True.
        Return True

    End Function

    ''' <summary>
    ''' Each enabled constraint compares one statistic with its threshold, and a disabled one
    ''' passes, except Profit and APR, which must then be at least 0. Hit bounds scale by
    ''' fSampleRatio: a minimum of 100 hits with a ratio of 0.3 needs at least 30. With mbDontCare
    ''' the rule needs mnConstraintMinNumActiveGenes active genes, and the maximum applies only when
    ''' mbDontCare and mbConstraintMaxGenesEnabled are both set; otherwise one active gene suffices.
    ''' A rule with no hits always fails.
    ''' </summary>
    Private Function CheckContraints(ByVal tRule As CChromosome, ByVal fSampleRatio As Single) As Boolean

        Return tRule.Hits > 0 AndAlso _
               ( _
                    (mbConstraintMinProfitEnabled AndAlso tRule.Profit >= mfConstraintMinProfit) OrElse _
                    (Not mbConstraintMinProfitEnabled AndAlso tRule.Profit >= 0) _
               ) AndAlso _
               ( _
                    (mbConstraintMinAPREnabled AndAlso tRule.APR >= mfConstraintMinAPR) OrElse _
                    (Not mbConstraintMinAPREnabled AndAlso tRule.APR >= 0) _
               ) AndAlso _
               ( _
                    (mbConstraintMinHitRateEnabled AndAlso tRule.HitRate >= mfConstraintMinHitRate) OrElse _
                    (Not mbConstraintMinHitRateEnabled) _
               ) AndAlso _
               ( _
                    (mbConstraintMinHitsEnabled AndAlso tRule.Hits >= mnConstraintMinHits * fSampleRatio) OrElse _
                    (Not mbConstraintMinHitsEnabled) _
               ) AndAlso _
               ( _
                    (mbConstraintMaxHitsEnabled AndAlso tRule.Hits <= mnConstraintMaxHits * fSampleRatio) OrElse _
                    (Not mbConstraintMaxHitsEnabled) _
               ) AndAlso _
               ( _
                    (mbDontCare AndAlso tRule.NumActiveGenes >= mnConstraintMinNumActiveGenes) OrElse _
                    (Not mbDontCare AndAlso tRule.NumActiveGenes > 0) _
               ) AndAlso _
               ( _
                    (mbDontCare And mbConstraintMaxGenesEnabled AndAlso tRule.NumActiveGenes <= mnConstraintMaxNumActiveGenes) OrElse _
                    (Not (mbDontCare And mbConstraintMaxGenesEnabled) AndAlso tRule.NumActiveGenes > 0) _
               ) AndAlso _
               ( _
                    (mbConstraintMaxExcursionEnabled AndAlso tRule.Excursion <= mfConstraintMaxExcursion) OrElse _
                    (Not mbConstraintMaxExcursionEnabled) _
               ) AndAlso _
               ( _
                    (mbConstraintMinUniquenessEnabled AndAlso tRule.Uniqueness >= mfConstraintMinUniqueness) OrElse _
                    (Not mbConstraintMinUniquenessEnabled) _
               ) AndAlso _
               ( _
                    (mbConstraintMinECEnabled AndAlso tRule.EC >= mfConstraintMinEC) OrElse _
                    (Not mbConstraintMinECEnabled) _
               )
    End Function

    ''' <summary>
    ''' The steps run in a fixed order. Server inputs are refreshed if due, and the project file is
    ''' optionally backed up. For each direction in mnRunFor, the method chooses inputs to drop and
    ''' new ones to try, then deletes the dropped rules. It then rebuilds the grid, info and
    ''' disabled-genes tables and finally adds the new inputs through ReplaceInputs.
    ''' </summary>
    Public Sub DoAutoInputs(ByVal colGenes As Collection, _
                            ByVal delValidateInput As CInputTracking.DelegateValidateInput)
        ' Automatically remove rules that have performed poorly and replace them with new rules.
        ' Be careful to maintain (some) exploratory power.

        Dim colInputs As SortedList(Of String, CInputTracking)
        Dim colNewInputs As SortedList(Of String, CInputTracking) = New SortedList(Of String, CInputTracking)
        Dim colInputLongs As SortedList(Of String, CInputTracking) = Nothing
        Dim colInputShorts As SortedList(Of String, CInputTracking) = Nothing
        Dim nCount, nCountShorts As Integer
        Dim anInputsToRemoveLong As SortedList(Of Integer, Integer) = New SortedList(Of Integer, Integer)
        Dim anInputsToRemoveShort As SortedList(Of Integer, Integer) = New SortedList(Of Integer, Integer)
        Dim dLastDownLoaded As Date
        Dim nThresholdBase As Integer
        Dim nNumTotal As Integer
        Dim nNumToTry, nNumExploratory As Integer
        Dim bDownload As Boolean
        Dim dServerInputsLastDownLoaded As Date
        Dim sSourceCodeLocation As String = String.Empty

        Try

            ' dServerInputsLastDownLoaded keeps this fixed default throughout, and it is the value
            ' LoadGrid and ReplaceInputs receive.
            dServerInputsLastDownLoaded = New Date(1970, 1, 1)
            CInputTracking.CreateInputTrackingTable(msPath, msName)
            Using oProjIni As New CIni(msPath, msName)
                dLastDownLoaded = oProjIni.LoadData("GASettings", _
                                                    "ServerInputsLastDownLoaded", _
                                                    New Date(1970, 1, 1))

                ' Download new server inputs if we haven't in 7 days
                If dLastDownLoaded < Now.AddDays(-7) Then
                    ' Set current date
                    oProjIni.SaveData("GASettings", _
                                      "ServerInputsLastDownLoaded", _
                                      Now)
                    ' The new timestamp is saved before the download is attempted, so a failed
                    ' download is not retried until another seven days pass.
                    bDownload = True
                End If
            End Using

            ' Download new server inputs if we haven't in 7 days
            If bDownload Then

                goProcess.ProcessMajor = "Downloading Server Inputs"

                ' Any download or save error is swallowed here so the rest of the method still
                ' runs.
                Try
                    ' Download from server
                    colInputs = CGAServer.DownloadInputs(mnAutoInputs_DownloadTable, True)
                    ' Save to file
                    goProcess.ProcessMajor = "Saving Server Inputs (Longs)"
                    CInputTracking.SaveServerInputs(msPath, msName, colInputs)

                    ' Download from server
                    colInputs = CGAServer.DownloadInputs(mnAutoInputs_DownloadTable, False)
                    ' Save to file
                    goProcess.ProcessMajor = "Saving Server Inputs (Shorts)"
                    CInputTracking.SaveServerInputs(msPath, msName, colInputs)

                Catch oExcept As Exception
                End Try

                ' Clears the progress caption after the download, whether or not it succeeded.
                goProcess.ProcessMajor = ""

            End If

            If mbAutoInputs_Log Then
                ' The backup copy is named by inserting a timestamp before the .ots extension of
                ' msPath.
                File.Copy(msPath, msPath.Replace(".ots", Format(Now, "_yyyyMMdd_HHmmss") & ".ots"))
            End If

            ' Count inputs
            nThresholdBase = mnAutoInputsMaxInputs + mnAutoInputsNumInputReplacement

            ' Example: mnAutoInputsMaxInputs 50, mnAutoInputsNumInputReplacement 5 and 53 long
            ' inputs give a threshold of 55 and ask to remove 53 + 5 - 55 = 3. The count
            ' DetermineInputsToReplace actually returns is used next, so with 3 removed, 55 - 53 +
            ' 3 = 5 inputs are tried. At 0.2 exploratory, 1 of those is exploratory and 4 are
            ' regular; an exploratory share above the number to try is cut to floor(nNumToTry
            ' times the percent).
            If mnRunFor = enuRunFor.enuLongs Or mnRunFor = enuRunFor.enuBoth Then
                nCount = CountInputs(colGenes, True)
                nNumTotal = nCount + mnAutoInputsNumInputReplacement - nThresholdBase
                If nNumTotal < 0 Then nNumTotal = 0
                anInputsToRemoveLong = DetermineInputsToReplace(True, nNumTotal)
                nNumTotal = anInputsToRemoveLong.Count
                nNumToTry = nThresholdBase - nCount + nNumTotal
                If nNumToTry < 0 Then nNumToTry = 0
                nNumExploratory = CInt(mnAutoInputsNumInputReplacement * mfAutoInputs_ExploratoryPercent)
                If nNumExploratory > nNumToTry Then nNumExploratory = CInt(Math.Floor(nNumToTry * mfAutoInputs_ExploratoryPercent))
                colInputLongs = CInputTracking.GetInputsToTry(msPath, msName, True, colGenes, mnFitnessType, nNumToTry - nNumExploratory, nNumExploratory, delValidateInput)
                Call DeleteRules(True, anInputsToRemoveLong)
            End If

            ' The short side repeats the same arithmetic using its own count and removal list.
            If mnRunFor = enuRunFor.enuShorts Or mnRunFor = enuRunFor.enuBoth Then
                nCountShorts = CountInputs(colGenes, False)
                nNumTotal = nCountShorts + mnAutoInputsNumInputReplacement - nThresholdBase
                If nNumTotal < 0 Then nNumTotal = 0
                anInputsToRemoveShort = DetermineInputsToReplace(False, nNumTotal)
                nNumTotal = anInputsToRemoveShort.Count
                nNumToTry = nThresholdBase - nCountShorts + nNumTotal
                If nNumToTry < 0 Then nNumToTry = 0
                nNumExploratory = CInt(mnAutoInputsNumInputReplacement * mfAutoInputs_ExploratoryPercent)
                If nNumExploratory > nNumToTry Then nNumExploratory = CInt(Math.Floor(nNumToTry * mfAutoInputs_ExploratoryPercent))
                colInputShorts = CInputTracking.GetInputsToTry(msPath, msName, False, colGenes, mnFitnessType, nNumToTry - nNumExploratory, nNumExploratory, delValidateInput)
                Call DeleteRules(False, anInputsToRemoveShort)
            End If

            ' LoadGrid receives the input counts taken before the dropped rules were deleted.
            If CheckGridTable(True) Then LoadGrid(msName, nCount, True, dServerInputsLastDownLoaded)
            If CheckGridTable(False) Then LoadGrid(msName, nCountShorts, False, dServerInputsLastDownLoaded)
            ' After DeleteSamples, the grid, info and disabled-genes tables are dropped and
            ' recreated for both directions, so ReplaceInputs starts from fresh tables.
            Call DeleteSamples()
            DeleteGridTable(True)
            DeleteGridTable(False)
            DeleteInfoTable(True)
            DeleteInfoTable(False)
            CreateInfoTable(True)
            CreateInfoTable(False)
            CreateDisabledGenesTable(True)
            CreateDisabledGenesTable(False)

            ' Long and short candidates are merged into one list, and their keys must differ
            ' because SortedList.Add throws on a duplicate key.
            If colInputLongs IsNot Nothing Then
                For Each sKey As String In colInputLongs.Keys
                    colNewInputs.Add(sKey, colInputLongs.Item(sKey))
                Next sKey
            End If
            If colInputShorts IsNot Nothing Then
                For Each sKey As String In colInputShorts.Keys
                    colNewInputs.Add(sKey, colInputShorts.Item(sKey))
                Next sKey
            End If

            ' Add new inputs
            ReplaceInputs(colNewInputs, Nothing, -1, -1, Nothing, anInputsToRemoveLong, anInputsToRemoveShort, dServerInputsLastDownLoaded)

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sSourceCodeLocation)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sSourceCodeLocation, False)
        End Try

    End Sub

#End Region

End Class
