Partial Class frmBlockScoreAnalysis
    Inherits EldeLin.frmBase

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents fraGenes As System.Windows.Forms.GroupBox
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents mnuAdd As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuSystem As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMeasurement As System.Windows.Forms.MenuItem
    Friend WithEvents mnuBoolean As System.Windows.Forms.MenuItem
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents fraSettings As System.Windows.Forms.GroupBox
    Friend WithEvents cmbPlot As System.Windows.Forms.ComboBox
    Public WithEvents lblShowPlot As System.Windows.Forms.Label
    Friend WithEvents cmdUpdate As System.Windows.Forms.Button
    Friend WithEvents optShorts As System.Windows.Forms.RadioButton
    Friend WithEvents optLongs As System.Windows.Forms.RadioButton
    Friend WithEvents lblctlAIEditor As System.Windows.Forms.Label
    Friend WithEvents sbMainStatus As System.Windows.Forms.StatusBar
    Friend WithEvents StatusBarPanel1 As System.Windows.Forms.StatusBarPanel
    Friend WithEvents txtNumSamples As System.Windows.Forms.TextBox
    Public WithEvents lblNumSamples As System.Windows.Forms.Label
    Public WithEvents lblShowInputs As System.Windows.Forms.Label
    Friend WithEvents cmdAnalyzeAll As System.Windows.Forms.Button
    Friend WithEvents lblctlCurvePlot1 As System.Windows.Forms.Label
    Friend WithEvents lblctlHistoPlot1 As System.Windows.Forms.Label
    Friend WithEvents fraParameters As System.Windows.Forms.GroupBox
    Friend WithEvents atrkParamValue As System.Windows.Forms.TrackBar
    Friend WithEvents lblctlAIStats As System.Windows.Forms.Label
    Friend WithEvents cmdCreateDataDump As System.Windows.Forms.Button

    Friend WithEvents alblParamName As System.Windows.Forms.Label

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.fraGenes = New System.Windows.Forms.GroupBox()
        Me.lblctlAIStats = New System.Windows.Forms.Label()
        Me.lblctlHistoPlot1 = New System.Windows.Forms.Label()
        Me.lblctlCurvePlot1 = New System.Windows.Forms.Label()
        Me.fraParameters = New System.Windows.Forms.GroupBox()
        Me.atrkParamValue = New System.Windows.Forms.TrackBar()
        Me.alblParamName = New System.Windows.Forms.Label()
        Me.mnuAdd = New System.Windows.Forms.ContextMenu()
        Me.mnuSystem = New System.Windows.Forms.MenuItem()
        Me.mnuMeasurement = New System.Windows.Forms.MenuItem()
        Me.mnuBoolean = New System.Windows.Forms.MenuItem()
        Me.lblShowInputs = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.fraSettings = New System.Windows.Forms.GroupBox()
        Me.optShorts = New System.Windows.Forms.RadioButton()
        Me.optLongs = New System.Windows.Forms.RadioButton()
        Me.lblShowPlot = New System.Windows.Forms.Label()
        Me.cmbPlot = New System.Windows.Forms.ComboBox()
        Me.txtNumSamples = New System.Windows.Forms.TextBox()
        Me.lblNumSamples = New System.Windows.Forms.Label()
        Me.cmdUpdate = New System.Windows.Forms.Button()
        Me.lblctlAIEditor = New System.Windows.Forms.Label()
        Me.sbMainStatus = New System.Windows.Forms.StatusBar()
        Me.StatusBarPanel1 = New System.Windows.Forms.StatusBarPanel()
        Me.cmdAnalyzeAll = New System.Windows.Forms.Button()
        Me.cmdCreateDataDump = New System.Windows.Forms.Button()
        Me.fraGenes.SuspendLayout()
        Me.fraParameters.SuspendLayout()
        CType(Me.atrkParamValue, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraSettings.SuspendLayout()
        CType(Me.StatusBarPanel1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdClose
        '
        Me.cmdClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdClose.Location = New System.Drawing.Point(760, 584)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(64, 24)
        Me.cmdClose.TabIndex = 0
        Me.cmdClose.Text = "&Close"
        '
        'fraGenes
        '
        Me.fraGenes.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraGenes.Controls.Add(Me.lblctlAIStats)
        Me.fraGenes.Controls.Add(Me.lblctlHistoPlot1)
        Me.fraGenes.Controls.Add(Me.lblctlCurvePlot1)
        Me.fraGenes.Location = New System.Drawing.Point(348, 172)
        Me.fraGenes.Name = "fraGenes"
        Me.fraGenes.Size = New System.Drawing.Size(480, 408)
        Me.fraGenes.TabIndex = 6
        Me.fraGenes.TabStop = False
        Me.fraGenes.Text = "Neural Network Statistics"
        '
        'lblctlAIStats
        '
        Me.lblctlAIStats.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblctlAIStats.Location = New System.Drawing.Point(6, 16)
        Me.lblctlAIStats.Name = "lblctlAIStats"
        Me.lblctlAIStats.Size = New System.Drawing.Size(470, 148)
        Me.lblctlAIStats.TabIndex = 69
        Me.lblctlAIStats.Text = "lblctlAIStats"
        Me.lblctlAIStats.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblctlAIStats.Visible = False
        '
        'lblctlHistoPlot1
        '
        Me.lblctlHistoPlot1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblctlHistoPlot1.Location = New System.Drawing.Point(8, 164)
        Me.lblctlHistoPlot1.Name = "lblctlHistoPlot1"
        Me.lblctlHistoPlot1.Size = New System.Drawing.Size(464, 236)
        Me.lblctlHistoPlot1.TabIndex = 67
        Me.lblctlHistoPlot1.Text = "ctlHistoPlot"
        Me.lblctlHistoPlot1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblctlHistoPlot1.Visible = False
        '
        'lblctlCurvePlot1
        '
        Me.lblctlCurvePlot1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblctlCurvePlot1.Location = New System.Drawing.Point(8, 164)
        Me.lblctlCurvePlot1.Name = "lblctlCurvePlot1"
        Me.lblctlCurvePlot1.Size = New System.Drawing.Size(464, 236)
        Me.lblctlCurvePlot1.TabIndex = 60
        Me.lblctlCurvePlot1.Text = "ctlCurvePlot"
        Me.lblctlCurvePlot1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblctlCurvePlot1.Visible = False
        '
        'fraParameters
        '
        Me.fraParameters.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraParameters.Controls.Add(Me.atrkParamValue)
        Me.fraParameters.Controls.Add(Me.alblParamName)
        Me.fraParameters.Location = New System.Drawing.Point(348, 76)
        Me.fraParameters.Name = "fraParameters"
        Me.fraParameters.Size = New System.Drawing.Size(480, 92)
        Me.fraParameters.TabIndex = 5
        Me.fraParameters.TabStop = False
        Me.fraParameters.Text = "Input Pruning"
        '
        'atrkParamValue
        '
        Me.atrkParamValue.AutoSize = False
        Me.atrkParamValue.Location = New System.Drawing.Point(128, 24)
        Me.atrkParamValue.Name = "atrkParamValue"
        Me.atrkParamValue.Size = New System.Drawing.Size(212, 40)
        Me.atrkParamValue.TabIndex = 1
        Me.atrkParamValue.TickStyle = System.Windows.Forms.TickStyle.None
        Me.atrkParamValue.Visible = False
        '
        'alblParamName
        '
        Me.alblParamName.Location = New System.Drawing.Point(8, 32)
        Me.alblParamName.Name = "alblParamName"
        Me.alblParamName.Size = New System.Drawing.Size(112, 16)
        Me.alblParamName.TabIndex = 0
        Me.alblParamName.Text = "Param Name 1"
        Me.alblParamName.Visible = False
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
        'lblShowInputs
        '
        Me.lblShowInputs.BackColor = System.Drawing.SystemColors.Control
        Me.lblShowInputs.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblShowInputs.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblShowInputs.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblShowInputs.Location = New System.Drawing.Point(5, 20)
        Me.lblShowInputs.Name = "lblShowInputs"
        Me.lblShowInputs.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblShowInputs.Size = New System.Drawing.Size(91, 16)
        Me.lblShowInputs.TabIndex = 24
        Me.lblShowInputs.Text = "Show NN for:"
        '
        'fraSettings
        '
        Me.fraSettings.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraSettings.Controls.Add(Me.optShorts)
        Me.fraSettings.Controls.Add(Me.optLongs)
        Me.fraSettings.Controls.Add(Me.lblShowPlot)
        Me.fraSettings.Controls.Add(Me.cmbPlot)
        Me.fraSettings.Controls.Add(Me.lblShowInputs)
        Me.fraSettings.Controls.Add(Me.txtNumSamples)
        Me.fraSettings.Controls.Add(Me.lblNumSamples)
        Me.fraSettings.Location = New System.Drawing.Point(348, 4)
        Me.fraSettings.Name = "fraSettings"
        Me.fraSettings.Size = New System.Drawing.Size(480, 72)
        Me.fraSettings.TabIndex = 4
        Me.fraSettings.TabStop = False
        Me.fraSettings.Text = "Analysis Settings"
        '
        'optShorts
        '
        Me.optShorts.AccessibleName = ""
        Me.optShorts.Location = New System.Drawing.Point(183, 18)
        Me.optShorts.Name = "optShorts"
        Me.optShorts.Size = New System.Drawing.Size(64, 20)
        Me.optShorts.TabIndex = 28
        Me.optShorts.Text = "Shorts"
        '
        'optLongs
        '
        Me.optLongs.AccessibleName = ""
        Me.optLongs.Location = New System.Drawing.Point(117, 18)
        Me.optLongs.Name = "optLongs"
        Me.optLongs.Size = New System.Drawing.Size(64, 20)
        Me.optLongs.TabIndex = 27
        Me.optLongs.Text = "Longs"
        '
        'lblShowPlot
        '
        Me.lblShowPlot.BackColor = System.Drawing.SystemColors.Control
        Me.lblShowPlot.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblShowPlot.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblShowPlot.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblShowPlot.Location = New System.Drawing.Point(246, 20)
        Me.lblShowPlot.Name = "lblShowPlot"
        Me.lblShowPlot.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblShowPlot.Size = New System.Drawing.Size(76, 16)
        Me.lblShowPlot.TabIndex = 26
        Me.lblShowPlot.Text = "Statistics Plot:"
        '
        'cmbPlot
        '
        Me.cmbPlot.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPlot.Items.AddRange(New Object() {"Long", "Short"})
        Me.cmbPlot.Location = New System.Drawing.Point(322, 18)
        Me.cmbPlot.Name = "cmbPlot"
        Me.cmbPlot.Size = New System.Drawing.Size(152, 21)
        Me.cmbPlot.TabIndex = 25
        '
        'txtNumSamples
        '
        Me.txtNumSamples.Location = New System.Drawing.Point(117, 46)
        Me.txtNumSamples.Name = "txtNumSamples"
        Me.txtNumSamples.Size = New System.Drawing.Size(56, 20)
        Me.txtNumSamples.TabIndex = 64
        '
        'lblNumSamples
        '
        Me.lblNumSamples.BackColor = System.Drawing.SystemColors.Control
        Me.lblNumSamples.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblNumSamples.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNumSamples.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblNumSamples.Location = New System.Drawing.Point(6, 48)
        Me.lblNumSamples.Name = "lblNumSamples"
        Me.lblNumSamples.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblNumSamples.Size = New System.Drawing.Size(108, 16)
        Me.lblNumSamples.TabIndex = 65
        Me.lblNumSamples.Text = "Number of Samples:"
        '
        'cmdUpdate
        '
        Me.cmdUpdate.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdUpdate.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdUpdate.Location = New System.Drawing.Point(352, 584)
        Me.cmdUpdate.Name = "cmdUpdate"
        Me.cmdUpdate.Size = New System.Drawing.Size(64, 24)
        Me.cmdUpdate.TabIndex = 2
        Me.cmdUpdate.Text = "&Update"
        '
        'lblctlAIEditor
        '
        Me.lblctlAIEditor.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblctlAIEditor.Location = New System.Drawing.Point(4, 9)
        Me.lblctlAIEditor.Name = "lblctlAIEditor"
        Me.lblctlAIEditor.Size = New System.Drawing.Size(340, 615)
        Me.lblctlAIEditor.TabIndex = 3
        Me.lblctlAIEditor.Text = "lblctlAIEditor"
        Me.lblctlAIEditor.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblctlAIEditor.Visible = False
        '
        'sbMainStatus
        '
        Me.sbMainStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.sbMainStatus.Location = New System.Drawing.Point(0, 611)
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
        'cmdAnalyzeAll
        '
        Me.cmdAnalyzeAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdAnalyzeAll.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAnalyzeAll.Location = New System.Drawing.Point(276, 584)
        Me.cmdAnalyzeAll.Name = "cmdAnalyzeAll"
        Me.cmdAnalyzeAll.Size = New System.Drawing.Size(64, 24)
        Me.cmdAnalyzeAll.TabIndex = 1
        Me.cmdAnalyzeAll.Text = "&Analyze"
        '
        'cmdCreateDataDump
        '
        Me.cmdCreateDataDump.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCreateDataDump.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCreateDataDump.Location = New System.Drawing.Point(647, 584)
        Me.cmdCreateDataDump.Name = "cmdCreateDataDump"
        Me.cmdCreateDataDump.Size = New System.Drawing.Size(107, 24)
        Me.cmdCreateDataDump.TabIndex = 64
        Me.cmdCreateDataDump.Text = "Create Data Dump"
        '
        'frmBlockScoreAnalysis
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.ClientSize = New System.Drawing.Size(832, 633)
        Me.Controls.Add(Me.cmdCreateDataDump)
        Me.Controls.Add(Me.cmdAnalyzeAll)
        Me.Controls.Add(Me.sbMainStatus)
        Me.Controls.Add(Me.lblctlAIEditor)
        Me.Controls.Add(Me.cmdUpdate)
        Me.Controls.Add(Me.fraSettings)
        Me.Controls.Add(Me.fraGenes)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.fraParameters)
        Me.MinimumSize = New System.Drawing.Size(848, 671)
        Me.Name = "frmBlockScoreAnalysis"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "NN Post-Training Analysis"
        Me.fraGenes.ResumeLayout(False)
        Me.fraParameters.ResumeLayout(False)
        CType(Me.atrkParamValue, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraSettings.ResumeLayout(False)
        Me.fraSettings.PerformLayout()
        CType(Me.StatusBarPanel1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
