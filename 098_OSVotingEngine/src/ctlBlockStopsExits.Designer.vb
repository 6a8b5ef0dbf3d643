<System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1726")> _
Partial Class ctlBlockStopsExits
    Inherits EldeLin.ctlBase

#Region " Windows Form Designer generated code "

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If

            Call Terminate()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents tdbStops As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Friend WithEvents fraStopsOptimization As System.Windows.Forms.GroupBox
    Friend WithEvents cmbOptimizeExitsBy As System.Windows.Forms.ComboBox
    Friend WithEvents lblOptimizeStopsBy As System.Windows.Forms.Label
    Friend WithEvents fraStopDescription As System.Windows.Forms.GroupBox
    Friend WithEvents picStop As System.Windows.Forms.PictureBox
    Friend WithEvents lblStopDescription As System.Windows.Forms.Label
    Friend WithEvents fraExitExecution As System.Windows.Forms.GroupBox
    Friend WithEvents optExitStopMarket As System.Windows.Forms.RadioButton
    Friend WithEvents optExitMarketOnOpen As System.Windows.Forms.RadioButton
    Friend WithEvents optExitMarketOnClose As System.Windows.Forms.RadioButton
    Friend WithEvents fraParameters As System.Windows.Forms.GroupBox
    Friend WithEvents optClose As System.Windows.Forms.RadioButton
    Friend WithEvents optHighLow As System.Windows.Forms.RadioButton
    Friend WithEvents cmbUnits As System.Windows.Forms.ComboBox
    Friend WithEvents lblUnits As System.Windows.Forms.Label
    Friend WithEvents cmdDefaultExitParam As System.Windows.Forms.Button
    Friend WithEvents tdbParameters As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Friend WithEvents optExitMarketOnCloseThruStop As System.Windows.Forms.RadioButton
    Friend WithEvents fraCalcOptions As System.Windows.Forms.GroupBox
    Friend WithEvents fraEntryCalcOptions As System.Windows.Forms.GroupBox
    Friend WithEvents optEntryClose As System.Windows.Forms.RadioButton
    Friend WithEvents optEntryHighLow As System.Windows.Forms.RadioButton
    Friend WithEvents optEntryEntry As System.Windows.Forms.RadioButton
    Friend WithEvents optEntryOpen As System.Windows.Forms.RadioButton
    Friend WithEvents lblPriorBar As System.Windows.Forms.Label
    Friend WithEvents optExitMarketReversal As System.Windows.Forms.RadioButton
    Friend WithEvents lblCurrentBar As System.Windows.Forms.Label
