<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class ctlBlockSystemRanking
    Inherits EldeLin.ctlBase

    'UserControl overrides dispose to clean up the component list.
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.fraFilterBy = New System.Windows.Forms.GroupBox
        Me.txtMaxNumSystems = New System.Windows.Forms.TextBox
        Me.txtMinNumSignals = New System.Windows.Forms.TextBox
        Me.txtMinAPR = New System.Windows.Forms.TextBox
        Me.txtMinHitRate = New System.Windows.Forms.TextBox
        Me.chkMaxNumSystems = New System.Windows.Forms.CheckBox
        Me.chkMinNumSignals = New System.Windows.Forms.CheckBox
        Me.chkMinAPR = New System.Windows.Forms.CheckBox
        Me.chkMinHitRate = New System.Windows.Forms.CheckBox
        Me.fraRankBy = New System.Windows.Forms.GroupBox
        Me.optRankNone = New System.Windows.Forms.RadioButton
        Me.optRankProfitPerTrade = New System.Windows.Forms.RadioButton
        Me.optRankNetProfit = New System.Windows.Forms.RadioButton
        Me.optRankAPR = New System.Windows.Forms.RadioButton
        Me.optRankHitRate = New System.Windows.Forms.RadioButton
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.fraFilterBy.SuspendLayout()
        Me.fraRankBy.SuspendLayout()
        Me.SuspendLayout()
        '
        'fraFilterBy
        '
        Me.fraFilterBy.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraFilterBy.Controls.Add(Me.txtMaxNumSystems)
        Me.fraFilterBy.Controls.Add(Me.txtMinNumSignals)
        Me.fraFilterBy.Controls.Add(Me.txtMinAPR)
        Me.fraFilterBy.Controls.Add(Me.txtMinHitRate)
        Me.fraFilterBy.Controls.Add(Me.chkMaxNumSystems)
        Me.fraFilterBy.Controls.Add(Me.chkMinNumSignals)
        Me.fraFilterBy.Controls.Add(Me.chkMinAPR)
        Me.fraFilterBy.Controls.Add(Me.chkMinHitRate)
        Me.fraFilterBy.Location = New System.Drawing.Point(0, 127)
        Me.fraFilterBy.Name = "fraFilterBy"
        Me.fraFilterBy.Size = New System.Drawing.Size(280, 124)
        Me.fraFilterBy.TabIndex = 6
        Me.fraFilterBy.TabStop = False
        Me.fraFilterBy.Text = "Filter By:"
        '
        'txtMaxNumSystems
        '
        Me.txtMaxNumSystems.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtMaxNumSystems.Location = New System.Drawing.Point(216, 96)
        Me.txtMaxNumSystems.MaxLength = 5
        Me.txtMaxNumSystems.Name = "txtMaxNumSystems"
        Me.txtMaxNumSystems.Size = New System.Drawing.Size(56, 20)
        Me.txtMaxNumSystems.TabIndex = 14
        '
        'txtMinNumSignals
        '
        Me.txtMinNumSignals.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtMinNumSignals.Location = New System.Drawing.Point(216, 72)
        Me.txtMinNumSignals.MaxLength = 5
        Me.txtMinNumSignals.Name = "txtMinNumSignals"
        Me.txtMinNumSignals.Size = New System.Drawing.Size(56, 20)
        Me.txtMinNumSignals.TabIndex = 12
        '
        'txtMinAPR
        '
        Me.txtMinAPR.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtMinAPR.Location = New System.Drawing.Point(216, 48)
        Me.txtMinAPR.MaxLength = 5
        Me.txtMinAPR.Name = "txtMinAPR"
        Me.txtMinAPR.Size = New System.Drawing.Size(56, 20)
        Me.txtMinAPR.TabIndex = 10
        '
        'txtMinHitRate
        '
        Me.txtMinHitRate.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtMinHitRate.Location = New System.Drawing.Point(216, 24)
        Me.txtMinHitRate.MaxLength = 5
        Me.txtMinHitRate.Name = "txtMinHitRate"
        Me.txtMinHitRate.Size = New System.Drawing.Size(56, 20)
        Me.txtMinHitRate.TabIndex = 8
        '
        'chkMaxNumSystems
        '
        Me.chkMaxNumSystems.AutoCheck = False
        Me.chkMaxNumSystems.Location = New System.Drawing.Point(8, 96)
        Me.chkMaxNumSystems.Name = "chkMaxNumSystems"
        Me.chkMaxNumSystems.Size = New System.Drawing.Size(204, 16)
        Me.chkMaxNumSystems.TabIndex = 13
        Me.chkMaxNumSystems.Text = "&Maximum Number of Systems:"
        '
        'chkMinNumSignals
        '
        Me.chkMinNumSignals.AutoCheck = False
        Me.chkMinNumSignals.Location = New System.Drawing.Point(8, 72)
        Me.chkMinNumSignals.Name = "chkMinNumSignals"
        Me.chkMinNumSignals.Size = New System.Drawing.Size(204, 16)
        Me.chkMinNumSignals.TabIndex = 11
        Me.chkMinNumSignals.Text = "Minimum Number of &Signals:"
        '
        'chkMinAPR
        '
        Me.chkMinAPR.AutoCheck = False
        Me.chkMinAPR.Location = New System.Drawing.Point(8, 48)
        Me.chkMinAPR.Name = "chkMinAPR"
        Me.chkMinAPR.Size = New System.Drawing.Size(204, 16)
        Me.chkMinAPR.TabIndex = 9
        Me.chkMinAPR.Text = "Minimum Annual &Percentage Rate:"
        '
        'chkMinHitRate
        '
        Me.chkMinHitRate.AutoCheck = False
        Me.chkMinHitRate.Location = New System.Drawing.Point(8, 24)
        Me.chkMinHitRate.Name = "chkMinHitRate"
        Me.chkMinHitRate.Size = New System.Drawing.Size(204, 16)
        Me.chkMinHitRate.TabIndex = 7
        Me.chkMinHitRate.Text = "Minimum Hit &Rate:"
        '
        'fraRankBy
        '
        Me.fraRankBy.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraRankBy.Controls.Add(Me.optRankNone)
        Me.fraRankBy.Controls.Add(Me.optRankProfitPerTrade)
        Me.fraRankBy.Controls.Add(Me.optRankNetProfit)
        Me.fraRankBy.Controls.Add(Me.optRankAPR)
        Me.fraRankBy.Controls.Add(Me.optRankHitRate)
        Me.fraRankBy.Location = New System.Drawing.Point(0, 0)
        Me.fraRankBy.Name = "fraRankBy"
        Me.fraRankBy.Size = New System.Drawing.Size(280, 124)
        Me.fraRankBy.TabIndex = 0
        Me.fraRankBy.TabStop = False
        Me.fraRankBy.Text = "Rank By"
        '
        'optRankNone
        '
        Me.optRankNone.AutoCheck = False
        Me.optRankNone.Location = New System.Drawing.Point(8, 19)
        Me.optRankNone.Name = "optRankNone"
        Me.optRankNone.Size = New System.Drawing.Size(204, 16)
        Me.optRankNone.TabIndex = 1
        Me.optRankNone.Text = "&None"
        '
        'optRankProfitPerTrade
        '
        Me.optRankProfitPerTrade.AutoCheck = False
        Me.optRankProfitPerTrade.Location = New System.Drawing.Point(8, 99)
        Me.optRankProfitPerTrade.Name = "optRankProfitPerTrade"
        Me.optRankProfitPerTrade.Size = New System.Drawing.Size(204, 16)
        Me.optRankProfitPerTrade.TabIndex = 5
        Me.optRankProfitPerTrade.Text = "Profit per &Trade"
        '
        'optRankNetProfit
        '
        Me.optRankNetProfit.AutoCheck = False
        Me.optRankNetProfit.Location = New System.Drawing.Point(8, 79)
        Me.optRankNetProfit.Name = "optRankNetProfit"
        Me.optRankNetProfit.Size = New System.Drawing.Size(204, 16)
        Me.optRankNetProfit.TabIndex = 4
        Me.optRankNetProfit.Text = "&Net Profit"
        '
        'optRankAPR
        '
        Me.optRankAPR.AutoCheck = False
        Me.optRankAPR.Location = New System.Drawing.Point(8, 59)
        Me.optRankAPR.Name = "optRankAPR"
        Me.optRankAPR.Size = New System.Drawing.Size(204, 16)
        Me.optRankAPR.TabIndex = 3
        Me.optRankAPR.Text = "&Annual Percentage Rate"
        '
        'optRankHitRate
        '
        Me.optRankHitRate.AutoCheck = False
        Me.optRankHitRate.Location = New System.Drawing.Point(8, 39)
        Me.optRankHitRate.Name = "optRankHitRate"
        Me.optRankHitRate.Size = New System.Drawing.Size(204, 16)
        Me.optRankHitRate.TabIndex = 2
        Me.optRankHitRate.Text = "&Hit Rate"
        '
        'ctlBlockSystemRanking
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.Controls.Add(Me.fraFilterBy)
        Me.Controls.Add(Me.fraRankBy)
        Me.Name = "ctlBlockSystemRanking"
        Me.Size = New System.Drawing.Size(280, 254)
        Me.fraFilterBy.ResumeLayout(False)
        Me.fraFilterBy.PerformLayout()
        Me.fraRankBy.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents fraFilterBy As System.Windows.Forms.GroupBox
    Friend WithEvents txtMaxNumSystems As System.Windows.Forms.TextBox
    Friend WithEvents txtMinNumSignals As System.Windows.Forms.TextBox
    Friend WithEvents txtMinAPR As System.Windows.Forms.TextBox
    Friend WithEvents txtMinHitRate As System.Windows.Forms.TextBox
    Friend WithEvents chkMaxNumSystems As System.Windows.Forms.CheckBox
    Friend WithEvents chkMinNumSignals As System.Windows.Forms.CheckBox
    Friend WithEvents chkMinAPR As System.Windows.Forms.CheckBox
    Friend WithEvents chkMinHitRate As System.Windows.Forms.CheckBox
    Friend WithEvents fraRankBy As System.Windows.Forms.GroupBox
    Friend WithEvents optRankNetProfit As System.Windows.Forms.RadioButton
    Friend WithEvents optRankAPR As System.Windows.Forms.RadioButton
    Friend WithEvents optRankHitRate As System.Windows.Forms.RadioButton
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents optRankNone As System.Windows.Forms.RadioButton
    Friend WithEvents optRankProfitPerTrade As System.Windows.Forms.RadioButton

End Class
