Partial Class frmBlockClassicOTVotingProbe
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
    Friend WithEvents lblctlBlockVotingProbe1 As System.Windows.Forms.Label
    Friend WithEvents lblctlBlockAdvisorFilteringProbe1 As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.cmdOK = New System.Windows.Forms.Button
        Me.lblctlBlockVotingProbe1 = New System.Windows.Forms.Label
        Me.lblctlBlockAdvisorFilteringProbe1 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.Location = New System.Drawing.Point(332, 516)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(64, 24)
        Me.cmdOK.TabIndex = 3
        Me.cmdOK.Text = "&OK"
        '
        'lblctlBlockVotingProbe1
        '
        Me.lblctlBlockVotingProbe1.Location = New System.Drawing.Point(4, 4)
        Me.lblctlBlockVotingProbe1.Name = "lblctlBlockVotingProbe1"
        Me.lblctlBlockVotingProbe1.Size = New System.Drawing.Size(392, 432)
        Me.lblctlBlockVotingProbe1.TabIndex = 0
        Me.lblctlBlockVotingProbe1.Text = "ctlBlockVotingProbe1"
        Me.lblctlBlockVotingProbe1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblctlBlockVotingProbe1.Visible = False
        '
        'lblctlBlockAdvisorFilteringProbe1
        '
        Me.lblctlBlockAdvisorFilteringProbe1.Location = New System.Drawing.Point(4, 444)
        Me.lblctlBlockAdvisorFilteringProbe1.Name = "lblctlBlockAdvisorFilteringProbe1"
        Me.lblctlBlockAdvisorFilteringProbe1.Size = New System.Drawing.Size(320, 64)
        Me.lblctlBlockAdvisorFilteringProbe1.TabIndex = 1
        Me.lblctlBlockAdvisorFilteringProbe1.Text = "ctlBlockAdvisorFilteringProbe1"
        Me.lblctlBlockAdvisorFilteringProbe1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblctlBlockAdvisorFilteringProbe1.Visible = False
        '
        'frmBlockClassicOTVotingProbe
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(400, 546)
        Me.Controls.Add(Me.lblctlBlockVotingProbe1)
        Me.Controls.Add(Me.lblctlBlockAdvisorFilteringProbe1)
        Me.Controls.Add(Me.cmdOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmBlockClassicOTVotingProbe"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Vote Probe"
        Me.ResumeLayout(False)

    End Sub

End Class
