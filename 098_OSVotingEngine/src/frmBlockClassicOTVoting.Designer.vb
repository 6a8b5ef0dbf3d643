Partial Class frmBlockClassicOTVoting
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents lblctlBlockVoting1 As System.Windows.Forms.Label
    Friend WithEvents lblctlAdvisorFiltering1 As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblctlBlockVoting1 = New System.Windows.Forms.Label
        Me.lblctlAdvisorFiltering1 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.Location = New System.Drawing.Point(320, 508)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(64, 24)
        Me.cmdOK.TabIndex = 3
        Me.cmdOK.Text = "&OK"
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(248, 508)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(64, 24)
        Me.cmdCancel.TabIndex = 2
        Me.cmdCancel.Text = "&Cancel"
        '
        'lblctlBlockVoting1
        '
        Me.lblctlBlockVoting1.Location = New System.Drawing.Point(4, 4)
        Me.lblctlBlockVoting1.Name = "lblctlBlockVoting1"
        Me.lblctlBlockVoting1.Size = New System.Drawing.Size(380, 344)
        Me.lblctlBlockVoting1.TabIndex = 0
        Me.lblctlBlockVoting1.Text = "ctlBlockVoting1"
        Me.lblctlBlockVoting1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblctlBlockVoting1.Visible = False
        '
        'lblctlAdvisorFiltering1
        '
        Me.lblctlAdvisorFiltering1.Location = New System.Drawing.Point(4, 356)
        Me.lblctlAdvisorFiltering1.Name = "lblctlAdvisorFiltering1"
        Me.lblctlAdvisorFiltering1.Size = New System.Drawing.Size(380, 144)
        Me.lblctlAdvisorFiltering1.TabIndex = 1
        Me.lblctlAdvisorFiltering1.Text = "ctlAdvisorFiltering1"
        Me.lblctlAdvisorFiltering1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblctlAdvisorFiltering1.Visible = False
        '
        'frmBlockClassicOTVoting
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(388, 538)
        Me.Controls.Add(Me.lblctlBlockVoting1)
        Me.Controls.Add(Me.lblctlAdvisorFiltering1)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmBlockClassicOTVoting"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Vote"
        Me.ResumeLayout(False)

    End Sub

End Class
