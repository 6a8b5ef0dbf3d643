''' <summary>
''' A strategy of systems, voting and orders run by the host (stubs/Host run) through the engine: the orders block enters
''' on the voted signals at the signal bar's close (market on close), reverses at the close of the opposite signal and
''' closes the last trade on the last bar; the profit of its pair trade, whose second leg trades against the first; then
''' the orders block's settings saved into its strategy.
''' </summary>
Public Class OrdersStrategyTests

    Private Shared Function HostMain(ByVal ParamArray asArgs() As String) As String
        Dim oOut As New StringWriter()
        Dim oOld As TextWriter = Console.Out
        Dim oOldErr As TextWriter = Console.Error
        Console.SetOut(oOut)
        Console.SetError(oOut)
        Try
            Assert.Equal(0, Host.Program.Main(asArgs))
        Finally
            Console.SetOut(oOld)
            Console.SetError(oOldErr)
        End Try
        Return oOut.ToString()
    End Function

    <Fact>
    Public Sub SystemsVotingAndOrdersTradeThroughTheHost()
        HostEngine.Bars()
        Dim sFolder As String = Path.Combine(HostEngine.Root, "Orders")
        ' The host starts its engine once, with the plug-ins beside the first bars it runs: those HostRunTests runs with.
        Directory.CreateDirectory(Path.Combine(sFolder, "Plugins"))
        File.Copy(GetType(OSTurtle.CTurtleDualSMA).Assembly.Location, Path.Combine(sFolder, "Plugins", "OSTurtle.nsl.dll"), True)
        ' Closes 10 11 12 13 12 11 10 9 10 11 12 13 12 11; each bar opens 0.5 below its close.
        Dim asBars As New List(Of String) From {"Date,Open,High,Low,Close,Volume"}
        Dim dDate As Date = #1/1/2024#
        For Each nClose As Integer In {10, 11, 12, 13, 12, 11, 10, 9, 10, 11, 12, 13, 12, 11}
            If dDate.DayOfWeek = DayOfWeek.Saturday Then dDate = dDate.AddDays(2)
            asBars.Add(String.Format("{0:yyyy-MM-dd},{1}.5,{2},{3},{4},100", dDate, nClose - 1, nClose + 1, nClose - 1, nClose))
            dDate = dDate.AddDays(1)
        Next
        File.WriteAllLines(Path.Combine(sFolder, "bars.csv"), asBars)
        File.Delete(Path.Combine(sFolder, "bars.ots"))

        ' MV2C at periods 1 and 3 (the close against its 3-bar EMA): short on rec 4, long on rec 8, short on rec 12.
        Dim sOut As String = HostMain("run", GetType(CVotingEngineLib).Assembly.Location, "CBlockSystemTesting+CBlockVoting+CBlockStops",
                                      Path.Combine(sFolder, "bars.csv"), "MV2C.Enabled=True", "MV2C.Periods 1.DefaultValue=1", "MV2C.Periods 2.DefaultValue=3")

        Assert.Matches("block B2 CBlockVoting ""Voting"".*\r?\n  voted: 4 signals\r?\n    2024-01-05  rec    4  enuSignalsShort \(2\)\r?\n" &
                       "    2024-01-11  rec    8  enuSignalsLong \(1\)\r?\n    2024-01-17  rec   12  enuSignalsShort \(2\)\r?\n", sOut)
        ' Each entry at the signal bar's close, dated the next bar; each reversal exits at the signal bar's close (a short
        ' of 12 covered at 10, a long of 10 sold at 12); the last short, entered on the last bar, closes there at 11.
        Assert.Matches("block B3 CBlockStops ""Orders"" \(Market on Close; Market Reversal\):\r?\n(.*\r?\n)*  trades: 3\r?\n" &
                       "    Short  entry 2024-01-08  rec    5  12  exit 2024-01-11  rec    8  10\r?\n" &
                       "    Long   entry 2024-01-12  rec    9  10  exit 2024-01-17  rec   12  12\r?\n" &
                       "    Short  entry 2024-01-18  rec   13  12  exit 2024-01-18  rec   13  11\r?\n", sOut)
    End Sub

    <Fact>
    Public Sub OrdersBlockSavesItsStopsIntoItsStrategy()
        HostEngine.Bars()
        ' The host's strategy manager, which the block asks whether its strategy is an AI strategy.
        If OSUtility.modUtilityMain.goVote Is Nothing Then OSUtility.modUtilityMain.goVote = New CStrategyManager()
        Dim sStrategy As String = Path.Combine(HostEngine.Root, "SavedOrders.ots")
        File.Delete(sStrategy)
        Dim oBlock As CStrategyBlockBase = VotingTests.CreateBlock("CBlockStops")
        oBlock.UniqueID = "O1"
        Call New OSUtility.CIni(sStrategy, "O1").Dispose()
        oBlock.LoadSettings(sStrategy, "", "", "")

        ' Break Even Stop enabled, Fixed Loss Stop (enabled in the table; the block's market-reversal exits set up only their
        ' own stop) enabled with its stop at 3 instead of 2; then saved as the settings dialog's OK saves it.
        Dim colFixedLoss As New SortedList From {{"Enabled", True}, {"Stop", New SortedList From {{"Default", 3.0F}}}}
        oBlock.SetParameters(New SortedList From {{"Break Even Stop", New SortedList From {{"Enabled", True}}}, {"Fixed Loss Stop", colFixedLoss}}, False)
        oBlock.SaveSettings(sStrategy, False)

        Using oConn As New OSUtility.CADOConnection(OSUtility.CADOConnection.FormatDSNJET(sStrategy))
            oConn.Open()
            Dim dtStops As DataTable = oConn.GetDataTable("SELECT * FROM [O1_Stops] WHERE [Enabled] <> 0 ORDER BY [Stop]", "O1_Stops")
            Assert.Equal({"Break Even Stop", "Eights Stop", "Fixed Loss Stop"}, dtStops.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Stop"))).ToArray())
            Dim dtParameters As DataTable = oConn.GetDataTable("SELECT * FROM [O1_Parameters] WHERE [Stop] = 'Fixed Loss Stop' ORDER BY [Parameter]", "O1_Parameters")
            Assert.Equal("Stop", CStr(dtParameters.Rows(0)("ParameterName")))
            Assert.Equal(3.0F, CSng(dtParameters.Rows(0)("DefaultValue")))
        End Using
    End Sub

    <Fact>
    Public Sub APairTradesItsSecondLegAgainstItsFirst()
        Dim oBars As Host.CBarsDP = HostEngine.Bars()
        If OSUtility.modUtilityMain.goVote Is Nothing Then OSUtility.modUtilityMain.goVote = New CStrategyManager()
        ' The first leg: the ten bars of HostEngine (closes 10 11 12 13 12 11 10 9 10 11); the second closes at 30 less, so it falls
        ' where the first rises. The pair chart is the engine's data provider with the two legs, at a fixed weight of 1.
        Dim sLeg2 As String = Path.Combine(HostEngine.Root, "Leg2.csv")
        Dim asLeg2 As New List(Of String) From {"Date,Open,High,Low,Close,Volume"}
        For nRec As Integer = 0 To oBars.NumRec - 1
            asLeg2.Add(String.Format("{0:yyyy-MM-dd},{1},{1},{1},{1},100", oBars.Date(nRec), 30 - oBars.Close(nRec)))
        Next
        File.WriteAllLines(sLeg2, asLeg2)
        oBars.ProfitData = New OSUtility.CProfitData()
        Dim oDP As CDP = BlockFormsTests.EngineDP(oBars)
        oDP.IsPairTrader = True
        oDP.RightEdgePairWeight2 = 1
        ' The block reads the legs through IOTDP, whose profit data is the one set through it.
        oDP.PairDP1 = BlockFormsTests.EngineDP(oBars)
        oDP.PairDP1.ProfitData = New OSUtility.CProfitData() With {.PriceFactor = 1}
        oDP.PairDP2 = BlockFormsTests.EngineDP(Host.CBarsDP.FromCsv(sLeg2))
        oDP.PairDP2.ProfitData = New OSUtility.CProfitData() With {.PriceFactor = 1}

        ' The orders block at market on close, its stops off: long on rec 2, held to the last bar.
        Dim sStrategy As String = Path.Combine(HostEngine.Root, "PairOrders.ots")
        File.Delete(sStrategy)
        Using oIni As New OSUtility.CIni(sStrategy, "P1")
            oIni.SaveData("Execution", "ExitExecution", CInt(CBlockStops.enumExitExecution.enuMarketOnClose))
        End Using
        Dim oBlock As CStrategyBlockBase = VotingTests.CreateBlock("CBlockStops")
        oBlock.UniqueID = "P1"
        oBlock.LoadSettings(sStrategy, "", "", "")
        oBlock.SetParameters(New SortedList From {{"Eights Stop", New SortedList From {{"Enabled", False}}}, {"Fixed Loss Stop", New SortedList From {{"Enabled", False}}}}, False)
        Dim oVote As New CVotingSignals("Vote", True, False, False, 0)
        Dim anLong(9), anShort(9) As Short
        oVote.SetVoteLineRange(enuPeriodicity.enuPeriodDaily, 1, 0, 10, {0, 0, 1, 0, 0, 0, 0, 0, 0, 0}, Nothing, anLong, anShort)
        Dim oSignals As New CVotingSignals("P1", oBlock.HasVote, oBlock.HasTracks, oBlock.HasFilters, 1)
        oVote.CopyTo(oSignals, True, True, True)
        oSignals.ChildSignals(0) = oVote
        Dim tSettings As TypeAnalyzeSettings
        oBlock.Analyze(oDP, enuPeriodicity.enuPeriodDaily, 1, 0, oDP.NumRec, False, tSettings, Nothing, Nothing, oSignals, Nothing, Nothing)

        ' The long pair buys the first leg at 12 and sells the second at 18, both closed on the last bar (11 and 19): 1 lost on
        ' each leg, 2 of the 30 put in.
        Dim aoOrders() As COrderStrategy = Nothing
        Assert.True(oSignals.GetOrders(enuPeriodicity.enuPeriodDaily, 1, aoOrders) > 0)
        With aoOrders(0)
            Assert.True(.bLong)
            Assert.Equal({1.0F, -1.0F, -1.0F, 1.0F}, .aoOrderTradePlan.Select(Function(p) p.fQuantity).ToArray())
            Assert.Equal({12.0F, 18.0F, 11.0F, 19.0F}, .aoOrderTradePlan.Select(Function(p) p.fPrice).ToArray())
            Assert.Equal(-6.67F, .fProfitPctGross)
        End With
    End Sub

    <Fact>
    Public Sub AStopsUnitSetByParameterIsSavedWithIt()
        HostEngine.Bars()
        If OSUtility.modUtilityMain.goVote Is Nothing Then OSUtility.modUtilityMain.goVote = New CStrategyManager()
        Dim sStrategy As String = Path.Combine(HostEngine.Root, "StopUnit.ots")
        File.Delete(sStrategy)
        Dim oBlock As CStrategyBlockBase = VotingTests.CreateBlock("CBlockStops")
        oBlock.UniqueID = "O1"
        Call New OSUtility.CIni(sStrategy, "O1").Dispose()
        oBlock.LoadSettings(sStrategy, "", "", "")

        ' Fixed Loss Stop enabled in percent of the price, as a parameter list sets it: saved, its unit stays percent (not ATR).
        oBlock.SetParameters(New SortedList From {{"Fixed Loss Stop", New SortedList From {{"Enabled", True}, {"Unit", CInt(enuPriceUnit.enuPriceUnitPercent)}}}}, False)
        oBlock.SaveSettings(sStrategy, False)
        Using oConn As New OSUtility.CADOConnection(OSUtility.CADOConnection.FormatDSNJET(sStrategy))
            oConn.Open()
            Dim dtStops As DataTable = oConn.GetDataTable("SELECT [Unit] FROM [O1_Stops] WHERE [Stop] = 'Fixed Loss Stop'", "O1_Stops")
            Assert.Equal(CInt(enuPriceUnit.enuPriceUnitPercent), CInt(dtStops.Rows(0)("Unit")))
        End Using
    End Sub

End Class
