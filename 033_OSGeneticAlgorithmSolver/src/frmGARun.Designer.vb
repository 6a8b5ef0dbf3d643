Partial Public Class frmGARun

    Friend WithEvents fraTrain As System.Windows.Forms.GroupBox
    Friend WithEvents lstDynamicStep As System.Windows.Forms.ComboBox
    Friend WithEvents optDynamic As System.Windows.Forms.RadioButton
    Friend WithEvents optStatic As System.Windows.Forms.RadioButton
    Friend WithEvents txtUniqueness As System.Windows.Forms.TextBox
    Friend WithEvents chkUniqueness As System.Windows.Forms.CheckBox
    Friend WithEvents chkFrequencyDomain As System.Windows.Forms.CheckBox
    Friend WithEvents txtMaxHits As System.Windows.Forms.TextBox
    Friend WithEvents chkMaxHits As System.Windows.Forms.CheckBox
    Friend WithEvents lblIgnoreBars As System.Windows.Forms.Label
    Public WithEvents txtConsecutiveBars As System.Windows.Forms.TextBox
    Friend WithEvents chkCombineHits As System.Windows.Forms.CheckBox
    Friend WithEvents txtMinEC As System.Windows.Forms.TextBox
    Friend WithEvents chkMinEC As System.Windows.Forms.CheckBox
    Friend WithEvents lblTuneEC As System.Windows.Forms.Label
    Friend WithEvents lblTuneUniqueness As System.Windows.Forms.Label
    Friend WithEvents lblTuneAPR As System.Windows.Forms.Label
    Friend WithEvents lblTuneHR As System.Windows.Forms.Label
    Friend WithEvents lblTunePPT As System.Windows.Forms.Label
    Friend WithEvents lblTuneHits As System.Windows.Forms.Label
    Friend WithEvents lblTuneConstraintMinHits As System.Windows.Forms.Label
    Friend WithEvents lblTuneConstraintEC As System.Windows.Forms.Label
    Friend WithEvents lblTuneConstraintUniqueness As System.Windows.Forms.Label
    Friend WithEvents lblTuneConstraintAPR As System.Windows.Forms.Label
    Friend WithEvents lblTuneConstraintHR As System.Windows.Forms.Label
    Friend WithEvents lblTuneConstraintPPT As System.Windows.Forms.Label
    Public WithEvents txtMaxGenes As System.Windows.Forms.TextBox
    Friend WithEvents chkMaxGenes As System.Windows.Forms.CheckBox
    Friend WithEvents optCombineUpToExit As System.Windows.Forms.RadioButton
    Friend WithEvents optCombineBars As System.Windows.Forms.RadioButton
