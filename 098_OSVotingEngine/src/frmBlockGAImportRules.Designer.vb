<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmBlockGAImportRules
#Region "Windows Form Designer generated code "
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmBlockGAImportRules))
        Me.cmdOK = New System.Windows.Forms.Button
        Me.tdbStrategies = New C1.Win.C1TrueDBGrid.C1TrueDBGrid
        Me.cmGeneMenu = New System.Windows.Forms.ContextMenu
        Me.mnuGeneRanges = New System.Windows.Forms.MenuItem
        Me.fraStrategies = New System.Windows.Forms.GroupBox
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.lblctlGAAccuracy = New System.Windows.Forms.Label
        CType(Me.tdbStrategies, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraStrategies.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Location = New System.Drawing.Point(547, 454)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(64, 24)
        Me.cmdOK.TabIndex = 0
        Me.cmdOK.Text = "&OK"
        '
        'tdbStrategies
        '
        Me.tdbStrategies.AllowColMove = False
        Me.tdbStrategies.AllowColSelect = False
        Me.tdbStrategies.AllowRowSelect = False
        Me.tdbStrategies.AllowRowSizing = C1.Win.C1TrueDBGrid.RowSizingEnum.None
        Me.tdbStrategies.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tdbStrategies.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.tdbStrategies.DirectionAfterEnter = C1.Win.C1TrueDBGrid.DirectionAfterEnterEnum.MoveDown
        Me.tdbStrategies.ExtendRightColumn = True
        Me.tdbStrategies.FlatStyle = C1.Win.C1TrueDBGrid.FlatModeEnum.Flat
        Me.tdbStrategies.GroupByCaption = "Drag a column header here to group by that column"
        Me.tdbStrategies.Images.Add(CType(resources.GetObject("tdbStrategies.Images"), System.Drawing.Image))
        Me.tdbStrategies.Location = New System.Drawing.Point(3, 16)
        Me.tdbStrategies.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.HighlightRow
        Me.tdbStrategies.MultiSelect = C1.Win.C1TrueDBGrid.MultiSelectEnum.Simple
        Me.tdbStrategies.Name = "tdbStrategies"
        Me.tdbStrategies.PreviewInfo.Location = New System.Drawing.Point(0, 0)
        Me.tdbStrategies.PreviewInfo.Size = New System.Drawing.Size(0, 0)
        Me.tdbStrategies.PreviewInfo.ZoomFactor = 75.0R
        Me.tdbStrategies.PrintInfo.PageSettings = CType(resources.GetObject("tdbStrategies.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
        Me.tdbStrategies.RecordSelectors = False
        Me.tdbStrategies.Size = New System.Drawing.Size(599, 173)
        Me.tdbStrategies.TabIndex = 51
        Me.tdbStrategies.Text = "c"
        Me.tdbStrategies.WrapCellPointer = True
        Me.tdbStrategies.PropBag = resources.GetString("tdbStrategies.PropBag")
        '
        'cmGeneMenu
        '
        Me.cmGeneMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuGeneRanges})
        '
        'mnuGeneRanges
        '
        Me.mnuGeneRanges.Index = 0
        Me.mnuGeneRanges.Text = "View Gene Ranges"
        '
        'fraStrategies
        '
        Me.fraStrategies.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraStrategies.Controls.Add(Me.tdbStrategies)
        Me.fraStrategies.Location = New System.Drawing.Point(4, 4)
        Me.fraStrategies.Name = "fraStrategies"
        Me.fraStrategies.Size = New System.Drawing.Size(608, 195)
        Me.fraStrategies.TabIndex = 1
        Me.fraStrategies.TabStop = False
        Me.fraStrategies.Text = "Strategies"
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(477, 454)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(64, 24)
        Me.cmdCancel.TabIndex = 4
        Me.cmdCancel.Text = "&Cancel"
        '
        'lblctlGAAccuracy
        '
        Me.lblctlGAAccuracy.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblctlGAAccuracy.Location = New System.Drawing.Point(4, 202)
        Me.lblctlGAAccuracy.Name = "lblctlGAAccuracy"
        Me.lblctlGAAccuracy.Size = New System.Drawing.Size(570, 247)
        Me.lblctlGAAccuracy.TabIndex = 60
        Me.lblctlGAAccuracy.Text = "lblctlGAAccuracy"
        Me.lblctlGAAccuracy.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblctlGAAccuracy.Visible = False
        '
        'frmBlockGAImportRules
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.ClientSize = New System.Drawing.Size(618, 484)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.fraStrategies)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.lblctlGAAccuracy)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(255, 262)
        Me.Name = "frmBlockGAImportRules"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "Import Genes"
        CType(Me.tdbStrategies, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraStrategies.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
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
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents tdbStrategies As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Friend WithEvents cmGeneMenu As System.Windows.Forms.ContextMenu
    Friend WithEvents fraStrategies As System.Windows.Forms.GroupBox
    Friend WithEvents mnuGeneRanges As System.Windows.Forms.MenuItem
    Friend WithEvents lblctlGAAccuracy As System.Windows.Forms.Label
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
#End Region

End Class
