''' <summary>
''' The rules a GA run rests on: how failing rules are ranked, how the samples are split for
''' validation, how a rule decides it makes another redundant, how the block's input editor
''' changes the genes of a trained GA, and how input statistics are kept per side.
''' </summary>
Public Class GARulesTests

    Public Sub New()
        modMain.goProcess = New Host.CHostProcess()
        Call New CUtility().SetDBEngine(New DAO.DBEngine)
    End Sub

    Private Shared Function Rule(ByVal anGenes() As Integer, ByVal nHits As Integer, ByVal fProfit As Single, ByVal fExcursion As Single) As CChromosome
        Dim oRule As New CChromosome(True)
        oRule.Genes = anGenes
        oRule.Reset()
        oRule.Hits = nHits
        oRule.Profit = fProfit
        oRule.Excursion = fExcursion
        oRule.Fitness = fProfit
        Return oRule
    End Function

    <Fact>
    Public Sub FailingRuleWithinTheMaximumExcursionRanksFirst()
        Dim oGA As New CGeneticAlgorithm("GA1", 3, "")
        oGA.ConstraintMaxExcursionEnabled = True
        oGA.ConstraintMaxExcursion = 10
        ' Both rules miss the minimum profit (2); the one within the maximum excursion is nearer
        ' to a good rule than the one beyond it.
        Dim oWithin As CChromosome = Rule(New Integer() {1, -1, -1}, 50, 1.0F, 5.0F)
        Dim oBeyond As CChromosome = Rule(New Integer() {2, -1, -1}, 50, 1.0F, 20.0F)
        Assert.Equal(-1, oGA.CompareByFitness(oWithin, oBeyond))
        Assert.Equal(1, oGA.CompareByFitness(oBeyond, oWithin))
    End Sub

    <Fact>
    Public Sub RuleMakesARelativeWithLowerFitnessRedundant()
        Dim oBroad As CChromosome = Rule(New Integer() {3, 0, -1}, 35, 5.0F, 0)
        Dim oNarrow As CChromosome = Rule(New Integer() {3, 0, 2}, 9, 4.0F, 0)
        Dim oOther As CChromosome = Rule(New Integer() {2, 0, -1}, 35, 1.0F, 0)
        Assert.True(oBroad.CompareTo(oNarrow))
        Assert.False(oNarrow.CompareTo(oBroad))
        Assert.False(oBroad.CompareTo(oOther))
        Assert.Equal("3,0,-1", oBroad.GenesID())
        Assert.Equal(2, oBroad.NumActiveGenes)
    End Sub

    ''' <summary>
    ''' A saved search (the block keeps its GA through the formatter) comes back with its absolute
    ''' maximum hits of 50.
    ''' </summary>
    <Fact>
    Public Sub SavedSearchKeepsItsMaximumHits()
        Dim oGA As New CGeneticAlgorithm("GA1", 3, "")
        oGA.ConstraintMaxHitsEnabled = True
        oGA.ConstraintMaxHits = 50
        Dim oFormatter As New Runtime.Serialization.Formatters.Binary.BinaryFormatter
        Using oStream As New IO.MemoryStream()
            oFormatter.Serialize(oStream, oGA)
            oStream.Position = 0
            oGA = CType(oFormatter.Deserialize(oStream), CGeneticAlgorithm)
        End Using
        Assert.True(oGA.ConstraintMaxHitsEnabled)
        Assert.Equal(50, oGA.ConstraintMaxHits)
    End Sub

    ''' <summary>
    ''' Ten days of two symbols: with time slices of 3 training days and 2 days per validation
    ''' part, the days run 0-2 part 0, 3-4 part 1, 5-6 part 2, then again from day 7.
    ''' </summary>
    <Fact>
    Public Sub TimeSlicesSplitTheSamplesByDay()
        Dim nAll As Integer = 20
        Dim afGene(nAll - 1) As Single
        Dim anLookup(0, 1) As List(Of Integer)
        anLookup(0, 0) = New List(Of Integer)
        anLookup(0, 1) = New List(Of Integer)
        Dim adDates(nAll - 1) As Date
        Dim asSymbols(nAll - 1) As String
        Dim anRecord(nAll - 1) As Integer
        For n As Integer = 0 To nAll - 1
            adDates(n) = #1/1/2020#.AddDays(n \ 2)
            asSymbols(n) = If(n Mod 2 = 0, "AAA", "BBB")
            anRecord(n) = n + 1
            afGene(n) = n Mod 2
            anLookup(0, n Mod 2).Add(n)
        Next
        Dim afZero(nAll - 1) As Single
        Dim anZero(nAll - 1) As Integer
        Dim oAll As New CGADataSet(anLookup, New Single()() {afGene}, anRecord, asSymbols, adDates, adDates, anZero, afZero, afZero, afZero, afZero, afZero, afZero, 40)

        Dim oPart0 As New CGADataSet(CGADataSet.EnumDataSetMethod.enuTimeSlices, 0, 3, 3, 2, oAll, 4, 1)
        Dim oPart2 As New CGADataSet(CGADataSet.EnumDataSetMethod.enuTimeSlices, 2, 3, 3, 2, oAll, 4, 1)
        Assert.Equal(New Date() {#1/1/2020#, #1/1/2020#, #1/2/2020#, #1/2/2020#, #1/3/2020#, #1/3/2020#, #1/8/2020#, #1/8/2020#, #1/9/2020#, #1/9/2020#, #1/10/2020#, #1/10/2020#}, oPart0.adDates)
        Assert.Equal(New Integer() {11, 12, 13, 14}, oPart2.anRecord)
        Assert.Equal(0.2F, oPart2.mfDataSampleRatio)
        Assert.Equal(40, oPart2.mnNumSamplesAll)
        ' Each part's lookup lists its own samples by bin: BBB's samples are in bin 1.
        Assert.Equal(New Integer() {1, 3}, oPart2.anLookup(0, 1).ToArray())

        Dim oSymbol As New CGADataSet(CGADataSet.EnumDataSetMethod.enuSymbol, 1, 2, 3, 2, oAll, 4, 1)
        Assert.All(oSymbol.asSymbols, Sub(s) Assert.Equal("BBB", s))
        Assert.Equal(10, oSymbol.asSymbols.Length)
    End Sub

    <Fact>
    Public Sub EditorAddsMovesAndRemovesInputsOfATrainedGA()
        Dim colGenes As Collection = Nothing
        Dim sPath As String = GARunTests.MakeStrategy("GA1", colGenes)
        Try
            Dim oGA As CGeneticAlgorithm = GARunTests.NewGA("GA1", sPath)
            oGA.UploadInputStatsEnabled = False
            GARunTests.Run(oGA, colGenes)

            ' A fourth input for both sides: the rule found does not use it.
            Dim tInput As New TypeInput
            tInput.sFormula = "X4"
            tInput.sSymbol = ""
            tInput.sCondition = ""
            tInput.nType = enuAIMeasurementType.enuMeasurement
            tInput.nSignal = enuAISignalType.enuBoth
            Dim colNew As New SortedList(Of String, CInputTracking)
            colNew.Add("000000", New CInputTracking(tInput))
            oGA.ReplaceInputs(colNew, Nothing, -1, -1, enuAISignalType.enuBoth, New SortedList(Of Integer, Integer), New SortedList(Of Integer, Integer), #1/1/1970#)
            Assert.Equal(4S, oGA.Genes)
            Assert.Equal(New Integer() {3, 0, -1, -1}, RuleGenes(sPath, 4))

            ' Input 2 moves to the short side: the long rule no longer has its column.
            oGA.ChangeGeneSignal(2, tInput, enuAISignalType.enuBoth, enuAISignalType.enuShort, #1/1/1970#)
            Using oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Data Source=" & sPath)
                oConn.Open()
                Assert.Equal(3, oGA.GetNumGenes(oConn, True, False))
                Assert.Equal(4, oGA.GetNumGenes(oConn, False, True))
                oConn.Close()
            End Using
            Assert.Equal(New Integer() {3, -1, -1}, RuleGenes(sPath, 3))

            ' Long gene 3 (input 4) is removed; it was on the short side too, where it stays.
            Dim colRemoveLong As New SortedList(Of Integer, Integer)
            colRemoveLong.Add(3, 3)
            oGA.ReplaceInputs(New SortedList(Of String, CInputTracking), Nothing, -1, -1, Nothing, colRemoveLong, New SortedList(Of Integer, Integer), #1/1/1970#)
            Assert.Equal(New Integer() {3, -1}, RuleGenes(sPath, 2))
            Assert.Equal(4S, oGA.Genes)
        Finally
            IO.File.Delete(sPath)
        End Try
    End Sub

    ''' <summary>The gene columns of the (single) long rule.</summary>
    Private Shared Function RuleGenes(ByVal sPath As String, ByVal nGenes As Integer) As Integer()
        Using oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Data Source=" & sPath)
            oConn.Open()
            Dim dtRules As DataTable = oConn.GetDataTable("SELECT * FROM [GA1_Rules-L]", "GA1_Rules-L")
            oConn.Close()
            Dim oRow As DataRow = Assert.Single(dtRules.Rows.Cast(Of DataRow)())
            Assert.False(dtRules.Columns.Contains("Gene" & (nGenes + 1)))
            Return Enumerable.Range(1, nGenes).Select(Function(n) CInt(oRow("Gene" & n))).ToArray()
        End Using
    End Function

    ''' <summary>Short statistics and an input's server rank are kept, also where the decimal separator is a comma.</summary>
    <Fact>
    Public Sub ShortStatisticsAreSavedForTheShortSide()
        Dim sPath As String = IO.Path.Combine(IO.Path.GetTempPath(), "track" & Guid.NewGuid().ToString("N") & ".ots")
        IO.File.WriteAllBytes(sPath, New Byte() {})
        Dim oCulture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            Dim tGene As New TypeInput
            tGene.sFormula = "X1"
            tGene.sSymbol = ""
            tGene.sCondition = ""
            tGene.nType = enuAIMeasurementType.enuMeasurement
            tGene.nSignal = enuAISignalType.enuShort
            Dim oTracked As New CInputTracking(tGene) With {.mfServerRankPPT = 0.5F}
            Dim colTracked As New SortedList(Of String, CInputTracking)
            colTracked.Add(oTracked.msInputHash, oTracked)
            CInputTracking.SaveServerInputs(sPath, "GA1", colTracked)

            tGene.nIterationsShort = 150
            tGene.dDeltaFitnessLong = 9
            tGene.dDeltaFitnessShort = 1.5
            tGene.dDeltaPPTShort = 0.25
            CInputTracking.SaveTrackingStats(sPath, "GA1", New TypeInput() {tGene}, False)

            Using oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Data Source=" & sPath)
                oConn.Open()
                Dim dtTracking As DataTable = oConn.GetDataTable("SELECT [DeltaFitness], [DeltaFitnessPPT], [ServerRankPPT] FROM [GA1" & CInputTracking.INPUT_TRACKING_TABLE & "]", "Tracking")
                oConn.Close()
                Assert.Equal(1.5, CDbl(dtTracking.Rows(0)("DeltaFitness")))
                Assert.Equal(0.25, CDbl(dtTracking.Rows(0)("DeltaFitnessPPT")))
                Assert.Equal(0.5, CDbl(dtTracking.Rows(0)("ServerRankPPT")))
            End Using
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = oCulture
            IO.File.Delete(sPath)
        End Try
    End Sub

    ''' <summary>
    ''' A rule that uses no input matches every sample: scored as a voting set over one day, and
    ''' when its samples are read back (all 600 of the strategy's long samples).
    ''' </summary>
    <Fact>
    Public Sub RuleOfNoActiveInputMatchesEverySample()
        Dim nAll As Integer = 20
        Dim anLookup(0, 1) As List(Of Integer)
        anLookup(0, 0) = New List(Of Integer)(Enumerable.Range(0, nAll))
        anLookup(0, 1) = New List(Of Integer)
        Dim adDates() As Date = Enumerable.Repeat(#1/1/2020#, nAll).ToArray()
        Dim asSymbols() As String = Enumerable.Range(0, nAll).Select(Function(n) "S" & n).ToArray()
        Dim afProfit() As Single = Enumerable.Repeat(1.0F, nAll).ToArray()
        Dim oSet As New CGADataSet(anLookup, New Single()() {New Single(nAll - 1) {}}, Enumerable.Range(1, nAll).ToArray(), asSymbols, adDates, adDates, New Integer(nAll - 1) {}, afProfit, afProfit, afProfit, afProfit, afProfit, afProfit, nAll)
        Dim oGA As New CGeneticAlgorithm("GA1", 1, "")
        Dim oResult As CChromosome = CType(GetType(CGeneticAlgorithm).GetMethod("EvaluateGARules", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(oGA,
            New Object() {New List(Of CChromosome) From {Rule(New Integer() {-1}, 0, 0, 0)}, oSet, True, 1, #1/1/2020#, #1/1/2020#}), CChromosome)
        Assert.Equal(nAll, oResult.Hits)

        Dim colGenes As Collection = Nothing
        Dim sPath As String = GARunTests.MakeStrategy("GA1", colGenes)
        Try
            oGA = GARunTests.NewGA("GA1", sPath)
            oGA.CreateRulesTable(True, 3, True)
            Using oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Data Source=" & sPath)
                oConn.Open()
                Dim dtRules As DataTable = oConn.GetDataTable("SELECT * FROM [GA1_Rules-L]", "GA1_Rules-L")
                Dim oRow As DataRow = dtRules.NewRow()
                For Each oColumn As DataColumn In dtRules.Columns
                    oRow(oColumn) = If(oColumn.ColumnName.StartsWith("Gene"), -1, If(oColumn.ColumnName = "ID", 1, 0))
                Next
                dtRules.Rows.Add(oRow)
                oConn.Update(dtRules, "SELECT * FROM [GA1_Rules-L]")
                oConn.Close()
            End Using
            Dim dsResults As DataSet = Nothing
            Dim dtSamples As DataTable = oGA.GetRuleDataSamples(1, True, New Integer() {0, 3, 3, 3}, False, #1/1/2020#, #1/1/2021#, dsResults)
            Assert.Equal(600, dtSamples.Rows.Count)
        Finally
            IO.File.Delete(sPath)
        End Try
    End Sub

    ''' <summary>A new backup of the rules leaves no copy of a rules table that is gone since the last one.</summary>
    <Fact>
    Public Sub RulesBackupDropsTheCopiesOfTablesNoLongerThere()
        Dim sPath As String = IO.Path.Combine(IO.Path.GetTempPath(), "bak" & Guid.NewGuid().ToString("N") & ".ots")
        IO.File.WriteAllBytes(sPath, New Byte() {})
        Try
            Dim oGA As New CGeneticAlgorithm("GA1", 3, sPath)
            Using oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Data Source=" & sPath)
                oConn.Open()
                oConn.ExecuteNonQuery("CREATE TABLE [GA1_Rules-L] ([ID] INT)")
                oConn.ExecuteNonQuery("CREATE TABLE [GA1_Rules-L2] ([ID] INT)")
                oGA.BackupTables(False, False, True)
                Assert.True(oConn.TableExists("GA1_Rules-L2_Copy"))
                oConn.ExecuteNonQuery("DROP TABLE [GA1_Rules-L2]")
                oGA.BackupTables(False, False, True)
                Assert.True(oConn.TableExists("GA1_Rules-L_Copy"))
                Assert.False(oConn.TableExists("GA1_Rules-L2_Copy"))
                oConn.Close()
            End Using
        Finally
            IO.File.Delete(sPath)
        End Try
    End Sub

End Class
