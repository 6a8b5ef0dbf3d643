Partial Class FrmSystemAssistant
    Inherits EldeLin.frmBase

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents picSystem As System.Windows.Forms.PictureBox
    Friend WithEvents lblName As System.Windows.Forms.Label
    Friend WithEvents lblClass As System.Windows.Forms.Label
    Friend WithEvents txtAssistant As System.Windows.Forms.TextBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.cmdOK = New System.Windows.Forms.Button
        Me.picSystem = New System.Windows.Forms.PictureBox
        Me.lblName = New System.Windows.Forms.Label
        Me.lblClass = New System.Windows.Forms.Label
        Me.txtAssistant = New System.Windows.Forms.TextBox
        CType(Me.picSystem, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Location = New System.Drawing.Point(416, 332)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(64, 24)
        Me.cmdOK.TabIndex = 0
        Me.cmdOK.Text = "&OK"
        '
        'picSystem
        '
        Me.picSystem.Location = New System.Drawing.Point(8, 8)
        Me.picSystem.Name = "picSystem"
        Me.picSystem.Size = New System.Drawing.Size(32, 32)
        Me.picSystem.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.picSystem.TabIndex = 1
        Me.picSystem.TabStop = False
        '
        'lblName
        '
        Me.lblName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblName.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold)
        Me.lblName.Location = New System.Drawing.Point(48, 8)
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(432, 18)
        Me.lblName.TabIndex = 2
        '
        'lblClass
        '
        Me.lblClass.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblClass.Location = New System.Drawing.Point(48, 26)
        Me.lblClass.Name = "lblClass"
        Me.lblClass.Size = New System.Drawing.Size(432, 16)
        Me.lblClass.TabIndex = 3
        '
        'txtAssistant
        '
        Me.txtAssistant.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtAssistant.BackColor = System.Drawing.SystemColors.Window
        Me.txtAssistant.Font = New System.Drawing.Font("Courier New", 8.25!)
        Me.txtAssistant.Location = New System.Drawing.Point(8, 48)
        Me.txtAssistant.Multiline = True
        Me.txtAssistant.Name = "txtAssistant"
        Me.txtAssistant.ReadOnly = True
        Me.txtAssistant.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtAssistant.Size = New System.Drawing.Size(472, 276)
        Me.txtAssistant.TabIndex = 4
        Me.txtAssistant.WordWrap = False
        '
        'FrmSystemAssistant
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.cmdOK
        Me.ClientSize = New System.Drawing.Size(488, 362)
        Me.Controls.Add(Me.txtAssistant)
        Me.Controls.Add(Me.lblClass)
        Me.Controls.Add(Me.lblName)
        Me.Controls.Add(Me.picSystem)
        Me.Controls.Add(Me.cmdOK)
        Me.MinimizeBox = False
        Me.Name = "FrmSystemAssistant"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Assistant"
        CType(Me.picSystem, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
