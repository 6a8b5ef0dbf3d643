''' <summary>
''' The Systems block optimising a system's parameters on the bars before it votes (the system's Optimize flag and its
''' parameter's range), run by the host (stubs/Host run) through the engine, which hands each block its results in the
''' strategy's results store. MV2C's first period is tried at 4, 8 and 12 (its second stays at 30) and the value whose
''' trades hit best is kept (the block's default measure, the hit rate).
''' </summary>
Public Class SystemsOptimizeTests

    ''' <summary>
    ''' 150 weekday bars from 2024-01-01: a slow wave (10 points, 60 bars) with a fast one on it (6 points, 9 bars); each
    ''' bar opens at the close before it.
    ''' </summary>
    Private Shared Function WriteBars(ByVal sFolder As String) As String
        Dim asLines As New List(Of String) From {"Date,Open,High,Low,Close,Volume"}
        Dim dDate As New Date(2024, 1, 1)
        Dim fOpen As Double = 100
        Dim nBar As Integer = 0
        Do While nBar < 150
            If dDate.DayOfWeek <> DayOfWeek.Saturday AndAlso dDate.DayOfWeek <> DayOfWeek.Sunday Then
                Dim fClose As Double = Math.Round(100 + 10 * Math.Sin(2 * Math.PI * nBar / 60) + 6 * Math.Sin(2 * Math.PI * nBar / 9), 2)
                asLines.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1:0.00},{2:0.00},{3:0.00},{4:0.00},1000",
                                          dDate, fOpen, Math.Max(fOpen, fClose) + 0.5, Math.Min(fOpen, fClose) - 0.5, fClose))
                fOpen = fClose
                nBar += 1
            End If
            dDate = dDate.AddDays(1)
        Loop
        ' The plug-ins beside the bars, as the other tests have them: the first run starts the engine with them.
        Directory.CreateDirectory(Path.Combine(sFolder, "Plugins"))
        File.Copy(GetType(OSTurtle.CTurtleDualSMA).Assembly.Location, Path.Combine(sFolder, "Plugins", "OSTurtle.nsl.dll"), True)
        Dim sBars As String = Path.Combine(sFolder, "bars.csv")
        File.WriteAllLines(sBars, asLines)
        Return sBars
    End Function

    Private Shared Function HostRun(ByVal sBars As String, ByVal ParamArray asParams() As String) As String
        Dim oOut As New StringWriter()
        Dim oOld As TextWriter = Console.Out
        Dim oOldErr As TextWriter = Console.Error
        Console.SetOut(oOut)
        Console.SetError(oOut)
        Try
            Assert.Equal(0, Host.Program.Main({"run", GetType(CVotingEngineLib).Assembly.Location, "CBlockSystemTesting+CBlockVoting", sBars}.Concat(asParams).ToArray()))
        Finally
            Console.SetOut(oOld)
            Console.SetError(oOldErr)
        End Try
        Return oOut.ToString()
    End Function

    Private Shared ReadOnly masOptimize() As String = {"MV2C.Enabled=True", "MV2C.Optimize=True", "MV2C.Periods 1.Optimize=True",
                                                       "MV2C.Periods 1.MinValue=4", "MV2C.Periods 1.MaxValue=12", "MV2C.Periods 1.Increment=4"}

    <Fact>
    Public Sub SystemsBlockOptimisesMV2COnTheBarsAndVotesWithTheBestPeriod()
        HostEngine.Bars()
        Dim sOut As String = HostRun(WriteBars(Path.Combine(HostEngine.Root, "SystemsOptimize")), masOptimize)

        ' Its trades (10 bars each, the block's stops) at period 4: L 56, S 87, L 118 gain, S 143 and L 145 lose (3 of 5);
        ' at 12 a long on bar 58 and a short on bar 61 lose; at 8 the three trades of bars 57, 88 and 119 all gain, so 8
        ' is kept (in place of the default 10), and the block votes with it.
        Assert.Matches("block B1 CBlockSystemTesting ""Systems"" \(MV2C\):\r?\n  track MV2C-D: 7 signals, parameters 8, 30\r?\n" &
                       "    2024-03-20  rec   57  enuSignalsLong .*\r?\n    2024-04-03  rec   67  .*\r?\n" &
                       "    2024-05-02  rec   88  enuSignalsShort .*\r?\n    2024-05-16  rec   98  .*\r?\n" &
                       "    2024-06-14  rec  119  enuSignalsLong .*\r?\n    2024-06-28  rec  129  .*\r?\n" &
                       "    2024-07-26  rec  149  enuSignalsShort .*\r?\n" &
                       "block B2 CBlockVoting ""Voting"".*\r?\n  voted: 4 signals\r?\n" &
                       "    2024-03-20  rec   57  enuSignalsLong \(1\)\r?\n    2024-05-02  rec   88  enuSignalsShort \(2\)\r?\n" &
                       "    2024-06-14  rec  119  enuSignalsLong \(1\)\r?\n    2024-07-26  rec  149  enuSignalsShort \(2\)", sOut)
    End Sub

    <Fact>
    Public Sub OptimisationRunsWithOptionDataBesideTheBars()
        HostEngine.Bars()
        ' The engine's copies of the data provider for each try take its option data along (and sort its chain, none here).
        Dim sBars As String = WriteBars(Path.Combine(HostEngine.Root, "SystemsOptimizeOptions"))
        File.WriteAllLines(Path.ChangeExtension(sBars, ".options.csv"), {"Date,CallVolume,PutVolume,CallOI,PutOI,CallIV,PutIV,Rate"}.Concat(
                           File.ReadAllLines(sBars).Skip(1).Select(Function(s) s.Split(","c)(0) & ",100,100,1000,1000,0.3,0.3,0.02")))
        Assert.Matches("track MV2C-D: 7 signals, parameters 8, 30\r?\n    2024-03-20  rec   57  enuSignalsLong ", HostRun(sBars, masOptimize))
    End Sub

    <Fact>
    Public Sub WithNoParameterToOptimiseTheSystemKeepsItsDefaults()
        HostEngine.Bars()
        ' The system's Optimize flag alone: none of its parameters is flagged, so the search tries only the defaults.
        Dim sOut As String = HostRun(WriteBars(Path.Combine(HostEngine.Root, "SystemsOptimizeNone")), "MV2C.Enabled=True", "MV2C.Optimize=True")
        Assert.Matches("track MV2C-D: \d+ signals, parameters 10, 30\r?\n", sOut)
    End Sub

    <Fact>
    Public Sub AFloatParameterIsOptimisedAndSetOnTheSystem()
        HostEngine.Bars()
        ' BOLT's ADX Level (a Float parameter) tried at 20 and 30: ADX never reaches its default level 30 on these bars, so
        ' only 20 makes trades, and the system is run with it.
        Dim sOut As String = HostRun(WriteBars(Path.Combine(HostEngine.Root, "SystemsOptimizeFloat")), "BOLT.Enabled=True", "BOLT.Optimize=True",
                                     "BOLT.ADX Level.Optimize=True", "BOLT.ADX Level.MinValue=20", "BOLT.ADX Level.MaxValue=30", "BOLT.ADX Level.Increment=10")
        Assert.Matches("track BOLT-D: 9 signals, parameters 14, 20, 20, 2\r?\n    2024-03-05  rec   46  enuSignalsShort .*\r?\n", sOut)
    End Sub

End Class
