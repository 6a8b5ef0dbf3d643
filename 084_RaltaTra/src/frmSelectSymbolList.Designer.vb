<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSelectSymbolList
    Inherits EldeLin.frmBase

    Friend WithEvents clnDescriptiveID As System.Windows.Forms.ColumnHeader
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

    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cboFolders As System.Windows.Forms.ComboBox
    Friend WithEvents lblFolders As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cboFolders = New System.Windows.Forms.ComboBox()
        Me.lblFolders = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.lvSymbolLists = New System.Windows.Forms.ListView()
        Me.clnListName = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.clnCount = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.clnDescriptiveID = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.SuspendLayout()
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.Location = New System.Drawing.Point(242, 294)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(120, 44)
        Me.cmdOK.TabIndex = 2
        Me.cmdOK.Text = "OK"
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(106, 294)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(120, 44)
        Me.cmdCancel.TabIndex = 1
        Me.cmdCancel.Text = "Cancel"
        '
        'cboFolders
        '
        Me.cboFolders.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboFolders.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboFolders.Location = New System.Drawing.Point(16, 37)
        Me.cboFolders.Name = "cboFolders"
        Me.cboFolders.Size = New System.Drawing.Size(346, 33)
        Me.cboFolders.TabIndex = 3
        '
        'lblFolders
        '
        Me.lblFolders.Location = New System.Drawing.Point(16, 7)
        Me.lblFolders.Name = "lblFolders"
        Me.lblFolders.Size = New System.Drawing.Size(200, 30)
        Me.lblFolders.TabIndex = 4
        Me.lblFolders.Text = "Folder:"
        '
        'lvSymbolLists
        '
        Me.lvSymbolLists.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                        Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvSymbolLists.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.clnListName, Me.clnCount, Me.clnDescriptiveID})
        Me.lvSymbolLists.FullRowSelect = True
        Me.lvSymbolLists.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lvSymbolLists.Location = New System.Drawing.Point(16, 81)
        Me.lvSymbolLists.Name = "lvSymbolLists"
        Me.lvSymbolLists.Size = New System.Drawing.Size(346, 198)
        Me.lvSymbolLists.TabIndex = 5
        Me.lvSymbolLists.UseCompatibleStateImageBehavior = False
        Me.lvSymbolLists.View = System.Windows.Forms.View.Details
        '
        'clnListName
        '
        Me.clnListName.Text = "List Name"
        Me.clnListName.Width = 215
        '
        'clnCount
        '
        Me.clnCount.Text = "Count"
        '
        'clnDescriptiveID
        '
        Me.clnDescriptiveID.Text = "DescriptiveID"
        Me.clnDescriptiveID.Width = 0
        '
        'frmSelectSymbolList
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(192.0!, 192.0!)
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(374, 344)
        Me.Controls.Add(Me.lvSymbolLists)
        Me.Controls.Add(Me.lblFolders)
        Me.Controls.Add(Me.cboFolders)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(400, 415)
        Me.Name = "frmSelectSymbolList"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Add To Starting Population"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lvSymbolLists As System.Windows.Forms.ListView
    Friend WithEvents clnListName As System.Windows.Forms.ColumnHeader
    Friend WithEvents clnCount As System.Windows.Forms.ColumnHeader
End Class
