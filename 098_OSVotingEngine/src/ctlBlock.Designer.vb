<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlBlock
    Inherits EldeLin.ctlBase

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.fraBorder = New System.Windows.Forms.Panel()
        Me.lblDescription = New System.Windows.Forms.Label()
        Me.chkType = New System.Windows.Forms.CheckBox()
        Me.lblType = New System.Windows.Forms.Label()
        Me.mnuBlock = New System.Windows.Forms.ContextMenu()
        Me.mnuCopy = New System.Windows.Forms.MenuItem()
        Me.mnuPaste = New System.Windows.Forms.MenuItem()
        Me.mnuDelete = New System.Windows.Forms.MenuItem()
        Me.fraBorder.SuspendLayout()
        Me.SuspendLayout()
        '
        'fraBorder
        '
        Me.fraBorder.BackColor = System.Drawing.Color.White
        Me.fraBorder.Controls.Add(Me.lblDescription)
        Me.fraBorder.Controls.Add(Me.chkType)
        Me.fraBorder.Controls.Add(Me.lblType)
        Me.fraBorder.Dock = System.Windows.Forms.DockStyle.Fill
        Me.fraBorder.Location = New System.Drawing.Point(0, 0)
        Me.fraBorder.Name = "fraBorder"
        Me.fraBorder.Padding = New System.Windows.Forms.Padding(3)
        Me.fraBorder.Size = New System.Drawing.Size(98, 58)
        Me.fraBorder.TabIndex = 0
        '
        'lblDescription
        '
        Me.lblDescription.BackColor = System.Drawing.Color.White
        Me.lblDescription.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblDescription.Location = New System.Drawing.Point(3, 35)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Size = New System.Drawing.Size(92, 20)
        Me.lblDescription.TabIndex = 2
        Me.lblDescription.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'chkType
        '
        Me.chkType.BackColor = System.Drawing.Color.White
        Me.chkType.Dock = System.Windows.Forms.DockStyle.Top
        Me.chkType.Location = New System.Drawing.Point(3, 19)
        Me.chkType.Name = "chkType"
        Me.chkType.Size = New System.Drawing.Size(92, 16)
        Me.chkType.TabIndex = 1
        Me.chkType.UseVisualStyleBackColor = False
        Me.chkType.Visible = False
        '
        'lblType
        '
        Me.lblType.BackColor = System.Drawing.Color.White
        Me.lblType.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblType.Location = New System.Drawing.Point(3, 3)
        Me.lblType.Name = "lblType"
        Me.lblType.Size = New System.Drawing.Size(92, 16)
        Me.lblType.TabIndex = 0
        Me.lblType.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'mnuBlock
        '
        Me.mnuBlock.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuCopy, Me.mnuPaste, Me.mnuDelete})
        '
        'mnuCopy
        '
        Me.mnuCopy.Index = 0
        Me.mnuCopy.Text = "Copy"
        '
        'mnuPaste
        '
        Me.mnuPaste.Index = 1
        Me.mnuPaste.Text = "Paste"
        '
        'mnuDelete
        '
        Me.mnuDelete.Index = 2
        Me.mnuDelete.Text = "Delete"
        '
        'ctlBlock
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Controls.Add(Me.fraBorder)
        Me.Name = "ctlBlock"
        Me.Size = New System.Drawing.Size(100, 60)
        Me.fraBorder.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents fraBorder As System.Windows.Forms.Panel
    Friend WithEvents lblDescription As System.Windows.Forms.Label
    Friend WithEvents chkType As System.Windows.Forms.CheckBox
    Friend WithEvents lblType As System.Windows.Forms.Label
    Friend WithEvents mnuBlock As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuCopy As System.Windows.Forms.MenuItem
    Friend WithEvents mnuPaste As System.Windows.Forms.MenuItem
    Friend WithEvents mnuDelete As System.Windows.Forms.MenuItem

End Class
