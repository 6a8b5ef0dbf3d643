<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlCurvePlot
    Inherits EldeLin.ctlBase

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents c1cOutput2D As C1.Win.C1Chart.C1Chart

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ctlCurvePlot))
        Me.c1cOutput2D = New C1.Win.C1Chart.C1Chart
        CType(Me.c1cOutput2D, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'c1cOutput2D
        '
        Me.c1cOutput2D.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.c1cOutput2D.BackColor = System.Drawing.Color.Transparent
        Me.c1cOutput2D.Interaction.Enabled = True
        Me.c1cOutput2D.Location = New System.Drawing.Point(-20, -23)
        Me.c1cOutput2D.Name = "c1cOutput2D"
        Me.c1cOutput2D.PropBag = resources.GetString("c1cOutput2D.PropBag")
        Me.c1cOutput2D.Size = New System.Drawing.Size(794, 379)
        Me.c1cOutput2D.TabIndex = 11
        '
        'ctlCurvePlot
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.c1cOutput2D)
        Me.Name = "ctlCurvePlot"
        Me.Size = New System.Drawing.Size(756, 332)
        CType(Me.c1cOutput2D, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
