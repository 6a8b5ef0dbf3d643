Partial Class frmReportSetup
	Inherits EldeLin.frmBase

	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not (components Is Nothing) Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub
	Friend WithEvents dlgPrintSetup As System.Windows.Forms.PrintDialog

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
		Me.tabReportsSelection = New System.Windows.Forms.TabControl
		Me.tpStrategyReports = New System.Windows.Forms.TabPage
		Me.cmbStrategy = New System.Windows.Forms.ComboBox
		Me.lblStrategy = New System.Windows.Forms.Label
		Me.pnlTimeFrame = New System.Windows.Forms.Panel
		Me.lblTimeFrame = New System.Windows.Forms.Label
		Me.grpPeriodicity = New System.Windows.Forms.GroupBox
		Me.lblctlCmbPC = New System.Windows.Forms.Label
		Me.lblProfileReports = New System.Windows.Forms.Label
		Me.lstProfileReports = New System.Windows.Forms.ListBox
		Me.tpSymbolReports = New System.Windows.Forms.TabPage
		Me.lblSymbols = New System.Windows.Forms.Label
		Me.lstSymbols = New System.Windows.Forms.ListBox
		Me.lstSymbolReports = New System.Windows.Forms.ListBox
		Me.lblSymbolReports = New System.Windows.Forms.Label
		Me.cmdPrint = New System.Windows.Forms.Button
		Me.cmdView = New System.Windows.Forms.Button
		Me.cmdPrintSetup = New System.Windows.Forms.Button
		Me.cmdClose = New System.Windows.Forms.Button
		Me.dlgPrintSetup = New System.Windows.Forms.PrintDialog
		Me.tabReportsSelection.SuspendLayout()
		Me.tpStrategyReports.SuspendLayout()
		Me.pnlTimeFrame.SuspendLayout()
		Me.grpPeriodicity.SuspendLayout()
		Me.tpSymbolReports.SuspendLayout()
		Me.SuspendLayout()
		'
		'tabReportsSelection
		'
		Me.tabReportsSelection.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.tabReportsSelection.Controls.Add(Me.tpStrategyReports)
		Me.tabReportsSelection.Controls.Add(Me.tpSymbolReports)
		Me.tabReportsSelection.Location = New System.Drawing.Point(4, 4)
		Me.tabReportsSelection.Name = "tabReportsSelection"
		Me.tabReportsSelection.SelectedIndex = 0
		Me.tabReportsSelection.Size = New System.Drawing.Size(318, 252)
		Me.tabReportsSelection.TabIndex = 0
		'
		'tpStrategyReports
		'
		Me.tpStrategyReports.Controls.Add(Me.cmbStrategy)
		Me.tpStrategyReports.Controls.Add(Me.lblStrategy)
		Me.tpStrategyReports.Controls.Add(Me.pnlTimeFrame)
		Me.tpStrategyReports.Controls.Add(Me.lblProfileReports)
		Me.tpStrategyReports.Controls.Add(Me.lstProfileReports)
		Me.tpStrategyReports.Location = New System.Drawing.Point(4, 22)
		Me.tpStrategyReports.Name = "tpStrategyReports"
		Me.tpStrategyReports.Size = New System.Drawing.Size(310, 226)
		Me.tpStrategyReports.TabIndex = 0
		Me.tpStrategyReports.Text = "Strategy Reports"
		'
		'cmbStrategy
		'
		Me.cmbStrategy.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cmbStrategy.Location = New System.Drawing.Point(4, 76)
		Me.cmbStrategy.Name = "cmbStrategy"
		Me.cmbStrategy.Size = New System.Drawing.Size(116, 21)
		Me.cmbStrategy.TabIndex = 9
		'
		'lblStrategy
		'
		Me.lblStrategy.Location = New System.Drawing.Point(4, 60)
		Me.lblStrategy.Name = "lblStrategy"
		Me.lblStrategy.Size = New System.Drawing.Size(116, 16)
		Me.lblStrategy.TabIndex = 8
		Me.lblStrategy.Text = "Strategy::"
		'
		'pnlTimeFrame
		'
		Me.pnlTimeFrame.Controls.Add(Me.lblTimeFrame)
		Me.pnlTimeFrame.Controls.Add(Me.grpPeriodicity)
		Me.pnlTimeFrame.Location = New System.Drawing.Point(124, 8)
		Me.pnlTimeFrame.Name = "pnlTimeFrame"
		Me.pnlTimeFrame.Size = New System.Drawing.Size(184, 80)
		Me.pnlTimeFrame.TabIndex = 7
		'
		'lblTimeFrame
		'
		Me.lblTimeFrame.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblTimeFrame.Location = New System.Drawing.Point(48, 8)
		Me.lblTimeFrame.Name = "lblTimeFrame"
		Me.lblTimeFrame.Size = New System.Drawing.Size(88, 16)
		Me.lblTimeFrame.TabIndex = 6
		Me.lblTimeFrame.Text = "Time Frame"
		Me.lblTimeFrame.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'grpPeriodicity
		'
		Me.grpPeriodicity.Controls.Add(Me.lblctlCmbPC)
		Me.grpPeriodicity.Location = New System.Drawing.Point(4, 28)
		Me.grpPeriodicity.Name = "grpPeriodicity"
		Me.grpPeriodicity.Size = New System.Drawing.Size(176, 48)
		Me.grpPeriodicity.TabIndex = 7
		Me.grpPeriodicity.TabStop = False
		Me.grpPeriodicity.Text = "Periodicity"
		'
		'lblctlCmbPC
		'
		Me.lblctlCmbPC.Location = New System.Drawing.Point(8, 16)
		Me.lblctlCmbPC.Name = "lblctlCmbPC"
		Me.lblctlCmbPC.Size = New System.Drawing.Size(160, 30)
		Me.lblctlCmbPC.TabIndex = 8
		Me.lblctlCmbPC.Text = "ctlCmbPC"
		Me.lblctlCmbPC.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		Me.lblctlCmbPC.Visible = False
		'
		'lblProfileReports
		'
		Me.lblProfileReports.Location = New System.Drawing.Point(4, 4)
		Me.lblProfileReports.Name = "lblProfileReports"
		Me.lblProfileReports.Size = New System.Drawing.Size(116, 16)
		Me.lblProfileReports.TabIndex = 1
		Me.lblProfileReports.Text = "Reports:"
		'
		'lstProfileReports
		'
		Me.lstProfileReports.Items.AddRange(New Object() {"Performance Summary", "Performance Detail"})
		Me.lstProfileReports.Location = New System.Drawing.Point(4, 20)
		Me.lstProfileReports.Name = "lstProfileReports"
		Me.lstProfileReports.Size = New System.Drawing.Size(116, 30)
		Me.lstProfileReports.TabIndex = 0
		'
		'tpSymbolReports
		'
		Me.tpSymbolReports.Controls.Add(Me.lblSymbols)
		Me.tpSymbolReports.Controls.Add(Me.lstSymbols)
		Me.tpSymbolReports.Controls.Add(Me.lstSymbolReports)
		Me.tpSymbolReports.Controls.Add(Me.lblSymbolReports)
		Me.tpSymbolReports.Location = New System.Drawing.Point(4, 22)
		Me.tpSymbolReports.Name = "tpSymbolReports"
		Me.tpSymbolReports.Size = New System.Drawing.Size(310, 226)
		Me.tpSymbolReports.TabIndex = 1
		Me.tpSymbolReports.Text = "Symbol Reports"
		'
		'lblSymbols
		'
		Me.lblSymbols.Location = New System.Drawing.Point(4, 84)
		Me.lblSymbols.Name = "lblSymbols"
		Me.lblSymbols.Size = New System.Drawing.Size(116, 16)
		Me.lblSymbols.TabIndex = 3
		Me.lblSymbols.Text = "Symbols:"
		'
		'lstSymbols
		'
		Me.lstSymbols.Location = New System.Drawing.Point(4, 100)
		Me.lstSymbols.Name = "lstSymbols"
		Me.lstSymbols.Size = New System.Drawing.Size(116, 121)
		Me.lstSymbols.TabIndex = 2
		'
		'lstSymbolReports
		'
		Me.lstSymbolReports.Items.AddRange(New Object() {"Performance Summary", "Performance Detail", "Vote Line Summary", "Vote Line Report"})
		Me.lstSymbolReports.Location = New System.Drawing.Point(4, 20)
		Me.lstSymbolReports.Name = "lstSymbolReports"
		Me.lstSymbolReports.Size = New System.Drawing.Size(116, 56)
		Me.lstSymbolReports.TabIndex = 1
		'
		'lblSymbolReports
		'
		Me.lblSymbolReports.Location = New System.Drawing.Point(4, 4)
		Me.lblSymbolReports.Name = "lblSymbolReports"
		Me.lblSymbolReports.Size = New System.Drawing.Size(116, 16)
		Me.lblSymbolReports.TabIndex = 0
		Me.lblSymbolReports.Text = "Reports:"
		'
		'cmdPrint
		'
		Me.cmdPrint.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.cmdPrint.Location = New System.Drawing.Point(326, 24)
		Me.cmdPrint.Name = "cmdPrint"
		Me.cmdPrint.Size = New System.Drawing.Size(76, 24)
		Me.cmdPrint.TabIndex = 1
		Me.cmdPrint.Text = "&Print"
		'
		'cmdView
		'
		Me.cmdView.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.cmdView.Location = New System.Drawing.Point(326, 52)
		Me.cmdView.Name = "cmdView"
		Me.cmdView.Size = New System.Drawing.Size(76, 24)
		Me.cmdView.TabIndex = 2
		Me.cmdView.Text = "&View"
		'
		'cmdPrintSetup
		'
		Me.cmdPrintSetup.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.cmdPrintSetup.Location = New System.Drawing.Point(326, 80)
		Me.cmdPrintSetup.Name = "cmdPrintSetup"
		Me.cmdPrintSetup.Size = New System.Drawing.Size(76, 24)
		Me.cmdPrintSetup.TabIndex = 3
		Me.cmdPrintSetup.Text = "Print &Setup"
		'
		'cmdClose
		'
		Me.cmdClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.cmdClose.Location = New System.Drawing.Point(326, 108)
		Me.cmdClose.Name = "cmdClose"
		Me.cmdClose.Size = New System.Drawing.Size(76, 24)
		Me.cmdClose.TabIndex = 4
		Me.cmdClose.Text = "&Close"
		'
		'dlgPrintSetup
		'
		Me.dlgPrintSetup.UseEXDialog = True
		'
		'frmReportSetup
		'
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.ClientSize = New System.Drawing.Size(406, 260)
		Me.Controls.Add(Me.cmdClose)
		Me.Controls.Add(Me.cmdPrintSetup)
		Me.Controls.Add(Me.cmdView)
		Me.Controls.Add(Me.cmdPrint)
		Me.Controls.Add(Me.tabReportsSelection)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "frmReportSetup"
		Me.Text = "Report Selection"
		Me.tabReportsSelection.ResumeLayout(False)
		Me.tpStrategyReports.ResumeLayout(False)
		Me.pnlTimeFrame.ResumeLayout(False)
		Me.grpPeriodicity.ResumeLayout(False)
		Me.tpSymbolReports.ResumeLayout(False)
		Me.ResumeLayout(False)

	End Sub
	Friend WithEvents cmdPrint As System.Windows.Forms.Button
	Friend WithEvents cmdView As System.Windows.Forms.Button
	Friend WithEvents cmdPrintSetup As System.Windows.Forms.Button
	Friend WithEvents cmdClose As System.Windows.Forms.Button
	Friend WithEvents lblSymbolReports As System.Windows.Forms.Label
	Friend WithEvents lstSymbolReports As System.Windows.Forms.ListBox
	Friend WithEvents tpSymbolReports As System.Windows.Forms.TabPage
	Friend WithEvents lstSymbols As System.Windows.Forms.ListBox
	Friend WithEvents lblProfileReports As System.Windows.Forms.Label
	Friend WithEvents lstProfileReports As System.Windows.Forms.ListBox
	Friend WithEvents tabReportsSelection As System.Windows.Forms.TabControl
	Friend WithEvents lblTimeFrame As System.Windows.Forms.Label
	Friend WithEvents grpPeriodicity As System.Windows.Forms.GroupBox
	Friend WithEvents pnlTimeFrame As System.Windows.Forms.Panel
	Friend WithEvents lblctlCmbPC As System.Windows.Forms.Label
	Friend WithEvents tpStrategyReports As System.Windows.Forms.TabPage
	Friend WithEvents lblSymbols As System.Windows.Forms.Label
	Friend WithEvents lblStrategy As System.Windows.Forms.Label
	Friend WithEvents cmbStrategy As System.Windows.Forms.ComboBox
End Class
