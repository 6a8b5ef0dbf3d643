Partial Class frmCriteriaLibrary
    Inherits EldeLin.frmBase

#Region "Dispose Method"
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not Me.mfrmTechFormulaEditor Is Nothing Then
                Me.mfrmTechFormulaEditor.Dispose()
            End If
            If Not Me.mfrmSaveToLibraryDlg Is Nothing Then
                Me.mfrmSaveToLibraryDlg.Dispose()
            End If
            If Not components Is Nothing Then components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
#End Region

#Region "Control Objects"
    Private components As System.ComponentModel.IContainer
    Friend WithEvents lblDesc As System.Windows.Forms.Label
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents clmName As System.Windows.Forms.ColumnHeader
    Friend WithEvents tabFundamental As System.Windows.Forms.TabPage
    Friend WithEvents tabTechnical As System.Windows.Forms.TabPage
    Friend WithEvents grpCriteriaRules As System.Windows.Forms.GroupBox
    Friend WithEvents lblDescriptionTitle As System.Windows.Forms.Label
    Friend WithEvents cmdClone As System.Windows.Forms.Button
    Friend WithEvents cmdAdd As System.Windows.Forms.Button
    Friend WithEvents cmdEdit As System.Windows.Forms.Button
    Friend WithEvents cmdRename As System.Windows.Forms.Button
    Friend WithEvents cmdDelete As System.Windows.Forms.Button
    Friend WithEvents cmdInsertRule As System.Windows.Forms.Button
    Friend WithEvents tabMain As System.Windows.Forms.TabControl
    Friend WithEvents lvFundamental As System.Windows.Forms.ListView
    Friend WithEvents ttCriteriaRulelibrary As System.Windows.Forms.ToolTip
    Friend WithEvents clmField As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents lvTechnical As System.Windows.Forms.ListView
    Friend WithEvents mnuRuleContext As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuEditRule As System.Windows.Forms.MenuItem
    Friend WithEvents mnuDeleteRule As System.Windows.Forms.MenuItem
    Friend WithEvents mnuRenameRule As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents cmdInsertText As System.Windows.Forms.Button
    Friend WithEvents mnuCloneRule As System.Windows.Forms.MenuItem
#End Region

