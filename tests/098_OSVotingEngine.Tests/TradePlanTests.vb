''' <summary>
''' The blocks that take the vote on, each run as a strategy step through the host (stubs/Host run) on bars of their own:
''' the trade-plan blocks with the host's trade-plan manager, and the blocks that need a second input (a branch of the
''' flowchart, "ID.Inputs=").
''' </summary>
Public Class TradePlanTests

    ''' <summary>
    ''' Twelve daily bars, open = high = low = close. MV2C at periods 1 and 3 (the close crossing its 3-bar average) goes
    ''' short on 2024-01-05 (12 under 12.33), long on 2024-01-11 (11 over 10.67) and exits on 2024-01-16.
    ''' </summary>
    Private Shared ReadOnly BARS() As String = {"Date,Open,High,Low,Close,Volume",
        "2024-01-01,10,10,10,10,100", "2024-01-02,11,11,11,11,100", "2024-01-03,12,12,12,12,100", "2024-01-04,13,13,13,13,100",
        "2024-01-05,12,12,12,12,100", "2024-01-08,12,12,12,12,100", "2024-01-09,11,11,11,11,100", "2024-01-10,10,10,10,10,100",
        "2024-01-11,11,11,11,11,100", "2024-01-12,11,11,11,11,100", "2024-01-15,12,12,12,12,100", "2024-01-16,13,13,13,13,100"}

    Private Const MV2C_VOTED As String = "  voted: 3 signals\r?\n    2024-01-05  rec    4  enuSignalsShort \(2\)\r?\n" &
                                         "    2024-01-11  rec    8  enuSignalsLong \(1\)\r?\n    2024-01-16  rec   11  enuSignalsExit \(4\)"

    ''' <summary>
    ''' Runs the blocks on BARS in a folder of its own (its strategy file kept between runs), MV2C enabled at periods 1, 3;
    ''' with bOptions, the option data of every day: volatility 30%, interest 2%.
    ''' </summary>
    Private Shared Function RunStrategy(ByVal sFolder As String, ByVal bOptions As Boolean, ByVal sBlocks As String, ByVal ParamArray asParams() As String) As String
        HostEngine.Bars()
        Dim sDir As String = Path.Combine(HostEngine.Root, sFolder)
        ' The plug-ins beside the bars, as the other tests have them: the first run starts the engine with them.
        Directory.CreateDirectory(Path.Combine(sDir, "Plugins"))
        File.Copy(GetType(OSTurtle.CTurtleDualSMA).Assembly.Location, Path.Combine(sDir, "Plugins", "OSTurtle.nsl.dll"), True)
        File.WriteAllLines(Path.Combine(sDir, "bars.csv"), BARS)
        If bOptions Then
            File.WriteAllLines(Path.Combine(sDir, "bars.options.csv"), {"Date,CallVolume,PutVolume,CallOI,PutOI,CallIV,PutIV,Rate"}.Concat(
                               BARS.Skip(1).Select(Function(s) s.Split(","c)(0) & ",100,100,1000,1000,0.3,0.3,0.02")))
        End If
        Dim asArgs As New List(Of String) From {"run", GetType(CVotingEngineLib).Assembly.Location, sBlocks, Path.Combine(sDir, "bars.csv"),
                                                "MV2C.Enabled=True", "MV2C.Periods 1.DefaultValue=1", "MV2C.Periods 2.DefaultValue=3"}
        asArgs.AddRange(asParams)
        Dim oOut As New StringWriter()
        Dim oOld As TextWriter = Console.Out
        Console.SetOut(oOut)
        Try
            Assert.Equal(0, Host.Program.Main(asArgs.ToArray()))
        Finally
            Console.SetOut(oOld)
        End Try
        Return oOut.ToString()
    End Function

    <Fact>
    Public Sub TradePlansTradeTheHostTemplatesOptionPlansOnTheVote()
        ' The host's default template at levels 0.5: the short signal buys the 12 put (expiring 2024-02-16) at the next open
        ' (stock 12), and the fall to 11 lifts it over its limit 0.9591 (opening at 1.093, where it fills); the long buys
        ' the 11 call on 2024-01-12 and the rise to 12 sells it at its open over the limit, 1.1062.
        Dim sOut As String = RunStrategy("TradePlans", True, "CBlockSystemTesting+CBlockVoting+CBlockTradePlans",
                                         "Both.Step 2.Condition 1.Order 1.LimitLevel=0.5", "Both.Step 2.Condition 2.Order 1.StopLevel=0.5")
        Assert.Matches("block B3 CBlockTradePlans ""TradePlans"" \(Based on: Default\):\r?\n  voted: 7 signals\r?\n(.*\r?\n){7}" &
                       "  trades: 2\r?\n" &
                       "    Short  entry 2024-01-08  rec    5  0\.4591  exit 2024-01-09  rec    6  -1\.093\r?\n" &
                       "    Long   entry 2024-01-12  rec    9  0\.4207  exit 2024-01-15  rec   10  -1\.1062\r?\n" &
                       "  orders: 4\r?\n" &
                       "    trade 1  step 1  2024-01-08    1  0\.4591  Market on Open order\r?\n" &
                       "    trade 1  step 2  2024-01-09   -1  1\.093  Limit order\r?\n" &
                       "    trade 2  step 1  2024-01-12    1  0\.4207  Market on Open order\r?\n" &
                       "    trade 2  step 2  2024-01-15   -1  1\.1062  Limit order", sOut)
    End Sub

    <Fact>
    Public Sub TradePlansKeepTheirTemplateInTheStrategy()
        ' The levels set are saved with the template in the strategy file: a second run without them trades the same.
        Dim sFirst As String = RunStrategy("TradePlansKept", True, "CBlockSystemTesting+CBlockVoting+CBlockTradePlans",
                                           "Both.Step 2.Condition 1.Order 1.LimitLevel=0.5", "Both.Step 2.Condition 2.Order 1.StopLevel=0.5")
        Dim sSecond As String = RunStrategy("TradePlansKept", True, "CBlockSystemTesting+CBlockVoting+CBlockTradePlans")
        Assert.Contains("  trades: 2", sSecond)
        Assert.Equal(sFirst.Substring(sFirst.IndexOf("  trades:")), sSecond.Substring(sSecond.IndexOf("  trades:")))
        ' At the template's own levels (2 points) neither option reaches its limit or its stop: both are valued at the end.
        Assert.Matches("    Short  entry 2024-01-08  rec    5  0\.4591  exit 2024-01-16  rec   11 ",
                       RunStrategy("TradePlansWide", True, "CBlockSystemTesting+CBlockVoting+CBlockTradePlans"))
    End Sub

    <Fact>
    Public Sub TradePlansTradeNothingWithoutOptionData()
        ' An option template on bars whose symbol has no option data: the block leaves an empty vote.
        Assert.Matches("block B3 CBlockTradePlans ""TradePlans"" \(Based on: Default\):\r?\n  voted: 0 signals\r?\n?$",
                       RunStrategy("TradePlansNoOptions", False, "CBlockSystemTesting+CBlockVoting+CBlockTradePlans"))
    End Sub

    <Fact>
    Public Sub FulcrumTakesTheHostTemplateAndStopsAtItsLicenceCheck()
        ' It loads the template and a fulcrum from the host's managers; no fulcrum licence: its vote is empty.
        Assert.Matches("block B3 CBlockFulcrum ""Fulcrum"" \(Based on: Default\):\r?\n  voted: 0 signals\r?\n?$",
                       RunStrategy("Fulcrum", True, "CBlockSystemTesting+CBlockVoting+CBlockFulcrum"))
    End Sub

    <Fact>
    Public Sub ConfirmationConfirmsTheVoteWithItsSecondInput()
        ' Confirmed by the systems' track: the entries stay, the exit (no side to confirm) goes.
        Assert.Matches("block B3 CBlockConfirmation ""SimpleConfirmation"" \(Confirms signals\):\r?\n  voted: 2 signals\r?\n" &
                       "    2024-01-05  rec    4  enuSignalsShort \(2\)\r?\n    2024-01-11  rec    8  enuSignalsLong \(1\)\r?\n?$",
                       RunStrategy("Confirmation", False, "CBlockSystemTesting+CBlockVoting+CBlockConfirmation", "B3.Inputs=B2,B1"))
        ' With the vote alone nothing confirms it.
        Assert.Matches("block B3 CBlockConfirmation ""SimpleConfirmation"" \(Confirms signals\):\r?\n  voted: 0 signals\r?\n?$",
                       RunStrategy("ConfirmationAlone", False, "CBlockSystemTesting+CBlockVoting+CBlockConfirmation"))
    End Sub

    <Fact>
    Public Sub AdvisorFilteringRatesTheVoteByTheSystemsBesideIt()
        ' MV2C's two winning trades rate it 0.6345 (two trades of a high APR), a score of 59 for the signals it agrees with.
        Assert.Matches("block B3 CBlockAdvisorFiltering .*\r?\n" & MV2C_VOTED,
                       RunStrategy("AdvisorKeeps", False, "CBlockSystemTesting+CBlockVoting+CBlockAdvisorFiltering", "B3.Inputs=B2,B1", "MinAdvisor=59"))
        Assert.Matches("block B3 CBlockAdvisorFiltering .*\r?\n  voted: 1 signals\r?\n    2024-01-16  rec   11  enuSignalsExit \(4\)\r?\n?$",
                       RunStrategy("AdvisorFilters", False, "CBlockSystemTesting+CBlockVoting+CBlockAdvisorFiltering", "B3.Inputs=B2,B1", "MinAdvisor=60"))
        ' The vote alone has passed no ranking: there is no advisor to rate it by, and it passes as it is.
        Assert.Matches("block B3 CBlockAdvisorFiltering .*\r?\n" & MV2C_VOTED,
                       RunStrategy("AdvisorAlone", False, "CBlockSystemTesting+CBlockVoting+CBlockAdvisorFiltering", "MinAdvisor=60"))
    End Sub

End Class
