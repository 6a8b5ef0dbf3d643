<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmBlockGAIniSettings
    Inherits EldeLin.frmBase

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmBlockGAIniSettings))
        Me.cmdOK = New System.Windows.Forms.Button
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.chkDumpGeneOutput = New System.Windows.Forms.CheckBox
        Me.txtMinDeltaFitnessPercent = New System.Windows.Forms.TextBox
        Me.chkFilterInTrade = New System.Windows.Forms.CheckBox
        Me.txtRuleCrossoverPercent = New System.Windows.Forms.TextBox
        Me.txtKickSurvivorsMinRules = New System.Windows.Forms.TextBox
        Me.txtKickSurvivorsNumIterations = New System.Windows.Forms.TextBox
        Me.cmbDeletionMethod = New System.Windows.Forms.ComboBox
        Me.txtExploratoryPercent = New System.Windows.Forms.TextBox
        Me.chkDebugAutoInput = New System.Windows.Forms.CheckBox
        Me.txtRestoreAfterNIterations = New System.Windows.Forms.TextBox
        Me.txtPopulationIndex = New System.Windows.Forms.TextBox
        Me.txtDeltaIterations = New System.Windows.Forms.TextBox
        Me.txtDeltaRules = New System.Windows.Forms.TextBox
        Me.txtMinRulesFoundToEnableTuning = New System.Windows.Forms.TextBox
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.fraInputReduction = New System.Windows.Forms.GroupBox
        Me.lblMinDeltaFitnessPercent = New System.Windows.Forms.Label
        Me.fraAutoInput = New System.Windows.Forms.GroupBox
        Me.lblDeleteByUsedStatistic = New System.Windows.Forms.Label
        Me.lblExploratoryPercent = New System.Windows.Forms.Label
        Me.fraEvolve = New System.Windows.Forms.GroupBox
        Me.lblRuleCrossoverPercent = New System.Windows.Forms.Label
        Me.lblKickSurvivorsMinRules = New System.Windows.Forms.Label
        Me.lblKickSurvivorsNumIterations = New System.Windows.Forms.Label
        Me.fraTuning = New System.Windows.Forms.GroupBox
        Me.lblRestoreAfterNIterations = New System.Windows.Forms.Label
        Me.lblPopulationIndex = New System.Windows.Forms.Label
        Me.lblDeltaIterations = New System.Windows.Forms.Label
        Me.lbltxtDeltaRules = New System.Windows.Forms.Label
        Me.lblMinRulesFoundToEnableTuning = New System.Windows.Forms.Label
        Me.fraInputReduction.SuspendLayout()
        Me.fraAutoInput.SuspendLayout()
        Me.fraEvolve.SuspendLayout()
        Me.fraTuning.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.Location = New System.Drawing.Point(552, 262)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(76, 27)
        Me.cmdOK.TabIndex = 6
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'chkDumpGeneOutput
        '
        Me.chkDumpGeneOutput.AutoSize = True
        Me.chkDumpGeneOutput.Location = New System.Drawing.Point(9, 53)
        Me.chkDumpGeneOutput.Name = "chkDumpGeneOutput"
        Me.chkDumpGeneOutput.Size = New System.Drawing.Size(118, 17)
        Me.chkDumpGeneOutput.TabIndex = 2
        Me.chkDumpGeneOutput.Text = "Dump Gene Output"
        Me.ToolTip1.SetToolTip(Me.chkDumpGeneOutput, "Write gene statistics to a csv file")
        Me.chkDumpGeneOutput.UseVisualStyleBackColor = True
        '
        'txtMinDeltaFitnessPercent
        '
        Me.txtMinDeltaFitnessPercent.Location = New System.Drawing.Point(176, 23)
        Me.txtMinDeltaFitnessPercent.Name = "txtMinDeltaFitnessPercent"
        Me.txtMinDeltaFitnessPercent.Size = New System.Drawing.Size(66, 20)
        Me.txtMinDeltaFitnessPercent.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.txtMinDeltaFitnessPercent, "Remove genes with a delta fitnes smaller than this amount")
        '
        'chkFilterInTrade
        '
        Me.chkFilterInTrade.AutoSize = True
        Me.chkFilterInTrade.Location = New System.Drawing.Point(8, 102)
        Me.chkFilterInTrade.Name = "chkFilterInTrade"
        Me.chkFilterInTrade.Size = New System.Drawing.Size(91, 17)
        Me.chkFilterInTrade.TabIndex = 6
        Me.chkFilterInTrade.Text = "Filter In Trade"
        Me.ToolTip1.SetToolTip(Me.chkFilterInTrade, "When calculating stats (hits, Hitrate, etc), ignore in trade signals. Typically yo" & _
                "u'll need to reducde the minimum number of hits as well.")
        Me.chkFilterInTrade.UseVisualStyleBackColor = True
        '
        'txtRuleCrossoverPercent
        '
        Me.txtRuleCrossoverPercent.Location = New System.Drawing.Point(176, 73)
        Me.txtRuleCrossoverPercent.Name = "txtRuleCrossoverPercent"
        Me.txtRuleCrossoverPercent.Size = New System.Drawing.Size(66, 20)
        Me.txtRuleCrossoverPercent.TabIndex = 5
        Me.ToolTip1.SetToolTip(Me.txtRuleCrossoverPercent, "Crossover percentage with existing rules")
        '
        'txtKickSurvivorsMinRules
        '
        Me.txtKickSurvivorsMinRules.Location = New System.Drawing.Point(176, 47)
        Me.txtKickSurvivorsMinRules.Name = "txtKickSurvivorsMinRules"
        Me.txtKickSurvivorsMinRules.Size = New System.Drawing.Size(66, 20)
        Me.txtKickSurvivorsMinRules.TabIndex = 3
        Me.ToolTip1.SetToolTip(Me.txtKickSurvivorsMinRules, "Nudging the population is only allowed it at least N-rules were found")
        '
        'txtKickSurvivorsNumIterations
        '
        Me.txtKickSurvivorsNumIterations.Location = New System.Drawing.Point(176, 21)
        Me.txtKickSurvivorsNumIterations.Name = "txtKickSurvivorsNumIterations"
        Me.txtKickSurvivorsNumIterations.Size = New System.Drawing.Size(66, 20)
        Me.txtKickSurvivorsNumIterations.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.txtKickSurvivorsNumIterations, "If the population gets stuck, give it a nudge after N-iterations.")
        '
        'cmbDeletionMethod
        '
        Me.cmbDeletionMethod.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbDeletionMethod.FormattingEnabled = True
        Me.cmbDeletionMethod.Location = New System.Drawing.Point(174, 43)
        Me.cmbDeletionMethod.Name = "cmbDeletionMethod"
        Me.cmbDeletionMethod.Size = New System.Drawing.Size(106, 21)
        Me.cmbDeletionMethod.TabIndex = 3
        Me.ToolTip1.SetToolTip(Me.cmbDeletionMethod, "Delete inputs based on which statistic.")
        '
        'txtExploratoryPercent
        '
        Me.txtExploratoryPercent.Location = New System.Drawing.Point(174, 17)
        Me.txtExploratoryPercent.Name = "txtExploratoryPercent"
        Me.txtExploratoryPercent.Size = New System.Drawing.Size(66, 20)
        Me.txtExploratoryPercent.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.txtExploratoryPercent, "What percentage of inputs to use is random, vs the highest fitness.")
        '
        'chkDebugAutoInput
        '
        Me.chkDebugAutoInput.AutoSize = True
        Me.chkDebugAutoInput.Location = New System.Drawing.Point(10, 71)
        Me.chkDebugAutoInput.Name = "chkDebugAutoInput"
        Me.chkDebugAutoInput.Size = New System.Drawing.Size(102, 17)
        Me.chkDebugAutoInput.TabIndex = 4
        Me.chkDebugAutoInput.Text = "Dump strategies"
        Me.ToolTip1.SetToolTip(Me.chkDebugAutoInput, "Make a backup copies of the strategy prior to replacing inputs.")
        Me.chkDebugAutoInput.UseVisualStyleBackColor = True
        '
        'txtRestoreAfterNIterations
        '
        Me.txtRestoreAfterNIterations.Location = New System.Drawing.Point(176, 120)
        Me.txtRestoreAfterNIterations.Name = "txtRestoreAfterNIterations"
        Me.txtRestoreAfterNIterations.Size = New System.Drawing.Size(66, 20)
        Me.txtRestoreAfterNIterations.TabIndex = 9
        Me.ToolTip1.SetToolTip(Me.txtRestoreAfterNIterations, "Relax the constraints if no rules are found after N-iterations.")
        '
        'txtPopulationIndex
        '
        Me.txtPopulationIndex.Location = New System.Drawing.Point(176, 94)
        Me.txtPopulationIndex.Name = "txtPopulationIndex"
        Me.txtPopulationIndex.Size = New System.Drawing.Size(66, 20)
        Me.txtPopulationIndex.TabIndex = 7
        Me.ToolTip1.SetToolTip(Me.txtPopulationIndex, "Increase the constraints to the Nth top item in the population")
        '
        'txtDeltaIterations
        '
        Me.txtDeltaIterations.Location = New System.Drawing.Point(176, 68)
        Me.txtDeltaIterations.Name = "txtDeltaIterations"
        Me.txtDeltaIterations.Size = New System.Drawing.Size(66, 20)
        Me.txtDeltaIterations.TabIndex = 5
        Me.ToolTip1.SetToolTip(Me.txtDeltaIterations, "Increase constraints more than 'delta rules' were found in the last 'delta iterat" & _
                "ions'.")
        '
        'txtDeltaRules
        '
        Me.txtDeltaRules.Location = New System.Drawing.Point(176, 42)
        Me.txtDeltaRules.Name = "txtDeltaRules"
        Me.txtDeltaRules.Size = New System.Drawing.Size(66, 20)
        Me.txtDeltaRules.TabIndex = 3
        Me.ToolTip1.SetToolTip(Me.txtDeltaRules, "Increase constraints more than 'delta rules' were found in the last 'delta iterat" & _
                "ions'.")
        '
        'txtMinRulesFoundToEnableTuning
        '
        Me.txtMinRulesFoundToEnableTuning.Location = New System.Drawing.Point(176, 16)
        Me.txtMinRulesFoundToEnableTuning.Name = "txtMinRulesFoundToEnableTuning"
        Me.txtMinRulesFoundToEnableTuning.Size = New System.Drawing.Size(66, 20)
        Me.txtMinRulesFoundToEnableTuning.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.txtMinRulesFoundToEnableTuning, "Start increasing the minimum constraints, after the minimum number of rules has b" & _
                "een found.")
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(470, 262)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(76, 27)
        Me.cmdCancel.TabIndex = 5
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'fraInputReduction
        '
        Me.fraInputReduction.Controls.Add(Me.chkDumpGeneOutput)
        Me.fraInputReduction.Controls.Add(Me.txtMinDeltaFitnessPercent)
        Me.fraInputReduction.Controls.Add(Me.lblMinDeltaFitnessPercent)
        Me.fraInputReduction.Location = New System.Drawing.Point(2, 139)
        Me.fraInputReduction.Name = "fraInputReduction"
        Me.fraInputReduction.Size = New System.Drawing.Size(306, 76)
        Me.fraInputReduction.TabIndex = 1
        Me.fraInputReduction.TabStop = False
        Me.fraInputReduction.Text = "Input Reduction"
        '
        'lblMinDeltaFitnessPercent
        '
        Me.lblMinDeltaFitnessPercent.AutoSize = True
        Me.lblMinDeltaFitnessPercent.Location = New System.Drawing.Point(6, 26)
        Me.lblMinDeltaFitnessPercent.Name = "lblMinDeltaFitnessPercent"
        Me.lblMinDeltaFitnessPercent.Size = New System.Drawing.Size(128, 13)
        Me.lblMinDeltaFitnessPercent.TabIndex = 0
        Me.lblMinDeltaFitnessPercent.Text = "Min Delta Fitness Percent"
        '
        'fraAutoInput
        '
        Me.fraAutoInput.Controls.Add(Me.cmbDeletionMethod)
        Me.fraAutoInput.Controls.Add(Me.lblDeleteByUsedStatistic)
        Me.fraAutoInput.Controls.Add(Me.txtExploratoryPercent)
        Me.fraAutoInput.Controls.Add(Me.lblExploratoryPercent)
        Me.fraAutoInput.Controls.Add(Me.chkDebugAutoInput)
        Me.fraAutoInput.Location = New System.Drawing.Point(318, 158)
        Me.fraAutoInput.Name = "fraAutoInput"
        Me.fraAutoInput.Size = New System.Drawing.Size(310, 100)
        Me.fraAutoInput.TabIndex = 4
        Me.fraAutoInput.TabStop = False
        Me.fraAutoInput.Text = "Auto Input"
        '
        'lblDeleteByUsedStatistic
        '
        Me.lblDeleteByUsedStatistic.AutoSize = True
        Me.lblDeleteByUsedStatistic.Location = New System.Drawing.Point(7, 46)
        Me.lblDeleteByUsedStatistic.Name = "lblDeleteByUsedStatistic"
        Me.lblDeleteByUsedStatistic.Size = New System.Drawing.Size(121, 13)
        Me.lblDeleteByUsedStatistic.TabIndex = 2
        Me.lblDeleteByUsedStatistic.Text = "Delete By Used Statistic"
        '
        'lblExploratoryPercent
        '
        Me.lblExploratoryPercent.AutoSize = True
        Me.lblExploratoryPercent.Location = New System.Drawing.Point(6, 20)
        Me.lblExploratoryPercent.Name = "lblExploratoryPercent"
        Me.lblExploratoryPercent.Size = New System.Drawing.Size(99, 13)
        Me.lblExploratoryPercent.TabIndex = 0
        Me.lblExploratoryPercent.Text = "Exploratory Percent"
        '
        'fraEvolve
        '
        Me.fraEvolve.Controls.Add(Me.chkFilterInTrade)
        Me.fraEvolve.Controls.Add(Me.txtRuleCrossoverPercent)
        Me.fraEvolve.Controls.Add(Me.lblRuleCrossoverPercent)
        Me.fraEvolve.Controls.Add(Me.txtKickSurvivorsMinRules)
        Me.fraEvolve.Controls.Add(Me.lblKickSurvivorsMinRules)
        Me.fraEvolve.Controls.Add(Me.txtKickSurvivorsNumIterations)
        Me.fraEvolve.Controls.Add(Me.lblKickSurvivorsNumIterations)
        Me.fraEvolve.Location = New System.Drawing.Point(2, 4)
        Me.fraEvolve.Name = "fraEvolve"
        Me.fraEvolve.Size = New System.Drawing.Size(306, 129)
        Me.fraEvolve.TabIndex = 0
        Me.fraEvolve.TabStop = False
        Me.fraEvolve.Text = "Evolve"
        '
        'lblRuleCrossoverPercent
        '
        Me.lblRuleCrossoverPercent.AutoSize = True
        Me.lblRuleCrossoverPercent.Location = New System.Drawing.Point(5, 76)
        Me.lblRuleCrossoverPercent.Name = "lblRuleCrossoverPercent"
        Me.lblRuleCrossoverPercent.Size = New System.Drawing.Size(119, 13)
        Me.lblRuleCrossoverPercent.TabIndex = 4
        Me.lblRuleCrossoverPercent.Text = "Rule Crossover Percent"
        '
        'lblKickSurvivorsMinRules
        '
        Me.lblKickSurvivorsMinRules.AutoSize = True
        Me.lblKickSurvivorsMinRules.Location = New System.Drawing.Point(6, 50)
        Me.lblKickSurvivorsMinRules.Name = "lblKickSurvivorsMinRules"
        Me.lblKickSurvivorsMinRules.Size = New System.Drawing.Size(125, 13)
        Me.lblKickSurvivorsMinRules.TabIndex = 2
        Me.lblKickSurvivorsMinRules.Text = "Kick Survivors Min Rules"
        '
        'lblKickSurvivorsNumIterations
        '
        Me.lblKickSurvivorsNumIterations.AutoSize = True
        Me.lblKickSurvivorsNumIterations.Location = New System.Drawing.Point(5, 24)
        Me.lblKickSurvivorsNumIterations.Name = "lblKickSurvivorsNumIterations"
        Me.lblKickSurvivorsNumIterations.Size = New System.Drawing.Size(146, 13)
        Me.lblKickSurvivorsNumIterations.TabIndex = 0
        Me.lblKickSurvivorsNumIterations.Text = "Kick Survivors Num Iterations"
        '
        'fraTuning
        '
        Me.fraTuning.Controls.Add(Me.txtRestoreAfterNIterations)
        Me.fraTuning.Controls.Add(Me.lblRestoreAfterNIterations)
        Me.fraTuning.Controls.Add(Me.txtPopulationIndex)
        Me.fraTuning.Controls.Add(Me.lblPopulationIndex)
        Me.fraTuning.Controls.Add(Me.txtDeltaIterations)
        Me.fraTuning.Controls.Add(Me.lblDeltaIterations)
        Me.fraTuning.Controls.Add(Me.txtDeltaRules)
        Me.fraTuning.Controls.Add(Me.lbltxtDeltaRules)
        Me.fraTuning.Controls.Add(Me.txtMinRulesFoundToEnableTuning)
        Me.fraTuning.Controls.Add(Me.lblMinRulesFoundToEnableTuning)
        Me.fraTuning.Location = New System.Drawing.Point(318, 4)
        Me.fraTuning.Name = "fraTuning"
        Me.fraTuning.Size = New System.Drawing.Size(308, 148)
        Me.fraTuning.TabIndex = 3
        Me.fraTuning.TabStop = False
        Me.fraTuning.Text = "Tuning"
        '
        'lblRestoreAfterNIterations
        '
        Me.lblRestoreAfterNIterations.AutoSize = True
        Me.lblRestoreAfterNIterations.Location = New System.Drawing.Point(6, 123)
        Me.lblRestoreAfterNIterations.Name = "lblRestoreAfterNIterations"
        Me.lblRestoreAfterNIterations.Size = New System.Drawing.Size(126, 13)
        Me.lblRestoreAfterNIterations.TabIndex = 8
        Me.lblRestoreAfterNIterations.Text = "Restore After N-Iterations"
        '
        'lblPopulationIndex
        '
        Me.lblPopulationIndex.AutoSize = True
        Me.lblPopulationIndex.Location = New System.Drawing.Point(6, 97)
        Me.lblPopulationIndex.Name = "lblPopulationIndex"
        Me.lblPopulationIndex.Size = New System.Drawing.Size(86, 13)
        Me.lblPopulationIndex.TabIndex = 6
        Me.lblPopulationIndex.Text = "Population Index"
        '
        'lblDeltaIterations
        '
        Me.lblDeltaIterations.AutoSize = True
        Me.lblDeltaIterations.Location = New System.Drawing.Point(6, 71)
        Me.lblDeltaIterations.Name = "lblDeltaIterations"
        Me.lblDeltaIterations.Size = New System.Drawing.Size(78, 13)
        Me.lblDeltaIterations.TabIndex = 4
        Me.lblDeltaIterations.Text = "Delta Iterations"
        '
        'lbltxtDeltaRules
        '
        Me.lbltxtDeltaRules.AutoSize = True
        Me.lbltxtDeltaRules.Location = New System.Drawing.Point(6, 45)
        Me.lbltxtDeltaRules.Name = "lbltxtDeltaRules"
        Me.lbltxtDeltaRules.Size = New System.Drawing.Size(62, 13)
        Me.lbltxtDeltaRules.TabIndex = 2
        Me.lbltxtDeltaRules.Text = "Delta Rules"
        '
        'lblMinRulesFoundToEnableTuning
        '
        Me.lblMinRulesFoundToEnableTuning.AutoSize = True
        Me.lblMinRulesFoundToEnableTuning.Location = New System.Drawing.Point(6, 19)
        Me.lblMinRulesFoundToEnableTuning.Name = "lblMinRulesFoundToEnableTuning"
        Me.lblMinRulesFoundToEnableTuning.Size = New System.Drawing.Size(127, 13)
        Me.lblMinRulesFoundToEnableTuning.TabIndex = 0
        Me.lblMinRulesFoundToEnableTuning.Text = "Min Rules to Start Tuning"
        '
        'frmBlockGAIniSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(632, 292)
        Me.Controls.Add(Me.fraTuning)
        Me.Controls.Add(Me.fraEvolve)
        Me.Controls.Add(Me.fraAutoInput)
        Me.Controls.Add(Me.fraInputReduction)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmBlockGAIniSettings"
        Me.Text = "ARM6.ini Settings"
        Me.fraInputReduction.ResumeLayout(False)
        Me.fraInputReduction.PerformLayout()
        Me.fraAutoInput.ResumeLayout(False)
        Me.fraAutoInput.PerformLayout()
        Me.fraEvolve.ResumeLayout(False)
        Me.fraEvolve.PerformLayout()
        Me.fraTuning.ResumeLayout(False)
        Me.fraTuning.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents fraInputReduction As System.Windows.Forms.GroupBox
    Friend WithEvents txtMinDeltaFitnessPercent As System.Windows.Forms.TextBox
    Friend WithEvents lblMinDeltaFitnessPercent As System.Windows.Forms.Label
    Friend WithEvents chkDumpGeneOutput As System.Windows.Forms.CheckBox
    Friend WithEvents fraAutoInput As System.Windows.Forms.GroupBox
    Friend WithEvents chkDebugAutoInput As System.Windows.Forms.CheckBox
    Friend WithEvents lblDeleteByUsedStatistic As System.Windows.Forms.Label
    Friend WithEvents txtExploratoryPercent As System.Windows.Forms.TextBox
    Friend WithEvents lblExploratoryPercent As System.Windows.Forms.Label
    Friend WithEvents cmbDeletionMethod As System.Windows.Forms.ComboBox
    Friend WithEvents fraEvolve As System.Windows.Forms.GroupBox
    Friend WithEvents txtRuleCrossoverPercent As System.Windows.Forms.TextBox
    Friend WithEvents lblRuleCrossoverPercent As System.Windows.Forms.Label
    Friend WithEvents txtKickSurvivorsMinRules As System.Windows.Forms.TextBox
    Friend WithEvents lblKickSurvivorsMinRules As System.Windows.Forms.Label
    Friend WithEvents txtKickSurvivorsNumIterations As System.Windows.Forms.TextBox
    Friend WithEvents lblKickSurvivorsNumIterations As System.Windows.Forms.Label
    Friend WithEvents chkFilterInTrade As System.Windows.Forms.CheckBox
    Friend WithEvents fraTuning As System.Windows.Forms.GroupBox
    Friend WithEvents txtRestoreAfterNIterations As System.Windows.Forms.TextBox
    Friend WithEvents lblRestoreAfterNIterations As System.Windows.Forms.Label
    Friend WithEvents txtPopulationIndex As System.Windows.Forms.TextBox
    Friend WithEvents lblPopulationIndex As System.Windows.Forms.Label
    Friend WithEvents txtDeltaIterations As System.Windows.Forms.TextBox
    Friend WithEvents lblDeltaIterations As System.Windows.Forms.Label
    Friend WithEvents txtDeltaRules As System.Windows.Forms.TextBox
    Friend WithEvents lbltxtDeltaRules As System.Windows.Forms.Label
    Friend WithEvents txtMinRulesFoundToEnableTuning As System.Windows.Forms.TextBox
    Friend WithEvents lblMinRulesFoundToEnableTuning As System.Windows.Forms.Label
End Class
