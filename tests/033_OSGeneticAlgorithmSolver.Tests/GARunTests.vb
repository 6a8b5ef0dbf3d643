<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A GA run as the voting engine's "GA Signals" block makes it: the genes in the strategy
''' database, the gene types set, then frmGARun.Run evolving the long rules on the collected
''' samples.
''' </summary>
Public Class GARunTests

    Public Sub New()
        modMain.goProcess = New Host.CHostProcess()
        ' The host hands its DAO engine to OSUtility, which the settings (CIni) are read through.
        Call New CUtility().SetDBEngine(New DAO.DBEngine)
    End Sub

    ''' <summary>
    ''' 600 samples (3 symbols x 200 days) of three inputs. A long trade made when input 1 is in
    ''' its top quarter and input 2 in its bottom quarter gains 6%; any other loses 1%.
    ''' </summary>
    Friend Shared Function MakeStrategy(ByVal sName As String, ByRef colGenes As Collection, Optional ByVal nType As enuAIMeasurementType = enuAIMeasurementType.enuMeasurement) As String
        Dim sPath As String = IO.Path.Combine(IO.Path.GetTempPath(), "ga" & Guid.NewGuid().ToString("N") & ".ots")
        IO.File.WriteAllBytes(sPath, New Byte() {})
        Dim oRandom As New Random(7)
        Using oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Data Source=" & sPath)
            oConn.Open()
            CGeneticAlgorithm.CreateGAGenesTable(oConn, sName, CGeneticAlgorithm.GENES_TABLE, True)
            Dim sGenes As String = "SELECT * FROM [" & sName & CGeneticAlgorithm.GENES_TABLE & "]"
            Dim dtGenes As DataTable = oConn.GetDataTable(sGenes, sName & CGeneticAlgorithm.GENES_TABLE)
            colGenes = New Collection()
            For nGene As Integer = 1 To 3
                Dim oRow As DataRow = dtGenes.NewRow()
                For Each oColumn As DataColumn In dtGenes.Columns
                    oRow(oColumn) = If(oColumn.DataType Is GetType(String), CObj(""), If(oColumn.DataType Is GetType(Boolean), CObj(False), CObj(0)))
                Next
                oRow("Number") = nGene
                oRow("Measurement") = "X" & nGene
                ' The genes table holds 0 for an input of both sides.
                oRow("Signal") = 0
                oRow("Type") = CInt(nType)
                dtGenes.Rows.Add(oRow)
                Dim tGene As New TypeInput
                tGene.nNumber = nGene
                tGene.nSignal = enuAISignalType.enuBoth
                tGene.nType = nType
                tGene.sFormula = "X" & nGene
                tGene.sSymbol = ""
                tGene.sCondition = ""
                tGene.nFrequencyDomain = nGene
                colGenes.Add(tGene)
            Next
            oConn.Update(dtGenes, sGenes)

            Dim sData As String = sName & "_Data"
            oConn.ExecuteNonQuery("CREATE TABLE [" & sData & "] ([Rec] INT, [Symbol] TEXT(255), [Date] DATE, [SignalType] INT, [FilterLong] BIT, [FilterShort] BIT, " &
                "[FilterIndexLong] INT, [FilterIndexShort] INT, [ProfitLong] FLOAT, [ProfitShort] FLOAT, [APRLong] FLOAT, [APRShort] FLOAT, " &
                "[BarsInTradeLong] INT, [BarsInTradeShort] INT, [SNRLong] FLOAT, [SNRShort] FLOAT, [ExcursionLong] FLOAT, [ExcursionShort] FLOAT, " &
                "[WildersRiskLong] FLOAT, [WildersRiskShort] FLOAT, [VBATargetLong] FLOAT, [VBATargetShort] FLOAT, [TargetDateLong] DATE, [TargetDateShort] DATE, " &
                "[Gene1] FLOAT, [Gene2] FLOAT, [Gene3] FLOAT)")
            Dim sSelect As String = "SELECT * FROM [" & sData & "]"
            Dim dtData As DataTable = oConn.GetDataTable(sSelect, sData)
            Dim nRec As Integer = 0
            For Each sSymbol As String In New String() {"AAA", "BBB", "CCC"}
                For nDay As Integer = 0 To 199
                    Dim oRow As DataRow = dtData.NewRow()
                    Dim afGene() As Single = {CSng(oRandom.NextDouble()), CSng(oRandom.NextDouble()), CSng(oRandom.NextDouble())}
                    Dim fProfit As Single = If(afGene(0) > 0.75F AndAlso afGene(1) < 0.25F, 6.0F, -1.0F)
                    nRec += 1
                    oRow("Rec") = nRec
                    oRow("Symbol") = sSymbol
                    oRow("Date") = #1/1/2020#.AddDays(nDay)
                    oRow("SignalType") = 0
                    oRow("FilterLong") = True
                    oRow("FilterShort") = True
                    oRow("FilterIndexLong") = 0
                    oRow("FilterIndexShort") = 0
                    oRow("ProfitLong") = fProfit
                    oRow("ProfitShort") = -fProfit
                    oRow("APRLong") = fProfit * 10
                    oRow("APRShort") = -fProfit * 10
                    oRow("BarsInTradeLong") = 1
                    oRow("BarsInTradeShort") = 1
                    oRow("SNRLong") = 0
                    oRow("SNRShort") = 0
                    oRow("ExcursionLong") = 0
                    oRow("ExcursionShort") = 0
                    oRow("WildersRiskLong") = 0
                    oRow("WildersRiskShort") = 0
                    oRow("VBATargetLong") = 0
                    oRow("VBATargetShort") = 0
                    oRow("TargetDateLong") = #1/1/2020#.AddDays(nDay + 1)
                    oRow("TargetDateShort") = #1/1/2020#.AddDays(nDay + 1)
                    For nGene As Integer = 0 To 2
                        oRow("Gene" & (nGene + 1)) = afGene(nGene)
                    Next
                    dtData.Rows.Add(oRow)
                Next
            Next
            oConn.Update(dtData, sSelect)
            ' The data table's flags as Jet (and the database stand-in) hold True.
            oConn.ExecuteNonQuery("UPDATE [" & sData & "] SET [FilterLong] = True, [FilterShort] = True")
            oConn.Close()
        End Using
        Return sPath
    End Function

    ''' <summary>A GA over the three inputs, set as the block sets it before a run.</summary>
    Friend Shared Function NewGA(ByVal sName As String, ByVal sPath As String) As CGeneticAlgorithm
        Dim oGA As New CGeneticAlgorithm(sName, 3, sPath)
        oGA.PopulationSize = 30
        oGA.NoOfRules = 10
        oGA.Iterations = 12
        oGA.Reinitialize = 1000
        oGA.Discretization = 4
        oGA.RunFor = CGeneticAlgorithm.enuRunFor.enuLongs
        oGA.FitnessType = CGeneticAlgorithm.enuFitnessType.enuProfit
        oGA.AutomaticConstraintTuning = False
        oGA.ConstraintMinNumActiveGenes = 2
        For nGene As Integer = 0 To 2
            oGA.SetGeneType(nGene, CGeneticAlgorithm.enuGeneType.enuContinuous, 3, True)
            oGA.SetGeneType(nGene, CGeneticAlgorithm.enuGeneType.enuContinuous, 3, False)
        Next
        oGA.LoadSymbolAndGroupIDs()
        Return oGA
    End Function

    ''' <summary>The run window trains the GA, as the block shows it and calls Run.</summary>
    Friend Shared Sub Run(ByVal oGA As CGeneticAlgorithm, ByVal colGenes As Collection)
        Dim oForm As New frmGARun(oGA)
        oForm.Show()
        oForm.Run(oGA, Nothing, colGenes, False, 0, "Strategy")
        oForm.Dispose()
    End Sub

    <Fact>
    Public Sub RunEvolvesLongRulesOnTheSamples()
        Dim colGenes As Collection = Nothing
        Dim sPath As String = MakeStrategy("GA1", colGenes)
        Dim oGA As CGeneticAlgorithm = NewGA("GA1", sPath)
        oGA.UploadInputStatsEnabled = False
        Run(oGA, colGenes)

        Try
            Using oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Data Source=" & sPath)
                oConn.Open()
                ' One info row per iteration; the average fitness of the rules found never falls
                ' and ends at the planted rule's.
                Dim dtInfo As DataTable = oConn.GetDataTable("SELECT * FROM [GA1_Info-L] ORDER BY [Iteration]", "GA1_Info-L")
                Assert.Equal(12, dtInfo.Rows.Count)
                For nIteration As Integer = 1 To 11
                    Assert.True(CDbl(dtInfo.Rows(nIteration - 1)("AvgFitness")) <= CDbl(dtInfo.Rows(nIteration)("AvgFitness")))
                Next
                Assert.Equal(5.0, CDbl(dtInfo.Rows(11)("AvgFitness")), 3)
                Assert.Equal(1, CInt(dtInfo.Rows(11)("RulesFound")))
                ' The rule found is the planted one: input 1 in its top bin, input 2 in its
                ' bottom bin, input 3 unused. 30 of its 35 trades gain 6%, 5 lose 1%.
                Dim dtRules As DataTable = oConn.GetDataTable("SELECT * FROM [GA1_Rules-L]", "GA1_Rules-L")
                Assert.Equal(1, dtRules.Rows.Count)
                Dim oRule As DataRow = dtRules.Rows(0)
                Assert.Equal(New Integer() {3, 0, -1}, New Integer() {CInt(oRule("Gene1")), CInt(oRule("Gene2")), CInt(oRule("Gene3"))})
                Assert.Equal(35, CInt(oRule("Hits")))
                Assert.Equal(5.0, CDbl(oRule("Profit")), 3)
                Assert.Equal(100.0 * 30 / 35, CDbl(oRule("HitRate")), 2)
                oConn.Close()
            End Using
        Finally
            IO.File.Delete(sPath)
        End Try
    End Sub

End Class