#End Region
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ctlBlockStopsExits))
        Me.tdbStops = New C1.Win.C1TrueDBGrid.C1TrueDBGrid
        Me.fraStopsOptimization = New System.Windows.Forms.GroupBox
        Me.cmbOptimizeExitsBy = New System.Windows.Forms.ComboBox
        Me.lblOptimizeStopsBy = New System.Windows.Forms.Label
        Me.fraStopDescription = New System.Windows.Forms.GroupBox
        Me.picStop = New System.Windows.Forms.PictureBox
        Me.lblStopDescription = New System.Windows.Forms.Label
        Me.fraExitExecution = New System.Windows.Forms.GroupBox
        Me.optExitMarketReversal = New System.Windows.Forms.RadioButton
        Me.optExitMarketOnCloseThruStop = New System.Windows.Forms.RadioButton
        Me.optExitStopMarket = New System.Windows.Forms.RadioButton
        Me.optExitMarketOnOpen = New System.Windows.Forms.RadioButton
        Me.optExitMarketOnClose = New System.Windows.Forms.RadioButton
        Me.fraParameters = New System.Windows.Forms.GroupBox
        Me.fraEntryCalcOptions = New System.Windows.Forms.GroupBox
        Me.lblCurrentBar = New System.Windows.Forms.Label
        Me.lblPriorBar = New System.Windows.Forms.Label
        Me.optEntryHighLow = New System.Windows.Forms.RadioButton
        Me.optEntryClose = New System.Windows.Forms.RadioButton
        Me.optEntryEntry = New System.Windows.Forms.RadioButton
        Me.optEntryOpen = New System.Windows.Forms.RadioButton
        Me.fraCalcOptions = New System.Windows.Forms.GroupBox
        Me.optClose = New System.Windows.Forms.RadioButton
        Me.optHighLow = New System.Windows.Forms.RadioButton
        Me.cmbUnits = New System.Windows.Forms.ComboBox
        Me.lblUnits = New System.Windows.Forms.Label
        Me.cmdDefaultExitParam = New System.Windows.Forms.Button
        Me.tdbParameters = New C1.Win.C1TrueDBGrid.C1TrueDBGrid
        CType(Me.tdbStops, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraStopsOptimization.SuspendLayout()
        Me.fraStopDescription.SuspendLayout()
        CType(Me.picStop, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraExitExecution.SuspendLayout()
        Me.fraParameters.SuspendLayout()
        Me.fraEntryCalcOptions.SuspendLayout()
        Me.fraCalcOptions.SuspendLayout()
        CType(Me.tdbParameters, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tdbStops
        '
        Me.tdbStops.AllowColMove = False
        Me.tdbStops.AllowColSelect = False
        Me.tdbStops.AllowRowSelect = False
        Me.tdbStops.AllowRowSizing = C1.Win.C1TrueDBGrid.RowSizingEnum.None
        Me.tdbStops.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.tdbStops.Border.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.tdbStops.DirectionAfterEnter = C1.Win.C1TrueDBGrid.DirectionAfterEnterEnum.MoveDown
        Me.tdbStops.ExtendRightColumn = True
        Me.tdbStops.FlatStyle = C1.Win.C1TrueDBGrid.FlatModeEnum.Standard
        Me.tdbStops.GroupByCaption = "Drag a column header here to group by that column"
        Me.tdbStops.Images.Add(CType(resources.GetObject("tdbStops.Images"), System.Drawing.Image))
        Me.tdbStops.Location = New System.Drawing.Point(0, 196)
        Me.tdbStops.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.HighlightRow
        Me.tdbStops.MultiSelect = C1.Win.C1TrueDBGrid.MultiSelectEnum.None
        Me.tdbStops.Name = "tdbStops"
        Me.tdbStops.PreviewInfo.Location = New System.Drawing.Point(0, 0)
        Me.tdbStops.PreviewInfo.Size = New System.Drawing.Size(0, 0)
        Me.tdbStops.PreviewInfo.ZoomFactor = 75
        Me.tdbStops.PrintInfo.PageSettings = CType(resources.GetObject("tdbStops.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
        Me.tdbStops.Size = New System.Drawing.Size(328, 248)
        Me.tdbStops.TabIndex = 13
        Me.tdbStops.Text = "C1TrueDBGrid1"
        Me.tdbStops.WrapCellPointer = True
        Me.tdbStops.PropBag = resources.GetString("tdbStops.PropBag")
        '
        'fraStopsOptimization
        '
        Me.fraStopsOptimization.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraStopsOptimization.Controls.Add(Me.cmbOptimizeExitsBy)
        Me.fraStopsOptimization.Controls.Add(Me.lblOptimizeStopsBy)
        Me.fraStopsOptimization.Location = New System.Drawing.Point(336, 348)
        Me.fraStopsOptimization.Name = "fraStopsOptimization"
        Me.fraStopsOptimization.Size = New System.Drawing.Size(336, 48)
        Me.fraStopsOptimization.TabIndex = 12
        Me.fraStopsOptimization.TabStop = False
        Me.fraStopsOptimization.Text = "Optimization"
        '
        'cmbOptimizeExitsBy
        '
        Me.cmbOptimizeExitsBy.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbOptimizeExitsBy.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbOptimizeExitsBy.Location = New System.Drawing.Point(172, 20)
        Me.cmbOptimizeExitsBy.Name = "cmbOptimizeExitsBy"
        Me.cmbOptimizeExitsBy.Size = New System.Drawing.Size(156, 21)
        Me.cmbOptimizeExitsBy.TabIndex = 12
        '
        'lblOptimizeStopsBy
        '
        Me.lblOptimizeStopsBy.Location = New System.Drawing.Point(8, 24)
        Me.lblOptimizeStopsBy.Name = "lblOptimizeStopsBy"
        Me.lblOptimizeStopsBy.Size = New System.Drawing.Size(160, 16)
        Me.lblOptimizeStopsBy.TabIndex = 0
        Me.lblOptimizeStopsBy.Text = "Optimize Stops Using:"
        '
        'fraStopDescription
        '
        Me.fraStopDescription.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraStopDescription.Controls.Add(Me.picStop)
        Me.fraStopDescription.Controls.Add(Me.lblStopDescription)
        Me.fraStopDescription.Location = New System.Drawing.Point(336, 256)
        Me.fraStopDescription.Name = "fraStopDescription"
        Me.fraStopDescription.Size = New System.Drawing.Size(336, 88)
        Me.fraStopDescription.TabIndex = 11
        Me.fraStopDescription.TabStop = False
        Me.fraStopDescription.Text = "Stop Description"
        '
        'picStop
        '
        Me.picStop.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.picStop.BackColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.picStop.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.picStop.Location = New System.Drawing.Point(260, 12)
        Me.picStop.Name = "picStop"
        Me.picStop.Size = New System.Drawing.Size(68, 68)
        Me.picStop.TabIndex = 17
        Me.picStop.TabStop = False
        '
        'lblStopDescription
        '
        Me.lblStopDescription.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblStopDescription.Location = New System.Drawing.Point(8, 16)
        Me.lblStopDescription.Name = "lblStopDescription"
        Me.lblStopDescription.Size = New System.Drawing.Size(248, 64)
        Me.lblStopDescription.TabIndex = 4
        Me.lblStopDescription.Text = "Stop Description"
        '
        'fraExitExecution
        '
        Me.fraExitExecution.Controls.Add(Me.optExitMarketReversal)
        Me.fraExitExecution.Controls.Add(Me.optExitMarketOnCloseThruStop)
        Me.fraExitExecution.Controls.Add(Me.optExitStopMarket)
        Me.fraExitExecution.Controls.Add(Me.optExitMarketOnOpen)
        Me.fraExitExecution.Controls.Add(Me.optExitMarketOnClose)
        Me.fraExitExecution.Location = New System.Drawing.Point(0, 0)
        Me.fraExitExecution.Name = "fraExitExecution"
        Me.fraExitExecution.Size = New System.Drawing.Size(328, 188)
        Me.fraExitExecution.TabIndex = 9
        Me.fraExitExecution.TabStop = False
        Me.fraExitExecution.Text = "Execution"
        '
        'optExitMarketReversal
        '
        Me.optExitMarketReversal.Location = New System.Drawing.Point(8, 16)
        Me.optExitMarketReversal.Name = "optExitMarketReversal"
        Me.optExitMarketReversal.Size = New System.Drawing.Size(256, 16)
        Me.optExitMarketReversal.TabIndex = 4
        Me.optExitMarketReversal.Text = "Market Reversal"
        '
        'optExitMarketOnCloseThruStop
        '
        Me.optExitMarketOnCloseThruStop.Location = New System.Drawing.Point(8, 111)
        Me.optExitMarketOnCloseThruStop.Name = "optExitMarketOnCloseThruStop"
        Me.optExitMarketOnCloseThruStop.Size = New System.Drawing.Size(256, 16)
        Me.optExitMarketOnCloseThruStop.TabIndex = 3
        Me.optExitMarketOnCloseThruStop.Text = "&Market on Close (current bar) Through Stop"
        '
        'optExitStopMarket
        '
        Me.optExitStopMarket.Location = New System.Drawing.Point(8, 87)
        Me.optExitStopMarket.Name = "optExitStopMarket"
        Me.optExitStopMarket.Size = New System.Drawing.Size(256, 16)
        Me.optExitStopMarket.TabIndex = 2
        Me.optExitStopMarket.Text = "&Stop Market"
        '
        'optExitMarketOnOpen
        '
        Me.optExitMarketOnOpen.Location = New System.Drawing.Point(8, 63)
        Me.optExitMarketOnOpen.Name = "optExitMarketOnOpen"
        Me.optExitMarketOnOpen.Size = New System.Drawing.Size(256, 16)
        Me.optExitMarketOnOpen.TabIndex = 1
        Me.optExitMarketOnOpen.Text = "&Market on Open (next bar)"
        '
        'optExitMarketOnClose
        '
        Me.optExitMarketOnClose.Location = New System.Drawing.Point(8, 39)
        Me.optExitMarketOnClose.Name = "optExitMarketOnClose"
        Me.optExitMarketOnClose.Size = New System.Drawing.Size(256, 16)
        Me.optExitMarketOnClose.TabIndex = 0
        Me.optExitMarketOnClose.Text = "M&arket on Close (current bar)"
        '
        'fraParameters
        '
        Me.fraParameters.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraParameters.Controls.Add(Me.fraEntryCalcOptions)
        Me.fraParameters.Controls.Add(Me.fraCalcOptions)
        Me.fraParameters.Controls.Add(Me.cmbUnits)
        Me.fraParameters.Controls.Add(Me.lblUnits)
        Me.fraParameters.Controls.Add(Me.cmdDefaultExitParam)
        Me.fraParameters.Controls.Add(Me.tdbParameters)
        Me.fraParameters.Location = New System.Drawing.Point(336, 0)
        Me.fraParameters.Name = "fraParameters"
        Me.fraParameters.Size = New System.Drawing.Size(336, 250)
        Me.fraParameters.TabIndex = 10
        Me.fraParameters.TabStop = False
        Me.fraParameters.Text = "Parameters"
        '
        'fraEntryCalcOptions
        '
        Me.fraEntryCalcOptions.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraEntryCalcOptions.Controls.Add(Me.lblCurrentBar)
        Me.fraEntryCalcOptions.Controls.Add(Me.lblPriorBar)
        Me.fraEntryCalcOptions.Controls.Add(Me.optEntryHighLow)
        Me.fraEntryCalcOptions.Controls.Add(Me.optEntryClose)
        Me.fraEntryCalcOptions.Controls.Add(Me.optEntryEntry)
        Me.fraEntryCalcOptions.Controls.Add(Me.optEntryOpen)
        Me.fraEntryCalcOptions.Location = New System.Drawing.Point(8, 116)
        Me.fraEntryCalcOptions.Name = "fraEntryCalcOptions"
        Me.fraEntryCalcOptions.Size = New System.Drawing.Size(320, 60)
        Me.fraEntryCalcOptions.TabIndex = 7
        Me.fraEntryCalcOptions.TabStop = False
        Me.fraEntryCalcOptions.Text = "Adjust entry stop level based on:"
        '
        'lblCurrentBar
        '
        Me.lblCurrentBar.Location = New System.Drawing.Point(8, 40)
        Me.lblCurrentBar.Name = "lblCurrentBar"
        Me.lblCurrentBar.Size = New System.Drawing.Size(68, 16)
        Me.lblCurrentBar.TabIndex = 9
        Me.lblCurrentBar.Text = "Current Bar:"
        '
        'lblPriorBar
        '
        Me.lblPriorBar.Location = New System.Drawing.Point(8, 20)
        Me.lblPriorBar.Name = "lblPriorBar"
        Me.lblPriorBar.Size = New System.Drawing.Size(68, 16)
        Me.lblPriorBar.TabIndex = 8
        Me.lblPriorBar.Text = "Prior Bar:"
        '
        'optEntryHighLow
        '
        Me.optEntryHighLow.Location = New System.Drawing.Point(80, 20)
        Me.optEntryHighLow.Name = "optEntryHighLow"
        Me.optEntryHighLow.Size = New System.Drawing.Size(100, 16)
        Me.optEntryHighLow.TabIndex = 4
        Me.optEntryHighLow.Text = "High/Low Price"
        '
        'optEntryClose
        '
        Me.optEntryClose.Location = New System.Drawing.Point(184, 20)
        Me.optEntryClose.Name = "optEntryClose"
        Me.optEntryClose.Size = New System.Drawing.Size(132, 16)
        Me.optEntryClose.TabIndex = 5
        Me.optEntryClose.Text = "Close Price"
        '
        'optEntryEntry
        '
        Me.optEntryEntry.Checked = True
        Me.optEntryEntry.Location = New System.Drawing.Point(80, 40)
        Me.optEntryEntry.Name = "optEntryEntry"
        Me.optEntryEntry.Size = New System.Drawing.Size(100, 16)
        Me.optEntryEntry.TabIndex = 6
        Me.optEntryEntry.TabStop = True
        Me.optEntryEntry.Text = "Entry Price"
        '
        'optEntryOpen
        '
        Me.optEntryOpen.Location = New System.Drawing.Point(184, 40)
        Me.optEntryOpen.Name = "optEntryOpen"
        Me.optEntryOpen.Size = New System.Drawing.Size(132, 16)
        Me.optEntryOpen.TabIndex = 7
        Me.optEntryOpen.Text = "Open Price"
        '
        'fraCalcOptions
        '
        Me.fraCalcOptions.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraCalcOptions.Controls.Add(Me.optClose)
        Me.fraCalcOptions.Controls.Add(Me.optHighLow)
        Me.fraCalcOptions.Location = New System.Drawing.Point(8, 180)
        Me.fraCalcOptions.Name = "fraCalcOptions"
        Me.fraCalcOptions.Size = New System.Drawing.Size(320, 36)
        Me.fraCalcOptions.TabIndex = 6
        Me.fraCalcOptions.TabStop = False
        Me.fraCalcOptions.Text = "Adjust stop after entry  based on:"
        '
        'optClose
        '
        Me.optClose.Checked = True
        Me.optClose.Location = New System.Drawing.Point(124, 16)
        Me.optClose.Name = "optClose"
        Me.optClose.Size = New System.Drawing.Size(88, 16)
        Me.optClose.TabIndex = 9
        Me.optClose.TabStop = True
        Me.optClose.Text = "Close Prices"
        '
        'optHighLow
        '
        Me.optHighLow.Location = New System.Drawing.Point(8, 16)
        Me.optHighLow.Name = "optHighLow"
        Me.optHighLow.Size = New System.Drawing.Size(108, 16)
        Me.optHighLow.TabIndex = 8
        Me.optHighLow.Text = "High/Low Prices"
        '
        'cmbUnits
        '
        Me.cmbUnits.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmbUnits.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbUnits.Location = New System.Drawing.Point(60, 222)
        Me.cmbUnits.Name = "cmbUnits"
        Me.cmbUnits.Size = New System.Drawing.Size(104, 21)
        Me.cmbUnits.TabIndex = 10
        '
        'lblUnits
        '
        Me.lblUnits.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblUnits.Location = New System.Drawing.Point(8, 224)
        Me.lblUnits.Name = "lblUnits"
        Me.lblUnits.Size = New System.Drawing.Size(48, 16)
        Me.lblUnits.TabIndex = 3
        Me.lblUnits.Text = "Units:"
        '
        'cmdDefaultExitParam
        '
        Me.cmdDefaultExitParam.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdDefaultExitParam.Location = New System.Drawing.Point(264, 219)
        Me.cmdDefaultExitParam.Name = "cmdDefaultExitParam"
        Me.cmdDefaultExitParam.Size = New System.Drawing.Size(64, 24)
        Me.cmdDefaultExitParam.TabIndex = 11
        Me.cmdDefaultExitParam.Text = "&Defaults"
        '
        'tdbParameters
        '
        Me.tdbParameters.AllowRowSelect = False
        Me.tdbParameters.AllowRowSizing = C1.Win.C1TrueDBGrid.RowSizingEnum.None
        Me.tdbParameters.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tdbParameters.Border.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.tdbParameters.ExtendRightColumn = True
        Me.tdbParameters.FlatStyle = C1.Win.C1TrueDBGrid.FlatModeEnum.Standard
        Me.tdbParameters.GroupByCaption = "Drag a column header here to group by that column"
        Me.tdbParameters.Images.Add(CType(resources.GetObject("tdbParameters.Images"), System.Drawing.Image))
        Me.tdbParameters.Location = New System.Drawing.Point(8, 16)
        Me.tdbParameters.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.HighlightRow
        Me.tdbParameters.MultiSelect = C1.Win.C1TrueDBGrid.MultiSelectEnum.None
        Me.tdbParameters.Name = "tdbParameters"
        Me.tdbParameters.PreviewInfo.Location = New System.Drawing.Point(0, 0)
        Me.tdbParameters.PreviewInfo.Size = New System.Drawing.Size(0, 0)
        Me.tdbParameters.PreviewInfo.ZoomFactor = 75
        Me.tdbParameters.PrintInfo.PageSettings = CType(resources.GetObject("tdbParameters.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
        Me.tdbParameters.Size = New System.Drawing.Size(320, 96)
        Me.tdbParameters.TabIndex = 0
        Me.tdbParameters.PropBag = resources.GetString("tdbParameters.PropBag")
        '
        'ctlBlockStopsExits
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.Controls.Add(Me.tdbStops)
        Me.Controls.Add(Me.fraStopsOptimization)
        Me.Controls.Add(Me.fraStopDescription)
        Me.Controls.Add(Me.fraExitExecution)
        Me.Controls.Add(Me.fraParameters)
        Me.Name = "ctlBlockStopsExits"
        Me.Size = New System.Drawing.Size(672, 448)
        CType(Me.tdbStops, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraStopsOptimization.ResumeLayout(False)
        Me.fraStopDescription.ResumeLayout(False)
        CType(Me.picStop, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraExitExecution.ResumeLayout(False)
        Me.fraParameters.ResumeLayout(False)
        Me.fraEntryCalcOptions.ResumeLayout(False)
        Me.fraCalcOptions.ResumeLayout(False)
        CType(Me.tdbParameters, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
