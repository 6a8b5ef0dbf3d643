Partial Class frmGAReset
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
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents chkResetKBs As System.Windows.Forms.CheckBox
    Friend WithEvents chkResetSamples As System.Windows.Forms.CheckBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmdOK = New System.Windows.Forms.Button
        Me.chkResetKBs = New System.Windows.Forms.CheckBox
        Me.chkResetSamples = New System.Windows.Forms.CheckBox
        Me.SuspendLayout()
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(68, 58)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(64, 24)
        Me.cmdCancel.TabIndex = 2
        Me.cmdCancel.Text = "&Cancel"
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.Location = New System.Drawing.Point(140, 58)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(64, 24)
        Me.cmdOK.TabIndex = 3
        Me.cmdOK.Text = "&OK"
        '
        'chkResetKBs
        '
        Me.chkResetKBs.Location = New System.Drawing.Point(8, 8)
        Me.chkResetKBs.Name = "chkResetKBs"
        Me.chkResetKBs.Size = New System.Drawing.Size(190, 20)
        Me.chkResetKBs.TabIndex = 0
        Me.chkResetKBs.Text = "Delete Knowledge Bases"
        '
        'chkResetSamples
        '
        Me.chkResetSamples.Location = New System.Drawing.Point(8, 30)
        Me.chkResetSamples.Name = "chkResetSamples"
        Me.chkResetSamples.Size = New System.Drawing.Size(190, 20)
        Me.chkResetSamples.TabIndex = 1
        Me.chkResetSamples.Text = "Delete Data Samples"
        '
        'frmGAReset
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(210, 88)
        Me.Controls.Add(Me.chkResetSamples)
        Me.Controls.Add(Me.chkResetKBs)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmGAReset"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Reset GA Signals"
        Me.ResumeLayout(False)

    End Sub

End Class
