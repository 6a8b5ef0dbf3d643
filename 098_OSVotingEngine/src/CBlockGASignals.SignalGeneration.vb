Option Strict Off
Option Explicit On

Imports OSGeneticAlgorithmSolver

Partial Public Class CBlockGASignals
    Inherits EldeLin.CStrategyBlockBase

    ''' <summary>
    ''' Runs the trained rules over records nStartRec to nStartRec + nNumRec - 1: loads the gene and
    ''' data-filter inputs, cuts each side's genes into the bins of the rule set that applies to
    ''' the record (the static set, or the dynamic set trained last before it), and matches the
    ''' rules. With oSignals the matches become the vote line (long 1, short 2) with the rules' hit
    ''' rates as scores; without it, anScoresLong/anScoresShort receive the AI indicator value of
    ''' every record. oProbe, when given, receives the match at its record (rule and inputs).
    ''' </summary>
    Private Sub GenerateSignals(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer, ByVal nNumRec As Integer, _
                                ByVal tSettings As TypeAnalyzeSettings, ByVal oSignals As CVotingSignalsBase, _
                                ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, _
                                ByVal sGroup As String, ByVal oProbe As CAIProbe, _
                                ByRef anScoresLong() As Integer, ByRef anScoresShort() As Integer)
        Dim nEnd As Integer = nStartRec + nNumRec
        Dim afInputData(,) As Single, afFilterData(,) As Single
        Dim abLongFilter() As Boolean, abShortFilter() As Boolean
        Dim anLongFilterIndex() As Integer, anShortFilterIndex() As Integer
        Dim aoProbeLong() As CAIProbe = Nothing, aoProbeShort() As CAIProbe = Nothing
        Dim anDynamicIndex(nEnd - 1) As Integer
        Dim anSigTypes() As enuAISignalType = GetSignalTypes(mcolGenes)
        Dim anSigTypesInt(anSigTypes.Length - 1) As Integer
        Dim colSignals As New SortedList(Of Integer, Integer)
        Dim colPatterns As New SortedList(Of Integer, TypePatternSystemInfo)
        Dim anScoreLong() As Short = Nothing, anScoreShort() As Short = Nothing
        Dim aoMatchLong() As CAIProbe = Nothing, aoMatchShort() As CAIProbe = Nothing
        Dim afSideLong(,) As Single = Nothing, afSideShort(,) As Single = Nothing
        Dim anDiscreteLong(,) As Integer = Nothing, anDiscreteShort(,) As Integer = Nothing
        Dim nRec As Integer, nWindow As Integer

        If nNumRec <= 0 OrElse matGA Is Nothing OrElse matGA.Length = 0 Then Exit Sub
        ' A side the rules are not run for (or that has no genes) scores 0 on every record.
        ReDim anScoresLong(nEnd - 1)
        ReDim anScoresShort(nEnd - 1)

        If Not UploadData(mcolGenes, msStrategyPath, oDP, nStartRec, nNumRec, msVBARootName & "Gene", afInputData, Nothing, enuAIType.eGeneticAlgorithm, False, mcolTimeframes) Then Exit Sub
        If Not UploadData(mcolDataFilters, msStrategyPath, oDP, nStartRec, nNumRec, msVBARootName & "Filter", afFilterData, Nothing, enuAIType.eGeneticAlgorithm, True, mcolTimeframes) Then Exit Sub
        If Not UploadSymbolAndGroupIDs(mcolGenes, oDP, nStartRec, nNumRec, sGroup, afInputData) Then Exit Sub
        Call CombineFilterData(mcolDataFilters, nStartRec, nNumRec, afFilterData, abLongFilter, abShortFilter, anLongFilterIndex, anShortFilterIndex, aoProbeLong, aoProbeShort)

        ' The static rule set applies to every record; a dynamic set applies from the end of the
        ' data it was trained on until the next set takes over.
        For nRec = 0 To nEnd - 1
            anDynamicIndex(nRec) = If(moGeneticAlgorithm.Dynamic, -1, 0)
            If moGeneticAlgorithm.Dynamic Then
                For nWindow = 0 To matGA.Length - 1
                    If matGA(nWindow) IsNot Nothing AndAlso matGA(nWindow).EndDataCollection <= oDP.Date(nRec) Then anDynamicIndex(nRec) = nWindow
                Next nWindow
            End If
        Next nRec
        For nRec = 0 To anSigTypes.Length - 1
            anSigTypesInt(nRec) = CInt(anSigTypes(nRec))
        Next nRec

        If moGeneticAlgorithm.RunFor <> CGeneticAlgorithm.enuRunFor.enuShorts Then
            MatchSide(True, oDP, nStartRec, nNumRec, oSignals, afInputData, abLongFilter, anSigTypesInt, anDynamicIndex, _
                      nPeriodicity, nCompression, colSignals, colPatterns, anScoreLong, aoMatchLong, anScoresLong, afSideLong, anDiscreteLong)
        End If
        If moGeneticAlgorithm.RunFor <> CGeneticAlgorithm.enuRunFor.enuLongs Then
            MatchSide(False, oDP, nStartRec, nNumRec, oSignals, afInputData, abShortFilter, anSigTypesInt, anDynamicIndex, _
                      nPeriodicity, nCompression, colSignals, colPatterns, anScoreShort, aoMatchShort, anScoresShort, afSideShort, anDiscreteShort)
        End If

        If oSignals IsNot Nothing Then
            Dim anSig() As Integer = colSignals.Values.ToArray()
            Dim anRec() As Integer = colSignals.Keys.ToArray()
            Dim atPatternInfo() As TypePatternSystemInfo = colPatterns.Values.ToArray()
            oSignals.SetVoteLine(nPeriodicity, nCompression, oDP.NumRec, anSig.Length, anSig, anRec, atPatternInfo, anScoreLong, anScoreShort)
        End If

        ' The probe takes the long match at its record, else the short one, with the inputs of
        ' that side and their bins.
        If oProbe IsNot Nothing AndAlso oProbe.Rec >= nStartRec AndAlso oProbe.Rec < nEnd Then
            If aoMatchLong IsNot Nothing AndAlso aoMatchLong(oProbe.Rec) IsNot Nothing Then
                CopyProbe(aoMatchLong(oProbe.Rec), oProbe, afSideLong, anDiscreteLong)
            ElseIf aoMatchShort IsNot Nothing AndAlso aoMatchShort(oProbe.Rec) IsNot Nothing Then
                CopyProbe(aoMatchShort(oProbe.Rec), oProbe, afSideShort, anDiscreteShort)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Matches one side's rules: the side's genes are taken from afInputData (rows 1 to the number
    ''' of genes) in gene order and cut into the bins of the rule set of each record.
    ''' </summary>
    Private Sub MatchSide(ByVal bLong As Boolean, ByVal oDP As CNSDPBase, ByVal nStartRec As Integer, ByVal nNumRec As Integer, _
                          ByVal oSignals As CVotingSignalsBase, ByVal afInputData(,) As Single, ByVal abFilter() As Boolean, _
                          ByVal anSigTypes() As Integer, ByVal anDynamicIndex() As Integer, _
                          ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, _
                          ByVal colSignals As SortedList(Of Integer, Integer), ByVal colPatterns As SortedList(Of Integer, TypePatternSystemInfo), _
                          ByRef anScore() As Short, ByRef aoMatches() As CAIProbe, ByRef anAIValues() As Integer, _
                          ByRef afSide(,) As Single, ByRef anDiscrete(,) As Integer)
        Dim nEnd As Integer = nStartRec + nNumRec
        Dim nGenes As Integer = CountInputs(mcolGenes, bLong)
        Dim afBins(,) As Single = Nothing
        Dim anSig() As Integer = Nothing, anRec() As Integer = Nothing
        Dim atPatternInfo() As TypePatternSystemInfo = Nothing
        Dim anGARules() As Integer = Nothing
        Dim nCol As Integer, nGene As Integer, nRec As Integer, nFirst As Integer
        Dim oGA As CGeneticAlgorithm

        If nGenes <= 0 Then Exit Sub
        ReDim afSide(nGenes - 1, nEnd - 1)
        ReDim anDiscrete(nEnd - 1, nGenes - 1)
        nCol = 0
        For nGene = 1 To anSigTypes.Length - 1
            If anSigTypes(nGene) = enuAISignalType.enuBoth OrElse anSigTypes(nGene) = If(bLong, enuAISignalType.enuLong, enuAISignalType.enuShort) Then
                For nRec = nStartRec To nEnd - 1
                    afSide(nCol, nRec) = afInputData(nGene, nRec)
                Next nRec
                nCol += 1
            End If
        Next nGene

        ' Each run of records under one rule set is binned with that set's grid.
        nRec = nStartRec
        Do While nRec < nEnd
            nFirst = nRec
            Do While nRec < nEnd AndAlso anDynamicIndex(nRec) = anDynamicIndex(nFirst)
                nRec += 1
            Loop
            If anDynamicIndex(nFirst) >= 0 AndAlso matGA(anDynamicIndex(nFirst)) IsNot Nothing Then
                oGA = If(bLong, matGA(anDynamicIndex(nFirst)).LongGA, matGA(anDynamicIndex(nFirst)).ShortGA)
                If oGA Is Nothing Then oGA = moGeneticAlgorithm
                oGA.DiscretizeData(nFirst, nRec, afInputData, anDiscrete, afBins, bLong, nGenes, anSigTypes, matGA(anDynamicIndex(nFirst)).EndDataCollection)
            End If
        Loop

        aoMatches = New CAIProbe(nEnd - 1) {}
        If SearchMatches(nStartRec, nNumRec, oSignals, afSide, abFilter, anDiscrete, nPeriodicity, nCompression, bLong, nGenes, anDynamicIndex, _
                         anSig, anRec, atPatternInfo, anScore, aoMatches, anGARules) Then
            For nRec = 0 To anRec.Length - 1
                If colSignals.ContainsKey(anRec(nRec)) Then
                    colSignals(anRec(nRec)) = colSignals(anRec(nRec)) Or anSig(nRec)
                Else
                    colSignals.Add(anRec(nRec), anSig(nRec))
                    colPatterns.Add(anRec(nRec), If(atPatternInfo Is Nothing, Nothing, atPatternInfo(nRec)))
                End If
            Next nRec
        End If
        If oSignals Is Nothing Then anAIValues = anGARules
    End Sub

    Private Shared Sub CopyProbe(ByVal oMatch As CAIProbe, ByVal oProbe As CAIProbe, ByVal afSide(,) As Single, ByVal anDiscrete(,) As Integer)
        Dim nCol As Integer
        Dim nIndex As Integer

        oProbe.Rule = oMatch.Rule
        oProbe.HitRate = oMatch.HitRate
        oProbe.Fitness = oMatch.Fitness
        oProbe.StdDev = oMatch.StdDev
        oProbe.ProfitPerTrade = oMatch.ProfitPerTrade
        oProbe.Hits = oMatch.Hits
        oProbe.APR = oMatch.APR
        oProbe.LongSig = oMatch.LongSig
        oProbe.Dynamic = oMatch.Dynamic
        oProbe.DynamicDate = oMatch.DynamicDate
        oProbe.DynamicStartDate = oMatch.DynamicStartDate
        oProbe.RuleReqBin = oMatch.RuleReqBin
        For nCol = 0 To afSide.GetLength(0) - 1
            nIndex = oProbe.AIResults.Add(False, afSide(nCol, oProbe.Rec))
            oProbe.AIResults(nIndex).Bin = anDiscrete(oProbe.Rec, nCol)
        Next nCol
    End Sub

End Class
