namespace RenveDor
{
	partial class frmSettings
	{
		private System.ComponentModel.IContainer components = null;

		private System.Windows.Forms.TabControl tabSettings;
		private System.Windows.Forms.TabPage tabScans;
		private System.Windows.Forms.TabPage tabCharts;
		private System.Windows.Forms.TabPage tabAlerts;
		private System.Windows.Forms.TabPage tabDisplay;
		private System.Windows.Forms.Label lblUserId;
		private System.Windows.Forms.TextBox txtUserId;
		private System.Windows.Forms.Label lblPassword;
		private System.Windows.Forms.TextBox txtPassword;
		private System.Windows.Forms.CheckBox chkAutoLogin;
		private System.Windows.Forms.Label lblDataProvider;
		private System.Windows.Forms.ComboBox cmbDataProvider;
		private System.Windows.Forms.Label lblDataUserId;
		private System.Windows.Forms.TextBox txtDataUserId;
		private System.Windows.Forms.Label lblDataPassword;
		private System.Windows.Forms.TextBox txtDataPassword;
		private System.Windows.Forms.Label lblAutoUpdateInterval;
		private System.Windows.Forms.NumericUpDown numAutoUpdateInterval;
		private System.Windows.Forms.CheckBox chkAlertsEnabled;
		private System.Windows.Forms.RadioButton optSpeak;
		private System.Windows.Forms.ComboBox cmbVoice;
		private System.Windows.Forms.CheckBox chkSpeakScan;
		private System.Windows.Forms.RadioButton optSound;
		private System.Windows.Forms.TextBox txtAlertFile;
		private System.Windows.Forms.Button btnBrowseAlertFile;
		private System.Windows.Forms.CheckBox chkOnlyWhenNotActive;
		private System.Windows.Forms.Label lblMaxAlertInterval;
		private System.Windows.Forms.NumericUpDown numMaxAlertInterval;
		private System.Windows.Forms.CheckBox chkGradientRows;
		private System.Windows.Forms.Button btnOK;
		private System.Windows.Forms.Button btnCancel;

		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null)) {
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		#region Windows Form Designer generated code

		private void InitializeComponent()
		{
			this.tabSettings = new System.Windows.Forms.TabControl();
			this.tabScans = new System.Windows.Forms.TabPage();
			this.tabCharts = new System.Windows.Forms.TabPage();
			this.tabAlerts = new System.Windows.Forms.TabPage();
			this.tabDisplay = new System.Windows.Forms.TabPage();
			this.lblUserId = new System.Windows.Forms.Label();
			this.txtUserId = new System.Windows.Forms.TextBox();
			this.lblPassword = new System.Windows.Forms.Label();
			this.txtPassword = new System.Windows.Forms.TextBox();
			this.chkAutoLogin = new System.Windows.Forms.CheckBox();
			this.lblDataProvider = new System.Windows.Forms.Label();
			this.cmbDataProvider = new System.Windows.Forms.ComboBox();
			this.lblDataUserId = new System.Windows.Forms.Label();
			this.txtDataUserId = new System.Windows.Forms.TextBox();
			this.lblDataPassword = new System.Windows.Forms.Label();
			this.txtDataPassword = new System.Windows.Forms.TextBox();
			this.lblAutoUpdateInterval = new System.Windows.Forms.Label();
			this.numAutoUpdateInterval = new System.Windows.Forms.NumericUpDown();
			this.chkAlertsEnabled = new System.Windows.Forms.CheckBox();
			this.optSpeak = new System.Windows.Forms.RadioButton();
			this.cmbVoice = new System.Windows.Forms.ComboBox();
			this.chkSpeakScan = new System.Windows.Forms.CheckBox();
			this.optSound = new System.Windows.Forms.RadioButton();
			this.txtAlertFile = new System.Windows.Forms.TextBox();
			this.btnBrowseAlertFile = new System.Windows.Forms.Button();
			this.chkOnlyWhenNotActive = new System.Windows.Forms.CheckBox();
			this.lblMaxAlertInterval = new System.Windows.Forms.Label();
			this.numMaxAlertInterval = new System.Windows.Forms.NumericUpDown();
			this.chkGradientRows = new System.Windows.Forms.CheckBox();
			this.btnOK = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.tabSettings.SuspendLayout();
			this.SuspendLayout();
			// 
			// tabSettings
			// 
			this.tabSettings.Controls.Add(this.tabScans);
			this.tabSettings.Controls.Add(this.tabCharts);
			this.tabSettings.Controls.Add(this.tabAlerts);
			this.tabSettings.Controls.Add(this.tabDisplay);
			this.tabSettings.Location = new System.Drawing.Point(12, 12);
			this.tabSettings.Name = "tabSettings";
			this.tabSettings.SelectedIndex = 0;
			this.tabSettings.Size = new System.Drawing.Size(380, 200);
			this.tabSettings.TabIndex = 0;
			// 
			// tabScans
			// 
			this.tabScans.Controls.Add(this.lblUserId);
			this.tabScans.Controls.Add(this.txtUserId);
			this.tabScans.Controls.Add(this.lblPassword);
			this.tabScans.Controls.Add(this.txtPassword);
			this.tabScans.Controls.Add(this.chkAutoLogin);
			this.tabScans.Name = "tabScans";
			this.tabScans.Text = "Scans";
			this.tabScans.UseVisualStyleBackColor = true;
			// 
			// tabCharts
			// 
			this.tabCharts.Controls.Add(this.lblDataProvider);
			this.tabCharts.Controls.Add(this.cmbDataProvider);
			this.tabCharts.Controls.Add(this.lblDataUserId);
			this.tabCharts.Controls.Add(this.txtDataUserId);
			this.tabCharts.Controls.Add(this.lblDataPassword);
			this.tabCharts.Controls.Add(this.txtDataPassword);
			this.tabCharts.Controls.Add(this.lblAutoUpdateInterval);
			this.tabCharts.Controls.Add(this.numAutoUpdateInterval);
			this.tabCharts.Name = "tabCharts";
			this.tabCharts.Text = "Charts";
			this.tabCharts.UseVisualStyleBackColor = true;
			// 
			// tabAlerts
			// 
			this.tabAlerts.Controls.Add(this.chkAlertsEnabled);
			this.tabAlerts.Controls.Add(this.optSpeak);
			this.tabAlerts.Controls.Add(this.cmbVoice);
			this.tabAlerts.Controls.Add(this.chkSpeakScan);
			this.tabAlerts.Controls.Add(this.optSound);
			this.tabAlerts.Controls.Add(this.txtAlertFile);
			this.tabAlerts.Controls.Add(this.btnBrowseAlertFile);
			this.tabAlerts.Controls.Add(this.chkOnlyWhenNotActive);
			this.tabAlerts.Controls.Add(this.lblMaxAlertInterval);
			this.tabAlerts.Controls.Add(this.numMaxAlertInterval);
			this.tabAlerts.Name = "tabAlerts";
			this.tabAlerts.Text = "Alerts";
			this.tabAlerts.UseVisualStyleBackColor = true;
			// 
			// tabDisplay
			// 
			this.tabDisplay.Controls.Add(this.chkGradientRows);
			this.tabDisplay.Name = "tabDisplay";
			this.tabDisplay.Text = "Display";
			this.tabDisplay.UseVisualStyleBackColor = true;
			// 
			// lblUserId
			// 
			this.lblUserId.Location = new System.Drawing.Point(10, 16);
			this.lblUserId.Name = "lblUserId";
			this.lblUserId.AutoSize = true;
			this.lblUserId.Text = "User Id:";
			// 
			// txtUserId
			// 
			this.txtUserId.Location = new System.Drawing.Point(120, 13);
			this.txtUserId.Name = "txtUserId";
			this.txtUserId.Size = new System.Drawing.Size(185, 20);
			this.txtUserId.TabIndex = 1;
			// 
			// lblPassword
			// 
			this.lblPassword.Location = new System.Drawing.Point(10, 42);
			this.lblPassword.Name = "lblPassword";
			this.lblPassword.AutoSize = true;
			this.lblPassword.Text = "Password:";
			// 
			// txtPassword
			// 
			this.txtPassword.Location = new System.Drawing.Point(120, 39);
			this.txtPassword.Name = "txtPassword";
			this.txtPassword.Size = new System.Drawing.Size(185, 20);
			this.txtPassword.TabIndex = 2;
			this.txtPassword.PasswordChar = '*';
			// 
			// chkAutoLogin
			// 
			this.chkAutoLogin.Location = new System.Drawing.Point(120, 66);
			this.chkAutoLogin.Name = "chkAutoLogin";
			this.chkAutoLogin.TabIndex = 3;
			this.chkAutoLogin.AutoSize = true;
			this.chkAutoLogin.Text = "Log in automatically";
			// 
			// lblDataProvider
			// 
			this.lblDataProvider.Location = new System.Drawing.Point(10, 16);
			this.lblDataProvider.Name = "lblDataProvider";
			this.lblDataProvider.AutoSize = true;
			this.lblDataProvider.Text = "Data Provider:";
			// 
			// cmbDataProvider
			// 
			this.cmbDataProvider.Location = new System.Drawing.Point(120, 13);
			this.cmbDataProvider.Name = "cmbDataProvider";
			this.cmbDataProvider.Size = new System.Drawing.Size(185, 21);
			this.cmbDataProvider.TabIndex = 4;
			this.cmbDataProvider.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cmbDataProvider.SelectedIndexChanged += new System.EventHandler(this.cmbDataProvider_SelectedIndexChanged);
			// 
			// lblDataUserId
			// 
			this.lblDataUserId.Location = new System.Drawing.Point(10, 42);
			this.lblDataUserId.Name = "lblDataUserId";
			this.lblDataUserId.AutoSize = true;
			this.lblDataUserId.Text = "User Id:";
			// 
			// txtDataUserId
			// 
			this.txtDataUserId.Location = new System.Drawing.Point(120, 39);
			this.txtDataUserId.Name = "txtDataUserId";
			this.txtDataUserId.Size = new System.Drawing.Size(185, 20);
			this.txtDataUserId.TabIndex = 5;
			// 
			// lblDataPassword
			// 
			this.lblDataPassword.Location = new System.Drawing.Point(10, 68);
			this.lblDataPassword.Name = "lblDataPassword";
			this.lblDataPassword.AutoSize = true;
			this.lblDataPassword.Text = "Password:";
			// 
			// txtDataPassword
			// 
			this.txtDataPassword.Location = new System.Drawing.Point(120, 65);
			this.txtDataPassword.Name = "txtDataPassword";
			this.txtDataPassword.Size = new System.Drawing.Size(185, 20);
			this.txtDataPassword.TabIndex = 6;
			this.txtDataPassword.PasswordChar = '*';
			// 
			// lblAutoUpdateInterval
			// 
			this.lblAutoUpdateInterval.Location = new System.Drawing.Point(10, 94);
			this.lblAutoUpdateInterval.Name = "lblAutoUpdateInterval";
			this.lblAutoUpdateInterval.AutoSize = true;
			this.lblAutoUpdateInterval.Text = "Update charts every (s):";
			// 
			// numAutoUpdateInterval
			// 
			this.numAutoUpdateInterval.Location = new System.Drawing.Point(160, 91);
			this.numAutoUpdateInterval.Name = "numAutoUpdateInterval";
			this.numAutoUpdateInterval.Size = new System.Drawing.Size(60, 20);
			this.numAutoUpdateInterval.TabIndex = 7;
			this.numAutoUpdateInterval.Minimum = new decimal(new int[] { 1, 0, 0, 0 });
			this.numAutoUpdateInterval.Maximum = new decimal(new int[] { 3600, 0, 0, 0 });
			// 
			// chkAlertsEnabled
			// 
			this.chkAlertsEnabled.Location = new System.Drawing.Point(10, 10);
			this.chkAlertsEnabled.Name = "chkAlertsEnabled";
			this.chkAlertsEnabled.TabIndex = 8;
			this.chkAlertsEnabled.AutoSize = true;
			this.chkAlertsEnabled.Text = "Alert on new symbols";
			// 
			// optSpeak
			// 
			this.optSpeak.Location = new System.Drawing.Point(10, 34);
			this.optSpeak.Name = "optSpeak";
			this.optSpeak.TabIndex = 9;
			this.optSpeak.AutoSize = true;
			this.optSpeak.Text = "Speak the symbol with voice:";
			// 
			// cmbVoice
			// 
			this.cmbVoice.Location = new System.Drawing.Point(200, 32);
			this.cmbVoice.Name = "cmbVoice";
			this.cmbVoice.Size = new System.Drawing.Size(150, 21);
			this.cmbVoice.TabIndex = 10;
			// 
			// chkSpeakScan
			// 
			this.chkSpeakScan.Location = new System.Drawing.Point(28, 58);
			this.chkSpeakScan.Name = "chkSpeakScan";
			this.chkSpeakScan.TabIndex = 11;
			this.chkSpeakScan.AutoSize = true;
			this.chkSpeakScan.Text = "Speak the scan name";
			// 
			// optSound
			// 
			this.optSound.Location = new System.Drawing.Point(10, 82);
			this.optSound.Name = "optSound";
			this.optSound.TabIndex = 12;
			this.optSound.AutoSize = true;
			this.optSound.Text = "Play the sound file:";
			// 
			// txtAlertFile
			// 
			this.txtAlertFile.Location = new System.Drawing.Point(200, 80);
			this.txtAlertFile.Name = "txtAlertFile";
			this.txtAlertFile.Size = new System.Drawing.Size(120, 20);
			this.txtAlertFile.TabIndex = 13;
			// 
			// btnBrowseAlertFile
			// 
			this.btnBrowseAlertFile.Location = new System.Drawing.Point(324, 79);
			this.btnBrowseAlertFile.Name = "btnBrowseAlertFile";
			this.btnBrowseAlertFile.Size = new System.Drawing.Size(26, 22);
			this.btnBrowseAlertFile.TabIndex = 14;
			this.btnBrowseAlertFile.Text = "...";
			this.btnBrowseAlertFile.Click += new System.EventHandler(this.btnBrowseAlertFile_Click);
			// 
			// chkOnlyWhenNotActive
			// 
			this.chkOnlyWhenNotActive.Location = new System.Drawing.Point(10, 108);
			this.chkOnlyWhenNotActive.Name = "chkOnlyWhenNotActive";
			this.chkOnlyWhenNotActive.TabIndex = 15;
			this.chkOnlyWhenNotActive.AutoSize = true;
			this.chkOnlyWhenNotActive.Text = "Only alert when the window is not active";
			// 
			// lblMaxAlertInterval
			// 
			this.lblMaxAlertInterval.Location = new System.Drawing.Point(10, 134);
			this.lblMaxAlertInterval.Name = "lblMaxAlertInterval";
			this.lblMaxAlertInterval.AutoSize = true;
			this.lblMaxAlertInterval.Text = "At most one alert every (s):";
			// 
			// numMaxAlertInterval
			// 
			this.numMaxAlertInterval.Location = new System.Drawing.Point(200, 131);
			this.numMaxAlertInterval.Name = "numMaxAlertInterval";
			this.numMaxAlertInterval.Size = new System.Drawing.Size(60, 20);
			this.numMaxAlertInterval.TabIndex = 16;
			this.numMaxAlertInterval.Maximum = new decimal(new int[] { 3600, 0, 0, 0 });
			// 
			// chkGradientRows
			// 
			this.chkGradientRows.Location = new System.Drawing.Point(10, 10);
			this.chkGradientRows.Name = "chkGradientRows";
			this.chkGradientRows.TabIndex = 17;
			this.chkGradientRows.AutoSize = true;
			this.chkGradientRows.Text = "Gradient colors for the grid rows";
			// 
			// btnOK
			// 
			this.btnOK.Location = new System.Drawing.Point(236, 222);
			this.btnOK.Name = "btnOK";
			this.btnOK.Size = new System.Drawing.Size(75, 23);
			this.btnOK.TabIndex = 18;
			this.btnOK.Text = "OK";
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			// 
			// btnCancel
			// 
			this.btnCancel.Location = new System.Drawing.Point(317, 222);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new System.Drawing.Size(75, 23);
			this.btnCancel.TabIndex = 19;
			this.btnCancel.Text = "Cancel";
			this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
			// 
			// frmSettings
			// 
			this.AcceptButton = this.btnOK;
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(404, 257);
			this.Controls.Add(this.tabSettings);
			this.Controls.Add(this.btnOK);
			this.Controls.Add(this.btnCancel);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "frmSettings";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Settings";
			this.Load += new System.EventHandler(this.frmSettings_Load);
			this.tabSettings.ResumeLayout(false);
			this.ResumeLayout(false);
		}

		#endregion
	}
}