#Region " Windows Form Designer generated code "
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
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Public WithEvents lblIterations As System.Windows.Forms.Label
    Public WithEvents lblHiddenNeuronsEL As System.Windows.Forms.Label
    Public WithEvents lblHiddenNeurons As System.Windows.Forms.Label
    Public WithEvents lblMaxSamples As System.Windows.Forms.Label
    Friend WithEvents lblConvSettings As System.Windows.Forms.Label
    Public WithEvents lblInputs As System.Windows.Forms.Label
    Public WithEvents cmdReset As System.Windows.Forms.Button
    Public WithEvents fraFitnessResults As System.Windows.Forms.GroupBox
    Friend WithEvents fraDataPeriod As System.Windows.Forms.GroupBox
    Friend WithEvents fraGenRules As System.Windows.Forms.GroupBox
    Public WithEvents fraGASettings As System.Windows.Forms.GroupBox
    Public WithEvents txtMutation As System.Windows.Forms.TextBox
    Public WithEvents txtPopSize As System.Windows.Forms.TextBox
    Public WithEvents txtNumRules As System.Windows.Forms.TextBox
    Friend WithEvents lblDuscretization As System.Windows.Forms.Label
    Public WithEvents lblMutation As System.Windows.Forms.Label
    Public WithEvents lblPopSize As System.Windows.Forms.Label
    Public WithEvents lblNumRules As System.Windows.Forms.Label
    Public WithEvents txtLastDate As System.Windows.Forms.TextBox
    Friend WithEvents lblBarsPriorTo As System.Windows.Forms.Label
    Public WithEvents txtBarsPriorTo As System.Windows.Forms.TextBox
    Friend WithEvents optCustomDate As System.Windows.Forms.RadioButton
    Friend WithEvents optBackTest As System.Windows.Forms.RadioButton
    Friend WithEvents optBoth As System.Windows.Forms.RadioButton
    Friend WithEvents optShorts As System.Windows.Forms.RadioButton
    Friend WithEvents optLongs As System.Windows.Forms.RadioButton
    Public WithEvents cmdStopGA As System.Windows.Forms.Button
    Public WithEvents txtDiscretization As System.Windows.Forms.TextBox
    Friend WithEvents chkDontCare As System.Windows.Forms.CheckBox
    Public WithEvents fraConstraints As System.Windows.Forms.GroupBox
    Friend WithEvents txtHitRate As System.Windows.Forms.TextBox
    Friend WithEvents chkHitRate As System.Windows.Forms.CheckBox
    Friend WithEvents txtHits As System.Windows.Forms.TextBox
    Friend WithEvents lblRewardRisk As System.Windows.Forms.Label
    Friend WithEvents txtAPR As System.Windows.Forms.TextBox
    Friend WithEvents txtProfit As System.Windows.Forms.TextBox
    Friend WithEvents chkHits As System.Windows.Forms.CheckBox
    Friend WithEvents chkRewardRisk As System.Windows.Forms.CheckBox
    Friend WithEvents chkAPR As System.Windows.Forms.CheckBox
    Friend WithEvents chkProfit As System.Windows.Forms.CheckBox
    Friend WithEvents chkAutomatic As System.Windows.Forms.CheckBox
    Friend WithEvents txtRewardRisk As System.Windows.Forms.TextBox
    Public WithEvents lblctlCurvePlot1 As System.Windows.Forms.Label
    Public WithEvents lblMinProfit As System.Windows.Forms.Label
    Friend WithEvents txtMinProfit As System.Windows.Forms.TextBox
    Public WithEvents txtMinGenes As System.Windows.Forms.TextBox
    Public WithEvents lblMinGenes As System.Windows.Forms.Label
    Public WithEvents sbMainStatus As System.Windows.Forms.StatusBar
    Friend WithEvents StatusBarPanel1 As System.Windows.Forms.StatusBarPanel
    Friend WithEvents StatusBarPanel2 As System.Windows.Forms.StatusBarPanel
    Public WithEvents lblNoGenes As System.Windows.Forms.Label
    Public WithEvents txtNoGenes As System.Windows.Forms.TextBox
    Public WithEvents fraConvergence As System.Windows.Forms.GroupBox
    Friend WithEvents lblStop As System.Windows.Forms.Label
    Friend WithEvents optManual As System.Windows.Forms.RadioButton
    Friend WithEvents optMaxIter As System.Windows.Forms.RadioButton
    Public WithEvents txtIterations As System.Windows.Forms.TextBox
    Friend WithEvents lblIter As System.Windows.Forms.Label
    Friend WithEvents lblIterations2 As System.Windows.Forms.Label
    Friend WithEvents lblReinitialize As System.Windows.Forms.Label
    Friend WithEvents txtReinitialize As System.Windows.Forms.TextBox

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmGARun))
        Me.Label2 = New System.Windows.Forms.Label
        Me.lblIterations = New System.Windows.Forms.Label
        Me.lblHiddenNeuronsEL = New System.Windows.Forms.Label
        Me.lblHiddenNeurons = New System.Windows.Forms.Label
        Me.lblMaxSamples = New System.Windows.Forms.Label
        Me.lblConvSettings = New System.Windows.Forms.Label
        Me.lblInputs = New System.Windows.Forms.Label
        Me.cmdStopGA = New System.Windows.Forms.Button
        Me.cmdReset = New System.Windows.Forms.Button
        Me.fraFitnessResults = New System.Windows.Forms.GroupBox
        Me.lblctlCurvePlot1 = New System.Windows.Forms.Label
        Me.fraDataPeriod = New System.Windows.Forms.GroupBox
        Me.lblBarsPriorTo = New System.Windows.Forms.Label
        Me.txtLastDate = New System.Windows.Forms.TextBox
        Me.txtBarsPriorTo = New System.Windows.Forms.TextBox
        Me.optCustomDate = New System.Windows.Forms.RadioButton
        Me.optBackTest = New System.Windows.Forms.RadioButton
        Me.fraGenRules = New System.Windows.Forms.GroupBox
        Me.optBoth = New System.Windows.Forms.RadioButton
        Me.optShorts = New System.Windows.Forms.RadioButton
        Me.optLongs = New System.Windows.Forms.RadioButton
        Me.fraGASettings = New System.Windows.Forms.GroupBox
        Me.optCombineUpToExit = New System.Windows.Forms.RadioButton
        Me.optCombineBars = New System.Windows.Forms.RadioButton
        Me.chkMaxGenes = New System.Windows.Forms.CheckBox
        Me.txtMaxGenes = New System.Windows.Forms.TextBox
        Me.lblIgnoreBars = New System.Windows.Forms.Label
        Me.txtConsecutiveBars = New System.Windows.Forms.TextBox
        Me.chkCombineHits = New System.Windows.Forms.CheckBox
        Me.chkFrequencyDomain = New System.Windows.Forms.CheckBox
        Me.lblNoGenes = New System.Windows.Forms.Label
        Me.txtNoGenes = New System.Windows.Forms.TextBox
        Me.txtMinGenes = New System.Windows.Forms.TextBox
        Me.lblMinGenes = New System.Windows.Forms.Label
        Me.txtDiscretization = New System.Windows.Forms.TextBox
        Me.lblDuscretization = New System.Windows.Forms.Label
        Me.txtMutation = New System.Windows.Forms.TextBox
        Me.txtPopSize = New System.Windows.Forms.TextBox
        Me.lblMutation = New System.Windows.Forms.Label
        Me.lblPopSize = New System.Windows.Forms.Label
        Me.txtNumRules = New System.Windows.Forms.TextBox
        Me.lblNumRules = New System.Windows.Forms.Label
        Me.chkDontCare = New System.Windows.Forms.CheckBox
        Me.chkAutomatic = New System.Windows.Forms.CheckBox
        Me.fraConstraints = New System.Windows.Forms.GroupBox
        Me.lblTuneConstraintMinHits = New System.Windows.Forms.Label
        Me.lblTuneConstraintEC = New System.Windows.Forms.Label
        Me.lblTuneConstraintUniqueness = New System.Windows.Forms.Label
        Me.lblTuneConstraintAPR = New System.Windows.Forms.Label
        Me.lblTuneConstraintHR = New System.Windows.Forms.Label
        Me.lblTuneConstraintPPT = New System.Windows.Forms.Label
        Me.lblTuneHits = New System.Windows.Forms.Label
        Me.lblTuneEC = New System.Windows.Forms.Label
        Me.lblTuneUniqueness = New System.Windows.Forms.Label
        Me.lblTuneAPR = New System.Windows.Forms.Label
        Me.lblTuneHR = New System.Windows.Forms.Label
        Me.lblTunePPT = New System.Windows.Forms.Label
        Me.txtMinEC = New System.Windows.Forms.TextBox
        Me.chkMinEC = New System.Windows.Forms.CheckBox
        Me.txtMaxHits = New System.Windows.Forms.TextBox
        Me.chkMaxHits = New System.Windows.Forms.CheckBox
        Me.txtUniqueness = New System.Windows.Forms.TextBox
        Me.chkUniqueness = New System.Windows.Forms.CheckBox
        Me.lblMinProfit = New System.Windows.Forms.Label
        Me.txtMinProfit = New System.Windows.Forms.TextBox
        Me.txtHitRate = New System.Windows.Forms.TextBox
        Me.chkHitRate = New System.Windows.Forms.CheckBox
        Me.txtHits = New System.Windows.Forms.TextBox
        Me.txtProfit = New System.Windows.Forms.TextBox
        Me.chkHits = New System.Windows.Forms.CheckBox
        Me.chkProfit = New System.Windows.Forms.CheckBox
        Me.chkAPR = New System.Windows.Forms.CheckBox
        Me.txtAPR = New System.Windows.Forms.TextBox
        Me.txtRewardRisk = New System.Windows.Forms.TextBox
        Me.lblRewardRisk = New System.Windows.Forms.Label
        Me.chkRewardRisk = New System.Windows.Forms.CheckBox
        Me.sbMainStatus = New System.Windows.Forms.StatusBar
        Me.StatusBarPanel1 = New System.Windows.Forms.StatusBarPanel
        Me.StatusBarPanel2 = New System.Windows.Forms.StatusBarPanel
        Me.fraConvergence = New System.Windows.Forms.GroupBox
        Me.lblStop = New System.Windows.Forms.Label
        Me.optManual = New System.Windows.Forms.RadioButton
        Me.optMaxIter = New System.Windows.Forms.RadioButton
        Me.txtIterations = New System.Windows.Forms.TextBox
        Me.lblIter = New System.Windows.Forms.Label
        Me.lblIterations2 = New System.Windows.Forms.Label
        Me.lblReinitialize = New System.Windows.Forms.Label
        Me.txtReinitialize = New System.Windows.Forms.TextBox
        Me.fraTrain = New System.Windows.Forms.GroupBox
        Me.lstDynamicStep = New System.Windows.Forms.ComboBox
        Me.optDynamic = New System.Windows.Forms.RadioButton
        Me.optStatic = New System.Windows.Forms.RadioButton
        Me.fraFitnessResults.SuspendLayout()
        Me.fraDataPeriod.SuspendLayout()
        Me.fraGenRules.SuspendLayout()
        Me.fraGASettings.SuspendLayout()
        Me.fraConstraints.SuspendLayout()
        CType(Me.StatusBarPanel1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StatusBarPanel2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraConvergence.SuspendLayout()
        Me.fraTrain.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(0, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(100, 23)
        Me.Label2.TabIndex = 0
        '
        'lblIterations
        '
        Me.lblIterations.Location = New System.Drawing.Point(0, 0)
        Me.lblIterations.Name = "lblIterations"
        Me.lblIterations.Size = New System.Drawing.Size(100, 23)
        Me.lblIterations.TabIndex = 0
        '
        'lblHiddenNeuronsEL
        '
        Me.lblHiddenNeuronsEL.Location = New System.Drawing.Point(0, 0)
        Me.lblHiddenNeuronsEL.Name = "lblHiddenNeuronsEL"
        Me.lblHiddenNeuronsEL.Size = New System.Drawing.Size(100, 23)
        Me.lblHiddenNeuronsEL.TabIndex = 0
        '
        'lblHiddenNeurons
        '
        Me.lblHiddenNeurons.Location = New System.Drawing.Point(0, 0)
        Me.lblHiddenNeurons.Name = "lblHiddenNeurons"
        Me.lblHiddenNeurons.Size = New System.Drawing.Size(100, 23)
        Me.lblHiddenNeurons.TabIndex = 0
        '
        'lblMaxSamples
        '
        Me.lblMaxSamples.Location = New System.Drawing.Point(0, 0)
        Me.lblMaxSamples.Name = "lblMaxSamples"
        Me.lblMaxSamples.Size = New System.Drawing.Size(100, 23)
        Me.lblMaxSamples.TabIndex = 0
        '
        'lblConvSettings
        '
        Me.lblConvSettings.Location = New System.Drawing.Point(0, 0)
        Me.lblConvSettings.Name = "lblConvSettings"
        Me.lblConvSettings.Size = New System.Drawing.Size(100, 23)
        Me.lblConvSettings.TabIndex = 0
        '
        'lblInputs
        '
        Me.lblInputs.BackColor = System.Drawing.SystemColors.Control
        Me.lblInputs.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblInputs.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInputs.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblInputs.Location = New System.Drawing.Point(296, 24)
        Me.lblInputs.Name = "lblInputs"
        Me.lblInputs.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblInputs.Size = New System.Drawing.Size(49, 16)
        Me.lblInputs.TabIndex = 16
        Me.lblInputs.Text = "Genes:"
        '
        'cmdStopGA
        '
        Me.cmdStopGA.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdStopGA.BackColor = System.Drawing.SystemColors.Control
        Me.cmdStopGA.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdStopGA.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdStopGA.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdStopGA.Location = New System.Drawing.Point(431, 737)
        Me.cmdStopGA.Name = "cmdStopGA"
        Me.cmdStopGA.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdStopGA.Size = New System.Drawing.Size(64, 24)
        Me.cmdStopGA.TabIndex = 0
        Me.cmdStopGA.Text = "&Stop"
        Me.cmdStopGA.UseVisualStyleBackColor = False
        '
        'cmdReset
        '
        Me.cmdReset.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdReset.BackColor = System.Drawing.SystemColors.Control
        Me.cmdReset.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdReset.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdReset.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdReset.Location = New System.Drawing.Point(500, 737)
        Me.cmdReset.Name = "cmdReset"
        Me.cmdReset.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdReset.Size = New System.Drawing.Size(64, 24)
        Me.cmdReset.TabIndex = 1
        Me.cmdReset.Text = "&Reset"
        Me.cmdReset.UseVisualStyleBackColor = False
        '
        'fraFitnessResults
        '
        Me.fraFitnessResults.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraFitnessResults.BackColor = System.Drawing.SystemColors.Control
        Me.fraFitnessResults.Controls.Add(Me.lblctlCurvePlot1)
        Me.fraFitnessResults.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraFitnessResults.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraFitnessResults.Location = New System.Drawing.Point(4, 497)
        Me.fraFitnessResults.Name = "fraFitnessResults"
        Me.fraFitnessResults.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraFitnessResults.Size = New System.Drawing.Size(561, 234)
        Me.fraFitnessResults.TabIndex = 6
        Me.fraFitnessResults.TabStop = False
        Me.fraFitnessResults.Text = "Fitness Results"
        '
        'lblctlCurvePlot1
        '
        Me.lblctlCurvePlot1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblctlCurvePlot1.Location = New System.Drawing.Point(7, 16)
        Me.lblctlCurvePlot1.Name = "lblctlCurvePlot1"
        Me.lblctlCurvePlot1.Size = New System.Drawing.Size(548, 209)
        Me.lblctlCurvePlot1.TabIndex = 26
        Me.lblctlCurvePlot1.Text = "ctlCurvePlot1"
        Me.lblctlCurvePlot1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblctlCurvePlot1.Visible = False
        '
        'fraDataPeriod
        '
        Me.fraDataPeriod.Controls.Add(Me.lblBarsPriorTo)
        Me.fraDataPeriod.Controls.Add(Me.txtLastDate)
        Me.fraDataPeriod.Controls.Add(Me.txtBarsPriorTo)
        Me.fraDataPeriod.Controls.Add(Me.optCustomDate)
        Me.fraDataPeriod.Controls.Add(Me.optBackTest)
        Me.fraDataPeriod.Location = New System.Drawing.Point(4, 122)
        Me.fraDataPeriod.Name = "fraDataPeriod"
        Me.fraDataPeriod.Size = New System.Drawing.Size(249, 86)
        Me.fraDataPeriod.TabIndex = 4
        Me.fraDataPeriod.TabStop = False
        Me.fraDataPeriod.Text = "Data Collection Period"
        '
        'lblBarsPriorTo
        '
        Me.lblBarsPriorTo.Location = New System.Drawing.Point(97, 50)
        Me.lblBarsPriorTo.Name = "lblBarsPriorTo"
        Me.lblBarsPriorTo.Size = New System.Drawing.Size(64, 16)
        Me.lblBarsPriorTo.TabIndex = 3
        Me.lblBarsPriorTo.Text = "bars prior to"
        '
        'txtLastDate
        '
        Me.txtLastDate.AcceptsReturn = True
        Me.txtLastDate.BackColor = System.Drawing.SystemColors.Window
        Me.txtLastDate.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtLastDate.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtLastDate.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtLastDate.Location = New System.Drawing.Point(169, 47)
        Me.txtLastDate.MaxLength = 0
        Me.txtLastDate.Name = "txtLastDate"
        Me.txtLastDate.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtLastDate.Size = New System.Drawing.Size(56, 20)
        Me.txtLastDate.TabIndex = 4
        '
        'txtBarsPriorTo
        '
        Me.txtBarsPriorTo.AcceptsReturn = True
        Me.txtBarsPriorTo.BackColor = System.Drawing.SystemColors.Window
        Me.txtBarsPriorTo.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtBarsPriorTo.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtBarsPriorTo.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtBarsPriorTo.Location = New System.Drawing.Point(41, 47)
        Me.txtBarsPriorTo.MaxLength = 0
        Me.txtBarsPriorTo.Name = "txtBarsPriorTo"
        Me.txtBarsPriorTo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtBarsPriorTo.Size = New System.Drawing.Size(56, 20)
        Me.txtBarsPriorTo.TabIndex = 2
        '
        'optCustomDate
        '
        Me.optCustomDate.Location = New System.Drawing.Point(13, 46)
        Me.optCustomDate.Name = "optCustomDate"
        Me.optCustomDate.Size = New System.Drawing.Size(16, 24)
        Me.optCustomDate.TabIndex = 1
        '
        'optBackTest
        '
        Me.optBackTest.Location = New System.Drawing.Point(13, 17)
        Me.optBackTest.Name = "optBackTest"
        Me.optBackTest.Size = New System.Drawing.Size(128, 24)
        Me.optBackTest.TabIndex = 0
        Me.optBackTest.Text = "Use backtest period"
        '
        'fraGenRules
        '
        Me.fraGenRules.Controls.Add(Me.optBoth)
        Me.fraGenRules.Controls.Add(Me.optShorts)
        Me.fraGenRules.Controls.Add(Me.optLongs)
        Me.fraGenRules.Location = New System.Drawing.Point(4, 1)
        Me.fraGenRules.Name = "fraGenRules"
        Me.fraGenRules.Size = New System.Drawing.Size(248, 45)
        Me.fraGenRules.TabIndex = 2
        Me.fraGenRules.TabStop = False
        Me.fraGenRules.Text = "Generate Rules for"
        '
        'optBoth
        '
        Me.optBoth.AccessibleName = ""
        Me.optBoth.Location = New System.Drawing.Point(180, 15)
        Me.optBoth.Name = "optBoth"
        Me.optBoth.Size = New System.Drawing.Size(48, 23)
        Me.optBoth.TabIndex = 2
        Me.optBoth.Text = "Both"
        '
        'optShorts
        '
        Me.optShorts.AccessibleName = ""
        Me.optShorts.Location = New System.Drawing.Point(94, 15)
        Me.optShorts.Name = "optShorts"
        Me.optShorts.Size = New System.Drawing.Size(64, 23)
        Me.optShorts.TabIndex = 1
        Me.optShorts.Text = "Shorts"
        '
        'optLongs
        '
        Me.optLongs.AccessibleName = ""
        Me.optLongs.Location = New System.Drawing.Point(13, 12)
        Me.optLongs.Name = "optLongs"
        Me.optLongs.Size = New System.Drawing.Size(64, 28)
        Me.optLongs.TabIndex = 0
        Me.optLongs.Text = "Longs"
        '
        'fraGASettings
        '
        Me.fraGASettings.BackColor = System.Drawing.SystemColors.Control
        Me.fraGASettings.Controls.Add(Me.optCombineUpToExit)
        Me.fraGASettings.Controls.Add(Me.optCombineBars)
        Me.fraGASettings.Controls.Add(Me.chkMaxGenes)
        Me.fraGASettings.Controls.Add(Me.txtMaxGenes)
        Me.fraGASettings.Controls.Add(Me.lblIgnoreBars)
        Me.fraGASettings.Controls.Add(Me.txtConsecutiveBars)
        Me.fraGASettings.Controls.Add(Me.chkCombineHits)
        Me.fraGASettings.Controls.Add(Me.chkFrequencyDomain)
        Me.fraGASettings.Controls.Add(Me.lblNoGenes)
        Me.fraGASettings.Controls.Add(Me.txtNoGenes)
        Me.fraGASettings.Controls.Add(Me.txtMinGenes)
        Me.fraGASettings.Controls.Add(Me.lblMinGenes)
        Me.fraGASettings.Controls.Add(Me.txtDiscretization)
        Me.fraGASettings.Controls.Add(Me.lblDuscretization)
        Me.fraGASettings.Controls.Add(Me.txtMutation)
        Me.fraGASettings.Controls.Add(Me.txtPopSize)
        Me.fraGASettings.Controls.Add(Me.lblMutation)
        Me.fraGASettings.Controls.Add(Me.lblPopSize)
        Me.fraGASettings.Controls.Add(Me.txtNumRules)
        Me.fraGASettings.Controls.Add(Me.lblNumRules)
        Me.fraGASettings.Controls.Add(Me.chkDontCare)
        Me.fraGASettings.Controls.Add(Me.chkAutomatic)
        Me.fraGASettings.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraGASettings.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraGASettings.Location = New System.Drawing.Point(4, 208)
        Me.fraGASettings.Name = "fraGASettings"
        Me.fraGASettings.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraGASettings.Size = New System.Drawing.Size(560, 200)
        Me.fraGASettings.TabIndex = 5
        Me.fraGASettings.TabStop = False
        Me.fraGASettings.Text = "Genetic Algorithm Settings"
        '
        'optCombineUpToExit
        '
        Me.optCombineUpToExit.AutoSize = True
        Me.optCombineUpToExit.Location = New System.Drawing.Point(125, 153)
        Me.optCombineUpToExit.Name = "optCombineUpToExit"
        Me.optCombineUpToExit.Size = New System.Drawing.Size(118, 18)
        Me.optCombineUpToExit.TabIndex = 48
        Me.optCombineUpToExit.TabStop = True
        Me.optCombineUpToExit.Text = "up to the exit signal"
        Me.optCombineUpToExit.UseVisualStyleBackColor = True
        '
        'optCombineBars
        '
        Me.optCombineBars.AutoSize = True
        Me.optCombineBars.Location = New System.Drawing.Point(125, 130)
        Me.optCombineBars.Name = "optCombineBars"
        Me.optCombineBars.Size = New System.Drawing.Size(39, 18)
        Me.optCombineBars.TabIndex = 47
        Me.optCombineBars.TabStop = True
        Me.optCombineBars.Text = "for"
        Me.optCombineBars.UseVisualStyleBackColor = True
        '
        'chkMaxGenes
        '
        Me.chkMaxGenes.Location = New System.Drawing.Point(260, 59)
        Me.chkMaxGenes.Name = "chkMaxGenes"
        Me.chkMaxGenes.Size = New System.Drawing.Size(117, 20)
        Me.chkMaxGenes.TabIndex = 46
        Me.chkMaxGenes.Text = "Max Active Genes:"
        '
        'txtMaxGenes
        '
        Me.txtMaxGenes.AcceptsReturn = True
        Me.txtMaxGenes.BackColor = System.Drawing.SystemColors.Window
        Me.txtMaxGenes.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtMaxGenes.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtMaxGenes.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtMaxGenes.Location = New System.Drawing.Point(383, 59)
        Me.txtMaxGenes.MaxLength = 6
        Me.txtMaxGenes.Name = "txtMaxGenes"
        Me.txtMaxGenes.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtMaxGenes.Size = New System.Drawing.Size(56, 20)
        Me.txtMaxGenes.TabIndex = 33
        Me.txtMaxGenes.Text = "100"
        '
        'lblIgnoreBars
        '
        Me.lblIgnoreBars.Location = New System.Drawing.Point(229, 132)
        Me.lblIgnoreBars.Name = "lblIgnoreBars"
        Me.lblIgnoreBars.Size = New System.Drawing.Size(197, 16)
        Me.lblIgnoreBars.TabIndex = 32
        Me.lblIgnoreBars.Text = "consecutive Bars on the same Symbol"
        '
        'txtConsecutiveBars
        '
        Me.txtConsecutiveBars.AcceptsReturn = True
        Me.txtConsecutiveBars.BackColor = System.Drawing.SystemColors.Window
        Me.txtConsecutiveBars.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtConsecutiveBars.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtConsecutiveBars.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtConsecutiveBars.Location = New System.Drawing.Point(170, 129)
        Me.txtConsecutiveBars.MaxLength = 6
        Me.txtConsecutiveBars.Name = "txtConsecutiveBars"
        Me.txtConsecutiveBars.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtConsecutiveBars.Size = New System.Drawing.Size(56, 20)
        Me.txtConsecutiveBars.TabIndex = 31
        '
        'chkCombineHits
        '
        Me.chkCombineHits.Checked = True
        Me.chkCombineHits.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkCombineHits.Location = New System.Drawing.Point(13, 126)
        Me.chkCombineHits.Name = "chkCombineHits"
        Me.chkCombineHits.Size = New System.Drawing.Size(95, 25)
        Me.chkCombineHits.TabIndex = 30
        Me.chkCombineHits.Text = "Combine Hits"
        '
        'chkFrequencyDomain
        '
        Me.chkFrequencyDomain.Checked = True
        Me.chkFrequencyDomain.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkFrequencyDomain.Location = New System.Drawing.Point(13, 175)
        Me.chkFrequencyDomain.Name = "chkFrequencyDomain"
        Me.chkFrequencyDomain.Size = New System.Drawing.Size(302, 18)
        Me.chkFrequencyDomain.TabIndex = 29
        Me.chkFrequencyDomain.Text = "Only Allow one Active Gene for each Frequency Domain"
        '
        'lblNoGenes
        '
        Me.lblNoGenes.BackColor = System.Drawing.SystemColors.Control
        Me.lblNoGenes.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblNoGenes.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNoGenes.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblNoGenes.Location = New System.Drawing.Point(257, 15)
        Me.lblNoGenes.Name = "lblNoGenes"
        Me.lblNoGenes.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblNoGenes.Size = New System.Drawing.Size(96, 16)
        Me.lblNoGenes.TabIndex = 28
        Me.lblNoGenes.Text = "Number of Genes: "
        '
        'txtNoGenes
        '
        Me.txtNoGenes.AcceptsReturn = True
        Me.txtNoGenes.BackColor = System.Drawing.SystemColors.Window
        Me.txtNoGenes.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtNoGenes.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNoGenes.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtNoGenes.Location = New System.Drawing.Point(383, 12)
        Me.txtNoGenes.MaxLength = 6
        Me.txtNoGenes.Name = "txtNoGenes"
        Me.txtNoGenes.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtNoGenes.Size = New System.Drawing.Size(56, 20)
        Me.txtNoGenes.TabIndex = 27
        '
        'txtMinGenes
        '
        Me.txtMinGenes.AcceptsReturn = True
        Me.txtMinGenes.BackColor = System.Drawing.SystemColors.Window
        Me.txtMinGenes.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtMinGenes.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtMinGenes.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtMinGenes.Location = New System.Drawing.Point(383, 35)
        Me.txtMinGenes.MaxLength = 6
        Me.txtMinGenes.Name = "txtMinGenes"
        Me.txtMinGenes.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtMinGenes.Size = New System.Drawing.Size(56, 20)
        Me.txtMinGenes.TabIndex = 26
        '
        'lblMinGenes
        '
        Me.lblMinGenes.BackColor = System.Drawing.SystemColors.Control
        Me.lblMinGenes.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblMinGenes.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMinGenes.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblMinGenes.Location = New System.Drawing.Point(257, 38)
        Me.lblMinGenes.Name = "lblMinGenes"
        Me.lblMinGenes.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblMinGenes.Size = New System.Drawing.Size(96, 16)
        Me.lblMinGenes.TabIndex = 25
        Me.lblMinGenes.Text = "Min Active Genes: "
        '
        'txtDiscretization
        '
        Me.txtDiscretization.AcceptsReturn = True
        Me.txtDiscretization.BackColor = System.Drawing.SystemColors.Window
        Me.txtDiscretization.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtDiscretization.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDiscretization.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtDiscretization.Location = New System.Drawing.Point(383, 83)
        Me.txtDiscretization.MaxLength = 0
        Me.txtDiscretization.Name = "txtDiscretization"
        Me.txtDiscretization.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtDiscretization.Size = New System.Drawing.Size(56, 20)
        Me.txtDiscretization.TabIndex = 5
        '
        'lblDuscretization
        '
        Me.lblDuscretization.Location = New System.Drawing.Point(257, 86)
        Me.lblDuscretization.Name = "lblDuscretization"
        Me.lblDuscretization.Size = New System.Drawing.Size(120, 16)
        Me.lblDuscretization.TabIndex = 4
        Me.lblDuscretization.Text = "Discretization intervals:"
        '
        'txtMutation
        '
        Me.txtMutation.AcceptsReturn = True
        Me.txtMutation.BackColor = System.Drawing.SystemColors.Window
        Me.txtMutation.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtMutation.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtMutation.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtMutation.Location = New System.Drawing.Point(383, 106)
        Me.txtMutation.MaxLength = 0
        Me.txtMutation.Name = "txtMutation"
        Me.txtMutation.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtMutation.Size = New System.Drawing.Size(56, 20)
        Me.txtMutation.TabIndex = 9
        '
        'txtPopSize
        '
        Me.txtPopSize.AcceptsReturn = True
        Me.txtPopSize.BackColor = System.Drawing.SystemColors.Window
        Me.txtPopSize.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtPopSize.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPopSize.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtPopSize.Location = New System.Drawing.Point(170, 103)
        Me.txtPopSize.MaxLength = 0
        Me.txtPopSize.Name = "txtPopSize"
        Me.txtPopSize.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtPopSize.Size = New System.Drawing.Size(56, 20)
        Me.txtPopSize.TabIndex = 7
        '
        'lblMutation
        '
        Me.lblMutation.BackColor = System.Drawing.SystemColors.Control
        Me.lblMutation.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblMutation.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMutation.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblMutation.Location = New System.Drawing.Point(257, 109)
        Me.lblMutation.Name = "lblMutation"
        Me.lblMutation.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblMutation.Size = New System.Drawing.Size(96, 17)
        Me.lblMutation.TabIndex = 8
        Me.lblMutation.Text = "Mutation Rate:"
        '
        'lblPopSize
        '
        Me.lblPopSize.BackColor = System.Drawing.SystemColors.Control
        Me.lblPopSize.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblPopSize.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPopSize.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblPopSize.Location = New System.Drawing.Point(12, 109)
        Me.lblPopSize.Name = "lblPopSize"
        Me.lblPopSize.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblPopSize.Size = New System.Drawing.Size(88, 17)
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
        Me.txtNumRules.Location = New System.Drawing.Point(170, 77)
        Me.txtNumRules.MaxLength = 0
        Me.txtNumRules.Name = "txtNumRules"
        Me.txtNumRules.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtNumRules.Size = New System.Drawing.Size(56, 20)
        Me.txtNumRules.TabIndex = 3
        '
        'lblNumRules
        '
        Me.lblNumRules.BackColor = System.Drawing.SystemColors.Control
        Me.lblNumRules.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblNumRules.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNumRules.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblNumRules.Location = New System.Drawing.Point(12, 79)
        Me.lblNumRules.Name = "lblNumRules"
        Me.lblNumRules.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblNumRules.Size = New System.Drawing.Size(96, 17)
        Me.lblNumRules.TabIndex = 2
        Me.lblNumRules.Text = "Number of Rules: "
        '
        'chkDontCare
        '
        Me.chkDontCare.Checked = True
        Me.chkDontCare.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkDontCare.Location = New System.Drawing.Point(13, 48)
        Me.chkDontCare.Name = "chkDontCare"
        Me.chkDontCare.Size = New System.Drawing.Size(147, 24)
        Me.chkDontCare.TabIndex = 1
        Me.chkDontCare.Text = "Allow Don't Care Genes"
        '
        'chkAutomatic
        '
        Me.chkAutomatic.Checked = True
        Me.chkAutomatic.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkAutomatic.Location = New System.Drawing.Point(13, 19)
        Me.chkAutomatic.Name = "chkAutomatic"
        Me.chkAutomatic.Size = New System.Drawing.Size(77, 24)
        Me.chkAutomatic.TabIndex = 0
        Me.chkAutomatic.Text = "Automatic"
        '
        'fraConstraints
        '
        Me.fraConstraints.Controls.Add(Me.lblTuneConstraintMinHits)
        Me.fraConstraints.Controls.Add(Me.lblTuneConstraintEC)
        Me.fraConstraints.Controls.Add(Me.lblTuneConstraintUniqueness)
        Me.fraConstraints.Controls.Add(Me.lblTuneConstraintAPR)
        Me.fraConstraints.Controls.Add(Me.lblTuneConstraintHR)
        Me.fraConstraints.Controls.Add(Me.lblTuneConstraintPPT)
        Me.fraConstraints.Controls.Add(Me.lblTuneHits)
        Me.fraConstraints.Controls.Add(Me.lblTuneEC)
        Me.fraConstraints.Controls.Add(Me.lblTuneUniqueness)
        Me.fraConstraints.Controls.Add(Me.lblTuneAPR)
        Me.fraConstraints.Controls.Add(Me.lblTuneHR)
        Me.fraConstraints.Controls.Add(Me.lblTunePPT)
        Me.fraConstraints.Controls.Add(Me.txtMinEC)
        Me.fraConstraints.Controls.Add(Me.chkMinEC)
        Me.fraConstraints.Controls.Add(Me.txtMaxHits)
        Me.fraConstraints.Controls.Add(Me.chkMaxHits)
        Me.fraConstraints.Controls.Add(Me.txtUniqueness)
        Me.fraConstraints.Controls.Add(Me.chkUniqueness)
        Me.fraConstraints.Controls.Add(Me.lblMinProfit)
        Me.fraConstraints.Controls.Add(Me.txtMinProfit)
        Me.fraConstraints.Controls.Add(Me.txtHitRate)
        Me.fraConstraints.Controls.Add(Me.chkHitRate)
        Me.fraConstraints.Controls.Add(Me.txtHits)
        Me.fraConstraints.Controls.Add(Me.txtProfit)
        Me.fraConstraints.Controls.Add(Me.chkHits)
        Me.fraConstraints.Controls.Add(Me.chkProfit)
        Me.fraConstraints.Controls.Add(Me.chkAPR)
        Me.fraConstraints.Controls.Add(Me.txtAPR)
        Me.fraConstraints.Enabled = False
        Me.fraConstraints.Location = New System.Drawing.Point(255, 0)
        Me.fraConstraints.Name = "fraConstraints"
        Me.fraConstraints.Size = New System.Drawing.Size(309, 208)
        Me.fraConstraints.TabIndex = 3
        Me.fraConstraints.TabStop = False
        Me.fraConstraints.Text = "Minimum Requirements"
        '
        'lblTuneConstraintMinHits
        '
        Me.lblTuneConstraintMinHits.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTuneConstraintMinHits.Location = New System.Drawing.Point(205, 118)
        Me.lblTuneConstraintMinHits.Name = "lblTuneConstraintMinHits"
        Me.lblTuneConstraintMinHits.Size = New System.Drawing.Size(39, 13)
        Me.lblTuneConstraintMinHits.TabIndex = 45
        Me.lblTuneConstraintMinHits.Text = "0.0"
        Me.lblTuneConstraintMinHits.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblTuneConstraintEC
        '
        Me.lblTuneConstraintEC.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTuneConstraintEC.Location = New System.Drawing.Point(205, 187)
        Me.lblTuneConstraintEC.Name = "lblTuneConstraintEC"
        Me.lblTuneConstraintEC.Size = New System.Drawing.Size(39, 13)
        Me.lblTuneConstraintEC.TabIndex = 44
        Me.lblTuneConstraintEC.Text = "0.0"
        Me.lblTuneConstraintEC.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblTuneConstraintUniqueness
        '
        Me.lblTuneConstraintUniqueness.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTuneConstraintUniqueness.Location = New System.Drawing.Point(205, 164)
        Me.lblTuneConstraintUniqueness.Name = "lblTuneConstraintUniqueness"
        Me.lblTuneConstraintUniqueness.Size = New System.Drawing.Size(39, 13)
        Me.lblTuneConstraintUniqueness.TabIndex = 43
        Me.lblTuneConstraintUniqueness.Text = "0.0"
        Me.lblTuneConstraintUniqueness.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblTuneConstraintAPR
        '
        Me.lblTuneConstraintAPR.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTuneConstraintAPR.Location = New System.Drawing.Point(205, 95)
        Me.lblTuneConstraintAPR.Name = "lblTuneConstraintAPR"
        Me.lblTuneConstraintAPR.Size = New System.Drawing.Size(39, 13)
        Me.lblTuneConstraintAPR.TabIndex = 42
        Me.lblTuneConstraintAPR.Text = "0.0"
        Me.lblTuneConstraintAPR.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblTuneConstraintHR
        '
        Me.lblTuneConstraintHR.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTuneConstraintHR.Location = New System.Drawing.Point(205, 39)
        Me.lblTuneConstraintHR.Name = "lblTuneConstraintHR"
        Me.lblTuneConstraintHR.Size = New System.Drawing.Size(39, 13)
        Me.lblTuneConstraintHR.TabIndex = 41
        Me.lblTuneConstraintHR.Text = "0.0"
        Me.lblTuneConstraintHR.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblTuneConstraintPPT
        '
        Me.lblTuneConstraintPPT.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTuneConstraintPPT.Location = New System.Drawing.Point(205, 19)
        Me.lblTuneConstraintPPT.Name = "lblTuneConstraintPPT"
        Me.lblTuneConstraintPPT.Size = New System.Drawing.Size(39, 13)
        Me.lblTuneConstraintPPT.TabIndex = 40
        Me.lblTuneConstraintPPT.Text = "0.0"
        Me.lblTuneConstraintPPT.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblTuneHits
        '
        Me.lblTuneHits.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTuneHits.Location = New System.Drawing.Point(260, 118)
        Me.lblTuneHits.Name = "lblTuneHits"
        Me.lblTuneHits.Size = New System.Drawing.Size(39, 13)
        Me.lblTuneHits.TabIndex = 39
        Me.lblTuneHits.Text = "0.0"
        Me.lblTuneHits.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblTuneEC
        '
        Me.lblTuneEC.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTuneEC.Location = New System.Drawing.Point(260, 187)
        Me.lblTuneEC.Name = "lblTuneEC"
        Me.lblTuneEC.Size = New System.Drawing.Size(39, 13)
        Me.lblTuneEC.TabIndex = 38
        Me.lblTuneEC.Text = "0.0"
        Me.lblTuneEC.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblTuneUniqueness
        '
        Me.lblTuneUniqueness.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTuneUniqueness.Location = New System.Drawing.Point(260, 164)
        Me.lblTuneUniqueness.Name = "lblTuneUniqueness"
        Me.lblTuneUniqueness.Size = New System.Drawing.Size(39, 13)
        Me.lblTuneUniqueness.TabIndex = 37
        Me.lblTuneUniqueness.Text = "0.0"
        Me.lblTuneUniqueness.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblTuneAPR
        '
        Me.lblTuneAPR.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTuneAPR.Location = New System.Drawing.Point(260, 95)
        Me.lblTuneAPR.Name = "lblTuneAPR"
        Me.lblTuneAPR.Size = New System.Drawing.Size(39, 13)
        Me.lblTuneAPR.TabIndex = 36
        Me.lblTuneAPR.Text = "0.0"
        Me.lblTuneAPR.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblTuneHR
        '
        Me.lblTuneHR.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTuneHR.Location = New System.Drawing.Point(260, 39)
        Me.lblTuneHR.Name = "lblTuneHR"
        Me.lblTuneHR.Size = New System.Drawing.Size(39, 13)
        Me.lblTuneHR.TabIndex = 35
        Me.lblTuneHR.Text = "0.0"
        Me.lblTuneHR.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblTunePPT
        '
        Me.lblTunePPT.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTunePPT.Location = New System.Drawing.Point(260, 19)
        Me.lblTunePPT.Name = "lblTunePPT"
        Me.lblTunePPT.Size = New System.Drawing.Size(39, 13)
        Me.lblTunePPT.TabIndex = 34
        Me.lblTunePPT.Text = "0.0"
        Me.lblTunePPT.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txtMinEC
        '
        Me.txtMinEC.Location = New System.Drawing.Point(132, 184)
        Me.txtMinEC.Name = "txtMinEC"
        Me.txtMinEC.Size = New System.Drawing.Size(56, 20)
        Me.txtMinEC.TabIndex = 33
        '
        'chkMinEC
        '
        Me.chkMinEC.AutoSize = True
        Me.chkMinEC.Location = New System.Drawing.Point(9, 183)
        Me.chkMinEC.Name = "chkMinEC"
        Me.chkMinEC.Size = New System.Drawing.Size(60, 17)
        Me.chkMinEC.TabIndex = 32
        Me.chkMinEC.Text = "Min EC"
        Me.chkMinEC.UseVisualStyleBackColor = True
        '
        'txtMaxHits
        '
        Me.txtMaxHits.Location = New System.Drawing.Point(132, 139)
        Me.txtMaxHits.MaxLength = 6
        Me.txtMaxHits.Name = "txtMaxHits"
        Me.txtMaxHits.Size = New System.Drawing.Size(56, 20)
        Me.txtMaxHits.TabIndex = 31
        '
        'chkMaxHits
        '
        Me.chkMaxHits.AutoSize = True
        Me.chkMaxHits.Location = New System.Drawing.Point(8, 140)
        Me.chkMaxHits.Name = "chkMaxHits"
        Me.chkMaxHits.Size = New System.Drawing.Size(67, 17)
        Me.chkMaxHits.TabIndex = 30
        Me.chkMaxHits.Text = "Max Hits"
        '
        'txtUniqueness
        '
        Me.txtUniqueness.Location = New System.Drawing.Point(132, 161)
        Me.txtUniqueness.MaxLength = 5
        Me.txtUniqueness.Name = "txtUniqueness"
        Me.txtUniqueness.Size = New System.Drawing.Size(56, 20)
        Me.txtUniqueness.TabIndex = 14
        '
        'chkUniqueness
        '
        Me.chkUniqueness.Location = New System.Drawing.Point(8, 161)
        Me.chkUniqueness.Name = "chkUniqueness"
        Me.chkUniqueness.Size = New System.Drawing.Size(112, 16)
        Me.chkUniqueness.TabIndex = 13
        Me.chkUniqueness.Text = "Uniqueness"
        '
        'lblMinProfit
        '
        Me.lblMinProfit.BackColor = System.Drawing.SystemColors.Control
        Me.lblMinProfit.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblMinProfit.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMinProfit.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblMinProfit.Location = New System.Drawing.Point(20, 68)
        Me.lblMinProfit.Name = "lblMinProfit"
        Me.lblMinProfit.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblMinProfit.Size = New System.Drawing.Size(112, 16)
        Me.lblMinProfit.TabIndex = 12
        Me.lblMinProfit.Text = "Min Profit for Hit Rate"
        '
        'txtMinProfit
        '
        Me.txtMinProfit.Location = New System.Drawing.Point(132, 62)
        Me.txtMinProfit.MaxLength = 6
        Me.txtMinProfit.Name = "txtMinProfit"
        Me.txtMinProfit.Size = New System.Drawing.Size(56, 20)
        Me.txtMinProfit.TabIndex = 11
        Me.txtMinProfit.Tag = ""
        '
        'txtHitRate
        '
        Me.txtHitRate.Enabled = False
        Me.txtHitRate.Location = New System.Drawing.Point(132, 39)
        Me.txtHitRate.MaxLength = 5
        Me.txtHitRate.Name = "txtHitRate"
        Me.txtHitRate.Size = New System.Drawing.Size(56, 20)
        Me.txtHitRate.TabIndex = 3
        '
        'chkHitRate
        '
        Me.chkHitRate.Location = New System.Drawing.Point(8, 40)
        Me.chkHitRate.Name = "chkHitRate"
        Me.chkHitRate.Size = New System.Drawing.Size(112, 16)
        Me.chkHitRate.TabIndex = 2
        Me.chkHitRate.Text = "Hit Rate"
        '
        'txtHits
        '
        Me.txtHits.Location = New System.Drawing.Point(132, 115)
        Me.txtHits.MaxLength = 5
        Me.txtHits.Name = "txtHits"
        Me.txtHits.Size = New System.Drawing.Size(56, 20)
        Me.txtHits.TabIndex = 7
        '
        'txtProfit
        '
        Me.txtProfit.Enabled = False
        Me.txtProfit.Location = New System.Drawing.Point(132, 16)
        Me.txtProfit.MaxLength = 3
        Me.txtProfit.Name = "txtProfit"
        Me.txtProfit.Size = New System.Drawing.Size(56, 20)
        Me.txtProfit.TabIndex = 1
        '
        'chkHits
        '
        Me.chkHits.Location = New System.Drawing.Point(8, 120)
        Me.chkHits.Name = "chkHits"
        Me.chkHits.Size = New System.Drawing.Size(112, 16)
        Me.chkHits.TabIndex = 6
        Me.chkHits.Text = "Min Hits"
        '
        'chkProfit
        '
        Me.chkProfit.Location = New System.Drawing.Point(8, 16)
        Me.chkProfit.Name = "chkProfit"
        Me.chkProfit.Size = New System.Drawing.Size(116, 16)
        Me.chkProfit.TabIndex = 0
        Me.chkProfit.Text = "Profit per Trade"
        '
        'chkAPR
        '
        Me.chkAPR.Location = New System.Drawing.Point(8, 96)
        Me.chkAPR.Name = "chkAPR"
        Me.chkAPR.Size = New System.Drawing.Size(112, 16)
        Me.chkAPR.TabIndex = 4
        Me.chkAPR.Text = "APR"
        '
        'txtAPR
        '
        Me.txtAPR.Enabled = False
        Me.txtAPR.Location = New System.Drawing.Point(132, 92)
        Me.txtAPR.MaxLength = 10
        Me.txtAPR.Name = "txtAPR"
        Me.txtAPR.Size = New System.Drawing.Size(56, 20)
        Me.txtAPR.TabIndex = 5
        '
        'txtRewardRisk
        '
        Me.txtRewardRisk.Enabled = False
        Me.txtRewardRisk.Location = New System.Drawing.Point(707, 225)
        Me.txtRewardRisk.MaxLength = 5
        Me.txtRewardRisk.Name = "txtRewardRisk"
        Me.txtRewardRisk.Size = New System.Drawing.Size(56, 20)
        Me.txtRewardRisk.TabIndex = 2
        Me.txtRewardRisk.Visible = False
        '
        'lblRewardRisk
        '
        Me.lblRewardRisk.Location = New System.Drawing.Point(607, 224)
        Me.lblRewardRisk.Name = "lblRewardRisk"
        Me.lblRewardRisk.Size = New System.Drawing.Size(96, 16)
        Me.lblRewardRisk.TabIndex = 13
        Me.lblRewardRisk.Text = "Reward / Risk"
        Me.lblRewardRisk.Visible = False
        '
        'chkRewardRisk
        '
        Me.chkRewardRisk.Location = New System.Drawing.Point(580, 225)
        Me.chkRewardRisk.Name = "chkRewardRisk"
        Me.chkRewardRisk.Size = New System.Drawing.Size(16, 16)
        Me.chkRewardRisk.TabIndex = 62
        Me.chkRewardRisk.Text = "CheckBox3"
        Me.chkRewardRisk.Visible = False
        '
        'sbMainStatus
        '
        Me.sbMainStatus.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.sbMainStatus.Dock = System.Windows.Forms.DockStyle.None
        Me.sbMainStatus.Location = New System.Drawing.Point(0, 767)
        Me.sbMainStatus.Name = "sbMainStatus"
        Me.sbMainStatus.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.StatusBarPanel1, Me.StatusBarPanel2})
        Me.sbMainStatus.ShowPanels = True
        Me.sbMainStatus.Size = New System.Drawing.Size(500, 18)
        Me.sbMainStatus.SizingGrip = False
        Me.sbMainStatus.TabIndex = 63
        '
        'StatusBarPanel1
        '
        Me.StatusBarPanel1.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring
        Me.StatusBarPanel1.Name = "StatusBarPanel1"
        Me.StatusBarPanel1.Width = 340
        '
        'StatusBarPanel2
        '
        Me.StatusBarPanel2.MinWidth = 160
        Me.StatusBarPanel2.Name = "StatusBarPanel2"
        Me.StatusBarPanel2.Width = 160
        '
        'fraConvergence
        '
        Me.fraConvergence.Controls.Add(Me.lblStop)
        Me.fraConvergence.Controls.Add(Me.optManual)
        Me.fraConvergence.Controls.Add(Me.optMaxIter)
        Me.fraConvergence.Controls.Add(Me.txtIterations)
        Me.fraConvergence.Controls.Add(Me.lblIter)
        Me.fraConvergence.Controls.Add(Me.lblIterations2)
        Me.fraConvergence.Controls.Add(Me.lblReinitialize)
        Me.fraConvergence.Controls.Add(Me.txtReinitialize)
        Me.fraConvergence.Location = New System.Drawing.Point(4, 414)
        Me.fraConvergence.Name = "fraConvergence"
        Me.fraConvergence.Size = New System.Drawing.Size(560, 77)
        Me.fraConvergence.TabIndex = 64
        Me.fraConvergence.TabStop = False
        Me.fraConvergence.Text = "Convergence Settings"
        '
        'lblStop
        '
        Me.lblStop.Location = New System.Drawing.Point(14, 22)
        Me.lblStop.Name = "lblStop"
        Me.lblStop.Size = New System.Drawing.Size(76, 16)
        Me.lblStop.TabIndex = 19
        Me.lblStop.Text = "Stop"
        '
        'optManual
        '
        Me.optManual.Location = New System.Drawing.Point(155, 18)
        Me.optManual.Name = "optManual"
        Me.optManual.Size = New System.Drawing.Size(72, 24)
        Me.optManual.TabIndex = 20
        Me.optManual.Text = "Manually"
        '
        'optMaxIter
        '
        Me.optMaxIter.Location = New System.Drawing.Point(255, 18)
        Me.optMaxIter.Name = "optMaxIter"
        Me.optMaxIter.Size = New System.Drawing.Size(56, 24)
        Me.optMaxIter.TabIndex = 21
        Me.optMaxIter.Text = "After"
        '
        'txtIterations
        '
        Me.txtIterations.AcceptsReturn = True
        Me.txtIterations.BackColor = System.Drawing.SystemColors.Window
        Me.txtIterations.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtIterations.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtIterations.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtIterations.Location = New System.Drawing.Point(317, 20)
        Me.txtIterations.MaxLength = 0
        Me.txtIterations.Name = "txtIterations"
        Me.txtIterations.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtIterations.Size = New System.Drawing.Size(56, 20)
        Me.txtIterations.TabIndex = 22
        '
        'lblIter
        '
        Me.lblIter.Location = New System.Drawing.Point(383, 22)
        Me.lblIter.Name = "lblIter"
        Me.lblIter.Size = New System.Drawing.Size(52, 16)
        Me.lblIter.TabIndex = 23
        Me.lblIter.Text = "iterations"
        '
        'lblIterations2
        '
        Me.lblIterations2.Location = New System.Drawing.Point(383, 54)
        Me.lblIterations2.Name = "lblIterations2"
        Me.lblIterations2.Size = New System.Drawing.Size(52, 16)
        Me.lblIterations2.TabIndex = 26
        Me.lblIterations2.Text = "iterations"
        '
        'lblReinitialize
        '
        Me.lblReinitialize.Location = New System.Drawing.Point(155, 52)
        Me.lblReinitialize.Name = "lblReinitialize"
        Me.lblReinitialize.Size = New System.Drawing.Size(148, 16)
        Me.lblReinitialize.TabIndex = 24
        Me.lblReinitialize.Text = "Reinitialize population every"
        '
        'txtReinitialize
        '
        Me.txtReinitialize.AcceptsReturn = True
        Me.txtReinitialize.BackColor = System.Drawing.SystemColors.Window
        Me.txtReinitialize.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtReinitialize.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtReinitialize.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtReinitialize.Location = New System.Drawing.Point(317, 50)
        Me.txtReinitialize.Name = "txtReinitialize"
        Me.txtReinitialize.Size = New System.Drawing.Size(56, 20)
        Me.txtReinitialize.TabIndex = 25
        '
        'fraTrain
        '
        Me.fraTrain.Controls.Add(Me.lstDynamicStep)
        Me.fraTrain.Controls.Add(Me.optDynamic)
        Me.fraTrain.Controls.Add(Me.optStatic)
        Me.fraTrain.Location = New System.Drawing.Point(4, 55)
        Me.fraTrain.Name = "fraTrain"
        Me.fraTrain.Size = New System.Drawing.Size(248, 57)
        Me.fraTrain.TabIndex = 65
        Me.fraTrain.TabStop = False
        Me.fraTrain.Text = "Train GA"
        '
        'lstDynamicStep
        '
        Me.lstDynamicStep.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstDynamicStep.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.lstDynamicStep.Location = New System.Drawing.Point(157, 31)
        Me.lstDynamicStep.Name = "lstDynamicStep"
        Me.lstDynamicStep.Size = New System.Drawing.Size(85, 21)
        Me.lstDynamicStep.TabIndex = 2
        '
        'optDynamic
        '
        Me.optDynamic.Location = New System.Drawing.Point(13, 32)
        Me.optDynamic.Name = "optDynamic"
        Me.optDynamic.Size = New System.Drawing.Size(74, 19)
        Me.optDynamic.TabIndex = 1
        Me.optDynamic.Text = "Dynamic:"
        '
        'optStatic
        '
        Me.optStatic.Location = New System.Drawing.Point(13, 13)
        Me.optStatic.Name = "optStatic"
        Me.optStatic.Size = New System.Drawing.Size(62, 19)
        Me.optStatic.TabIndex = 0
        Me.optStatic.Text = "Static"
        '
        'frmGARun
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.ClientSize = New System.Drawing.Size(567, 786)
        Me.Controls.Add(Me.fraTrain)
        Me.Controls.Add(Me.fraDataPeriod)
        Me.Controls.Add(Me.fraGASettings)
        Me.Controls.Add(Me.sbMainStatus)
        Me.Controls.Add(Me.fraConstraints)
        Me.Controls.Add(Me.fraGenRules)
        Me.Controls.Add(Me.cmdStopGA)
        Me.Controls.Add(Me.cmdReset)
        Me.Controls.Add(Me.fraFitnessResults)
        Me.Controls.Add(Me.txtRewardRisk)
        Me.Controls.Add(Me.lblRewardRisk)
        Me.Controls.Add(Me.chkRewardRisk)
        Me.Controls.Add(Me.fraConvergence)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(461, 735)
        Me.Name = "frmGARun"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Run Genetic Algorithm"
        Me.fraFitnessResults.ResumeLayout(False)
        Me.fraDataPeriod.ResumeLayout(False)
        Me.fraDataPeriod.PerformLayout()
        Me.fraGenRules.ResumeLayout(False)
        Me.fraGASettings.ResumeLayout(False)
        Me.fraGASettings.PerformLayout()
        Me.fraConstraints.ResumeLayout(False)
        Me.fraConstraints.PerformLayout()
        CType(Me.StatusBarPanel1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StatusBarPanel2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraConvergence.ResumeLayout(False)
        Me.fraConvergence.PerformLayout()
        Me.fraTrain.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

#End Region

End Class
