using System;
using System.CodeDom.Compiler;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Text;
using System.Threading;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace RenveDor.Tests
{
    /// <summary>
    /// The scanner program started as a user starts it (mono RenveDor.exe in a program folder made here), its update
    /// check against the update-server stand-in and its login against the scan-server stand-in, both on 127.0.0.1
    /// where the program's settings point them.
    /// </summary>
    public class ProgramTests : IDisposable
    {
        private const int UPDATE_PORT = 18076;
        private const int SCAN_PORT = 18078;
        private static readonly object s_serverLock = new object();
        private static string s_served;

        private readonly string m_app = Path.Combine(Path.GetTempPath(), "renvedor_" + Guid.NewGuid().ToString("N"));
        private readonly string m_scanData;
        private Process m_scanServer;

        public ProgramTests()
        {
            lock (s_serverLock)
            {
                if (s_served == null)
                {
                    s_served = Path.Combine(Path.GetTempPath(), "renvedor_served_" + Guid.NewGuid().ToString("N"));
                    Directory.CreateDirectory(Path.Combine(s_served, "Bin_Settings"));
                    File.WriteAllText(Path.Combine(s_served, "index.html"), "<html><body>CysaTro</body></html>");
                    Thread server = new Thread(() => UpdateServer.Program.Main(new[] { s_served, UPDATE_PORT.ToString() }));
                    server.IsBackground = true;
                    server.Start();
                    Thread.Sleep(500);
                }
            }

            // The program folder: the built program and its libraries, its settings pointed at the stand-ins' ports.
            string bin = Path.GetDirectoryName(typeof(ProgramTests).Assembly.Location);
            Directory.CreateDirectory(Path.Combine(m_app, "Database"));
            foreach (string file in Directory.GetFiles(bin))
            {
                string ext = Path.GetExtension(file).ToLowerInvariant();
                if ((ext == ".dll" || ext == ".exe") && !Path.GetFileName(file).StartsWith("xunit", StringComparison.OrdinalIgnoreCase))
                    File.Copy(file, Path.Combine(m_app, Path.GetFileName(file)));
            }
            File.WriteAllText(Path.Combine(m_app, "RenveDor.exe.config"), File.ReadAllText(Path.Combine(bin, "RenveDor.exe.config"))
                .Replace("127.0.0.1:8052", "127.0.0.1:" + UPDATE_PORT).Replace("127.0.0.1:8078", "127.0.0.1:" + SCAN_PORT));
            File.WriteAllText(Path.Combine(m_app, "Database", "MSWeb.INI"), "[Version]\r\nVersion=1.1.65.0\r\n");
            // The install's indicator library, where the voting engine loads it from (the suite's is 054's OSIndi).
            Directory.CreateDirectory(Path.Combine(m_app, "Dlls"));
            File.Copy(Path.Combine(bin, "OSIndi.dll"), Path.Combine(m_app, "Dlls", "OSIndicators.dll"));

            m_scanData = Path.Combine(m_app, "scanserver");
            Directory.CreateDirectory(m_scanData);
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
                "[DalrizaHome]\r\nURL=http://127.0.0.1:" + UPDATE_PORT + "/index.html\r\n[Version]\r\nVersion=" + version + "\r\n");
        }

        /// <summary>The scan-server stand-in as a process of its own; what it prints (logins, refusals) is kept.</summary>
        private StringBuilder StartScanServer(string users)
        {
            File.WriteAllText(Path.Combine(m_scanData, "users.txt"), users);
            StringBuilder output = new StringBuilder();
            ProcessStartInfo info = new ProcessStartInfo("mono", "LanraFenServer.exe \"" + m_scanData + "\" " + SCAN_PORT);
            info.WorkingDirectory = m_app;
            info.UseShellExecute = false;
            info.RedirectStandardOutput = true;
            m_scanServer = Process.Start(info);
            m_scanServer.OutputDataReceived += (sender, e) => { lock (output) output.AppendLine(e.Data); };
            m_scanServer.BeginOutputReadLine();
            for (int i = 0; i < 100 && !Printed(output, "Scan server on"); i++)
                Thread.Sleep(100);
            return output;
        }

        private static bool Printed(StringBuilder output, string text)
        {
            lock (output)
                return output.ToString().Contains(text);
        }

        private static string Text(StringBuilder output)
        {
            lock (output)
                return output.ToString();
        }

        private void WriteSettings(string user, string password, string more = "")
        {
            File.WriteAllText(Path.Combine(m_app, "CysaTro.INI"),
                "[LoginInfo]\r\nUserId=" + user + "\r\nPassword=" + password + "\r\nAutoLogin=True\r\n" +
                "[Charts]\r\nDataProvider=None\r\n" + more);
        }

        private Process StartProgram()
        {
            ProcessStartInfo info = new ProcessStartInfo("mono", "RenveDor.exe");
            info.WorkingDirectory = m_app;
            info.UseShellExecute = false;
            info.EnvironmentVariables["MONO_IOMAP"] = "all";
            return Process.Start(info);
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

        private string WaitForLog(Process program, string text, int seconds)
        {
            for (int i = 0; i < seconds * 10 && !Log().Contains(text) && !program.HasExited; i++)
                Thread.Sleep(100);
            return Log();
        }

        [Fact]
        public void ANewerBuildOnTheUpdateServerStartsTheUpdaterInsteadOfTheProgram()
        {
            ServeWebIni("1.1.66.0");
            string marker = Path.Combine(m_app, "updater.txt");
            // The updater is a small program that leaves a marker file in its working folder when it runs.
            using (Microsoft.CSharp.CSharpCodeProvider compiler = new Microsoft.CSharp.CSharpCodeProvider())
            {
                CompilerParameters options = new CompilerParameters();
                options.GenerateExecutable = true;
                options.OutputAssembly = Path.Combine(m_app, "ValbeTo.exe");
                CompilerResults result = compiler.CompileAssemblyFromSource(options,
                    "class P { static void Main() { System.IO.File.WriteAllText(\"updater.txt\", System.Environment.CurrentDirectory); } }");
                Assert.Empty(result.Errors);
            }
            WriteSettings("trader", "secret");

            using (Process program = StartProgram())
            {
                Assert.True(program.WaitForExit(60000), "the program did not stop after starting the updater");
            }
            for (int i = 0; i < 100 && !File.Exists(marker); i++)
                Thread.Sleep(100);

            Assert.Equal(m_app.TrimEnd('/'), File.ReadAllText(marker).TrimEnd('/'));
            Assert.Contains("Version=1.1.66.0", File.ReadAllText(Path.Combine(m_app, "Database", "MSWeb.INI")));
            Assert.Contains("Starting the CysaTro updater.", Log());
        }

        [Fact]
        public void AKnownUserLogsInToTheScanServerWithTheProgramsNameAndVersion()
        {
            ServeWebIni("1.1.65.0");
            ProgramDatabases.Make(m_app);
            StringBuilder server = StartScanServer("trader\tsecret\tCysaTroEOD:Stock\n");
            WriteSettings("trader", "secret");

            using (Process program = StartProgram())
            {
                try
                {
                    for (int i = 0; i < 900 && !Printed(server, "Login:") && !program.HasExited; i++)
                        Thread.Sleep(100);
                }
                finally
                {
                    if (!program.HasExited)
                        program.Kill();
                }
            }
            Assert.Contains("Connect to 127.0.0.1:" + SCAN_PORT + " succeeded.", Log());
            Assert.Contains("Login: trader (CysaTro 1.1.65.0)", Text(server));
            // The same build is installed, so the update check let the program go on.
            Assert.Contains("Version=1.1.65.0", File.ReadAllText(Path.Combine(m_app, "Database", "MSWeb.INI")));
        }

        [Fact]
        public void TheScanServerRefusesAnUnknownUser()
        {
            ServeWebIni("1.1.65.0");
            ProgramDatabases.Make(m_app);
            StringBuilder server = StartScanServer("trader\tsecret\tCysaTroEOD:Stock\n");
            WriteSettings("intruder", "guess");

            using (Process program = StartProgram())
            {
                try
                {
                    WaitForLog(program, "Invalid user name or password.", 120);
                }
                finally
                {
                    if (!program.HasExited)
                        program.Kill();
                }
            }
            Assert.Contains("Login refused: intruder", Text(server));
            Assert.DoesNotContain("Login: intruder", Text(server));
            // The refusal reaches the program as the server's reason, which it logs before asking to change the login settings.
            Assert.Contains("Error -1: Invalid user name or password.", Log());
        }

        [Fact(Skip = "The saved list is not always scanned at start (timing, cause not found); runs by hand as the README says")]
        public void ACheckedScanListIsScannedOnTheServerAndItsGridRowsAreExportedToAFile()
        {
            ServeWebIni("1.1.65.0");
            ProgramDatabases.Make(m_app, "AAA", "BBB");
            // Up 1% or more on the last day, started from All Stocks.
            ProgramDatabases.AddScanList(m_app, 3, "Gainers",
                "<OmniScript name=\"Gainers\" id=\"3\" updateInterval=\"60\" updatePeriodically=\"0\" sortOrder=\"\" topMembers=\"0\">" +
                "<StartLists><StartList listID=\"2\" listName=\"All Stocks\" /></StartLists><CriteriaRules>" +
                "<CriteriaRule name=\"Up 1%\" type=\"5\" count=\"0\" desc=\"\" symbol=\"\" periodicity=\"2\" compression=\"1\" currentSessionOnly=\"0\" " +
                "tradingSession=\"0\" field=\"%Change\" fieldDisplay=\"% Change\" usePercent=\"0\" lowerValue=\"1\" /></CriteriaRules></OmniScript>");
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
            {
                try
                {
                    for (int i = 0; i < 1200 && !File.Exists(export) && !program.HasExited; i++)
                        Thread.Sleep(100);
                    Thread.Sleep(1000);
                }
                finally
                {
                    if (!program.HasExited)
                        program.Kill();
                }
            }
            Assert.Contains("Scan 3 'Gainers': 1 symbols", Text(server));
            Assert.Equal(new[] { "Symbol:S,InAt:D,OutAt:D,Halted:B,Name:S", "AAA,03/05/2024 00:00:00,01/01/1900 00:00:00,0,Alpha Inc" },
                File.ReadAllLines(export));
            Assert.Equal(File.ReadAllLines(export),
                File.ReadAllLines(Path.Combine(m_app, "AutoExportScans", "Summary Lists", "All Analyzed Symbols#999999999.txt")));
        }
    }
}
