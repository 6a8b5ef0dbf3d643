<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmBlockGAInternaValidation
    Inherits EldeLin.frmBase

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmBlockGAInternaValidation))
        Me.cmbValidationMethod = New System.Windows.Forms.ComboBox()
        Me.txtTrainingPeriodsNumBars = New System.Windows.Forms.TextBox()
        Me.lblValidationMethod = New System.Windows.Forms.Label()
        Me.lblTrainingPeriodsNumBars = New System.Windows.Forms.Label()
        Me.txtNumValidationDataSets = New System.Windows.Forms.TextBox()
        Me.lblNumValidationDataSets = New System.Windows.Forms.Label()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.txtValidationPeriodsNumBars = New System.Windows.Forms.TextBox()
        Me.lblValidationPeriodsNumBars = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'cmbValidationMethod
        '
        Me.cmbValidationMethod.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbValidationMethod.FormattingEnabled = True
        Me.cmbValidationMethod.Location = New System.Drawing.Point(182, 6)
        Me.cmbValidationMethod.Name = "cmbValidationMethod"
        Me.cmbValidationMethod.Size = New System.Drawing.Size(127, 21)
        Me.cmbValidationMethod.TabIndex = 2
        '
        'txtTrainingPeriodsNumBars
        '
        Me.txtTrainingPeriodsNumBars.Location = New System.Drawing.Point(182, 58)
        Me.txtTrainingPeriodsNumBars.Name = "txtTrainingPeriodsNumBars"
        Me.txtTrainingPeriodsNumBars.Size = New System.Drawing.Size(66, 20)
        Me.txtTrainingPeriodsNumBars.TabIndex = 6
        '
        'lblValidationMethod
        '
        Me.lblValidationMethod.AutoSize = True
        Me.lblValidationMethod.Location = New System.Drawing.Point(5, 9)
        Me.lblValidationMethod.Name = "lblValidationMethod"
        Me.lblValidationMethod.Size = New System.Drawing.Size(95, 13)
        Me.lblValidationMethod.TabIndex = 1
        Me.lblValidationMethod.Text = "Validation Method:"
        '
        'lblTrainingPeriodsNumBars
        '
        Me.lblTrainingPeriodsNumBars.AutoSize = True
        Me.lblTrainingPeriodsNumBars.Location = New System.Drawing.Point(5, 61)
        Me.lblTrainingPeriodsNumBars.Name = "lblTrainingPeriodsNumBars"
        Me.lblTrainingPeriodsNumBars.Size = New System.Drawing.Size(135, 13)
        Me.lblTrainingPeriodsNumBars.TabIndex = 5
        Me.lblTrainingPeriodsNumBars.Text = "Training Periods Num Bars:"
        '
        'txtNumValidationDataSets
        '
        Me.txtNumValidationDataSets.Location = New System.Drawing.Point(182, 33)
        Me.txtNumValidationDataSets.Name = "txtNumValidationDataSets"
        Me.txtNumValidationDataSets.Size = New System.Drawing.Size(66, 20)
        Me.txtNumValidationDataSets.TabIndex = 4
        '
        'lblNumValidationDataSets
        '
        Me.lblNumValidationDataSets.AutoSize = True
        Me.lblNumValidationDataSets.Location = New System.Drawing.Point(5, 36)
        Me.lblNumValidationDataSets.Name = "lblNumValidationDataSets"
        Me.lblNumValidationDataSets.Size = New System.Drawing.Size(131, 13)
        Me.lblNumValidationDataSets.TabIndex = 3
        Me.lblNumValidationDataSets.Text = "Num Validation Data Sets:"
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(151, 123)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(76, 27)
        Me.cmdCancel.TabIndex = 9
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(233, 123)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(76, 27)
        Me.cmdOK.TabIndex = 10
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'txtValidationPeriodsNumBars
        '
        Me.txtValidationPeriodsNumBars.Location = New System.Drawing.Point(182, 84)
        Me.txtValidationPeriodsNumBars.Name = "txtValidationPeriodsNumBars"
        Me.txtValidationPeriodsNumBars.Size = New System.Drawing.Size(66, 20)
        Me.txtValidationPeriodsNumBars.TabIndex = 8
        '
        'lblValidationPeriodsNumBars
        '
        Me.lblValidationPeriodsNumBars.AutoSize = True
        Me.lblValidationPeriodsNumBars.Location = New System.Drawing.Point(5, 87)
        Me.lblValidationPeriodsNumBars.Name = "lblValidationPeriodsNumBars"
        Me.lblValidationPeriodsNumBars.Size = New System.Drawing.Size(143, 13)
        Me.lblValidationPeriodsNumBars.TabIndex = 7
        Me.lblValidationPeriodsNumBars.Text = "Validation Periods Num Bars:"
        '
        'frmBlockGAInternaValidation
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(315, 155)
        Me.Controls.Add(Me.txtValidationPeriodsNumBars)
        Me.Controls.Add(Me.lblValidationPeriodsNumBars)
        Me.Controls.Add(Me.cmbValidationMethod)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.txtTrainingPeriodsNumBars)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.lblValidationMethod)
        Me.Controls.Add(Me.lblTrainingPeriodsNumBars)
        Me.Controls.Add(Me.txtNumValidationDataSets)
        Me.Controls.Add(Me.lblNumValidationDataSets)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmBlockGAInternaValidation"
        Me.Text = "frmBlockGAInternaValidation"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmbValidationMethod As System.Windows.Forms.ComboBox
    Friend WithEvents txtTrainingPeriodsNumBars As System.Windows.Forms.TextBox
    Friend WithEvents lblValidationMethod As System.Windows.Forms.Label
    Friend WithEvents lblTrainingPeriodsNumBars As System.Windows.Forms.Label
    Friend WithEvents txtNumValidationDataSets As System.Windows.Forms.TextBox
    Friend WithEvents lblNumValidationDataSets As System.Windows.Forms.Label
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents txtValidationPeriodsNumBars As System.Windows.Forms.TextBox
    Friend WithEvents lblValidationPeriodsNumBars As System.Windows.Forms.Label
End Class
