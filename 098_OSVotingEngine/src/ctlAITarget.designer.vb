Partial Class ctlAITarget
    Inherits EldeLin.ctlBase

    'UserControl overrides dispose to clean up the component list.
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
        Me.components = New System.ComponentModel.Container()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.fraTarget = New System.Windows.Forms.GroupBox()
        Me.lblMaxPositions = New System.Windows.Forms.Label()
        Me.txtMaxPositions = New System.Windows.Forms.TextBox()
        Me.lblStDevPenatly = New System.Windows.Forms.Label()
        Me.txtPenaltyMultiplier = New System.Windows.Forms.TextBox()
        Me.chkPenaltyFunction = New System.Windows.Forms.CheckBox()
        Me.txtWeightingCoefficient = New System.Windows.Forms.TextBox()
        Me.chkRecencyWeighting = New System.Windows.Forms.CheckBox()
        Me.cmdShortFormula = New System.Windows.Forms.Button()
        Me.txtVBATargetShort = New System.Windows.Forms.TextBox()
        Me.cmdLongFormula = New System.Windows.Forms.Button()
        Me.txtParameter = New System.Windows.Forms.TextBox()
        Me.panNumberBars = New System.Windows.Forms.Panel()
        Me.txtNumBars = New System.Windows.Forms.TextBox()
        Me.lblNumbars = New System.Windows.Forms.Label()
        Me.cmbFitness = New System.Windows.Forms.ComboBox()
        Me.lblPerformance = New System.Windows.Forms.Label()
        Me.cmbTarget = New System.Windows.Forms.ComboBox()
        Me.lblTarget = New System.Windows.Forms.Label()
        Me.panTerm = New System.Windows.Forms.Panel()
        Me.optTermLong = New System.Windows.Forms.RadioButton()
        Me.optTermMedium = New System.Windows.Forms.RadioButton()
        Me.optTermShort = New System.Windows.Forms.RadioButton()
        Me.txtVBATargetLong = New System.Windows.Forms.TextBox()
        Me.fraTarget.SuspendLayout()
        Me.panNumberBars.SuspendLayout()
        Me.panTerm.SuspendLayout()
        Me.SuspendLayout()
        '
        'fraTarget
        '
        Me.fraTarget.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraTarget.Controls.Add(Me.lblMaxPositions)
        Me.fraTarget.Controls.Add(Me.txtMaxPositions)
        Me.fraTarget.Controls.Add(Me.lblStDevPenatly)
        Me.fraTarget.Controls.Add(Me.txtPenaltyMultiplier)
        Me.fraTarget.Controls.Add(Me.chkPenaltyFunction)
        Me.fraTarget.Controls.Add(Me.txtWeightingCoefficient)
        Me.fraTarget.Controls.Add(Me.chkRecencyWeighting)
        Me.fraTarget.Controls.Add(Me.cmdShortFormula)
        Me.fraTarget.Controls.Add(Me.txtVBATargetShort)
        Me.fraTarget.Controls.Add(Me.cmdLongFormula)
        Me.fraTarget.Controls.Add(Me.txtParameter)
        Me.fraTarget.Controls.Add(Me.panNumberBars)
        Me.fraTarget.Controls.Add(Me.cmbFitness)
        Me.fraTarget.Controls.Add(Me.lblPerformance)
        Me.fraTarget.Controls.Add(Me.cmbTarget)
        Me.fraTarget.Controls.Add(Me.lblTarget)
        Me.fraTarget.Controls.Add(Me.panTerm)
        Me.fraTarget.Controls.Add(Me.txtVBATargetLong)
        Me.fraTarget.Location = New System.Drawing.Point(0, 0)
        Me.fraTarget.Name = "fraTarget"
        Me.fraTarget.Size = New System.Drawing.Size(351, 197)
        Me.fraTarget.TabIndex = 0
        Me.fraTarget.TabStop = False
        Me.fraTarget.Text = "Target Measurement"
        '
        'lblMaxPositions
        '
        Me.lblMaxPositions.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblMaxPositions.AutoSize = True
        Me.lblMaxPositions.Location = New System.Drawing.Point(6, 46)
        Me.lblMaxPositions.Name = "lblMaxPositions"
        Me.lblMaxPositions.Size = New System.Drawing.Size(75, 13)
        Me.lblMaxPositions.TabIndex = 16
        Me.lblMaxPositions.Text = "Max Positions:"
        '
        'txtMaxPositions
        '
        Me.txtMaxPositions.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtMaxPositions.Location = New System.Drawing.Point(7, 64)
        Me.txtMaxPositions.MaxLength = 3
        Me.txtMaxPositions.Name = "txtMaxPositions"
        Me.txtMaxPositions.Size = New System.Drawing.Size(37, 20)
        Me.txtMaxPositions.TabIndex = 15
        Me.txtMaxPositions.Text = "10"
        '
        'lblStDevPenatly
        '
        Me.lblStDevPenatly.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblStDevPenatly.AutoSize = True
        Me.lblStDevPenatly.Location = New System.Drawing.Point(221, 172)
        Me.lblStDevPenatly.Name = "lblStDevPenatly"
        Me.lblStDevPenatly.Size = New System.Drawing.Size(121, 13)
        Me.lblStDevPenatly.TabIndex = 14
        Me.lblStDevPenatly.Text = "% of Standard Deviation"
        '
        'txtPenaltyMultiplier
        '
        Me.txtPenaltyMultiplier.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtPenaltyMultiplier.Location = New System.Drawing.Point(163, 169)
        Me.txtPenaltyMultiplier.MaxLength = 5
        Me.txtPenaltyMultiplier.Name = "txtPenaltyMultiplier"
        Me.txtPenaltyMultiplier.Size = New System.Drawing.Size(54, 20)
        Me.txtPenaltyMultiplier.TabIndex = 13
        Me.txtPenaltyMultiplier.Text = "10"
        '
        'chkPenaltyFunction
        '
        Me.chkPenaltyFunction.AutoSize = True
        Me.chkPenaltyFunction.Location = New System.Drawing.Point(7, 172)
        Me.chkPenaltyFunction.Name = "chkPenaltyFunction"
        Me.chkPenaltyFunction.Size = New System.Drawing.Size(155, 17)
        Me.chkPenaltyFunction.TabIndex = 12
        Me.chkPenaltyFunction.Text = "Subtract a Penalty Equal to"
        Me.chkPenaltyFunction.UseVisualStyleBackColor = True
        '
        'txtWeightingCoefficient
        '
        Me.txtWeightingCoefficient.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtWeightingCoefficient.Location = New System.Drawing.Point(287, 145)
        Me.txtWeightingCoefficient.MaxLength = 5
        Me.txtWeightingCoefficient.Name = "txtWeightingCoefficient"
        Me.txtWeightingCoefficient.Size = New System.Drawing.Size(54, 20)
        Me.txtWeightingCoefficient.TabIndex = 12
        Me.txtWeightingCoefficient.Text = "0.5"
        '
        'chkRecencyWeighting
        '
        Me.chkRecencyWeighting.AutoSize = True
        Me.chkRecencyWeighting.Location = New System.Drawing.Point(7, 149)
        Me.chkRecencyWeighting.Name = "chkRecencyWeighting"
        Me.chkRecencyWeighting.Size = New System.Drawing.Size(237, 17)
        Me.chkRecencyWeighting.TabIndex = 11
        Me.chkRecencyWeighting.Text = "Perform Recency Weighting with Coefficient:"
        Me.chkRecencyWeighting.UseVisualStyleBackColor = True
        '
        'cmdShortFormula
        '
        Me.cmdShortFormula.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdShortFormula.Location = New System.Drawing.Point(73, 64)
        Me.cmdShortFormula.Name = "cmdShortFormula"
        Me.cmdShortFormula.Size = New System.Drawing.Size(89, 23)
        Me.cmdShortFormula.TabIndex = 5
        Me.cmdShortFormula.Text = "Short Formula"
        '
        'txtVBATargetShort
        '
        Me.txtVBATargetShort.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtVBATargetShort.Location = New System.Drawing.Point(163, 65)
        Me.txtVBATargetShort.MaxLength = 100
        Me.txtVBATargetShort.Name = "txtVBATargetShort"
        Me.txtVBATargetShort.Size = New System.Drawing.Size(184, 20)
        Me.txtVBATargetShort.TabIndex = 6
        '
        'cmdLongFormula
        '
        Me.cmdLongFormula.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdLongFormula.Location = New System.Drawing.Point(73, 38)
        Me.cmdLongFormula.Name = "cmdLongFormula"
        Me.cmdLongFormula.Size = New System.Drawing.Size(89, 23)
        Me.cmdLongFormula.TabIndex = 3
        Me.cmdLongFormula.Text = "Long Formula"
        '
        'txtParameter
        '
        Me.txtParameter.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtParameter.Location = New System.Drawing.Point(107, 12)
        Me.txtParameter.MaxLength = 5
        Me.txtParameter.Name = "txtParameter"
        Me.txtParameter.Size = New System.Drawing.Size(54, 20)
        Me.txtParameter.TabIndex = 1
        Me.txtParameter.Text = "20"
        '
        'panNumberBars
        '
        Me.panNumberBars.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.panNumberBars.Controls.Add(Me.txtNumBars)
        Me.panNumberBars.Controls.Add(Me.lblNumbars)
        Me.panNumberBars.Location = New System.Drawing.Point(163, 116)
        Me.panNumberBars.Name = "panNumberBars"
        Me.panNumberBars.Size = New System.Drawing.Size(184, 29)
        Me.panNumberBars.TabIndex = 9
        '
        'txtNumBars
        '
        Me.txtNumBars.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtNumBars.Location = New System.Drawing.Point(124, 4)
        Me.txtNumBars.MaxLength = 5
        Me.txtNumBars.Name = "txtNumBars"
        Me.txtNumBars.Size = New System.Drawing.Size(54, 20)
        Me.txtNumBars.TabIndex = 1
        Me.txtNumBars.Text = "2"
        '
        'lblNumbars
        '
        Me.lblNumbars.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblNumbars.Location = New System.Drawing.Point(14, 8)
        Me.lblNumbars.Name = "lblNumbars"
        Me.lblNumbars.Size = New System.Drawing.Size(104, 16)
        Me.lblNumbars.TabIndex = 0
        Me.lblNumbars.Text = "Number of Bars:"
        '
        'cmbFitness
        '
        Me.cmbFitness.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbFitness.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbFitness.ItemHeight = 13
        Me.cmbFitness.Location = New System.Drawing.Point(163, 12)
        Me.cmbFitness.Name = "cmbFitness"
        Me.cmbFitness.Size = New System.Drawing.Size(184, 21)
        Me.cmbFitness.TabIndex = 2
        '
        'lblPerformance
        '
        Me.lblPerformance.Location = New System.Drawing.Point(4, 14)
        Me.lblPerformance.Name = "lblPerformance"
        Me.lblPerformance.Size = New System.Drawing.Size(64, 16)
        Me.lblPerformance.TabIndex = 0
        Me.lblPerformance.Text = "Fitness:"
        '
        'cmbTarget
        '
        Me.cmbTarget.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbTarget.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTarget.ItemHeight = 13
        Me.cmbTarget.Location = New System.Drawing.Point(163, 91)
        Me.cmbTarget.Name = "cmbTarget"
        Me.cmbTarget.Size = New System.Drawing.Size(184, 21)
        Me.cmbTarget.TabIndex = 8
        '
        'lblTarget
        '
        Me.lblTarget.Location = New System.Drawing.Point(4, 93)
        Me.lblTarget.Name = "lblTarget"
        Me.lblTarget.Size = New System.Drawing.Size(64, 16)
        Me.lblTarget.TabIndex = 7
        Me.lblTarget.Text = "Target:"
        '
        'panTerm
        '
        Me.panTerm.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.panTerm.Controls.Add(Me.optTermLong)
        Me.panTerm.Controls.Add(Me.optTermMedium)
        Me.panTerm.Controls.Add(Me.optTermShort)
        Me.panTerm.Location = New System.Drawing.Point(159, 116)
        Me.panTerm.Name = "panTerm"
        Me.panTerm.Size = New System.Drawing.Size(184, 29)
        Me.panTerm.TabIndex = 10
        '
        'optTermLong
        '
        Me.optTermLong.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.optTermLong.Location = New System.Drawing.Point(136, 4)
        Me.optTermLong.Name = "optTermLong"
        Me.optTermLong.Size = New System.Drawing.Size(52, 16)
        Me.optTermLong.TabIndex = 2
        Me.optTermLong.Text = "&Long"
        '
        'optTermMedium
        '
        Me.optTermMedium.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.optTermMedium.Location = New System.Drawing.Point(64, 4)
        Me.optTermMedium.Name = "optTermMedium"
        Me.optTermMedium.Size = New System.Drawing.Size(70, 16)
        Me.optTermMedium.TabIndex = 0
        Me.optTermMedium.Text = "&Medium"
        '
        'optTermShort
        '
        Me.optTermShort.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.optTermShort.Location = New System.Drawing.Point(4, 4)
        Me.optTermShort.Name = "optTermShort"
        Me.optTermShort.Size = New System.Drawing.Size(52, 16)
        Me.optTermShort.TabIndex = 1
        Me.optTermShort.Text = "&Short"
        '
        'txtVBATargetLong
        '
        Me.txtVBATargetLong.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtVBATargetLong.Location = New System.Drawing.Point(163, 39)
        Me.txtVBATargetLong.MaxLength = 100
        Me.txtVBATargetLong.Name = "txtVBATargetLong"
        Me.txtVBATargetLong.Size = New System.Drawing.Size(184, 20)
        Me.txtVBATargetLong.TabIndex = 4
        '
        'ctlAITarget
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.Controls.Add(Me.fraTarget)
        Me.Name = "ctlAITarget"
        Me.Size = New System.Drawing.Size(354, 200)
        Me.fraTarget.ResumeLayout(False)
        Me.fraTarget.PerformLayout()
        Me.panNumberBars.ResumeLayout(False)
        Me.panNumberBars.PerformLayout()
        Me.panTerm.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents fraTarget As System.Windows.Forms.GroupBox
    Friend WithEvents txtNumBars As System.Windows.Forms.TextBox
    Friend WithEvents lblNumbars As System.Windows.Forms.Label
    Friend WithEvents panNumberBars As System.Windows.Forms.Panel
    Friend WithEvents cmbTarget As System.Windows.Forms.ComboBox
    Friend WithEvents lblPerformance As System.Windows.Forms.Label
    Friend WithEvents cmbFitness As System.Windows.Forms.ComboBox
    Friend WithEvents optTermLong As System.Windows.Forms.RadioButton
    Friend WithEvents optTermMedium As System.Windows.Forms.RadioButton
    Friend WithEvents optTermShort As System.Windows.Forms.RadioButton
    Friend WithEvents panTerm As System.Windows.Forms.Panel
    Friend WithEvents lblTarget As System.Windows.Forms.Label
    Friend WithEvents txtParameter As System.Windows.Forms.TextBox
    Friend WithEvents txtVBATargetLong As System.Windows.Forms.TextBox
    Friend WithEvents cmdLongFormula As System.Windows.Forms.Button
    Friend WithEvents cmdShortFormula As System.Windows.Forms.Button
    Friend WithEvents txtVBATargetShort As System.Windows.Forms.TextBox
    Friend WithEvents txtWeightingCoefficient As System.Windows.Forms.TextBox
    Friend WithEvents chkRecencyWeighting As System.Windows.Forms.CheckBox
    Friend WithEvents lblStDevPenatly As System.Windows.Forms.Label
    Friend WithEvents txtPenaltyMultiplier As System.Windows.Forms.TextBox
    Friend WithEvents chkPenaltyFunction As System.Windows.Forms.CheckBox
    Friend WithEvents lblMaxPositions As System.Windows.Forms.Label
    Friend WithEvents txtMaxPositions As System.Windows.Forms.TextBox
End Class
