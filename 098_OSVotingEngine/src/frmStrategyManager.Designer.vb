Partial Class frmStrategyManager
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
    Friend WithEvents lblctlBlockSystemRanking1 As System.Windows.Forms.Label
    Friend WithEvents lblctlBlockVoting1 As System.Windows.Forms.Label
    Friend WithEvents fraSignals As System.Windows.Forms.GroupBox
    Friend WithEvents chkExitOnReversingSignals As System.Windows.Forms.CheckBox
    Friend WithEvents chkUseReinforcingSignals As System.Windows.Forms.CheckBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblctlBlockSystemRanking1 = New System.Windows.Forms.Label
        Me.lblctlBlockVoting1 = New System.Windows.Forms.Label
        Me.fraSignals = New System.Windows.Forms.GroupBox
        Me.chkExitOnReversingSignals = New System.Windows.Forms.CheckBox
        Me.chkUseReinforcingSignals = New System.Windows.Forms.CheckBox
        Me.fraSignals.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.Location = New System.Drawing.Point(600, 356)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(64, 24)
        Me.cmdOK.TabIndex = 5
        Me.cmdOK.Text = "&OK"
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(528, 356)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(64, 24)
        Me.cmdCancel.TabIndex = 4
        Me.cmdCancel.Text = "&Cancel"
        '
        'lblctlBlockSystemRanking1
        '
        Me.lblctlBlockSystemRanking1.Location = New System.Drawing.Point(4, 4)
        Me.lblctlBlockSystemRanking1.Name = "lblctlBlockSystemRanking1"
        Me.lblctlBlockSystemRanking1.Size = New System.Drawing.Size(280, 254)
        Me.lblctlBlockSystemRanking1.TabIndex = 0
        Me.lblctlBlockSystemRanking1.Text = "ctlBlockSystemRanking1"
        Me.lblctlBlockSystemRanking1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblctlBlockSystemRanking1.Visible = False
        '
        'lblctlBlockVoting1
        '
        Me.lblctlBlockVoting1.Location = New System.Drawing.Point(288, 4)
        Me.lblctlBlockVoting1.Name = "lblctlBlockVoting1"
        Me.lblctlBlockVoting1.Size = New System.Drawing.Size(380, 344)
        Me.lblctlBlockVoting1.TabIndex = 1
        Me.lblctlBlockVoting1.Text = "ctlBlockVoting1"
        Me.lblctlBlockVoting1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblctlBlockVoting1.Visible = False
        '
        'fraSignals
        '
        Me.fraSignals.Controls.Add(Me.chkExitOnReversingSignals)
        Me.fraSignals.Controls.Add(Me.chkUseReinforcingSignals)
        Me.fraSignals.Location = New System.Drawing.Point(4, 264)
        Me.fraSignals.Name = "fraSignals"
        Me.fraSignals.Size = New System.Drawing.Size(280, 64)
        Me.fraSignals.TabIndex = 2
        Me.fraSignals.TabStop = False
        Me.fraSignals.Text = "Signals"
        '
        'chkExitOnReversingSignals
        '
        Me.chkExitOnReversingSignals.Location = New System.Drawing.Point(8, 16)
        Me.chkExitOnReversingSignals.Name = "chkExitOnReversingSignals"
        Me.chkExitOnReversingSignals.Size = New System.Drawing.Size(264, 20)
        Me.chkExitOnReversingSignals.TabIndex = 0
        Me.chkExitOnReversingSignals.Text = "Exit on reversing signals"
        '
        'chkUseReinforcingSignals
        '
        Me.chkUseReinforcingSignals.Location = New System.Drawing.Point(8, 38)
        Me.chkUseReinforcingSignals.Name = "chkUseReinforcingSignals"
        Me.chkUseReinforcingSignals.Size = New System.Drawing.Size(264, 20)
        Me.chkUseReinforcingSignals.TabIndex = 1
        Me.chkUseReinforcingSignals.Text = "Use reinforcing signals"
        '
        'frmStrategyManager
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(672, 386)
        Me.Controls.Add(Me.fraSignals)
        Me.Controls.Add(Me.lblctlBlockVoting1)
        Me.Controls.Add(Me.lblctlBlockSystemRanking1)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmStrategyManager"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Strategy Manager"
        Me.fraSignals.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
