Partial Class frmBlockClassicConfirmation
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
	Friend WithEvents lblctlBlockSystemTesting1 As System.Windows.Forms.Label
	Friend WithEvents lblctlBlockConfirmation1 As System.Windows.Forms.Label
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Me.cmdCancel = New System.Windows.Forms.Button
		Me.cmdOK = New System.Windows.Forms.Button
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
		Me.lblctlBlockSystemTesting1 = New System.Windows.Forms.Label
		Me.lblctlBlockConfirmation1 = New System.Windows.Forms.Label
		Me.SuspendLayout()
		'
		'cmdCancel
		'
		Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.cmdCancel.Location = New System.Drawing.Point(597, 441)
		Me.cmdCancel.Name = "cmdCancel"
		Me.cmdCancel.Size = New System.Drawing.Size(64, 24)
		Me.cmdCancel.TabIndex = 1
		Me.cmdCancel.Text = "&Cancel"
		'
		'cmdOK
		'
		Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.cmdOK.Location = New System.Drawing.Point(669, 441)
		Me.cmdOK.Name = "cmdOK"
		Me.cmdOK.Size = New System.Drawing.Size(64, 24)
		Me.cmdOK.TabIndex = 0
		Me.cmdOK.Text = "&OK"
		'
		'lblctlBlockSystemTesting1
		'
		Me.lblctlBlockSystemTesting1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
					Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.lblctlBlockSystemTesting1.Location = New System.Drawing.Point(0, 80)
		Me.lblctlBlockSystemTesting1.Name = "lblctlBlockSystemTesting1"
		Me.lblctlBlockSystemTesting1.Size = New System.Drawing.Size(738, 393)
		Me.lblctlBlockSystemTesting1.TabIndex = 4
		Me.lblctlBlockSystemTesting1.Text = "ctlBlockSystemTesting1"
		Me.lblctlBlockSystemTesting1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		Me.lblctlBlockSystemTesting1.Visible = False
		'
		'lblctlBlockConfirmation1
		'
		Me.lblctlBlockConfirmation1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.lblctlBlockConfirmation1.Location = New System.Drawing.Point(0, 0)
		Me.lblctlBlockConfirmation1.Name = "lblctlBlockConfirmation1"
		Me.lblctlBlockConfirmation1.Size = New System.Drawing.Size(738, 80)
		Me.lblctlBlockConfirmation1.TabIndex = 5
		Me.lblctlBlockConfirmation1.Text = "ctlBlockConfirmation1"
		Me.lblctlBlockConfirmation1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		Me.lblctlBlockConfirmation1.Visible = False
		'
		'frmBlockClassicConfirmation
		'
		Me.AcceptButton = Me.cmdOK
		Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
		Me.CancelButton = Me.cmdCancel
		Me.ClientSize = New System.Drawing.Size(738, 470)
		Me.Controls.Add(Me.cmdCancel)
		Me.Controls.Add(Me.cmdOK)
		Me.Controls.Add(Me.lblctlBlockConfirmation1)
		Me.Controls.Add(Me.lblctlBlockSystemTesting1)
		Me.MinimumSize = New System.Drawing.Size(746, 443)
		Me.Name = "frmBlockClassicConfirmation"
		Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
		Me.Text = "Confirmation Settings"
		Me.ResumeLayout(False)

	End Sub

End Class
