Option Explicit On
Option Strict On

Partial Friend Class frmSymbolReport
	Inherits EldeLin.frmBase

	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
       Friend WithEvents lstSymbols As System.Windows.Forms.ListBox
       Friend WithEvents crvReport As CrystalDecisions.Windows.Forms.CrystalReportViewer
       Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
       Friend WithEvents lblSymbols As System.Windows.Forms.Label
       'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
           Me.components = New System.ComponentModel.Container()
           Me.lstSymbols = New System.Windows.Forms.ListBox()
           Me.crvReport = New CrystalDecisions.Windows.Forms.CrystalReportViewer()
           Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
           Me.lblSymbols = New System.Windows.Forms.Label()
           Me.SuspendLayout()
           '
           'lstSymbols
           '
           Me.lstSymbols.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
           Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
           Me.lstSymbols.IntegralHeight = False
           Me.lstSymbols.Location = New System.Drawing.Point(4, 20)
           Me.lstSymbols.Name = "lstSymbols"
           Me.lstSymbols.Size = New System.Drawing.Size(64, 316)
           Me.lstSymbols.TabIndex = 0
           '
           'crvReport
           '
           Me.crvReport.ActiveViewIndex = -1
           Me.crvReport.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
           Or System.Windows.Forms.AnchorStyles.Left) _
           Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
           Me.crvReport.DisplayBackgroundEdge = False
           Me.crvReport.DisplayGroupTree = False
           Me.crvReport.Location = New System.Drawing.Point(72, 4)
           Me.crvReport.Name = "crvReport"
           Me.crvReport.ReportSource = Nothing
           Me.crvReport.ShowGroupTreeButton = False
           Me.crvReport.ShowRefreshButton = False
           Me.crvReport.Size = New System.Drawing.Size(356, 332)
           Me.crvReport.TabIndex = 2
           '
           'lblSymbols
           '
           Me.lblSymbols.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
           Me.lblSymbols.Location = New System.Drawing.Point(4, 4)
           Me.lblSymbols.Name = "lblSymbols"
           Me.lblSymbols.Size = New System.Drawing.Size(64, 16)
           Me.lblSymbols.TabIndex = 4
           Me.lblSymbols.Text = "Symbols:"
           '
           'frmSymbolReport
           '
           Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
           Me.ClientSize = New System.Drawing.Size(432, 338)
           Me.Controls.Add(Me.lblSymbols)
           Me.Controls.Add(Me.crvReport)
           Me.Controls.Add(Me.lstSymbols)
           Me.MinimumSize = New System.Drawing.Size(440, 372)
           Me.Name = "frmSymbolReport"
           Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
           Me.Text = "Symbol Performance Viewer"
           Me.ResumeLayout(False)

       End Sub

End Class
