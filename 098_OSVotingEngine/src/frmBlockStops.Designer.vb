Partial Class frmBlockStops
    Inherits EldeLin.frmBase

#Region "Windows Form Designer generated code "
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmBlockStops))
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmdOK = New System.Windows.Forms.Button
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdDefaultEntryParam = New System.Windows.Forms.Button
        Me.cmdDefaultReEntryParam = New System.Windows.Forms.Button
        Me.tabOrders = New System.Windows.Forms.TabControl
        Me.tabEntries = New System.Windows.Forms.TabPage
        Me.fraEntryOptimization = New System.Windows.Forms.GroupBox
        Me.cmbOptimizeEntryBy = New System.Windows.Forms.ComboBox
        Me.lblOptimizeEntryBy = New System.Windows.Forms.Label
        Me.fraEnterTrades = New System.Windows.Forms.GroupBox
        Me.optEnterBoth = New System.Windows.Forms.RadioButton
        Me.optEnterShorts = New System.Windows.Forms.RadioButton
        Me.optEnterLongs = New System.Windows.Forms.RadioButton
        Me.fraEntryExecution = New System.Windows.Forms.GroupBox
        Me.optEntrySWLevel = New System.Windows.Forms.RadioButton
        Me.optEntryMarketLimit = New System.Windows.Forms.RadioButton
        Me.optEntryMarketRange = New System.Windows.Forms.RadioButton
        Me.optEntryMarketOnOpen = New System.Windows.Forms.RadioButton
        Me.optEntryMarketOnClose = New System.Windows.Forms.RadioButton
        Me.fraEntryParameters = New System.Windows.Forms.GroupBox
        Me.tdbEntryParameters = New C1.Win.C1TrueDBGrid.C1TrueDBGrid
        Me.tabExits = New System.Windows.Forms.TabPage
        Me.lblBlockStopExits = New System.Windows.Forms.Label
        Me.tabReEntry = New System.Windows.Forms.TabPage
        Me.fraReEntryOptimization = New System.Windows.Forms.GroupBox
        Me.cmbOptimizeReEntryBy = New System.Windows.Forms.ComboBox
        Me.lblOptimizeReEntryBy = New System.Windows.Forms.Label
        Me.fraReEntryExecution = New System.Windows.Forms.GroupBox
        Me.optReentryReverse = New System.Windows.Forms.RadioButton
        Me.optReentryReenter = New System.Windows.Forms.RadioButton
        Me.optReentryNone = New System.Windows.Forms.RadioButton
        Me.fraReEntryParameters = New System.Windows.Forms.GroupBox
        Me.tdbReEntryParameters = New C1.Win.C1TrueDBGrid.C1TrueDBGrid
        Me.tabOrders.SuspendLayout()
        Me.tabEntries.SuspendLayout()
        Me.fraEntryOptimization.SuspendLayout()
        Me.fraEnterTrades.SuspendLayout()
        Me.fraEntryExecution.SuspendLayout()
        Me.fraEntryParameters.SuspendLayout()
        CType(Me.tdbEntryParameters, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabExits.SuspendLayout()
        Me.tabReEntry.SuspendLayout()
        Me.fraReEntryOptimization.SuspendLayout()
        Me.fraReEntryExecution.SuspendLayout()
        Me.fraReEntryParameters.SuspendLayout()
        CType(Me.tdbReEntryParameters, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(556, 491)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(64, 24)
        Me.cmdCancel.TabIndex = 100
        Me.cmdCancel.Text = "&Cancel"
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right)
        Me.cmdOK.Location = New System.Drawing.Point(628, 491)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(64, 24)
        Me.cmdOK.TabIndex = 101
        Me.cmdOK.Text = "&OK"
        '
        'cmdDefaultEntryParam
        '
        Me.cmdDefaultEntryParam.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right)
        Me.cmdDefaultEntryParam.Location = New System.Drawing.Point(264, 112)
        Me.cmdDefaultEntryParam.Name = "cmdDefaultEntryParam"
        Me.cmdDefaultEntryParam.Size = New System.Drawing.Size(64, 24)
        Me.cmdDefaultEntryParam.TabIndex = 1
        Me.cmdDefaultEntryParam.Text = "&Defaults"
        Me.ToolTip1.SetToolTip(Me.cmdDefaultEntryParam, "Reset the parameters to the default values")
        '
        'cmdDefaultReEntryParam
        '
        Me.cmdDefaultReEntryParam.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right)
        Me.cmdDefaultReEntryParam.Location = New System.Drawing.Point(264, 112)
        Me.cmdDefaultReEntryParam.Name = "cmdDefaultReEntryParam"
        Me.cmdDefaultReEntryParam.Size = New System.Drawing.Size(64, 24)
        Me.cmdDefaultReEntryParam.TabIndex = 1
        Me.cmdDefaultReEntryParam.Text = "&Defaults"
        Me.ToolTip1.SetToolTip(Me.cmdDefaultReEntryParam, "Reset the parameters to the default values")
        '
        'tabOrders
        '
        Me.tabOrders.Anchor = (((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right)
        Me.tabOrders.Controls.Add(Me.tabEntries)
        Me.tabOrders.Controls.Add(Me.tabExits)
        Me.tabOrders.Controls.Add(Me.tabReEntry)
        Me.tabOrders.Location = New System.Drawing.Point(4, 4)
        Me.tabOrders.Name = "tabOrders"
        Me.tabOrders.SelectedIndex = 0
        Me.tabOrders.Size = New System.Drawing.Size(688, 477)
        Me.tabOrders.TabIndex = 12
        '
        'tabEntries
        '
        Me.tabEntries.Controls.Add(Me.fraEntryOptimization)
        Me.tabEntries.Controls.Add(Me.fraEnterTrades)
        Me.tabEntries.Controls.Add(Me.fraEntryExecution)
        Me.tabEntries.Controls.Add(Me.fraEntryParameters)
        Me.tabEntries.Location = New System.Drawing.Point(4, 22)
        Me.tabEntries.Name = "tabEntries"
        Me.tabEntries.Size = New System.Drawing.Size(680, 451)
        Me.tabEntries.TabIndex = 0
        Me.tabEntries.Text = "Entries"
        '
        'fraEntryOptimization
        '
        Me.fraEntryOptimization.Anchor = ((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right)
        Me.fraEntryOptimization.Controls.Add(Me.cmbOptimizeEntryBy)
        Me.fraEntryOptimization.Controls.Add(Me.lblOptimizeEntryBy)
        Me.fraEntryOptimization.Location = New System.Drawing.Point(340, 152)
        Me.fraEntryOptimization.Name = "fraEntryOptimization"
        Me.fraEntryOptimization.Size = New System.Drawing.Size(336, 52)
        Me.fraEntryOptimization.TabIndex = 4
        Me.fraEntryOptimization.TabStop = False
        Me.fraEntryOptimization.Text = "Optimization"
        '
        'cmbOptimizeEntryBy
        '
        Me.cmbOptimizeEntryBy.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right)
        Me.cmbOptimizeEntryBy.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbOptimizeEntryBy.Location = New System.Drawing.Point(172, 20)
        Me.cmbOptimizeEntryBy.Name = "cmbOptimizeEntryBy"
        Me.cmbOptimizeEntryBy.Size = New System.Drawing.Size(156, 21)
        Me.cmbOptimizeEntryBy.TabIndex = 1
        '
        'lblOptimizeEntryBy
        '
        Me.lblOptimizeEntryBy.Location = New System.Drawing.Point(8, 24)
        Me.lblOptimizeEntryBy.Name = "lblOptimizeEntryBy"
        Me.lblOptimizeEntryBy.Size = New System.Drawing.Size(160, 16)
        Me.lblOptimizeEntryBy.TabIndex = 0
        Me.lblOptimizeEntryBy.Text = "Optimize Entries Using:"
        '
        'fraEnterTrades
        '
        Me.fraEnterTrades.Controls.Add(Me.optEnterBoth)
        Me.fraEnterTrades.Controls.Add(Me.optEnterShorts)
        Me.fraEnterTrades.Controls.Add(Me.optEnterLongs)
        Me.fraEnterTrades.Location = New System.Drawing.Point(4, 152)
        Me.fraEnterTrades.Name = "fraEnterTrades"
        Me.fraEnterTrades.Size = New System.Drawing.Size(328, 52)
        Me.fraEnterTrades.TabIndex = 1
        Me.fraEnterTrades.TabStop = False
        Me.fraEnterTrades.Text = "Type of Trades to enter"
        '
        'optEnterBoth
        '
        Me.optEnterBoth.Location = New System.Drawing.Point(156, 24)
        Me.optEnterBoth.Name = "optEnterBoth"
        Me.optEnterBoth.Size = New System.Drawing.Size(68, 16)
        Me.optEnterBoth.TabIndex = 2
        Me.optEnterBoth.Text = "&Both"
        '
        'optEnterShorts
        '
        Me.optEnterShorts.Location = New System.Drawing.Point(84, 24)
        Me.optEnterShorts.Name = "optEnterShorts"
        Me.optEnterShorts.Size = New System.Drawing.Size(68, 16)
        Me.optEnterShorts.TabIndex = 1
        Me.optEnterShorts.Text = "S&horts"
        '
        'optEnterLongs
        '
        Me.optEnterLongs.Location = New System.Drawing.Point(12, 24)
        Me.optEnterLongs.Name = "optEnterLongs"
        Me.optEnterLongs.Size = New System.Drawing.Size(68, 16)
        Me.optEnterLongs.TabIndex = 0
        Me.optEnterLongs.Text = "L&ongs"
        '
        'fraEntryExecution
        '
        Me.fraEntryExecution.Controls.Add(Me.optEntrySWLevel)
        Me.fraEntryExecution.Controls.Add(Me.optEntryMarketLimit)
        Me.fraEntryExecution.Controls.Add(Me.optEntryMarketRange)
        Me.fraEntryExecution.Controls.Add(Me.optEntryMarketOnOpen)
        Me.fraEntryExecution.Controls.Add(Me.optEntryMarketOnClose)
        Me.fraEntryExecution.Location = New System.Drawing.Point(4, 4)
        Me.fraEntryExecution.Name = "fraEntryExecution"
        Me.fraEntryExecution.Size = New System.Drawing.Size(328, 144)
        Me.fraEntryExecution.TabIndex = 0
        Me.fraEntryExecution.TabStop = False
        Me.fraEntryExecution.Text = "Execution"
        '
        'optEntrySWLevel
        '
        Me.optEntrySWLevel.Location = New System.Drawing.Point(8, 116)
        Me.optEntrySWLevel.Name = "optEntrySWLevel"
        Me.optEntrySWLevel.Size = New System.Drawing.Size(256, 16)
        Me.optEntrySWLevel.TabIndex = 5
        Me.optEntrySWLevel.Text = "Signal &Watch Level"
        '
        'optEntryMarketLimit
        '
        Me.optEntryMarketLimit.Location = New System.Drawing.Point(8, 92)
        Me.optEntryMarketLimit.Name = "optEntryMarketLimit"
        Me.optEntryMarketLimit.Size = New System.Drawing.Size(256, 16)
        Me.optEntryMarketLimit.TabIndex = 4
        Me.optEntryMarketLimit.Text = "&Limit Above/Below Range over N-Bars"
        '
        'optEntryMarketRange
        '
        Me.optEntryMarketRange.Location = New System.Drawing.Point(8, 68)
        Me.optEntryMarketRange.Name = "optEntryMarketRange"
        Me.optEntryMarketRange.Size = New System.Drawing.Size(256, 16)
        Me.optEntryMarketRange.TabIndex = 3
        Me.optEntryMarketRange.Text = "Market Above/Below &Range over N-Bars"
        '
        'optEntryMarketOnOpen
        '
        Me.optEntryMarketOnOpen.Location = New System.Drawing.Point(8, 44)
        Me.optEntryMarketOnOpen.Name = "optEntryMarketOnOpen"
        Me.optEntryMarketOnOpen.Size = New System.Drawing.Size(256, 16)
        Me.optEntryMarketOnOpen.TabIndex = 2
        Me.optEntryMarketOnOpen.Text = "&Market on Open (next bar)"
        '
        'optEntryMarketOnClose
        '
        Me.optEntryMarketOnClose.Location = New System.Drawing.Point(8, 20)
        Me.optEntryMarketOnClose.Name = "optEntryMarketOnClose"
        Me.optEntryMarketOnClose.Size = New System.Drawing.Size(256, 16)
        Me.optEntryMarketOnClose.TabIndex = 1
        Me.optEntryMarketOnClose.Text = "M&arket on Close (current bar)"
        '
        'fraEntryParameters
        '
        Me.fraEntryParameters.Anchor = ((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right)
        Me.fraEntryParameters.Controls.Add(Me.cmdDefaultEntryParam)
        Me.fraEntryParameters.Controls.Add(Me.tdbEntryParameters)
        Me.fraEntryParameters.Location = New System.Drawing.Point(340, 4)
        Me.fraEntryParameters.Name = "fraEntryParameters"
        Me.fraEntryParameters.Size = New System.Drawing.Size(336, 144)
        Me.fraEntryParameters.TabIndex = 3
        Me.fraEntryParameters.TabStop = False
        Me.fraEntryParameters.Text = "Parameters"
        '
        'tdbEntryParameters
        '
        Me.tdbEntryParameters.AllowRowSelect = False
        Me.tdbEntryParameters.AllowRowSizing = C1.Win.C1TrueDBGrid.RowSizingEnum.None
        Me.tdbEntryParameters.Anchor = (((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right)
        Me.tdbEntryParameters.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.tdbEntryParameters.ExtendRightColumn = True
        Me.tdbEntryParameters.FlatStyle = C1.Win.C1TrueDBGrid.FlatModeEnum.Standard
        Me.tdbEntryParameters.GroupByCaption = "Drag a column header here to group by that column"
        Me.tdbEntryParameters.Images.Add(CType(resources.GetObject("tdbEntryParameters.Images"), System.Drawing.Image))
        Me.tdbEntryParameters.Location = New System.Drawing.Point(8, 20)
        Me.tdbEntryParameters.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.HighlightRow
        Me.tdbEntryParameters.MultiSelect = C1.Win.C1TrueDBGrid.MultiSelectEnum.None
        Me.tdbEntryParameters.Name = "tdbEntryParameters"
        Me.tdbEntryParameters.PreviewInfo.Location = New System.Drawing.Point(0, 0)
        Me.tdbEntryParameters.PreviewInfo.Size = New System.Drawing.Size(0, 0)
        Me.tdbEntryParameters.PreviewInfo.ZoomFactor = 75
        Me.tdbEntryParameters.PrintInfo.PageSettings = CType(resources.GetObject("tdbEntryParameters.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
        Me.tdbEntryParameters.Size = New System.Drawing.Size(320, 88)
        Me.tdbEntryParameters.TabIndex = 0
        Me.tdbEntryParameters.PropBag = resources.GetString("tdbEntryParameters.PropBag")
        '
        'tabExits
        '
        Me.tabExits.Controls.Add(Me.lblBlockStopExits)
        Me.tabExits.Location = New System.Drawing.Point(4, 22)
        Me.tabExits.Name = "tabExits"
        Me.tabExits.Size = New System.Drawing.Size(680, 451)
        Me.tabExits.TabIndex = 1
        Me.tabExits.Text = "Exits"
        '
        'lblBlockStopExits
        '
        Me.lblBlockStopExits.Anchor = (((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right)
        Me.lblBlockStopExits.Location = New System.Drawing.Point(4, 4)
        Me.lblBlockStopExits.Name = "lblBlockStopExits"
        Me.lblBlockStopExits.Size = New System.Drawing.Size(672, 444)
        Me.lblBlockStopExits.TabIndex = 0
        Me.lblBlockStopExits.Text = "lblBlockStopExits"
        Me.lblBlockStopExits.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblBlockStopExits.Visible = False
        '
        'tabReEntry
        '
        Me.tabReEntry.Controls.Add(Me.fraReEntryOptimization)
        Me.tabReEntry.Controls.Add(Me.fraReEntryExecution)
        Me.tabReEntry.Controls.Add(Me.fraReEntryParameters)
        Me.tabReEntry.Location = New System.Drawing.Point(4, 22)
        Me.tabReEntry.Name = "tabReEntry"
        Me.tabReEntry.Size = New System.Drawing.Size(680, 451)
        Me.tabReEntry.TabIndex = 2
        Me.tabReEntry.Text = "Re-Entry"
        '
        'fraReEntryOptimization
        '
        Me.fraReEntryOptimization.Anchor = ((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right)
        Me.fraReEntryOptimization.Controls.Add(Me.cmbOptimizeReEntryBy)
        Me.fraReEntryOptimization.Controls.Add(Me.lblOptimizeReEntryBy)
        Me.fraReEntryOptimization.Location = New System.Drawing.Point(340, 152)
        Me.fraReEntryOptimization.Name = "fraReEntryOptimization"
        Me.fraReEntryOptimization.Size = New System.Drawing.Size(336, 52)
        Me.fraReEntryOptimization.TabIndex = 2
        Me.fraReEntryOptimization.TabStop = False
        Me.fraReEntryOptimization.Text = "Optimization"
        '
        'cmbOptimizeReEntryBy
        '
        Me.cmbOptimizeReEntryBy.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right)
        Me.cmbOptimizeReEntryBy.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbOptimizeReEntryBy.Location = New System.Drawing.Point(172, 20)
        Me.cmbOptimizeReEntryBy.Name = "cmbOptimizeReEntryBy"
        Me.cmbOptimizeReEntryBy.Size = New System.Drawing.Size(156, 21)
        Me.cmbOptimizeReEntryBy.TabIndex = 1
        '
        'lblOptimizeReEntryBy
        '
        Me.lblOptimizeReEntryBy.Location = New System.Drawing.Point(8, 24)
        Me.lblOptimizeReEntryBy.Name = "lblOptimizeReEntryBy"
        Me.lblOptimizeReEntryBy.Size = New System.Drawing.Size(160, 16)
        Me.lblOptimizeReEntryBy.TabIndex = 0
        Me.lblOptimizeReEntryBy.Text = "Optimize Re-Entries Using:"
        '
        'fraReEntryExecution
        '
        Me.fraReEntryExecution.Controls.Add(Me.optReentryReverse)
        Me.fraReEntryExecution.Controls.Add(Me.optReentryReenter)
        Me.fraReEntryExecution.Controls.Add(Me.optReentryNone)
        Me.fraReEntryExecution.Location = New System.Drawing.Point(4, 4)
        Me.fraReEntryExecution.Name = "fraReEntryExecution"
        Me.fraReEntryExecution.Size = New System.Drawing.Size(328, 144)
        Me.fraReEntryExecution.TabIndex = 0
        Me.fraReEntryExecution.TabStop = False
        Me.fraReEntryExecution.Text = "Execution"
        '
        'optReentryReverse
        '
        Me.optReentryReverse.Location = New System.Drawing.Point(8, 68)
        Me.optReentryReverse.Name = "optReentryReverse"
        Me.optReentryReverse.Size = New System.Drawing.Size(256, 16)
        Me.optReentryReverse.TabIndex = 2
        Me.optReentryReverse.Text = "&Reverse trades if stopped out"
        '
        'optReentryReenter
        '
        Me.optReentryReenter.Location = New System.Drawing.Point(8, 44)
        Me.optReentryReenter.Name = "optReentryReenter"
        Me.optReentryReenter.Size = New System.Drawing.Size(256, 16)
        Me.optReentryReenter.TabIndex = 1
        Me.optReentryReenter.Text = "Re-&Enter trades if stopped out"
        '
        'optReentryNone
        '
        Me.optReentryNone.Location = New System.Drawing.Point(8, 20)
        Me.optReentryNone.Name = "optReentryNone"
        Me.optReentryNone.Size = New System.Drawing.Size(256, 16)
        Me.optReentryNone.TabIndex = 0
        Me.optReentryNone.Text = "Do &Not re-enter trades"
        '
        'fraReEntryParameters
        '
        Me.fraReEntryParameters.Anchor = ((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right)
        Me.fraReEntryParameters.Controls.Add(Me.cmdDefaultReEntryParam)
        Me.fraReEntryParameters.Controls.Add(Me.tdbReEntryParameters)
        Me.fraReEntryParameters.Location = New System.Drawing.Point(340, 4)
        Me.fraReEntryParameters.Name = "fraReEntryParameters"
        Me.fraReEntryParameters.Size = New System.Drawing.Size(336, 144)
        Me.fraReEntryParameters.TabIndex = 1
        Me.fraReEntryParameters.TabStop = False
        Me.fraReEntryParameters.Text = "Parameters"
        '
        'tdbReEntryParameters
        '
        Me.tdbReEntryParameters.AllowRowSelect = False
        Me.tdbReEntryParameters.AllowRowSizing = C1.Win.C1TrueDBGrid.RowSizingEnum.None
        Me.tdbReEntryParameters.Anchor = (((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right)
        Me.tdbReEntryParameters.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.tdbReEntryParameters.ExtendRightColumn = True
        Me.tdbReEntryParameters.FlatStyle = C1.Win.C1TrueDBGrid.FlatModeEnum.Standard
        Me.tdbReEntryParameters.GroupByCaption = "Drag a column header here to group by that column"
        Me.tdbReEntryParameters.Images.Add(CType(resources.GetObject("tdbReEntryParameters.Images"), System.Drawing.Image))
        Me.tdbReEntryParameters.Location = New System.Drawing.Point(8, 20)
        Me.tdbReEntryParameters.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.HighlightRow
        Me.tdbReEntryParameters.MultiSelect = C1.Win.C1TrueDBGrid.MultiSelectEnum.None
        Me.tdbReEntryParameters.Name = "tdbReEntryParameters"
        Me.tdbReEntryParameters.PreviewInfo.Location = New System.Drawing.Point(0, 0)
        Me.tdbReEntryParameters.PreviewInfo.Size = New System.Drawing.Size(0, 0)
        Me.tdbReEntryParameters.PreviewInfo.ZoomFactor = 75
        Me.tdbReEntryParameters.PrintInfo.PageSettings = CType(resources.GetObject("tdbReEntryParameters.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
        Me.tdbReEntryParameters.Size = New System.Drawing.Size(320, 88)
        Me.tdbReEntryParameters.TabIndex = 0
        Me.tdbReEntryParameters.PropBag = resources.GetString("tdbReEntryParameters.PropBag")
        '
        'frmBlockStops
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(697, 527)
        Me.Controls.Add(Me.tabOrders)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(705, 554)
        Me.Name = "frmBlockStops"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "Orders"
        Me.tabOrders.ResumeLayout(False)
        Me.tabEntries.ResumeLayout(False)
        Me.fraEntryOptimization.ResumeLayout(False)
        Me.fraEnterTrades.ResumeLayout(False)
        Me.fraEntryExecution.ResumeLayout(False)
        Me.fraEntryParameters.ResumeLayout(False)
        CType(Me.tdbEntryParameters, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabExits.ResumeLayout(False)
        Me.tabReEntry.ResumeLayout(False)
        Me.fraReEntryOptimization.ResumeLayout(False)
        Me.fraReEntryExecution.ResumeLayout(False)
        Me.fraReEntryParameters.ResumeLayout(False)
        CType(Me.tdbReEntryParameters, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents tabEntries As System.Windows.Forms.TabPage
    Friend WithEvents tabExits As System.Windows.Forms.TabPage
    Friend WithEvents tabReEntry As System.Windows.Forms.TabPage
    Friend WithEvents tabOrders As System.Windows.Forms.TabControl
    Friend WithEvents optEntryMarketLimit As System.Windows.Forms.RadioButton
    Friend WithEvents optEntryMarketRange As System.Windows.Forms.RadioButton
    Friend WithEvents optEntryMarketOnOpen As System.Windows.Forms.RadioButton
    Friend WithEvents optEntryMarketOnClose As System.Windows.Forms.RadioButton
    Friend WithEvents optReentryReverse As System.Windows.Forms.RadioButton
    Friend WithEvents optReentryReenter As System.Windows.Forms.RadioButton
    Friend WithEvents optReentryNone As System.Windows.Forms.RadioButton
    Friend WithEvents cmdDefaultEntryParam As System.Windows.Forms.Button
    Friend WithEvents cmdDefaultReEntryParam As System.Windows.Forms.Button
    Friend WithEvents fraEntryParameters As System.Windows.Forms.GroupBox
    Friend WithEvents tdbEntryParameters As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Friend WithEvents tdbReEntryParameters As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Friend WithEvents fraReEntryParameters As System.Windows.Forms.GroupBox
    Friend WithEvents fraEntryExecution As System.Windows.Forms.GroupBox
    Friend WithEvents fraReEntryExecution As System.Windows.Forms.GroupBox
    Friend WithEvents optEnterLongs As System.Windows.Forms.RadioButton
    Friend WithEvents optEnterShorts As System.Windows.Forms.RadioButton
    Friend WithEvents optEnterBoth As System.Windows.Forms.RadioButton
    Friend WithEvents fraEnterTrades As System.Windows.Forms.GroupBox
    Friend WithEvents fraEntryOptimization As System.Windows.Forms.GroupBox
    Friend WithEvents lblOptimizeEntryBy As System.Windows.Forms.Label
    Friend WithEvents cmbOptimizeEntryBy As System.Windows.Forms.ComboBox
    Friend WithEvents fraReEntryOptimization As System.Windows.Forms.GroupBox
    Friend WithEvents cmbOptimizeReEntryBy As System.Windows.Forms.ComboBox
    Friend WithEvents lblOptimizeReEntryBy As System.Windows.Forms.Label
    Friend WithEvents lblBlockStopExits As System.Windows.Forms.Label
    Friend WithEvents optEntrySWLevel As System.Windows.Forms.RadioButton
#End Region

End Class
