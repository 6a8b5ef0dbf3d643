Partial Class frmBlockScoringProbe
    Inherits EldeLin.frmBase

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents pnlOK As System.Windows.Forms.Panel
    Friend WithEvents fraInformation As System.Windows.Forms.GroupBox
    Friend WithEvents lblInformation As System.Windows.Forms.Label
    Friend WithEvents lblCutOff As System.Windows.Forms.Label
    Friend WithEvents picFilterSignal As System.Windows.Forms.PictureBox
    Friend WithEvents tdbInputs As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Friend WithEvents fraTarget As System.Windows.Forms.GroupBox
    Friend WithEvents lblTarget As System.Windows.Forms.Label
    Friend WithEvents lblTargetInfo As System.Windows.Forms.Label
    Friend WithEvents lblCalculation As System.Windows.Forms.Label
    Friend WithEvents lblPrediction As System.Windows.Forms.Label
    Friend WithEvents lblActual As System.Windows.Forms.Label
    Friend WithEvents lblError As System.Windows.Forms.Label
    Friend WithEvents lblActualScore As System.Windows.Forms.Label
    Friend WithEvents fraNNScore As System.Windows.Forms.GroupBox
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmBlockScoringProbe))
        Me.cmdOK = New System.Windows.Forms.Button
        Me.pnlOK = New System.Windows.Forms.Panel
        Me.fraInformation = New System.Windows.Forms.GroupBox
        Me.lblInformation = New System.Windows.Forms.Label
        Me.fraNNScore = New System.Windows.Forms.GroupBox
        Me.picFilterSignal = New System.Windows.Forms.PictureBox
        Me.lblCutOff = New System.Windows.Forms.Label
        Me.tdbInputs = New C1.Win.C1TrueDBGrid.C1TrueDBGrid
        Me.fraTarget = New System.Windows.Forms.GroupBox
        Me.lblActualScore = New System.Windows.Forms.Label
        Me.lblError = New System.Windows.Forms.Label
        Me.lblActual = New System.Windows.Forms.Label
        Me.lblPrediction = New System.Windows.Forms.Label
        Me.lblTarget = New System.Windows.Forms.Label
        Me.lblCalculation = New System.Windows.Forms.Label
        Me.lblTargetInfo = New System.Windows.Forms.Label
        Me.pnlOK.SuspendLayout()
        Me.fraInformation.SuspendLayout()
        Me.fraNNScore.SuspendLayout()
        CType(Me.picFilterSignal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tdbInputs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraTarget.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.Location = New System.Drawing.Point(504, 10)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(64, 24)
        Me.cmdOK.TabIndex = 0
        Me.cmdOK.Text = "&OK"
        '
        'pnlOK
        '
        Me.pnlOK.Controls.Add(Me.cmdOK)
        Me.pnlOK.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlOK.Location = New System.Drawing.Point(0, 441)
        Me.pnlOK.Name = "pnlOK"
        Me.pnlOK.Size = New System.Drawing.Size(572, 40)
        Me.pnlOK.TabIndex = 0
        '
        'fraInformation
        '
        Me.fraInformation.Controls.Add(Me.lblInformation)
        Me.fraInformation.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.fraInformation.Location = New System.Drawing.Point(0, 253)
        Me.fraInformation.Name = "fraInformation"
        Me.fraInformation.Size = New System.Drawing.Size(572, 188)
        Me.fraInformation.TabIndex = 3
        Me.fraInformation.TabStop = False
        Me.fraInformation.Text = "Neural Network Information"
        '
        'lblInformation
        '
        Me.lblInformation.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblInformation.Location = New System.Drawing.Point(8, 16)
        Me.lblInformation.Name = "lblInformation"
        Me.lblInformation.Size = New System.Drawing.Size(556, 164)
        Me.lblInformation.TabIndex = 0
        '
        'fraNNScore
        '
        Me.fraNNScore.Controls.Add(Me.picFilterSignal)
        Me.fraNNScore.Controls.Add(Me.lblCutOff)
        Me.fraNNScore.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.fraNNScore.Location = New System.Drawing.Point(0, 201)
        Me.fraNNScore.Name = "fraNNScore"
        Me.fraNNScore.Size = New System.Drawing.Size(572, 52)
        Me.fraNNScore.TabIndex = 2
        Me.fraNNScore.TabStop = False
        Me.fraNNScore.Text = "Neural Network Score"
        '
        'picFilterSignal
        '
        Me.picFilterSignal.Location = New System.Drawing.Point(8, 24)
        Me.picFilterSignal.Name = "picFilterSignal"
        Me.picFilterSignal.Size = New System.Drawing.Size(16, 16)
        Me.picFilterSignal.TabIndex = 20
        Me.picFilterSignal.TabStop = False
        '
        'lblCutOff
        '
        Me.lblCutOff.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblCutOff.Location = New System.Drawing.Point(32, 24)
        Me.lblCutOff.Name = "lblCutOff"
        Me.lblCutOff.Size = New System.Drawing.Size(532, 20)
        Me.lblCutOff.TabIndex = 1
        '
        'tdbInputs
        '
        Me.tdbInputs.AllowColMove = False
        Me.tdbInputs.AllowColSelect = False
        Me.tdbInputs.AllowRowSelect = False
        Me.tdbInputs.AllowRowSizing = C1.Win.C1TrueDBGrid.RowSizingEnum.None
        Me.tdbInputs.AllowSort = False
        Me.tdbInputs.AllowUpdate = False
        Me.tdbInputs.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tdbInputs.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.tdbInputs.DirectionAfterEnter = C1.Win.C1TrueDBGrid.DirectionAfterEnterEnum.MoveDown
        Me.tdbInputs.ExtendRightColumn = True
        Me.tdbInputs.FlatStyle = C1.Win.C1TrueDBGrid.FlatModeEnum.Standard
        Me.tdbInputs.GroupByCaption = "Drag a column header here to group by that column"
        Me.tdbInputs.Images.Add(CType(resources.GetObject("tdbInputs.Images"), System.Drawing.Image))
        Me.tdbInputs.Location = New System.Drawing.Point(4, 4)
        Me.tdbInputs.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.HighlightRow
        Me.tdbInputs.MultiSelect = C1.Win.C1TrueDBGrid.MultiSelectEnum.Simple
        Me.tdbInputs.Name = "tdbInputs"
        Me.tdbInputs.PreviewInfo.Location = New System.Drawing.Point(0, 0)
        Me.tdbInputs.PreviewInfo.Size = New System.Drawing.Size(0, 0)
        Me.tdbInputs.PreviewInfo.ZoomFactor = 75
        Me.tdbInputs.PrintInfo.PageSettings = CType(resources.GetObject("tdbInputs.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
        Me.tdbInputs.RecordSelectors = False
        Me.tdbInputs.Size = New System.Drawing.Size(384, 189)
        Me.tdbInputs.TabIndex = 0
        Me.tdbInputs.Text = "c"
        Me.tdbInputs.WrapCellPointer = True
        Me.tdbInputs.PropBag = resources.GetString("tdbInputs.PropBag")
        '
        'fraTarget
        '
        Me.fraTarget.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraTarget.Controls.Add(Me.lblActualScore)
        Me.fraTarget.Controls.Add(Me.lblError)
        Me.fraTarget.Controls.Add(Me.lblActual)
        Me.fraTarget.Controls.Add(Me.lblPrediction)
        Me.fraTarget.Controls.Add(Me.lblTarget)
        Me.fraTarget.Controls.Add(Me.lblCalculation)
        Me.fraTarget.Controls.Add(Me.lblTargetInfo)
        Me.fraTarget.Location = New System.Drawing.Point(392, 0)
        Me.fraTarget.Name = "fraTarget"
        Me.fraTarget.Size = New System.Drawing.Size(179, 193)
        Me.fraTarget.TabIndex = 1
        Me.fraTarget.TabStop = False
        Me.fraTarget.Text = "Target Measurement"
        '
        'lblActualScore
        '
        Me.lblActualScore.Location = New System.Drawing.Point(8, 144)
        Me.lblActualScore.Name = "lblActualScore"
        Me.lblActualScore.Size = New System.Drawing.Size(160, 16)
        Me.lblActualScore.TabIndex = 56
        Me.lblActualScore.Text = "Actual Score:"
        '
        'lblError
        '
        Me.lblError.Location = New System.Drawing.Point(8, 168)
        Me.lblError.Name = "lblError"
        Me.lblError.Size = New System.Drawing.Size(160, 16)
        Me.lblError.TabIndex = 55
        Me.lblError.Text = "Score Error:"
        '
        'lblActual
        '
        Me.lblActual.Location = New System.Drawing.Point(8, 120)
        Me.lblActual.Name = "lblActual"
        Me.lblActual.Size = New System.Drawing.Size(160, 16)
        Me.lblActual.TabIndex = 54
        Me.lblActual.Text = "Actual Value:"
        '
        'lblPrediction
        '
        Me.lblPrediction.Location = New System.Drawing.Point(8, 96)
        Me.lblPrediction.Name = "lblPrediction"
        Me.lblPrediction.Size = New System.Drawing.Size(160, 16)
        Me.lblPrediction.TabIndex = 53
        Me.lblPrediction.Text = "Predicted Value:"
        '
        'lblTarget
        '
        Me.lblTarget.Location = New System.Drawing.Point(8, 48)
        Me.lblTarget.Name = "lblTarget"
        Me.lblTarget.Size = New System.Drawing.Size(160, 16)
        Me.lblTarget.TabIndex = 52
        Me.lblTarget.Text = "Target:"
        '
        'lblCalculation
        '
        Me.lblCalculation.Location = New System.Drawing.Point(8, 24)
        Me.lblCalculation.Name = "lblCalculation"
        Me.lblCalculation.Size = New System.Drawing.Size(160, 16)
        Me.lblCalculation.TabIndex = 0
        Me.lblCalculation.Text = "Calculation:"
        '
        'lblTargetInfo
        '
        Me.lblTargetInfo.Location = New System.Drawing.Point(8, 72)
        Me.lblTargetInfo.Name = "lblTargetInfo"
        Me.lblTargetInfo.Size = New System.Drawing.Size(160, 16)
        Me.lblTargetInfo.TabIndex = 0
        Me.lblTargetInfo.Text = "Target Information"
        '
        'frmBlockScoringProbe
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.ClientSize = New System.Drawing.Size(572, 481)
        Me.Controls.Add(Me.fraTarget)
        Me.Controls.Add(Me.tdbInputs)
        Me.Controls.Add(Me.fraNNScore)
        Me.Controls.Add(Me.fraInformation)
        Me.Controls.Add(Me.pnlOK)
        Me.MinimumSize = New System.Drawing.Size(320, 508)
        Me.Name = "frmBlockScoringProbe"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "NN Score Probe"
        Me.pnlOK.ResumeLayout(False)
        Me.fraInformation.ResumeLayout(False)
        Me.fraNNScore.ResumeLayout(False)
        CType(Me.picFilterSignal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tdbInputs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraTarget.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
