' Finds which data set records each chromosome's active genes match, and turns those matches into
' fitness statistics used to rank the population. FindHits builds one hit list per individual in
' parallel: it scans the record list of the rarest active gene and tests the remaining genes.
' CalculateFitness hands each list to CalculateFitnessByIndividual, which adds up the selected
' metrics, applies recency weighting and the deviation penalty, and checks constraints.
' OrderByFitness then sorts so that rules meeting their constraints come first. A SortedList keyed
' by gene ID caches scored chromosomes; the parallel loops only read it, and it is written outside
' them. CountRules separately counts stored rules through SQL.
Imports System.Runtime.InteropServices
Imports OSUtility
Imports OSUtility.modAITypes
Imports OSUtility.modUtility
Imports OSUtility.modDate
Imports OSUtility.modMiningUtils
Imports EldeLin

Partial Public Class CGeneticAlgorithm
    Implements System.Runtime.Serialization.ISerializable

#Region "Process Rules Table to Count Hits"

    ''' <summary>
    ''' Returns how many rows of the long or short rules table match the criteria built by
    ''' SelectRulesTables, with each listed gene also required to be -1. It returns 0 when the table
    ''' does not exist, and also after a logged failure, since the function then ends without
    ''' returning a value.
    ''' </summary>
    Public Function CountRules(ByVal atGenes() As TypeInput, ByVal bLong As Boolean, ByVal dDate As Date,
                               ByVal sAccuracyClause As String, ByVal anGeneList() As Integer) As Integer

        Const PROCEDURE As String = "CountRules"
        Dim sSQL As String = vbNullString
        Dim oRS As dao.Recordset
        Dim oDB As dao.Database = Nothing
        Dim i As Integer
        Dim bSwap As Boolean
        Dim nNumRecords As Integer = 0
        Dim sNativeExceptionInfo As String = String.Empty
        Dim oCADOConn As CADOConnection = Nothing

        Try

            oCADOConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
            ' The table name is the escaped model name plus the long or short suffix, so each
            ' model and direction has its own table.
            Dim sTableName As String = SQLFixup(msName) & If(bLong, LONG_RULES_TABLE, SHORT_RULES_TABLE)

            oCADOConn.Open()
            If oCADOConn.TableExists(sTableName) Then

                'build up SQL query to search for any rules
                sSQL = "SELECT COUNT(*) AS RecNum" & SelectRulesTables(atGenes, bLong, dDate, sAccuracyClause, oCADOConn, bSwap)

                ' The existence check runs on the ADO connection, but the count query itself runs
                ' through a separate DAO database opened on the same file path.
                oDB = goDBEngine().OpenDatabase(msPath, False, False)

                If Not anGeneList Is Nothing Then
                    For i = 0 To anGeneList.Length - 1
                        ' The clause joins with AND once "WHERE" appears after position 0 in the
                        ' text so far, and otherwise starts a WHERE; the gene index passed in is
                        ' mapped to its column through GetInputIndex.
                        sSQL &= If(sSQL.LastIndexOf("WHERE") > 0, " AND ", " WHERE ") & "Gene" & GetInputIndex(atGenes, anGeneList(i), bLong) & " = -1"
                    Next
                End If

                oRS = oDB.OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenDynaset)

                ' COUNT(*) returns exactly one row, so reading the first record's RecNum field is
                ' enough.
                nNumRecords = CInt(oRS.Fields("RecNum").Value)

                oRS.Close()
                oDB.Close()
                oDB = Nothing

            End If
            oCADOConn.Close()
            oCADOConn.Dispose()

            Return nNumRecords

        Catch Except As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
            LogError(Except, Err.Number, Err.Description, Except.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
            If Not oDB Is Nothing Then oDB.Close()
            If Not oCADOConn Is Nothing Then
                oCADOConn.Close()
                oCADOConn.Dispose()
            End If
        End Try

    End Function

#End Region

    ''' <summary>
    ''' Runs the shared overload on this instance's population and settings, giving one hit list per
    ''' chromosome in population order. On a logged failure it returns Nothing.
    ''' </summary>
    Public Function FindHits(ByVal oCachedStats As SortedList(Of String, CChromosome), ByVal bAllStats As Boolean, ByVal oDataSet As CGADataSet,
                             ByVal nNumGenes As Integer) As List(Of Integer)()

        Const PROCEDURE As String = "FindHits"
        Dim sNativeExceptionInfo As String = String.Empty

        Try

			Return FindHits(matPopulation, oCachedStats, mbFilterInTrade, bAllStats, oDataSet, nNumGenes, mbDontCare, mnConstraintMinNumActiveGenes, mnDiscretization)

		Catch Except As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
            LogError(Except, Err.Number, Err.Description, Except.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Each iteration writes only its own slot of aoHits, so the parallel loop needs no locking on
    ''' the array. oCachedStats is only read here, which is why cache writes must not overlap this
    ''' call.
    ''' </summary>
    Private Shared Function FindHits(ByVal atPopulation() As CChromosome, ByVal oCachedStats As SortedList(Of String, CChromosome), ByVal bFilterInTrade As Boolean,
                                         ByVal bAllStats As Boolean, ByVal oDataSet As CGADataSet,
                                         ByVal nNumGenes As Integer, ByVal bDontCare As Boolean, ByVal nConstraintMinNumActiveGenes As Integer, ByVal nDiscretization As Integer) As List(Of Integer)()

        Static bShowProgress As Boolean = False
        bShowProgress = False

        Dim aoHits(atPopulation.Length - 1) As List(Of Integer)

        If bShowProgress Then

            For nIndividual As Integer = 0 To atPopulation.Length - 1

                aoHits(nIndividual) =
                    FindHits(atPopulation(nIndividual), oCachedStats, bFilterInTrade, bAllStats, oDataSet, nNumGenes,
                             bDontCare, nConstraintMinNumActiveGenes, nDiscretization)

            Next

        Else

            Parallel.For(0, atPopulation.Length,
                Sub(nIndividual As Integer)

                    aoHits(nIndividual) =
                        FindHits(atPopulation(nIndividual), oCachedStats, bFilterInTrade, bAllStats, oDataSet, nNumGenes,
                                 bDontCare, nConstraintMinNumActiveGenes, nDiscretization)

                End Sub)

        End If

        Return aoHits

    End Function

    ''' <summary>
    ''' Returns the indices of matching records. It returns Nothing when the chromosome was already
    ''' scored or is cached (unless bAllStats is set), and an empty list when don't-care mode leaves
    ''' too few active genes. A gene value of -1 means the gene is inactive and matches anything.
    ''' </summary>
    Private Shared Function FindHits(ByVal oChromosome As CChromosome, ByVal oCachedStats As SortedList(Of String, CChromosome), ByVal bFilterInTrade As Boolean,
                              ByVal bAllStats As Boolean, ByVal oDataSet As CGADataSet,
                              ByVal nNumGenes As Integer, ByVal bDontCare As Boolean, ByVal nConstraintMinNumActiveGenes As Integer, ByVal nDiscretization As Integer) As List(Of Integer)

        Dim oHits As New List(Of Integer)
        ' Maps each active gene's record count to its gene index, so that sorted order puts the
        ' rarest gene first.
        Dim oGenes As New SortedList(Of Integer, Integer)
        Dim nMinGene As Integer = -1
        Dim nCount As Integer

        Dim oFirstHits As List(Of Integer)
        Dim bMatch As Boolean

        If Not bAllStats Then

            If oChromosome.Hits > 0 Then Return Nothing

            If Not oCachedStats Is Nothing Then
                If oCachedStats.ContainsKey(oChromosome.GenesID) Then
                    Return Nothing
                End If
            End If

            If bDontCare AndAlso oChromosome.NumActiveGenes < nConstraintMinNumActiveGenes Then
                Return oHits
            End If

        End If

        For nGene As Integer = 0 To nNumGenes - 1

            If oChromosome.Genes(nGene) <> -1 Then

				' anLookup(gene, value) holds the records in which that gene has that value; its
				' Count is how selective the gene is.
				nCount = oDataSet.anLookup(nGene, oChromosome.Genes(nGene)).Count

                ' Keys must be unique, so a tied count is bumped upward. For example, genes with
                ' counts 50 and 50 get keys 50 and 51, so the ordering is only approximate after
                ' ties.
                While oGenes.ContainsKey(nCount)
                    nCount += 1
                End While

                oGenes.Add(nCount, nGene)
			End If

        Next nGene


		' With no active gene every record matches. Otherwise, scanning the rarest gene's records
		' and testing only the other genes keeps the inner loop shortest.
		If oGenes.Count = 0 Then
			' When every gene is inactive, the candidates are all records, 0 up to the record
			' count of the first data column minus one.
			oFirstHits = New List(Of Integer)(Enumerable.Range(0, oDataSet.anDataSet(0).Length))
		Else
			oFirstHits = oDataSet.anLookup(oGenes.Values(0), oChromosome.Genes(oGenes.Values(0)))
			oGenes.RemoveAt(0) 'first key always has the min number of hits, no need to check those days
		End If


		' Each candidate from the rarest gene's list is kept only if every remaining active gene
		' has the same value in that record; the first mismatch stops the test.
		For Each nRecordLoop As Integer In oFirstHits

			bMatch = True
			For Each nGeneLoop As Integer In oGenes.Values

				If oChromosome.Genes(nGeneLoop) <> oDataSet.anDataSet(nGeneLoop)(nRecordLoop) Then
					bMatch = False
					Exit For
				End If

			Next

			If bMatch Then oHits.Add(nRecordLoop)

		Next

        ' Rules that match too broadly are treated as having no hits. With 100000 records and
        ' nDiscretization 4 the limit is 12500, so 15000 hits are cleared but 11000 are kept. Both
        ' operands are Integers under "/", so the division is done in Double, and a zero
        ' nDiscretization gives an infinite limit instead of an exception.
        If oHits.Count > 10000 AndAlso oHits.Count > oDataSet.anDataSet(0).Length / nDiscretization / 2 Then
			oHits.Clear()
		End If

        If bFilterInTrade Then oHits = FilterInTrade(oHits, oDataSet)

        Return oHits

    End Function

    ''' <summary>
    ''' Drops hits that fall inside the trade opened by the previous kept hit on the same symbol.
    ''' For example, with hits 10, 12 and 20 and 5 bars in trade at record 10, the trade ends at 15:
    ''' hit 12 is dropped and hit 20 is kept. The comparison is against the last kept record, so
    ''' hits are expected in ascending order.
    ''' </summary>
    Private Shared Function FilterInTrade(ByVal oHits As List(Of Integer), oDataSet As CGADataSet) As List(Of Integer)

        Dim oTempHits As New List(Of Integer)
        Dim nEndOfTradeRecord As Integer
		Dim sLastSymbol As String = ""

        For Each nRecord As Integer In oHits
            ' "Or" evaluates both sides, and a change of symbol always starts a new trade,
            ' whatever the end record.
            If nRecord > nEndOfTradeRecord Or oDataSet.asSymbols(nRecord) <> sLastSymbol Then
                oTempHits.Add(nRecord)
                nEndOfTradeRecord = nRecord + oDataSet.anBarsInTrade(nRecord)
				sLastSymbol = oDataSet.asSymbols(nRecord)
			End If
        Next


        Return oTempHits


    End Function

#Region "Public Methods"

    ''' <summary>
    ''' Scores the first mnPopulationSize + mnNoOfRules chromosomes, so matPopulation and aoHits
    ''' must hold at least that many entries, in matching order.
    ''' </summary>
    Public Sub CalculateFitness(ByVal oCachedStats As SortedList(Of String, CChromosome), ByVal aoHits() As List(Of Integer), ByVal oDataSet As CGADataSet,
                                ByVal nGenes As Integer, ByVal dStartDate As Date, ByVal dEndDate As Date)

		Dim sChromosomeID As String

        Dim bShowProgress As Boolean = False
        bShowProgress = False

        If bShowProgress Then
            For nChromosome As Integer = 0 To mnPopulationSize + mnNoOfRules - 1
                CalculateFitnessByIndividual(matPopulation(nChromosome), oCachedStats, bShowProgress, False, False, aoHits(nChromosome), oDataSet, nGenes, mnECMaxPositions, False, dStartDate, dEndDate)
            Next
        Else
            ' In the parallel path bAllowCacheUpdate is passed as False, so no individual writes
            ' to the non-thread-safe SortedList during the loop.
            Parallel.For(0, mnPopulationSize + mnNoOfRules, Sub(nChromosome As Integer) CalculateFitnessByIndividual(matPopulation(nChromosome), oCachedStats, bShowProgress, False, False, aoHits(nChromosome), oDataSet, nGenes, mnECMaxPositions, False, dStartDate, dEndDate))
            If Not oCachedStats Is Nothing Then
                ' The cache is filled afterwards on one thread. Only IDs not yet present are
                ' added, so when two chromosomes in one generation share genes, the first one is
                ' stored.
                For nChromosome As Integer = 0 To mnPopulationSize + mnNoOfRules - 1
                    sChromosomeID = matPopulation(nChromosome).GenesID()
                    If Not oCachedStats.ContainsKey(sChromosomeID) Then oCachedStats.Add(sChromosomeID, matPopulation(nChromosome))
                Next
            End If
        End If

    End Sub

    ''' <summary>
    ''' Fills tRule's statistics from the records in oHits. Unless bCalculateAllStats is set, an
    ''' individual that already has hits, or whose gene ID is cached, is skipped or has its stats
    ''' copied from the cache. A metric is accumulated only when it is the fitness type, its
    ''' constraint is enabled, or all stats are requested.
    ''' </summary>
    Private Sub CalculateFitnessByIndividual(ByRef tRule As CChromosome, ByVal oCachedStats As SortedList(Of String, CChromosome), ByVal bAllowCacheUpdate As Boolean,
                                    ByVal bCalculateAllStats As Boolean, ByVal bCalculateAllGeneReductionStats As Boolean, ByVal oHits As List(Of Integer), ByVal oDataSet As CGADataSet,
                                    ByVal nGenes As Integer, ByVal nECMaxPositions As Integer, ByVal bForceUniqueTradesOnly As Boolean,
                                    ByVal dStartDate As Date, ByVal dEndDate As Date)

        Dim nNumHitsHR As Integer
        Dim nLastHitRecord As Integer
        Dim nRecord As Integer
        Dim bHit As Boolean
		Dim adProfit() As Single
		Dim dDate As Date
		Dim fRecencyFactor As Single
		Dim sChromosomeID As String

		Dim fUniqueVBATargetNum As Single
		Dim fUniqueVBATargetDen As Single

		Dim fAverageProfit As Single

		If Not bCalculateAllStats Then
			If tRule.Hits > 0 Then Exit Sub
		End If

		sChromosomeID = tRule.GenesID()

		If Not bCalculateAllStats Then

			'if it's already in the cache, it's already calculated
			If Not oCachedStats Is Nothing Then
				If oCachedStats.ContainsKey(sChromosomeID) Then
                    tRule.CopyStats(oCachedStats(sChromosomeID))
                    Exit Sub
                End If
            End If

        End If
        
		Dim nECReturn As Single
		Dim nMaxReturn As Single
		Dim nMinReturn As Single
		Dim nMaxDelay As Integer

		With tRule
			.Reset()

			fUniqueVBATargetNum = 0.0F
			fUniqueVBATargetDen = 0.0F

			' Holds the last counted hit, not the last raw record, so combining and trade overlap
			' are measured from the hit that actually counted; -2 marks that there has been none
			' yet.
			nLastHitRecord = -2
			Dim oUniqueDates As New SortedList(Of Date, Date)(oHits.Count)

            ' Holds the per-hit value of the fitness metric for the deviation pass. It is indexed
            ' by .Hits before the increment, and oHits.Count bounds the number of counted hits.
            ReDim adProfit(oHits.Count - 1)

            For Each nRecord In oHits

				If mbCombineHits Then
					' With combining on, a record is folded into the previous hit when it has the
					' same symbol and lies within mnConsecutiveBars - 1 bars. For example, with
					' mnConsecutiveBars = 3, records at bar 100 and bar 102 differ by 2, so the
					' second is not a new hit.
					bHit = (Not ((nLastHitRecord >= 0) AndAlso
								 (oDataSet.asSymbols(nRecord) = oDataSet.asSymbols(nLastHitRecord)) AndAlso
								 (oDataSet.anRecord(nRecord) - oDataSet.anRecord(nLastHitRecord) <= mnConsecutiveBars - 1)))
                Else
                    bHit = True
                End If

                ' A further record is suppressed when the previous hit's trade is still open. For
                ' example, a last hit at bar 100 with 5 bars in trade runs to 105, which is past a
                ' record at bar 103.
                If bHit AndAlso (bForceUniqueTradesOnly Or (mbCombineHits AndAlso mbCombineUpToExit)) AndAlso
                    (nLastHitRecord >= 0) AndAlso
                    (oDataSet.asSymbols(nRecord) = oDataSet.asSymbols(nLastHitRecord)) AndAlso
                    (oDataSet.anRecord(nLastHitRecord) + oDataSet.anBarsInTrade(nLastHitRecord) > oDataSet.anRecord(nRecord)) Then
                    bHit = False
                Else

                If bHit Then
                    'It's a hit
                    dDate = oDataSet.adDates(nRecord)

                    fRecencyFactor = 1.0

                    ' The weight falls linearly with age. Over a 1000-day span, a hit 500 days
                    ' before the end with a coefficient of 0.5 gets 1 - 0.5 * 0.5 = 0.75. The
                    ' check that the span is greater than zero avoids dividing by zero days.
                    If mbRecencyWeighting AndAlso dEndDate.Subtract(dStartDate).Days > 0 Then fRecencyFactor = 1 - dEndDate.Subtract(dDate).Days / dEndDate.Subtract(dStartDate).Days * mfWeightingCoefficient

                    If bCalculateAllStats OrElse bCalculateAllGeneReductionStats OrElse mnFitnessType = enuFitnessType.enuProfit OrElse mbConstraintMinProfitEnabled Then
                        .Profit = .Profit + oDataSet.afProfit(nRecord) * fRecencyFactor
						.ProfitUnweighted += oDataSet.afProfit(nRecord)

						If mnFitnessType = enuFitnessType.enuProfit Then adProfit(.Hits) = oDataSet.afProfit(nRecord)
                    End If

                    If bCalculateAllStats OrElse mnFitnessType = enuFitnessType.enuAPR OrElse mbConstraintMinAPREnabled Then
                        .APR = .APR + oDataSet.afAPR(nRecord) * fRecencyFactor
						.APRUnweighted += oDataSet.afAPR(nRecord)

						If mnFitnessType = enuFitnessType.enuAPR Then adProfit(.Hits) = oDataSet.afAPR(nRecord)
                    End If

                    If bCalculateAllStats OrElse bCalculateAllGeneReductionStats OrElse mnFitnessType = enuFitnessType.enuHitRate OrElse mbConstraintMinHitRateEnabled Then

                        ' A hit counts toward hit rate when its profit reaches
                        ' mfConstraintMinHRProfit if that constraint is on, and 0 otherwise.
                        ' adProfit records 100 or 0 so its mean equals the hit rate.
                        If oDataSet.afProfit(nRecord) >= If(mbConstraintMinHitRateEnabled, mfConstraintMinHRProfit, 0.0F) Then
                            nNumHitsHR += 1
							If mnFitnessType = enuFitnessType.enuHitRate Then adProfit(.Hits) = 100
						Else
							If mnFitnessType = enuFitnessType.enuHitRate Then adProfit(.Hits) = 0
						End If

                    End If

                    If bCalculateAllStats OrElse mnFitnessType = enuFitnessType.enuSignalToNoise Then
                        .SignalToNoiseRatio = .SignalToNoiseRatio + oDataSet.afSNR(nRecord) * fRecencyFactor
						.SignalToNoiseRatioUnweighted += oDataSet.afSNR(nRecord)

						If mnFitnessType = enuFitnessType.enuSignalToNoise Then adProfit(.Hits) = oDataSet.afSNR(nRecord)
                    End If

                    If bCalculateAllStats OrElse mnFitnessType = enuFitnessType.enuExcursion OrElse mbConstraintMaxExcursionEnabled Then
                        .Excursion = .Excursion + oDataSet.afExcursion(nRecord) * fRecencyFactor
						.ExcursionUnweighted += oDataSet.afExcursion(nRecord)

						If mnFitnessType = enuFitnessType.enuExcursion Then adProfit(.Hits) = oDataSet.afExcursion(nRecord)
                    End If

                    If bCalculateAllStats OrElse mnFitnessType = enuFitnessType.enuWildersRisk Then
                        .WildersRisk = .WildersRisk + oDataSet.afWildersRisk(nRecord) * fRecencyFactor
						.WildersRiskUnweighted += oDataSet.afWildersRisk(nRecord)

						If mnFitnessType = enuFitnessType.enuWildersRisk Then adProfit(.Hits) = oDataSet.afWildersRisk(nRecord)
                    End If

                    If bCalculateAllStats OrElse mnFitnessType = enuFitnessType.enuOmniLanguageFormula Then
						fUniqueVBATargetNum += oDataSet.afVBATarget(nRecord) * fRecencyFactor
						fUniqueVBATargetDen += oDataSet.afVBATarget(nRecord)

						If mnFitnessType = enuFitnessType.enuOmniLanguageFormula Then
							adProfit(.Hits) = oDataSet.afVBATarget(nRecord)
						End If
					End If

					' Distinct hit dates feed Uniqueness. For example, 10 hits on 8 different
					' dates give 80.
					If bCalculateAllStats OrElse mbConstraintMinUniquenessEnabled Then If Not oUniqueDates.ContainsKey(dDate) Then oUniqueDates.Add(dDate, dDate)

                    If bCalculateAllStats Then .AvgBarsInTrade = .AvgBarsInTrade + oDataSet.anBarsInTrade(nRecord)

                    .Hits = .Hits + 1

                    nLastHitRecord = nRecord

                End If
					End If
            Next

			' The weighted sums become averages here. The Unweighted fields stay as totals and are
			' divided by Hits later to give the mean for the deviation. With no hits, every stat
			' keeps its Reset value.
			If .Hits > 0 Then
				.APR = .APR / .Hits
				.Profit = .Profit / .Hits
				.AvgBarsInTrade = .AvgBarsInTrade / .Hits
				.HitRate = CSng(nNumHitsHR / .Hits * 100)
				.SignalToNoiseRatio = .SignalToNoiseRatio / .Hits
				.Excursion = .Excursion / .Hits
				.WildersRisk = .WildersRisk / .Hits

				fUniqueVBATargetNum = fUniqueVBATargetNum / .Hits
				fUniqueVBATargetDen = fUniqueVBATargetDen / .Hits

				.Uniqueness = CSng(oUniqueDates.Count / .Hits * 100)

				If bCalculateAllStats OrElse mnFitnessType = enuFitnessType.enuEquityCurve OrElse mbConstraintMinECEnabled Then
					' The equity curve is computed from the full oHits list, not only the hits
					' counted after combining. Only the maximum return is kept, scaled by 100.
					GetECStatsNew(oHits, nECMaxPositions, dStartDate, dEndDate, oDataSet, nECReturn, nMinReturn, nMaxReturn, nMaxDelay)

					.EC = 100.0 * nMaxReturn
				End If

				Select Case mnFitnessType
					Case enuFitnessType.enuProfit
						.Fitness = .Profit
						' fAverageProfit is the unweighted mean of the same values stored in
						' adProfit, so the deviation is centred on the raw values rather than the
						' recency-weighted ones.
						fAverageProfit = CSng(.ProfitUnweighted / .Hits)
					Case enuFitnessType.enuAPR
						.Fitness = .APR
						fAverageProfit = CSng(.APRUnweighted / .Hits)
					Case enuFitnessType.enuHitRate
						.Fitness = .HitRate
						fAverageProfit = .HitRate
					Case enuFitnessType.enuSignalToNoise
						.Fitness = .SignalToNoiseRatio
						fAverageProfit = CSng(.SignalToNoiseRatioUnweighted / .Hits)
					Case enuFitnessType.enuExcursion
						.Fitness = .Excursion
						fAverageProfit = CSng(.ExcursionUnweighted / .Hits)
					Case enuFitnessType.enuWildersRisk
						.Fitness = .WildersRisk
						fAverageProfit = CSng(.WildersRiskUnweighted / .Hits)
					Case enuFitnessType.enuOmniLanguageFormula
						.Fitness = fUniqueVBATargetNum
                        fAverageProfit = fUniqueVBATargetDen
                    Case enuFitnessType.enuEquityCurve
                        .Fitness = .EC
                        fAverageProfit = CSng(.Fitness)
                End Select
				
				If bCalculateAllStats Or mbPenaltyFunction Then

					.StandardDeviation = 0.0
					' This is a population standard deviation over the counted hits: the squared
					' differences are divided by Hits, not Hits - 1.
					For nLoop As Integer = 0 To .Hits - 1
						.StandardDeviation += (adProfit(nLoop) - fAverageProfit) ^ 2
					Next

					.StandardDeviation = (.StandardDeviation / .Hits) ^ 0.5

				End If
				' The penalty subtracts a percentage of the deviation. For example, a multiplier
				' of 50 and a deviation of 4 lower fitness by 2.
				If mbPenaltyFunction Then .Fitness -= mfPenaltyMultiplier / 100 * .StandardDeviation
			End If

			' Constraints are checked even when there are no hits, using the data set's sample
			' ratio.
			.ConstraintsOK = CheckContraints(tRule, oDataSet.mfDataSampleRatio)
                
		End With

		If Not oCachedStats Is Nothing AndAlso bAllowCacheUpdate Then
			oCachedStats.Add(sChromosomeID, tRule)
        End If

    End Sub

    ''' <summary>
    ''' Replaces matPopulation with a copy sorted by CompareByFitness and returns the top
    ''' chromosome's fitness. List.Sort is not stable, so equal chromosomes can change order. On a
    ''' logged failure it returns 0.
    ''' </summary>
    Public Function OrderByFitness() As Single

        Const PROCEDURE As String = "OrderByFitness"
        Dim sNativeExceptionInfo As String = String.Empty

        Try
            Dim oSorted As New List(Of CChromosome)(matPopulation)

            oSorted.Sort(AddressOf CompareByFitness)
            matPopulation = oSorted.ToArray()

            Return CSng(matPopulation(0).Fitness)

        Catch Except As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
            LogError(Except, Err.Number, Err.Description, Except.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Orders chromosomes so that those meeting their constraints come first, by descending
    ''' fitness. Chromosomes failing constraints follow, ordered by descending
    ''' CalculateMinRequirementsScore, so those closest to meeting them rank higher.
    ''' </summary>
    Public Function CompareByFitness(ByVal oChromosomeX As CChromosome, ByVal oChromosomeY As CChromosome) As Integer

		Const PROCEDURE As String = "CompareByFitness"
		Dim sNativeExceptionInfo As String = String.Empty

		Try

			If oChromosomeX.ConstraintsOK Then
				If oChromosomeY.ConstraintsOK Then
					Return -CInt(oChromosomeX.Fitness.CompareTo(oChromosomeY.Fitness))
				Else
					Return -1
				End If
			Else
				If oChromosomeY.ConstraintsOK Then
					Return 1
				Else
					Return -1 * CalculateMinRequirementsScore(oChromosomeX).CompareTo(CalculateMinRequirementsScore(oChromosomeY))
				End If
			End If

		Catch Except As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
			LogError(Except, Err.Number, Err.Description, Except.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
		End Try

	End Function

    ''' <summary>
    ''' A rule with fewer than 10 hits scores hits / 10, at most 0.9. Any other rule starts at 1 and
    ''' gains each enabled constraint's ratio capped at 1, so it always outranks a rule with under
    ''' 10 hits. Ratios can be negative, for example with negative profit, and then lower the score.
    ''' </summary>
    Private Function CalculateMinRequirementsScore(ByVal oChromosome As CChromosome) As Single

        If oChromosome.Hits < 10 Then Return oChromosome.Hits / 10.0F

        Dim nMinGateScore As Single = 1.0
        Dim fScore As Single

        If mbConstraintMinHitsEnabled AndAlso mnConstraintMinHitsAdjusted > 0 Then
            fScore = CSng(oChromosome.Hits / mnConstraintMinHitsAdjusted)
            nMinGateScore += If(fScore > 1.0F, 1.0F, fScore)
            ' Falling short of the adjusted hit minimum stops here. For example, 30 hits against
            ' 40 returns 1.75, below any rule that passes this gate, because a passing rule scores
            ' at least 2 before the other terms (which can be negative) are added.
            If fScore < 1.0 Then Return nMinGateScore
        End If

        If mbConstraintMinProfitEnabled AndAlso mfConstraintMinProfit > 0 Then
            fScore = CSng(oChromosome.Profit / mfConstraintMinProfit)
            nMinGateScore += If(fScore > 1.0F, 1.0F, fScore)
        End If

        If mbConstraintMinAPREnabled AndAlso mfConstraintMinAPR > 0 Then
            fScore = CSng(oChromosome.APR / mfConstraintMinAPR)
            nMinGateScore += If(fScore > 1.0F, 1.0F, fScore)
        End If

        If mbConstraintMinHitRateEnabled AndAlso mfConstraintMinHitRate > 0 Then
            fScore = oChromosome.HitRate / mfConstraintMinHitRate
            nMinGateScore += If(fScore > 1.0F, 1.0F, fScore)
        End If

        If mbConstraintMinECEnabled AndAlso mfConstraintMinEC > 0 Then
            fScore = CSng(oChromosome.EC / mfConstraintMinEC)
            nMinGateScore += If(fScore > 1.0F, 1.0F, fScore)
        End If

        If mbConstraintMinHitsEnabled AndAlso mnConstraintMinHits > 0 Then
            fScore = CSng(oChromosome.Hits / mnConstraintMinHits)
            nMinGateScore += If(fScore > 1.0F, 1.0F, fScore)
        End If

        If mbDontCare AndAlso mnConstraintMinNumActiveGenes > 0 Then
            fScore = CSng(oChromosome.NumActiveGenes / mnConstraintMinNumActiveGenes)
            nMinGateScore += If(fScore > 1.0F, 1.0F, fScore)
        End If

        If mbConstraintMaxExcursionEnabled AndAlso mfConstraintMaxExcursion > 0 Then
            ' A maximum: met in full at or below it, and less the further the excursion exceeds it.
            fScore = If(oChromosome.Excursion <= mfConstraintMaxExcursion, 1.0F, mfConstraintMaxExcursion / oChromosome.Excursion)
            nMinGateScore += If(fScore > 1.0F, 1.0F, fScore)
        End If

        If mbConstraintMinUniquenessEnabled AndAlso mfConstraintMinUniqueness > 0 Then
            fScore = oChromosome.Uniqueness / mfConstraintMinUniqueness
            nMinGateScore += If(fScore > 1.0F, 1.0F, fScore)
        End If

        Return nMinGateScore

    End Function

    ''' <summary>
    ''' Returns the hit-weighted mean fitness of the good rules. For example, fitness 2 with 10 hits
    ''' and fitness 5 with 30 hits give (20 + 150) / 40 = 4.25. It returns 0 when there are no good
    ''' rules or no hits, and after a logged failure.
    ''' </summary>
    Public Function CalculateAverageFitness() As Single

		Const PROCEDURE As String = "CalculateAverageFitness"

		Dim fTotalWeightedFitness As Single
		Dim nTotalHits As Integer
		Dim sNativeExceptionInfo As String = String.Empty

		Try

			If matGoodRules Is Nothing OrElse Not matGoodRules.Length > 0 Then
				Return 0.0F
			End If

			For nChromosome As Integer = 0 To matGoodRules.Length - 1
				fTotalWeightedFitness += CSng(matGoodRules(nChromosome).Fitness * matGoodRules(nChromosome).Hits)
				nTotalHits += matGoodRules(nChromosome).Hits
			Next

			If nTotalHits > 0 Then
				Return fTotalWeightedFitness / nTotalHits
			Else
				Return 0.0F
			End If

		Catch Except As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
			LogError(Except, Err.Number, Err.Description, Except.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
		End Try

	End Function
#End Region

End Class
