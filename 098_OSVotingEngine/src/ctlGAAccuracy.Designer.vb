Imports EldeLin

Partial Class ctlGAAccuracy
    Inherits ctlBase

    Friend WithEvents lblUniqueness As System.Windows.Forms.Label
    Friend WithEvents txtUniqueness As System.Windows.Forms.TextBox
    Friend WithEvents cmdUniqueness As System.Windows.Forms.Button
    Friend WithEvents cmdStDev As System.Windows.Forms.Button
    Friend WithEvents cmdHits As System.Windows.Forms.Button
    Friend WithEvents cmdAPR As System.Windows.Forms.Button
    Friend WithEvents cmdHR As System.Windows.Forms.Button
    Friend WithEvents cmdPPT As System.Windows.Forms.Button
    Friend WithEvents cmdMaxBIT As System.Windows.Forms.Button
    Friend WithEvents cmdMinActiveGenes As System.Windows.Forms.Button
    Friend WithEvents cmdWildersRisk As System.Windows.Forms.Button
    Friend WithEvents cmdExcursion As System.Windows.Forms.Button
    Friend WithEvents cmdSNR As System.Windows.Forms.Button
    Friend WithEvents lblDesiredSignals As System.Windows.Forms.Label
    Friend WithEvents txtDesiredSignals As System.Windows.Forms.TextBox
    Friend WithEvents chkAutomaticAdjustment As System.Windows.Forms.CheckBox
    Friend WithEvents lblMetric As System.Windows.Forms.Label
    Friend WithEvents lstAutoMetric As System.Windows.Forms.ComboBox
    Friend WithEvents fraSignalsPerBar As System.Windows.Forms.GroupBox
    Friend WithEvents lblSignalsPerBar As System.Windows.Forms.Label
    Friend WithEvents cmdInfo As System.Windows.Forms.Button
    Friend WithEvents txtMaxActiveGenes As System.Windows.Forms.TextBox
    Friend WithEvents lblMaxActiveGenes As System.Windows.Forms.Label
    Friend WithEvents cmdMaxActiveGenes As System.Windows.Forms.Button
    Friend WithEvents cmdMinBIT As System.Windows.Forms.Button
    Friend WithEvents txtMinBarsInTrade As System.Windows.Forms.TextBox
    Friend WithEvents lblMinBarsInTrade As System.Windows.Forms.Label
    Friend WithEvents chkComputeGenes As System.Windows.Forms.CheckBox

    Private components As System.ComponentModel.IContainer

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)

        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)

    End Sub

    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents fraCannedSettings As System.Windows.Forms.GroupBox
    Friend WithEvents lbltargetAccuracy As System.Windows.Forms.Label
    Friend WithEvents optCannedCustom As System.Windows.Forms.RadioButton
    Friend WithEvents optCannedLow As System.Windows.Forms.RadioButton
    Friend WithEvents optCannedMedium As System.Windows.Forms.RadioButton
    Friend WithEvents optCannedHigh As System.Windows.Forms.RadioButton
    Friend WithEvents fraLookup As System.Windows.Forms.GroupBox
    Friend WithEvents txtStdDeviation As System.Windows.Forms.TextBox
    Friend WithEvents lblStdDeviation As System.Windows.Forms.Label
    Friend WithEvents lblMinValues As System.Windows.Forms.Label
    Friend WithEvents txtHits As System.Windows.Forms.TextBox
    Friend WithEvents lblHits As System.Windows.Forms.Label
    Friend WithEvents txtAPR As System.Windows.Forms.TextBox
    Friend WithEvents lblAPR As System.Windows.Forms.Label
    Friend WithEvents txtHitRate As System.Windows.Forms.TextBox
    Friend WithEvents lblHitRate As System.Windows.Forms.Label
    Friend WithEvents txtProfitPerTrade As System.Windows.Forms.TextBox
    Friend WithEvents lblProfitPerTrade As System.Windows.Forms.Label
    Friend WithEvents tabSymbolType As System.Windows.Forms.TabControl
    Friend WithEvents tabBasic As System.Windows.Forms.TabPage
    Friend WithEvents tabAdvanced As System.Windows.Forms.TabPage
    Friend WithEvents txtMinActiveGenes As System.Windows.Forms.TextBox
    Friend WithEvents lblActiveGenes As System.Windows.Forms.Label
    Friend WithEvents txtMaxBarsInTrade As System.Windows.Forms.TextBox
    Friend WithEvents lblBarsInTrade As System.Windows.Forms.Label
    Friend WithEvents txtWildersRisk As System.Windows.Forms.TextBox
    Friend WithEvents lblWildersRisk As System.Windows.Forms.Label
    Friend WithEvents txtExcursion As System.Windows.Forms.TextBox
    Friend WithEvents lblExcursion As System.Windows.Forms.Label
    Friend WithEvents txtSNR As System.Windows.Forms.TextBox
    Friend WithEvents lblSNR As System.Windows.Forms.Label


    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ctlGAAccuracy))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.fraCannedSettings = New System.Windows.Forms.GroupBox()
        Me.lbltargetAccuracy = New System.Windows.Forms.Label()
        Me.optCannedCustom = New System.Windows.Forms.RadioButton()
        Me.optCannedLow = New System.Windows.Forms.RadioButton()
        Me.optCannedMedium = New System.Windows.Forms.RadioButton()
        Me.optCannedHigh = New System.Windows.Forms.RadioButton()
        Me.lblDesiredSignals = New System.Windows.Forms.Label()
        Me.txtDesiredSignals = New System.Windows.Forms.TextBox()
        Me.lblUniqueness = New System.Windows.Forms.Label()
        Me.txtUniqueness = New System.Windows.Forms.TextBox()
        Me.fraLookup = New System.Windows.Forms.GroupBox()
        Me.tabSymbolType = New System.Windows.Forms.TabControl()
        Me.tabBasic = New System.Windows.Forms.TabPage()
        Me.cmdUniqueness = New System.Windows.Forms.Button()
        Me.cmdStDev = New System.Windows.Forms.Button()
        Me.cmdHits = New System.Windows.Forms.Button()
        Me.cmdAPR = New System.Windows.Forms.Button()
        Me.cmdHR = New System.Windows.Forms.Button()
        Me.cmdPPT = New System.Windows.Forms.Button()
        Me.lblStdDeviation = New System.Windows.Forms.Label()
        Me.txtStdDeviation = New System.Windows.Forms.TextBox()
        Me.lblProfitPerTrade = New System.Windows.Forms.Label()
        Me.txtProfitPerTrade = New System.Windows.Forms.TextBox()
        Me.lblHitRate = New System.Windows.Forms.Label()
        Me.txtHitRate = New System.Windows.Forms.TextBox()
        Me.lblAPR = New System.Windows.Forms.Label()
        Me.txtAPR = New System.Windows.Forms.TextBox()
        Me.lblHits = New System.Windows.Forms.Label()
        Me.txtHits = New System.Windows.Forms.TextBox()
        Me.tabAdvanced = New System.Windows.Forms.TabPage()
        Me.cmdMinBIT = New System.Windows.Forms.Button()
        Me.txtMinBarsInTrade = New System.Windows.Forms.TextBox()
        Me.lblMinBarsInTrade = New System.Windows.Forms.Label()
        Me.txtMaxActiveGenes = New System.Windows.Forms.TextBox()
        Me.lblMaxActiveGenes = New System.Windows.Forms.Label()
        Me.cmdMaxActiveGenes = New System.Windows.Forms.Button()
        Me.cmdMaxBIT = New System.Windows.Forms.Button()
        Me.txtMinActiveGenes = New System.Windows.Forms.TextBox()
        Me.lblActiveGenes = New System.Windows.Forms.Label()
        Me.txtMaxBarsInTrade = New System.Windows.Forms.TextBox()
        Me.lblBarsInTrade = New System.Windows.Forms.Label()
        Me.txtWildersRisk = New System.Windows.Forms.TextBox()
        Me.lblWildersRisk = New System.Windows.Forms.Label()
        Me.txtExcursion = New System.Windows.Forms.TextBox()
        Me.lblExcursion = New System.Windows.Forms.Label()
        Me.txtSNR = New System.Windows.Forms.TextBox()
        Me.lblSNR = New System.Windows.Forms.Label()
        Me.cmdMinActiveGenes = New System.Windows.Forms.Button()
        Me.cmdWildersRisk = New System.Windows.Forms.Button()
        Me.cmdExcursion = New System.Windows.Forms.Button()
        Me.cmdSNR = New System.Windows.Forms.Button()
        Me.lblMinValues = New System.Windows.Forms.Label()
        Me.lblMetric = New System.Windows.Forms.Label()
        Me.lstAutoMetric = New System.Windows.Forms.ComboBox()
        Me.chkAutomaticAdjustment = New System.Windows.Forms.CheckBox()
        Me.fraSignalsPerBar = New System.Windows.Forms.GroupBox()
        Me.chkComputeGenes = New System.Windows.Forms.CheckBox()
        Me.lblSignalsPerBar = New System.Windows.Forms.Label()
        Me.cmdInfo = New System.Windows.Forms.Button()
        Me.fraCannedSettings.SuspendLayout
        Me.fraLookup.SuspendLayout
        Me.tabSymbolType.SuspendLayout
        Me.tabBasic.SuspendLayout
        Me.tabAdvanced.SuspendLayout
        Me.fraSignalsPerBar.SuspendLayout
        Me.SuspendLayout
        '
        'fraCannedSettings
        '
        Me.fraCannedSettings.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top  _
            Or System.Windows.Forms.AnchorStyles.Left)  _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.fraCannedSettings.Controls.Add(Me.lbltargetAccuracy)
        Me.fraCannedSettings.Controls.Add(Me.optCannedCustom)
        Me.fraCannedSettings.Controls.Add(Me.optCannedLow)
        Me.fraCannedSettings.Controls.Add(Me.optCannedMedium)
        Me.fraCannedSettings.Controls.Add(Me.optCannedHigh)
        Me.fraCannedSettings.Location = New System.Drawing.Point(0, 0)
        Me.fraCannedSettings.Name = "fraCannedSettings"
        Me.fraCannedSettings.Size = New System.Drawing.Size(147, 234)
        Me.fraCannedSettings.TabIndex = 5
        Me.fraCannedSettings.TabStop = false
        Me.fraCannedSettings.Text = "Canned Settings"
        '
        'lbltargetAccuracy
        '
        Me.lbltargetAccuracy.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.lbltargetAccuracy.Location = New System.Drawing.Point(8, 20)
        Me.lbltargetAccuracy.Name = "lbltargetAccuracy"
        Me.lbltargetAccuracy.Size = New System.Drawing.Size(100, 16)
        Me.lbltargetAccuracy.TabIndex = 35
        Me.lbltargetAccuracy.Text = "Target Accuracy:"
        '
        'optCannedCustom
        '
        Me.optCannedCustom.Location = New System.Drawing.Point(8, 116)
        Me.optCannedCustom.Name = "optCannedCustom"
        Me.optCannedCustom.Size = New System.Drawing.Size(80, 16)
        Me.optCannedCustom.TabIndex = 3
        Me.optCannedCustom.Text = "Custom"
        '
        'optCannedLow
        '
        Me.optCannedLow.Location = New System.Drawing.Point(8, 92)
        Me.optCannedLow.Name = "optCannedLow"
        Me.optCannedLow.Size = New System.Drawing.Size(80, 16)
        Me.optCannedLow.TabIndex = 2
        Me.optCannedLow.Text = "Low"
        '
        'optCannedMedium
        '
        Me.optCannedMedium.Location = New System.Drawing.Point(8, 68)
        Me.optCannedMedium.Name = "optCannedMedium"
        Me.optCannedMedium.Size = New System.Drawing.Size(80, 16)
        Me.optCannedMedium.TabIndex = 1
        Me.optCannedMedium.Text = "Medium"
        '
        'optCannedHigh
        '
        Me.optCannedHigh.Location = New System.Drawing.Point(8, 44)
        Me.optCannedHigh.Name = "optCannedHigh"
        Me.optCannedHigh.Size = New System.Drawing.Size(80, 16)
        Me.optCannedHigh.TabIndex = 0
        Me.optCannedHigh.Text = "High"
        '
        'lblDesiredSignals
        '
        Me.lblDesiredSignals.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.lblDesiredSignals.AutoSize = true
        Me.lblDesiredSignals.Location = New System.Drawing.Point(7, 172)
        Me.lblDesiredSignals.Name = "lblDesiredSignals"
        Me.lblDesiredSignals.Size = New System.Drawing.Size(92, 13)
        Me.lblDesiredSignals.TabIndex = 37
        Me.lblDesiredSignals.Text = "Signal Frequency:"
        '
        'txtDesiredSignals
        '
        Me.txtDesiredSignals.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.txtDesiredSignals.Location = New System.Drawing.Point(119, 168)
        Me.txtDesiredSignals.MaxLength = 6
        Me.txtDesiredSignals.Name = "txtDesiredSignals"
        Me.txtDesiredSignals.Size = New System.Drawing.Size(56, 20)
        Me.txtDesiredSignals.TabIndex = 36
        '
        'lblUniqueness
        '
        Me.lblUniqueness.Location = New System.Drawing.Point(4, 131)
        Me.lblUniqueness.Name = "lblUniqueness"
        Me.lblUniqueness.Size = New System.Drawing.Size(108, 16)
        Me.lblUniqueness.TabIndex = 36
        Me.lblUniqueness.Text = "Min Uniqueness:"
        '
        'txtUniqueness
        '
        Me.txtUniqueness.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.txtUniqueness.Location = New System.Drawing.Point(123, 126)
        Me.txtUniqueness.MaxLength = 10
        Me.txtUniqueness.Name = "txtUniqueness"
        Me.txtUniqueness.Size = New System.Drawing.Size(56, 20)
        Me.txtUniqueness.TabIndex = 37
        '
        'fraLookup
        '
        Me.fraLookup.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.fraLookup.Controls.Add(Me.tabSymbolType)
        Me.fraLookup.Controls.Add(Me.lblMinValues)
        Me.fraLookup.Location = New System.Drawing.Point(153, 0)
        Me.fraLookup.Name = "fraLookup"
        Me.fraLookup.Size = New System.Drawing.Size(223, 234)
        Me.fraLookup.TabIndex = 4
        Me.fraLookup.TabStop = false
        Me.fraLookup.Text = "Knowledge Base Lookup"
        '
        'tabSymbolType
        '
        Me.tabSymbolType.Controls.Add(Me.tabBasic)
        Me.tabSymbolType.Controls.Add(Me.tabAdvanced)
        Me.tabSymbolType.Location = New System.Drawing.Point(4, 36)
        Me.tabSymbolType.Name = "tabSymbolType"
        Me.tabSymbolType.SelectedIndex = 0
        Me.tabSymbolType.Size = New System.Drawing.Size(213, 192)
        Me.tabSymbolType.TabIndex = 6
        '
        'tabBasic
        '
        Me.tabBasic.Controls.Add(Me.cmdUniqueness)
        Me.tabBasic.Controls.Add(Me.cmdStDev)
        Me.tabBasic.Controls.Add(Me.cmdHits)
        Me.tabBasic.Controls.Add(Me.cmdAPR)
        Me.tabBasic.Controls.Add(Me.cmdHR)
        Me.tabBasic.Controls.Add(Me.cmdPPT)
        Me.tabBasic.Controls.Add(Me.lblUniqueness)
        Me.tabBasic.Controls.Add(Me.lblStdDeviation)
        Me.tabBasic.Controls.Add(Me.txtUniqueness)
        Me.tabBasic.Controls.Add(Me.txtStdDeviation)
        Me.tabBasic.Controls.Add(Me.lblProfitPerTrade)
        Me.tabBasic.Controls.Add(Me.txtProfitPerTrade)
        Me.tabBasic.Controls.Add(Me.lblHitRate)
        Me.tabBasic.Controls.Add(Me.txtHitRate)
        Me.tabBasic.Controls.Add(Me.lblAPR)
        Me.tabBasic.Controls.Add(Me.txtAPR)
        Me.tabBasic.Controls.Add(Me.lblHits)
        Me.tabBasic.Controls.Add(Me.txtHits)
        Me.tabBasic.Location = New System.Drawing.Point(4, 22)
        Me.tabBasic.Name = "tabBasic"
        Me.tabBasic.Size = New System.Drawing.Size(205, 166)
        Me.tabBasic.TabIndex = 0
        Me.tabBasic.Text = "Basic"
        '
        'cmdUniqueness
        '
        Me.cmdUniqueness.Image = CType(resources.GetObject("cmdUniqueness.Image"),System.Drawing.Image)
        Me.cmdUniqueness.Location = New System.Drawing.Point(182, 124)
        Me.cmdUniqueness.Name = "cmdUniqueness"
        Me.cmdUniqueness.Size = New System.Drawing.Size(20, 20)
        Me.cmdUniqueness.TabIndex = 36
        Me.cmdUniqueness.UseVisualStyleBackColor = true
        '
        'cmdStDev
        '
        Me.cmdStDev.Image = CType(resources.GetObject("cmdStDev.Image"),System.Drawing.Image)
        Me.cmdStDev.Location = New System.Drawing.Point(182, 100)
        Me.cmdStDev.Name = "cmdStDev"
        Me.cmdStDev.Size = New System.Drawing.Size(20, 20)
        Me.cmdStDev.TabIndex = 36
        Me.cmdStDev.UseVisualStyleBackColor = true
        '
        'cmdHits
        '
        Me.cmdHits.Image = CType(resources.GetObject("cmdHits.Image"),System.Drawing.Image)
        Me.cmdHits.Location = New System.Drawing.Point(182, 76)
        Me.cmdHits.Name = "cmdHits"
        Me.cmdHits.Size = New System.Drawing.Size(20, 20)
        Me.cmdHits.TabIndex = 36
        Me.cmdHits.UseVisualStyleBackColor = true
        '
        'cmdAPR
        '
        Me.cmdAPR.Image = CType(resources.GetObject("cmdAPR.Image"),System.Drawing.Image)
        Me.cmdAPR.Location = New System.Drawing.Point(182, 52)
        Me.cmdAPR.Name = "cmdAPR"
        Me.cmdAPR.Size = New System.Drawing.Size(20, 20)
        Me.cmdAPR.TabIndex = 36
        Me.cmdAPR.UseVisualStyleBackColor = true
        '
        'cmdHR
        '
        Me.cmdHR.Image = CType(resources.GetObject("cmdHR.Image"),System.Drawing.Image)
        Me.cmdHR.Location = New System.Drawing.Point(182, 28)
        Me.cmdHR.Name = "cmdHR"
        Me.cmdHR.Size = New System.Drawing.Size(20, 20)
        Me.cmdHR.TabIndex = 36
        Me.cmdHR.UseVisualStyleBackColor = true
        '
        'cmdPPT
        '
        Me.cmdPPT.Image = CType(resources.GetObject("cmdPPT.Image"),System.Drawing.Image)
        Me.cmdPPT.Location = New System.Drawing.Point(182, 4)
        Me.cmdPPT.Name = "cmdPPT"
        Me.cmdPPT.Size = New System.Drawing.Size(20, 20)
        Me.cmdPPT.TabIndex = 20
        Me.cmdPPT.UseVisualStyleBackColor = true
        '
        'lblStdDeviation
        '
        Me.lblStdDeviation.Location = New System.Drawing.Point(4, 104)
        Me.lblStdDeviation.Name = "lblStdDeviation"
        Me.lblStdDeviation.Size = New System.Drawing.Size(108, 16)
        Me.lblStdDeviation.TabIndex = 8
        Me.lblStdDeviation.Text = "Max Std. Deviation:"
        '
        'txtStdDeviation
        '
        Me.txtStdDeviation.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.txtStdDeviation.Location = New System.Drawing.Point(123, 100)
        Me.txtStdDeviation.MaxLength = 10
        Me.txtStdDeviation.Name = "txtStdDeviation"
        Me.txtStdDeviation.Size = New System.Drawing.Size(56, 20)
        Me.txtStdDeviation.TabIndex = 9
        '
        'lblProfitPerTrade
        '
        Me.lblProfitPerTrade.Location = New System.Drawing.Point(4, 8)
        Me.lblProfitPerTrade.Name = "lblProfitPerTrade"
        Me.lblProfitPerTrade.Size = New System.Drawing.Size(96, 16)
        Me.lblProfitPerTrade.TabIndex = 0
        Me.lblProfitPerTrade.Text = "Profit per Trade:"
        '
        'txtProfitPerTrade
        '
        Me.txtProfitPerTrade.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.txtProfitPerTrade.Location = New System.Drawing.Point(123, 4)
        Me.txtProfitPerTrade.MaxLength = 5
        Me.txtProfitPerTrade.Name = "txtProfitPerTrade"
        Me.txtProfitPerTrade.Size = New System.Drawing.Size(56, 20)
        Me.txtProfitPerTrade.TabIndex = 1
        '
        'lblHitRate
        '
        Me.lblHitRate.Location = New System.Drawing.Point(4, 32)
        Me.lblHitRate.Name = "lblHitRate"
        Me.lblHitRate.Size = New System.Drawing.Size(96, 16)
        Me.lblHitRate.TabIndex = 2
        Me.lblHitRate.Text = "Hit Rate:"
        '
        'txtHitRate
        '
        Me.txtHitRate.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.txtHitRate.Location = New System.Drawing.Point(123, 28)
        Me.txtHitRate.MaxLength = 5
        Me.txtHitRate.Name = "txtHitRate"
        Me.txtHitRate.Size = New System.Drawing.Size(56, 20)
        Me.txtHitRate.TabIndex = 3
        '
        'lblAPR
        '
        Me.lblAPR.Location = New System.Drawing.Point(4, 56)
        Me.lblAPR.Name = "lblAPR"
        Me.lblAPR.Size = New System.Drawing.Size(96, 16)
        Me.lblAPR.TabIndex = 4
        Me.lblAPR.Text = "APR:"
        '
        'txtAPR
        '
        Me.txtAPR.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.txtAPR.Location = New System.Drawing.Point(123, 52)
        Me.txtAPR.MaxLength = 5
        Me.txtAPR.Name = "txtAPR"
        Me.txtAPR.Size = New System.Drawing.Size(56, 20)
        Me.txtAPR.TabIndex = 5
        '
        'lblHits
        '
        Me.lblHits.Location = New System.Drawing.Point(4, 80)
        Me.lblHits.Name = "lblHits"
        Me.lblHits.Size = New System.Drawing.Size(96, 16)
        Me.lblHits.TabIndex = 6
        Me.lblHits.Text = "Hits:"
        '
        'txtHits
        '
        Me.txtHits.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.txtHits.Location = New System.Drawing.Point(123, 76)
        Me.txtHits.MaxLength = 5
        Me.txtHits.Name = "txtHits"
        Me.txtHits.Size = New System.Drawing.Size(56, 20)
        Me.txtHits.TabIndex = 7
        '
        'tabAdvanced
        '
        Me.tabAdvanced.Controls.Add(Me.cmdMinBIT)
        Me.tabAdvanced.Controls.Add(Me.txtMinBarsInTrade)
        Me.tabAdvanced.Controls.Add(Me.lblMinBarsInTrade)
        Me.tabAdvanced.Controls.Add(Me.txtMaxActiveGenes)
        Me.tabAdvanced.Controls.Add(Me.lblMaxActiveGenes)
        Me.tabAdvanced.Controls.Add(Me.cmdMaxActiveGenes)
        Me.tabAdvanced.Controls.Add(Me.cmdMaxBIT)
        Me.tabAdvanced.Controls.Add(Me.txtMinActiveGenes)
        Me.tabAdvanced.Controls.Add(Me.lblActiveGenes)
        Me.tabAdvanced.Controls.Add(Me.txtMaxBarsInTrade)
        Me.tabAdvanced.Controls.Add(Me.lblBarsInTrade)
        Me.tabAdvanced.Controls.Add(Me.txtWildersRisk)
        Me.tabAdvanced.Controls.Add(Me.lblWildersRisk)
        Me.tabAdvanced.Controls.Add(Me.txtExcursion)
        Me.tabAdvanced.Controls.Add(Me.lblExcursion)
        Me.tabAdvanced.Controls.Add(Me.txtSNR)
        Me.tabAdvanced.Controls.Add(Me.lblSNR)
        Me.tabAdvanced.Controls.Add(Me.cmdMinActiveGenes)
        Me.tabAdvanced.Controls.Add(Me.cmdWildersRisk)
        Me.tabAdvanced.Controls.Add(Me.cmdExcursion)
        Me.tabAdvanced.Controls.Add(Me.cmdSNR)
        Me.tabAdvanced.Location = New System.Drawing.Point(4, 22)
        Me.tabAdvanced.Name = "tabAdvanced"
        Me.tabAdvanced.Size = New System.Drawing.Size(205, 166)
        Me.tabAdvanced.TabIndex = 1
        Me.tabAdvanced.Text = "Advanced"
        Me.tabAdvanced.Visible = false
        '
        'cmdMinBIT
        '
        Me.cmdMinBIT.Image = CType(resources.GetObject("cmdMinBIT.Image"),System.Drawing.Image)
        Me.cmdMinBIT.Location = New System.Drawing.Point(182, 121)
        Me.cmdMinBIT.Name = "cmdMinBIT"
        Me.cmdMinBIT.Size = New System.Drawing.Size(20, 20)
        Me.cmdMinBIT.TabIndex = 47
        Me.cmdMinBIT.UseVisualStyleBackColor = true
        '
        'txtMinBarsInTrade
        '
        Me.txtMinBarsInTrade.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.txtMinBarsInTrade.Location = New System.Drawing.Point(123, 123)
        Me.txtMinBarsInTrade.MaxLength = 5
        Me.txtMinBarsInTrade.Name = "txtMinBarsInTrade"
        Me.txtMinBarsInTrade.Size = New System.Drawing.Size(56, 20)
        Me.txtMinBarsInTrade.TabIndex = 46
        '
        'lblMinBarsInTrade
        '
        Me.lblMinBarsInTrade.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.lblMinBarsInTrade.Location = New System.Drawing.Point(4, 127)
        Me.lblMinBarsInTrade.Name = "lblMinBarsInTrade"
        Me.lblMinBarsInTrade.Size = New System.Drawing.Size(116, 16)
        Me.lblMinBarsInTrade.TabIndex = 45
        Me.lblMinBarsInTrade.Text = "Min Bars in Trade:"
        '
        'txtMaxActiveGenes
        '
        Me.txtMaxActiveGenes.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.txtMaxActiveGenes.Location = New System.Drawing.Point(123, 100)
        Me.txtMaxActiveGenes.MaxLength = 5
        Me.txtMaxActiveGenes.Name = "txtMaxActiveGenes"
        Me.txtMaxActiveGenes.Size = New System.Drawing.Size(56, 20)
        Me.txtMaxActiveGenes.TabIndex = 43
        '
        'lblMaxActiveGenes
        '
        Me.lblMaxActiveGenes.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.lblMaxActiveGenes.Location = New System.Drawing.Point(4, 104)
        Me.lblMaxActiveGenes.Name = "lblMaxActiveGenes"
        Me.lblMaxActiveGenes.Size = New System.Drawing.Size(116, 16)
        Me.lblMaxActiveGenes.TabIndex = 42
        Me.lblMaxActiveGenes.Text = "Max Active Genes:"
        '
        'cmdMaxActiveGenes
        '
        Me.cmdMaxActiveGenes.Image = CType(resources.GetObject("cmdMaxActiveGenes.Image"),System.Drawing.Image)
        Me.cmdMaxActiveGenes.Location = New System.Drawing.Point(182, 100)
        Me.cmdMaxActiveGenes.Name = "cmdMaxActiveGenes"
        Me.cmdMaxActiveGenes.Size = New System.Drawing.Size(20, 20)
        Me.cmdMaxActiveGenes.TabIndex = 44
        Me.cmdMaxActiveGenes.UseVisualStyleBackColor = true
        '
        'cmdMaxBIT
        '
        Me.cmdMaxBIT.Image = CType(resources.GetObject("cmdMaxBIT.Image"),System.Drawing.Image)
        Me.cmdMaxBIT.Location = New System.Drawing.Point(182, 143)
        Me.cmdMaxBIT.Name = "cmdMaxBIT"
        Me.cmdMaxBIT.Size = New System.Drawing.Size(20, 20)
        Me.cmdMaxBIT.TabIndex = 39
        Me.cmdMaxBIT.UseVisualStyleBackColor = true
        '
        'txtMinActiveGenes
        '
        Me.txtMinActiveGenes.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.txtMinActiveGenes.Location = New System.Drawing.Point(123, 76)
        Me.txtMinActiveGenes.MaxLength = 5
        Me.txtMinActiveGenes.Name = "txtMinActiveGenes"
        Me.txtMinActiveGenes.Size = New System.Drawing.Size(56, 20)
        Me.txtMinActiveGenes.TabIndex = 17
        '
        'lblActiveGenes
        '
        Me.lblActiveGenes.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.lblActiveGenes.Location = New System.Drawing.Point(4, 80)
        Me.lblActiveGenes.Name = "lblActiveGenes"
        Me.lblActiveGenes.Size = New System.Drawing.Size(116, 16)
        Me.lblActiveGenes.TabIndex = 1
        Me.lblActiveGenes.Text = "Min Active Genes:"
        '
        'txtMaxBarsInTrade
        '
        Me.txtMaxBarsInTrade.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.txtMaxBarsInTrade.Location = New System.Drawing.Point(123, 145)
        Me.txtMaxBarsInTrade.MaxLength = 5
        Me.txtMaxBarsInTrade.Name = "txtMaxBarsInTrade"
        Me.txtMaxBarsInTrade.Size = New System.Drawing.Size(56, 20)
        Me.txtMaxBarsInTrade.TabIndex = 19
        '
        'lblBarsInTrade
        '
        Me.lblBarsInTrade.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.lblBarsInTrade.Location = New System.Drawing.Point(4, 149)
        Me.lblBarsInTrade.Name = "lblBarsInTrade"
        Me.lblBarsInTrade.Size = New System.Drawing.Size(116, 16)
        Me.lblBarsInTrade.TabIndex = 18
        Me.lblBarsInTrade.Text = "Max Bars in Trade:"
        '
        'txtWildersRisk
        '
        Me.txtWildersRisk.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.txtWildersRisk.Location = New System.Drawing.Point(123, 52)
        Me.txtWildersRisk.MaxLength = 10
        Me.txtWildersRisk.Name = "txtWildersRisk"
        Me.txtWildersRisk.Size = New System.Drawing.Size(56, 20)
        Me.txtWildersRisk.TabIndex = 15
        '
        'lblWildersRisk
        '
        Me.lblWildersRisk.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.lblWildersRisk.Location = New System.Drawing.Point(4, 56)
        Me.lblWildersRisk.Name = "lblWildersRisk"
        Me.lblWildersRisk.Size = New System.Drawing.Size(124, 16)
        Me.lblWildersRisk.TabIndex = 14
        Me.lblWildersRisk.Text = "Signal vs. Wilders Risk:"
        '
        'txtExcursion
        '
        Me.txtExcursion.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.txtExcursion.Location = New System.Drawing.Point(123, 28)
        Me.txtExcursion.MaxLength = 10
        Me.txtExcursion.Name = "txtExcursion"
        Me.txtExcursion.Size = New System.Drawing.Size(56, 20)
        Me.txtExcursion.TabIndex = 13
        '
        'lblExcursion
        '
        Me.lblExcursion.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.lblExcursion.Location = New System.Drawing.Point(4, 32)
        Me.lblExcursion.Name = "lblExcursion"
        Me.lblExcursion.Size = New System.Drawing.Size(116, 16)
        Me.lblExcursion.TabIndex = 12
        Me.lblExcursion.Text = "Profit vs. Excursion:"
        '
        'txtSNR
        '
        Me.txtSNR.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.txtSNR.Location = New System.Drawing.Point(123, 4)
        Me.txtSNR.MaxLength = 10
        Me.txtSNR.Name = "txtSNR"
        Me.txtSNR.Size = New System.Drawing.Size(56, 20)
        Me.txtSNR.TabIndex = 11
        '
        'lblSNR
        '
        Me.lblSNR.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.lblSNR.Location = New System.Drawing.Point(4, 8)
        Me.lblSNR.Name = "lblSNR"
        Me.lblSNR.Size = New System.Drawing.Size(116, 16)
        Me.lblSNR.TabIndex = 10
        Me.lblSNR.Text = "Signal to Noise Ratio:"
        '
        'cmdMinActiveGenes
        '
        Me.cmdMinActiveGenes.Image = CType(resources.GetObject("cmdMinActiveGenes.Image"),System.Drawing.Image)
        Me.cmdMinActiveGenes.Location = New System.Drawing.Point(182, 76)
        Me.cmdMinActiveGenes.Name = "cmdMinActiveGenes"
        Me.cmdMinActiveGenes.Size = New System.Drawing.Size(20, 20)
        Me.cmdMinActiveGenes.TabIndex = 40
        Me.cmdMinActiveGenes.UseVisualStyleBackColor = true
        '
        'cmdWildersRisk
        '
        Me.cmdWildersRisk.Image = CType(resources.GetObject("cmdWildersRisk.Image"),System.Drawing.Image)
        Me.cmdWildersRisk.Location = New System.Drawing.Point(182, 52)
        Me.cmdWildersRisk.Name = "cmdWildersRisk"
        Me.cmdWildersRisk.Size = New System.Drawing.Size(20, 20)
        Me.cmdWildersRisk.TabIndex = 41
        Me.cmdWildersRisk.UseVisualStyleBackColor = true
        '
        'cmdExcursion
        '
        Me.cmdExcursion.Image = CType(resources.GetObject("cmdExcursion.Image"),System.Drawing.Image)
        Me.cmdExcursion.Location = New System.Drawing.Point(182, 28)
        Me.cmdExcursion.Name = "cmdExcursion"
        Me.cmdExcursion.Size = New System.Drawing.Size(20, 20)
        Me.cmdExcursion.TabIndex = 38
        Me.cmdExcursion.UseVisualStyleBackColor = true
        '
        'cmdSNR
        '
        Me.cmdSNR.Image = CType(resources.GetObject("cmdSNR.Image"),System.Drawing.Image)
        Me.cmdSNR.Location = New System.Drawing.Point(182, 4)
        Me.cmdSNR.Name = "cmdSNR"
        Me.cmdSNR.Size = New System.Drawing.Size(20, 20)
        Me.cmdSNR.TabIndex = 37
        Me.cmdSNR.UseVisualStyleBackColor = true
        '
        'lblMinValues
        '
        Me.lblMinValues.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.lblMinValues.Location = New System.Drawing.Point(8, 20)
        Me.lblMinValues.Name = "lblMinValues"
        Me.lblMinValues.Size = New System.Drawing.Size(156, 16)
        Me.lblMinValues.TabIndex = 19
        Me.lblMinValues.Text = "Minimum Requirements:"
        '
        'lblMetric
        '
        Me.lblMetric.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.lblMetric.AutoSize = true
        Me.lblMetric.Location = New System.Drawing.Point(7, 148)
        Me.lblMetric.Name = "lblMetric"
        Me.lblMetric.Size = New System.Drawing.Size(39, 13)
        Me.lblMetric.TabIndex = 39
        Me.lblMetric.Text = "Metric:"
        '
        'lstAutoMetric
        '
        Me.lstAutoMetric.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or (System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)),System.Windows.Forms.AnchorStyles)
        Me.lstAutoMetric.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.lstAutoMetric.Location = New System.Drawing.Point(64, 142)
        Me.lstAutoMetric.Name = "lstAutoMetric"
        Me.lstAutoMetric.Size = New System.Drawing.Size(112, 21)
        Me.lstAutoMetric.TabIndex = 38
        '
        'chkAutomaticAdjustment
        '
        Me.chkAutomaticAdjustment.AutoSize = true
        Me.chkAutomaticAdjustment.Location = New System.Drawing.Point(7, 124)
        Me.chkAutomaticAdjustment.Name = "chkAutomaticAdjustment"
        Me.chkAutomaticAdjustment.Size = New System.Drawing.Size(128, 17)
        Me.chkAutomaticAdjustment.TabIndex = 20
        Me.chkAutomaticAdjustment.Text = "Automatic Adjustment"
        Me.chkAutomaticAdjustment.UseVisualStyleBackColor = true
        '
        'fraSignalsPerBar
        '
        Me.fraSignalsPerBar.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.fraSignalsPerBar.Controls.Add(Me.chkComputeGenes)
        Me.fraSignalsPerBar.Controls.Add(Me.lblMetric)
        Me.fraSignalsPerBar.Controls.Add(Me.lblSignalsPerBar)
        Me.fraSignalsPerBar.Controls.Add(Me.lstAutoMetric)
        Me.fraSignalsPerBar.Controls.Add(Me.lblDesiredSignals)
        Me.fraSignalsPerBar.Controls.Add(Me.cmdInfo)
        Me.fraSignalsPerBar.Controls.Add(Me.chkAutomaticAdjustment)
        Me.fraSignalsPerBar.Controls.Add(Me.txtDesiredSignals)
        Me.fraSignalsPerBar.Location = New System.Drawing.Point(378, 2)
        Me.fraSignalsPerBar.Name = "fraSignalsPerBar"
        Me.fraSignalsPerBar.Size = New System.Drawing.Size(183, 232)
        Me.fraSignalsPerBar.TabIndex = 6
        Me.fraSignalsPerBar.TabStop = false
        Me.fraSignalsPerBar.Text = "Signals / Bar / 1000 Symbols"
        '
        'chkComputeGenes
        '
        Me.chkComputeGenes.AutoSize = true
        Me.chkComputeGenes.Location = New System.Drawing.Point(74, 205)
        Me.chkComputeGenes.Name = "chkComputeGenes"
        Me.chkComputeGenes.Size = New System.Drawing.Size(102, 17)
        Me.chkComputeGenes.TabIndex = 40
        Me.chkComputeGenes.Text = "Compute Genes"
        Me.chkComputeGenes.UseVisualStyleBackColor = true
        Me.chkComputeGenes.Visible = false
        '
        'lblSignalsPerBar
        '
        Me.lblSignalsPerBar.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left)  _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.lblSignalsPerBar.Location = New System.Drawing.Point(8, 20)
        Me.lblSignalsPerBar.Name = "lblSignalsPerBar"
        Me.lblSignalsPerBar.Size = New System.Drawing.Size(167, 96)
        Me.lblSignalsPerBar.TabIndex = 0
        '
        'cmdInfo
        '
        Me.cmdInfo.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left),System.Windows.Forms.AnchorStyles)
        Me.cmdInfo.Location = New System.Drawing.Point(4, 202)
        Me.cmdInfo.Name = "cmdInfo"
        Me.cmdInfo.Size = New System.Drawing.Size(64, 24)
        Me.cmdInfo.TabIndex = 0
        Me.cmdInfo.Text = "&Update"
        '
        'ctlGAAccuracy
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96!, 96!)
        Me.Controls.Add(Me.fraSignalsPerBar)
        Me.Controls.Add(Me.fraCannedSettings)
        Me.Controls.Add(Me.fraLookup)
        Me.Name = "ctlGAAccuracy"
        Me.Size = New System.Drawing.Size(567, 237)
        Me.fraCannedSettings.ResumeLayout(false)
        Me.fraLookup.ResumeLayout(false)
        Me.tabSymbolType.ResumeLayout(false)
        Me.tabBasic.ResumeLayout(false)
        Me.tabBasic.PerformLayout
        Me.tabAdvanced.ResumeLayout(false)
        Me.tabAdvanced.PerformLayout
        Me.fraSignalsPerBar.ResumeLayout(false)
        Me.fraSignalsPerBar.PerformLayout
        Me.ResumeLayout(false)

    End Sub

End Class
