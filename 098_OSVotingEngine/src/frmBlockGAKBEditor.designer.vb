<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmBlockGAKBEditor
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmBlockGAKBEditor))
        Me.cmdClose = New System.Windows.Forms.Button
        Me.fraGenes = New System.Windows.Forms.GroupBox
        Me.lblctlPlotStats1 = New System.Windows.Forms.Label
        Me.tdbStatistics = New C1.Win.C1TrueDBGrid.C1TrueDBGrid
        Me.mnuAdd = New System.Windows.Forms.ContextMenu
        Me.mnuSystem = New System.Windows.Forms.MenuItem
        Me.mnuMeasurement = New System.Windows.Forms.MenuItem
        Me.mnuBoolean = New System.Windows.Forms.MenuItem
        Me.lblShowGenes = New System.Windows.Forms.Label
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.fraSettings = New System.Windows.Forms.GroupBox
        Me.optShorts = New System.Windows.Forms.RadioButton
        Me.optLongs = New System.Windows.Forms.RadioButton
        Me.lblShowPlot = New System.Windows.Forms.Label
        Me.cmbPlot = New System.Windows.Forms.ComboBox
        Me.cmdUpdate = New System.Windows.Forms.Button
        Me.lblctlGAAccuracy = New System.Windows.Forms.Label
        Me.fraGenePrune = New System.Windows.Forms.GroupBox
        Me.chkUsage = New System.Windows.Forms.CheckBox
        Me.chkFitness = New System.Windows.Forms.CheckBox
        Me.lblUsage = New System.Windows.Forms.Label
        Me.lblFitness = New System.Windows.Forms.Label
        Me.txtUsage = New System.Windows.Forms.TextBox
        Me.txtFitness = New System.Windows.Forms.TextBox
        Me.optAllBelow = New System.Windows.Forms.RadioButton
        Me.optSelectedGene = New System.Windows.Forms.RadioButton
        Me.lblShowResults = New System.Windows.Forms.Label
        Me.lblctlAIEditor = New System.Windows.Forms.Label
        Me.fraGenes.SuspendLayout()
        CType(Me.tdbStatistics, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraSettings.SuspendLayout()
        Me.fraGenePrune.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdClose
        '
        Me.cmdClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdClose.Location = New System.Drawing.Point(760, 576)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(64, 24)
        Me.cmdClose.TabIndex = 0
        Me.cmdClose.Text = "&Close"
        '
        'fraGenes
        '
        Me.fraGenes.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraGenes.Controls.Add(Me.lblctlPlotStats1)
        Me.fraGenes.Controls.Add(Me.tdbStatistics)
        Me.fraGenes.Location = New System.Drawing.Point(348, 108)
        Me.fraGenes.Name = "fraGenes"
        Me.fraGenes.Size = New System.Drawing.Size(480, 464)
        Me.fraGenes.TabIndex = 1
        Me.fraGenes.TabStop = False
        Me.fraGenes.Text = "Knowledge Base Statistics"
        '
        'lblctlPlotStats1
        '
        Me.lblctlPlotStats1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblctlPlotStats1.Location = New System.Drawing.Point(8, 220)
        Me.lblctlPlotStats1.Name = "lblctlPlotStats1"
        Me.lblctlPlotStats1.Size = New System.Drawing.Size(464, 236)
        Me.lblctlPlotStats1.TabIndex = 60
        Me.lblctlPlotStats1.Text = "ctlPlotStats"
        Me.lblctlPlotStats1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblctlPlotStats1.Visible = False
        '
        'tdbStatistics
        '
        Me.tdbStatistics.AllowColMove = False
        Me.tdbStatistics.AllowColSelect = False
        Me.tdbStatistics.AllowRowSelect = False
        Me.tdbStatistics.AllowRowSizing = C1.Win.C1TrueDBGrid.RowSizingEnum.None
        Me.tdbStatistics.AllowSort = False
        Me.tdbStatistics.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tdbStatistics.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.tdbStatistics.DirectionAfterEnter = CType(2, C1.Win.C1TrueDBGrid.DirectionAfterEnterEnum)
        Me.tdbStatistics.ExtendRightColumn = True
        Me.tdbStatistics.FlatStyle = C1.Win.C1TrueDBGrid.FlatModeEnum.Standard
        Me.tdbStatistics.GroupByCaption = "Drag a column header here to group by that column"
        Me.tdbStatistics.Images.Add(CType(resources.GetObject("tdbStatistics.Images"), System.Drawing.Image))
        Me.tdbStatistics.Location = New System.Drawing.Point(4, 16)
        Me.tdbStatistics.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.HighlightRow
        Me.tdbStatistics.MultiSelect = C1.Win.C1TrueDBGrid.MultiSelectEnum.Simple
        Me.tdbStatistics.Name = "tdbStatistics"
        Me.tdbStatistics.PreviewInfo.Location = New System.Drawing.Point(0, 0)
        Me.tdbStatistics.PreviewInfo.Size = New System.Drawing.Size(0, 0)
        Me.tdbStatistics.PreviewInfo.ZoomFactor = 75.0R
        Me.tdbStatistics.PrintInfo.PageSettings = CType(resources.GetObject("tdbStatistics.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
        Me.tdbStatistics.RecordSelectors = False
        Me.tdbStatistics.Size = New System.Drawing.Size(472, 200)
        Me.tdbStatistics.TabIndex = 61
        Me.tdbStatistics.Text = "c"
        Me.tdbStatistics.WrapCellPointer = True
        Me.tdbStatistics.PropBag = resources.GetString("tdbStatistics.PropBag")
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
        'lblShowGenes
        '
        Me.lblShowGenes.BackColor = System.Drawing.SystemColors.Control
        Me.lblShowGenes.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblShowGenes.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblShowGenes.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblShowGenes.Location = New System.Drawing.Point(8, 20)
        Me.lblShowGenes.Name = "lblShowGenes"
        Me.lblShowGenes.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblShowGenes.Size = New System.Drawing.Size(72, 16)
        Me.lblShowGenes.TabIndex = 24
        Me.lblShowGenes.Text = "Show KB for:"
        '
        'fraSettings
        '
        Me.fraSettings.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraSettings.Controls.Add(Me.optShorts)
        Me.fraSettings.Controls.Add(Me.optLongs)
        Me.fraSettings.Controls.Add(Me.lblShowPlot)
        Me.fraSettings.Controls.Add(Me.cmbPlot)
        Me.fraSettings.Controls.Add(Me.lblShowGenes)
        Me.fraSettings.Location = New System.Drawing.Point(348, 4)
        Me.fraSettings.Name = "fraSettings"
        Me.fraSettings.Size = New System.Drawing.Size(480, 44)
        Me.fraSettings.TabIndex = 26
        Me.fraSettings.TabStop = False
        Me.fraSettings.Text = "Editor Settings"
        '
        'optShorts
        '
        Me.optShorts.AccessibleName = ""
        Me.optShorts.Location = New System.Drawing.Point(148, 20)
        Me.optShorts.Name = "optShorts"
        Me.optShorts.Size = New System.Drawing.Size(64, 16)
        Me.optShorts.TabIndex = 28
        Me.optShorts.Text = "Shorts"
        '
        'optLongs
        '
        Me.optLongs.AccessibleName = ""
        Me.optLongs.Location = New System.Drawing.Point(84, 20)
        Me.optLongs.Name = "optLongs"
        Me.optLongs.Size = New System.Drawing.Size(64, 16)
        Me.optLongs.TabIndex = 27
        Me.optLongs.Text = "Longs"
        '
        'lblShowPlot
        '
        Me.lblShowPlot.BackColor = System.Drawing.SystemColors.Control
        Me.lblShowPlot.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblShowPlot.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblShowPlot.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblShowPlot.Location = New System.Drawing.Point(244, 20)
        Me.lblShowPlot.Name = "lblShowPlot"
        Me.lblShowPlot.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblShowPlot.Size = New System.Drawing.Size(76, 16)
        Me.lblShowPlot.TabIndex = 26
        Me.lblShowPlot.Text = "Statistics Plot:"
        '
        'cmbPlot
        '
        Me.cmbPlot.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPlot.Location = New System.Drawing.Point(320, 16)
        Me.cmbPlot.Name = "cmbPlot"
        Me.cmbPlot.Size = New System.Drawing.Size(152, 21)
        Me.cmbPlot.TabIndex = 25
        '
        'cmdUpdate
        '
        Me.cmdUpdate.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdUpdate.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdUpdate.Location = New System.Drawing.Point(352, 576)
        Me.cmdUpdate.Name = "cmdUpdate"
        Me.cmdUpdate.Size = New System.Drawing.Size(64, 24)
        Me.cmdUpdate.TabIndex = 28
        Me.cmdUpdate.Text = "&Update"
        '
        'lblctlGAAccuracy
        '
        Me.lblctlGAAccuracy.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblctlGAAccuracy.Location = New System.Drawing.Point(4, 4)
        Me.lblctlGAAccuracy.Name = "lblctlGAAccuracy"
        Me.lblctlGAAccuracy.Size = New System.Drawing.Size(532, 233)
        Me.lblctlGAAccuracy.TabIndex = 60
        Me.lblctlGAAccuracy.Text = "lblctlGAAccuracy"
        Me.lblctlGAAccuracy.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblctlGAAccuracy.Visible = False
        '
        'fraGenePrune
        '
        Me.fraGenePrune.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraGenePrune.Controls.Add(Me.chkUsage)
        Me.fraGenePrune.Controls.Add(Me.chkFitness)
        Me.fraGenePrune.Controls.Add(Me.lblUsage)
        Me.fraGenePrune.Controls.Add(Me.lblFitness)
        Me.fraGenePrune.Controls.Add(Me.txtUsage)
        Me.fraGenePrune.Controls.Add(Me.txtFitness)
        Me.fraGenePrune.Controls.Add(Me.optAllBelow)
        Me.fraGenePrune.Controls.Add(Me.optSelectedGene)
        Me.fraGenePrune.Controls.Add(Me.lblShowResults)
        Me.fraGenePrune.Location = New System.Drawing.Point(348, 48)
        Me.fraGenePrune.Name = "fraGenePrune"
        Me.fraGenePrune.Size = New System.Drawing.Size(480, 60)
        Me.fraGenePrune.TabIndex = 61
        Me.fraGenePrune.TabStop = False
        Me.fraGenePrune.Text = "Gene Pruning"
        '
        'chkUsage
        '
        Me.chkUsage.Location = New System.Drawing.Point(324, 12)
        Me.chkUsage.Name = "chkUsage"
        Me.chkUsage.Size = New System.Drawing.Size(16, 20)
        Me.chkUsage.TabIndex = 37
        '
        'chkFitness
        '
        Me.chkFitness.Location = New System.Drawing.Point(324, 36)
        Me.chkFitness.Name = "chkFitness"
        Me.chkFitness.Size = New System.Drawing.Size(16, 20)
        Me.chkFitness.TabIndex = 36
        '
        'lblUsage
        '
        Me.lblUsage.BackColor = System.Drawing.SystemColors.Control
        Me.lblUsage.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblUsage.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUsage.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblUsage.Location = New System.Drawing.Point(416, 16)
        Me.lblUsage.Name = "lblUsage"
        Me.lblUsage.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblUsage.Size = New System.Drawing.Size(60, 16)
        Me.lblUsage.TabIndex = 35
        Me.lblUsage.Text = "% Usage"
        '
        'lblFitness
        '
        Me.lblFitness.BackColor = System.Drawing.SystemColors.Control
        Me.lblFitness.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblFitness.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFitness.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblFitness.Location = New System.Drawing.Point(416, 40)
        Me.lblFitness.Name = "lblFitness"
        Me.lblFitness.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblFitness.Size = New System.Drawing.Size(56, 16)
        Me.lblFitness.TabIndex = 34
        Me.lblFitness.Text = "% Fitness"
        '
        'txtUsage
        '
        Me.txtUsage.Location = New System.Drawing.Point(352, 12)
        Me.txtUsage.Name = "txtUsage"
        Me.txtUsage.Size = New System.Drawing.Size(56, 20)
        Me.txtUsage.TabIndex = 33
        '
        'txtFitness
        '
        Me.txtFitness.Location = New System.Drawing.Point(352, 36)
        Me.txtFitness.Name = "txtFitness"
        Me.txtFitness.Size = New System.Drawing.Size(56, 20)
        Me.txtFitness.TabIndex = 32
        '
        'optAllBelow
        '
        Me.optAllBelow.AccessibleName = ""
        Me.optAllBelow.Location = New System.Drawing.Point(200, 24)
        Me.optAllBelow.Name = "optAllBelow"
        Me.optAllBelow.Size = New System.Drawing.Size(108, 16)
        Me.optAllBelow.TabIndex = 31
        Me.optAllBelow.Text = "All Genes Below"
        '
        'optSelectedGene
        '
        Me.optSelectedGene.AccessibleName = ""
        Me.optSelectedGene.Location = New System.Drawing.Point(84, 24)
        Me.optSelectedGene.Name = "optSelectedGene"
        Me.optSelectedGene.Size = New System.Drawing.Size(104, 16)
        Me.optSelectedGene.TabIndex = 30
        Me.optSelectedGene.Text = "Selected Genes"
        '
        'lblShowResults
        '
        Me.lblShowResults.BackColor = System.Drawing.SystemColors.Control
        Me.lblShowResults.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblShowResults.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblShowResults.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblShowResults.Location = New System.Drawing.Point(8, 24)
        Me.lblShowResults.Name = "lblShowResults"
        Me.lblShowResults.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblShowResults.Size = New System.Drawing.Size(60, 16)
        Me.lblShowResults.TabIndex = 29
        Me.lblShowResults.Text = "Remove:"
        '
        'lblctlAIEditor
        '
        Me.lblctlAIEditor.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblctlAIEditor.Location = New System.Drawing.Point(4, 237)
        Me.lblctlAIEditor.Name = "lblctlAIEditor"
        Me.lblctlAIEditor.Size = New System.Drawing.Size(341, 377)
        Me.lblctlAIEditor.TabIndex = 63
        Me.lblctlAIEditor.Text = "lblctlAIEditor"
        Me.lblctlAIEditor.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblctlAIEditor.Visible = False
        '
        'frmBlockGAKBEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.ClientSize = New System.Drawing.Size(832, 601)
        Me.Controls.Add(Me.lblctlAIEditor)
        Me.Controls.Add(Me.fraGenePrune)
        Me.Controls.Add(Me.cmdUpdate)
        Me.Controls.Add(Me.fraSettings)
        Me.Controls.Add(Me.fraGenes)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.lblctlGAAccuracy)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(840, 520)
        Me.Name = "frmBlockGAKBEditor"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "GA Signals Knowledge Base Editor"
        Me.fraGenes.ResumeLayout(False)
        CType(Me.tdbStatistics, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraSettings.ResumeLayout(False)
        Me.fraGenePrune.ResumeLayout(False)
        Me.fraGenePrune.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents fraGenes As System.Windows.Forms.GroupBox
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents mnuAdd As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuSystem As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMeasurement As System.Windows.Forms.MenuItem
    Friend WithEvents mnuBoolean As System.Windows.Forms.MenuItem
    Public WithEvents lblShowGenes As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents lblctlPlotStats1 As System.Windows.Forms.Label
    Friend WithEvents fraSettings As System.Windows.Forms.GroupBox
    Friend WithEvents cmbPlot As System.Windows.Forms.ComboBox
    Public WithEvents lblShowPlot As System.Windows.Forms.Label
    Friend WithEvents tdbStatistics As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Friend WithEvents cmdUpdate As System.Windows.Forms.Button
    Friend WithEvents optShorts As System.Windows.Forms.RadioButton
    Friend WithEvents optLongs As System.Windows.Forms.RadioButton
    Friend WithEvents lblctlGAAccuracy As System.Windows.Forms.Label
    Friend WithEvents fraGenePrune As System.Windows.Forms.GroupBox
    Friend WithEvents optAllBelow As System.Windows.Forms.RadioButton
    Friend WithEvents optSelectedGene As System.Windows.Forms.RadioButton
    Public WithEvents lblFitness As System.Windows.Forms.Label
    Public WithEvents lblUsage As System.Windows.Forms.Label
    Friend WithEvents chkUsage As System.Windows.Forms.CheckBox
    Friend WithEvents chkFitness As System.Windows.Forms.CheckBox
    Friend WithEvents txtUsage As System.Windows.Forms.TextBox
    Friend WithEvents txtFitness As System.Windows.Forms.TextBox
    Public WithEvents lblShowResults As System.Windows.Forms.Label
    Friend WithEvents lblctlAIEditor As System.Windows.Forms.Label
End Class
