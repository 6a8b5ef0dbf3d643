Partial Class ctlDropDownButton
    Inherits System.Windows.Forms.UserControl
#Region "Windows Form Designer generated code "
    <System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub
    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Protected WithEvents cmdDropDown As System.Windows.Forms.Button
    Protected WithEvents cmdButton As System.Windows.Forms.Button
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(ctlDropDownButton))
        Me.cmdButton = New System.Windows.Forms.Button
        Me.cmdDropDown = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'cmdButton
        '
        Me.cmdButton.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.cmdButton.Location = New System.Drawing.Point(0, 0)
        Me.cmdButton.Name = "cmdButton"
        Me.cmdButton.Size = New System.Drawing.Size(48, 28)
        Me.cmdButton.TabIndex = 0
        Me.cmdButton.TabStop = False
        Me.cmdButton.Text = "Button1"
        '
        'cmdDropDown
        '
        Me.cmdDropDown.Dock = System.Windows.Forms.DockStyle.Right
        Me.cmdDropDown.Image = CType(resources.GetObject("cmdDropDown.Image"), System.Drawing.Image)
        Me.cmdDropDown.Location = New System.Drawing.Point(46, 0)
        Me.cmdDropDown.Name = "cmdDropDown"
        Me.cmdDropDown.Size = New System.Drawing.Size(14, 28)
        Me.cmdDropDown.TabIndex = 1
        Me.cmdDropDown.TabStop = False
        '
        'ctlDropDownButton
        '
        Me.Controls.Add(Me.cmdDropDown)
        Me.Controls.Add(Me.cmdButton)
        Me.Name = "ctlDropDownButton"
        Me.Size = New System.Drawing.Size(60, 28)
        Me.ResumeLayout(False)

    End Sub
#End Region
End Class
