<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlListBoxOwnerDrawn
    Inherits EldeLin.ctlBase

    'Control overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            Call Clear()
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Control Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents lstOwnerDrawn As System.Windows.Forms.ListBox

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lstOwnerDrawn = New System.Windows.Forms.ListBox()
        Me.SuspendLayout()
        'lstOwnerDrawn
        Me.lstOwnerDrawn.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstOwnerDrawn.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.lstOwnerDrawn.IntegralHeight = False
        Me.lstOwnerDrawn.Location = New System.Drawing.Point(0, 0)
        Me.lstOwnerDrawn.Name = "lstOwnerDrawn"
        Me.lstOwnerDrawn.SelectionMode = System.Windows.Forms.SelectionMode.None
        Me.lstOwnerDrawn.Size = New System.Drawing.Size(150, 150)
        Me.lstOwnerDrawn.TabIndex = 0
        'ctlListBoxOwnerDrawn
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.Controls.Add(Me.lstOwnerDrawn)
        Me.Name = "ctlListBoxOwnerDrawn"
        Me.ResumeLayout(False)

    End Sub

End Class
