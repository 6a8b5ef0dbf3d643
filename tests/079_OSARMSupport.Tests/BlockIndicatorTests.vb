Imports OSUtility
Imports OSGeneticAlgorithmSolver
Imports OSNeuralNetworkSolver

''' <summary>
''' The indicators that read a trained GA Signals or NN Score block, run as the host runs them (stubs/Host run, whose
''' bars reach the block as the voting engine's own data provider) on block bars made here. The GA block's input is this
''' library's Block System (a plug-in of the engine): 1 on its buy bar, 2 on its sell bar, else 0. Its rules are found
''' by the GA solver on samples planted here, as the block's training run saves them.
''' </summary>
Public Class BlockIndicatorTests

    ''' <summary>
    ''' Small-bodied bars at 100, a block bar up to 102 on rec 20, small bars at 102, a block bar down to 100 on rec 40,
    ''' small bars at 100 again (60 bars): the Block System buys on rec 20 and sells on rec 40.
    ''' </summary>
    Private Shared Function BlockBars() As String
        Return ARMSupportTests.WriteBars("gablocks", Enumerable.Range(0, 60).Select(Function(i) If(i < 20, {100, 100.3, 99.9, 100.1},
            If(i = 20, {100, 102.1, 99.9, 102}, If(i < 40, {102, 102.3, 101.9, 102.1},
            If(i = 40, {102, 102.1, 99.9, 100}, New Double() {100, 100.3, 99.9, 100.1}))))))
    End Function

    Private Shared Function Connect(ByVal sPath As String) As CADOConnection
        Dim oConn As New CADOConnection(CADOConnection.FormatDSNJET(sPath))
        oConn.Open()
        Return oConn
    End Function

    ''' <summary>
    ''' A strategy with a GA Signals block (made by the block) whose one long gene is the Block System's signal, trained
    ''' on 400 planted samples: of the 40 where the system bought, 32 gained 6% and 8 lost 1%; every other sample lost 1%.
    ''' The block's settings (one gene, rules for longs) are saved as its dialog saves them.
    ''' </summary>
    Private Shared Sub MakeTrainedGA(ByVal sStrategy As String)
        Dim sPath As String = StrategyBlockIndicatorTests.MakeStrategy(sStrategy, "CBlockGASignals", "GA Signals")
        Using oIni As New CIni(sPath, "GA Signals")
            oIni.SaveData("GASettings", "NoOfGenes", 1)
            oIni.SaveData("GASettings", "RunFor", CInt(CGeneticAlgorithm.enuRunFor.enuLongs))
        End Using
        Using oConn As CADOConnection = Connect(sPath)
            Dim sGenes As String = "SELECT * FROM [GA Signals" & CGeneticAlgorithm.GENES_TABLE & "]"
            Dim dtGenes As DataTable = oConn.GetDataTable(sGenes, "GA Signals" & CGeneticAlgorithm.GENES_TABLE)
            Dim oGene As DataRow = dtGenes.NewRow()
            For Each oColumn As DataColumn In dtGenes.Columns
                oGene(oColumn) = If(oColumn.DataType Is GetType(String), CObj(""), If(oColumn.DataType Is GetType(Boolean), CObj(False), CObj(0)))
            Next
            oGene("Number") = 1
            oGene("Measurement") = "BLOK"
            oGene("Signal") = CInt(enuAISignalType.enuLong)
            oGene("Type") = CInt(enuAIMeasurementType.enuSystem)
            dtGenes.Rows.Add(oGene)
            oConn.Update(dtGenes, sGenes)

            oConn.Close()
        End Using

        Dim oGA As New CGeneticAlgorithm("GA Signals", 1, sPath)
        oGA.CreateDataTable(1)
        Using oConn As CADOConnection = Connect(sPath)
            Dim sData As String = "GA Signals_Data"
            Dim sSelect As String = "SELECT * FROM [" & sData & "]"
            Dim dtData As DataTable = oConn.GetDataTable(sSelect, sData)
            For nSample As Integer = 0 To 399
                Dim fSignal As Single = If(nSample Mod 10 = 3, 1, If(nSample Mod 10 = 7, 2, 0))
                Dim fProfit As Single = If(fSignal = 1 AndAlso nSample Mod 50 <> 3, 6, -1)
                Dim oRow As DataRow = dtData.NewRow()
                For Each oColumn As DataColumn In dtData.Columns
                    oRow(oColumn) = If(oColumn.DataType Is GetType(String), CObj(""), If(oColumn.DataType Is GetType(Boolean), CObj(True), If(oColumn.DataType Is GetType(Date), CObj(#1/1/2020#), CObj(0))))
                Next
                oRow("Rec") = nSample + 1
                oRow("Symbol") = If(nSample < 200, "AAA", "BBB")
                oRow("Date") = #1/1/2020#.AddDays(nSample Mod 200)
                oRow("TargetDateLong") = #1/1/2020#.AddDays(nSample Mod 200 + 1)
                oRow("TargetDateShort") = oRow("TargetDateLong")
                oRow("ProfitLong") = fProfit
                oRow("ProfitShort") = -fProfit
                oRow("APRLong") = fProfit * 10
                oRow("APRShort") = -fProfit * 10
                oRow("BarsInTradeLong") = 1
                oRow("BarsInTradeShort") = 1
                oRow("Gene1") = fSignal
                dtData.Rows.Add(oRow)
            Next
            oConn.Update(dtData, sSelect)
            oConn.ExecuteNonQuery("UPDATE [" & sData & "] SET [FilterLong] = True, [FilterShort] = True")
            oConn.Close()
        End Using

        oGA.PopulationSize = 30
        oGA.NoOfRules = 10
        oGA.Iterations = 12
        oGA.Reinitialize = 1000
        oGA.RunFor = CGeneticAlgorithm.enuRunFor.enuLongs
        oGA.FitnessType = CGeneticAlgorithm.enuFitnessType.enuProfit
        oGA.AutomaticConstraintTuning = False
        oGA.ConstraintMinNumActiveGenes = 1
        oGA.UploadInputStatsEnabled = False
        oGA.SetGeneType(0, CGeneticAlgorithm.enuGeneType.enuBinary, 1, True)
        oGA.LoadSymbolAndGroupIDs()
        Dim colGenes As New Collection()
        Dim tGene As New TypeInput
        tGene.nNumber = 1
        tGene.nSignal = enuAISignalType.enuLong
        tGene.nType = enuAIMeasurementType.enuSystem
        tGene.sFormula = "BLOK"
        tGene.sSymbol = ""
        tGene.sCondition = ""
        colGenes.Add(tGene)
        Dim oForm As New frmGARun(oGA)
        oForm.Show()
        oForm.Run(oGA, Nothing, colGenes, False, 0, sStrategy)
        oForm.Dispose()
    End Sub

    ''' <summary>The long and short values printed for each bar, by date.</summary>
    Private Shared Function Values(ByVal sOut As String) As Dictionary(Of String, String())
        Return Text.RegularExpressions.Regex.Matches(sOut, "(?m)^  (\d{4}-\d\d-\d\d)  (\S+)  (\S+)$").Cast(Of Text.RegularExpressions.Match)().
            ToDictionary(Function(m) m.Groups(1).Value, Function(m) New String() {m.Groups(2).Value, m.Groups(3).Value})
    End Function

    <Fact>
    Public Sub GAValuePlotsTheHitRateOfTheRuleMatchedOnTheBlockBuy()
        MakeTrainedGA("GATrained")
        Dim sOut As String = ARMSupportTests.HostRun(0, "CIndicatorGAValue", BlockBars(), "Strategy=GATrained", "Statistic=3")
        ' The rule found is "the system bought" (32 of its 40 samples gained): its hit rate, 80%, on the buy bar (rec 20);
        ' no rule matches any other bar, and no short rules were trained.
        Dim colValues As Dictionary(Of String, String()) = Values(sOut)
        Assert.Equal(60, colValues.Count)
        Assert.Equal({"80", "0"}, colValues("2020-01-21"))
        Assert.All(colValues.Where(Function(p) p.Key <> "2020-01-21"), Sub(p) Assert.Equal({"0", "0"}, p.Value))
    End Sub

    <Fact>
    Public Sub GARulesCountsTheRulesMatchedOnTheBlockBuy()
        MakeTrainedGA("GARulesTrained")
        Dim colValues As Dictionary(Of String, String()) = Values(ARMSupportTests.HostRun(0, "CIndicatorGARules", BlockBars(), "Strategy=GARulesTrained"))
        ' One long rule matches the buy bar; none matches elsewhere.
        Assert.Equal(60, colValues.Count)
        Assert.Equal({"1", "0"}, colValues("2020-01-21"))
        Assert.All(colValues.Where(Function(p) p.Key <> "2020-01-21"), Sub(p) Assert.Equal({"0", "0"}, p.Value))
    End Sub

    ''' <summary>
    ''' A strategy with an NN Score block (made by the block) of two inputs, the Block System's signal held 0 and 3 bars,
    ''' whose two networks the solver trained on 200 samples per side.
    ''' </summary>
    Private Shared Sub MakeTrainedNN(ByVal sStrategy As String)
        Dim sPath As String = StrategyBlockIndicatorTests.MakeStrategy(sStrategy, "CBlockScoring", "NN Score")
        Using oConn As CADOConnection = Connect(sPath)
            For nInput As Integer = 1 To 2
                oConn.ExecuteNonQuery("INSERT INTO [NN Score_NNInputs] ([Number], [Measurement], [Symbol], [Timeframe], [Dynamic], [Tolerance], [Signal], [Type]) " &
                                      "VALUES (" & nInput & ", 'BLOK', '', 0, False, " & (3 * (nInput - 1)) & ", " & CInt(enuAISignalType.enuBoth) & ", " & CInt(enuAIMeasurementType.enuSystem) & ")")
            Next
            For Each sSide As String In {"-L", "-S"}
                Dim sTable As String = "NN Score_Data" & sSide
                oConn.ExecuteNonQuery("CREATE TABLE [" & sTable & "] ([Rec] INT, [Symbol] TEXT(255), [Date] DATE, [TargetDate] DATE, [Use] INT, [Target] FLOAT, [Input1] FLOAT, [Input2] FLOAT)")
                Dim sSelect As String = "SELECT * FROM [" & sTable & "]"
                Dim dtData As DataTable = oConn.GetDataTable(sSelect, sTable)
                For i As Integer = 0 To 199
                    Dim oRow As DataRow = dtData.NewRow()
                    oRow("Rec") = i + 1
                    oRow("Symbol") = "AAA"
                    oRow("Date") = #1/1/2020#.AddDays(i)
                    oRow("TargetDate") = #1/1/2020#.AddDays(i + 1)
                    oRow("Use") = 0
                    oRow("Input1") = i Mod 3
                    oRow("Input2") = (i \ 3) Mod 3
                    oRow("Target") = If(sSide = "-L", 1, -1) * (0.3F * (i Mod 3) - 0.2F * ((i \ 3) Mod 3))
                    dtData.Rows.Add(oRow)
                Next
                oConn.Update(dtData, sSelect)
            Next
            oConn.Close()
        End Using
        Dim aoNN(1) As CNeuralNetwork
        For nSide As Integer = 0 To 1
            aoNN(nSide) = New CNeuralNetwork()
            aoNN(nSide).Inputs = 2
            aoNN(nSide).InitializeSettings()
            aoNN(nSide).Path = sPath
            aoNN(nSide).Global = True
            aoNN(nSide).Epochs = 100
        Next
        Using oTraining As New frmNNRun()
            oTraining.Show()
            Assert.True(oTraining.Run("NN Score", Nothing, Nothing, aoNN(0), aoNN(1), New Integer() {0, 0}, New Integer() {0, 0}, True))
        End Using
        ' The networks' settings, as the block's dialog saves them.
        Using oIni As New CIni(sPath, "NN Score")
            For nSide As Integer = 0 To 1
                oIni.SaveData("Settings", "Inputs" & If(nSide = 0, "Long", "Short"), CInt(aoNN(nSide).Inputs))
                oIni.SaveData("Settings", "HiddenNeurons" & If(nSide = 0, "Long", "Short"), CInt(aoNN(nSide).HiddenNeurons))
            Next
            oIni.SaveData("TrainPeriod", "LastDate", aoNN(0).LastDate)
        End Using
    End Sub

    <Fact>
    Public Sub NNScoreLoadsItsInputsAndStopsAtTheARM2LicenceCheck()
        MakeTrainedNN("NNTrained")
        Dim sOut As String = ARMSupportTests.HostRun(0, "CIndicatorNNScore", BlockBars(), "Strategy=NNTrained")
        ' The block loads its two inputs and scores the bars, but scoring needs the ARM2 licence, which nothing here
        ' grants: both scores are 0 on every bar.
        Assert.Contains("GetEntryFilterData: long, short", sOut)
        Dim colValues As Dictionary(Of String, String()) = Values(sOut)
        Assert.Equal(60, colValues.Count)
        Assert.All(colValues.Values, Sub(a) Assert.Equal({"0", "0"}, a))
    End Sub

End Class
