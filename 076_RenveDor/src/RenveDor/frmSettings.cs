/*
 * Copies the stored scan, chart, alert and display settings into the dialog's controls on load,
 * and on OK builds new settings objects from those controls, validates the two logins and saves
 * everything. The load handler must run before OK, because OK compares the new logins with the
 * ones captured at load time. The restart flags are meaningful only after the dialog returns OK;
 * on Cancel or a failed check they stay false.
 */
using System;
using System.Speech.Synthesis;
using System.Windows.Forms;
using EldeLin;

namespace RenveDor
{
    /// <summary>
    /// The settings dialog: tab 0 the CysaTro scan login, tab 1 the chart data provider and its login, tab 2 the
    /// alerts, tab 3 the display. OK saves them and tells the caller whether the scan server or the chart feed must
    /// be reconnected (their login changed).
    /// </summary>
    public partial class frmSettings : Form
    {
        /// <summary>
        /// The logins as they stood when the dialog loaded, captured before any edit, so
        /// btnOK_Click can tell whether the user changed them.
        /// </summary>
        private ScanLoginSettings m_oldScanLogin;
        private ChartLoginSettings m_oldChartLogin;

        public frmSettings()
        {
            InitializeComponent();
        }

        public bool NeedsScansServerRestart { get; private set; }

        public bool NeedsChartsServerRestart { get; private set; }

        public void SelectTab(int index)
        {
            tabSettings.SelectedIndex = index;
        }

        private void frmSettings_Load(object sender, EventArgs e)
        {
            m_oldScanLogin = UserSettings.ScanSettings.LoginSettings;
            m_oldChartLogin = UserSettings.ChartSettings.LoginSettings;

            txtUserId.Text = UserSettings.ScanSettings.LoginSettings.UserId;
            txtPassword.Text = UserSettings.ScanSettings.LoginSettings.Password;
            chkAutoLogin.Checked = UserSettings.ScanSettings.AutoLogin;

            // The data user id and password boxes are never set directly here; they are filled
            // only by cmbDataProvider_SelectedIndexChanged when the provider combo's selection
            // changes.
            TelvoDexager.Instance.PopulateDataProviders(cmbDataProvider, UserSettings.ChartSettings.LoginSettings.DataProvider);
            // NumericUpDown.Value throws outside Minimum..Maximum, so the stored value is clamped
            // to 1..3600 first: a stored 0 shows as 1, and 5000 shows as 3600.
            numAutoUpdateInterval.Value = Math.Max(numAutoUpdateInterval.Minimum, Math.Min(numAutoUpdateInterval.Maximum, UserSettings.ChartSettings.AutoUpdateChartsInterval));

            AlertSettings alerts = UserSettings.AlertSettings;
            chkAlertsEnabled.Checked = alerts.AlertsEnabled;
            // Both radio buttons are set so exactly one starts checked; only optSpeak is read back
            // on OK.
            optSpeak.Checked = alerts.AlertsSpeakSymbols;
            optSound.Checked = !alerts.AlertsSpeakSymbols;
            chkSpeakScan.Checked = alerts.AlertsSpeakScan;
            using (SpeechSynthesizer synthesizer = new SpeechSynthesizer())
            {
                foreach (InstalledVoice voice in synthesizer.GetInstalledVoices())
                    cmbVoice.Items.Add(voice.VoiceInfo.Name);
            }
            // A saved voice not installed on this machine is still added and selected, so OK
            // writes it back unchanged through cmbVoice.Text instead of losing it.
            if (!cmbVoice.Items.Contains(alerts.AlertsSpeakVoice))
                cmbVoice.Items.Add(alerts.AlertsSpeakVoice);
            cmbVoice.SelectedItem = alerts.AlertsSpeakVoice;
            txtAlertFile.Text = alerts.AlertFile;
            chkOnlyWhenNotActive.Checked = alerts.OnlyAlertWhenAppIsNotActive;
            // Minimum is left at its default of 0 here, so the range is 0..3600.
            numMaxAlertInterval.Value = Math.Max(numMaxAlertInterval.Minimum, Math.Min(numMaxAlertInterval.Maximum, alerts.MaxAlertInterval));

            chkGradientRows.Checked = UserSettings.DisplaySettings.UseGradientColorForGridRows;
        }

