using System;
using System.Windows.Forms;
using EldeLin;

namespace RenveDor
{
    /// <summary>
    /// Asks for the CysaTro scan login and the chart data provider with its login, and saves them to the settings
    /// file. Shown at startup unless auto login is set with complete settings, and again when the chart feed refuses
    /// the credentials. OK is refused while a needed field is empty.
    /// </summary>
    public partial class frmLogin : Form
    {
        public frmLogin()
        {
            InitializeComponent();
        }

        private void frmLogin_Load(object sender, EventArgs e)
        {
            UserSettings.Load();

            txtUserId.Text = UserSettings.ScanSettings.LoginSettings.UserId;
            txtPassword.Text = UserSettings.ScanSettings.LoginSettings.Password;
            chkAutoLogin.Checked = UserSettings.ScanSettings.AutoLogin;

            TelvoDexager.Instance.PopulateDataProviders(cmbDataProvider, UserSettings.ChartSettings.LoginSettings.DataProvider);
        }

        private void cmbDataProvider_SelectedIndexChanged(object sender, EventArgs e)
        {
            ChartSettings chartSettings;
            UserSettings.LoadChartSettings(cmbDataProvider.Text, out chartSettings);
            txtDataUserId.Text = chartSettings.LoginSettings.DataUserId;
            txtDataPassword.Text = chartSettings.LoginSettings.DataPassword;

            // None needs no login; CysaTro and OmniData use the scan login.
            bool ownLogin = UsesOwnLogin(cmbDataProvider.Text);
            txtDataUserId.Enabled = ownLogin;
            txtDataPassword.Enabled = ownLogin;
        }

        internal static bool UsesOwnLogin(string dataProvider)
        {
            return string.Compare(dataProvider, "None", true) != 0 &&
                   string.Compare(dataProvider, "CysaTro", true) != 0 &&
                   string.Compare(dataProvider, "OmniData", true) != 0;
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            ScanSettings scanSettings = new ScanSettings();
            scanSettings.LoginSettings.UserId = txtUserId.Text.Trim();
            scanSettings.LoginSettings.Password = txtPassword.Text;
            scanSettings.AutoLogin = chkAutoLogin.Checked;

            ChartSettings chartSettings = new ChartSettings();
            chartSettings.LoginSettings.DataProvider = cmbDataProvider.Text;
            if (UsesOwnLogin(cmbDataProvider.Text))
            {
                chartSettings.LoginSettings.DataUserId = txtDataUserId.Text.Trim();
                chartSettings.LoginSettings.DataPassword = txtDataPassword.Text;
            }
            else
            {
                chartSettings.LoginSettings.DataUserId = scanSettings.LoginSettings.UserId;
                chartSettings.LoginSettings.DataPassword = scanSettings.LoginSettings.Password;
            }
            chartSettings.AutoUpdateChartsInterval = UserSettings.ChartSettings.AutoUpdateChartsInterval;

            if (scanSettings.HasEmptyFields() || chartSettings.HasEmptyFields())
            {
                MessageBox.Show(this, modLocalize.TL("Please enter a user id and password."), Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }

            SaveLogin(scanSettings, chartSettings);

            DialogResult = DialogResult.OK;
            Close();
        }

        /// <summary>
        /// Makes the settings current and saves them. A provider that uses the scan login keeps it in memory only: the
        /// scan password is written to the file only with auto login.
        /// </summary>
        internal static void SaveLogin(ScanSettings scanSettings, ChartSettings chartSettings)
        {
            UserSettings.ScanSettings = scanSettings;
            UserSettings.SaveScanSettings();

            UserSettings.ChartSettings = chartSettings;
            if (UsesOwnLogin(chartSettings.LoginSettings.DataProvider))
            {
                UserSettings.SaveChartSettings();
                return;
            }
            ChartSettings saved = new ChartSettings();
            saved.LoginSettings.DataProvider = chartSettings.LoginSettings.DataProvider;
            saved.LoginSettings.DataUserId = string.Empty;
            saved.LoginSettings.DataPassword = string.Empty;
            saved.AutoUpdateChartsInterval = chartSettings.AutoUpdateChartsInterval;
            UserSettings.ChartSettings = saved;
            UserSettings.SaveChartSettings();
            UserSettings.ChartSettings = chartSettings;
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            DialogResult = DialogResult.Cancel;
            Close();
        }
    }
}
