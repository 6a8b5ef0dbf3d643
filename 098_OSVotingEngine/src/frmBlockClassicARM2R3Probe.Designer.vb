Partial Class frmBlockClassicARM2R3Probe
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
    Friend WithEvents lblctlBlockARM2R3Probe1 As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.cmdOK = New System.Windows.Forms.Button
        Me.lblctlBlockVotingProbe1 = New System.Windows.Forms.Label
        Me.lblctlBlockARM2R3Probe1 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.Location = New System.Drawing.Point(332, 556)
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
        'lblctlBlockARM2R3Probe1
        '
        Me.lblctlBlockARM2R3Probe1.Location = New System.Drawing.Point(4, 444)
        Me.lblctlBlockARM2R3Probe1.Name = "lblctlBlockARM2R3Probe1"
        Me.lblctlBlockARM2R3Probe1.Size = New System.Drawing.Size(304, 104)
        Me.lblctlBlockARM2R3Probe1.TabIndex = 1
        Me.lblctlBlockARM2R3Probe1.Text = "ctlBlockARM2R3Probe1"
        Me.lblctlBlockARM2R3Probe1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblctlBlockARM2R3Probe1.Visible = False
        '
        'frmBlockClassicARM2R3Probe
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(400, 586)
        Me.Controls.Add(Me.lblctlBlockVotingProbe1)
        Me.Controls.Add(Me.lblctlBlockARM2R3Probe1)
        Me.Controls.Add(Me.cmdOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmBlockClassicARM2R3Probe"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "ARM2 Release 3 Vote Probe"
        Me.ResumeLayout(False)

    End Sub

End Class
