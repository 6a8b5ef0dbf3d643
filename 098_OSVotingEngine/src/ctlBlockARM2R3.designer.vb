<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlBlockARM2R3
    Inherits EldeLin.ctlBase

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents tabSymbolType As System.Windows.Forms.TabControl
    Friend WithEvents lstNetworksStocks As System.Windows.Forms.ListBox
    Friend WithEvents lstNetworksFutures As System.Windows.Forms.ListBox
    Friend WithEvents lstNetworksFunds As System.Windows.Forms.ListBox
    Friend WithEvents tabStocks As System.Windows.Forms.TabPage
    Friend WithEvents TabFutures As System.Windows.Forms.TabPage
    Friend WithEvents TabFunds As System.Windows.Forms.TabPage
    Friend WithEvents lblStocks As System.Windows.Forms.Label
    Friend WithEvents lblFutures As System.Windows.Forms.Label
    Friend WithEvents lblFunds As System.Windows.Forms.Label

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.tabSymbolType = New System.Windows.Forms.TabControl
        Me.tabStocks = New System.Windows.Forms.TabPage
        Me.lstNetworksStocks = New System.Windows.Forms.ListBox
        Me.lblStocks = New System.Windows.Forms.Label
        Me.TabFutures = New System.Windows.Forms.TabPage
        Me.lstNetworksFutures = New System.Windows.Forms.ListBox
        Me.lblFutures = New System.Windows.Forms.Label
        Me.TabFunds = New System.Windows.Forms.TabPage
        Me.lstNetworksFunds = New System.Windows.Forms.ListBox
        Me.lblFunds = New System.Windows.Forms.Label
        Me.tabSymbolType.SuspendLayout()
        Me.tabStocks.SuspendLayout()
        Me.TabFutures.SuspendLayout()
        Me.TabFunds.SuspendLayout()
        Me.SuspendLayout()
        '
        'tabSymbolType
        '
        Me.tabSymbolType.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tabSymbolType.Controls.Add(Me.tabStocks)
        Me.tabSymbolType.Controls.Add(Me.TabFutures)
        Me.tabSymbolType.Controls.Add(Me.TabFunds)
        Me.tabSymbolType.Location = New System.Drawing.Point(0, 0)
        Me.tabSymbolType.Name = "tabSymbolType"
        Me.tabSymbolType.SelectedIndex = 0
        Me.tabSymbolType.Size = New System.Drawing.Size(272, 136)
        Me.tabSymbolType.TabIndex = 0
        '
        'tabStocks
        '
        Me.tabStocks.Controls.Add(Me.lstNetworksStocks)
        Me.tabStocks.Controls.Add(Me.lblStocks)
        Me.tabStocks.Location = New System.Drawing.Point(4, 22)
        Me.tabStocks.Name = "tabStocks"
        Me.tabStocks.Size = New System.Drawing.Size(264, 110)
        Me.tabStocks.TabIndex = 0
        Me.tabStocks.Text = "Stocks"
        '
        'lstNetworksStocks
        '
        Me.lstNetworksStocks.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstNetworksStocks.IntegralHeight = False
        Me.lstNetworksStocks.Location = New System.Drawing.Point(128, 8)
        Me.lstNetworksStocks.Name = "lstNetworksStocks"
        Me.lstNetworksStocks.SelectionMode = System.Windows.Forms.SelectionMode.None
        Me.lstNetworksStocks.Size = New System.Drawing.Size(132, 98)
        Me.lstNetworksStocks.TabIndex = 1
        '
        'lblStocks
        '
        Me.lblStocks.Location = New System.Drawing.Point(8, 8)
        Me.lblStocks.Name = "lblStocks"
        Me.lblStocks.Size = New System.Drawing.Size(112, 48)
        Me.lblStocks.TabIndex = 0
        Me.lblStocks.Text = "Available Networks:"
        '
        'TabFutures
        '
        Me.TabFutures.Controls.Add(Me.lstNetworksFutures)
        Me.TabFutures.Controls.Add(Me.lblFutures)
        Me.TabFutures.Location = New System.Drawing.Point(4, 22)
        Me.TabFutures.Name = "TabFutures"
        Me.TabFutures.Size = New System.Drawing.Size(264, 110)
        Me.TabFutures.TabIndex = 1
        Me.TabFutures.Text = "Futures"
        '
        'lstNetworksFutures
        '
        Me.lstNetworksFutures.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstNetworksFutures.IntegralHeight = False
        Me.lstNetworksFutures.Location = New System.Drawing.Point(128, 8)
        Me.lstNetworksFutures.Name = "lstNetworksFutures"
        Me.lstNetworksFutures.SelectionMode = System.Windows.Forms.SelectionMode.None
        Me.lstNetworksFutures.Size = New System.Drawing.Size(132, 98)
        Me.lstNetworksFutures.TabIndex = 3
        '
        'lblFutures
        '
        Me.lblFutures.Location = New System.Drawing.Point(8, 8)
        Me.lblFutures.Name = "lblFutures"
        Me.lblFutures.Size = New System.Drawing.Size(112, 48)
        Me.lblFutures.TabIndex = 2
        Me.lblFutures.Text = "Available Networks:"
        '
        'TabFunds
        '
        Me.TabFunds.Controls.Add(Me.lstNetworksFunds)
        Me.TabFunds.Controls.Add(Me.lblFunds)
        Me.TabFunds.Location = New System.Drawing.Point(4, 22)
        Me.TabFunds.Name = "TabFunds"
        Me.TabFunds.Size = New System.Drawing.Size(264, 110)
        Me.TabFunds.TabIndex = 2
        Me.TabFunds.Text = "Funds"
        '
        'lstNetworksFunds
        '
        Me.lstNetworksFunds.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstNetworksFunds.IntegralHeight = False
        Me.lstNetworksFunds.Location = New System.Drawing.Point(128, 8)
        Me.lstNetworksFunds.Name = "lstNetworksFunds"
        Me.lstNetworksFunds.SelectionMode = System.Windows.Forms.SelectionMode.None
        Me.lstNetworksFunds.Size = New System.Drawing.Size(132, 98)
        Me.lstNetworksFunds.TabIndex = 3
        '
        'lblFunds
        '
        Me.lblFunds.Location = New System.Drawing.Point(8, 8)
        Me.lblFunds.Name = "lblFunds"
        Me.lblFunds.Size = New System.Drawing.Size(112, 48)
        Me.lblFunds.TabIndex = 2
        Me.lblFunds.Text = "Available Networks:"
        '
        'ctlBlockARM2R3
        '
        Me.Controls.Add(Me.tabSymbolType)
        Me.Name = "ctlBlockARM2R3"
        Me.Size = New System.Drawing.Size(272, 136)
        Me.tabSymbolType.ResumeLayout(False)
        Me.tabStocks.ResumeLayout(False)
        Me.TabFutures.ResumeLayout(False)
        Me.TabFunds.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
