Partial Class ctlFormulaBuildingBlocks
	Inherits EldeLin.ctlBase

	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not (components Is Nothing) Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub

	'Required by the Control Designer
	Private components As System.ComponentModel.IContainer

	' NOTE: The following procedure is required by the Component Designer
	' It can be modified using the Component Designer.  Do not modify it
	' using the code editor.
	Friend WithEvents cboCategories As System.Windows.Forms.ComboBox
	Friend WithEvents lvBlocks As EldeLin.ctlNSListViewExtended
	Friend WithEvents colShortName As System.Windows.Forms.ColumnHeader
	Friend WithEvents colLongName As System.Windows.Forms.ColumnHeader
	Friend WithEvents colName As System.Windows.Forms.ColumnHeader
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Me.cboCategories = New System.Windows.Forms.ComboBox()
		Me.lvBlocks = New EldeLin.ctlNSListViewExtended()
		Me.colShortName = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
		Me.colLongName = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
		Me.colName = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
		Me.SuspendLayout()
		'
		'cboCategories
		'
		Me.cboCategories.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.cboCategories.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cboCategories.Location = New System.Drawing.Point(4, 4)
		Me.cboCategories.Name = "cboCategories"
		Me.cboCategories.Size = New System.Drawing.Size(216, 21)
		Me.cboCategories.TabIndex = 0
		'
		'lvBlocks
		'
		Me.lvBlocks.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
					Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.lvBlocks.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colShortName, Me.colLongName, Me.colName})
		Me.lvBlocks.FullRowSelect = True
		Me.lvBlocks.GridLines = True
		Me.lvBlocks.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
		Me.lvBlocks.HideSelection = False
		Me.lvBlocks.Location = New System.Drawing.Point(4, 28)
		Me.lvBlocks.MultiSelect = False
		Me.lvBlocks.Name = "lvBlocks"
		Me.lvBlocks.Size = New System.Drawing.Size(216, 208)
		Me.lvBlocks.TabIndex = 1
		Me.lvBlocks.View = System.Windows.Forms.View.Details
		'
		'colShortName
		'
		Me.colShortName.Text = "Short Name"
		Me.colShortName.Width = 70
		'
		'colLongName
		'
		Me.colLongName.Text = "Long Name"
		Me.colLongName.Width = 120
		'
		'colName
		'
		Me.colName.Text = "Name"
		Me.colName.Width = 190
		'
		'ctlFormulaBuildingBlocks
		'
		Me.Controls.Add(Me.lvBlocks)
		Me.Controls.Add(Me.cboCategories)
		Me.Name = "ctlFormulaBuildingBlocks"
		Me.Size = New System.Drawing.Size(224, 240)
		Me.ResumeLayout(False)

	End Sub
End Class
