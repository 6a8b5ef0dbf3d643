Imports System.Configuration
Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' The Fulgent AI block through the host (stubs/Host run) after a systems block, asking the signal service stand-in
''' (stubs/FulgentAI) on a free port of this machine, where the application setting "FulgentAI" points it.
''' </summary>
Public Class FulgentAITests

    <Fact>
    Public Sub FulgentAIVotesTheServiceSignalsOnTheBars()
        HostEngine.Bars()
        Dim sFolder As String = Path.Combine(HostEngine.Root, "Fulgent")
        Directory.CreateDirectory(Path.Combine(sFolder, "Plugins"))
        File.Copy(Path.Combine(HostEngine.Root, "bars.csv"), Path.Combine(sFolder, "bars.csv"), True)
        ' The host starts its engine once per process, with the plug-ins beside the first bars it runs: the other tests' too.
        File.Copy(GetType(OSTurtle.CTurtleDualSMA).Assembly.Location, Path.Combine(sFolder, "Plugins", "OSTurtle.nsl.dll"), True)
        Dim oPort As New TcpListener(IPAddress.Loopback, 0)
        oPort.Start()
        Dim nPort As Integer = CType(oPort.LocalEndpoint, IPEndPoint).Port
        oPort.Stop()
        Dim oServer As New FulgentAI.CFulgentServer(nPort)
        oServer.Start()
        ' The setting the block reads (ConfigurationManager.AppSettings), put into the settings this program has loaded
        ' (Mono keeps them in its configuration system's Configuration and reads no change of the file back).
        Dim oSystem As Object = GetType(ConfigurationManager).GetField("configSystem", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing)
        Dim oConfig As Configuration = CType(oSystem.GetType().GetProperty("Configuration", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(oSystem), Configuration)
        oConfig.AppSettings.Settings.Add("FulgentAI", oServer.Url)
        Assert.Equal(oServer.Url, ConfigurationManager.AppSettings("FulgentAI"))
        Dim oOut As New StringWriter()
        Dim oOld As TextWriter = Console.Out
        Console.SetOut(oOut)
        Try
            Assert.Equal(0, Host.Program.Main({"run", GetType(CVotingEngineLib).Assembly.Location, "CBlockSystemTesting+CBlockFulgentAI", Path.Combine(sFolder, "bars.csv")}))
        Finally
            Console.SetOut(oOld)
            oServer.Stop()
            oConfig.AppSettings.Settings.Remove("FulgentAI")
        End Try
        ' Profile SMA3 (the service's first): the close crosses under its 3-bar average on 2024-01-05 (12 < 12.33) and
        ' back over it on 2024-01-11 (10 > 9.67), which exits the short and goes long. The short's close two bars later
        ' is lower (10): a rating of 100, over the 65 the block asks by default.
        Assert.Matches("block B2 CBlockFulgentAI ""Fulgent AI"" \(SMA3\):\r?\n  voted: 3 signals\r?\n" &
                       "    2024-01-05  rec    4  enuSignalsShort \(2\)\r?\n    2024-01-11  rec    8  enuSignalsExit \(4\)\r?\n" &
                       "    2024-01-11  rec    8  enuSignalsLong \(1\)", oOut.ToString())
    End Sub

    <Fact>
    Public Sub WithNoServiceTheBlockSaysSoAndVotesNothing()
        HostEngine.Bars()
        Dim sFolder As String = Path.Combine(HostEngine.Root, "FulgentDown")
        Directory.CreateDirectory(Path.Combine(sFolder, "Plugins"))
        File.Copy(Path.Combine(HostEngine.Root, "bars.csv"), Path.Combine(sFolder, "bars.csv"), True)
        File.Copy(GetType(OSTurtle.CTurtleDualSMA).Assembly.Location, Path.Combine(sFolder, "Plugins", "OSTurtle.nsl.dll"), True)
        ' A port of this machine where nothing listens.
        Dim oPort As New TcpListener(IPAddress.Loopback, 0)
        oPort.Start()
        Dim nPort As Integer = CType(oPort.LocalEndpoint, IPEndPoint).Port
        oPort.Stop()
        Dim oSystem As Object = GetType(ConfigurationManager).GetField("configSystem", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing)
        Dim oConfig As Configuration = CType(oSystem.GetType().GetProperty("Configuration", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(oSystem), Configuration)
        oConfig.AppSettings.Settings.Add("FulgentAI", "http://127.0.0.1:" & nPort & "/fulgent/")
        Dim oOut As New StringWriter()
        Dim oOld As TextWriter = Console.Out
        Console.SetOut(oOut)
        Try
            Assert.Equal(0, Host.Program.Main({"run", GetType(CVotingEngineLib).Assembly.Location, "CBlockSystemTesting+CBlockFulgentAI", Path.Combine(sFolder, "bars.csv")}))
        Finally
            Console.SetOut(oOld)
            oConfig.AppSettings.Settings.Remove("FulgentAI")
        End Try
        ' The block's own error box is shown as the strategy loads (the host answers it) and the run goes on: no profile, no vote.
        Assert.Matches("message box ""Fulgent AI Connection Error"": Could not connect to Fulgent\. Please ensure that the Fulgent AI app is running\.\r?\n" &
                       "(.*\r?\n)*block B2 CBlockFulgentAI ""Fulgent AI"" \(\):\r?\n  voted: 0 signals", oOut.ToString())
    End Sub

End Class
