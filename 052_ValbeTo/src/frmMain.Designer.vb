<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.notifyUpdate = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.lblUpdateNotice = New System.Windows.Forms.Label()
        Me.cmdDownload = New System.Windows.Forms.Button()
        Me.lblUpdateVersion = New System.Windows.Forms.Label()
        Me.lblReleaseNotes = New System.Windows.Forms.LinkLabel()
        Me.lblUpdateVersionHeader = New System.Windows.Forms.Label()
        Me.lblLocalVersionHeader = New System.Windows.Forms.Label()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.lblLocalVersion = New System.Windows.Forms.Label()
        Me.ssProgress = New System.Windows.Forms.StatusStrip()
        Me.slProgress = New System.Windows.Forms.ToolStripStatusLabel()
        Me.sbProgress = New System.Windows.Forms.ToolStripProgressBar()
        Me.ttMain = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdInstall = New System.Windows.Forms.Button()
        Me.fraVersionInfo = New System.Windows.Forms.GroupBox()
        Me.ssProgress.SuspendLayout()
        Me.fraVersionInfo.SuspendLayout()
        Me.SuspendLayout()
        '
        'notifyUpdate
        '
        Me.notifyUpdate.Visible = True
        '
        'lblUpdateNotice
        '
        Me.lblUpdateNotice.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblUpdateNotice.Location = New System.Drawing.Point(12, 10)
        Me.lblUpdateNotice.Name = "lblUpdateNotice"
        Me.lblUpdateNotice.Size = New System.Drawing.Size(332, 44)
        Me.lblUpdateNotice.TabIndex = 0
        Me.lblUpdateNotice.Text = "We have detected a new version of our software that you can update to.  Click the" & _
    " 'Download' button below to begin the update process."
        '
        'cmdDownload
        '
        Me.cmdDownload.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdDownload.Location = New System.Drawing.Point(281, 141)
        Me.cmdDownload.Name = "cmdDownload"
        Me.cmdDownload.Size = New System.Drawing.Size(64, 24)
        Me.cmdDownload.TabIndex = 2
        Me.cmdDownload.Text = "Download"
        Me.cmdDownload.UseVisualStyleBackColor = True
        '
        'lblUpdateVersion
        '
        Me.lblUpdateVersion.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblUpdateVersion.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUpdateVersion.Location = New System.Drawing.Point(180, 20)
        Me.lblUpdateVersion.Name = "lblUpdateVersion"
        Me.lblUpdateVersion.Size = New System.Drawing.Size(150, 16)
        Me.lblUpdateVersion.TabIndex = 4
        Me.lblUpdateVersion.Text = "Product Version"
        Me.lblUpdateVersion.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblReleaseNotes
        '
        Me.lblReleaseNotes.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblReleaseNotes.Location = New System.Drawing.Point(8, 145)
        Me.lblReleaseNotes.Name = "lblReleaseNotes"
        Me.lblReleaseNotes.Size = New System.Drawing.Size(88, 16)
        Me.lblReleaseNotes.TabIndex = 0
        Me.lblReleaseNotes.TabStop = True
        Me.lblReleaseNotes.Text = "Release Notes"
        '
        'lblUpdateVersionHeader
        '
        Me.lblUpdateVersionHeader.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUpdateVersionHeader.Location = New System.Drawing.Point(8, 19)
        Me.lblUpdateVersionHeader.Name = "lblUpdateVersionHeader"
        Me.lblUpdateVersionHeader.Size = New System.Drawing.Size(168, 16)
        Me.lblUpdateVersionHeader.TabIndex = 7
        Me.lblUpdateVersionHeader.Text = "Version available for update:"
        '
        'lblLocalVersionHeader
        '
        Me.lblLocalVersionHeader.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLocalVersionHeader.Location = New System.Drawing.Point(8, 39)
        Me.lblLocalVersionHeader.Name = "lblLocalVersionHeader"
        Me.lblLocalVersionHeader.Size = New System.Drawing.Size(168, 16)
        Me.lblLocalVersionHeader.TabIndex = 8
        Me.lblLocalVersionHeader.Text = "Version you have installed:"
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.Location = New System.Drawing.Point(211, 141)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(64, 24)
        Me.cmdCancel.TabIndex = 1
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'lblLocalVersion
        '
        Me.lblLocalVersion.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblLocalVersion.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLocalVersion.Location = New System.Drawing.Point(180, 40)
        Me.lblLocalVersion.Name = "lblLocalVersion"
        Me.lblLocalVersion.Size = New System.Drawing.Size(150, 16)
        Me.lblLocalVersion.TabIndex = 10
        Me.lblLocalVersion.Text = "Product Version"
        Me.lblLocalVersion.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'ssProgress
        '
        Me.ssProgress.AutoSize = False
        Me.ssProgress.GripMargin = New System.Windows.Forms.Padding(0)
        Me.ssProgress.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.slProgress, Me.sbProgress})
        Me.ssProgress.Location = New System.Drawing.Point(0, 174)
        Me.ssProgress.Name = "ssProgress"
        Me.ssProgress.Size = New System.Drawing.Size(355, 20)
        Me.ssProgress.SizingGrip = False
        Me.ssProgress.TabIndex = 11
        '
        'slProgress
        '
        Me.slProgress.AutoSize = False
        Me.slProgress.BorderStyle = System.Windows.Forms.Border3DStyle.Sunken
        Me.slProgress.Margin = New System.Windows.Forms.Padding(0, 4, 0, 0)
        Me.slProgress.Name = "slProgress"
        Me.slProgress.Size = New System.Drawing.Size(243, 16)
        Me.slProgress.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'sbProgress
        '
        Me.sbProgress.Margin = New System.Windows.Forms.Padding(1, 4, 1, 1)
        Me.sbProgress.Name = "sbProgress"
        Me.sbProgress.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        Me.sbProgress.Size = New System.Drawing.Size(108, 15)
        '
        'cmdInstall
        '
        Me.cmdInstall.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdInstall.Location = New System.Drawing.Point(282, 141)
        Me.cmdInstall.Name = "cmdInstall"
        Me.cmdInstall.Size = New System.Drawing.Size(64, 24)
        Me.cmdInstall.TabIndex = 3
        Me.cmdInstall.Text = "Install"
        Me.cmdInstall.UseVisualStyleBackColor = True
        Me.cmdInstall.Visible = False
        '
        'fraVersionInfo
        '
        Me.fraVersionInfo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraVersionInfo.Controls.Add(Me.lblUpdateVersionHeader)
        Me.fraVersionInfo.Controls.Add(Me.lblUpdateVersion)
        Me.fraVersionInfo.Controls.Add(Me.lblLocalVersion)
        Me.fraVersionInfo.Controls.Add(Me.lblLocalVersionHeader)
        Me.fraVersionInfo.Location = New System.Drawing.Point(10, 64)
        Me.fraVersionInfo.Name = "fraVersionInfo"
        Me.fraVersionInfo.Size = New System.Drawing.Size(336, 60)
        Me.fraVersionInfo.TabIndex = 13
        Me.fraVersionInfo.TabStop = False
        Me.fraVersionInfo.Text = "Version Information"
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(355, 194)
        Me.Controls.Add(Me.fraVersionInfo)
        Me.Controls.Add(Me.ssProgress)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.lblReleaseNotes)
        Me.Controls.Add(Me.cmdDownload)
        Me.Controls.Add(Me.lblUpdateNotice)
        Me.Controls.Add(Me.cmdInstall)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "CysaTro Updater"
        Me.ssProgress.ResumeLayout(False)
        Me.ssProgress.PerformLayout()
        Me.fraVersionInfo.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents notifyUpdate As System.Windows.Forms.NotifyIcon
    Friend WithEvents lblUpdateNotice As System.Windows.Forms.Label
    Friend WithEvents cmdDownload As System.Windows.Forms.Button
    Friend WithEvents lblUpdateVersion As System.Windows.Forms.Label
    Friend WithEvents lblReleaseNotes As System.Windows.Forms.LinkLabel
    Friend WithEvents lblUpdateVersionHeader As System.Windows.Forms.Label
    Friend WithEvents lblLocalVersionHeader As System.Windows.Forms.Label
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents lblLocalVersion As System.Windows.Forms.Label
    Friend WithEvents ssProgress As System.Windows.Forms.StatusStrip
    Friend WithEvents slProgress As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents sbProgress As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents ttMain As System.Windows.Forms.ToolTip
    Friend WithEvents cmdInstall As System.Windows.Forms.Button
    Friend WithEvents fraVersionInfo As System.Windows.Forms.GroupBox

End Class
