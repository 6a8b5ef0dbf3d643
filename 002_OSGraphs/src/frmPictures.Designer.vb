<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPictures
#Region "Windows Form Designer generated code "
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Public WithEvents picAlertDisabled As System.Windows.Forms.PictureBox
	Public WithEvents picAlertEnabled As System.Windows.Forms.PictureBox
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmPictures))
		Me.components = New System.ComponentModel.Container()
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
		Me.ToolTip1.Active = True
		Me.picAlertDisabled = New System.Windows.Forms.PictureBox
		Me.picAlertEnabled = New System.Windows.Forms.PictureBox
		Me.Text = "Graph Pictures"
		Me.ClientSize = New System.Drawing.Size(208, 22)
		Me.Location = New System.Drawing.Point(4, 23)
		Me.StartPosition = System.Windows.Forms.FormStartPosition.WindowsDefaultLocation
		Me.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
		Me.ControlBox = True
		Me.Enabled = True
		Me.KeyPreview = False
		Me.MaximizeBox = True
		Me.MinimizeBox = True
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.ShowInTaskbar = True
		Me.HelpButton = False
		Me.WindowState = System.Windows.Forms.FormWindowState.Normal
		Me.Name = "frmPictures"
		Me.picAlertDisabled.BackColor = System.Drawing.SystemColors.Window
		Me.picAlertDisabled.ForeColor = System.Drawing.SystemColors.WindowText
		Me.picAlertDisabled.Size = New System.Drawing.Size(15, 15)
		Me.picAlertDisabled.Location = New System.Drawing.Point(16, 0)
		Me.picAlertDisabled.Image = CType(resources.GetObject("picAlertDisabled.Image"), System.Drawing.Image)
		Me.picAlertDisabled.TabIndex = 1
		Me.picAlertDisabled.Visible = False
		Me.picAlertDisabled.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.picAlertDisabled.Dock = System.Windows.Forms.DockStyle.None
		Me.picAlertDisabled.CausesValidation = True
		Me.picAlertDisabled.Enabled = True
		Me.picAlertDisabled.Cursor = System.Windows.Forms.Cursors.Default
		Me.picAlertDisabled.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.picAlertDisabled.TabStop = True
		Me.picAlertDisabled.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
		Me.picAlertDisabled.BorderStyle = System.Windows.Forms.BorderStyle.None
		Me.picAlertDisabled.Name = "picAlertDisabled"
		Me.picAlertEnabled.BackColor = System.Drawing.SystemColors.Window
		Me.picAlertEnabled.ForeColor = System.Drawing.SystemColors.WindowText
		Me.picAlertEnabled.Size = New System.Drawing.Size(14, 14)
		Me.picAlertEnabled.Location = New System.Drawing.Point(0, 0)
		Me.picAlertEnabled.Image = CType(resources.GetObject("picAlertEnabled.Image"), System.Drawing.Image)
		Me.picAlertEnabled.TabIndex = 0
		Me.picAlertEnabled.Visible = False
		Me.picAlertEnabled.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.picAlertEnabled.Dock = System.Windows.Forms.DockStyle.None
		Me.picAlertEnabled.CausesValidation = True
		Me.picAlertEnabled.Enabled = True
		Me.picAlertEnabled.Cursor = System.Windows.Forms.Cursors.Default
		Me.picAlertEnabled.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.picAlertEnabled.TabStop = True
		Me.picAlertEnabled.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
		Me.picAlertEnabled.BorderStyle = System.Windows.Forms.BorderStyle.None
		Me.picAlertEnabled.Name = "picAlertEnabled"
		Me.Controls.Add(picAlertDisabled)
		Me.Controls.Add(picAlertEnabled)
	End Sub
#End Region
End Class
