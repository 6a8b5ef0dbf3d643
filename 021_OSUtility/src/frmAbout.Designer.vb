<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAbout
#Region "Windows Form Designer generated code "
    <System.Diagnostics.DebuggerNonUserCode()> _
        Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Friend WithEvents lblProductName As System.Windows.Forms.Label
    Friend WithEvents lblReleaseNum As System.Windows.Forms.Label
    Friend WithEvents lblCopyright As System.Windows.Forms.Label
    Friend WithEvents lblEdition As System.Windows.Forms.Label
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAbout))
        Me.lblProductName = New System.Windows.Forms.Label
        Me.lblReleaseNum = New System.Windows.Forms.Label
        Me.lblCopyright = New System.Windows.Forms.Label
        Me.cmdOK = New System.Windows.Forms.Button
        Me.lblEdition = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'lblProductName
        '
        Me.lblProductName.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblProductName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblProductName.Location = New System.Drawing.Point(12, 9)
        Me.lblProductName.Name = "lblProductName"
        Me.lblProductName.Size = New System.Drawing.Size(309, 19)
        Me.lblProductName.TabIndex = 0
        Me.lblProductName.Text = "OmniScanRT"
        Me.lblProductName.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.lblProductName.UseMnemonic = False
        '
        'lblReleaseNum
        '
        Me.lblReleaseNum.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblReleaseNum.Location = New System.Drawing.Point(12, 28)
        Me.lblReleaseNum.Name = "lblReleaseNum"
        Me.lblReleaseNum.Size = New System.Drawing.Size(309, 25)
        Me.lblReleaseNum.TabIndex = 1
        Me.lblReleaseNum.Text = "Release Number"
        Me.lblReleaseNum.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.lblReleaseNum.UseMnemonic = False
        '
        'lblCopyright
        '
        Me.lblCopyright.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblCopyright.Location = New System.Drawing.Point(12, 86)
        Me.lblCopyright.Name = "lblCopyright"
        Me.lblCopyright.Size = New System.Drawing.Size(309, 53)
        Me.lblCopyright.TabIndex = 3
        Me.lblCopyright.Text = "Copyright (c) 2002 Sample Vendor, Inc."
        Me.lblCopyright.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.lblCopyright.UseMnemonic = False
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Location = New System.Drawing.Point(148, 149)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(64, 24)
        Me.cmdOK.TabIndex = 9
        Me.cmdOK.Text = "&OK"
        Me.cmdOK.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblEdition
        '
        Me.lblEdition.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblEdition.Location = New System.Drawing.Point(12, 56)
        Me.lblEdition.Name = "lblEdition"
        Me.lblEdition.Size = New System.Drawing.Size(309, 25)
        Me.lblEdition.TabIndex = 1
        Me.lblEdition.Text = "Edition"
        Me.lblEdition.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.lblEdition.UseMnemonic = False
        '
        'frmAbout
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.ClientSize = New System.Drawing.Size(333, 176)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.lblCopyright)
        Me.Controls.Add(Me.lblEdition)
        Me.Controls.Add(Me.lblReleaseNum)
        Me.Controls.Add(Me.lblProductName)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAbout"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "About OmniScanRT"
        Me.ResumeLayout(False)

    End Sub

#End Region
End Class
