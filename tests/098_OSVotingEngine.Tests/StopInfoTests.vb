''' <summary>
''' The stop-info list (CStopInfo) through which the host reads the stops of a strategy's open trade: the orders block adds
''' its enabled stops, 019's from the stops library, and the host reads their names, units and parameters by index.
''' </summary>
Public Class StopInfoTests

    ''' <summary>
    ''' On the ten bars of HostEngine the vote is long on rec 2 and short on rec 8, so the short is open on the last bar. The
    ''' orders block exits at the close, so its table's stops work: its defaults, Eights Stop and Fixed Loss Stop, in ATRs,
    ''' the Fixed Loss Stop's stop (a Float parameter) set on the strategy to 3.
    ''' </summary>
    <Fact>
    Public Sub OrdersBlockListsTheStopsOfTheOpenTrade()
        Dim oBars As Host.CBarsDP = HostEngine.Bars()
        oBars.ProfitData = New OSUtility.CProfitData()
        Dim oDP As CDP = BlockFormsTests.EngineDP(oBars)
        If OSUtility.modUtilityMain.goVote Is Nothing Then OSUtility.modUtilityMain.goVote = New CStrategyManager()
        Dim sStrategy As String = Path.Combine(HostEngine.Root, "CurrentStops.ots")
        File.Delete(sStrategy)
        Dim oBlock As CStrategyBlockBase = VotingTests.CreateBlock("CBlockStops")
        oBlock.UniqueID = "C1"
        Using oIni As New OSUtility.CIni(sStrategy, "C1")
            oIni.SaveData("Execution", "ExitExecution", CInt(CBlockStops.enumExitExecution.enuMarketOnClose))
        End Using
        oBlock.LoadSettings(sStrategy, "", "", "")
        oBlock.SetParameters(New SortedList From {{"Fixed Loss Stop", New SortedList From {{"Stop", New SortedList From {{"Default", 3.0F}}}}}}, False)

        Dim oVote As New CVotingSignals("Vote", True, False, False, 0)
        Dim anLong(9), anShort(9) As Short
        oVote.SetVoteLineRange(enuPeriodicity.enuPeriodDaily, 1, 0, 10, {0, 0, 1, 0, 0, 0, 0, 0, 2, 0}, Nothing, anLong, anShort)
        ' As the engine runs a block: its first child's signals seed its own.
        Dim oSignals As New CVotingSignals("C1", oBlock.HasVote, oBlock.HasTracks, oBlock.HasFilters, 1)
        oVote.CopyTo(oSignals, True, True, True)
        oSignals.ChildSignals(0) = oVote
        Dim tSettings As TypeAnalyzeSettings
        oBlock.Analyze(oDP, enuPeriodicity.enuPeriodDaily, 1, 0, oDP.NumRec, False, tSettings, Nothing, Nothing, oSignals, Nothing, Nothing)

        Dim oInfo As New CStopInfo()
        oBlock.GetCurrentStops("C1", oDP, oSignals, Nothing, tSettings, oInfo)

        Assert.Equal(2, oInfo.NumStops)
        Assert.Equal({"Eights Stop", "Fixed Loss Stop"}, {oInfo(0), oInfo(1)})
        Assert.Equal({enuPriceUnit.enuPriceUnitATR, enuPriceUnit.enuPriceUnitATR}, {oInfo.Unit(0), oInfo.Unit(1)})
        ' Eights: a band of 1 ATR of 14 bars, no bar limit or adjustment; Fixed Loss: 3 ATRs of 14 bars, no bar limit.
        Assert.Equal({4, 3}, {oInfo.NumParams(0), oInfo.NumParams(1)})
        Assert.Equal({1.0F, 14.0F, 0.0F, 0.0F, 3.0F, 14.0F, 0.0F}, {0, 1, 2, 3}.Select(Function(n) oInfo.ParamValue(0, n)).Concat({0, 1, 2}.Select(Function(n) oInfo.ParamValue(1, n))).ToArray())
    End Sub

    ''' <summary>
    ''' The host adds plug-ins through the interface: one that is no stop is refused and the list stays as it was.
    ''' </summary>
    <Fact>
    Public Sub APlugInThatIsNoStopIsRefused()
        Dim oInfo As INSStopInfo = New CStopInfo()
        Assert.Throws(Of InvalidCastException)(Function() oInfo.AddStop(New OSTurtle.CTurtleDualSMA()))
        Assert.Equal(0, oInfo.NumStops)
    End Sub

End Class
