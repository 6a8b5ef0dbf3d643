''' <summary>
''' Strategy blocks the engine creates (CVotingEngineLib.CreateStrategyBlock, as the host does by ProgID), analysed on bars
''' made here: the voting block votes the signals of the systems before it; a block behind a licence stops at the check.
''' A block loaded from a strategy file is copied (serialized) as the flowchart copies it.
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

    ''' <summary>
    ''' An NN Score block whose strategy holds a long and a short network (their input-hidden weights) and the statistics
    ''' of its one input on each side (_Stats1-L, _Stats1-S, each a bin with its average target): the copy the flowchart
    ''' serializes carries each side's statistics.
    ''' </summary>
    <Fact>
    Public Sub NNScoreCopyCarriesEachSidesStatistics()
        HostEngine.Bars()
        Dim sPath As String = Path.Combine(HostEngine.Root, "NNStats.ots")
        Call New OSUtility.CIni(sPath, "NN1").Dispose()
        Dim oBlock As CStrategyBlockBase = CreateBlock("CBlockScoring")
        oBlock.UniqueID = "NN1"
        oBlock.LoadSettings(sPath, "", "", "")
        oBlock.SaveSettings(sPath, False)
        Using oConn As New OSUtility.CADOConnection(OSUtility.CADOConnection.FormatDSNJET(sPath))
            oConn.Open()
            oConn.ExecuteNonQuery("INSERT INTO [NN1_NNInputs] ([Number], [Measurement], [Symbol], [Timeframe], [Dynamic], [Tolerance], [Signal], [Type]) " &
                                  "VALUES (1, 'MV2C', '', 0, False, 0, " & CInt(OSUtility.enuAISignalType.enuBoth) & ", " & CInt(OSUtility.enuAIMeasurementType.enuSystem) & ")")
            ' A global network's tables (no weights stored yet) and a bin of statistics on each side.
            For Each sSide As String In {"L", "S"}
                oConn.ExecuteNonQuery("CREATE TABLE [NN1_Winputhidden-" & sSide & "] ([ID] INT PRIMARY KEY NOT NULL, [H1] FLOAT NOT NULL)")
                oConn.ExecuteNonQuery("CREATE TABLE [NN1_Whiddenoutput-" & sSide & "] ([ID] INT PRIMARY KEY NOT NULL, [OUT] FLOAT NOT NULL)")
                oConn.ExecuteNonQuery("CREATE TABLE [NN1_Grid-" & sSide & "] ([ID] INT PRIMARY KEY NOT NULL, [Perf] BIT NOT NULL)")
                oConn.ExecuteNonQuery("CREATE TABLE [NN1_Stats1-" & sSide & "] ([Bin] INT PRIMARY KEY NOT NULL, [AvgTarget] FLOAT NOT NULL, [Samples] INT NOT NULL)")
                oConn.ExecuteNonQuery("INSERT INTO [NN1_Stats1-" & sSide & "] VALUES (1, " & If(sSide = "L", "1.5", "-2.5") & ", 4)")
            Next
            oConn.Close()
        End Using
        oBlock = CreateBlock("CBlockScoring")
        oBlock.UniqueID = "NN1"
        oBlock.LoadSettings(sPath, "", "", "")

        Dim oInfo As New Runtime.Serialization.SerializationInfo(GetType(CBlockScoring), New Runtime.Serialization.FormatterConverter())
        CType(oBlock, Runtime.Serialization.ISerializable).GetObjectData(oInfo, New Runtime.Serialization.StreamingContext())
        Dim adtLong() As DataTable = CType(oInfo.GetValue("madtStatsL", GetType(DataTable())), DataTable())
        Dim adtShort() As DataTable = CType(oInfo.GetValue("madtStatsS", GetType(DataTable())), DataTable())
        Assert.Equal(1.5, CDbl(Assert.Single(adtLong).Rows(0)("AvgTarget")))
        Assert.Equal(-2.5, CDbl(Assert.Single(adtShort).Rows(0)("AvgTarget")))
    End Sub

End Class
