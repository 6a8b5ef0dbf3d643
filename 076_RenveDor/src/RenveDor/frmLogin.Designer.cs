namespace RenveDor
{
	partial class frmLogin
	{
		private System.ComponentModel.IContainer components = null;

		private System.Windows.Forms.GroupBox grpScans;
		private System.Windows.Forms.Label lblUserId;
		private System.Windows.Forms.TextBox txtUserId;
		private System.Windows.Forms.Label lblPassword;
		private System.Windows.Forms.TextBox txtPassword;
		private System.Windows.Forms.CheckBox chkAutoLogin;
		private System.Windows.Forms.GroupBox grpCharts;
		private System.Windows.Forms.Label lblDataProvider;
		private System.Windows.Forms.ComboBox cmbDataProvider;
		private System.Windows.Forms.Label lblDataUserId;
		private System.Windows.Forms.TextBox txtDataUserId;
		private System.Windows.Forms.Label lblDataPassword;
		private System.Windows.Forms.TextBox txtDataPassword;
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
			this.grpScans = new System.Windows.Forms.GroupBox();
			this.lblUserId = new System.Windows.Forms.Label();
			this.txtUserId = new System.Windows.Forms.TextBox();
			this.lblPassword = new System.Windows.Forms.Label();
			this.txtPassword = new System.Windows.Forms.TextBox();
			this.chkAutoLogin = new System.Windows.Forms.CheckBox();
			this.grpCharts = new System.Windows.Forms.GroupBox();
			this.lblDataProvider = new System.Windows.Forms.Label();
			this.cmbDataProvider = new System.Windows.Forms.ComboBox();
			this.lblDataUserId = new System.Windows.Forms.Label();
			this.txtDataUserId = new System.Windows.Forms.TextBox();
			this.lblDataPassword = new System.Windows.Forms.Label();
			this.txtDataPassword = new System.Windows.Forms.TextBox();
			this.btnOK = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.grpScans.SuspendLayout();
			this.grpCharts.SuspendLayout();
			this.SuspendLayout();
			// 
			// grpScans
			// 
			this.grpScans.Controls.Add(this.lblUserId);
			this.grpScans.Controls.Add(this.txtUserId);
			this.grpScans.Controls.Add(this.lblPassword);
			this.grpScans.Controls.Add(this.txtPassword);
			this.grpScans.Controls.Add(this.chkAutoLogin);
			this.grpScans.Location = new System.Drawing.Point(12, 12);
			this.grpScans.Name = "grpScans";
			this.grpScans.Size = new System.Drawing.Size(310, 108);
			this.grpScans.TabIndex = 0;
			this.grpScans.TabStop = false;
			this.grpScans.Text = "CysaTro Login";
			// 
			// lblUserId
			// 
			this.lblUserId.AutoSize = true;
			this.lblUserId.Location = new System.Drawing.Point(10, 24);
			this.lblUserId.Name = "lblUserId";
			this.lblUserId.Text = "User Id:";
			// 
			// txtUserId
			// 
			this.txtUserId.Location = new System.Drawing.Point(110, 21);
			this.txtUserId.Name = "txtUserId";
			this.txtUserId.Size = new System.Drawing.Size(185, 20);
			this.txtUserId.TabIndex = 1;
			// 
			// lblPassword
			// 
			this.lblPassword.AutoSize = true;
			this.lblPassword.Location = new System.Drawing.Point(10, 50);
			this.lblPassword.Name = "lblPassword";
			this.lblPassword.Text = "Password:";
			// 
			// txtPassword
			// 
			this.txtPassword.Location = new System.Drawing.Point(110, 47);
			this.txtPassword.Name = "txtPassword";
			this.txtPassword.PasswordChar = '*';
			this.txtPassword.Size = new System.Drawing.Size(185, 20);
			this.txtPassword.TabIndex = 2;
			// 
			// chkAutoLogin
			// 
			this.chkAutoLogin.AutoSize = true;
			this.chkAutoLogin.Location = new System.Drawing.Point(110, 76);
			this.chkAutoLogin.Name = "chkAutoLogin";
			this.chkAutoLogin.TabIndex = 3;
			this.chkAutoLogin.Text = "Log in automatically";
			// 
			// grpCharts
			// 
			this.grpCharts.Controls.Add(this.lblDataProvider);
			this.grpCharts.Controls.Add(this.cmbDataProvider);
			this.grpCharts.Controls.Add(this.lblDataUserId);
			this.grpCharts.Controls.Add(this.txtDataUserId);
			this.grpCharts.Controls.Add(this.lblDataPassword);
			this.grpCharts.Controls.Add(this.txtDataPassword);
			this.grpCharts.Location = new System.Drawing.Point(12, 128);
			this.grpCharts.Name = "grpCharts";
			this.grpCharts.Size = new System.Drawing.Size(310, 108);
			this.grpCharts.TabIndex = 4;
			this.grpCharts.TabStop = false;
			this.grpCharts.Text = "Chart Data";
			// 
			// lblDataProvider
			// 
			this.lblDataProvider.AutoSize = true;
			this.lblDataProvider.Location = new System.Drawing.Point(10, 24);
			this.lblDataProvider.Name = "lblDataProvider";
			this.lblDataProvider.Text = "Data Provider:";
			// 
			// cmbDataProvider
			// 
			this.cmbDataProvider.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cmbDataProvider.Location = new System.Drawing.Point(110, 21);
			this.cmbDataProvider.Name = "cmbDataProvider";
			this.cmbDataProvider.Size = new System.Drawing.Size(185, 21);
			this.cmbDataProvider.TabIndex = 5;
			this.cmbDataProvider.SelectedIndexChanged += new System.EventHandler(this.cmbDataProvider_SelectedIndexChanged);
			// 
			// lblDataUserId
			// 
			this.lblDataUserId.AutoSize = true;
			this.lblDataUserId.Location = new System.Drawing.Point(10, 50);
			this.lblDataUserId.Name = "lblDataUserId";
			this.lblDataUserId.Text = "User Id:";
			// 
			// txtDataUserId
			// 
			this.txtDataUserId.Location = new System.Drawing.Point(110, 47);
			this.txtDataUserId.Name = "txtDataUserId";
			this.txtDataUserId.Size = new System.Drawing.Size(185, 20);
			this.txtDataUserId.TabIndex = 6;
			// 
			// lblDataPassword
			// 
			this.lblDataPassword.AutoSize = true;
			this.lblDataPassword.Location = new System.Drawing.Point(10, 76);
			this.lblDataPassword.Name = "lblDataPassword";
			this.lblDataPassword.Text = "Password:";
			// 
			// txtDataPassword
			// 
			this.txtDataPassword.Location = new System.Drawing.Point(110, 73);
			this.txtDataPassword.Name = "txtDataPassword";
			this.txtDataPassword.PasswordChar = '*';
			this.txtDataPassword.Size = new System.Drawing.Size(185, 20);
			this.txtDataPassword.TabIndex = 7;
			// 
			// btnOK
			// 
			this.btnOK.Location = new System.Drawing.Point(166, 246);
			this.btnOK.Name = "btnOK";
			this.btnOK.Size = new System.Drawing.Size(75, 23);
			this.btnOK.TabIndex = 8;
			this.btnOK.Text = "OK";
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			// 
			// btnCancel
			// 
			this.btnCancel.Location = new System.Drawing.Point(247, 246);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new System.Drawing.Size(75, 23);
			this.btnCancel.TabIndex = 9;
			this.btnCancel.Text = "Cancel";
			this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
			// 
			// frmLogin
			// 
			this.AcceptButton = this.btnOK;
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(334, 281);
			this.Controls.Add(this.grpScans);
			this.Controls.Add(this.grpCharts);
			this.Controls.Add(this.btnOK);
			this.Controls.Add(this.btnCancel);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "frmLogin";
			this.ShowInTaskbar = true;
			this.Text = "CysaTro Login";
			this.Load += new System.EventHandler(this.frmLogin_Load);
			this.grpScans.ResumeLayout(false);
			this.grpScans.PerformLayout();
			this.grpCharts.ResumeLayout(false);
			this.grpCharts.PerformLayout();
			this.ResumeLayout(false);
		}

		#endregion
	}
}
