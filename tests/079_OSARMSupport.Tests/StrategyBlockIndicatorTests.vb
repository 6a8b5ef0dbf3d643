Imports OSUtility

''' <summary>
''' The four indicators that read a trained block of a strategy file (GA Value, GA Rules, CB Score, NN Score), run as the
''' host runs them (stubs/Host run) on bars made here. Each strategy file is made by the voting engine's own block (its
''' LoadSettings and SaveSettings) in the user's Strategies folder; a trained matrix is saved by 001's solver.
''' </summary>
Public Class StrategyBlockIndicatorTests

    Private Shared Function StrategyPath(ByVal sStrategy As String) As String
        Return Path.Combine(BlockEngine.Root, "User", "Strategies", sStrategy & ".ots")
    End Function

    ''' <summary>
    ''' A strategy holding one block of the class, made by the block itself: its tables and its settings (with the date
    ''' the indicators look for).
    ''' </summary>
    Friend Shared Function MakeStrategy(ByVal sStrategy As String, ByVal sClass As String, ByVal sUniqueID As String) As String
        BlockEngine.Start()
        Dim sPath As String = StrategyPath(sStrategy)
        If File.Exists(sPath) Then File.Delete(sPath)
        Call New CIni(sPath, sUniqueID).Dispose()
        Dim oBlock As EldeLin.CStrategyBlockBase = OSVotingEngine.CVotingEngineLib.CreateStrategyBlock(GetType(OSVotingEngine.CVotingEngineLib).Assembly.Location, "OSVotingEngine." & sClass)
        oBlock.UniqueID = sUniqueID
        oBlock.LoadSettings(sPath, "", "", "")
        oBlock.SaveSettings(sPath, False)
        Return sPath
    End Function

    ''' <summary>Two inputs of the Consensus block (its Variables table): the close and the volume, for both sides.</summary>
    Private Shared Sub AddInputs(ByVal sPath As String)
        Using oConn As New CADOConnection(CADOConnection.FormatDSNJET(sPath))
            oConn.Open()
            For nInput As Integer = 1 To 2
                oConn.ExecuteNonQuery("INSERT INTO [Consensus_Variables] ([Number], [Measurement], [Condition], [Symbol], [Timeframe], [Dynamic], [Tolerance], [Signal], [Type]) " &
                                      "VALUES (" & nInput & ", '" & If(nInput = 1, "Close", "Volume") & "', '', '', 0, 0, 0, 0, 0)")
            Next
        End Using
    End Sub

    Private Shared Function Run(ByVal nExpected As Integer, ByVal sClass As String, ByVal ParamArray asParams() As String) As String
        BlockEngine.Start()
        Return ARMSupportTests.HostRun(nExpected, sClass, ARMSupportTests.TrendBars(), asParams)
    End Function

    ''' <summary>The scores printed: one line a bar with its long and short value, all 0.</summary>
    Private Shared Sub AssertAllZero(ByVal sOut As String)
        Dim oLines As Text.RegularExpressions.MatchCollection = Text.RegularExpressions.Regex.Matches(sOut, "(?m)^  (\d{4}-\d\d-\d\d)  (\S+)  (\S+)$")
        Assert.Equal(100, oLines.Count)
        Assert.Equal("2020-01-01", oLines(0).Groups(1).Value)
        Assert.Equal("2020-04-09", oLines(99).Groups(1).Value)
        Assert.All(oLines.Cast(Of Text.RegularExpressions.Match)(), Sub(m) Assert.Equal({"0", "0"}, {m.Groups(2).Value, m.Groups(3).Value}))
    End Sub

    <Fact>
    Public Sub CBScoreStopsAtTheConsensusLicenceCheck()
        Dim sPath As String = MakeStrategy("CBStrategy", "CBlockConsensus", "Consensus")
        AddInputs(sPath)
        ' The long matrix of the two inputs, as the solver saves it after training.
        Dim oMatrix As New OSConsensusMatrixSolver.CMatrix()
        oMatrix.Path = sPath
        oMatrix.Inputs = 2
        oMatrix.ResetMatrixDimension()
        For nBin As Integer = 0 To oMatrix.NumBins - 1
            oMatrix.SetCoefficient(0, nBin, nBin / 10.0F)
            oMatrix.SetCoefficient(1, nBin, 1 - nBin / 10.0F)
        Next
        oMatrix.SaveMatrix(True, "Consensus", "")

        Dim sOut As String = Run(0, "CIndicatorCBScore", "Strategy=CBStrategy")
        ' The block is loaded and scores the bars, but scoring needs the ARM4 licence, which nothing here grants: both
        ' scores are 0 on every bar.
        AssertAllZero(sOut)
    End Sub

    <Fact>
    Public Sub CBScoreRejectsAnUntrainedConsensusBlock()
        ' The block is in the strategy, but no matrix has been trained for it.
        MakeStrategy("CBUntrained", "CBlockConsensus", "Consensus")
        Assert.Contains("parameters not valid: Consensus block not trained.", Run(2, "CIndicatorCBScore", "Strategy=CBUntrained"))
    End Sub

    <Fact>
    Public Sub NNScoreRejectsAnIDTheStrategyDoesNotHold()
        MakeStrategy("NNOther", "CBlockConsensus", "Consensus")
        ' ID 2 names the block "NN Score2"; this strategy holds a Consensus block only.
        Assert.Contains("parameters not valid: NN Score ID not found in strategy.", Run(2, "CIndicatorNNScore", "Strategy=NNOther", "NN Score ID=2"))
    End Sub

    <Fact>
    Public Sub GAValueAndGARulesRejectAnUntrainedGASignalsBlock()
        ' The block is in the strategy, but its genetic algorithm has found no rules yet.
        MakeStrategy("GAUntrained", "CBlockGASignals", "GA Signals")
        Assert.Contains("parameters not valid: GA Signals block not trained.", Run(2, "CIndicatorGAValue", "Strategy=GAUntrained"))
        Assert.Contains("parameters not valid: GA Signals block not trained.", Run(2, "CIndicatorGARules", "Strategy=GAUntrained"))
    End Sub

End Class
