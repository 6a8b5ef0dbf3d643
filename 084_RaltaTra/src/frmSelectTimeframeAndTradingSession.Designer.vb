<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSelectTimeframeAndTradingSession
    Inherits System.Windows.Forms.Form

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
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmbTimeframe = New System.Windows.Forms.ComboBox
        Me.lblTimeframe = New System.Windows.Forms.Label
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.optRTH = New System.Windows.Forms.RadioButton
        Me.chkCurrentSessionOnly = New System.Windows.Forms.CheckBox
        Me.optPostMarket = New System.Windows.Forms.RadioButton
        Me.optPreMarket = New System.Windows.Forms.RadioButton
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdOK
        '
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Location = New System.Drawing.Point(110, 174)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(70, 23)
        Me.cmdOK.TabIndex = 0
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(185, 174)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(70, 24)
        Me.cmdCancel.TabIndex = 0
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmbTimeframe
        '
        Me.cmbTimeframe.FormattingEnabled = True
        Me.cmbTimeframe.Location = New System.Drawing.Point(77, 16)
        Me.cmbTimeframe.Name = "cmbTimeframe"
        Me.cmbTimeframe.Size = New System.Drawing.Size(179, 21)
        Me.cmbTimeframe.TabIndex = 1
        '
        'lblTimeframe
        '
        Me.lblTimeframe.AutoSize = True
        Me.lblTimeframe.Location = New System.Drawing.Point(14, 19)
        Me.lblTimeframe.Name = "lblTimeframe"
        Me.lblTimeframe.Size = New System.Drawing.Size(59, 13)
        Me.lblTimeframe.TabIndex = 2
        Me.lblTimeframe.Text = "Timeframe:"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.optRTH)
        Me.GroupBox1.Controls.Add(Me.chkCurrentSessionOnly)
        Me.GroupBox1.Controls.Add(Me.optPostMarket)
        Me.GroupBox1.Controls.Add(Me.optPreMarket)
        Me.GroupBox1.Location = New System.Drawing.Point(9, 43)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(247, 125)
        Me.GroupBox1.TabIndex = 33
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Trading Session"
        '
        'optRTH
        '
        Me.optRTH.AutoSize = True
        Me.optRTH.Location = New System.Drawing.Point(17, 20)
        Me.optRTH.Name = "optRTH"
        Me.optRTH.Size = New System.Drawing.Size(132, 17)
        Me.optRTH.TabIndex = 33
        Me.optRTH.TabStop = True
        Me.optRTH.Text = "Regular Trading Hours"
        Me.optRTH.UseVisualStyleBackColor = True
        '
        'chkCurrentSessionOnly
        '
        Me.chkCurrentSessionOnly.AutoSize = True
        Me.chkCurrentSessionOnly.Location = New System.Drawing.Point(68, 43)
        Me.chkCurrentSessionOnly.Name = "chkCurrentSessionOnly"
        Me.chkCurrentSessionOnly.Size = New System.Drawing.Size(146, 17)
        Me.chkCurrentSessionOnly.TabIndex = 34
        Me.chkCurrentSessionOnly.Text = "Use Current Session Only"
        Me.chkCurrentSessionOnly.UseVisualStyleBackColor = True
        '
        'optPostMarket
        '
        Me.optPostMarket.AutoSize = True
        Me.optPostMarket.Location = New System.Drawing.Point(17, 92)
        Me.optPostMarket.Name = "optPostMarket"
        Me.optPostMarket.Size = New System.Drawing.Size(82, 17)
        Me.optPostMarket.TabIndex = 31
        Me.optPostMarket.TabStop = True
        Me.optPostMarket.Text = "Post-Market"
        Me.optPostMarket.UseVisualStyleBackColor = True
        '
        'optPreMarket
        '
        Me.optPreMarket.AutoSize = True
        Me.optPreMarket.Location = New System.Drawing.Point(17, 66)
        Me.optPreMarket.Name = "optPreMarket"
        Me.optPreMarket.Size = New System.Drawing.Size(77, 17)
        Me.optPreMarket.TabIndex = 32
        Me.optPreMarket.TabStop = True
        Me.optPreMarket.Text = "Pre-Market"
        Me.optPreMarket.UseVisualStyleBackColor = True
        '
        'frmSelectTimeframeAndTradingSession
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(267, 203)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.lblTimeframe)
        Me.Controls.Add(Me.cmbTimeframe)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSelectTimeframeAndTradingSession"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Select Timeframe &Trading Session"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmbTimeframe As System.Windows.Forms.ComboBox
    Friend WithEvents lblTimeframe As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents optRTH As System.Windows.Forms.RadioButton
    Friend WithEvents chkCurrentSessionOnly As System.Windows.Forms.CheckBox
    Friend WithEvents optPostMarket As System.Windows.Forms.RadioButton
    Friend WithEvents optPreMarket As System.Windows.Forms.RadioButton

End Class
