Partial Class frmBlockClassicARM2R3Voting
	Inherits EldeLin.frmBase

	'Form overrides dispose to clean up the component list.
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not (components Is Nothing) Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub
	Friend WithEvents cmdCancel As System.Windows.Forms.Button
	Friend WithEvents cmdOK As System.Windows.Forms.Button

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
	Friend WithEvents lblctlBlockVoting1 As System.Windows.Forms.Label
	Friend WithEvents lblctlBlockARM2R31 As System.Windows.Forms.Label
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Me.cmdCancel = New System.Windows.Forms.Button()
		Me.cmdOK = New System.Windows.Forms.Button()
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
		Me.lblctlBlockVoting1 = New System.Windows.Forms.Label()
		Me.lblctlBlockARM2R31 = New System.Windows.Forms.Label()
		Me.SuspendLayout()
		'
		'cmdCancel
		'
		Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.cmdCancel.Location = New System.Drawing.Point(502, 188)
		Me.cmdCancel.Name = "cmdCancel"
		Me.cmdCancel.Size = New System.Drawing.Size(64, 24)
		Me.cmdCancel.TabIndex = 2
		Me.cmdCancel.Text = "&Cancel"
		'
		'cmdOK
		'
		Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.cmdOK.Location = New System.Drawing.Point(574, 188)
		Me.cmdOK.Name = "cmdOK"
		Me.cmdOK.Size = New System.Drawing.Size(64, 24)
		Me.cmdOK.TabIndex = 3
		Me.cmdOK.Text = "&OK"
		'
		'lblctlBlockVoting1
		'
		Me.lblctlBlockVoting1.Location = New System.Drawing.Point(4, 4)
		Me.lblctlBlockVoting1.Name = "lblctlBlockVoting1"
		Me.lblctlBlockVoting1.Size = New System.Drawing.Size(356, 180)
		Me.lblctlBlockVoting1.TabIndex = 4
		Me.lblctlBlockVoting1.Text = "ctlBlockVoting1"
		Me.lblctlBlockVoting1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		Me.lblctlBlockVoting1.Visible = False
		'
		'lblctlBlockARM2R31
		'
		Me.lblctlBlockARM2R31.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.lblctlBlockARM2R31.Location = New System.Drawing.Point(366, 6)
		Me.lblctlBlockARM2R31.Name = "lblctlBlockARM2R31"
		Me.lblctlBlockARM2R31.Size = New System.Drawing.Size(272, 173)
		Me.lblctlBlockARM2R31.TabIndex = 5
		Me.lblctlBlockARM2R31.Text = "ctlBlockARM2R31"
		Me.lblctlBlockARM2R31.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		Me.lblctlBlockARM2R31.Visible = False
		'
		'frmBlockClassicARM2R3Voting
		'
		Me.AcceptButton = Me.cmdOK
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.CancelButton = Me.cmdCancel
		Me.ClientSize = New System.Drawing.Size(643, 217)
		Me.Controls.Add(Me.lblctlBlockARM2R31)
		Me.Controls.Add(Me.lblctlBlockVoting1)
		Me.Controls.Add(Me.cmdCancel)
		Me.Controls.Add(Me.cmdOK)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "frmBlockClassicARM2R3Voting"
		Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "ARM2 Release 3 Voting"
		Me.ResumeLayout(False)

	End Sub

End Class
