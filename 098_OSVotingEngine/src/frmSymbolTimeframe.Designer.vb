<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSymbolTimeframe
    Inherits EldeLin.frmBase

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmbTimeframe As System.Windows.Forms.ComboBox
    Friend WithEvents lblTimeFrame As System.Windows.Forms.Label
    Friend WithEvents txtSymbol As System.Windows.Forms.TextBox
    Friend WithEvents lblSymbol As System.Windows.Forms.Label
    Friend WithEvents optCurrent As System.Windows.Forms.RadioButton
    Friend WithEvents optSymbol As System.Windows.Forms.RadioButton
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents lblHelp As System.Windows.Forms.Label

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmbTimeframe = New System.Windows.Forms.ComboBox()
        Me.lblTimeFrame = New System.Windows.Forms.Label()
        Me.txtSymbol = New System.Windows.Forms.TextBox()
        Me.lblSymbol = New System.Windows.Forms.Label()
        Me.optCurrent = New System.Windows.Forms.RadioButton()
        Me.optSymbol = New System.Windows.Forms.RadioButton()
        Me.lblHelp = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.SuspendLayout()
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(118, 118)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(64, 24)
        Me.cmdCancel.TabIndex = 4
        Me.cmdCancel.Text = "&Cancel"
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.Location = New System.Drawing.Point(190, 118)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(64, 24)
        Me.cmdOK.TabIndex = 5
        Me.cmdOK.Text = "&OK"
        '
        'cmbTimeframe
        '
        Me.cmbTimeframe.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbTimeframe.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTimeframe.ItemHeight = 13
        Me.cmbTimeframe.Location = New System.Drawing.Point(92, 88)
        Me.cmbTimeframe.Name = "cmbTimeframe"
        Me.cmbTimeframe.Size = New System.Drawing.Size(162, 21)
        Me.cmbTimeframe.TabIndex = 3
        '
        'lblTimeFrame
        '
        Me.lblTimeFrame.Location = New System.Drawing.Point(4, 92)
        Me.lblTimeFrame.Name = "lblTimeFrame"
        Me.lblTimeFrame.Size = New System.Drawing.Size(72, 16)
        Me.lblTimeFrame.TabIndex = 17
        Me.lblTimeFrame.Text = "Timeframe:"
        '
        'txtSymbol
        '
        Me.txtSymbol.Location = New System.Drawing.Point(92, 60)
        Me.txtSymbol.MaxLength = 250
        Me.txtSymbol.Name = "txtSymbol"
        Me.txtSymbol.Size = New System.Drawing.Size(104, 20)
        Me.txtSymbol.TabIndex = 2
        Me.txtSymbol.Text = ""
        '
        'lblSymbol
        '
        Me.lblSymbol.Location = New System.Drawing.Point(4, 40)
        Me.lblSymbol.Name = "lblSymbol"
        Me.lblSymbol.Size = New System.Drawing.Size(60, 16)
        Me.lblSymbol.TabIndex = 15
        Me.lblSymbol.Text = "Symbol:"
        '
        'optCurrent
        '
        Me.optCurrent.Location = New System.Drawing.Point(76, 40)
        Me.optCurrent.Name = "optCurrent"
        Me.optCurrent.Size = New System.Drawing.Size(80, 16)
        Me.optCurrent.TabIndex = 0
        Me.optCurrent.Text = "C&urrent"
        '
        'optSymbol
        '
        Me.optSymbol.Location = New System.Drawing.Point(76, 60)
        Me.optSymbol.Name = "optSymbol"
        Me.optSymbol.Size = New System.Drawing.Size(16, 16)
        Me.optSymbol.TabIndex = 1
        '
        'lblHelp
        '
        Me.lblHelp.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblHelp.Location = New System.Drawing.Point(4, 8)
        Me.lblHelp.Name = "lblHelp"
        Me.lblHelp.Size = New System.Drawing.Size(252, 28)
        Me.lblHelp.TabIndex = 21
        Me.lblHelp.Text = "Select symbol and relative timeframe to run on."
        '
        'frmSymbolTimeframe
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(258, 147)
        Me.Controls.Add(Me.lblHelp)
        Me.Controls.Add(Me.optSymbol)
        Me.Controls.Add(Me.optCurrent)
        Me.Controls.Add(Me.cmbTimeframe)
        Me.Controls.Add(Me.lblTimeFrame)
        Me.Controls.Add(Me.txtSymbol)
        Me.Controls.Add(Me.lblSymbol)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSymbolTimeframe"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "Symbol & TimeFrame"
        Me.ResumeLayout(False)

    End Sub

End Class
