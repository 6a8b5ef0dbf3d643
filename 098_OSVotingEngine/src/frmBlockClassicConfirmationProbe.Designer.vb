Partial Class frmBlockClassicConfirmationProbe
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
    Friend WithEvents lblctlBlockConfirmationProbe1 As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.cmdOK = New System.Windows.Forms.Button
        Me.lblctlBlockConfirmationProbe1 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.Location = New System.Drawing.Point(356, 268)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(64, 24)
        Me.cmdOK.TabIndex = 2
        Me.cmdOK.Text = "&OK"
        '
        'lblctlBlockConfirmationProbe1
        '
        Me.lblctlBlockConfirmationProbe1.Location = New System.Drawing.Point(4, 4)
        Me.lblctlBlockConfirmationProbe1.Name = "lblctlBlockConfirmationProbe1"
        Me.lblctlBlockConfirmationProbe1.Size = New System.Drawing.Size(416, 256)
        Me.lblctlBlockConfirmationProbe1.TabIndex = 0
        Me.lblctlBlockConfirmationProbe1.Text = "ctlBlockConfirmationProbe1"
        Me.lblctlBlockConfirmationProbe1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblctlBlockConfirmationProbe1.Visible = False
        '
        'frmBlockClassicConfirmationProbe
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(424, 298)
        Me.Controls.Add(Me.lblctlBlockConfirmationProbe1)
        Me.Controls.Add(Me.cmdOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmBlockClassicConfirmationProbe"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Confirmation Vote Probe"
        Me.ResumeLayout(False)

    End Sub

End Class
