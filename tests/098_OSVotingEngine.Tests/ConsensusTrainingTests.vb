''' <summary>
''' The Consensus block trained through its own passes (Initialize, Collect, Finalize, Train) on HostEngine's ten bars
''' with two inputs (MV2C's signals; training needs more than one), then run as a strategy step through the host. Its training and its scoring both
''' need an ARM4 licence, which the host's licence object never grants.
''' </summary>
Public Class ConsensusTrainingTests

    Private Shared Function RunStrategy(ByVal sDir As String) As String
        Dim oOut As New StringWriter()
        Dim oOld As TextWriter = Console.Out
        Dim oOldErr As TextWriter = Console.Error
        Console.SetOut(oOut)
        Console.SetError(oOut)
        Try
            Assert.Equal(0, Host.Program.Main({"run", GetType(CVotingEngineLib).Assembly.Location, "CBlockSystemTesting+CBlockConsensus",
                                               Path.Combine(sDir, "bars.csv"), "MV2C.Enabled=True", "MV2C.Periods 1.DefaultValue=1",
                                               "MV2C.Periods 2.DefaultValue=3"}))
        Finally
            Console.SetOut(oOld)
            Console.SetError(oOldErr)
        End Try
        Return oOut.ToString()
    End Function

    <Fact>
    Public Sub TrainingStopsAtTheLicenceCheckAndTheBlockVotesNothing()
        Dim oDP As Host.CBarsDP = HostEngine.Bars()
        Dim sDir As String = Path.Combine(HostEngine.Root, "Consensus")
        Directory.CreateDirectory(Path.Combine(sDir, "Plugins"))
        File.Copy(GetType(OSTurtle.CTurtleDualSMA).Assembly.Location, Path.Combine(sDir, "Plugins", "OSTurtle.nsl.dll"), True)
        File.Copy(Path.Combine(HostEngine.Root, "bars.csv"), Path.Combine(sDir, "bars.csv"), True)
        Dim sStrategy As String = Path.Combine(sDir, "bars.ots")
        ' The new block has no input.
        Assert.Matches("block B2 CBlockConsensus ""Consensus"" \(Not Trained; Not Configured\):\r?\n  voted: 0 signals", RunStrategy(sDir))

        ' Its two inputs, MV2C's own signals twice, as its settings form writes them to its Variables table.
        Using oConn As New OSUtility.CADOConnection("Data Source=" & sStrategy)
            oConn.Open()
            Using oCmd As System.Data.Common.DbCommand = oConn.Connection.CreateCommand()
                oCmd.CommandText = "INSERT INTO [B2_Variables] ([Number], [Measurement], [Condition], [Symbol], [Timeframe], [Dynamic], [Tolerance], [Signal], [Type]) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?)"
                For nNumber As Integer = 1 To 2
                    oCmd.Parameters.Clear()
                    For Each oValue As Object In New Object() {nNumber, "MV2C", "", "", 0, False, 0, 0, CInt(OSUtility.enuAIMeasurementType.enuSystem)}
                        Dim oParam As System.Data.Common.DbParameter = oCmd.CreateParameter()
                        oParam.Value = oValue
                        oCmd.Parameters.Add(oParam)
                    Next
                    oCmd.ExecuteNonQuery()
                Next
            End Using
            oConn.Close()
        End Using

        ' The training run, pass by pass, as the engine drives it (Train defaults on). No main timeframe is set here, so the
        ' Collect pass gathers nothing (the block collects on the main timeframe only); Train is what is checked.
        Dim oBlock As CStrategyBlockBase = CVotingEngineLib.CreateStrategyBlock(GetType(CVotingEngineLib).Assembly.Location, "OSVotingEngine.CBlockConsensus")
        oBlock.UniqueID = "B2"
        oBlock.LoadSettings(sStrategy, "", "", "")
        Assert.Matches("^Not Trained\r?\n2 Inputs", oBlock.Description())
        Dim tSettings As TypeAnalyzeSettings
        For Each nPass As enuNeuralNetworkPass In {enuNeuralNetworkPass.enuCollectDataInitialize, enuNeuralNetworkPass.enuCollectData,
                                                  enuNeuralNetworkPass.enuCollectDataFinalize, enuNeuralNetworkPass.enuTrain}
            tSettings.nPass = nPass
            oBlock.Analyze(oDP, oDP.Periodicity, oDP.Compression, 0, oDP.NumRec, False, tSettings, Nothing, Nothing, Nothing, Nothing, Nothing)
        Next
        ' Train stopped at its ARM4 check: no matrix was made and the retrain flag stays on.
        oBlock.LoadSettings(sStrategy, "", "", "")
        Assert.Equal(enuAITrain.enuAITrainFull, oBlock.Trainable)
        Assert.Matches("^Not Trained\r?\n2 Inputs", oBlock.Description())

        ' Run as a strategy step, its scoring stops at the same check and it clears the vote it was given.
        Assert.Matches("block B2 CBlockConsensus ""Consensus"" \(Not Trained; 2 Inputs.*\):\r?\n  voted: 0 signals", RunStrategy(sDir))
    End Sub

End Class
