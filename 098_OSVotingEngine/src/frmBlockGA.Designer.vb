Partial Class frmBlockGA
#Region "Windows Form Designer generated code "
	Public Sub New()
		MyBase.New()
		InitializeComponent()
	End Sub

	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing AndAlso components IsNot Nothing Then
			components.Dispose()
		End If
		MyBase.Dispose(disposing)
	End Sub

	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmBlockGA))
		Me.cmdCancel = New System.Windows.Forms.Button
		Me.cmdOK = New System.Windows.Forms.Button
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
		Me.fraSymbolFilter = New System.Windows.Forms.GroupBox
		Me.txtRuleFilter = New System.Windows.Forms.TextBox
		Me.txtSymbolList = New System.Windows.Forms.TextBox
		Me.txtCommodityGroup = New System.Windows.Forms.TextBox
		Me.optSymbolFilterList = New System.Windows.Forms.RadioButton
		Me.optSymbolFilterCommodityGroup = New System.Windows.Forms.RadioButton
		Me.optSymbolFilterAll = New System.Windows.Forms.RadioButton
		Me.fraGAInfo = New System.Windows.Forms.GroupBox
		Me.lblctlAIEditor = New System.Windows.Forms.Label
		Me.optShorts = New System.Windows.Forms.RadioButton
		Me.optLongs = New System.Windows.Forms.RadioButton
		Me.lblShowGenes = New System.Windows.Forms.Label
		Me.fraFitnessResults = New System.Windows.Forms.GroupBox
		Me.lblctlCurvePlot1 = New System.Windows.Forms.Label
		Me.lblInformationShort = New System.Windows.Forms.Label
		Me.lblInformationLong = New System.Windows.Forms.Label
		Me.lblctlGAAccuracy = New System.Windows.Forms.Label
		Me.cmdEditSettings = New System.Windows.Forms.Button
		Me.cmdEditKBs = New System.Windows.Forms.Button
		Me.fraDynamic = New System.Windows.Forms.GroupBox
		Me.lstDate = New System.Windows.Forms.ComboBox
		Me.chkAutomaticDisable = New System.Windows.Forms.CheckBox
		Me.txtPercentDisable = New System.Windows.Forms.TextBox
		Me.lblPercentDisable = New System.Windows.Forms.Label
		Me.optHighest = New System.Windows.Forms.RadioButton
		Me.optLowest = New System.Windows.Forms.RadioButton
		Me.cmbMetric = New System.Windows.Forms.ComboBox
		Me.fraAutoDisable = New System.Windows.Forms.GroupBox
		Me.cmdUpdate = New System.Windows.Forms.Button
		Me.cmdIniSettings = New System.Windows.Forms.Button
		Me.fraSymbolFilter.SuspendLayout()
		Me.fraGAInfo.SuspendLayout()
		Me.fraFitnessResults.SuspendLayout()
		Me.fraDynamic.SuspendLayout()
		Me.fraAutoDisable.SuspendLayout()
		Me.SuspendLayout()
		'
		'cmdCancel
		'
		Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.cmdCancel.Location = New System.Drawing.Point(744, 685)
		Me.cmdCancel.Name = "cmdCancel"
		Me.cmdCancel.Size = New System.Drawing.Size(64, 24)
		Me.cmdCancel.TabIndex = 6
		Me.cmdCancel.Text = "&Cancel"
		'
		'cmdOK
		'
		Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.cmdOK.Location = New System.Drawing.Point(816, 685)
		Me.cmdOK.Name = "cmdOK"
		Me.cmdOK.Size = New System.Drawing.Size(64, 24)
		Me.cmdOK.TabIndex = 7
		Me.cmdOK.Text = "&OK"
		'
		'fraSymbolFilter
		'
		Me.fraSymbolFilter.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
		            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.fraSymbolFilter.Controls.Add(Me.txtRuleFilter)
		Me.fraSymbolFilter.Controls.Add(Me.txtSymbolList)
		Me.fraSymbolFilter.Controls.Add(Me.txtCommodityGroup)
		Me.fraSymbolFilter.Controls.Add(Me.optSymbolFilterList)
		Me.fraSymbolFilter.Controls.Add(Me.optSymbolFilterCommodityGroup)
		Me.fraSymbolFilter.Controls.Add(Me.optSymbolFilterAll)
		Me.fraSymbolFilter.Location = New System.Drawing.Point(5, 8)
		Me.fraSymbolFilter.Name = "fraSymbolFilter"
		Me.fraSymbolFilter.Size = New System.Drawing.Size(200, 233)
		Me.fraSymbolFilter.TabIndex = 0
		Me.fraSymbolFilter.TabStop = False
		Me.fraSymbolFilter.Text = "Generate Signals for:"
		'
		'txtRuleFilter
		'
		Me.txtRuleFilter.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.txtRuleFilter.Location = New System.Drawing.Point(8, 205)
		Me.txtRuleFilter.MaxLength = 6
		Me.txtRuleFilter.Name = "txtRuleFilter"
		Me.txtRuleFilter.Size = New System.Drawing.Size(68, 20)
		Me.txtRuleFilter.TabIndex = 5
		Me.txtRuleFilter.Visible = False
		'
		'txtSymbolList
		'
		Me.txtSymbolList.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
		            Or System.Windows.Forms.AnchorStyles.Left) _
		            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.txtSymbolList.Location = New System.Drawing.Point(128, 56)
		Me.txtSymbolList.Multiline = True
		Me.txtSymbolList.Name = "txtSymbolList"
		Me.txtSymbolList.ScrollBars = System.Windows.Forms.ScrollBars.Both
		Me.txtSymbolList.Size = New System.Drawing.Size(64, 169)
		Me.txtSymbolList.TabIndex = 4
		Me.txtSymbolList.WordWrap = False
		'
		'txtCommodityGroup
		'
		Me.txtCommodityGroup.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
		            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.txtCommodityGroup.Location = New System.Drawing.Point(128, 32)
		Me.txtCommodityGroup.Name = "txtCommodityGroup"
		Me.txtCommodityGroup.Size = New System.Drawing.Size(64, 20)
		Me.txtCommodityGroup.TabIndex = 2
		'
		'optSymbolFilterList
		'
		Me.optSymbolFilterList.Location = New System.Drawing.Point(8, 56)
		Me.optSymbolFilterList.Name = "optSymbolFilterList"
		Me.optSymbolFilterList.Size = New System.Drawing.Size(124, 16)
		Me.optSymbolFilterList.TabIndex = 3
		Me.optSymbolFilterList.Text = "Specific Symbols:"
		'
		'optSymbolFilterCommodityGroup
		'
		Me.optSymbolFilterCommodityGroup.Location = New System.Drawing.Point(8, 36)
		Me.optSymbolFilterCommodityGroup.Name = "optSymbolFilterCommodityGroup"
		Me.optSymbolFilterCommodityGroup.Size = New System.Drawing.Size(124, 16)
		Me.optSymbolFilterCommodityGroup.TabIndex = 1
		Me.optSymbolFilterCommodityGroup.Text = "Commodity Group:"
		'
		'optSymbolFilterAll
		'
		Me.optSymbolFilterAll.Location = New System.Drawing.Point(8, 16)
		Me.optSymbolFilterAll.Name = "optSymbolFilterAll"
		Me.optSymbolFilterAll.Size = New System.Drawing.Size(132, 16)
		Me.optSymbolFilterAll.TabIndex = 0
		Me.optSymbolFilterAll.Text = "All Symbols"
		'
		'fraGAInfo
		'
		Me.fraGAInfo.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
		            Or System.Windows.Forms.AnchorStyles.Left) _
		            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.fraGAInfo.Controls.Add(Me.lblctlAIEditor)
		Me.fraGAInfo.Controls.Add(Me.optShorts)
		Me.fraGAInfo.Controls.Add(Me.optLongs)
		Me.fraGAInfo.Controls.Add(Me.lblShowGenes)
		Me.fraGAInfo.Controls.Add(Me.fraFitnessResults)
		Me.fraGAInfo.Controls.Add(Me.lblInformationShort)
		Me.fraGAInfo.Controls.Add(Me.lblInformationLong)
		Me.fraGAInfo.Location = New System.Drawing.Point(4, 289)
		Me.fraGAInfo.Name = "fraGAInfo"
		Me.fraGAInfo.Size = New System.Drawing.Size(871, 390)
		Me.fraGAInfo.TabIndex = 4
		Me.fraGAInfo.TabStop = False
		Me.fraGAInfo.Text = "GA Information"
		'
		'lblctlAIEditor
		'
		Me.lblctlAIEditor.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
		            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.lblctlAIEditor.Location = New System.Drawing.Point(8, 154)
		Me.lblctlAIEditor.Name = "lblctlAIEditor"
		Me.lblctlAIEditor.Size = New System.Drawing.Size(460, 227)
		Me.lblctlAIEditor.TabIndex = 58
		Me.lblctlAIEditor.Text = "lblctlAIEditor"
		Me.lblctlAIEditor.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		Me.lblctlAIEditor.Visible = False
		'
		'optShorts
		'
		Me.optShorts.AccessibleName = ""
		Me.optShorts.Location = New System.Drawing.Point(222, 129)
		Me.optShorts.Name = "optShorts"
		Me.optShorts.Size = New System.Drawing.Size(64, 22)
		Me.optShorts.TabIndex = 61
		Me.optShorts.Text = "Shorts"
		'
		'optLongs
		'
		Me.optLongs.AccessibleName = ""
		Me.optLongs.Checked = True
		Me.optLongs.Location = New System.Drawing.Point(152, 129)
		Me.optLongs.Name = "optLongs"
		Me.optLongs.Size = New System.Drawing.Size(64, 22)
		Me.optLongs.TabIndex = 60
		Me.optLongs.TabStop = True
		Me.optLongs.Text = "Longs"
		'
		'lblShowGenes
		'
		Me.lblShowGenes.AutoSize = True
		Me.lblShowGenes.BackColor = System.Drawing.SystemColors.Control
		Me.lblShowGenes.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblShowGenes.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblShowGenes.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblShowGenes.Location = New System.Drawing.Point(8, 133)
		Me.lblShowGenes.Name = "lblShowGenes"
		Me.lblShowGenes.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblShowGenes.Size = New System.Drawing.Size(135, 14)
		Me.lblShowGenes.TabIndex = 59
		Me.lblShowGenes.Text = "Show Disabled Genes for:"
		'
		'fraFitnessResults
		'
		Me.fraFitnessResults.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
		            Or System.Windows.Forms.AnchorStyles.Left) _
		            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.fraFitnessResults.BackColor = System.Drawing.SystemColors.Control
		Me.fraFitnessResults.Controls.Add(Me.lblctlCurvePlot1)
		Me.fraFitnessResults.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.fraFitnessResults.ForeColor = System.Drawing.SystemColors.ControlText
		Me.fraFitnessResults.Location = New System.Drawing.Point(472, 146)
		Me.fraFitnessResults.Name = "fraFitnessResults"
		Me.fraFitnessResults.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.fraFitnessResults.Size = New System.Drawing.Size(388, 235)
		Me.fraFitnessResults.TabIndex = 56
		Me.fraFitnessResults.TabStop = False
		Me.fraFitnessResults.Text = "Fitness Results"
		'
		'lblctlCurvePlot1
		'
		Me.lblctlCurvePlot1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
		            Or System.Windows.Forms.AnchorStyles.Left) _
		            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.lblctlCurvePlot1.Location = New System.Drawing.Point(4, 16)
		Me.lblctlCurvePlot1.Name = "lblctlCurvePlot1"
		Me.lblctlCurvePlot1.Size = New System.Drawing.Size(380, 215)
		Me.lblctlCurvePlot1.TabIndex = 26
		Me.lblctlCurvePlot1.Text = "ctlCurvePlot1"
		Me.lblctlCurvePlot1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		Me.lblctlCurvePlot1.Visible = False
		'
		'lblInformationShort
		'
		Me.lblInformationShort.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
		            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.lblInformationShort.Location = New System.Drawing.Point(384, 12)
		Me.lblInformationShort.Name = "lblInformationShort"
		Me.lblInformationShort.Size = New System.Drawing.Size(480, 121)
		Me.lblInformationShort.TabIndex = 55
		'
		'lblInformationLong
		'
		Me.lblInformationLong.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
		            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.lblInformationLong.Location = New System.Drawing.Point(8, 16)
		Me.lblInformationLong.Name = "lblInformationLong"
		Me.lblInformationLong.Size = New System.Drawing.Size(527, 117)
		Me.lblInformationLong.TabIndex = 54
		'
		'lblctlGAAccuracy
		'
		Me.lblctlGAAccuracy.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.lblctlGAAccuracy.Location = New System.Drawing.Point(211, 8)
		Me.lblctlGAAccuracy.Name = "lblctlGAAccuracy"
		Me.lblctlGAAccuracy.Size = New System.Drawing.Size(669, 247)
		Me.lblctlGAAccuracy.TabIndex = 59
		Me.lblctlGAAccuracy.Text = "lblctlGAAccuracy"
		Me.lblctlGAAccuracy.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		Me.lblctlGAAccuracy.Visible = False
		'
		'cmdEditSettings
		'
		Me.cmdEditSettings.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.cmdEditSettings.Location = New System.Drawing.Point(671, 686)
		Me.cmdEditSettings.Name = "cmdEditSettings"
		Me.cmdEditSettings.Size = New System.Drawing.Size(64, 24)
		Me.cmdEditSettings.TabIndex = 5
		Me.cmdEditSettings.Text = "&Settings"
		'
		'cmdEditKBs
		'
		Me.cmdEditKBs.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.cmdEditKBs.Location = New System.Drawing.Point(408, 686)
		Me.cmdEditKBs.Name = "cmdEditKBs"
		Me.cmdEditKBs.Size = New System.Drawing.Size(64, 24)
		Me.cmdEditKBs.TabIndex = 9
		Me.cmdEditKBs.Text = "&Edit KBs"
		Me.cmdEditKBs.Visible = False
		'
		'fraDynamic
		'
		Me.fraDynamic.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
		            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.fraDynamic.Controls.Add(Me.lstDate)
		Me.fraDynamic.Location = New System.Drawing.Point(4, 247)
		Me.fraDynamic.Name = "fraDynamic"
		Me.fraDynamic.Size = New System.Drawing.Size(201, 40)
		Me.fraDynamic.TabIndex = 60
		Me.fraDynamic.TabStop = False
		Me.fraDynamic.Text = "Data Collection End Date"
		'
		'lstDate
		'
		Me.lstDate.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
		            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.lstDate.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.lstDate.Location = New System.Drawing.Point(6, 13)
		Me.lstDate.Name = "lstDate"
		Me.lstDate.Size = New System.Drawing.Size(189, 21)
		Me.lstDate.TabIndex = 0
		'
		'chkAutomaticDisable
		'
		Me.chkAutomaticDisable.AutoSize = True
		Me.chkAutomaticDisable.Location = New System.Drawing.Point(7, 16)
		Me.chkAutomaticDisable.Name = "chkAutomaticDisable"
		Me.chkAutomaticDisable.Size = New System.Drawing.Size(126, 17)
		Me.chkAutomaticDisable.TabIndex = 62
		Me.chkAutomaticDisable.Text = "Automatically Disable"
		'
		'txtPercentDisable
		'
		Me.txtPercentDisable.Location = New System.Drawing.Point(144, 14)
		Me.txtPercentDisable.MaxLength = 6
		Me.txtPercentDisable.Name = "txtPercentDisable"
		Me.txtPercentDisable.Size = New System.Drawing.Size(50, 20)
		Me.txtPercentDisable.TabIndex = 63
		Me.txtPercentDisable.Text = "50"
		'
		'lblPercentDisable
		'
		Me.lblPercentDisable.AutoSize = True
		Me.lblPercentDisable.BackColor = System.Drawing.SystemColors.Control
		Me.lblPercentDisable.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblPercentDisable.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblPercentDisable.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblPercentDisable.Location = New System.Drawing.Point(203, 17)
		Me.lblPercentDisable.Name = "lblPercentDisable"
		Me.lblPercentDisable.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblPercentDisable.Size = New System.Drawing.Size(89, 14)
		Me.lblPercentDisable.TabIndex = 64
		Me.lblPercentDisable.Text = "% of Genes with"
		'
		'optHighest
		'
		Me.optHighest.AccessibleName = ""
		Me.optHighest.Location = New System.Drawing.Point(372, 11)
		Me.optHighest.Name = "optHighest"
		Me.optHighest.Size = New System.Drawing.Size(61, 26)
		Me.optHighest.TabIndex = 66
		Me.optHighest.Text = "Highest"
		'
		'optLowest
		'
		Me.optLowest.AccessibleName = ""
		Me.optLowest.Checked = True
		Me.optLowest.Location = New System.Drawing.Point(304, 11)
		Me.optLowest.Name = "optLowest"
		Me.optLowest.Size = New System.Drawing.Size(61, 26)
		Me.optLowest.TabIndex = 65
		Me.optLowest.TabStop = True
		Me.optLowest.Text = "Lowest"
		'
		'cmbMetric
		'
		Me.cmbMetric.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cmbMetric.Location = New System.Drawing.Point(439, 14)
		Me.cmbMetric.Name = "cmbMetric"
		Me.cmbMetric.Size = New System.Drawing.Size(141, 21)
		Me.cmbMetric.TabIndex = 67
		'
		'fraAutoDisable
		'
		Me.fraAutoDisable.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.fraAutoDisable.Controls.Add(Me.cmdUpdate)
		Me.fraAutoDisable.Controls.Add(Me.chkAutomaticDisable)
		Me.fraAutoDisable.Controls.Add(Me.cmbMetric)
		Me.fraAutoDisable.Controls.Add(Me.txtPercentDisable)
		Me.fraAutoDisable.Controls.Add(Me.optHighest)
		Me.fraAutoDisable.Controls.Add(Me.lblPercentDisable)
		Me.fraAutoDisable.Controls.Add(Me.optLowest)
		Me.fraAutoDisable.Location = New System.Drawing.Point(212, 247)
		Me.fraAutoDisable.Name = "fraAutoDisable"
		Me.fraAutoDisable.Size = New System.Drawing.Size(663, 40)
		Me.fraAutoDisable.TabIndex = 68
		Me.fraAutoDisable.TabStop = False
		Me.fraAutoDisable.Text = "Disable Not-Required Genes"
		'
		'cmdUpdate
		'
		Me.cmdUpdate.Location = New System.Drawing.Point(592, 13)
		Me.cmdUpdate.Name = "cmdUpdate"
		Me.cmdUpdate.Size = New System.Drawing.Size(64, 24)
		Me.cmdUpdate.TabIndex = 68
		Me.cmdUpdate.Text = "Update"
		'
		'cmdIniSettings
		'
		Me.cmdIniSettings.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.cmdIniSettings.Location = New System.Drawing.Point(478, 686)
		Me.cmdIniSettings.Name = "cmdIniSettings"
		Me.cmdIniSettings.Size = New System.Drawing.Size(88, 24)
		Me.cmdIniSettings.TabIndex = 69
		Me.cmdIniSettings.Text = "&ARM Settings"
		'
		'frmBlockGA
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
		Me.CancelButton = Me.cmdCancel
		Me.ClientSize = New System.Drawing.Size(885, 714)
		Me.Controls.Add(Me.cmdIniSettings)
		Me.Controls.Add(Me.fraAutoDisable)
		Me.Controls.Add(Me.fraDynamic)
		Me.Controls.Add(Me.cmdEditKBs)
		Me.Controls.Add(Me.cmdEditSettings)
		Me.Controls.Add(Me.fraGAInfo)
		Me.Controls.Add(Me.fraSymbolFilter)
		Me.Controls.Add(Me.cmdCancel)
		Me.Controls.Add(Me.cmdOK)
		Me.Controls.Add(Me.lblctlGAAccuracy)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.Name = "frmBlockGA"
		Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
		Me.Text = "Genetic Algorithm"
		Me.fraSymbolFilter.ResumeLayout(False)
		Me.fraSymbolFilter.PerformLayout()
		Me.fraGAInfo.ResumeLayout(False)
		Me.fraGAInfo.PerformLayout()
		Me.fraFitnessResults.ResumeLayout(False)
		Me.fraDynamic.ResumeLayout(False)
		Me.fraAutoDisable.ResumeLayout(False)
		Me.fraAutoDisable.PerformLayout()
		Me.ResumeLayout(False)

	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Friend WithEvents cmdCancel As System.Windows.Forms.Button
	Friend WithEvents cmdOK As System.Windows.Forms.Button
	Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents fraSymbolFilter As System.Windows.Forms.GroupBox
    Friend WithEvents optSymbolFilterAll As System.Windows.Forms.RadioButton
    Friend WithEvents txtCommodityGroup As System.Windows.Forms.TextBox
    Friend WithEvents txtSymbolList As System.Windows.Forms.TextBox
    Friend WithEvents optSymbolFilterList As System.Windows.Forms.RadioButton
    Friend WithEvents optSymbolFilterCommodityGroup As System.Windows.Forms.RadioButton
	Friend WithEvents cmdEditSettings As System.Windows.Forms.Button
    Friend WithEvents lblInformationLong As System.Windows.Forms.Label
    Friend WithEvents lblInformationShort As System.Windows.Forms.Label
    Public WithEvents fraFitnessResults As System.Windows.Forms.GroupBox
    Friend WithEvents fraGAInfo As System.Windows.Forms.GroupBox
    Friend WithEvents txtRuleFilter As System.Windows.Forms.TextBox
    Friend WithEvents lblctlCurvePlot1 As System.Windows.Forms.Label
    Friend WithEvents lblctlAIEditor As System.Windows.Forms.Label
    Friend WithEvents cmdEditKBs As System.Windows.Forms.Button
    Friend WithEvents fraDynamic As System.Windows.Forms.GroupBox
    Friend WithEvents lstDate As System.Windows.Forms.ComboBox
    Friend WithEvents optShorts As System.Windows.Forms.RadioButton
    Friend WithEvents optLongs As System.Windows.Forms.RadioButton
    Public WithEvents lblShowGenes As System.Windows.Forms.Label
    Friend WithEvents chkAutomaticDisable As System.Windows.Forms.CheckBox
    Friend WithEvents txtPercentDisable As System.Windows.Forms.TextBox
    Public WithEvents lblPercentDisable As System.Windows.Forms.Label
    Friend WithEvents optHighest As System.Windows.Forms.RadioButton
    Friend WithEvents optLowest As System.Windows.Forms.RadioButton
    Friend WithEvents cmbMetric As System.Windows.Forms.ComboBox
    Friend WithEvents fraAutoDisable As System.Windows.Forms.GroupBox
    Friend WithEvents cmdUpdate As System.Windows.Forms.Button
    Friend WithEvents cmdIniSettings As System.Windows.Forms.Button
	Friend WithEvents lblctlGAAccuracy As System.Windows.Forms.Label
#End Region

End Class
