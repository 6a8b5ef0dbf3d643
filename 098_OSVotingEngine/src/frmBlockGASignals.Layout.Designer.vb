Partial Class frmBlockGASignals
    Inherits EldeLin.frmBase

  'NOTE: The following procedure is required by the Windows Form Designer
  'It can be modified using the Windows Form Designer.  
  'Do not modify it using the code editor.
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Me.components = New System.ComponentModel.Container()
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmBlockGASignals))
    Me.cmdCancel = New System.Windows.Forms.Button()
    Me.cmdOK = New System.Windows.Forms.Button()
    Me.fraGASettings = New System.Windows.Forms.GroupBox()
    Me.optCombineExit = New System.Windows.Forms.RadioButton()
    Me.optCombineBars = New System.Windows.Forms.RadioButton()
    Me.cmdTuningSettings = New System.Windows.Forms.Button()
    Me.cmdInternalValidationSettings = New System.Windows.Forms.Button()
    Me.chkInternalValidation = New System.Windows.Forms.CheckBox()
    Me.chkMaxGenesEnabled = New System.Windows.Forms.CheckBox()
    Me.txtMaxGenes = New System.Windows.Forms.TextBox()
    Me.lblIgnoreBars = New System.Windows.Forms.Label()
    Me.txtConsecutiveBars = New System.Windows.Forms.TextBox()
    Me.chkCombineHits = New System.Windows.Forms.CheckBox()
    Me.chkFrequencyDomain = New System.Windows.Forms.CheckBox()
    Me.txtMinGenes = New System.Windows.Forms.TextBox()
    Me.lblMinGenes = New System.Windows.Forms.Label()
    Me.lblDiscretization = New System.Windows.Forms.Label()
    Me.txtDiscretization = New System.Windows.Forms.TextBox()
    Me.txtMutation = New System.Windows.Forms.TextBox()
    Me.txtPopSize = New System.Windows.Forms.TextBox()
    Me.lblIterations = New System.Windows.Forms.Label()
    Me.lblMutation = New System.Windows.Forms.Label()
    Me.lblPopSize = New System.Windows.Forms.Label()
    Me.txtNumRules = New System.Windows.Forms.TextBox()
    Me.lblNumRules = New System.Windows.Forms.Label()
    Me.chkDontCare = New System.Windows.Forms.CheckBox()
    Me.chkAutomatic = New System.Windows.Forms.CheckBox()
    Me.txtReInitialize = New System.Windows.Forms.TextBox()
    Me.lblIterations2 = New System.Windows.Forms.Label()
    Me.lblReinitialize = New System.Windows.Forms.Label()
    Me.optManual = New System.Windows.Forms.RadioButton()
    Me.optMaxIter = New System.Windows.Forms.RadioButton()
    Me.txtIterations = New System.Windows.Forms.TextBox()
    Me.lblIter = New System.Windows.Forms.Label()
    Me.fraConstraints = New System.Windows.Forms.GroupBox()
    Me.txtMinEC = New System.Windows.Forms.TextBox()
    Me.chkMinEC = New System.Windows.Forms.CheckBox()
    Me.chkAutomaticTuning = New System.Windows.Forms.CheckBox()
    Me.txtMaxHits = New System.Windows.Forms.TextBox()
    Me.chkMaxHits = New System.Windows.Forms.CheckBox()
    Me.txtUniqueness = New System.Windows.Forms.TextBox()
    Me.chkUniqueness = New System.Windows.Forms.CheckBox()
    Me.lblMinProfit = New System.Windows.Forms.Label()
    Me.txtHitRate = New System.Windows.Forms.TextBox()
    Me.chkHitRate = New System.Windows.Forms.CheckBox()
    Me.txtMinHits = New System.Windows.Forms.TextBox()
    Me.txtProfit = New System.Windows.Forms.TextBox()
    Me.chkMinHits = New System.Windows.Forms.CheckBox()
    Me.chkProfit = New System.Windows.Forms.CheckBox()
    Me.chkAPR = New System.Windows.Forms.CheckBox()
    Me.txtAPR = New System.Windows.Forms.TextBox()
    Me.txtMinProfit = New System.Windows.Forms.TextBox()
    Me.optBoth = New System.Windows.Forms.RadioButton()
    Me.optShorts = New System.Windows.Forms.RadioButton()
    Me.optLongs = New System.Windows.Forms.RadioButton()
    Me.fraGenRules = New System.Windows.Forms.GroupBox()
    Me.chkRerun = New System.Windows.Forms.CheckBox()
    Me.cmdReset = New System.Windows.Forms.Button()
    Me.lblBarsPriorTo = New System.Windows.Forms.Label()
    Me.txtBarsPriorTo = New System.Windows.Forms.TextBox()
    Me.optCustomDate = New System.Windows.Forms.RadioButton()
    Me.optBacktest = New System.Windows.Forms.RadioButton()
    Me.fraDataPeriod = New System.Windows.Forms.GroupBox()
    Me.txtLastDate = New System.Windows.Forms.TextBox()
    Me.tpLastDate = New System.Windows.Forms.DateTimePicker()
    Me.lblctlAIEditor = New System.Windows.Forms.Label()
    Me.fraConvergenceSettings = New System.Windows.Forms.GroupBox()
    Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
    Me.lblctlAITarget = New System.Windows.Forms.Label()
    Me.optDynamic = New System.Windows.Forms.RadioButton()
    Me.lstDynamicStep = New System.Windows.Forms.ComboBox()
    Me.optStatic = New System.Windows.Forms.RadioButton()
    Me.fraTrain = New System.Windows.Forms.GroupBox()
    Me.chkDynamicLockTrainedPeriods = New System.Windows.Forms.CheckBox()
    Me.tabGrids = New System.Windows.Forms.TabControl()
    Me.tabGenes = New System.Windows.Forms.TabPage()
    Me.tabFilters = New System.Windows.Forms.TabPage()
    Me.lblctlAIDataFilters = New System.Windows.Forms.Label()
    Me.Panel1 = New System.Windows.Forms.Panel()
    Me.Panel2 = New System.Windows.Forms.Panel()
    Me.Label5 = New System.Windows.Forms.Label()
    Me.optFilterAny = New System.Windows.Forms.RadioButton()
    Me.optFilterAll = New System.Windows.Forms.RadioButton()
    Me.Label1 = New System.Windows.Forms.Label()
    Me.optViewShort = New System.Windows.Forms.RadioButton()
    Me.optViewLong = New System.Windows.Forms.RadioButton()
    Me.cmdLoadInputs = New System.Windows.Forms.Button()
    Me.fraAutoReplaceInputs = New System.Windows.Forms.GroupBox()
    Me.pnlAutoReplaceInputs = New System.Windows.Forms.Panel()
    Me.Label4 = New System.Windows.Forms.Label()
    Me.chkAutoInputs = New System.Windows.Forms.CheckBox()
    Me.txtNumInputReplacement = New System.Windows.Forms.TextBox()
    Me.Label3 = New System.Windows.Forms.Label()
    Me.txtNumMaxInputs = New System.Windows.Forms.TextBox()
    Me.Label2 = New System.Windows.Forms.Label()
    Me.chkUploadInputStats = New System.Windows.Forms.CheckBox()
    Me.fraGASettings.SuspendLayout()
    Me.fraConstraints.SuspendLayout()
    Me.fraGenRules.SuspendLayout()
    Me.fraDataPeriod.SuspendLayout()
    Me.fraConvergenceSettings.SuspendLayout()
    Me.fraTrain.SuspendLayout()
    Me.tabGrids.SuspendLayout()
    Me.tabGenes.SuspendLayout()
    Me.tabFilters.SuspendLayout()
    Me.Panel1.SuspendLayout()
    Me.Panel2.SuspendLayout()
    Me.fraAutoReplaceInputs.SuspendLayout()
    Me.pnlAutoReplaceInputs.SuspendLayout()
    Me.SuspendLayout()
    '
    'cmdCancel
    '
    Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Me.cmdCancel.Location = New System.Drawing.Point(754, 619)
    Me.cmdCancel.Name = "cmdCancel"
    Me.cmdCancel.Size = New System.Drawing.Size(64, 24)
    Me.cmdCancel.TabIndex = 0
    Me.cmdCancel.Text = "&Cancel"
    '
    'cmdOK
    '
    Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.cmdOK.Location = New System.Drawing.Point(824, 619)
    Me.cmdOK.Name = "cmdOK"
    Me.cmdOK.Size = New System.Drawing.Size(64, 24)
    Me.cmdOK.TabIndex = 1
    Me.cmdOK.Text = "&OK"
    '
    'fraGASettings
    '
    Me.fraGASettings.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.fraGASettings.BackColor = System.Drawing.SystemColors.Control
    Me.fraGASettings.Controls.Add(Me.optCombineExit)
    Me.fraGASettings.Controls.Add(Me.optCombineBars)
    Me.fraGASettings.Controls.Add(Me.cmdTuningSettings)
    Me.fraGASettings.Controls.Add(Me.cmdInternalValidationSettings)
    Me.fraGASettings.Controls.Add(Me.chkInternalValidation)
    Me.fraGASettings.Controls.Add(Me.chkMaxGenesEnabled)
    Me.fraGASettings.Controls.Add(Me.txtMaxGenes)
    Me.fraGASettings.Controls.Add(Me.lblIgnoreBars)
    Me.fraGASettings.Controls.Add(Me.txtConsecutiveBars)
    Me.fraGASettings.Controls.Add(Me.chkCombineHits)
    Me.fraGASettings.Controls.Add(Me.chkFrequencyDomain)
    Me.fraGASettings.Controls.Add(Me.txtMinGenes)
    Me.fraGASettings.Controls.Add(Me.lblMinGenes)
    Me.fraGASettings.Controls.Add(Me.lblDiscretization)
    Me.fraGASettings.Controls.Add(Me.txtDiscretization)
    Me.fraGASettings.Controls.Add(Me.txtMutation)
    Me.fraGASettings.Controls.Add(Me.txtPopSize)
    Me.fraGASettings.Controls.Add(Me.lblIterations)
    Me.fraGASettings.Controls.Add(Me.lblMutation)
    Me.fraGASettings.Controls.Add(Me.lblPopSize)
    Me.fraGASettings.Controls.Add(Me.txtNumRules)
    Me.fraGASettings.Controls.Add(Me.lblNumRules)
    Me.fraGASettings.Controls.Add(Me.chkDontCare)
    Me.fraGASettings.Controls.Add(Me.chkAutomatic)
    Me.fraGASettings.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.fraGASettings.ForeColor = System.Drawing.SystemColors.ControlText
    Me.fraGASettings.Location = New System.Drawing.Point(457, 228)
    Me.fraGASettings.Name = "fraGASettings"
    Me.fraGASettings.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.fraGASettings.Size = New System.Drawing.Size(431, 218)
    Me.fraGASettings.TabIndex = 9
    Me.fraGASettings.TabStop = False
    Me.fraGASettings.Text = "Genetic Algorithm Settings"
    '
    'optCombineExit
    '
    Me.optCombineExit.AutoSize = True
    Me.optCombineExit.Location = New System.Drawing.Point(103, 141)
    Me.optCombineExit.Name = "optCombineExit"
    Me.optCombineExit.Size = New System.Drawing.Size(118, 18)
    Me.optCombineExit.TabIndex = 35
    Me.optCombineExit.Text = "up to the exit signal"
    Me.optCombineExit.UseVisualStyleBackColor = True
    '
    'optCombineBars
    '
    Me.optCombineBars.AutoSize = True
    Me.optCombineBars.Checked = True
    Me.optCombineBars.Location = New System.Drawing.Point(103, 120)
    Me.optCombineBars.Name = "optCombineBars"
    Me.optCombineBars.Size = New System.Drawing.Size(39, 18)
    Me.optCombineBars.TabIndex = 34
    Me.optCombineBars.TabStop = True
    Me.optCombineBars.Text = "for"
    Me.optCombineBars.UseVisualStyleBackColor = True
    '
    'cmdTuningSettings
    '
    Me.cmdTuningSettings.Location = New System.Drawing.Point(367, 187)
    Me.cmdTuningSettings.Name = "cmdTuningSettings"
    Me.cmdTuningSettings.Size = New System.Drawing.Size(60, 25)
    Me.cmdTuningSettings.TabIndex = 33
    Me.cmdTuningSettings.Text = "Tuning"
    Me.cmdTuningSettings.UseVisualStyleBackColor = True
    '
    'cmdInternalValidationSettings
    '
    Me.cmdInternalValidationSettings.Location = New System.Drawing.Point(159, 187)
    Me.cmdInternalValidationSettings.Name = "cmdInternalValidationSettings"
    Me.cmdInternalValidationSettings.Size = New System.Drawing.Size(60, 25)
    Me.cmdInternalValidationSettings.TabIndex = 32
    Me.cmdInternalValidationSettings.Text = "Settings"
    Me.cmdInternalValidationSettings.UseVisualStyleBackColor = True
    '
    'chkInternalValidation
    '
    Me.chkInternalValidation.AutoSize = True
    Me.chkInternalValidation.Location = New System.Drawing.Point(8, 191)
    Me.chkInternalValidation.Name = "chkInternalValidation"
    Me.chkInternalValidation.Size = New System.Drawing.Size(145, 18)
    Me.chkInternalValidation.TabIndex = 31
    Me.chkInternalValidation.Text = "Enable Internal Validation"
    Me.chkInternalValidation.UseVisualStyleBackColor = True
    '
    'chkMaxGenesEnabled
    '
    Me.chkMaxGenesEnabled.AutoSize = True
    Me.chkMaxGenesEnabled.Location = New System.Drawing.Point(215, 50)
    Me.chkMaxGenesEnabled.Name = "chkMaxGenesEnabled"
    Me.chkMaxGenesEnabled.Size = New System.Drawing.Size(84, 18)
    Me.chkMaxGenesEnabled.TabIndex = 30
    Me.chkMaxGenesEnabled.Text = "Max Genes:"
    '
    'txtMaxGenes
    '
    Me.txtMaxGenes.AcceptsReturn = True
    Me.txtMaxGenes.BackColor = System.Drawing.SystemColors.Window
    Me.txtMaxGenes.Cursor = System.Windows.Forms.Cursors.IBeam
    Me.txtMaxGenes.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.txtMaxGenes.ForeColor = System.Drawing.SystemColors.WindowText
    Me.txtMaxGenes.Location = New System.Drawing.Point(332, 48)
    Me.txtMaxGenes.MaxLength = 6
    Me.txtMaxGenes.Name = "txtMaxGenes"
    Me.txtMaxGenes.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.txtMaxGenes.Size = New System.Drawing.Size(56, 20)
    Me.txtMaxGenes.TabIndex = 29
    '
    'lblIgnoreBars
    '
    Me.lblIgnoreBars.Location = New System.Drawing.Point(207, 122)
    Me.lblIgnoreBars.Name = "lblIgnoreBars"
    Me.lblIgnoreBars.Size = New System.Drawing.Size(197, 16)
    Me.lblIgnoreBars.TabIndex = 27
    Me.lblIgnoreBars.Text = "consecutive Bars on the same Symbol"
    '
    'txtConsecutiveBars
    '
    Me.txtConsecutiveBars.AcceptsReturn = True
    Me.txtConsecutiveBars.BackColor = System.Drawing.SystemColors.Window
    Me.txtConsecutiveBars.Cursor = System.Windows.Forms.Cursors.IBeam
    Me.txtConsecutiveBars.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.txtConsecutiveBars.ForeColor = System.Drawing.SystemColors.WindowText
    Me.txtConsecutiveBars.Location = New System.Drawing.Point(148, 118)
    Me.txtConsecutiveBars.MaxLength = 6
    Me.txtConsecutiveBars.Name = "txtConsecutiveBars"
    Me.txtConsecutiveBars.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.txtConsecutiveBars.Size = New System.Drawing.Size(56, 20)
    Me.txtConsecutiveBars.TabIndex = 26
    '
    'chkCombineHits
    '
    Me.chkCombineHits.Checked = True
    Me.chkCombineHits.CheckState = System.Windows.Forms.CheckState.Checked
    Me.chkCombineHits.Location = New System.Drawing.Point(8, 118)
    Me.chkCombineHits.Name = "chkCombineHits"
    Me.chkCombineHits.Size = New System.Drawing.Size(90, 25)
    Me.chkCombineHits.TabIndex = 25
    Me.chkCombineHits.Text = "Combine Hits"
    '
    'chkFrequencyDomain
    '
    Me.chkFrequencyDomain.Checked = True
    Me.chkFrequencyDomain.CheckState = System.Windows.Forms.CheckState.Checked
    Me.chkFrequencyDomain.Location = New System.Drawing.Point(8, 170)
    Me.chkFrequencyDomain.Name = "chkFrequencyDomain"
    Me.chkFrequencyDomain.Size = New System.Drawing.Size(302, 18)
    Me.chkFrequencyDomain.TabIndex = 15
    Me.chkFrequencyDomain.Text = "Only Allow one Active Gene for each Frequency Domain"
    '
    'txtMinGenes
    '
    Me.txtMinGenes.AcceptsReturn = True
    Me.txtMinGenes.BackColor = System.Drawing.SystemColors.Window
    Me.txtMinGenes.Cursor = System.Windows.Forms.Cursors.IBeam
    Me.txtMinGenes.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.txtMinGenes.ForeColor = System.Drawing.SystemColors.WindowText
    Me.txtMinGenes.Location = New System.Drawing.Point(332, 24)
    Me.txtMinGenes.MaxLength = 6
    Me.txtMinGenes.Name = "txtMinGenes"
    Me.txtMinGenes.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.txtMinGenes.Size = New System.Drawing.Size(56, 20)
    Me.txtMinGenes.TabIndex = 24
    '
    'lblMinGenes
    '
    Me.lblMinGenes.BackColor = System.Drawing.SystemColors.Control
    Me.lblMinGenes.Cursor = System.Windows.Forms.Cursors.Default
    Me.lblMinGenes.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.lblMinGenes.ForeColor = System.Drawing.SystemColors.ControlText
    Me.lblMinGenes.Location = New System.Drawing.Point(212, 28)
    Me.lblMinGenes.Name = "lblMinGenes"
    Me.lblMinGenes.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.lblMinGenes.Size = New System.Drawing.Size(96, 16)
    Me.lblMinGenes.TabIndex = 23
    Me.lblMinGenes.Text = "Min Active Genes: "
    '
    'lblDiscretization
    '
    Me.lblDiscretization.Location = New System.Drawing.Point(212, 76)
    Me.lblDiscretization.Name = "lblDiscretization"
    Me.lblDiscretization.Size = New System.Drawing.Size(120, 16)
    Me.lblDiscretization.TabIndex = 4
    Me.lblDiscretization.Text = "Discretization intervals:"
    '
    'txtDiscretization
    '
    Me.txtDiscretization.BackColor = System.Drawing.SystemColors.Window
    Me.txtDiscretization.Cursor = System.Windows.Forms.Cursors.IBeam
    Me.txtDiscretization.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.txtDiscretization.ForeColor = System.Drawing.SystemColors.WindowText
    Me.txtDiscretization.Location = New System.Drawing.Point(332, 72)
    Me.txtDiscretization.MaxLength = 6
    Me.txtDiscretization.Name = "txtDiscretization"
    Me.txtDiscretization.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.txtDiscretization.Size = New System.Drawing.Size(56, 20)
    Me.txtDiscretization.TabIndex = 4
    '
    'txtMutation
    '
    Me.txtMutation.AcceptsReturn = True
    Me.txtMutation.BackColor = System.Drawing.SystemColors.Window
    Me.txtMutation.Cursor = System.Windows.Forms.Cursors.IBeam
    Me.txtMutation.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.txtMutation.ForeColor = System.Drawing.SystemColors.WindowText
    Me.txtMutation.Location = New System.Drawing.Point(332, 96)
    Me.txtMutation.MaxLength = 6
    Me.txtMutation.Name = "txtMutation"
    Me.txtMutation.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.txtMutation.Size = New System.Drawing.Size(56, 20)
    Me.txtMutation.TabIndex = 5
    '
    'txtPopSize
    '
    Me.txtPopSize.AcceptsReturn = True
    Me.txtPopSize.BackColor = System.Drawing.SystemColors.Window
    Me.txtPopSize.Cursor = System.Windows.Forms.Cursors.IBeam
    Me.txtPopSize.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.txtPopSize.ForeColor = System.Drawing.SystemColors.WindowText
    Me.txtPopSize.Location = New System.Drawing.Point(148, 96)
    Me.txtPopSize.MaxLength = 6
    Me.txtPopSize.Name = "txtPopSize"
    Me.txtPopSize.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.txtPopSize.Size = New System.Drawing.Size(56, 20)
    Me.txtPopSize.TabIndex = 3
    '
    'lblIterations
    '
    Me.lblIterations.BackColor = System.Drawing.SystemColors.Control
    Me.lblIterations.Cursor = System.Windows.Forms.Cursors.Default
    Me.lblIterations.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.lblIterations.ForeColor = System.Drawing.SystemColors.ControlText
    Me.lblIterations.Location = New System.Drawing.Point(456, 16)
    Me.lblIterations.Name = "lblIterations"
    Me.lblIterations.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.lblIterations.Size = New System.Drawing.Size(81, 17)
    Me.lblIterations.TabIndex = 21
    Me.lblIterations.Text = "Iterations:"
    '
    'lblMutation
    '
    Me.lblMutation.BackColor = System.Drawing.SystemColors.Control
    Me.lblMutation.Cursor = System.Windows.Forms.Cursors.Default
    Me.lblMutation.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.lblMutation.ForeColor = System.Drawing.SystemColors.ControlText
    Me.lblMutation.Location = New System.Drawing.Point(212, 100)
    Me.lblMutation.Name = "lblMutation"
    Me.lblMutation.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.lblMutation.Size = New System.Drawing.Size(100, 12)
    Me.lblMutation.TabIndex = 8
    Me.lblMutation.Text = "Mutation Rate (%):"
    '
    'lblPopSize
    '
    Me.lblPopSize.BackColor = System.Drawing.SystemColors.Control
    Me.lblPopSize.Cursor = System.Windows.Forms.Cursors.Default
    Me.lblPopSize.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.lblPopSize.ForeColor = System.Drawing.SystemColors.ControlText
    Me.lblPopSize.Location = New System.Drawing.Point(8, 100)
    Me.lblPopSize.Name = "lblPopSize"
    Me.lblPopSize.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.lblPopSize.Size = New System.Drawing.Size(88, 16)
    Me.lblPopSize.TabIndex = 6
    Me.lblPopSize.Text = "Population Size:"
    '
    'txtNumRules
    '
    Me.txtNumRules.AcceptsReturn = True
    Me.txtNumRules.BackColor = System.Drawing.SystemColors.Window
    Me.txtNumRules.Cursor = System.Windows.Forms.Cursors.IBeam
    Me.txtNumRules.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.txtNumRules.ForeColor = System.Drawing.SystemColors.WindowText
    Me.txtNumRules.Location = New System.Drawing.Point(148, 72)
    Me.txtNumRules.MaxLength = 6
    Me.txtNumRules.Name = "txtNumRules"
    Me.txtNumRules.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.txtNumRules.Size = New System.Drawing.Size(56, 20)
    Me.txtNumRules.TabIndex = 2
    '
    'lblNumRules
    '
    Me.lblNumRules.BackColor = System.Drawing.SystemColors.Control
    Me.lblNumRules.Cursor = System.Windows.Forms.Cursors.Default
    Me.lblNumRules.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.lblNumRules.ForeColor = System.Drawing.SystemColors.ControlText
    Me.lblNumRules.Location = New System.Drawing.Point(8, 76)
    Me.lblNumRules.Name = "lblNumRules"
    Me.lblNumRules.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.lblNumRules.Size = New System.Drawing.Size(96, 16)
    Me.lblNumRules.TabIndex = 2
    Me.lblNumRules.Text = "Number of Rules: "
    '
    'chkDontCare
    '
    Me.chkDontCare.Checked = True
    Me.chkDontCare.CheckState = System.Windows.Forms.CheckState.Checked
    Me.chkDontCare.Location = New System.Drawing.Point(8, 48)
    Me.chkDontCare.Name = "chkDontCare"
    Me.chkDontCare.Size = New System.Drawing.Size(148, 16)
    Me.chkDontCare.TabIndex = 1
    Me.chkDontCare.Text = "Allow Don't Care Genes"
    '
    'chkAutomatic
    '
    Me.chkAutomatic.Checked = True
    Me.chkAutomatic.CheckState = System.Windows.Forms.CheckState.Checked
    Me.chkAutomatic.Location = New System.Drawing.Point(8, 20)
    Me.chkAutomatic.Name = "chkAutomatic"
    Me.chkAutomatic.Size = New System.Drawing.Size(80, 16)
    Me.chkAutomatic.TabIndex = 0
    Me.chkAutomatic.Text = "Automatic"
    '
    'txtReInitialize
    '
    Me.txtReInitialize.AcceptsReturn = True
    Me.txtReInitialize.BackColor = System.Drawing.SystemColors.Window
    Me.txtReInitialize.Cursor = System.Windows.Forms.Cursors.IBeam
    Me.txtReInitialize.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.txtReInitialize.ForeColor = System.Drawing.SystemColors.WindowText
    Me.txtReInitialize.Location = New System.Drawing.Point(262, 44)
    Me.txtReInitialize.MaxLength = 6
    Me.txtReInitialize.Name = "txtReInitialize"
    Me.txtReInitialize.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.txtReInitialize.Size = New System.Drawing.Size(64, 20)
    Me.txtReInitialize.TabIndex = 22
    Me.txtReInitialize.Text = "100"
    '
    'lblIterations2
    '
    Me.lblIterations2.Location = New System.Drawing.Point(336, 44)
    Me.lblIterations2.Name = "lblIterations2"
    Me.lblIterations2.Size = New System.Drawing.Size(52, 16)
    Me.lblIterations2.TabIndex = 18
    Me.lblIterations2.Text = "iterations"
    '
    'lblReinitialize
    '
    Me.lblReinitialize.Location = New System.Drawing.Point(128, 44)
    Me.lblReinitialize.Name = "lblReinitialize"
    Me.lblReinitialize.Size = New System.Drawing.Size(136, 16)
    Me.lblReinitialize.TabIndex = 16
    Me.lblReinitialize.Text = "Reinitialize population every"
    '
    'optManual
    '
    Me.optManual.Location = New System.Drawing.Point(4, 20)
    Me.optManual.Name = "optManual"
    Me.optManual.Size = New System.Drawing.Size(112, 16)
    Me.optManual.TabIndex = 6
    Me.optManual.Text = "Stop Manually"
    '
    'optMaxIter
    '
    Me.optMaxIter.Checked = True
    Me.optMaxIter.Location = New System.Drawing.Point(124, 20)
    Me.optMaxIter.Name = "optMaxIter"
    Me.optMaxIter.Size = New System.Drawing.Size(108, 16)
    Me.optMaxIter.TabIndex = 7
    Me.optMaxIter.TabStop = True
    Me.optMaxIter.Text = "Stop After"
    '
    'txtIterations
    '
    Me.txtIterations.AcceptsReturn = True
    Me.txtIterations.BackColor = System.Drawing.SystemColors.Window
    Me.txtIterations.Cursor = System.Windows.Forms.Cursors.IBeam
    Me.txtIterations.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.txtIterations.ForeColor = System.Drawing.SystemColors.WindowText
    Me.txtIterations.Location = New System.Drawing.Point(262, 20)
    Me.txtIterations.MaxLength = 6
    Me.txtIterations.Name = "txtIterations"
    Me.txtIterations.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.txtIterations.Size = New System.Drawing.Size(64, 20)
    Me.txtIterations.TabIndex = 8
    Me.txtIterations.Text = "1000"
    '
    'lblIter
    '
    Me.lblIter.Location = New System.Drawing.Point(336, 20)
    Me.lblIter.Name = "lblIter"
    Me.lblIter.Size = New System.Drawing.Size(52, 16)
    Me.lblIter.TabIndex = 15
    Me.lblIter.Text = "iterations"
    '
    'fraConstraints
    '
    Me.fraConstraints.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.fraConstraints.Controls.Add(Me.txtMinEC)
    Me.fraConstraints.Controls.Add(Me.chkMinEC)
    Me.fraConstraints.Controls.Add(Me.chkAutomaticTuning)
    Me.fraConstraints.Controls.Add(Me.txtMaxHits)
    Me.fraConstraints.Controls.Add(Me.chkMaxHits)
    Me.fraConstraints.Controls.Add(Me.txtUniqueness)
    Me.fraConstraints.Controls.Add(Me.chkUniqueness)
    Me.fraConstraints.Controls.Add(Me.lblMinProfit)
    Me.fraConstraints.Controls.Add(Me.txtHitRate)
    Me.fraConstraints.Controls.Add(Me.chkHitRate)
    Me.fraConstraints.Controls.Add(Me.txtMinHits)
    Me.fraConstraints.Controls.Add(Me.txtProfit)
    Me.fraConstraints.Controls.Add(Me.chkMinHits)
    Me.fraConstraints.Controls.Add(Me.chkProfit)
    Me.fraConstraints.Controls.Add(Me.chkAPR)
    Me.fraConstraints.Controls.Add(Me.txtAPR)
    Me.fraConstraints.Controls.Add(Me.txtMinProfit)
    Me.fraConstraints.Location = New System.Drawing.Point(693, 2)
    Me.fraConstraints.Name = "fraConstraints"
    Me.fraConstraints.Size = New System.Drawing.Size(195, 231)
    Me.fraConstraints.TabIndex = 8
    Me.fraConstraints.TabStop = False
    Me.fraConstraints.Text = "Minimum Requirements"
    '
    'txtMinEC
    '
    Me.txtMinEC.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.txtMinEC.Location = New System.Drawing.Point(138, 205)
    Me.txtMinEC.MaxLength = 6
    Me.txtMinEC.Name = "txtMinEC"
    Me.txtMinEC.Size = New System.Drawing.Size(49, 20)
    Me.txtMinEC.TabIndex = 17
    '
    'chkMinEC
    '
    Me.chkMinEC.AutoSize = True
    Me.chkMinEC.Location = New System.Drawing.Point(6, 207)
    Me.chkMinEC.Name = "chkMinEC"
    Me.chkMinEC.Size = New System.Drawing.Size(60, 17)
    Me.chkMinEC.TabIndex = 16
    Me.chkMinEC.Text = "Min EC"
    Me.chkMinEC.UseVisualStyleBackColor = True
    '
    'chkAutomaticTuning
    '
    Me.chkAutomaticTuning.AutoSize = True
    Me.chkAutomaticTuning.Location = New System.Drawing.Point(6, 18)
    Me.chkAutomaticTuning.Name = "chkAutomaticTuning"
    Me.chkAutomaticTuning.Size = New System.Drawing.Size(73, 17)
    Me.chkAutomaticTuning.TabIndex = 15
    Me.chkAutomaticTuning.Text = "Automatic"
    '
    'txtMaxHits
    '
    Me.txtMaxHits.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.txtMaxHits.Location = New System.Drawing.Point(138, 158)
    Me.txtMaxHits.MaxLength = 6
    Me.txtMaxHits.Name = "txtMaxHits"
    Me.txtMaxHits.Size = New System.Drawing.Size(49, 20)
    Me.txtMaxHits.TabIndex = 14
    '
    'chkMaxHits
    '
    Me.chkMaxHits.AutoSize = True
    Me.chkMaxHits.Location = New System.Drawing.Point(5, 160)
    Me.chkMaxHits.Name = "chkMaxHits"
    Me.chkMaxHits.Size = New System.Drawing.Size(67, 17)
    Me.chkMaxHits.TabIndex = 13
    Me.chkMaxHits.Text = "Max Hits"
    '
    'txtUniqueness
    '
    Me.txtUniqueness.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.txtUniqueness.Location = New System.Drawing.Point(138, 182)
    Me.txtUniqueness.MaxLength = 6
    Me.txtUniqueness.Name = "txtUniqueness"
    Me.txtUniqueness.Size = New System.Drawing.Size(49, 20)
    Me.txtUniqueness.TabIndex = 12
    '
    'chkUniqueness
    '
    Me.chkUniqueness.AutoSize = True
    Me.chkUniqueness.Location = New System.Drawing.Point(5, 184)
    Me.chkUniqueness.Name = "chkUniqueness"
    Me.chkUniqueness.Size = New System.Drawing.Size(82, 17)
    Me.chkUniqueness.TabIndex = 11
    Me.chkUniqueness.Text = "Uniqueness"
    '
    'lblMinProfit
    '
    Me.lblMinProfit.AutoSize = True
    Me.lblMinProfit.BackColor = System.Drawing.SystemColors.Control
    Me.lblMinProfit.Cursor = System.Windows.Forms.Cursors.Default
    Me.lblMinProfit.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.lblMinProfit.ForeColor = System.Drawing.SystemColors.ControlText
    Me.lblMinProfit.Location = New System.Drawing.Point(32, 88)
    Me.lblMinProfit.Name = "lblMinProfit"
    Me.lblMinProfit.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.lblMinProfit.Size = New System.Drawing.Size(85, 14)
    Me.lblMinProfit.TabIndex = 10
    Me.lblMinProfit.Text = "Min Profit for HR"
    '
    'txtHitRate
    '
    Me.txtHitRate.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.txtHitRate.Location = New System.Drawing.Point(138, 62)
    Me.txtHitRate.MaxLength = 6
    Me.txtHitRate.Name = "txtHitRate"
    Me.txtHitRate.Size = New System.Drawing.Size(49, 20)
    Me.txtHitRate.TabIndex = 3
    '
    'chkHitRate
    '
    Me.chkHitRate.AutoSize = True
    Me.chkHitRate.Location = New System.Drawing.Point(5, 64)
    Me.chkHitRate.Name = "chkHitRate"
    Me.chkHitRate.Size = New System.Drawing.Size(65, 17)
    Me.chkHitRate.TabIndex = 2
    Me.chkHitRate.Text = "Hit Rate"
    '
    'txtMinHits
    '
    Me.txtMinHits.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.txtMinHits.Location = New System.Drawing.Point(138, 134)
    Me.txtMinHits.MaxLength = 6
    Me.txtMinHits.Name = "txtMinHits"
    Me.txtMinHits.Size = New System.Drawing.Size(49, 20)
    Me.txtMinHits.TabIndex = 7
    '
    'txtProfit
    '
    Me.txtProfit.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.txtProfit.Location = New System.Drawing.Point(138, 38)
    Me.txtProfit.MaxLength = 6
    Me.txtProfit.Name = "txtProfit"
    Me.txtProfit.Size = New System.Drawing.Size(49, 20)
    Me.txtProfit.TabIndex = 1
    '
    'chkMinHits
    '
    Me.chkMinHits.AutoSize = True
    Me.chkMinHits.Location = New System.Drawing.Point(5, 136)
    Me.chkMinHits.Name = "chkMinHits"
    Me.chkMinHits.Size = New System.Drawing.Size(64, 17)
    Me.chkMinHits.TabIndex = 6
    Me.chkMinHits.Text = "Min Hits"
    '
    'chkProfit
    '
    Me.chkProfit.AutoSize = True
    Me.chkProfit.Location = New System.Drawing.Point(5, 40)
    Me.chkProfit.Name = "chkProfit"
    Me.chkProfit.Size = New System.Drawing.Size(99, 17)
    Me.chkProfit.TabIndex = 0
    Me.chkProfit.Text = "Profit per Trade"
    '
    'chkAPR
    '
    Me.chkAPR.AutoSize = True
    Me.chkAPR.Location = New System.Drawing.Point(5, 112)
    Me.chkAPR.Name = "chkAPR"
    Me.chkAPR.Size = New System.Drawing.Size(48, 17)
    Me.chkAPR.TabIndex = 4
    Me.chkAPR.Text = "APR"
    '
    'txtAPR
    '
    Me.txtAPR.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.txtAPR.Location = New System.Drawing.Point(138, 110)
    Me.txtAPR.MaxLength = 10
    Me.txtAPR.Name = "txtAPR"
    Me.txtAPR.Size = New System.Drawing.Size(49, 20)
    Me.txtAPR.TabIndex = 5
    '
    'txtMinProfit
    '
    Me.txtMinProfit.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.txtMinProfit.Location = New System.Drawing.Point(138, 86)
    Me.txtMinProfit.MaxLength = 6
    Me.txtMinProfit.Name = "txtMinProfit"
    Me.txtMinProfit.Size = New System.Drawing.Size(49, 20)
    Me.txtMinProfit.TabIndex = 9
    Me.txtMinProfit.Tag = ""
    '
    'optBoth
    '
    Me.optBoth.AccessibleName = ""
    Me.optBoth.Location = New System.Drawing.Point(176, 12)
    Me.optBoth.Name = "optBoth"
    Me.optBoth.Size = New System.Drawing.Size(48, 26)
    Me.optBoth.TabIndex = 2
    Me.optBoth.Text = "Both"
    '
    'optShorts
    '
    Me.optShorts.AccessibleName = ""
    Me.optShorts.Location = New System.Drawing.Point(90, 12)
    Me.optShorts.Name = "optShorts"
    Me.optShorts.Size = New System.Drawing.Size(64, 26)
    Me.optShorts.TabIndex = 1
    Me.optShorts.Text = "Shorts"
    '
    'optLongs
    '
    Me.optLongs.AccessibleName = ""
    Me.optLongs.Location = New System.Drawing.Point(4, 12)
    Me.optLongs.Name = "optLongs"
    Me.optLongs.Size = New System.Drawing.Size(64, 26)
    Me.optLongs.TabIndex = 0
    Me.optLongs.Text = "Longs"
    '
    'fraGenRules
    '
    Me.fraGenRules.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.fraGenRules.Controls.Add(Me.optBoth)
    Me.fraGenRules.Controls.Add(Me.optShorts)
    Me.fraGenRules.Controls.Add(Me.optLongs)
    Me.fraGenRules.Location = New System.Drawing.Point(457, 2)
    Me.fraGenRules.Name = "fraGenRules"
    Me.fraGenRules.Size = New System.Drawing.Size(230, 45)
    Me.fraGenRules.TabIndex = 6
    Me.fraGenRules.TabStop = False
    Me.fraGenRules.Text = "Generate Rules for"
    '
    'chkRerun
    '
    Me.chkRerun.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.chkRerun.Location = New System.Drawing.Point(457, 624)
    Me.chkRerun.Name = "chkRerun"
    Me.chkRerun.Size = New System.Drawing.Size(106, 16)
    Me.chkRerun.TabIndex = 3
    Me.chkRerun.Text = "Train GA"
    '
    'cmdReset
    '
    Me.cmdReset.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.cmdReset.Location = New System.Drawing.Point(584, 619)
    Me.cmdReset.Name = "cmdReset"
    Me.cmdReset.Size = New System.Drawing.Size(64, 24)
    Me.cmdReset.TabIndex = 2
    Me.cmdReset.Text = "Reset GA"
    '
    'lblBarsPriorTo
    '
    Me.lblBarsPriorTo.AutoSize = True
    Me.lblBarsPriorTo.Location = New System.Drawing.Point(74, 41)
    Me.lblBarsPriorTo.Name = "lblBarsPriorTo"
    Me.lblBarsPriorTo.Size = New System.Drawing.Size(62, 13)
    Me.lblBarsPriorTo.TabIndex = 3
    Me.lblBarsPriorTo.Text = "bars prior to"
    '
    'txtBarsPriorTo
    '
    Me.txtBarsPriorTo.AcceptsReturn = True
    Me.txtBarsPriorTo.BackColor = System.Drawing.SystemColors.Window
    Me.txtBarsPriorTo.Cursor = System.Windows.Forms.Cursors.IBeam
    Me.txtBarsPriorTo.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.txtBarsPriorTo.ForeColor = System.Drawing.SystemColors.WindowText
    Me.txtBarsPriorTo.Location = New System.Drawing.Point(20, 37)
    Me.txtBarsPriorTo.MaxLength = 6
    Me.txtBarsPriorTo.Name = "txtBarsPriorTo"
    Me.txtBarsPriorTo.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.txtBarsPriorTo.Size = New System.Drawing.Size(50, 20)
    Me.txtBarsPriorTo.TabIndex = 2
    '
    'optCustomDate
    '
    Me.optCustomDate.Location = New System.Drawing.Point(4, 37)
    Me.optCustomDate.Name = "optCustomDate"
    Me.optCustomDate.Size = New System.Drawing.Size(16, 24)
    Me.optCustomDate.TabIndex = 1
    '
    'optBacktest
    '
    Me.optBacktest.Location = New System.Drawing.Point(4, 14)
    Me.optBacktest.Name = "optBacktest"
    Me.optBacktest.Size = New System.Drawing.Size(128, 20)
    Me.optBacktest.TabIndex = 0
    Me.optBacktest.Text = "Use backtest period"
    '
    'fraDataPeriod
    '
    Me.fraDataPeriod.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.fraDataPeriod.Controls.Add(Me.txtLastDate)
    Me.fraDataPeriod.Controls.Add(Me.tpLastDate)
    Me.fraDataPeriod.Controls.Add(Me.lblBarsPriorTo)
    Me.fraDataPeriod.Controls.Add(Me.txtBarsPriorTo)
    Me.fraDataPeriod.Controls.Add(Me.optCustomDate)
    Me.fraDataPeriod.Controls.Add(Me.optBacktest)
    Me.fraDataPeriod.Location = New System.Drawing.Point(457, 144)
    Me.fraDataPeriod.Name = "fraDataPeriod"
    Me.fraDataPeriod.Size = New System.Drawing.Size(230, 65)
    Me.fraDataPeriod.TabIndex = 7
    Me.fraDataPeriod.TabStop = False
    Me.fraDataPeriod.Text = "Data Collection Period"
    '
    'txtLastDate
    '
    Me.txtLastDate.AcceptsReturn = True
    Me.txtLastDate.BackColor = System.Drawing.SystemColors.Window
    Me.txtLastDate.Cursor = System.Windows.Forms.Cursors.IBeam
    Me.txtLastDate.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.txtLastDate.ForeColor = System.Drawing.SystemColors.WindowText
    Me.txtLastDate.Location = New System.Drawing.Point(137, 37)
    Me.txtLastDate.MaxLength = 0
    Me.txtLastDate.Name = "txtLastDate"
    Me.txtLastDate.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.txtLastDate.Size = New System.Drawing.Size(87, 20)
    Me.txtLastDate.TabIndex = 28
    Me.txtLastDate.Visible = False
    '
    'tpLastDate
    '
    Me.tpLastDate.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
    Me.tpLastDate.Location = New System.Drawing.Point(137, 38)
    Me.tpLastDate.Name = "tpLastDate"
    Me.tpLastDate.Size = New System.Drawing.Size(88, 20)
    Me.tpLastDate.TabIndex = 14
    '
    'lblctlAIEditor
    '
    Me.lblctlAIEditor.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.lblctlAIEditor.Location = New System.Drawing.Point(0, 0)
    Me.lblctlAIEditor.Name = "lblctlAIEditor"
    Me.lblctlAIEditor.Size = New System.Drawing.Size(432, 368)
    Me.lblctlAIEditor.TabIndex = 4
    Me.lblctlAIEditor.Text = "lblctlAIEditor"
    Me.lblctlAIEditor.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
    Me.lblctlAIEditor.Visible = False
    '
    'fraConvergenceSettings
    '
    Me.fraConvergenceSettings.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.fraConvergenceSettings.Controls.Add(Me.lblIter)
    Me.fraConvergenceSettings.Controls.Add(Me.txtReInitialize)
    Me.fraConvergenceSettings.Controls.Add(Me.optManual)
    Me.fraConvergenceSettings.Controls.Add(Me.lblIterations2)
    Me.fraConvergenceSettings.Controls.Add(Me.optMaxIter)
    Me.fraConvergenceSettings.Controls.Add(Me.lblReinitialize)
    Me.fraConvergenceSettings.Controls.Add(Me.txtIterations)
    Me.fraConvergenceSettings.Location = New System.Drawing.Point(457, 452)
    Me.fraConvergenceSettings.Name = "fraConvergenceSettings"
    Me.fraConvergenceSettings.Size = New System.Drawing.Size(431, 68)
    Me.fraConvergenceSettings.TabIndex = 10
    Me.fraConvergenceSettings.TabStop = False
    Me.fraConvergenceSettings.Text = "Convergence Settings"
    '
    'lblctlAITarget
    '
    Me.lblctlAITarget.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.lblctlAITarget.Location = New System.Drawing.Point(6, 3)
    Me.lblctlAITarget.Name = "lblctlAITarget"
    Me.lblctlAITarget.Size = New System.Drawing.Size(441, 210)
    Me.lblctlAITarget.TabIndex = 5
    Me.lblctlAITarget.Text = "lblctlAITarget"
    Me.lblctlAITarget.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
    Me.lblctlAITarget.Visible = False
    '
    'optDynamic
    '
    Me.optDynamic.Location = New System.Drawing.Point(4, 35)
    Me.optDynamic.Name = "optDynamic"
    Me.optDynamic.Size = New System.Drawing.Size(74, 19)
    Me.optDynamic.TabIndex = 1
    Me.optDynamic.Text = "Dynamic:"
    '
    'lstDynamicStep
    '
    Me.lstDynamicStep.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.lstDynamicStep.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
    Me.lstDynamicStep.Location = New System.Drawing.Point(137, 33)
    Me.lstDynamicStep.Name = "lstDynamicStep"
    Me.lstDynamicStep.Size = New System.Drawing.Size(88, 21)
    Me.lstDynamicStep.TabIndex = 2
    '
    'optStatic
    '
    Me.optStatic.Location = New System.Drawing.Point(4, 13)
    Me.optStatic.Name = "optStatic"
    Me.optStatic.Size = New System.Drawing.Size(62, 19)
    Me.optStatic.TabIndex = 0
    Me.optStatic.Text = "Static"
    '
    'fraTrain
    '
    Me.fraTrain.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.fraTrain.Controls.Add(Me.chkDynamicLockTrainedPeriods)
    Me.fraTrain.Controls.Add(Me.lstDynamicStep)
    Me.fraTrain.Controls.Add(Me.optDynamic)
    Me.fraTrain.Controls.Add(Me.optStatic)
    Me.fraTrain.Location = New System.Drawing.Point(457, 53)
    Me.fraTrain.Name = "fraTrain"
    Me.fraTrain.Size = New System.Drawing.Size(230, 85)
    Me.fraTrain.TabIndex = 12
    Me.fraTrain.TabStop = False
    Me.fraTrain.Text = "Train GA"
    '
    'chkDynamicLockTrainedPeriods
    '
    Me.chkDynamicLockTrainedPeriods.AutoSize = True
    Me.chkDynamicLockTrainedPeriods.Location = New System.Drawing.Point(38, 60)
    Me.chkDynamicLockTrainedPeriods.Name = "chkDynamicLockTrainedPeriods"
    Me.chkDynamicLockTrainedPeriods.Size = New System.Drawing.Size(164, 17)
    Me.chkDynamicLockTrainedPeriods.TabIndex = 3
    Me.chkDynamicLockTrainedPeriods.Text = "Lock trained dynamic periods"
    Me.chkDynamicLockTrainedPeriods.UseVisualStyleBackColor = True
    '
    'tabGrids
    '
    Me.tabGrids.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.tabGrids.Controls.Add(Me.tabGenes)
    Me.tabGrids.Controls.Add(Me.tabFilters)
    Me.tabGrids.Location = New System.Drawing.Point(4, 246)
    Me.tabGrids.Name = "tabGrids"
    Me.tabGrids.SelectedIndex = 0
    Me.tabGrids.Size = New System.Drawing.Size(443, 394)
    Me.tabGrids.TabIndex = 14
    '
    'tabGenes
    '
    Me.tabGenes.Controls.Add(Me.lblctlAIEditor)
    Me.tabGenes.Location = New System.Drawing.Point(4, 22)
    Me.tabGenes.Name = "tabGenes"
    Me.tabGenes.Size = New System.Drawing.Size(435, 368)
    Me.tabGenes.TabIndex = 0
    Me.tabGenes.Text = "Genes"
    '
    'tabFilters
    '
    Me.tabFilters.Controls.Add(Me.lblctlAIDataFilters)
    Me.tabFilters.Location = New System.Drawing.Point(4, 22)
    Me.tabFilters.Name = "tabFilters"
    Me.tabFilters.Size = New System.Drawing.Size(435, 368)
    Me.tabFilters.TabIndex = 1
    Me.tabFilters.Text = "Data Filters"
    Me.tabFilters.Visible = False
    '
    'lblctlAIDataFilters
    '
    Me.lblctlAIDataFilters.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.lblctlAIDataFilters.Location = New System.Drawing.Point(0, 0)
    Me.lblctlAIDataFilters.Name = "lblctlAIDataFilters"
    Me.lblctlAIDataFilters.Size = New System.Drawing.Size(449, 368)
    Me.lblctlAIDataFilters.TabIndex = 5
    Me.lblctlAIDataFilters.Text = "lblctlAIDataFilters"
    Me.lblctlAIDataFilters.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
    Me.lblctlAIDataFilters.Visible = False
    '
    'Panel1
    '
    Me.Panel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.Panel1.Controls.Add(Me.Panel2)
    Me.Panel1.Controls.Add(Me.Label1)
    Me.Panel1.Controls.Add(Me.optViewShort)
    Me.Panel1.Controls.Add(Me.optViewLong)
    Me.Panel1.Location = New System.Drawing.Point(4, 216)
    Me.Panel1.Name = "Panel1"
    Me.Panel1.Size = New System.Drawing.Size(443, 24)
    Me.Panel1.TabIndex = 16
    '
    'Panel2
    '
    Me.Panel2.Controls.Add(Me.Label5)
    Me.Panel2.Controls.Add(Me.optFilterAny)
    Me.Panel2.Controls.Add(Me.optFilterAll)
    Me.Panel2.Location = New System.Drawing.Point(245, 1)
    Me.Panel2.Name = "Panel2"
    Me.Panel2.Size = New System.Drawing.Size(194, 21)
    Me.Panel2.TabIndex = 31
    '
    'Label5
    '
    Me.Label5.AutoSize = True
    Me.Label5.Location = New System.Drawing.Point(12, 4)
    Me.Label5.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
    Me.Label5.Name = "Label5"
    Me.Label5.Size = New System.Drawing.Size(87, 13)
    Me.Label5.TabIndex = 30
    Me.Label5.Text = "Filter Consensus:"
    '
    'optFilterAny
    '
    Me.optFilterAny.AutoSize = True
    Me.optFilterAny.Location = New System.Drawing.Point(151, 3)
    Me.optFilterAny.Margin = New System.Windows.Forms.Padding(6)
    Me.optFilterAny.Name = "optFilterAny"
    Me.optFilterAny.Size = New System.Drawing.Size(43, 17)
    Me.optFilterAny.TabIndex = 29
    Me.optFilterAny.TabStop = True
    Me.optFilterAny.Text = "Any"
    Me.optFilterAny.UseVisualStyleBackColor = True
    '
    'optFilterAll
    '
    Me.optFilterAll.AutoSize = True
    Me.optFilterAll.Checked = True
    Me.optFilterAll.Location = New System.Drawing.Point(111, 3)
    Me.optFilterAll.Margin = New System.Windows.Forms.Padding(6)
    Me.optFilterAll.Name = "optFilterAll"
    Me.optFilterAll.Size = New System.Drawing.Size(36, 17)
    Me.optFilterAll.TabIndex = 28
    Me.optFilterAll.TabStop = True
    Me.optFilterAll.Text = "All"
    Me.optFilterAll.UseVisualStyleBackColor = True
    '
    'Label1
    '
    Me.Label1.AutoSize = True
    Me.Label1.Location = New System.Drawing.Point(3, 4)
    Me.Label1.Name = "Label1"
    Me.Label1.Size = New System.Drawing.Size(33, 13)
    Me.Label1.TabIndex = 18
    Me.Label1.Text = "View:"
    '
    'optViewShort
    '
    Me.optViewShort.AutoSize = True
    Me.optViewShort.Location = New System.Drawing.Point(97, 3)
    Me.optViewShort.Name = "optViewShort"
    Me.optViewShort.Size = New System.Drawing.Size(50, 17)
    Me.optViewShort.TabIndex = 17
    Me.optViewShort.TabStop = True
    Me.optViewShort.Text = "Short"
    Me.optViewShort.UseVisualStyleBackColor = True
    '
    'optViewLong
    '
    Me.optViewLong.AutoSize = True
    Me.optViewLong.Checked = True
    Me.optViewLong.Location = New System.Drawing.Point(42, 3)
    Me.optViewLong.Name = "optViewLong"
    Me.optViewLong.Size = New System.Drawing.Size(49, 17)
    Me.optViewLong.TabIndex = 16
    Me.optViewLong.TabStop = True
    Me.optViewLong.Text = "Long"
    Me.optViewLong.UseVisualStyleBackColor = True
    '
    'cmdLoadInputs
    '
    Me.cmdLoadInputs.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.cmdLoadInputs.Location = New System.Drawing.Point(654, 619)
    Me.cmdLoadInputs.Name = "cmdLoadInputs"
    Me.cmdLoadInputs.Size = New System.Drawing.Size(79, 24)
    Me.cmdLoadInputs.TabIndex = 17
    Me.cmdLoadInputs.Text = "Load Inputs"
    '
    'fraAutoReplaceInputs
    '
    Me.fraAutoReplaceInputs.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.fraAutoReplaceInputs.Controls.Add(Me.pnlAutoReplaceInputs)
    Me.fraAutoReplaceInputs.Controls.Add(Me.chkUploadInputStats)
    Me.fraAutoReplaceInputs.Location = New System.Drawing.Point(457, 526)
    Me.fraAutoReplaceInputs.Name = "fraAutoReplaceInputs"
    Me.fraAutoReplaceInputs.Size = New System.Drawing.Size(431, 90)
    Me.fraAutoReplaceInputs.TabIndex = 18
    Me.fraAutoReplaceInputs.TabStop = False
    Me.fraAutoReplaceInputs.Text = "Auto Inputs"
    '
    'pnlAutoReplaceInputs
    '
    Me.pnlAutoReplaceInputs.Controls.Add(Me.Label4)
    Me.pnlAutoReplaceInputs.Controls.Add(Me.chkAutoInputs)
    Me.pnlAutoReplaceInputs.Controls.Add(Me.txtNumInputReplacement)
    Me.pnlAutoReplaceInputs.Controls.Add(Me.Label3)
    Me.pnlAutoReplaceInputs.Controls.Add(Me.txtNumMaxInputs)
    Me.pnlAutoReplaceInputs.Controls.Add(Me.Label2)
    Me.pnlAutoReplaceInputs.Location = New System.Drawing.Point(4, 36)
    Me.pnlAutoReplaceInputs.Name = "pnlAutoReplaceInputs"
    Me.pnlAutoReplaceInputs.Size = New System.Drawing.Size(421, 50)
    Me.pnlAutoReplaceInputs.TabIndex = 19
    '
    'Label4
    '
    Me.Label4.Location = New System.Drawing.Point(355, 28)
    Me.Label4.Name = "Label4"
    Me.Label4.Size = New System.Drawing.Size(46, 16)
    Me.Label4.TabIndex = 20
    Me.Label4.Text = "Inputs"
    '
    'chkAutoInputs
    '
    Me.chkAutoInputs.AutoSize = True
    Me.chkAutoInputs.Location = New System.Drawing.Point(4, 4)
    Me.chkAutoInputs.Name = "chkAutoInputs"
    Me.chkAutoInputs.Size = New System.Drawing.Size(166, 17)
    Me.chkAutoInputs.TabIndex = 1
    Me.chkAutoInputs.Text = "Automatic Input Replacement"
    Me.chkAutoInputs.UseVisualStyleBackColor = True
    '
    'txtNumInputReplacement
    '
    Me.txtNumInputReplacement.Location = New System.Drawing.Point(312, 25)
    Me.txtNumInputReplacement.MaxLength = 4
    Me.txtNumInputReplacement.Name = "txtNumInputReplacement"
    Me.txtNumInputReplacement.Size = New System.Drawing.Size(37, 20)
    Me.txtNumInputReplacement.TabIndex = 19
    Me.txtNumInputReplacement.Text = "10"
    '
    'Label3
    '
    Me.Label3.Location = New System.Drawing.Point(218, 28)
    Me.Label3.Name = "Label3"
    Me.Label3.Size = New System.Drawing.Size(93, 16)
    Me.Label3.TabIndex = 18
    Me.Label3.Text = "Work Space:"
    '
    'txtNumMaxInputs
    '
    Me.txtNumMaxInputs.Location = New System.Drawing.Point(312, 2)
    Me.txtNumMaxInputs.MaxLength = 4
    Me.txtNumMaxInputs.Name = "txtNumMaxInputs"
    Me.txtNumMaxInputs.Size = New System.Drawing.Size(37, 20)
    Me.txtNumMaxInputs.TabIndex = 2
    Me.txtNumMaxInputs.Text = "50"
    '
    'Label2
    '
    Me.Label2.Location = New System.Drawing.Point(218, 5)
    Me.Label2.Name = "Label2"
    Me.Label2.Size = New System.Drawing.Size(93, 16)
    Me.Label2.TabIndex = 17
    Me.Label2.Text = "Target Inputs:"
    '
    'chkUploadInputStats
    '
    Me.chkUploadInputStats.AutoSize = True
    Me.chkUploadInputStats.Location = New System.Drawing.Point(8, 19)
    Me.chkUploadInputStats.Name = "chkUploadInputStats"
    Me.chkUploadInputStats.Size = New System.Drawing.Size(132, 17)
    Me.chkUploadInputStats.TabIndex = 0
    Me.chkUploadInputStats.Text = "Upload Input Statistics"
    Me.chkUploadInputStats.UseVisualStyleBackColor = True
    '
    'frmBlockGASignals
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
    Me.ClientSize = New System.Drawing.Size(892, 647)
    Me.Controls.Add(Me.fraAutoReplaceInputs)
    Me.Controls.Add(Me.cmdLoadInputs)
    Me.Controls.Add(Me.Panel1)
    Me.Controls.Add(Me.tabGrids)
    Me.Controls.Add(Me.fraTrain)
    Me.Controls.Add(Me.fraConstraints)
    Me.Controls.Add(Me.fraGenRules)
    Me.Controls.Add(Me.lblctlAITarget)
    Me.Controls.Add(Me.fraConvergenceSettings)
    Me.Controls.Add(Me.cmdReset)
    Me.Controls.Add(Me.chkRerun)
    Me.Controls.Add(Me.fraDataPeriod)
    Me.Controls.Add(Me.fraGASettings)
    Me.Controls.Add(Me.cmdCancel)
    Me.Controls.Add(Me.cmdOK)
    Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
    Me.MinimumSize = New System.Drawing.Size(900, 620)
    Me.Name = "frmBlockGASignals"
    Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
    Me.Text = "frmBlockGASignals"
    Me.fraGASettings.ResumeLayout(False)
    Me.fraGASettings.PerformLayout()
    Me.fraConstraints.ResumeLayout(False)
    Me.fraConstraints.PerformLayout()
    Me.fraGenRules.ResumeLayout(False)
    Me.fraDataPeriod.ResumeLayout(False)
    Me.fraDataPeriod.PerformLayout()
    Me.fraConvergenceSettings.ResumeLayout(False)
    Me.fraConvergenceSettings.PerformLayout()
    Me.fraTrain.ResumeLayout(False)
    Me.fraTrain.PerformLayout()
    Me.tabGrids.ResumeLayout(False)
    Me.tabGenes.ResumeLayout(False)
    Me.tabFilters.ResumeLayout(False)
    Me.Panel1.ResumeLayout(False)
    Me.Panel1.PerformLayout()
    Me.Panel2.ResumeLayout(False)
    Me.Panel2.PerformLayout()
    Me.fraAutoReplaceInputs.ResumeLayout(False)
    Me.fraAutoReplaceInputs.PerformLayout()
    Me.pnlAutoReplaceInputs.ResumeLayout(False)
    Me.pnlAutoReplaceInputs.PerformLayout()
    Me.ResumeLayout(False)

  End Sub

End Class
