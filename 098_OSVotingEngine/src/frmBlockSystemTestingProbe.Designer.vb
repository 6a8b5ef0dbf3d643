Partial Class frmBlockSystemTestingProbe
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
    Friend WithEvents lblctlBlockSystemTestingProbe1 As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.cmdOK = New System.Windows.Forms.Button
        Me.lblctlBlockSystemTestingProbe1 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.Location = New System.Drawing.Point(216, 360)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(64, 24)
        Me.cmdOK.TabIndex = 9
        Me.cmdOK.Text = "&OK"
        '
        'lblctlBlockSystemTestingProbe1
        '
        Me.lblctlBlockSystemTestingProbe1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lblctlBlockSystemTestingProbe1.Location = New System.Drawing.Point(8, 8)
        Me.lblctlBlockSystemTestingProbe1.Name = "lblctlBlockSystemTestingProbe1"
        Me.lblctlBlockSystemTestingProbe1.Size = New System.Drawing.Size(272, 344)
        Me.lblctlBlockSystemTestingProbe1.TabIndex = 11
        Me.lblctlBlockSystemTestingProbe1.Text = "ctlBlockSystemTestingProbe1"
        Me.lblctlBlockSystemTestingProbe1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblctlBlockSystemTestingProbe1.Visible = False
        '
        'frmBlockSystemTestingProbe
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(288, 390)
        Me.Controls.Add(Me.lblctlBlockSystemTestingProbe1)
        Me.Controls.Add(Me.cmdOK)
        Me.MinimumSize = New System.Drawing.Size(296, 424)
        Me.Name = "frmBlockSystemTestingProbe"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Trading Systems Vote Probe"
        Me.ResumeLayout(False)

    End Sub
End Class
