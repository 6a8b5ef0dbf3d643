''' <summary>
''' The GA web service calls against the stand-in server (stubs/GaltaTo) on this machine, at the
''' address the test configuration's "GaltaToSoap" setting gives.
''' </summary>
Public Class GAServerTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit makes a new instance of this class for each Fact, so each test starts its own server
    ''' in the constructor and stops it in Dispose; the counts asserted on Rules and InputStats
    ''' cover only what that test sent.
    ''' </summary>
    Private ReadOnly moServer As New Global.GaltaTo.CGaltaToServer()

    ''' <summary>
    ''' The process, DAO engine, profile and globals are set up before the server starts, so that
    ''' they are in place before any CGAServer or CGeneticAlgorithm call in a test reads them.
    ''' </summary>
    Public Sub New()
        modMain.goProcess = New Host.CHostProcess()
        Call New CUtility().SetDBEngine(New DAO.DBEngine)
        modUtilityMain.goProfile = New CProfile()
        modUtilityMain.goGlobals = New CGlobals()
        moServer.Start(18033)
    End Sub

    ''' <summary>
    ''' xUnit calls Dispose after each Fact, so the server is stopped even when a test's assertions
    ''' fail.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        moServer.Stop()
    End Sub

    <Fact>
    Public Sub HighQualityRuleIsUploadedAsXml()
        ' Gene values are bins: input 1 in bin 3, input 2 in bin 0, and -1 leaves input 3 unused,
        ' so the rule has two active genes, which the XML's NumGenes is checked against.
        Dim oRule As New CChromosome(True)
        oRule.Genes = New Integer() {3, 0, -1}
        oRule.Reset()
        oRule.Hits = 240
        oRule.HitRate = 85
        oRule.Profit = 4.5F
        Dim tGene As New TypeInput
        Dim atGenes(2) As TypeInput
        ' Each gene number 1 to 3 maps to itself.
        Dim oMapping As New SortedList(Of Integer, Integer)
        For nGene As Integer = 0 To 2
            tGene.nNumber = nGene + 1
            tGene.nSignal = enuAISignalType.enuBoth
            tGene.nType = enuAIMeasurementType.enuMeasurement
            tGene.sFormula = "X" & (nGene + 1)
            atGenes(nGene) = tGene
            oMapping.Add(nGene + 1, nGene + 1)
        Next
        ' A 3 x 3 grid left at zero.
        Dim afGrid(2, 2) As Single
        ' The strategy's data filters go with the rule: this one has none.
        Dim sPath As String = IO.Path.Combine(IO.Path.GetTempPath(), "Strategy" & Guid.NewGuid().ToString("N") & ".ots")
        IO.File.WriteAllBytes(sPath, New Byte() {})
        Using oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Data Source=" & sPath)
            oConn.Open()
            ' Both filter tables are created empty, GA1_DataFilters and GA1_FilterParams, so the
            ' uploaded XML's DataFilters element is expected to report zero filters.
            CGeneticAlgorithm.CreateGAGenesTable(oConn, "GA1", "_DataFilters", False)
            oConn.ExecuteNonQuery("CREATE TABLE [GA1_FilterParams] ([Number] INT, [Parameter] INT, [ParameterName] TEXT(255), [Value] FLOAT)")
            oConn.Close()
        End Using

        ' The strategy name written into the XML's Training element is checked below against the
        ' .ots file name without its extension.
        CGAServer.UploadHighQualityRuleToServer(True, oRule, sPath, "GA1", "Daily", "enuProfit", CGADataSet.EnumDataSetMethod.enuTimeSlices, 2, 20, 20,
                                                #1/1/2020#, #7/1/2020#, 25, 600, 4, oMapping, atGenes, afGrid)

        IO.File.Delete(sPath)
        ' Assert.Single both checks that exactly one rule reached the server and returns its XML
        ' text for parsing.
        Dim oXml As XElement = XElement.Parse(Assert.Single(moServer.Rules))
        Assert.Equal(IO.Path.GetFileNameWithoutExtension(sPath), CStr(oXml.Element("Training").Attribute("StrategyName")))
        Assert.Equal("240", CStr(oXml.Element("RuleStats").Attribute("Hits")))
        ' NumGenes counts only the two active genes; Gene_0 and Gene_1 hold inputs 1 and 2 with
        ' bins 3 and 0, and the unused input 3 does not appear.
        Assert.Equal("2", CStr(oXml.Element("Genes").Attribute("NumGenes")))
        Assert.Equal("3", CStr(oXml.Element("Genes").Element("Gene_0").Attribute("Bin")))
        Assert.Equal("X1", CStr(oXml.Element("Genes").Element("Gene_0").Attribute("GeneFormula")))
        Assert.Equal("0", CStr(oXml.Element("Genes").Element("Gene_1").Attribute("Bin")))
        Assert.Equal("0", CStr(oXml.Element("DataFilters").Attribute("NumDataFilters")))
    End Sub

    <Fact>
    Public Sub RunUploadsInputStatsThatAutoInputsDownloadAndPickByRank()
        Dim colGenes As Collection = Nothing
        ' The inputs are of the kinds whose statistics are shared (the dynamic ones).
        Dim sPath As String = GARunTests.MakeStrategy("GA1", colGenes, enuAIMeasurementType.enuDynamicComb)
        ' The run uses goVote here, and the Finally block clears it so that later tests do not
        ' pick it up.
        modUtilityMain.goVote = New CTestStrategyManager()
        Try
            Dim oGA As CGeneticAlgorithm = GARunTests.NewGA("GA1", sPath)
            oGA.UploadInputStatsEnabled = True
            GARunTests.Run(oGA, colGenes)

            ' One run (ID 1): each input took part in the 12 iterations.
            Assert.Equal(3, moServer.InputStats.Count)
            ' The GA's own upload is run 1, long side, 12 iterations, each input of the dynamic
            ' kind set by MakeStrategy.
            For Each oStats As Global.GaltaTo.CGaltaToServer.CInputStats In moServer.InputStats
                Assert.Equal(1, oStats.RunID)
                Assert.True(oStats.IsLong)
                Assert.Equal(12, oStats.Iterations)
                Assert.Equal(CInt(enuAIMeasurementType.enuDynamicComb), oStats.InputType)
            Next
            ' The names are sorted because the order of the uploads is not asserted.
            Assert.Equal(New String() {"X1", "X2", "X3"}, moServer.InputStats.Select(Function(o) o.Input).OrderBy(Function(x) x).ToArray())

            ' Other runs shared three inputs this GA lacks (no two alike). The GA's own inputs have no
            ' scripts, so all are replaced on the long side; with room for two and none to explore,
            ' automatic inputs try the two ranked best (profit change) and add them.
            For Each oInput In {Tuple.Create("ADX", 0.5), Tuple.Create("CCI", 2.0), Tuple.Create("RSI", 1.0)}
                ' These rows use run 2, so they count as other runs' inputs. DeltaPPT is the
                ' ranking value: CCI at 2.0, then RSI at 1.0, then ADX at 0.5. With room for two
                ' inputs, CCI and RSI are picked and ADX is left out.
                moServer.InputStats.Add(New Global.GaltaTo.CGaltaToServer.CInputStats With {.TableID = 2, .RunID = 2, .IsLong = True, .Input = oInput.Item1,
                    .Symbol = "", .Condition = "", .InputType = CInt(enuAIMeasurementType.enuDynamicComb), .DeltaPPT = oInput.Item2})
            Next
            oGA.AutoInputsMaxInputs = 2
            oGA.AutoInputsNumInputReplacement = 0
            Dim asTried() As String = Nothing
            ' The callback records the names of the inputs passed to it, so the test can see which
            ' inputs were tried.
            oGA.DoAutoInputs(colGenes, Sub(sStrategy As String, sUniqueID As String, colInputs As SortedList(Of String, CInputTracking)) asTried = colInputs.Values.Select(Function(o) o.msInput).ToArray())

            Assert.Equal(New String() {"CCI", "RSI"}, asTried.OrderBy(Function(x) x).ToArray())
            Using oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Data Source=" & sPath)
                oConn.Open()
                Dim dtTracking As DataTable = oConn.GetDataTable("SELECT [Input], [InputHash], [ServerNumRunsPPT], [DateTested] FROM [GA1" & CInputTracking.INPUT_TRACKING_TABLE & "] ORDER BY [Input]", "GA1" & CInputTracking.INPUT_TRACKING_TABLE)
                ' Ordered by name, the six tracking rows are ADX, CCI, RSI, X1, X2 and X3. Row 3
                ' is therefore X1, with one server run from this GA, and row 0 is ADX, which was
                ' never tested.
                Assert.Equal(6, dtTracking.Rows.Count)
                Assert.Equal("X1", CStr(dtTracking.Rows(3)("Input")))
                Assert.Equal(1, CInt(dtTracking.Rows(3)("ServerNumRunsPPT")))
                ' The hash is made from the formula, the symbol, the condition, the type and the
                ' long flag, all taken as this GA stored them.
                Assert.Equal(CInputTracking.CalculateInputHash("X1", "", "", enuAIMeasurementType.enuDynamicComb, True), CStr(dtTracking.Rows(3)("InputHash")))
                ' An input not yet tested holds DateTested 1/1/1970, read back as a date.
                Assert.Equal(#1/1/1970#, CDate(dtTracking.Rows(0)("DateTested")))
                Dim dtGenes As DataTable = oConn.GetDataTable("SELECT [Measurement] FROM [GA1" & CGeneticAlgorithm.GENES_TABLE & "]", "GA1" & CGeneticAlgorithm.GENES_TABLE)
                ' The genes table keeps the three original measurements and adds the two inputs
                ' picked, CCI and RSI; ADX is not added.
                Assert.Equal(New String() {"CCI", "RSI", "X1", "X2", "X3"}, dtGenes.Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("Measurement"))).OrderBy(Function(x) x).ToArray())
                oConn.Close()
            End Using
        Finally
            modUtilityMain.goVote = Nothing
            IO.File.Delete(sPath)
        End Try
    End Sub

    <Fact>
    Public Sub AutoInputsKeepOnceTheRulesThatTheInputsTakenOffMakeEqual()
        Dim colGenes As Collection = Nothing
        ' The dynamic type makes the inputs count among the kinds whose statistics are shared.
        Dim sPath As String = GARunTests.MakeStrategy("GA1", colGenes, enuAIMeasurementType.enuDynamicComb)
        Try
            Dim oGA As CGeneticAlgorithm = GARunTests.NewGA("GA1", sPath)
            ' Two rules a side. The GA's inputs have no scripts, so all leave the long side, where
            ' both rules then use no input; on the short side they stay.
            AddRules(oGA, True, {3, 0, -1}, {2, -1, 1})
            AddRules(oGA, False, {1, 2, -1}, {0, -1, 3})
            ' CCI is the only input offered from another run, so it is the one that can fill the
            ' single long slot.
            moServer.InputStats.Add(New Global.GaltaTo.CGaltaToServer.CInputStats With {.TableID = 2, .RunID = 2, .IsLong = True, .Input = "CCI",
                .Symbol = "", .Condition = "", .InputType = CInt(enuAIMeasurementType.enuDynamicComb), .DeltaPPT = 2.0})
            oGA.AutoInputsMaxInputs = 1
            oGA.AutoInputsNumInputReplacement = 0
            ' The callback does nothing; this test checks only the tables and the gene count.
            oGA.DoAutoInputs(colGenes, Sub(sStrategy As String, sUniqueID As String, colInputs As SortedList(Of String, CInputTracking)) Return)

            ' The long side holds CCI alone, the short side X1 to X3; the long rules, now equal, are kept once.
            Assert.Equal(4S, oGA.Genes)
            ' After the X inputs leave the long side, both long rules become all -1 with CCI
            ' unused. Since they are then equal, only rule ID 1 is kept, with its one gene at -1.
            Assert.Equal(New String() {"1,-1"}, RulesGenes(sPath, "GA1_Rules-L"))
            ' The short rules keep their three gene columns unchanged, shown as ID then Gene1 to
            ' Gene3.
            Assert.Equal(New String() {"1,1,2,-1", "2,0,-1,3"}, RulesGenes(sPath, "GA1_Rules-S"))
        Finally
            IO.File.Delete(sPath)
        End Try
    End Sub

    ''' <summary>
    ''' Each gene array fills the Gene columns by the number after "Gene" (Gene2 takes index 1), and
    ''' every other column starts at 0. For example, {3, 0, -1} gives NumActiveGenes 2.
    ''' </summary>
    Private Shared Sub AddRules(ByVal oGA As CGeneticAlgorithm, ByVal bLong As Boolean, ByVal ParamArray aanGenes()() As Integer)
        oGA.CreateRulesTable(bLong, 3, True)
        Dim sTable As String = "GA1" & If(bLong, CGeneticAlgorithm.LONG_RULES_TABLE, CGeneticAlgorithm.SHORT_RULES_TABLE)
        Using oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Data Source=" & oGA.Path)
            oConn.Open()
            Dim dtRules As DataTable = oConn.GetDataTable("SELECT * FROM [" & sTable & "]", sTable)
            For Each anGenes As Integer() In aanGenes
                Dim oRow As DataRow = dtRules.NewRow()
                For Each oColumn As DataColumn In dtRules.Columns
                    oRow(oColumn) = If(oColumn.ColumnName.StartsWith("Gene"), anGenes(CInt(oColumn.ColumnName.Substring(4)) - 1), 0)
                Next
                ' IDs run 1, 2 and so on, in the order of the arrays, counting the rows already in
                ' the table.
                oRow("ID") = dtRules.Rows.Count + 1
                oRow("NumActiveGenes") = anGenes.Count(Function(n) n <> -1)
                dtRules.Rows.Add(oRow)
            Next
            oConn.Update(dtRules, "SELECT * FROM [" & sTable & "]")
            oConn.Close()
        End Using
    End Sub

    ''' <summary>Each rule of a rules table as "ID,Gene1,Gene2,...".</summary>
    Private Shared Function RulesGenes(ByVal sPath As String, ByVal sTable As String) As String()
        Using oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Data Source=" & sPath)
            oConn.Open()
            Dim dtRules As DataTable = oConn.GetDataTable("SELECT * FROM [" & sTable & "] ORDER BY [ID]", sTable)
            oConn.Close()
            ' Only the ID and Gene columns are kept, in the table's column order and joined with
            ' commas, so a rule reads like "1,3,0,-1".
            Return dtRules.Rows.Cast(Of DataRow)().Select(Function(r) String.Join(",", dtRules.Columns.Cast(Of DataColumn)().Where(Function(c) c.ColumnName = "ID" OrElse c.ColumnName.StartsWith("Gene")).Select(Function(c) CStr(r(c))))).ToArray()
        End Using
    End Function

    <Fact>
    Public Sub ClubMembershipIsNotGranted()
        ' The call goes to the local server, which does not grant club membership.
        Assert.False(CGAServer.NCLubServerEnabled())
    End Sub

End Class
