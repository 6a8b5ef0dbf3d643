using System;
using System.IO;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using CommandProcessing;
using OSUtility;
using Xunit;

namespace RenveDor.Tests
{
    /// <summary>
    /// The login and settings dialogs as the program opens them (their Load and OK handlers) on a settings file made
    /// here, the command queue's timeout that scan requests rest on, and the main window's assembly resolver for an
    /// external charting program's start.
    /// </summary>
    public class SettingsTests : IDisposable
    {
        private readonly string m_dir = Path.Combine(Path.GetTempPath(), "renvedor_settings_" + Guid.NewGuid().ToString("N"));

        public SettingsTests()
        {
            Directory.CreateDirectory(m_dir);
            Globals.SettingsFile = Path.Combine(m_dir, "CysaTro.INI");
            Globals.SoundsPath = Path.Combine(m_dir, "Sounds");
            EldeLin.modOTError.InitError(m_dir + "/", "CysaTro.log");
        }

        public void Dispose()
        {
            Directory.Delete(m_dir, true);
        }

        private static void Handle(Form form, string handler)
        {
            form.GetType().GetMethod(handler, BindingFlags.NonPublic | BindingFlags.Instance).Invoke(form, new object[] { form, EventArgs.Empty });
        }

        private static T Control<T>(Form form, string name) where T : Control
        {
            return (T)form.GetType().GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(form);
        }

        private string Ini(string section, string item)
        {
            return CIni.LoadStringFromIni(Globals.SettingsFile, section, item, "<none>");
        }

        [Fact]
        public void TheLoginDialogSavesTheScanLoginAndKeepsThePasswordOnlyForAutoLogin()
        {
            using (frmLogin login = new frmLogin())
            {
                Handle(login, "frmLogin_Load");
                Control<TextBox>(login, "txtUserId").Text = "trader";
                Control<TextBox>(login, "txtPassword").Text = "secret";
                // No provider saved yet: CysaTro, the scan server's own charts, is chosen.
                Assert.Equal("CysaTro", Control<ComboBox>(login, "cmbDataProvider").Text);
                Handle(login, "btnOK_Click");
                Assert.Equal(DialogResult.OK, login.DialogResult);
            }
            Assert.Equal("trader", Ini("LoginInfo", "UserId"));
            Assert.Equal("", Ini("LoginInfo", "Password"));
            Assert.Equal("CysaTro", Ini("Charts", "DataProvider"));
            // CysaTro's charts use the scan login, which is not written beside the provider either.
            Assert.Equal("", Ini("Charts", "CysaTro_DataPassword"));
            Assert.Equal("secret", UserSettings.ChartSettings.LoginSettings.DataPassword);
            Assert.False(UserSettings.IsLoginInfoSet());

            using (frmLogin login = new frmLogin())
            {
                Handle(login, "frmLogin_Load");
                Control<TextBox>(login, "txtPassword").Text = "secret";
                Control<CheckBox>(login, "chkAutoLogin").Checked = true;
                Handle(login, "btnOK_Click");
            }
            Assert.Equal("secret", Ini("LoginInfo", "Password"));
            Assert.Equal("True", Ini("LoginInfo", "AutoLogin"));
            // Complete settings with auto login: the next start skips the dialog.
            Assert.True(UserSettings.IsLoginInfoSet());
        }

        [Fact]
        public void TheSettingsDialogAsksForAReconnectOnlyWhereALoginChanged()
        {
            File.WriteAllText(Globals.SettingsFile, "[LoginInfo]\r\nUserId=trader\r\nPassword=secret\r\nAutoLogin=True\r\n" +
                "[Charts]\r\nDataProvider=IQFeed\r\nIQFeed_DataUserId=feeder\r\nIQFeed_DataPassword=pw\r\n[Alerts]\r\nEnabled=False\r\n");
            UserSettings.Load();

            using (frmSettings settings = new frmSettings())
            {
                Handle(settings, "frmSettings_Load");
                Assert.Equal("IQFeed", Control<ComboBox>(settings, "cmbDataProvider").Text);
                Assert.Equal("feeder", Control<TextBox>(settings, "txtDataUserId").Text);
                Control<CheckBox>(settings, "chkAlertsEnabled").Checked = true;
                Control<NumericUpDown>(settings, "numMaxAlertInterval").Value = 12;
                Handle(settings, "btnOK_Click");
                Assert.False(settings.NeedsScansServerRestart);
                Assert.False(settings.NeedsChartsServerRestart);
            }
            Assert.Equal("True", Ini("Alerts", "Enabled"));
            Assert.Equal("12", Ini("Alerts", "MaxAlertInterval"));

            using (frmSettings settings = new frmSettings())
            {
                settings.SelectTab(1);
                Handle(settings, "frmSettings_Load");
                Control<TextBox>(settings, "txtDataPassword").Text = "newpw";
                Handle(settings, "btnOK_Click");
                Assert.False(settings.NeedsScansServerRestart);
                Assert.True(settings.NeedsChartsServerRestart);
            }
            Assert.Equal("newpw", Ini("Charts", "IQFeed_DataPassword"));

            using (frmSettings settings = new frmSettings())
            {
                Handle(settings, "frmSettings_Load");
                Control<TextBox>(settings, "txtUserId").Text = "trader2";
                Handle(settings, "btnOK_Click");
                Assert.True(settings.NeedsScansServerRestart);
                Assert.False(settings.NeedsChartsServerRestart);
            }
            Assert.Equal("trader2", Ini("LoginInfo", "UserId"));
        }

        [Fact]
        public void AScanRequestTheServerDoesNotAnswerTimesOutAndLeavesTheQueue()
        {
            CommandQueue queue = new CommandQueue();
            ManualResetEvent timedOut = new ManualResetEvent(false);
            Command timedOutCommand = null;
            queue.CommandTimeout += command => { timedOutCommand = command; timedOut.Set(); };
            queue.Initialize();
            try
            {
                ServerCommand unanswered = new ServerCommand("Scan", TimeSpan.FromSeconds(1));
                unanswered.Key = 30000L;
                ServerCommand answered = new ServerCommand("Scan", TimeSpan.FromSeconds(1));
                answered.Key = 30001L;
                queue.QueueCommand(unanswered);
                queue.QueueCommand(answered);
                // The server's result for the second list arrives in time.
                Assert.Same(answered, queue.CompleteCommand(30001L));

                Assert.True(timedOut.WaitOne(5000));
                Assert.Same(unanswered, timedOutCommand);
                Assert.True(unanswered.Canceled);
                Assert.False(answered.Canceled);
                Assert.Equal(0, queue.Count);
            }
            finally
            {
                queue.Terminate();
            }
        }

        [Fact]
        public void AnAssemblyInNeitherChartingFolderIsLeftUnresolved()
        {
            // The main window as the resolve event reaches it: only its charting program's folder (here one without the
            // assembly) is read.
            frmLanraFen form = (frmLanraFen)System.Runtime.Serialization.FormatterServices.GetUninitializedObject(typeof(frmLanraFen));
            typeof(frmLanraFen).GetField("m_exePath", BindingFlags.NonPublic | BindingFlags.Instance).SetValue(form, m_dir + "/");
            // A satellite resource assembly that no folder holds: the resolver answers null, so the runtime reports the
            // failed load, and does not load by the same name, which would raise the event again inside it.
            Assert.Null(form.ResolveReferences(null, new ResolveEventArgs("RenveDor.resources, Version=1.1.65.0, Culture=de, PublicKeyToken=null")));
        }
    }
}
