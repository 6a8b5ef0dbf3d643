<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmMsgBox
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
    Public WithEvents tmrElapsed As System.Windows.Forms.Timer
    Public WithEvents cmdOK As System.Windows.Forms.Button
	Public WithEvents lblElapsed As System.Windows.Forms.Label
	Public WithEvents lblMessage As System.Windows.Forms.Label
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmMsgBox))
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
		Me.tmrElapsed = New System.Windows.Forms.Timer(components)
		Me.cmdOK = New System.Windows.Forms.Button
		Me.lblElapsed = New System.Windows.Forms.Label
		Me.lblMessage = New System.Windows.Forms.Label
		Me.SuspendLayout()
		Me.tmrElapsed.Enabled = True
		Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
		Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
		Me.cmdOK.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
		Me.cmdOK.Location = New System.Drawing.Point(192, 176)
		Me.cmdOK.Name = "cmdOK"
		Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cmdOK.Size = New System.Drawing.Size(97, 25)
		Me.cmdOK.TabIndex = 0
		Me.cmdOK.Text = "&OK"
		Me.lblElapsed.BackColor = System.Drawing.SystemColors.Control
		Me.lblElapsed.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblElapsed.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblElapsed.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblElapsed.Location = New System.Drawing.Point(432, 184)
		Me.lblElapsed.Name = "lblElapsed"
		Me.lblElapsed.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblElapsed.Size = New System.Drawing.Size(17, 17)
		Me.lblElapsed.TabIndex = 2
		Me.lblElapsed.Text = "0"
		Me.lblMessage.BackColor = System.Drawing.SystemColors.Control
		Me.lblMessage.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblMessage.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblMessage.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblMessage.Location = New System.Drawing.Point(8, 8)
		Me.lblMessage.Name = "lblMessage"
		Me.lblMessage.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblMessage.Size = New System.Drawing.Size(441, 113)
		Me.lblMessage.TabIndex = 1
		Me.lblMessage.Text = "Message"
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.ClientSize = New System.Drawing.Size(460, 211)
		Me.Controls.Add(Me.cmdOK)
		Me.Controls.Add(Me.lblElapsed)
		Me.Controls.Add(Me.lblMessage)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.Location = New System.Drawing.Point(4, 23)
		Me.Name = "frmMsgBox"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = "Form1"
		Me.ResumeLayout(False)
	End Sub
#End Region 
End Class
