Partial Class ctlStrategyFlowChart
    Inherits EldeLin.ctlBase

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ctlStrategyFlowChart))
        Me.pnlFlowChart = New System.Windows.Forms.Panel()
        Me.lblctlBlockNSP41 = New System.Windows.Forms.Label()
        Me.lblctlBlockNSP35 = New System.Windows.Forms.Label()
        Me.lblctlBlockFulcrum = New System.Windows.Forms.Label()
        Me.lblctlBlockConsensus = New System.Windows.Forms.Label()
        Me.lblctlBlockNSP33 = New System.Windows.Forms.Label()
        Me.lblctlBlockNSP31 = New System.Windows.Forms.Label()
        Me.lblctlBlockTradePlans = New System.Windows.Forms.Label()
        Me.lblctlBlockARM2R3 = New System.Windows.Forms.Label()
        Me.lblctlBlockFilters = New System.Windows.Forms.Label()
        Me.lblctlBlockSeasonality = New System.Windows.Forms.Label()
        Me.lblctlBlockARM2R2 = New System.Windows.Forms.Label()
        Me.lblctlBlockScoring = New System.Windows.Forms.Label()
        Me.lblctlBlockVoting = New System.Windows.Forms.Label()
        Me.lblctlBlockOrders = New System.Windows.Forms.Label()
        Me.lblctlBlockConfirmation = New System.Windows.Forms.Label()
        Me.lblctlBlockGASignals = New System.Windows.Forms.Label()
        Me.lblctlBlockPerformance = New System.Windows.Forms.Label()
        Me.lblctlBlockSystemTesting = New System.Windows.Forms.Label()
        Me.lblAdvisorVoting = New System.Windows.Forms.Label()
        Me.fraSetup = New System.Windows.Forms.GroupBox()
        Me.cmbSetup = New System.Windows.Forms.ComboBox()
        Me.fraTimeFrames = New System.Windows.Forms.GroupBox()
        Me.tdbTimeframes = New C1.Win.C1TrueDBGrid.C1TrueDBGrid()
        Me.optTimeFrameCustom = New System.Windows.Forms.RadioButton()
        Me.optTimeframeAll = New System.Windows.Forms.RadioButton()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ContextMenuSDK = New System.Windows.Forms.ContextMenu()
        Me.pnlBlocks = New System.Windows.Forms.Panel()
        Me.lblctlBlockExpectancy = New System.Windows.Forms.Label()
        Me.lblctlBlockTradeScope = New System.Windows.Forms.Label()
        Me.lblctlBlockRTTrading = New System.Windows.Forms.Label()
        Me.chkDynamicOptimization = New System.Windows.Forms.CheckBox()
        Me.fraChartTemplate = New System.Windows.Forms.GroupBox()
        Me.cmbChartTemplate = New System.Windows.Forms.ComboBox()
        Me.fraNotes = New System.Windows.Forms.GroupBox()
        Me.txtNotes = New System.Windows.Forms.TextBox()
        Me.lblctlBlockFulgentAI = New System.Windows.Forms.Label()
        Me.fraSetup.SuspendLayout()
        Me.fraTimeFrames.SuspendLayout()
        CType(Me.tdbTimeframes, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlBlocks.SuspendLayout()
        Me.fraChartTemplate.SuspendLayout()
        Me.fraNotes.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlFlowChart
        '
        Me.pnlFlowChart.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlFlowChart.AutoScroll = True
        Me.pnlFlowChart.AutoScrollMargin = New System.Drawing.Size(40, 40)
        Me.pnlFlowChart.BackColor = System.Drawing.Color.White
        Me.pnlFlowChart.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlFlowChart.Location = New System.Drawing.Point(3, 37)
        Me.pnlFlowChart.Name = "pnlFlowChart"
        Me.pnlFlowChart.Size = New System.Drawing.Size(709, 444)
        Me.pnlFlowChart.TabIndex = 1
        '
        'lblctlBlockNSP41
        '
        Me.lblctlBlockNSP41.Location = New System.Drawing.Point(13, 449)
        Me.lblctlBlockNSP41.Name = "lblctlBlockNSP41"
        Me.lblctlBlockNSP41.Size = New System.Drawing.Size(SHORTWIDTH, 25)
        Me.lblctlBlockNSP41.TabIndex = 16
        Me.lblctlBlockNSP41.Text = "ctlBlockNSP41"
        Me.lblctlBlockNSP41.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblctlBlockNSP41.Visible = False
        '
        'lblctlBlockNSP35
        '
        Me.lblctlBlockNSP35.Location = New System.Drawing.Point(9, 426)
        Me.lblctlBlockNSP35.Name = "lblctlBlockNSP35"
        Me.lblctlBlockNSP35.Size = New System.Drawing.Size(SHORTWIDTH, 24)
        Me.lblctlBlockNSP35.TabIndex = ORIG_LINE_SPACING_X
        Me.lblctlBlockNSP35.Text = "ctlBlockNSP35"
        Me.lblctlBlockNSP35.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblctlBlockNSP35.Visible = False
        '
        'lblctlBlockFulcrum
        '
        Me.lblctlBlockFulcrum.Location = New System.Drawing.Point(13, 219)
        Me.lblctlBlockFulcrum.Name = "lblctlBlockFulcrum"
        Me.lblctlBlockFulcrum.Size = New System.Drawing.Size(SHORTWIDTH, 24)
        Me.lblctlBlockFulcrum.TabIndex = 7
        Me.lblctlBlockFulcrum.Text = "ctlBlockFulcrum"
        Me.lblctlBlockFulcrum.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblctlBlockFulcrum.Visible = False
        '
        'lblctlBlockConsensus
        '
        Me.lblctlBlockConsensus.Location = New System.Drawing.Point(11, 349)
        Me.lblctlBlockConsensus.Name = "lblctlBlockConsensus"
        Me.lblctlBlockConsensus.Size = New System.Drawing.Size(REGWIDTH, 24)
        Me.lblctlBlockConsensus.TabIndex = 12
        Me.lblctlBlockConsensus.Text = "ctlBlockConsensus"
        Me.lblctlBlockConsensus.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblctlBlockConsensus.Visible = False
        '
        'lblctlBlockNSP33
        '
        Me.lblctlBlockNSP33.Location = New System.Drawing.Point(9, 397)
        Me.lblctlBlockNSP33.Name = "lblctlBlockNSP33"
        Me.lblctlBlockNSP33.Size = New System.Drawing.Size(SHORTWIDTH, 24)
        Me.lblctlBlockNSP33.TabIndex = 14
        Me.lblctlBlockNSP33.Text = "ctlBlockNSP33"
        Me.lblctlBlockNSP33.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblctlBlockNSP33.Visible = False
        '
        'lblctlBlockNSP31
        '
        Me.lblctlBlockNSP31.Location = New System.Drawing.Point(9, 373)
        Me.lblctlBlockNSP31.Name = "lblctlBlockNSP31"
        Me.lblctlBlockNSP31.Size = New System.Drawing.Size(SHORTWIDTH, 24)
        Me.lblctlBlockNSP31.TabIndex = 13
        Me.lblctlBlockNSP31.Text = "ctlBlockNSP31"
        Me.lblctlBlockNSP31.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblctlBlockNSP31.Visible = False
        '
        'lblctlBlockTradePlans
        '
        Me.lblctlBlockTradePlans.Location = New System.Drawing.Point(9, 195)
        Me.lblctlBlockTradePlans.Name = "lblctlBlockTradePlans"
        Me.lblctlBlockTradePlans.Size = New System.Drawing.Size(REGWIDTH, 24)
        Me.lblctlBlockTradePlans.TabIndex = 6
        Me.lblctlBlockTradePlans.Text = "ctlBlockTradePlans"
        Me.lblctlBlockTradePlans.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblctlBlockTradePlans.Visible = False
        '
        'lblctlBlockARM2R3
        '
        Me.lblctlBlockARM2R3.Location = New System.Drawing.Point(11, 277)
        Me.lblctlBlockARM2R3.Name = "lblctlBlockARM2R3"
        Me.lblctlBlockARM2R3.Size = New System.Drawing.Size(SHORTWIDTH, 24)
        Me.lblctlBlockARM2R3.TabIndex = 9
        Me.lblctlBlockARM2R3.Text = "ctlBlockARM2R3"
        Me.lblctlBlockARM2R3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblctlBlockARM2R3.Visible = False
        '
        'lblctlBlockFilters
        '
        Me.lblctlBlockFilters.Location = New System.Drawing.Point(9, 138)
        Me.lblctlBlockFilters.Name = "lblctlBlockFilters"
        Me.lblctlBlockFilters.Size = New System.Drawing.Size(REGWIDTH, 24)
        Me.lblctlBlockFilters.TabIndex = 5
        Me.lblctlBlockFilters.Text = "ctlBlockFilters"
        Me.lblctlBlockFilters.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblctlBlockFilters.Visible = False
        '
        'lblctlBlockSeasonality
        '
        Me.lblctlBlockSeasonality.Location = New System.Drawing.Point(9, 162)
        Me.lblctlBlockSeasonality.Name = "lblctlBlockSeasonality"
        Me.lblctlBlockSeasonality.Size = New System.Drawing.Size(REGWIDTH, 24)
        Me.lblctlBlockSeasonality.TabIndex = 17
        Me.lblctlBlockSeasonality.Text = "ctlBlockSeasonality"
        Me.lblctlBlockSeasonality.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblctlBlockSeasonality.Visible = False
        '
        'lblctlBlockARM2R2
        '
        Me.lblctlBlockARM2R2.Location = New System.Drawing.Point(13, 243)
        Me.lblctlBlockARM2R2.Name = "lblctlBlockARM2R2"
        Me.lblctlBlockARM2R2.Size = New System.Drawing.Size(SHORTWIDTH, 24)
        Me.lblctlBlockARM2R2.TabIndex = 8
        Me.lblctlBlockARM2R2.Text = "ctlBlockARM2R2"
        Me.lblctlBlockARM2R2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblctlBlockARM2R2.Visible = False
        '
        'lblctlBlockScoring
        '
        Me.lblctlBlockScoring.Location = New System.Drawing.Point(11, 301)
        Me.lblctlBlockScoring.Name = "lblctlBlockScoring"
        Me.lblctlBlockScoring.Size = New System.Drawing.Size(SHORTWIDTH, 24)
        Me.lblctlBlockScoring.TabIndex = ORIG_LINE_SPACING_Y
        Me.lblctlBlockScoring.Text = "ctlBlockScoring"
        Me.lblctlBlockScoring.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblctlBlockScoring.Visible = False
        '
        'lblctlBlockVoting
        '
        Me.lblctlBlockVoting.Location = New System.Drawing.Point(11, 57)
        Me.lblctlBlockVoting.Name = "lblctlBlockVoting"
        Me.lblctlBlockVoting.Size = New System.Drawing.Size(SHORTWIDTH, 24)
        Me.lblctlBlockVoting.TabIndex = 2
        Me.lblctlBlockVoting.Text = "ctlBlockVoting"
        Me.lblctlBlockVoting.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblctlBlockVoting.Visible = False
        '
        'lblctlBlockOrders
        '
        Me.lblctlBlockOrders.Location = New System.Drawing.Point(13, 90)
        Me.lblctlBlockOrders.Name = "lblctlBlockOrders"
        Me.lblctlBlockOrders.Size = New System.Drawing.Size(SHORTWIDTH, 24)
        Me.lblctlBlockOrders.TabIndex = 3
        Me.lblctlBlockOrders.Text = "ctlBlockOrders"
        Me.lblctlBlockOrders.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblctlBlockOrders.Visible = False
        '
        'lblctlBlockConfirmation
        '
        Me.lblctlBlockConfirmation.Location = New System.Drawing.Point(9, 114)
        Me.lblctlBlockConfirmation.Name = "lblctlBlockConfirmation"
        Me.lblctlBlockConfirmation.Size = New System.Drawing.Size(REGWIDTH, 24)
        Me.lblctlBlockConfirmation.TabIndex = 4
        Me.lblctlBlockConfirmation.Text = "ctlBlockConfirmation"
        Me.lblctlBlockConfirmation.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblctlBlockConfirmation.Visible = False
        '
        'lblctlBlockGASignals
        '
        Me.lblctlBlockGASignals.Location = New System.Drawing.Point(9, 325)
        Me.lblctlBlockGASignals.Name = "lblctlBlockGASignals"
        Me.lblctlBlockGASignals.Size = New System.Drawing.Size(REGWIDTH, 24)
        Me.lblctlBlockGASignals.TabIndex = 11
        Me.lblctlBlockGASignals.Text = "ctlBlockGASignals"
        Me.lblctlBlockGASignals.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblctlBlockGASignals.Visible = False
        '
        'lblctlBlockPerformance
        '
        Me.lblctlBlockPerformance.Location = New System.Drawing.Point(11, 33)
        Me.lblctlBlockPerformance.Name = "lblctlBlockPerformance"
        Me.lblctlBlockPerformance.Size = New System.Drawing.Size(REGWIDTH, 24)
        Me.lblctlBlockPerformance.TabIndex = 1
        Me.lblctlBlockPerformance.Text = "ctlBlockPerformance"
        Me.lblctlBlockPerformance.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblctlBlockPerformance.Visible = False
        '
        'lblctlBlockSystemTesting
        '
        Me.lblctlBlockSystemTesting.Location = New System.Drawing.Point(9, 7)
        Me.lblctlBlockSystemTesting.Name = "lblctlBlockSystemTesting"
        Me.lblctlBlockSystemTesting.Size = New System.Drawing.Size(REGWIDTH, 24)
        Me.lblctlBlockSystemTesting.TabIndex = 0
        Me.lblctlBlockSystemTesting.Text = "ctlBlockSystemTesting"
        Me.lblctlBlockSystemTesting.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblctlBlockSystemTesting.Visible = False
        '
        'lblAdvisorVoting
        '
        Me.lblAdvisorVoting.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.lblAdvisorVoting.Location = New System.Drawing.Point(3, ORIG_LINE_SPACING_X)
        Me.lblAdvisorVoting.Name = "lblAdvisorVoting"
        Me.lblAdvisorVoting.Size = New System.Drawing.Size(461, 32)
        Me.lblAdvisorVoting.TabIndex = 0
        Me.lblAdvisorVoting.Text = "Advisor voting for"
        Me.lblAdvisorVoting.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'fraSetup
        '
        Me.fraSetup.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraSetup.Controls.Add(Me.cmbSetup)
        Me.fraSetup.Location = New System.Drawing.Point(717, 329)
        Me.fraSetup.Name = "fraSetup"
        Me.fraSetup.Size = New System.Drawing.Size(136, 41)
        Me.fraSetup.TabIndex = 3
        Me.fraSetup.TabStop = False
        Me.fraSetup.Text = "Setup"
        '
        'cmbSetup
        '
        Me.cmbSetup.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSetup.FormattingEnabled = True
        Me.cmbSetup.Location = New System.Drawing.Point(6, 16)
        Me.cmbSetup.Name = "cmbSetup"
        Me.cmbSetup.Size = New System.Drawing.Size(124, 21)
        Me.cmbSetup.TabIndex = 0
        '
        'fraTimeFrames
        '
        Me.fraTimeFrames.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraTimeFrames.Controls.Add(Me.tdbTimeframes)
        Me.fraTimeFrames.Controls.Add(Me.optTimeFrameCustom)
        Me.fraTimeFrames.Controls.Add(Me.optTimeframeAll)
        Me.fraTimeFrames.Location = New System.Drawing.Point(718, 413)
        Me.fraTimeFrames.Name = "fraTimeFrames"
        Me.fraTimeFrames.Size = New System.Drawing.Size(135, 81)
        Me.fraTimeFrames.TabIndex = 4
        Me.fraTimeFrames.TabStop = False
        Me.fraTimeFrames.Text = "Timeframes"
        '
        'tdbTimeframes
        '
        Me.tdbTimeframes.AllowColMove = False
        Me.tdbTimeframes.AllowColSelect = False
        Me.tdbTimeframes.AllowRowSelect = False
        Me.tdbTimeframes.AllowRowSizing = C1.Win.C1TrueDBGrid.RowSizingEnum.None
        Me.tdbTimeframes.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tdbTimeframes.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.tdbTimeframes.ExtendRightColumn = True
        Me.tdbTimeframes.FlatStyle = C1.Win.C1TrueDBGrid.FlatModeEnum.Flat
        Me.tdbTimeframes.GroupByCaption = "Drag a column header here to group by that column"
        Me.tdbTimeframes.Images.Add(CType(resources.GetObject("tdbTimeframes.Images"), System.Drawing.Image))
        Me.tdbTimeframes.Location = New System.Drawing.Point(6, 35)
        Me.tdbTimeframes.MultiSelect = C1.Win.C1TrueDBGrid.MultiSelectEnum.Simple
        Me.tdbTimeframes.Name = "tdbTimeframes"
        Me.tdbTimeframes.PreviewInfo.Location = New System.Drawing.Point(0, 0)
        Me.tdbTimeframes.PreviewInfo.Size = New System.Drawing.Size(0, 0)
        Me.tdbTimeframes.PreviewInfo.ZoomFactor = 75.0R
        Me.tdbTimeframes.PrintInfo.PageSettings = CType(resources.GetObject("tdbTimeframes.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
        Me.tdbTimeframes.RecordSelectors = False
        Me.tdbTimeframes.Size = New System.Drawing.Size(125, 40)
        Me.tdbTimeframes.TabIndex = 2
        Me.tdbTimeframes.Text = "C1TrueDBGrid1"
        Me.tdbTimeframes.PropBag = resources.GetString("tdbTimeframes.PropBag")
        '
        'optTimeFrameCustom
        '
        Me.optTimeFrameCustom.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.optTimeFrameCustom.Location = New System.Drawing.Point(44, 16)
        Me.optTimeFrameCustom.Name = "optTimeFrameCustom"
        Me.optTimeFrameCustom.Size = New System.Drawing.Size(87, 16)
        Me.optTimeFrameCustom.TabIndex = 1
        Me.optTimeFrameCustom.Text = "C&ustom"
        '
        'optTimeframeAll
        '
        Me.optTimeframeAll.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.optTimeframeAll.Location = New System.Drawing.Point(8, 16)
        Me.optTimeframeAll.Name = "optTimeframeAll"
        Me.optTimeframeAll.Size = New System.Drawing.Size(59, 16)
        Me.optTimeframeAll.TabIndex = 0
        Me.optTimeframeAll.Text = "&All"
        '
        'pnlBlocks
        '
        Me.pnlBlocks.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlBlocks.AutoScroll = True
        Me.pnlBlocks.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlBlocks.Controls.Add(Me.lblctlBlockFulgentAI)
        Me.pnlBlocks.Controls.Add(Me.lblctlBlockExpectancy)
        Me.pnlBlocks.Controls.Add(Me.lblctlBlockTradeScope)
        Me.pnlBlocks.Controls.Add(Me.lblctlBlockRTTrading)
        Me.pnlBlocks.Controls.Add(Me.lblctlBlockSeasonality)
        Me.pnlBlocks.Controls.Add(Me.lblctlBlockNSP41)
        Me.pnlBlocks.Controls.Add(Me.lblctlBlockSystemTesting)
        Me.pnlBlocks.Controls.Add(Me.lblctlBlockNSP35)
        Me.pnlBlocks.Controls.Add(Me.lblctlBlockPerformance)
        Me.pnlBlocks.Controls.Add(Me.lblctlBlockFulcrum)
        Me.pnlBlocks.Controls.Add(Me.lblctlBlockGASignals)
        Me.pnlBlocks.Controls.Add(Me.lblctlBlockConsensus)
        Me.pnlBlocks.Controls.Add(Me.lblctlBlockConfirmation)
        Me.pnlBlocks.Controls.Add(Me.lblctlBlockNSP33)
        Me.pnlBlocks.Controls.Add(Me.lblctlBlockOrders)
        Me.pnlBlocks.Controls.Add(Me.lblctlBlockNSP31)
        Me.pnlBlocks.Controls.Add(Me.lblctlBlockVoting)
        Me.pnlBlocks.Controls.Add(Me.lblctlBlockTradePlans)
        Me.pnlBlocks.Controls.Add(Me.lblctlBlockScoring)
        Me.pnlBlocks.Controls.Add(Me.lblctlBlockARM2R3)
        Me.pnlBlocks.Controls.Add(Me.lblctlBlockARM2R2)
        Me.pnlBlocks.Controls.Add(Me.lblctlBlockFilters)
        Me.pnlBlocks.Location = New System.Drawing.Point(718, 5)
        Me.pnlBlocks.Name = "pnlBlocks"
        Me.pnlBlocks.Size = New System.Drawing.Size(136, 299)
        Me.pnlBlocks.TabIndex = 2
        '
        'lblctlBlockExpectancy
        '
        Me.lblctlBlockExpectancy.Location = New System.Drawing.Point(9, 474)
        Me.lblctlBlockExpectancy.Name = "lblctlBlockExpectancy"
        Me.lblctlBlockExpectancy.Size = New System.Drawing.Size(REGWIDTH, 25)
        Me.lblctlBlockExpectancy.TabIndex = 19
        Me.lblctlBlockExpectancy.Text = "ctlBlockExpectancy"
        Me.lblctlBlockExpectancy.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblctlBlockExpectancy.Visible = False
        '
        'lblctlBlockTradeScope
        '
        Me.lblctlBlockTradeScope.Location = New System.Drawing.Point(9, 464)
        Me.lblctlBlockTradeScope.Name = "lblctlBlockTradeScope"
        Me.lblctlBlockTradeScope.Size = New System.Drawing.Size(REGWIDTH, 25)
        Me.lblctlBlockTradeScope.TabIndex = 19
        Me.lblctlBlockTradeScope.Text = "ctlBlockTradeScope"
        Me.lblctlBlockTradeScope.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblctlBlockTradeScope.Visible = False
        '
        'lblctlBlockRTTrading
        '
        Me.lblctlBlockRTTrading.Location = New System.Drawing.Point(9, 464)
        Me.lblctlBlockRTTrading.Name = "lblctlBlockRTTrading"
        Me.lblctlBlockRTTrading.Size = New System.Drawing.Size(REGWIDTH, 25)
        Me.lblctlBlockRTTrading.TabIndex = 18
        Me.lblctlBlockRTTrading.Text = "ctlBlockRTTrading"
        Me.lblctlBlockRTTrading.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblctlBlockRTTrading.Visible = False
        '
        'chkDynamicOptimization
        '
        Me.chkDynamicOptimization.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkDynamicOptimization.AutoSize = True
        Me.chkDynamicOptimization.Location = New System.Drawing.Point(717, 310)
        Me.chkDynamicOptimization.Name = "chkDynamicOptimization"
        Me.chkDynamicOptimization.Size = New System.Drawing.Size(132, 17)
        Me.chkDynamicOptimization.TabIndex = 5
        Me.chkDynamicOptimization.Text = "Dynamic Optimizations"
        Me.chkDynamicOptimization.UseVisualStyleBackColor = True
        Me.chkDynamicOptimization.Visible = False
        '
        'fraChartTemplate
        '
        Me.fraChartTemplate.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraChartTemplate.Controls.Add(Me.cmbChartTemplate)
        Me.fraChartTemplate.Location = New System.Drawing.Point(718, 369)
        Me.fraChartTemplate.Name = "fraChartTemplate"
        Me.fraChartTemplate.Size = New System.Drawing.Size(136, 41)
        Me.fraChartTemplate.TabIndex = 6
        Me.fraChartTemplate.TabStop = False
        Me.fraChartTemplate.Text = "Chart Template"
        '
        'cmbChartTemplate
        '
        Me.cmbChartTemplate.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbChartTemplate.FormattingEnabled = True
        Me.cmbChartTemplate.Location = New System.Drawing.Point(6, 16)
        Me.cmbChartTemplate.Name = "cmbChartTemplate"
        Me.cmbChartTemplate.Size = New System.Drawing.Size(123, 21)
        Me.cmbChartTemplate.TabIndex = 0
        '
        'fraNotes
        '
        Me.fraNotes.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraNotes.Controls.Add(Me.txtNotes)
        Me.fraNotes.Location = New System.Drawing.Point(3, 413)
        Me.fraNotes.Name = "fraNotes"
        Me.fraNotes.Size = New System.Drawing.Size(709, 108)
        Me.fraNotes.TabIndex = 7
        Me.fraNotes.TabStop = False
        Me.fraNotes.Text = "Notes"
        Me.fraNotes.Visible = False
        '
        'txtNotes
        '
        Me.txtNotes.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtNotes.Location = New System.Drawing.Point(6, 16)
        Me.txtNotes.Multiline = True
        Me.txtNotes.Name = "txtNotes"
        Me.txtNotes.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtNotes.Size = New System.Drawing.Size(697, 86)
        Me.txtNotes.TabIndex = 1
        '
        'lblctlBlockFulgentAI
        '
        Me.lblctlBlockFulgentAI.Location = New System.Drawing.Point(11, 488)
        Me.lblctlBlockFulgentAI.Name = "lblctlBlockFulgentAI"
        Me.lblctlBlockFulgentAI.Size = New System.Drawing.Size(REGWIDTH, 25)
        Me.lblctlBlockFulgentAI.TabIndex = 20
        Me.lblctlBlockFulgentAI.Text = "ctlBlockFulgentAI"
        Me.lblctlBlockFulgentAI.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblctlBlockFulgentAI.Visible = False
        '
        'ctlStrategyFlowChart
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.fraNotes)
        Me.Controls.Add(Me.fraChartTemplate)
        Me.Controls.Add(Me.chkDynamicOptimization)
        Me.Controls.Add(Me.pnlBlocks)
        Me.Controls.Add(Me.fraTimeFrames)
        Me.Controls.Add(Me.fraSetup)
        Me.Controls.Add(Me.lblAdvisorVoting)
        Me.Controls.Add(Me.pnlFlowChart)
        Me.Name = "ctlStrategyFlowChart"
        Me.Size = New System.Drawing.Size(857, 528)
        Me.fraSetup.ResumeLayout(False)
        Me.fraTimeFrames.ResumeLayout(False)
        CType(Me.tdbTimeframes, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlBlocks.ResumeLayout(False)
        Me.fraChartTemplate.ResumeLayout(False)
        Me.fraNotes.ResumeLayout(False)
        Me.fraNotes.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents pnlFlowChart As System.Windows.Forms.Panel
    Friend WithEvents lblctlBlockNSP41 As System.Windows.Forms.Label
    Friend WithEvents lblctlBlockNSP35 As System.Windows.Forms.Label
    Friend WithEvents lblctlBlockFulcrum As System.Windows.Forms.Label
    Friend WithEvents lblctlBlockConsensus As System.Windows.Forms.Label

End Class