#Region "Windows Form Designer generated code "
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCriteriaLibrary))
        Me.grpCriteriaRules = New GroupBox()
        Me.tabMain = New TabControl()
        Me.tabTechnical = New TabPage()
        Me.lvTechnical = New ListView()
        Me.ColumnHeader1 = New ColumnHeader()
        Me.ColumnHeader2 = New ColumnHeader()
        Me.ColumnHeader3 = New ColumnHeader()
        Me.ColumnHeader4 = New ColumnHeader()
        Me.mnuRuleContext = New ContextMenu()
        Me.mnuEditRule = New MenuItem()
        Me.mnuDeleteRule = New MenuItem()
        Me.mnuRenameRule = New MenuItem()
        Me.MenuItem4 = New MenuItem()
        Me.mnuCloneRule = New MenuItem()
        Me.tabFundamental = New TabPage()
        Me.lvFundamental = New ListView()
        Me.clmName = New ColumnHeader()
        Me.clmField = New ColumnHeader()
        Me.lblDescriptionTitle = New Label()
        Me.cmdClone = New Button()
        Me.cmdAdd = New Button()
        Me.cmdEdit = New Button()
        Me.cmdRename = New Button()
        Me.cmdDelete = New Button()
        Me.lblDesc = New Label()
        Me.cmdInsertRule = New Button()
        Me.cmdCancel = New Button()
        Me.ttCriteriaRulelibrary = New ToolTip(Me.components)
        Me.cmdInsertText = New Button()
        Me.grpCriteriaRules.SuspendLayout()
        Me.tabMain.SuspendLayout()
        Me.tabTechnical.SuspendLayout()
        Me.tabFundamental.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpCriteriaRules
        '
        Me.grpCriteriaRules.Anchor = CType((((AnchorStyles.Top Or AnchorStyles.Bottom) _
            Or AnchorStyles.Left) _
            Or AnchorStyles.Right), AnchorStyles)
        Me.grpCriteriaRules.Controls.Add(Me.tabMain)
        Me.grpCriteriaRules.Controls.Add(Me.lblDescriptionTitle)
        Me.grpCriteriaRules.Controls.Add(Me.cmdClone)
        Me.grpCriteriaRules.Controls.Add(Me.cmdAdd)
        Me.grpCriteriaRules.Controls.Add(Me.cmdEdit)
        Me.grpCriteriaRules.Controls.Add(Me.cmdRename)
        Me.grpCriteriaRules.Controls.Add(Me.cmdDelete)
        Me.grpCriteriaRules.Controls.Add(Me.lblDesc)
        Me.grpCriteriaRules.Location = New System.Drawing.Point(4, 4)
        Me.grpCriteriaRules.Name = "grpCriteriaRules"
        Me.grpCriteriaRules.Size = New System.Drawing.Size(630, 272)
        Me.grpCriteriaRules.TabIndex = 0
        Me.grpCriteriaRules.TabStop = False
        Me.grpCriteriaRules.Text = "Saved Criteria Rules"
        '
        'tabMain
        '
        Me.tabMain.Anchor = CType((((AnchorStyles.Top Or AnchorStyles.Bottom) _
            Or AnchorStyles.Left) _
            Or AnchorStyles.Right), AnchorStyles)
        Me.tabMain.Controls.Add(Me.tabTechnical)
        Me.tabMain.Controls.Add(Me.tabFundamental)
        Me.tabMain.Location = New System.Drawing.Point(4, 24)
        Me.tabMain.Name = "tabMain"
        Me.tabMain.SelectedIndex = 0
        Me.tabMain.Size = New System.Drawing.Size(546, 172)
        Me.tabMain.TabIndex = 27
        '
        'tabTechnical
        '
        Me.tabTechnical.Controls.Add(Me.lvTechnical)
        Me.tabTechnical.Location = New System.Drawing.Point(4, 22)
        Me.tabTechnical.Name = "tabTechnical"
        Me.tabTechnical.Size = New System.Drawing.Size(538, 146)
        Me.tabTechnical.TabIndex = 1
        Me.tabTechnical.Text = "Technical Rules"
        '
        'lvTechnical
        '
        Me.lvTechnical.Anchor = CType((((AnchorStyles.Top Or AnchorStyles.Bottom) _
            Or AnchorStyles.Left) _
            Or AnchorStyles.Right), AnchorStyles)
        Me.lvTechnical.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2, Me.ColumnHeader3, Me.ColumnHeader4})
        Me.lvTechnical.ContextMenu = Me.mnuRuleContext
        Me.lvTechnical.FullRowSelect = True
        Me.lvTechnical.GridLines = True
        Me.lvTechnical.HideSelection = False
        Me.lvTechnical.Location = New System.Drawing.Point(4, 4)
        Me.lvTechnical.Name = "lvTechnical"
        Me.lvTechnical.Size = New System.Drawing.Size(530, 136)
        Me.lvTechnical.Sorting = SortOrder.Ascending
        Me.lvTechnical.TabIndex = 2
        Me.lvTechnical.UseCompatibleStateImageBehavior = False
        Me.lvTechnical.View = View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "Criteria Name"
        Me.ColumnHeader1.Width = 162
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Criteria Text"
        Me.ColumnHeader2.Width = 189
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = "Symbol"
        '
        'ColumnHeader4
        '
        Me.ColumnHeader4.Text = "Descprition"
        Me.ColumnHeader4.Width = 101
        '
        'mnuRuleContext
        '
        Me.mnuRuleContext.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuEditRule, Me.mnuDeleteRule, Me.mnuRenameRule, Me.MenuItem4, Me.mnuCloneRule})
        '
        'mnuEditRule
        '
        Me.mnuEditRule.Index = 0
        Me.mnuEditRule.Text = "&Edit"
        '
        'mnuDeleteRule
        '
        Me.mnuDeleteRule.Index = 1
        Me.mnuDeleteRule.Text = "&Delete"
        '
        'mnuRenameRule
        '
        Me.mnuRenameRule.Index = 2
        Me.mnuRenameRule.Text = "&Rename"
        '
        'MenuItem4
        '
        Me.MenuItem4.Index = 3
        Me.MenuItem4.Text = "-"
        '
        'mnuCloneRule
        '
        Me.mnuCloneRule.Index = 4
        Me.mnuCloneRule.Text = "&Create Duplicate Criteria"
        '
        'tabFundamental
        '
        Me.tabFundamental.Controls.Add(Me.lvFundamental)
        Me.tabFundamental.Location = New System.Drawing.Point(4, 22)
        Me.tabFundamental.Name = "tabFundamental"
        Me.tabFundamental.Size = New System.Drawing.Size(538, 146)
        Me.tabFundamental.TabIndex = 0
        Me.tabFundamental.Text = "Fundamental Rules"
        '
        'lvFundamental
        '
        Me.lvFundamental.Anchor = CType((((AnchorStyles.Top Or AnchorStyles.Bottom) _
            Or AnchorStyles.Left) _
            Or AnchorStyles.Right), AnchorStyles)
        Me.lvFundamental.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.clmName, Me.clmField})
        Me.lvFundamental.ContextMenu = Me.mnuRuleContext
        Me.lvFundamental.FullRowSelect = True
        Me.lvFundamental.GridLines = True
        Me.lvFundamental.HideSelection = False
        Me.lvFundamental.Location = New System.Drawing.Point(4, 4)
        Me.lvFundamental.Name = "lvFundamental"
        Me.lvFundamental.Size = New System.Drawing.Size(456, 136)
        Me.lvFundamental.Sorting = SortOrder.Ascending
        Me.lvFundamental.TabIndex = 1
        Me.lvFundamental.UseCompatibleStateImageBehavior = False
        Me.lvFundamental.View = View.Details
        '
        'clmName
        '
        Me.clmName.Text = "Criteria Name"
        Me.clmName.Width = 214
        '
        'clmField
        '
        Me.clmField.Text = "Criteria Text"
        Me.clmField.Width = 238
        '
        'lblDescriptionTitle
        '
        Me.lblDescriptionTitle.Anchor = CType((AnchorStyles.Bottom Or AnchorStyles.Left), AnchorStyles)
        Me.lblDescriptionTitle.Location = New System.Drawing.Point(8, 208)
        Me.lblDescriptionTitle.Name = "lblDescriptionTitle"
        Me.lblDescriptionTitle.Size = New System.Drawing.Size(64, 16)
        Me.lblDescriptionTitle.TabIndex = 26
        Me.lblDescriptionTitle.Text = "Description:"
        '
        'cmdClone
        '
        Me.cmdClone.Anchor = CType((AnchorStyles.Top Or AnchorStyles.Right), AnchorStyles)
        Me.cmdClone.Location = New System.Drawing.Point(558, 172)
        Me.cmdClone.Name = "cmdClone"
        Me.cmdClone.Size = New System.Drawing.Size(64, 23)
        Me.cmdClone.TabIndex = 25
        Me.cmdClone.Text = "Du&plicate"
        '
        'cmdAdd
        '
        Me.cmdAdd.Anchor = CType((AnchorStyles.Top Or AnchorStyles.Right), AnchorStyles)
        Me.cmdAdd.Location = New System.Drawing.Point(558, 44)
        Me.cmdAdd.Name = "cmdAdd"
        Me.cmdAdd.Size = New System.Drawing.Size(64, 23)
        Me.cmdAdd.TabIndex = 21
        Me.cmdAdd.Text = "&New"
        '
        'cmdEdit
        '
        Me.cmdEdit.Anchor = CType((AnchorStyles.Top Or AnchorStyles.Right), AnchorStyles)
        Me.cmdEdit.Location = New System.Drawing.Point(558, 76)
        Me.cmdEdit.Name = "cmdEdit"
        Me.cmdEdit.Size = New System.Drawing.Size(64, 23)
        Me.cmdEdit.TabIndex = 24
        Me.cmdEdit.Text = "&Edit"
        '
        'cmdRename
        '
        Me.cmdRename.Anchor = CType((AnchorStyles.Top Or AnchorStyles.Right), AnchorStyles)
        Me.cmdRename.Location = New System.Drawing.Point(558, 140)
        Me.cmdRename.Name = "cmdRename"
        Me.cmdRename.Size = New System.Drawing.Size(64, 23)
        Me.cmdRename.TabIndex = 23
        Me.cmdRename.Text = "&Rename"
        '
        'cmdDelete
        '
        Me.cmdDelete.Anchor = CType((AnchorStyles.Top Or AnchorStyles.Right), AnchorStyles)
        Me.cmdDelete.Location = New System.Drawing.Point(558, 108)
        Me.cmdDelete.Name = "cmdDelete"
        Me.cmdDelete.Size = New System.Drawing.Size(64, 23)
        Me.cmdDelete.TabIndex = 22
        Me.cmdDelete.Text = "&Delete"
        '
        'lblDesc
        '
        Me.lblDesc.Anchor = CType(((AnchorStyles.Bottom Or AnchorStyles.Left) _
            Or AnchorStyles.Right), AnchorStyles)
        Me.lblDesc.BorderStyle = BorderStyle.Fixed3D
        Me.lblDesc.Location = New System.Drawing.Point(8, 224)
        Me.lblDesc.Name = "lblDesc"
        Me.lblDesc.Size = New System.Drawing.Size(614, 40)
        Me.lblDesc.TabIndex = 23
        '
        'cmdInsertRule
        '
        Me.cmdInsertRule.Anchor = CType((AnchorStyles.Bottom Or AnchorStyles.Right), AnchorStyles)
        Me.cmdInsertRule.Location = New System.Drawing.Point(470, 282)
        Me.cmdInsertRule.Name = "cmdInsertRule"
        Me.cmdInsertRule.Size = New System.Drawing.Size(75, 23)
        Me.cmdInsertRule.TabIndex = 20
        Me.cmdInsertRule.Text = "Insert Name"
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((AnchorStyles.Bottom Or AnchorStyles.Right), AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(386, 282)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 19
        Me.cmdCancel.Text = "&Close"
        '
        'cmdInsertText
        '
        Me.cmdInsertText.Anchor = CType((AnchorStyles.Bottom Or AnchorStyles.Right), AnchorStyles)
        Me.cmdInsertText.Location = New System.Drawing.Point(551, 282)
        Me.cmdInsertText.Name = "cmdInsertText"
        Me.cmdInsertText.Size = New System.Drawing.Size(75, 23)
        Me.cmdInsertText.TabIndex = 21
        Me.cmdInsertText.Text = "Insert Text"
        '
        'frmCriteriaLibrary
        '
        Me.AcceptButton = Me.cmdInsertRule
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(638, 309)
        Me.Controls.Add(Me.cmdInsertText)
        Me.Controls.Add(Me.cmdInsertRule)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.grpCriteriaRules)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmCriteriaLibrary"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = SizeGripStyle.Hide
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Text = "Criteria Rule Library"
        Me.grpCriteriaRules.ResumeLayout(False)
        Me.tabMain.ResumeLayout(False)
        Me.tabTechnical.ResumeLayout(False)
        Me.tabFundamental.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
#End Region

End Class
