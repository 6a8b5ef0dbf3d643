Option Explicit On
Imports EldeLin

Partial Class frmBlockConsensusSettings
    Private components As System.ComponentModel.IContainer

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
#Region "Windows Form Designer generated code "
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdReset = New System.Windows.Forms.Button()
        Me.chkRetrain = New System.Windows.Forms.CheckBox()
        Me.lblctlAIEditor = New System.Windows.Forms.Label()
        Me.lblctlAITarget = New System.Windows.Forms.Label()
        Me.lblctlMatrixSettings = New System.Windows.Forms.Label()
        Me.chkCollect = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(731, 315)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(64, 24)
        Me.cmdCancel.TabIndex = 1
        Me.cmdCancel.Text = "&Cancel"
        Me.ToolTip1.SetToolTip(Me.cmdCancel, "Cancel any changes made")
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.Location = New System.Drawing.Point(803, 315)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(64, 24)
        Me.cmdOK.TabIndex = 0
        Me.cmdOK.Text = "&OK"
        Me.ToolTip1.SetToolTip(Me.cmdOK, "Accept the changes")
        '
        'cmdReset
        '
        Me.cmdReset.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdReset.Location = New System.Drawing.Point(603, 315)
        Me.cmdReset.Name = "cmdReset"
        Me.cmdReset.Size = New System.Drawing.Size(64, 24)
        Me.cmdReset.TabIndex = 2
        Me.cmdReset.Text = "Reset"
        '
        'chkRetrain
        '
        Me.chkRetrain.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkRetrain.Location = New System.Drawing.Point(479, 319)
        Me.chkRetrain.Name = "chkRetrain"
        Me.chkRetrain.Size = New System.Drawing.Size(68, 16)
        Me.chkRetrain.TabIndex = 3
        Me.chkRetrain.Text = "Train NN"
        '
        'lblctlAIEditor
        '
        Me.lblctlAIEditor.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblctlAIEditor.Location = New System.Drawing.Point(4, 153)
        Me.lblctlAIEditor.Name = "lblctlAIEditor"
        Me.lblctlAIEditor.Size = New System.Drawing.Size(467, 202)
        Me.lblctlAIEditor.TabIndex = 5
        Me.lblctlAIEditor.Text = "lblctlAIEditor"
        Me.lblctlAIEditor.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblctlAIEditor.Visible = False
        '
        'lblctlAITarget
        '
        Me.lblctlAITarget.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblctlAITarget.Location = New System.Drawing.Point(4, 0)
        Me.lblctlAITarget.Name = "lblctlAITarget"
        Me.lblctlAITarget.Size = New System.Drawing.Size(469, 153)
        Me.lblctlAITarget.TabIndex = 4
        Me.lblctlAITarget.Text = "lblctlAITarget"
        Me.lblctlAITarget.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblctlAITarget.Visible = False
        '
        'lblctlMatrixSettings
        '
        Me.lblctlMatrixSettings.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblctlMatrixSettings.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblctlMatrixSettings.Location = New System.Drawing.Point(472, 0)
        Me.lblctlMatrixSettings.Name = "lblctlMatrixSettings"
        Me.lblctlMatrixSettings.Size = New System.Drawing.Size(402, 311)
        Me.lblctlMatrixSettings.TabIndex = 6
        Me.lblctlMatrixSettings.Text = "ctlMatrixSettings1"
        Me.lblctlMatrixSettings.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblctlMatrixSettings.Visible = False
        '
        'chkCollect
        '
        Me.chkCollect.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkCollect.Location = New System.Drawing.Point(527, 319)
        Me.chkCollect.Name = "chkCollect"
        Me.chkCollect.Size = New System.Drawing.Size(60, 16)
        Me.chkCollect.TabIndex = 14
        Me.chkCollect.Text = "Collect"
        '
        'frmBlockConsensusSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.ClientSize = New System.Drawing.Size(875, 345)
        Me.Controls.Add(Me.chkCollect)
        Me.Controls.Add(Me.lblctlMatrixSettings)
        Me.Controls.Add(Me.lblctlAITarget)
        Me.Controls.Add(Me.lblctlAIEditor)
        Me.Controls.Add(Me.chkRetrain)
        Me.Controls.Add(Me.cmdReset)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.MinimumSize = New System.Drawing.Size(891, 383)
        Me.Name = "frmBlockConsensusSettings"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "Consensus Settings"
        Me.ResumeLayout(False)

    End Sub
#End Region

    Friend WithEvents ctlAIEditor1 As OSVotingEngine.ctlAIEditor = New OSVotingEngine.ctlAIEditor
    Friend ctlAITarget1 As OSVotingEngine.ctlAITarget = New OSVotingEngine.ctlAITarget
    Friend ctlMatrixSettings1 As OSConsensusMatrixSolver.ctlMatrixSettings = New OSConsensusMatrixSolver.ctlMatrixSettings
    Friend WithEvents cmdReset As System.Windows.Forms.Button
    Friend WithEvents chkRetrain As System.Windows.Forms.CheckBox
    Friend WithEvents lblctlAIEditor As System.Windows.Forms.Label
    Friend WithEvents lblctlAITarget As System.Windows.Forms.Label
    Friend WithEvents chkCollect As System.Windows.Forms.CheckBox
    Friend WithEvents lblctlMatrixSettings As System.Windows.Forms.Label
End Class