        private void cmbDataProvider_SelectedIndexChanged(object sender, EventArgs e)
        {
            ChartSettings chartSettings;
            // The stored settings are looked up by provider name, so switching providers shows
            // that provider's saved login. Providers that use the scan login get empty, disabled
            // boxes instead.
            UserSettings.LoadChartSettings(cmbDataProvider.Text, out chartSettings);
            bool ownLogin = frmLogin.UsesOwnLogin(cmbDataProvider.Text);
            txtDataUserId.Text = ownLogin ? chartSettings.LoginSettings.DataUserId : string.Empty;
            txtDataPassword.Text = ownLogin ? chartSettings.LoginSettings.DataPassword : string.Empty;
            txtDataUserId.Enabled = ownLogin;
            txtDataPassword.Enabled = ownLogin;
        }

        private void btnBrowseAlertFile_Click(object sender, EventArgs e)
        {
            using (OpenFileDialog dlg = new OpenFileDialog())
            {
                dlg.InitialDirectory = Globals.SoundsPath;
                dlg.Filter = "Sound files (*.wav)|*.wav";
                if (dlg.ShowDialog(this) == DialogResult.OK)
                    txtAlertFile.Text = dlg.FileName;
            }
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            ScanSettings scanSettings = new ScanSettings();
            // User ids are trimmed but passwords are kept exactly as typed.
            scanSettings.LoginSettings.UserId = txtUserId.Text.Trim();
            scanSettings.LoginSettings.Password = txtPassword.Text;
            scanSettings.AutoLogin = chkAutoLogin.Checked;

            ChartSettings chartSettings = new ChartSettings();
            chartSettings.LoginSettings.DataProvider = cmbDataProvider.Text;
            if (frmLogin.UsesOwnLogin(cmbDataProvider.Text))
            {
                chartSettings.LoginSettings.DataUserId = txtDataUserId.Text.Trim();
                chartSettings.LoginSettings.DataPassword = txtDataPassword.Text;
            }
            else
            {
                // A provider without its own login reuses the scan login, so changing the scan
                // login also changes the chart login and can set both restart flags.
                chartSettings.LoginSettings.DataUserId = scanSettings.LoginSettings.UserId;
                chartSettings.LoginSettings.DataPassword = scanSettings.LoginSettings.Password;
            }
            chartSettings.AutoUpdateChartsInterval = (int)numAutoUpdateInterval.Value;

            // Both checks run before anything is saved. On failure the dialog stays open on the
            // offending tab, nothing is written, and the restart flags keep their earlier values.
            if (scanSettings.HasEmptyFields())
            {
                tabSettings.SelectedIndex = 0;
                MessageBox.Show(this, modLocalize.TL("Please enter a user id and password."), Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }
            if (chartSettings.HasEmptyFields())
            {
                tabSettings.SelectedIndex = 1;
                MessageBox.Show(this, modLocalize.TL("Please enter a user id and password."), Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }

            // Any nonzero CompareTo result means the login differs from the one at load time, e.g.
            // only the password changed.
            NeedsScansServerRestart = m_oldScanLogin.CompareTo(scanSettings.LoginSettings) != 0;
            NeedsChartsServerRestart = m_oldChartLogin.CompareTo(chartSettings.LoginSettings) != 0;

            frmLogin.SaveLogin(scanSettings, chartSettings);

            AlertSettings alerts = new AlertSettings();
            alerts.AlertsEnabled = chkAlertsEnabled.Checked;
            alerts.AlertsSpeakSymbols = optSpeak.Checked;
            alerts.AlertsSpeakScan = chkSpeakScan.Checked;
            alerts.AlertsSpeakVoice = cmbVoice.Text;
            alerts.AlertFile = txtAlertFile.Text;
            alerts.OnlyAlertWhenAppIsNotActive = chkOnlyWhenNotActive.Checked;
            alerts.MaxAlertInterval = (int)numMaxAlertInterval.Value;
            UserSettings.AlertSettings = alerts;
            UserSettings.SaveAlertSettings();

            UserSettings.DisplaySettings.UseGradientColorForGridRows = chkGradientRows.Checked;
            UserSettings.SaveDisplaySettings();

            // With DialogResult set, a caller that used ShowDialog gets OK and can then read
            // NeedsScansServerRestart and NeedsChartsServerRestart.
            DialogResult = DialogResult.OK;
            Close();
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            DialogResult = DialogResult.Cancel;
            Close();
        }
    }
}
