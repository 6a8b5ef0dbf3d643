<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlBlockARM2R2Probe
    Inherits EldeLin.ctlBase

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents fraArm2R2 As System.Windows.Forms.GroupBox
    Friend WithEvents picArm2R2 As System.Windows.Forms.PictureBox
    Friend WithEvents lblArm2R2 As System.Windows.Forms.Label

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.fraArm2R2 = New System.Windows.Forms.GroupBox
        Me.picArm2R2 = New System.Windows.Forms.PictureBox
        Me.lblArm2R2 = New System.Windows.Forms.Label
        Me.fraArm2R2.SuspendLayout()
        Me.SuspendLayout()
        '
        'fraArm2R2
        '
        Me.fraArm2R2.Controls.Add(Me.picArm2R2)
        Me.fraArm2R2.Controls.Add(Me.lblArm2R2)
        Me.fraArm2R2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.fraArm2R2.Location = New System.Drawing.Point(0, 0)
        Me.fraArm2R2.Name = "fraArm2R2"
        Me.fraArm2R2.Size = New System.Drawing.Size(344, 136)
        Me.fraArm2R2.TabIndex = 1
        Me.fraArm2R2.TabStop = False
        Me.fraArm2R2.Text = "Arm2 R2"
        '
        'picArm2R2
        '
        Me.picArm2R2.Location = New System.Drawing.Point(16, 32)
        Me.picArm2R2.Name = "picArm2R2"
        Me.picArm2R2.Size = New System.Drawing.Size(16, 16)
        Me.picArm2R2.TabIndex = 18
        Me.picArm2R2.TabStop = False
        '
        'lblArm2R2
        '
        Me.lblArm2R2.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblArm2R2.Location = New System.Drawing.Point(40, 24)
        Me.lblArm2R2.Name = "lblArm2R2"
        Me.lblArm2R2.Size = New System.Drawing.Size(288, 96)
        Me.lblArm2R2.TabIndex = 0
        Me.lblArm2R2.Text = "Text about ARM2R2 goes here."
        '
        'ctlBlockARM2R2Probe
        '
        Me.Controls.Add(Me.fraArm2R2)
        Me.Name = "ctlBlockARM2R2Probe"
        Me.Size = New System.Drawing.Size(344, 136)
        Me.fraArm2R2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
