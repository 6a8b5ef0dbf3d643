<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmNNRun
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents lblEpoch As System.Windows.Forms.Label
    Friend WithEvents lblCertainty As System.Windows.Forms.Label
    Friend WithEvents pbEpochs As System.Windows.Forms.ProgressBar
    Public WithEvents cmdStop As System.Windows.Forms.Button
    Public WithEvents cmdClose As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.lblEpoch = New System.Windows.Forms.Label()
        Me.lblCertainty = New System.Windows.Forms.Label()
        Me.pbEpochs = New System.Windows.Forms.ProgressBar()
        Me.cmdStop = New System.Windows.Forms.Button()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblStatus
        '
        Me.lblStatus.Location = New System.Drawing.Point(12, 12)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(360, 32)
        '
        'lblEpoch
        '
        Me.lblEpoch.Location = New System.Drawing.Point(12, 50)
        Me.lblEpoch.Name = "lblEpoch"
        Me.lblEpoch.Size = New System.Drawing.Size(360, 16)
        '
        'lblCertainty
        '
        Me.lblCertainty.Location = New System.Drawing.Point(12, 70)
        Me.lblCertainty.Name = "lblCertainty"
        Me.lblCertainty.Size = New System.Drawing.Size(360, 16)
        '
        'pbEpochs
        '
        Me.pbEpochs.Location = New System.Drawing.Point(12, 94)
        Me.pbEpochs.Name = "pbEpochs"
        Me.pbEpochs.Size = New System.Drawing.Size(360, 18)
        '
        'cmdStop
        '
        Me.cmdStop.Location = New System.Drawing.Point(216, 124)
        Me.cmdStop.Name = "cmdStop"
        Me.cmdStop.Size = New System.Drawing.Size(75, 24)
        Me.cmdStop.TabIndex = 0
        Me.cmdStop.Text = "Stop"
        '
        'cmdClose
        '
        Me.cmdClose.Enabled = False
        Me.cmdClose.Location = New System.Drawing.Point(297, 124)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(75, 24)
        Me.cmdClose.TabIndex = 1
        Me.cmdClose.Text = "Close"
        '
        'frmNNRun
        '
        Me.ClientSize = New System.Drawing.Size(384, 160)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.lblEpoch)
        Me.Controls.Add(Me.lblCertainty)
        Me.Controls.Add(Me.pbEpochs)
        Me.Controls.Add(Me.cmdStop)
        Me.Controls.Add(Me.cmdClose)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmNNRun"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Neural Network Training"
        Me.ResumeLayout(False)
    End Sub

End Class
