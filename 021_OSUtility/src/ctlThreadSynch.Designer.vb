<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlThreadSynch
    Inherits System.Windows.Forms.UserControl

    'ctlThreadSynch overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents lblThreadSynch As System.Windows.Forms.Label
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblThreadSynch = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'lblThreadSynch
        '
        Me.lblThreadSynch.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or (System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)), System.Windows.Forms.AnchorStyles)
        Me.lblThreadSynch.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblThreadSynch.Location = New System.Drawing.Point(0, 0)
        Me.lblThreadSynch.Name = "lblThreadSynch"
        Me.lblThreadSynch.Size = New System.Drawing.Size(144, 16)
        Me.lblThreadSynch.TabIndex = 0
        Me.lblThreadSynch.Text = "Thread Synchronization"
        '
        'ctlThreadSynch
        '
        Me.Controls.Add(Me.lblThreadSynch)
        Me.Name = "ctlThreadSynch"
        Me.Size = New System.Drawing.Size(160, 16)
        Me.ResumeLayout(False)

    End Sub

End Class
