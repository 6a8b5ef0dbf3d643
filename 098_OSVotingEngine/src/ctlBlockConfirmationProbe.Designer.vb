Partial Class ctlBlockConfirmationProbe
    Inherits EldeLin.ctlBase

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents tdbConfirm As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Private components As System.ComponentModel.IContainer
    Friend WithEvents fraTolerance As System.Windows.Forms.GroupBox
    Friend WithEvents fraConfirmation As System.Windows.Forms.GroupBox
    Friend WithEvents lblToleranceBefore As System.Windows.Forms.Label
    Friend WithEvents lblToleranceAfter As System.Windows.Forms.Label
    Friend WithEvents lblMinSignals As System.Windows.Forms.Label
    Friend WithEvents lblLongs As System.Windows.Forms.Label
    Friend WithEvents lblShorts As System.Windows.Forms.Label
    Friend WithEvents picMinSignals As System.Windows.Forms.PictureBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ctlBlockConfirmationProbe))
        Me.tdbConfirm = New C1.Win.C1TrueDBGrid.C1TrueDBGrid
        Me.lblToleranceBefore = New System.Windows.Forms.Label
        Me.lblToleranceAfter = New System.Windows.Forms.Label
        Me.fraTolerance = New System.Windows.Forms.GroupBox
        Me.fraConfirmation = New System.Windows.Forms.GroupBox
        Me.picMinSignals = New System.Windows.Forms.PictureBox
        Me.lblShorts = New System.Windows.Forms.Label
        Me.lblLongs = New System.Windows.Forms.Label
        Me.lblMinSignals = New System.Windows.Forms.Label
        CType(Me.tdbConfirm, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraTolerance.SuspendLayout()
        Me.fraConfirmation.SuspendLayout()
        CType(Me.picMinSignals, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tdbConfirm
        '
        Me.tdbConfirm.AllowSort = False
        Me.tdbConfirm.AllowVerticalSplit = True
        Me.tdbConfirm.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.tdbConfirm.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.tdbConfirm.FlatStyle = C1.Win.C1TrueDBGrid.FlatModeEnum.Standard
        Me.tdbConfirm.GroupByCaption = "Drag a column header here to group by that column"
        Me.tdbConfirm.Images.Add(CType(resources.GetObject("tdbConfirm.Images"), System.Drawing.Image))
        Me.tdbConfirm.Images.Add(CType(resources.GetObject("tdbConfirm.Images1"), System.Drawing.Image))
        Me.tdbConfirm.Images.Add(CType(resources.GetObject("tdbConfirm.Images2"), System.Drawing.Image))
        Me.tdbConfirm.Location = New System.Drawing.Point(0, 0)
        Me.tdbConfirm.Name = "tdbConfirm"
        Me.tdbConfirm.PreviewInfo.Location = New System.Drawing.Point(0, 0)
        Me.tdbConfirm.PreviewInfo.Size = New System.Drawing.Size(0, 0)
        Me.tdbConfirm.PreviewInfo.ZoomFactor = 75
        Me.tdbConfirm.PrintInfo.PageSettings = CType(resources.GetObject("tdbConfirm.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
        Me.tdbConfirm.RecordSelectors = False
        Me.tdbConfirm.Size = New System.Drawing.Size(416, 168)
        Me.tdbConfirm.TabIndex = 12
        Me.tdbConfirm.PropBag = resources.GetString("tdbConfirm.PropBag")
        '
        'lblToleranceBefore
        '
        Me.lblToleranceBefore.Location = New System.Drawing.Point(16, 24)
        Me.lblToleranceBefore.Name = "lblToleranceBefore"
        Me.lblToleranceBefore.Size = New System.Drawing.Size(112, 16)
        Me.lblToleranceBefore.TabIndex = 13
        Me.lblToleranceBefore.Text = "Before Signal:"
        '
        'lblToleranceAfter
        '
        Me.lblToleranceAfter.Location = New System.Drawing.Point(16, 48)
        Me.lblToleranceAfter.Name = "lblToleranceAfter"
        Me.lblToleranceAfter.Size = New System.Drawing.Size(112, 16)
        Me.lblToleranceAfter.TabIndex = 14
        Me.lblToleranceAfter.Text = "After Signal:"
        '
        'fraTolerance
        '
        Me.fraTolerance.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.fraTolerance.Controls.Add(Me.lblToleranceBefore)
        Me.fraTolerance.Controls.Add(Me.lblToleranceAfter)
        Me.fraTolerance.Location = New System.Drawing.Point(8, 176)
        Me.fraTolerance.Name = "fraTolerance"
        Me.fraTolerance.Size = New System.Drawing.Size(144, 72)
        Me.fraTolerance.TabIndex = 15
        Me.fraTolerance.TabStop = False
        Me.fraTolerance.Text = "Confirmation Tolerance"
        '
        'fraConfirmation
        '
        Me.fraConfirmation.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraConfirmation.Controls.Add(Me.picMinSignals)
        Me.fraConfirmation.Controls.Add(Me.lblShorts)
        Me.fraConfirmation.Controls.Add(Me.lblLongs)
        Me.fraConfirmation.Controls.Add(Me.lblMinSignals)
        Me.fraConfirmation.Location = New System.Drawing.Point(160, 176)
        Me.fraConfirmation.Name = "fraConfirmation"
        Me.fraConfirmation.Size = New System.Drawing.Size(248, 72)
        Me.fraConfirmation.TabIndex = 16
        Me.fraConfirmation.TabStop = False
        Me.fraConfirmation.Text = "Minimum number of Signals"
        '
        'picMinSignals
        '
        Me.picMinSignals.Location = New System.Drawing.Point(16, 24)
        Me.picMinSignals.Name = "picMinSignals"
        Me.picMinSignals.Size = New System.Drawing.Size(16, 16)
        Me.picMinSignals.TabIndex = 19
        Me.picMinSignals.TabStop = False
        '
        'lblShorts
        '
        Me.lblShorts.Location = New System.Drawing.Point(136, 48)
        Me.lblShorts.Name = "lblShorts"
        Me.lblShorts.Size = New System.Drawing.Size(104, 16)
        Me.lblShorts.TabIndex = 2
        Me.lblShorts.Text = "# of Shorts:"
        '
        'lblLongs
        '
        Me.lblLongs.Location = New System.Drawing.Point(8, 48)
        Me.lblLongs.Name = "lblLongs"
        Me.lblLongs.Size = New System.Drawing.Size(120, 16)
        Me.lblLongs.TabIndex = 1
        Me.lblLongs.Text = "# of Longs:"
        '
        'lblMinSignals
        '
        Me.lblMinSignals.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblMinSignals.Location = New System.Drawing.Point(32, 16)
        Me.lblMinSignals.Name = "lblMinSignals"
        Me.lblMinSignals.Size = New System.Drawing.Size(208, 32)
        Me.lblMinSignals.TabIndex = 0
        Me.lblMinSignals.Text = "Minimum # of signals text goes here"
        '
        'ctlBlockConfirmationProbe
        '
        Me.Controls.Add(Me.fraConfirmation)
        Me.Controls.Add(Me.fraTolerance)
        Me.Controls.Add(Me.tdbConfirm)
        Me.Name = "ctlBlockConfirmationProbe"
        Me.Size = New System.Drawing.Size(416, 256)
        CType(Me.tdbConfirm, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraTolerance.ResumeLayout(False)
        Me.fraConfirmation.ResumeLayout(False)
        CType(Me.picMinSignals, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
