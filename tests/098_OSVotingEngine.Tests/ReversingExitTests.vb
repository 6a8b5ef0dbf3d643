''' <summary>
''' The exits of the orders block of a strategy run by the host (stubs/Host run): the stops library's Reversing Signals Exit
''' as its only stop, saved as the settings dialog saves it into the strategy, closes each trade on the opposite voted
''' signal; with market-reversal exits the block installs the library's Next Pivot Point exit.
''' </summary>
Public Class ReversingExitTests

    ''' <summary>
    ''' A folder of the test root with the plug-ins the host's engine starts with (those HostRunTests runs with: the host
    ''' starts its engine once, with the plug-ins beside the first bars it runs) and daily bars of these closes, each bar
    ''' opening 0.5 below its close; returns its new strategy, bars.ots, with the orders block's exit execution.
    ''' </summary>
    Private Shared Function LayOut(ByVal sName As String, ByVal anCloses As IEnumerable(Of Integer), ByVal nExitExecution As CBlockStops.enumExitExecution) As String
        HostEngine.Bars()
        If OSUtility.modUtilityMain.goVote Is Nothing Then OSUtility.modUtilityMain.goVote = New CStrategyManager()
        Dim sFolder As String = Path.Combine(HostEngine.Root, sName)
        Directory.CreateDirectory(Path.Combine(sFolder, "Plugins"))
        File.Copy(GetType(OSTurtle.CTurtleDualSMA).Assembly.Location, Path.Combine(sFolder, "Plugins", "OSTurtle.nsl.dll"), True)
        Dim asBars As New List(Of String) From {"Date,Open,High,Low,Close,Volume"}
        Dim dDate As Date = #1/1/2024#
        For Each nClose As Integer In anCloses
            If dDate.DayOfWeek = DayOfWeek.Saturday Then dDate = dDate.AddDays(2)
            asBars.Add(String.Format("{0:yyyy-MM-dd},{1}.5,{2},{3},{4},100", dDate, nClose - 1, nClose + 1, nClose - 1, nClose))
            dDate = dDate.AddDays(1)
        Next
        File.WriteAllLines(Path.Combine(sFolder, "bars.csv"), asBars)
        Dim sStrategy As String = Path.Combine(sFolder, "bars.ots")
        File.Delete(sStrategy)
        Using oIni As New OSUtility.CIni(sStrategy, "B3")
            oIni.SaveData("Execution", "ExitExecution", CInt(nExitExecution))
        End Using
        Return sStrategy
    End Function

    ''' <summary>Systems, voting and orders run by the host on the bars beside the strategy, MV2C at periods 1 and 3 (the close against its 3-bar EMA).</summary>
    Private Shared Function Run(ByVal sStrategy As String) As String
        Dim oOut As New StringWriter()
        Dim oOld As TextWriter = Console.Out
        Console.SetOut(oOut)
        Try
            Assert.Equal(0, Host.Program.Main({"run", GetType(CVotingEngineLib).Assembly.Location, "CBlockSystemTesting+CBlockVoting+CBlockStops",
                                               Path.ChangeExtension(sStrategy, ".csv"), "MV2C.Enabled=True", "MV2C.Periods 1.DefaultValue=1", "MV2C.Periods 2.DefaultValue=3"}))
        Finally
            Console.SetOut(oOld)
        End Try
        Return oOut.ToString()
    End Function

    <Fact>
    Public Sub ReversingSignalsExitClosesEachTradeOnTheOppositeSignal()
        Dim sStrategy As String = LayOut("Reversing", {10, 11, 12, 13, 12, 11, 10, 9, 10, 11, 12, 13, 12, 11}, CBlockStops.enumExitExecution.enuMarketOnClose)
        Dim oBlock As CStrategyBlockBase = VotingTests.CreateBlock("CBlockStops")
        oBlock.UniqueID = "B3"
        oBlock.LoadSettings(sStrategy, "", "", "")
        oBlock.SetParameters(New SortedList From {{"Eights Stop", New SortedList From {{"Enabled", False}}}, {"Fixed Loss Stop", New SortedList From {{"Enabled", False}}},
                                                  {"Reversing Signals Exit", New SortedList From {{"Enabled", True}}}}, False)
        oBlock.SaveSettings(sStrategy, False)

        ' Short on rec 4, long on rec 8, short on rec 12: the short of 12 covered at 10 on the long signal, the long of 10
        ' sold at 12 on the next short; the last short is still open on the last bar.
        Assert.Matches("block B3 CBlockStops ""Orders"" \(Market on Close; Reversing Signals Exit\):\r?\n(.*\r?\n)*  trades: 3\r?\n" &
                       "    Short  entry 2024-01-08  rec    5  12  exit 2024-01-11  rec    8  10\r?\n" &
                       "    Long   entry 2024-01-12  rec    9  10  exit 2024-01-17  rec   12  12\r?\n" &
                       "    Short  entry 2024-01-18  rec   13  12  exit 2024-01-18  rec   13  11\r?\n(.*\r?\n)*" &
                       "    trade 1  step 2  2024-01-11    1  10  Reversing Signal\r?\n(.*\r?\n)*" &
                       "    trade 2  step 2  2024-01-17   -1  12  Reversing Signal\r?\n", Run(sStrategy))
    End Sub

    <Fact>
    Public Sub MarketReversalExitsAtTheNextPivotPoint()
        ' A zigzag of closes from 10 to 20 and back, ten bars a leg: MV2C turns on the bar after each pivot.
        Dim sStrategy As String = LayOut("Pivot", Enumerable.Range(0, 60).Select(Function(n) 10 + If(n Mod 20 < 10, n Mod 20, 20 - n Mod 20)), CBlockStops.enumExitExecution.enuMarketReversal)
        ' The short of 19 (rec 11) covered at the low of 10 (rec 20), the long of 11 sold at the high of 20 (rec 30), the
        ' next short covered at 10 (rec 40).
        Assert.Matches("    trade 1  step 2  2024-01-29    1  10  Next Pivot Point\r?\n(.*\r?\n)*" &
                       "    trade 2  step 2  2024-02-12   -1  20  Next Pivot Point\r?\n(.*\r?\n)*" &
                       "    trade 3  step 2  2024-02-26    1  10  Next Pivot Point\r?\n", Run(sStrategy))
    End Sub

End Class
