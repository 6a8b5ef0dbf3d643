using System;
using System.CodeDom.Compiler;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace RenveDor.Tests
{
    /// <summary>
    /// The scanner program started as a user starts it (mono RenveDor.exe in a copy of its build folder, laid out as an
    /// install), its update check against the update-server stand-in and its login against the scan-server stand-in,
    /// both on 127.0.0.1 where the program's settings point them.
    /// </summary>
    public class ProgramTests : IDisposable
    {
        /// <summary>The longest a start may take to reach what a test waits for (login, the grid's rows, an export).</summary>
        internal const int StartSeconds = 180;

        private static readonly object s_serverLock = new object();
        private static string s_served;
        private static int s_updatePort;
        // The scan server's port, free when the test starts.
        private readonly int m_scanPort = FreePort();

        private readonly string m_app = Path.Combine(Path.GetTempPath(), "renvedor_" + Guid.NewGuid().ToString("N"));
        private readonly string m_scanData;
        private Process m_scanServer;

        /// <summary>A user scan list: up 1% or more on the last day, started from All Stocks ({0}: updated automatically, 1 or 0).</summary>
        private const string GAINERS =
            "<OmniScript name=\"Gainers\" id=\"3\" updateInterval=\"60\" updatePeriodically=\"{0}\" sortOrder=\"\" topMembers=\"0\">" +
            "<StartLists><StartList listID=\"2\" listName=\"All Stocks\" /></StartLists><CriteriaRules>" +
            "<CriteriaRule name=\"Up 1%\" type=\"5\" count=\"0\" desc=\"\" symbol=\"\" periodicity=\"2\" compression=\"1\" currentSessionOnly=\"0\" " +
            "tradingSession=\"0\" field=\"%Change\" fieldDisplay=\"% Change\" usePercent=\"0\" lowerValue=\"1\" /></CriteriaRules></OmniScript>";

        public ProgramTests()
        {
            lock (s_serverLock)
            {
                if (s_served == null)
                {
                    s_served = Path.Combine(Path.GetTempPath(), "renvedor_served_" + Guid.NewGuid().ToString("N"));
                    Directory.CreateDirectory(Path.Combine(s_served, "Bin_Settings"));
                    File.WriteAllText(Path.Combine(s_served, "index.html"), "<html><body>CysaTro</body></html>");
                    s_updatePort = FreePort();
                    Thread server = new Thread(() => UpdateServer.Program.Main(new[] { s_served, s_updatePort.ToString() }));
                    server.IsBackground = true;
                    server.Start();
                    Thread.Sleep(500);
                }
            }

            // The program folder: the program's build folder as it is (its databases, Dlls, Logs, updater and feedback
            // sender), its settings pointed at the stand-ins' ports, and this library for the user beside the program.
            Copy(Path.Combine(s_bin, "..", "..", "..", "076_RenveDor", "src", "bin", "Debug"), m_app);
            File.Copy(Path.Combine(s_bin, "076_RenveDor.Tests.dll"), Path.Combine(m_app, "076_RenveDor.Tests.dll"));
            File.WriteAllText(Path.Combine(m_app, "RenveDor.exe.config"), File.ReadAllText(Path.Combine(m_app, "RenveDor.exe.config"))
                .Replace("127.0.0.1:8052", "127.0.0.1:" + s_updatePort).Replace("127.0.0.1:8078", "127.0.0.1:" + m_scanPort));

            m_scanData = Path.Combine(m_app, "scanserver");
            Directory.CreateDirectory(m_scanData);
        }

        private static readonly string s_bin = Path.GetDirectoryName(typeof(ProgramTests).Assembly.Location);

        private static void Copy(string from, string to)
        {
            Directory.CreateDirectory(to);
            foreach (string file in Directory.GetFiles(from))
                File.Copy(file, Path.Combine(to, Path.GetFileName(file)));
            foreach (string folder in Directory.GetDirectories(from))
                Copy(folder, Path.Combine(to, Path.GetFileName(folder)));
        }

        /// <summary>A user scan list in the scan folder of the scan database (and of its installed copy): its OmniScript as the list editor stores it.</summary>
        private void AddScanList(int id, string name, string script)
        {
            foreach (string file in new[] { Path.Combine(m_app, "Database", "Stocks.otd"), Path.Combine(m_app, "Database", "US", "Stocks_Install.OTD") })
            {
                dao.Database stocks = new dao.DBEngine().OpenDatabase(file);
                stocks.Execute(string.Format("INSERT INTO [Lists] VALUES ({0}, 1, 1, {0}, '{1}', '', True, True, True, True, True, False, 'C', 0, 2, 1, #1/1/2026#, '', '{2}', '', #1/1/2026#)",
                    id, name, script.Replace("'", "''")));
                stocks.Close();
            }
        }

        /// <summary>A port of this machine that nothing listens on now (the system picks it).</summary>
        private static int FreePort()
        {
            TcpListener free = new TcpListener(IPAddress.Loopback, 0);
            free.Start();
            int port = ((IPEndPoint)free.LocalEndpoint).Port;
            free.Stop();
            return port;
        }

        public void Dispose()
        {
            if (m_scanServer != null)
            {
                m_scanServer.Kill();
                m_scanServer.WaitForExit(5000);
                m_scanServer.Dispose();
            }
            try
            {
                Directory.Delete(m_app, true);
            }
            catch (IOException)
            {
            }
        }

        private void ServeWebIni(string version)
        {
            File.WriteAllText(Path.Combine(s_served, "Bin_Settings", "MSWeb.ini"),
                "[DalrizaHome]\r\nURL=http://127.0.0.1:" + s_updatePort + "/index.html\r\n[Version]\r\nVersion=" + version + "\r\nCurrent=" + version + "\r\nRequired=" + version + "\r\n");
        }

        /// <summary>The scan-server stand-in as a process of its own; what it prints (logins, refusals) is kept.</summary>
        private StringBuilder StartScanServer(string users)
        {
            File.WriteAllText(Path.Combine(m_scanData, "users.txt"), users);
            StringBuilder output = new StringBuilder();
            ProcessStartInfo info = new ProcessStartInfo("mono", "\"" + Path.Combine(s_bin, "LanraFenServer.exe") + "\" \"" + m_scanData + "\" " + m_scanPort);
            info.UseShellExecute = false;
            info.RedirectStandardOutput = true;
            m_scanServer = Process.Start(info);
            m_scanServer.OutputDataReceived += (sender, e) => { lock (output) output.AppendLine(e.Data); };
            m_scanServer.BeginOutputReadLine();
            Wait(() => Printed(output, "Scan server on"), 10);
            return output;
        }

        private static bool Printed(StringBuilder output, string text)
        {
            lock (output)
                return output.ToString().Contains(text);
        }

        /// <summary>Waits until the condition holds or the seconds have passed.</summary>
        private static void Wait(Func<bool> done, int seconds)
        {
            for (DateTime end = DateTime.Now.AddSeconds(seconds); !done() && DateTime.Now < end; )
                Thread.Sleep(100);
        }

        private static string Text(StringBuilder output)
        {
            lock (output)
                return output.ToString();
        }

        private void WriteSettings(string user, string password, string more = "", string chartProvider = "None")
        {
            File.WriteAllText(Path.Combine(m_app, "CysaTro.INI"),
                "[LoginInfo]\r\nUserId=" + user + "\r\nPassword=" + password + "\r\nAutoLogin=True\r\n" +
                "[Charts]\r\nDataProvider=" + chartProvider + "\r\n" + more);
        }

        /// <summary>
        /// The program started with a user beside it (ProgramDriver): a small program compiled into the program folder under
        /// the program's name and version runs the program's start, clicks the grid's first row (where click is set) and writes
        /// what the chart preview holds to the result file.
        /// </summary>
        private Process StartProgramWithUser(string resultFile, bool click)
        {
            using (Microsoft.CSharp.CSharpCodeProvider compiler = new Microsoft.CSharp.CSharpCodeProvider())
            {
                CompilerParameters options = new CompilerParameters();
                options.GenerateExecutable = true;
                options.OutputAssembly = Path.Combine(m_app, "CysaTroUser.exe");
                options.ReferencedAssemblies.Add(Path.Combine(m_app, "076_RenveDor.Tests.dll"));
                CompilerResults result = compiler.CompileAssemblyFromSource(options,
                    "[assembly: System.Reflection.AssemblyProduct(\"CysaTro\")] [assembly: System.Reflection.AssemblyVersion(\"1.1.65.0\")] " +
                    "class P { [System.STAThread] static void Main(string[] a) { RenveDor.Tests.ProgramDriver.Run(a); } }");
                Assert.Empty(result.Errors);
            }
            File.Copy(Path.Combine(m_app, "RenveDor.exe.config"), Path.Combine(m_app, "CysaTroUser.exe.config"));
            ProcessStartInfo info = new ProcessStartInfo("mono", "CysaTroUser.exe \"" + resultFile + "\"" + (click ? "" : " noclick"));
            info.WorkingDirectory = m_app;
            info.UseShellExecute = false;
            info.EnvironmentVariables["MONO_IOMAP"] = "all";
            return Process.Start(info);
        }

        /// <summary>The last n weekdays before today, oldest first.</summary>
        private static DateTime[] LastWeekdays(int n)
        {
            DateTime[] days = new DateTime[n];
            DateTime day = DateTime.Today;
            for (int i = n - 1; i >= 0; i--)
            {
                do
                    day = day.AddDays(-1);
                while (day.DayOfWeek == DayOfWeek.Saturday || day.DayOfWeek == DayOfWeek.Sunday);
                days[i] = day;
            }
            return days;
        }

        /// <summary>The program started as a user starts it; what it writes to its standard output (spoken alerts) is kept.</summary>
        private Process StartProgram(StringBuilder output = null)
        {
            ProcessStartInfo info = new ProcessStartInfo("mono", "RenveDor.exe");
            info.WorkingDirectory = m_app;
            info.UseShellExecute = false;
            info.RedirectStandardOutput = output != null;
            info.EnvironmentVariables["MONO_IOMAP"] = "all";
            Process program = Process.Start(info);
            if (output != null)
            {
                program.OutputDataReceived += (sender, e) => { lock (output) output.AppendLine(e.Data); };
                program.BeginOutputReadLine();
            }
            return program;
        }

        private string Log()
        {
            string file = Path.Combine(m_app, "CysaTro.log");
            if (!File.Exists(file))
                return string.Empty;
            using (FileStream stream = new FileStream(file, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            using (StreamReader reader = new StreamReader(stream))
                return reader.ReadToEnd();
        }

        /// <summary>The program's run until the condition holds, it ends, or the start's time is up; then it is ended.</summary>
        private static void RunUntil(Process program, Func<bool> done)
        {
            try
            {
                Wait(() => done() || program.HasExited, StartSeconds);
            }
            finally
            {
                if (!program.HasExited)
                    program.Kill();
            }
        }

        /// <summary>The updaters running from the program folder (under Mono each process is named after the runtime).</summary>
        private Process[] Updaters()
        {
            string updater = Path.Combine(m_app, "ValbeTo.exe");
            return Process.GetProcesses().Where(p =>
            {
                try
                {
                    return File.ReadAllText("/proc/" + p.Id + "/cmdline").Contains(updater);
                }
                catch (Exception)
                {
                    return false;
                }
            }).ToArray();
        }

        [Fact]
        public void ANewerBuildOnTheUpdateServerStartsTheUpdaterInsteadOfTheProgram()
        {
            ServeWebIni("1.1.66.0");
            WriteSettings("trader", "secret");

            using (Process program = StartProgram())
            {
                Assert.True(program.WaitForExit(StartSeconds * 1000), "the program did not stop after starting the updater");
            }
            // The install's updater beside the program reads the web INI the program fetched: it stays open, offering the
            // newer build (with no newer build there it closes at once, and one that cannot load its libraries dies).
            Process[] updaters = new Process[0];
            Wait(() => (updaters = Updaters()).Length > 0, 30);
            Thread.Sleep(5000);
            try
            {
                Assert.NotEmpty(updaters);
                Assert.All(updaters, updater => Assert.False(updater.HasExited, "the updater ended"));
            }
            finally
            {
                foreach (Process updater in updaters)
                    if (!updater.HasExited)
                        updater.Kill();
            }
            Assert.Contains("Current=1.1.66.0", File.ReadAllText(Path.Combine(m_app, "Database", "MSWeb.INI")));
            Assert.Contains("Starting the CysaTro updater.", Log());
        }

        [Fact]
        public void AKnownUserLogsInToTheScanServerWithTheProgramsNameAndVersion()
        {
            ServeWebIni("1.1.65.0");
            StringBuilder server = StartScanServer("trader\tsecret\tCysaTroEOD:Stock\n");
            WriteSettings("trader", "secret");

            using (Process program = StartProgram())
                RunUntil(program, () => Printed(server, "Login:"));
            Assert.Contains("Connect to 127.0.0.1:" + m_scanPort + " succeeded.", Log());
            Assert.Contains("Login: trader (CysaTro 1.1.65.0)", Text(server));
            // The same build is installed, so the update check let the program go on.
            Assert.Contains("Version=1.1.65.0", File.ReadAllText(Path.Combine(m_app, "Database", "MSWeb.INI")));
        }

        [Fact]
        public void WithNoBuildVersionToCompareTheProgramStillStartsAndLogsIn()
        {
            // The update server has no web INI and the install's copy is gone, so the update check reads no version.
            File.Delete(Path.Combine(s_served, "Bin_Settings", "MSWeb.ini"));
            File.Delete(Path.Combine(m_app, "Database", "MSWeb.INI"));
            StringBuilder server = StartScanServer("trader\tsecret\tCysaTroEOD:Stock\n");
            WriteSettings("trader", "secret");

            using (Process program = StartProgram())
                RunUntil(program, () => Printed(server, "Login:"));
            Assert.Contains("Login: trader (CysaTro 1.1.65.0)", Text(server));
        }

        [Fact]
        public void TheScanServerRefusesAnUnknownUser()
        {
            ServeWebIni("1.1.65.0");
            StringBuilder server = StartScanServer("trader\tsecret\tCysaTroEOD:Stock\n");
            WriteSettings("intruder", "guess");

            using (Process program = StartProgram())
                RunUntil(program, () => Log().Contains("Invalid user name or password."));
            Assert.Contains("Login refused: intruder", Text(server));
            Assert.DoesNotContain("Login: intruder", Text(server));
            // The refusal reaches the program as the server's reason, which it logs before asking to change the login settings.
            Assert.Contains("Error -1: Invalid user name or password.", Log());
        }

        [Fact]
        public void ACheckedScanListIsScannedOnTheServerAndItsGridRowsAreExportedToAFile()
        {
            ServeWebIni("1.1.65.0");
            AddScanList(3, "Gainers", string.Format(GAINERS, 0));
            // AAA closes 10.5 then 11 (+4.76%), BBB 20 then 19.8 (-1%).
            File.WriteAllText(Path.Combine(m_scanData, "AAA.csv"), "Date,Open,High,Low,Close,Volume\n2024-03-04,10,10.6,9.9,10.5,1000\n2024-03-05,10.5,11.2,10.4,11,1500\n");
            File.WriteAllText(Path.Combine(m_scanData, "BBB.csv"), "Date,Open,High,Low,Close,Volume\n2024-03-04,20,20.5,19.5,20,2000\n2024-03-05,20,20.2,19.6,19.8,2500\n");
            File.WriteAllText(Path.Combine(m_scanData, "All Stocks.txt"), "AAA\nBBB\n");
            File.WriteAllText(Path.Combine(m_scanData, "names.txt"), "AAA\tAlpha Inc\nBBB\tBeta Corp\n");
            StringBuilder server = StartScanServer("trader\tsecret\tCysaTroEOD:Stock\n");
            // The list was checked in the last session, and the automatic export of the scans is on.
            WriteSettings("trader", "secret", "[Lists]\r\nCount=1\r\nList_1=3\r\nLastUsed=3\r\n[Sync]\r\nEnabled=True\r\n");
            string export = Path.Combine(m_app, "AutoExportScans", "Scans", "Gainers#3.txt");

            using (Process program = StartProgram())
                RunUntil(program, () => File.Exists(export) && File.Exists(Path.Combine(m_app, "AutoExportScans", "Summary Lists", "All Analyzed Symbols#999999999.txt")));
            Thread.Sleep(1000);
            Assert.Contains("Scan 3 'Gainers': 1 symbols", Text(server));
            Assert.Equal(new[] { "Symbol:S,InAt:D,OutAt:D,Halted:B,Name:S", "AAA,03/05/2024 00:00:00,01/01/1900 00:00:00,0,Alpha Inc" },
                File.ReadAllLines(export));
            Assert.Equal(File.ReadAllLines(export),
                File.ReadAllLines(Path.Combine(m_app, "AutoExportScans", "Summary Lists", "All Analyzed Symbols#999999999.txt")));
        }

        /// <summary>
        /// The scan list checked in the last session over two symbols with daily bars of the last three weekdays (AAA closes
        /// up 4.76% on the last one and is the grid's only row, BBB down 1%), the charts from the scan server (chart data
        /// provider CysaTro) and the program started with a user beside it; returns AAA's bars as the preview should hold them.
        /// </summary>
        private string[] RunThePreview(string preview, string charting, bool click)
        {
            ServeWebIni("1.1.65.0");
            AddScanList(3, "Gainers", string.Format(GAINERS, 0));
            DateTime[] days = LastWeekdays(3);
            string[] aaa = new[] {
                days[0].ToString("yyyy-MM-dd") + ",9.5,10.2,9.4,10,800",
                days[1].ToString("yyyy-MM-dd") + ",10,10.6,9.9,10.5,1000",
                days[2].ToString("yyyy-MM-dd") + ",10.5,11.2,10.4,11,1500" };
            File.WriteAllText(Path.Combine(m_scanData, "AAA.csv"), "Date,Open,High,Low,Close,Volume\n" + string.Join("\n", aaa) + "\n");
            File.WriteAllText(Path.Combine(m_scanData, "BBB.csv"), "Date,Open,High,Low,Close,Volume\n" +
                days[1].ToString("yyyy-MM-dd") + ",20,20.5,19.5,20,2000\n" + days[2].ToString("yyyy-MM-dd") + ",20,20.2,19.6,19.8,2500\n");
            File.WriteAllText(Path.Combine(m_scanData, "All Stocks.txt"), "AAA\nBBB\n");
            StartScanServer("trader\tsecret\tCysaTroEOD:Stock\n");
            WriteSettings("trader", "secret", "[Lists]\r\nCount=1\r\nList_1=3\r\nLastUsed=3\r\n" + charting, "CysaTro");

            // The user waits for the grid up to the start's time, then for the chart (ProgramDriver).
            using (Process program = StartProgramWithUser(preview, click))
            {
                if (!program.WaitForExit((StartSeconds + 60) * 1000))
                    program.Kill();
            }
            return aaa;
        }

        [Fact]
        public void AClickedGridRowShowsItsSymbolsBarsFromTheScanServerInTheChartPreview()
        {
            string preview = Path.Combine(m_app, "preview.txt");
            string[] aaa = RunThePreview(preview, string.Empty, true);

            Assert.Equal(new[] { "AAA,Gainers" }.Concat(aaa), File.ReadAllLines(preview));
        }

        [Fact]
        public void WithAutoPreviewOnThePreviewTimerChartsTheFirstRowWithoutAClick()
        {
            string preview = Path.Combine(m_app, "preview.txt");
            string[] aaa = RunThePreview(preview, "[Charting]\r\nAutoChartPreview=True\r\n", false);

            Assert.Equal(new[] { "AAA,Gainers" }.Concat(aaa), File.ReadAllLines(preview));
        }

        /// <summary>
        /// The list checked in the last session finds nothing (BBB closes down 1%), the charts from the scan server: the
        /// preview timer (after 5 s, then every 3 s) asks for the first row of the empty grid, finds no symbol and charts
        /// nothing, with no error logged.
        /// </summary>
        [Fact]
        public void ThePreviewTimerChartsNothingForAScanThatFindsNothing()
        {
            ServeWebIni("1.1.65.0");
            AddScanList(3, "Gainers", string.Format(GAINERS, 0));
            File.WriteAllText(Path.Combine(m_scanData, "BBB.csv"), "Date,Open,High,Low,Close,Volume\n2024-03-04,20,20.5,19.5,20,2000\n2024-03-05,20,20.2,19.6,19.8,2500\n");
            File.WriteAllText(Path.Combine(m_scanData, "All Stocks.txt"), "BBB\n");
            StringBuilder server = StartScanServer("trader\tsecret\tCysaTroEOD:Stock\n");
            WriteSettings("trader", "secret", "[Lists]\r\nCount=1\r\nList_1=3\r\nLastUsed=3\r\n", "CysaTro");

            DateTime end = DateTime.MaxValue;
            using (Process program = StartProgram())
                RunUntil(program, () =>
                {
                    if (end == DateTime.MaxValue && Printed(server, "Scan 3 'Gainers': 0 symbols"))
                        end = DateTime.Now.AddSeconds(15);
                    return DateTime.Now > end;
                });
            Assert.Contains("Scan 3 'Gainers': 0 symbols", Text(server));
            Assert.DoesNotContain("ArgumentOutOfRangeException", Log());
        }
    
        [Fact]
        public void ASymbolEnteringAnAutomaticallyUpdatedScanIsSpokenAsAnAlert()
        {
            ServeWebIni("1.1.65.0");
            AddScanList(3, "Gainers", string.Format(GAINERS, 1));
            // AAA closes up 4.76%, BBB down 1% (out of the scan) until its last bar changes to a close up 2.5%.
            File.WriteAllText(Path.Combine(m_scanData, "AAA.csv"), "Date,Open,High,Low,Close,Volume\n2024-03-04,10,10.6,9.9,10.5,1000\n2024-03-05,10.5,11.2,10.4,11,1500\n");
            File.WriteAllText(Path.Combine(m_scanData, "BBB.csv"), "Date,Open,High,Low,Close,Volume\n2024-03-04,20,20.5,19.5,20,2000\n2024-03-05,20,20.2,19.6,19.8,2500\n");
            File.WriteAllText(Path.Combine(m_scanData, "All Stocks.txt"), "AAA\nBBB\n");
            StringBuilder server = StartScanServer("trader\tsecret\tCysaTroEOD:Stock\n");
            WriteSettings("trader", "secret", "[Lists]\r\nCount=1\r\nList_1=3\r\nLastUsed=3\r\n[Alerts]\r\nEnabled=True\r\nOnlyAlertWhenAppIsNotActive=False\r\n");
            StringBuilder spoken = new StringBuilder();

            using (Process program = StartProgram(spoken))
                RunUntil(program, () =>
                {
                    if (Printed(server, "Scan 3 'Gainers': 1 symbols") && !File.ReadAllText(Path.Combine(m_scanData, "BBB.csv")).Contains("20.5,2500"))
                        File.WriteAllText(Path.Combine(m_scanData, "BBB.csv"), "Date,Open,High,Low,Close,Volume\n2024-03-04,20,20.5,19.5,20,2000\n2024-03-05,20,20.6,19.6,20.5,2500\n");
                    return Printed(spoken, "BBB");
                });
            Assert.Contains("Scan 3: BBB added", Text(server));
            Assert.Equal("BBB in Gainers", Text(spoken).Trim());
        }
    }
}
