''' <summary>
''' The strategy blocks that follow the systems, each run as a strategy step through the host (stubs/Host run) on
''' HostEngine's ten bars. MV2C at periods 1 and 3 goes short on 2024-01-05 (12), long on 2024-01-11 (10) and exits on
''' 2024-01-12 (11): two winning trades (see HostRunTests).
''' </summary>
Public Class BlockStepTests

    Private Const MV2C_VOTED As String = "  voted: 3 signals\r?\n    2024-01-05  rec    4  enuSignalsShort \(2\)\r?\n" &
                                         "    2024-01-11  rec    8  enuSignalsLong \(1\)\r?\n    2024-01-12  rec    9  enuSignalsExit \(4\)"

    ''' <summary>
    ''' Runs the blocks on a copy of the bars in a folder of its own, named after it (a new strategy file, whose scripts the
    ''' host's IDE keeps under its name), MV2C enabled at periods 1, 3.
    ''' </summary>
    Private Shared Function RunStrategy(ByVal sFolder As String, ByVal sBlocks As String, ByVal ParamArray asParams() As String) As String
        HostEngine.Bars()
        Dim sDir As String = Path.Combine(HostEngine.Root, sFolder)
        ' The plug-ins beside the bars, as HostRunTests has them: the first run starts the engine with them.
        Directory.CreateDirectory(Path.Combine(sDir, "Plugins"))
        File.Copy(GetType(OSTurtle.CTurtleDualSMA).Assembly.Location, Path.Combine(sDir, "Plugins", "OSTurtle.nsl.dll"), True)
        File.Copy(Path.Combine(HostEngine.Root, "bars.csv"), Path.Combine(sDir, sFolder & ".csv"), True)
        Dim asArgs As New List(Of String) From {"run", GetType(CVotingEngineLib).Assembly.Location, sBlocks, Path.Combine(sDir, sFolder & ".csv"),
                                                "MV2C.Enabled=True", "MV2C.Periods 1.DefaultValue=1", "MV2C.Periods 2.DefaultValue=3"}
        asArgs.AddRange(asParams)
        Dim oOut As New StringWriter()
        Dim oOld As TextWriter = Console.Out
        Dim oOldErr As TextWriter = Console.Error
        Console.SetOut(oOut)
        Console.SetError(oOut)
        Try
            Assert.Equal(0, Host.Program.Main(asArgs.ToArray()))
        Finally
            Console.SetOut(oOld)
            Console.SetError(oOldErr)
        End Try
        Return oOut.ToString()
    End Function

    <Fact>
    Public Sub PerformanceKeepsTheSystemsItsBackTestRates()
        ' Both trades win (hit rate 100 > 70) and there are two (not fewer than 2): MV2C stays for the vote.
        Assert.Matches("block B2 CBlockSystemRanking ""Performance"" \(Rank by APR; HR > 70, Sig > 2\):\r?\nblock B3 CBlockVoting.*\r?\n" & MV2C_VOTED,
                       RunStrategy("Performance", "CBlockSystemTesting+CBlockSystemRanking+CBlockVoting"))
        ' Three trades asked for: MV2C is dropped and nothing is left to vote.
        Assert.Matches("block B2 CBlockSystemRanking ""Performance"" \(Rank by APR; HR > 70, Sig > 3\):\r?\nblock B3 CBlockVoting.*\r?\n  voted: 0 signals",
                       RunStrategy("Performance3", "CBlockSystemTesting+CBlockSystemRanking+CBlockVoting", "MinSignals=3"))
    End Sub

    <Fact>
    Public Sub FilterLoadsANewStrategyAndPassesTheVoteWithoutFilters()
        ' Its new tables pass its schema check (the conditions' MEMO column included); with no filter every vote passes.
        Assert.Matches("block B3 CBlockFilter ""Filter"" \(0 Filters\):\r?\n" & MV2C_VOTED,
                       RunStrategy("Filter", "CBlockSystemTesting+CBlockVoting+CBlockFilter"))
    End Sub

    ''' <summary>
    ''' Runs the Filter block after the vote once, which makes its tables, and adds a filter to them with a condition for
    ''' each side (long, short): scripts the host's IDE compiles as the strategy loads.
    ''' </summary>
    Private Shared Sub AddFilter(ByVal sFolder As String, ByVal ParamArray asConditions() As String)
        RunStrategy(sFolder, "CBlockSystemTesting+CBlockVoting+CBlockFilter")
        Using oConn As New OSUtility.CADOConnection(OSUtility.CADOConnection.FormatDSNJET(Path.Combine(HostEngine.Root, sFolder, sFolder & ".ots")))
            oConn.Open()
            For Each aoRow As Object() In {New Object() {"B3_Filters06", "Up", True, False}}.Concat(asConditions.Select(Function(s, i) New Object() {"B3_Conditions06", "Up", i = 0, s}))
                Dim sSQL As String = "SELECT * FROM [" & CStr(aoRow(0)) & "]"
                Dim dtRows As DataTable = oConn.GetDataTable(sSQL, CStr(aoRow(0)))
                dtRows.Rows.Add(aoRow.Skip(1).ToArray())
                oConn.Update(dtRows, sSQL)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub FilterPassesTheVoteWhereItsConditionsHold()
        ' A long where the close is over 10, a short where it is over 11: the long of 2024-01-11 (close 10) goes, the short
        ' of 2024-01-05 (12) and the exit stay.
        AddFilter("FilterConditions", "C > 10", "C > 11")
        Assert.Matches("block B3 CBlockFilter ""Filter"" \(Up\):\r?\n  voted: 2 signals\r?\n    2024-01-05  rec    4  enuSignalsShort \(2\)\r?\n" &
                       "    2024-01-12  rec    9  enuSignalsExit \(4\)\r?\n?$", RunStrategy("FilterConditions", "CBlockSystemTesting+CBlockVoting+CBlockFilter"))
    End Sub

    <Fact>
    Public Sub AFilterConditionThatDoesNotCompileStopsTheRun()
        AddFilter("FilterError", "C > ) 10")
        ' The compiler's errors are the user's: the host says what they are and ends with exit code 2.
        Dim oErr As New StringWriter()
        Dim oOld As TextWriter = Console.Out
        Dim oOldErr As TextWriter = Console.Error
        Console.SetOut(TextWriter.Null)
        Console.SetError(oErr)
        Try
            Assert.Equal(2, Host.Program.Main({"run", GetType(CVotingEngineLib).Assembly.Location, "CBlockSystemTesting+CBlockVoting+CBlockFilter", Path.Combine(HostEngine.Root, "FilterError", "FilterError.csv")}))
        Finally
            Console.SetOut(oOld)
            Console.SetError(oOldErr)
        End Try
        Assert.StartsWith("error: compile errors in strategy FilterError: FileName: __FilterError__B3__Up_Long.txt; Line: ", oErr.ToString())
    End Sub

    <Fact>
    Public Sub ClassicVotingVotesTheSystemsSignals()
        Assert.Matches("block B2 CBlockClassicOTVoting ""Vote"" \(Any; Ignore Conflict\):\r?\n" & MV2C_VOTED,
                       RunStrategy("ClassicVoting", "CBlockSystemTesting+CBlockClassicOTVoting"))
    End Sub

    <Fact>
    Public Sub ClassicConfirmationConfirmsEntriesWithItsOwnSystems()
        ' Its own MV2C (the parameters set it too) goes short and long on the vote's bars, which confirms both entries;
        ' an exit has no side to confirm, so the vote ends with the long.
        Assert.Matches("block B3 CBlockClassicConfirmation ""Confirm"" \(MV2C\):\r?\n  track MV2C-D: 3 signals, parameters 1, 3\r?\n.*\r?\n.*\r?\n.*\r?\n" &
                       "  voted: 2 signals\r?\n    2024-01-05  rec    4  enuSignalsShort \(2\)\r?\n    2024-01-11  rec    8  enuSignalsLong \(1\)\r?\n?$",
                       RunStrategy("ClassicConfirmation", "CBlockSystemTesting+CBlockVoting+CBlockClassicConfirmation"))
    End Sub

    <Fact>
    Public Sub NSPBlocksStopAtTheirLicenceCheck()
        ' No NSP licence: each block leaves the vote it was given untouched.
        Dim sOut As String = RunStrategy("NSP", "CBlockSystemTesting+CBlockVoting+CBlockNSP+CBlockNSP41+CBlockNSP33")
        Assert.Matches("block B3 CBlockNSP ""NSP"" \(NSP-31\):\r?\n" & MV2C_VOTED & "\r?\n" &
                       "block B4 CBlockNSP41 ""NSP-41"" \(NSP-41\):\r?\n" & MV2C_VOTED & "\r?\n" &
                       "block B5 CBlockNSP33 ""NSP-33"" \(NSP-33\):\r?\n" & MV2C_VOTED, sOut)
    End Sub

End Class
