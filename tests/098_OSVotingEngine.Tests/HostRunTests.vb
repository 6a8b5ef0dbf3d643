''' <summary>
''' A strategy of two blocks run by the host (stubs/Host run) through the engine: a systems block, whose systems the engine
''' loads (its own default systems from Dlls\WelmeLor.dll, the Turtle plug-in from the Plugins folder beside the bars) and
''' keeps in the strategy file beside the bars, then a voting block that votes their signals.
''' </summary>
Public Class HostRunTests

    Private Shared Function HostMain(ByVal nExpected As Integer, ByVal ParamArray asArgs() As String) As String
        Dim oOut As New StringWriter()
        Dim oOld As TextWriter = Console.Out
        Dim oOldErr As TextWriter = Console.Error
        Console.SetOut(oOut)
        Console.SetError(oOut)
        Dim nResult As Integer
        Try
            nResult = Host.Program.Main(asArgs)
        Finally
            Console.SetOut(oOld)
            Console.SetError(oOldErr)
        End Try
        Assert.True(nExpected = nResult, "the host returned " & nResult & ": " & oOut.ToString())
        Return oOut.ToString()
    End Function

    <Fact>
    Public Sub SystemsThenVotingRunAsAStrategyThroughTheHost()
        HostEngine.Bars()
        Dim sFolder As String = Path.Combine(HostEngine.Root, "Strategy")
        Directory.CreateDirectory(Path.Combine(sFolder, "Plugins"))
        File.Copy(Path.Combine(HostEngine.Root, "bars.csv"), Path.Combine(sFolder, "bars.csv"), True)
        File.Copy(GetType(OSTurtle.CTurtleDualSMA).Assembly.Location, Path.Combine(sFolder, "Plugins", "OSTurtle.nsl.dll"), True)

        ' MV2C at periods 1 and 3: the close against its 3-bar EMA. The Turtle plug-in's TT-2SMA is enabled too.
        Dim sOut As String = HostMain(0, "run", GetType(CVotingEngineLib).Assembly.Location, "CBlockSystemTesting+CBlockVoting", Path.Combine(sFolder, "bars.csv"),
                                      "MV2C.Enabled=True", "MV2C.Periods 1.DefaultValue=1", "MV2C.Periods 2.DefaultValue=3", "TT-2SMA.Enabled=True")

        ' Only MV2C runs: TT-2SMA needs its library's licence, which nothing here grants. The close falls below its EMA on
        ' 2024-01-05 (12 < 12.0625) and climbs back above it on 2024-01-11 (10 > 9.9414); the block's stops close the long
        ' still open on the last bar. The vote of the one system follows it.
        Assert.Matches("block B1 CBlockSystemTesting ""Systems"".*\r?\n  track MV2C-D: 3 signals, parameters 1, 3\r?\n" &
                       "    2024-01-05  rec    4  enuSignalsShort .*\r?\n    2024-01-11  rec    8  enuSignalsLong .*\r?\n    2024-01-12  rec    9  enuSignalsExit .*\r?\n" &
                       "block B2 CBlockVoting ""Voting"".*\r?\n  voted: 3 signals\r?\n" &
                       "    2024-01-05  rec    4  enuSignalsShort \(2\)\r?\n    2024-01-11  rec    8  enuSignalsLong \(1\)\r?\n    2024-01-12  rec    9  enuSignalsExit \(4\)", sOut)
        Assert.DoesNotContain("TT-2SMA", sOut)
    End Sub

End Class
