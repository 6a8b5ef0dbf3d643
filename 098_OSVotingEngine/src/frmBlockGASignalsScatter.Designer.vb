<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmBlockGASignalsScatter
    Inherits EldeLin.frmBase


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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents c1cOutput2D As C1.Win.C1Chart.C1Chart
    Friend WithEvents cmbFitness As System.Windows.Forms.ComboBox
    Friend WithEvents lblPerformance As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmBlockGASignalsScatter))
        Me.cmdOK = New System.Windows.Forms.Button
        Me.c1cOutput2D = New C1.Win.C1Chart.C1Chart
        Me.cmbFitness = New System.Windows.Forms.ComboBox
        Me.lblPerformance = New System.Windows.Forms.Label
        Me.Panel1 = New System.Windows.Forms.Panel
        CType(Me.c1cOutput2D, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.Location = New System.Drawing.Point(656, 345)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(64, 24)
        Me.cmdOK.TabIndex = 0
        Me.cmdOK.Text = "&OK"
        '
        'c1cOutput2D
        '
        Me.c1cOutput2D.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.c1cOutput2D.BackColor = System.Drawing.Color.Transparent
        Me.c1cOutput2D.Interaction.Enabled = True
        Me.c1cOutput2D.Location = New System.Drawing.Point(-9, -15)
        Me.c1cOutput2D.Name = "c1cOutput2D"
        Me.c1cOutput2D.PropBag = resources.GetString("c1cOutput2D.PropBag")
        Me.c1cOutput2D.Size = New System.Drawing.Size(744, 338)
        Me.c1cOutput2D.TabIndex = 12
        '
        'cmbFitness
        '
        Me.cmbFitness.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbFitness.ItemHeight = 13
        Me.cmbFitness.Location = New System.Drawing.Point(65, 2)
        Me.cmbFitness.Name = "cmbFitness"
        Me.cmbFitness.Size = New System.Drawing.Size(184, 21)
        Me.cmbFitness.TabIndex = 14
        '
        'lblPerformance
        '
        Me.lblPerformance.Location = New System.Drawing.Point(12, 5)
        Me.lblPerformance.Name = "lblPerformance"
        Me.lblPerformance.Size = New System.Drawing.Size(64, 16)
        Me.lblPerformance.TabIndex = 13
        Me.lblPerformance.Text = "Statistic:"
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.Controls.Add(Me.c1cOutput2D)
        Me.Panel1.Location = New System.Drawing.Point(0, 24)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(720, 307)
        Me.Panel1.TabIndex = 15
        '
        'frmBlockGASignalsScatter
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.ClientSize = New System.Drawing.Size(729, 370)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.cmbFitness)
        Me.Controls.Add(Me.lblPerformance)
        Me.Controls.Add(Me.cmdOK)
        Me.Name = "frmBlockGASignalsScatter"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "Data Samples Scatter Plot"
        CType(Me.c1cOutput2D, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
