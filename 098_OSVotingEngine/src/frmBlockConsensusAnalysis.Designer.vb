<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmBlockConsensusAnalysis
    Inherits EldeLin.frmBase

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents fraMatrixStats As System.Windows.Forms.GroupBox
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents mnuAdd As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuSystem As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMeasurement As System.Windows.Forms.MenuItem
    Friend WithEvents mnuBoolean As System.Windows.Forms.MenuItem
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents fraSettings As System.Windows.Forms.GroupBox
    Friend WithEvents cmbPlot As System.Windows.Forms.ComboBox
    Public WithEvents lblShowPlot As System.Windows.Forms.Label
    Friend WithEvents optShorts As System.Windows.Forms.RadioButton
    Friend WithEvents optLongs As System.Windows.Forms.RadioButton
    Friend WithEvents lblctlAIEditor As System.Windows.Forms.Label
    Friend WithEvents sbMainStatus As System.Windows.Forms.StatusBar
    Friend WithEvents StatusBarPanel1 As System.Windows.Forms.StatusBarPanel
    Public WithEvents lblShowMatrix As System.Windows.Forms.Label
    Friend WithEvents lblctlHistoPlot As System.Windows.Forms.Label
    Friend WithEvents mnuBinReport As System.Windows.Forms.ContextMenu
    Friend WithEvents lblctlAIStats As System.Windows.Forms.Label
    Friend WithEvents mnuReport As System.Windows.Forms.MenuItem

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.fraMatrixStats = New System.Windows.Forms.GroupBox()
        Me.lblctlHistoPlot = New System.Windows.Forms.Label()
        Me.mnuAdd = New System.Windows.Forms.ContextMenu()
        Me.mnuSystem = New System.Windows.Forms.MenuItem()
        Me.mnuMeasurement = New System.Windows.Forms.MenuItem()
        Me.mnuBoolean = New System.Windows.Forms.MenuItem()
        Me.lblShowMatrix = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.fraSettings = New System.Windows.Forms.GroupBox()
        Me.optShorts = New System.Windows.Forms.RadioButton()
        Me.optLongs = New System.Windows.Forms.RadioButton()
        Me.lblShowPlot = New System.Windows.Forms.Label()
        Me.cmbPlot = New System.Windows.Forms.ComboBox()
        Me.lblctlAIEditor = New System.Windows.Forms.Label()
        Me.sbMainStatus = New System.Windows.Forms.StatusBar()
        Me.StatusBarPanel1 = New System.Windows.Forms.StatusBarPanel()
        Me.mnuBinReport = New System.Windows.Forms.ContextMenu()
        Me.mnuReport = New System.Windows.Forms.MenuItem()
        Me.lblctlAIStats = New System.Windows.Forms.Label()
        Me.fraMatrixStats.SuspendLayout()
        Me.fraSettings.SuspendLayout()
        CType(Me.StatusBarPanel1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdClose
        '
        Me.cmdClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdClose.Location = New System.Drawing.Point(760, 482)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(64, 24)
        Me.cmdClose.TabIndex = 0
        Me.cmdClose.Text = "&Close"
        '
        'fraMatrixStats
        '
        Me.fraMatrixStats.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraMatrixStats.Controls.Add(Me.lblctlAIStats)
        Me.fraMatrixStats.Controls.Add(Me.lblctlHistoPlot)
        Me.fraMatrixStats.Location = New System.Drawing.Point(348, 56)
        Me.fraMatrixStats.Name = "fraMatrixStats"
        Me.fraMatrixStats.Size = New System.Drawing.Size(480, 412)
        Me.fraMatrixStats.TabIndex = 6
        Me.fraMatrixStats.TabStop = False
        Me.fraMatrixStats.Text = "Matrix Statistics"
        '
        'lblctlHistoPlot
        '
        Me.lblctlHistoPlot.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblctlHistoPlot.Location = New System.Drawing.Point(8, 168)
        Me.lblctlHistoPlot.Name = "lblctlHistoPlot"
        Me.lblctlHistoPlot.Size = New System.Drawing.Size(464, 236)
        Me.lblctlHistoPlot.TabIndex = 67
        Me.lblctlHistoPlot.Text = "ctlHistoPlot"
        Me.lblctlHistoPlot.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblctlHistoPlot.Visible = False
        '
        'mnuAdd
        '
        Me.mnuAdd.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuSystem, Me.mnuMeasurement, Me.mnuBoolean})
        '
        'mnuSystem
        '
        Me.mnuSystem.Index = 0
        Me.mnuSystem.Text = "System"
        '
        'mnuMeasurement
        '
        Me.mnuMeasurement.Index = 1
        Me.mnuMeasurement.Text = "Measurement"
        '
        'mnuBoolean
        '
        Me.mnuBoolean.Index = 2
        Me.mnuBoolean.Text = "Boolean"
        '
        'lblShowMatrix
        '
        Me.lblShowMatrix.BackColor = System.Drawing.SystemColors.Control
        Me.lblShowMatrix.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblShowMatrix.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblShowMatrix.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblShowMatrix.Location = New System.Drawing.Point(8, 23)
        Me.lblShowMatrix.Name = "lblShowMatrix"
        Me.lblShowMatrix.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblShowMatrix.Size = New System.Drawing.Size(89, 16)
        Me.lblShowMatrix.TabIndex = 24
        Me.lblShowMatrix.Text = "Show Matrix for:"
        '
        'fraSettings
        '
        Me.fraSettings.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraSettings.Controls.Add(Me.optShorts)
        Me.fraSettings.Controls.Add(Me.optLongs)
        Me.fraSettings.Controls.Add(Me.lblShowPlot)
        Me.fraSettings.Controls.Add(Me.lblShowMatrix)
        Me.fraSettings.Controls.Add(Me.cmbPlot)
        Me.fraSettings.Location = New System.Drawing.Point(348, 4)
        Me.fraSettings.Name = "fraSettings"
        Me.fraSettings.Size = New System.Drawing.Size(480, 52)
        Me.fraSettings.TabIndex = 4
        Me.fraSettings.TabStop = False
        Me.fraSettings.Text = "Analysis Settings"
        '
        'optShorts
        '
        Me.optShorts.AccessibleName = ""
        Me.optShorts.Location = New System.Drawing.Point(164, 22)
        Me.optShorts.Name = "optShorts"
        Me.optShorts.Size = New System.Drawing.Size(64, 20)
        Me.optShorts.TabIndex = 28
        Me.optShorts.Text = "Shorts"
        '
        'optLongs
        '
        Me.optLongs.AccessibleName = ""
        Me.optLongs.Checked = True
        Me.optLongs.Location = New System.Drawing.Point(100, 22)
        Me.optLongs.Name = "optLongs"
        Me.optLongs.Size = New System.Drawing.Size(64, 20)
        Me.optLongs.TabIndex = 27
        Me.optLongs.TabStop = True
        Me.optLongs.Text = "Longs"
        '
        'lblShowPlot
        '
        Me.lblShowPlot.BackColor = System.Drawing.SystemColors.Control
        Me.lblShowPlot.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblShowPlot.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblShowPlot.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblShowPlot.Location = New System.Drawing.Point(240, 22)
        Me.lblShowPlot.Name = "lblShowPlot"
        Me.lblShowPlot.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblShowPlot.Size = New System.Drawing.Size(76, 16)
        Me.lblShowPlot.TabIndex = 26
        Me.lblShowPlot.Text = "Statistics Plot:"
        '
        'cmbPlot
        '
        Me.cmbPlot.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPlot.Location = New System.Drawing.Point(322, 20)
        Me.cmbPlot.Name = "cmbPlot"
        Me.cmbPlot.Size = New System.Drawing.Size(152, 21)
        Me.cmbPlot.TabIndex = 25
        '
        'lblctlAIEditor
        '
        Me.lblctlAIEditor.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblctlAIEditor.Location = New System.Drawing.Point(4, 9)
        Me.lblctlAIEditor.Name = "lblctlAIEditor"
        Me.lblctlAIEditor.Size = New System.Drawing.Size(340, 513)
        Me.lblctlAIEditor.TabIndex = 3
        Me.lblctlAIEditor.Text = "lblctlAIEditor"
        Me.lblctlAIEditor.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblctlAIEditor.Visible = False
        '
        'sbMainStatus
        '
        Me.sbMainStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.sbMainStatus.Location = New System.Drawing.Point(0, 509)
        Me.sbMainStatus.Name = "sbMainStatus"
        Me.sbMainStatus.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.StatusBarPanel1})
        Me.sbMainStatus.ShowPanels = True
        Me.sbMainStatus.Size = New System.Drawing.Size(832, 22)
        Me.sbMainStatus.TabIndex = 63
        '
        'StatusBarPanel1
        '
        Me.StatusBarPanel1.Name = "StatusBarPanel1"
        Me.StatusBarPanel1.Width = 1000
        '
        'mnuBinReport
        '
        Me.mnuBinReport.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuReport})
        '
        'mnuReport
        '
        Me.mnuReport.Index = 0
        Me.mnuReport.Text = "Report"
        '
        'lblctlAIStats
        '
        Me.lblctlAIStats.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblctlAIStats.Location = New System.Drawing.Point(6, 16)
        Me.lblctlAIStats.Name = "lblctlAIStats"
        Me.lblctlAIStats.Size = New System.Drawing.Size(470, 152)
        Me.lblctlAIStats.TabIndex = 68
        Me.lblctlAIStats.Text = "lblctlAIStats"
        Me.lblctlAIStats.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblctlAIStats.Visible = False
        '
        'frmBlockConsensusAnalysis
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.ClientSize = New System.Drawing.Size(832, 531)
        Me.Controls.Add(Me.sbMainStatus)
        Me.Controls.Add(Me.lblctlAIEditor)
        Me.Controls.Add(Me.fraSettings)
        Me.Controls.Add(Me.fraMatrixStats)
        Me.Controls.Add(Me.cmdClose)
        Me.MinimumSize = New System.Drawing.Size(840, 500)
        Me.Name = "frmBlockConsensusAnalysis"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "Consensus Post-Training Analysis"
        Me.fraMatrixStats.ResumeLayout(False)
        Me.fraSettings.ResumeLayout(False)
        CType(Me.StatusBarPanel1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
