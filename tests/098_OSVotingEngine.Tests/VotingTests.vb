''' <summary>
''' Strategy blocks the engine creates (CVotingEngineLib.CreateStrategyBlock, as the host does by ProgID), analysed on bars
''' made here: the voting block votes the signals of the systems before it; a block behind a licence stops at the check.
''' </summary>
Public Class VotingTests

    Private Const DAILY As enuPeriodicity = enuPeriodicity.enuPeriodDaily

    Friend Shared Function CreateBlock(ByVal sClass As String) As CStrategyBlockBase
        Return CVotingEngineLib.CreateStrategyBlock(GetType(CVotingEngineLib).Assembly.Location, "OSVotingEngine." & sClass)
    End Function

    ''' <summary>
    ''' The signals of a systems block: three systems' tracks, one signal code per bar.
    ''' A: long on bar 2, exit on 5, short on 7. B: long on 2, short on 4 and 7. C: long on 4.
    ''' </summary>
    Private Shared Function SystemsSignals(ByVal oDP As Host.CBarsDP) As CVotingSignals
        Dim oSystems As New CVotingSignals("Systems", False, True, False, 0)
        Dim anA() As Integer = {0, 0, 1, 0, 0, 4, 0, 2, 0, 0}
        Dim anB() As Integer = {0, 0, 1, 0, 2, 0, 0, 2, 0, 0}
        Dim anC() As Integer = {0, 0, 0, 0, 1, 0, 0, 0, 0, 0}
        oSystems.AddSystemRange(DAILY, 1, "A-Daily", True, False, 0, 0, oDP.NumRec, anA, Nothing)
        oSystems.AddSystemRange(DAILY, 1, "B-Daily", True, False, 0, 0, oDP.NumRec, anB, Nothing)
        oSystems.AddSystemRange(DAILY, 1, "C-Daily", True, False, 0, 0, oDP.NumRec, anC, Nothing)
        Return oSystems
    End Function

    ''' <summary>
    ''' Runs the block as the strategy does: its signals hold the systems block's signals as its child.
    ''' Returns the voted signals as "date code" lines.
    ''' </summary>
    Private Shared Function Vote(ByVal oBlock As CStrategyBlockBase, ByVal oDP As Host.CBarsDP) As String()
        Dim oSignals As CVotingSignalsBase = New CVotingSignals("Vote", True, False, False, 1)
        Dim tSettings As TypeAnalyzeSettings
        Dim anSig(), anRec() As Integer
        Dim atPattern() As TypePatternSystemInfo
        Dim anLongScore(), anShortScore() As Short
        oSignals.ChildSignals(0) = SystemsSignals(oDP)

        oBlock.Analyze(oDP, DAILY, 1, 0, oDP.NumRec, False, tSettings, Nothing, Nothing, oSignals, Nothing, Nothing)

        Dim nNum As Integer = CType(oSignals, CVoteLineBase).VotedSignals(DAILY, 1, anSig, anRec, atPattern, anLongScore, anShortScore)
        Return Enumerable.Range(0, Math.Max(nNum, 0)).Select(Function(i) oDP.ArrDate(anRec(i)).ToString("yyyy-MM-dd") & " " & anSig(i)).ToArray()
    End Function

    <Fact>
    Public Sub VotingBlockVotesTheMajorityOfTheSystemsOnEachBar()
        Dim oDP As Host.CBarsDP = HostEngine.Bars()
        Dim oBlock As CStrategyBlockBase = CreateBlock("CBlockVoting")
        Assert.IsType(Of CBlockVoting)(oBlock)

        ' Any-vote (the default): the kind with more than half of a bar's votes. Bar 4 has one long and one short: no signal.
        Assert.Equal({"2024-01-03 1", "2024-01-08 4", "2024-01-10 2"}, Vote(oBlock, oDP))
    End Sub

    <Fact>
    Public Sub VoteBehindTheARM2LicenceStopsAtTheCheck()
        Dim oDP As Host.CBarsDP = HostEngine.Bars()
        Dim oBlock As CStrategyBlockBase = CreateBlock("CBlockClassicARM2R3Voting")
        Assert.IsType(Of CBlockClassicARM2R3Voting)(oBlock)

        ' The same systems' signals, but no licence for ARM2: nothing is voted.
        Assert.Empty(Vote(oBlock, oDP))
    End Sub

    ''' <summary>
    ''' The statistics of a vote line's signal as the host asks for them (SignalStatistics on the signal's date): a long
    ''' entry (65536) whose exits are all protected (496) is a long signal.
    ''' </summary>
    <Fact>
    Public Sub ProtectedLongEntryIsALongSignal()
        Dim oDP As Host.CBarsDP = HostEngine.Bars()
        Dim oSignals As New CVotingSignals("Vote", True, False, False, 0)
        Dim tStats As TSTATS
        ' The host's globals, as the host sets them up.
        If OSUtility.modUtilityMain.goGlobals Is Nothing Then OSUtility.modUtilityMain.goGlobals = New OSUtility.CGlobals()
        oSignals.SetVoteLine(DAILY, 1, oDP.NumRec, 1, {65536 Or 496}, {2}, Nothing, Nothing, Nothing)

        oSignals.SignalStatistics(oDP, DAILY, 1, oDP.ArrDate(2), False, tStats)
        Assert.Equal(1, tStats.sig)
        Assert.Equal(1S, tStats.SigType)
    End Sub

End Class
