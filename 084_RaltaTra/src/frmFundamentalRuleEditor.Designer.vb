<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFundamentalRuleEditor
    Inherits EldeLin.frmBase

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Me.CurrentCriteriaRule = Nothing
        Me.AppliedCriteriaRule = Nothing

        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents ctlFundamentalRange As RaltaTra.ctlFundamentalRange
    Friend WithEvents cmdApply As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdAddToLibrary As System.Windows.Forms.Button
    Friend WithEvents txtDescription As System.Windows.Forms.TextBox
    Friend WithEvents grpDescription As System.Windows.Forms.GroupBox
    Friend WithEvents grpCriteriaRule As System.Windows.Forms.GroupBox
    Friend WithEvents cmdSaveNamedRule As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmFundamentalRuleEditor))
        Me.grpDescription = New System.Windows.Forms.GroupBox()
        Me.txtDescription = New System.Windows.Forms.TextBox()
        Me.cmdApply = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.ctlFundamentalRange = New RaltaTra.ctlFundamentalRange()
        Me.grpCriteriaRule = New System.Windows.Forms.GroupBox()
        Me.cmdAddToLibrary = New System.Windows.Forms.Button()
        Me.cmdSaveNamedRule = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.grpDescription.SuspendLayout()
        Me.grpCriteriaRule.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpDescription
        '
        Me.grpDescription.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpDescription.Controls.Add(Me.txtDescription)
        Me.grpDescription.Location = New System.Drawing.Point(4, 242)
        Me.grpDescription.Name = "grpDescription"
        Me.grpDescription.Size = New System.Drawing.Size(384, 68)
        Me.grpDescription.TabIndex = 1
        Me.grpDescription.TabStop = False
        Me.grpDescription.Text = "Description (Optional)"
        '
        'txtDescription
        '
        Me.txtDescription.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDescription.Location = New System.Drawing.Point(8, 20)
        Me.txtDescription.Multiline = True
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.Size = New System.Drawing.Size(368, 40)
        Me.txtDescription.TabIndex = 0
        Me.txtDescription.Text = ""
        '
        'cmdApply
        '
        Me.cmdApply.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdApply.Enabled = False
        Me.cmdApply.Location = New System.Drawing.Point(152, 318)
        Me.cmdApply.Name = "cmdApply"
        Me.cmdApply.TabIndex = 3
        Me.cmdApply.Text = "&Apply"
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.Location = New System.Drawing.Point(312, 318)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.TabIndex = 5
        Me.cmdOK.Text = "&OK"
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(232, 318)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.TabIndex = 4
        Me.cmdCancel.Text = "&Cancel"
        '
        'ctlFundamentalRange
        '
        Me.ctlFundamentalRange.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ctlFundamentalRange.CriteriaRuleType = Editor.Enums.enuCriteriaRuleType.enuFundamentalRangeBoth
        Me.ctlFundamentalRange.Location = New System.Drawing.Point(8, 12)
        Me.ctlFundamentalRange.LowerValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.ctlFundamentalRange.Name = "ctlFundamentalRange"
        Me.ctlFundamentalRange.Size = New System.Drawing.Size(368, 210)
        Me.ctlFundamentalRange.TabIndex = 0
        Me.ctlFundamentalRange.UpperValue = New Decimal(New Integer() {0, 0, 0, 0})
        '
        'grpCriteriaRule
        '
        Me.grpCriteriaRule.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpCriteriaRule.Controls.Add(Me.ctlFundamentalRange)
        Me.grpCriteriaRule.Location = New System.Drawing.Point(4, 8)
        Me.grpCriteriaRule.Name = "grpCriteriaRule"
        Me.grpCriteriaRule.Size = New System.Drawing.Size(380, 226)
        Me.grpCriteriaRule.TabIndex = 0
        Me.grpCriteriaRule.TabStop = False
        Me.grpCriteriaRule.Text = "Define Criteria Rule"
        '
        'cmdAddToLibrary
        '
        Me.cmdAddToLibrary.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdAddToLibrary.Location = New System.Drawing.Point(4, 318)
        Me.cmdAddToLibrary.Name = "cmdAddToLibrary"
        Me.cmdAddToLibrary.Size = New System.Drawing.Size(104, 23)
        Me.cmdAddToLibrary.TabIndex = 2
        Me.cmdAddToLibrary.Text = "&Save To Library"
        '
        'cmdSaveNamedRule
        '
        Me.cmdSaveNamedRule.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdSaveNamedRule.Location = New System.Drawing.Point(312, 318)
        Me.cmdSaveNamedRule.Name = "cmdSaveNamedRule"
        Me.cmdSaveNamedRule.TabIndex = 6
        Me.cmdSaveNamedRule.Text = "Save"
        Me.cmdSaveNamedRule.Visible = False
        '
        'frmFundamentalRuleEditor
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(392, 345)
        Me.Controls.Add(Me.cmdAddToLibrary)
        Me.Controls.Add(Me.grpCriteriaRule)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdApply)
        Me.Controls.Add(Me.grpDescription)
        Me.Controls.Add(Me.cmdSaveNamedRule)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(364, 0)
        Me.Name = "frmFundamentalRuleEditor"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Fundamental Rule Editor"
        Me.grpDescription.ResumeLayout(False)
        Me.grpCriteriaRule.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
