<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmVALLELIO
#Region "Windows Form Designer generated code "
    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(Disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmVALLELIO))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdView = New System.Windows.Forms.Button
        Me.cmdNeverAskAgain = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmdSubmit = New System.Windows.Forms.Button
        Me.lblProgress = New System.Windows.Forms.Label
        Me.Line1 = New System.Windows.Forms.Label
        Me.lblPrivacy = New System.Windows.Forms.Label
        Me.lblExplanation = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'cmdView
        '
        Me.cmdView.BackColor = System.Drawing.SystemColors.Control
        Me.cmdView.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdView.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdView.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdView.Location = New System.Drawing.Point(280, 368)
        Me.cmdView.Name = "cmdView"
        Me.cmdView.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdView.Size = New System.Drawing.Size(73, 25)
        Me.cmdView.TabIndex = 5
        Me.cmdView.Text = "&View"
        '
        'cmdNeverAskAgain
        '
        Me.cmdNeverAskAgain.BackColor = System.Drawing.SystemColors.Control
        Me.cmdNeverAskAgain.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdNeverAskAgain.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdNeverAskAgain.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdNeverAskAgain.Location = New System.Drawing.Point(8, 368)
        Me.cmdNeverAskAgain.Name = "cmdNeverAskAgain"
        Me.cmdNeverAskAgain.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdNeverAskAgain.Size = New System.Drawing.Size(185, 25)
        Me.cmdNeverAskAgain.TabIndex = 3
        Me.cmdNeverAskAgain.Text = "I &never want to send these files"
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(168, 96)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(89, 33)
        Me.cmdCancel.TabIndex = 2
        Me.cmdCancel.Text = "&Cancel"
        '
        'cmdSubmit
        '
        Me.cmdSubmit.BackColor = System.Drawing.SystemColors.Control
        Me.cmdSubmit.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdSubmit.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdSubmit.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdSubmit.Location = New System.Drawing.Point(264, 96)
        Me.cmdSubmit.Name = "cmdSubmit"
        Me.cmdSubmit.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdSubmit.Size = New System.Drawing.Size(89, 33)
        Me.cmdSubmit.TabIndex = 0
        Me.cmdSubmit.Text = "&Submit"
        '
        'lblProgress
        '
        Me.lblProgress.BackColor = System.Drawing.SystemColors.Control
        Me.lblProgress.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblProgress.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblProgress.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblProgress.Location = New System.Drawing.Point(8, 144)
        Me.lblProgress.Name = "lblProgress"
        Me.lblProgress.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblProgress.Size = New System.Drawing.Size(345, 17)
        Me.lblProgress.TabIndex = 6
        Me.lblProgress.Text = "Progress"
        '
        'Line1
        '
        Me.Line1.BackColor = System.Drawing.SystemColors.WindowText
        Me.Line1.Location = New System.Drawing.Point(8, 176)
        Me.Line1.Name = "Line1"
        Me.Line1.Size = New System.Drawing.Size(344, 1)
        Me.Line1.TabIndex = 7
        '
        'lblPrivacy
        '
        Me.lblPrivacy.BackColor = System.Drawing.SystemColors.Control
        Me.lblPrivacy.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblPrivacy.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPrivacy.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblPrivacy.Location = New System.Drawing.Point(8, 184)
        Me.lblPrivacy.Name = "lblPrivacy"
        Me.lblPrivacy.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblPrivacy.Size = New System.Drawing.Size(345, 169)
        Me.lblPrivacy.TabIndex = 4
        Me.lblPrivacy.Text = "Label1"
        '
        'lblExplanation
        '
        Me.lblExplanation.BackColor = System.Drawing.SystemColors.Control
        Me.lblExplanation.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblExplanation.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblExplanation.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblExplanation.Location = New System.Drawing.Point(8, 8)
        Me.lblExplanation.Name = "lblExplanation"
        Me.lblExplanation.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblExplanation.Size = New System.Drawing.Size(337, 89)
        Me.lblExplanation.TabIndex = 1
        Me.lblExplanation.Text = "Label1"
        '
        'frmVALLELIO
        '
        Me.AcceptButton = Me.cmdSubmit
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(358, 397)
        Me.Controls.Add(Me.cmdView)
        Me.Controls.Add(Me.cmdNeverAskAgain)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdSubmit)
        Me.Controls.Add(Me.lblProgress)
        Me.Controls.Add(Me.Line1)
        Me.Controls.Add(Me.lblPrivacy)
        Me.Controls.Add(Me.lblExplanation)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(4, 23)
        Me.Name = "frmVALLELIO"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "OT Quality Feedback"
        Me.ResumeLayout(False)

    End Sub
    Public ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents cmdView As System.Windows.Forms.Button
    Public WithEvents cmdNeverAskAgain As System.Windows.Forms.Button
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Public WithEvents cmdSubmit As System.Windows.Forms.Button
    Public WithEvents lblProgress As System.Windows.Forms.Label
    Public WithEvents Line1 As System.Windows.Forms.Label
    Public WithEvents lblPrivacy As System.Windows.Forms.Label
    Public WithEvents lblExplanation As System.Windows.Forms.Label
#End Region 
End Class
