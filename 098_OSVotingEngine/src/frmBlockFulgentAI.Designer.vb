<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmBlockFulgentAI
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmBlockFulgentAI))
        Me.chkTrain = New System.Windows.Forms.CheckBox()
        Me.cmdOk = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lstProfiles = New System.Windows.Forms.ComboBox()
        Me.cmdShortFormula = New System.Windows.Forms.Button()
        Me.txtFilterShort = New System.Windows.Forms.TextBox()
        Me.cmdLongFormula = New System.Windows.Forms.Button()
        Me.txtFilterLong = New System.Windows.Forms.TextBox()
        Me.fraFilters = New System.Windows.Forms.GroupBox()
        Me.fraProfile = New System.Windows.Forms.GroupBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.lblBenchmark = New System.Windows.Forms.Label()
        Me.lblVolatility = New System.Windows.Forms.Label()
        Me.lblIndex = New System.Windows.Forms.Label()
        Me.txtBenchmark = New System.Windows.Forms.TextBox()
        Me.txtVolatility = New System.Windows.Forms.TextBox()
        Me.txtIndex = New System.Windows.Forms.TextBox()
        Me.fraExperts = New System.Windows.Forms.GroupBox()
        Me.tdbExperts = New C1.Win.C1TrueDBGrid.C1TrueDBGrid()
        Me.fraMinimumSignalRating = New System.Windows.Forms.GroupBox()
        Me.opt85 = New System.Windows.Forms.RadioButton()
        Me.opt80 = New System.Windows.Forms.RadioButton()
        Me.opt75 = New System.Windows.Forms.RadioButton()
        Me.opt70 = New System.Windows.Forms.RadioButton()
        Me.opt65 = New System.Windows.Forms.RadioButton()
        Me.fraFilters.SuspendLayout()
        Me.fraProfile.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.fraExperts.SuspendLayout()
        CType(Me.tdbExperts, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraMinimumSignalRating.SuspendLayout()
        Me.SuspendLayout()
        '
        'chkTrain
        '
        Me.chkTrain.AutoSize = True
        Me.chkTrain.Location = New System.Drawing.Point(618, 393)
        Me.chkTrain.Margin = New System.Windows.Forms.Padding(6)
        Me.chkTrain.Name = "chkTrain"
        Me.chkTrain.Size = New System.Drawing.Size(93, 29)
        Me.chkTrain.TabIndex = 13
        Me.chkTrain.Text = "Train"
        Me.chkTrain.UseVisualStyleBackColor = True
        Me.chkTrain.Visible = False
        '
        'cmdOk
        '
        Me.cmdOk.Location = New System.Drawing.Point(456, 410)
        Me.cmdOk.Margin = New System.Windows.Forms.Padding(6)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.Size = New System.Drawing.Size(134, 50)
        Me.cmdOk.TabIndex = 18
        Me.cmdOk.Text = "OK"
        Me.cmdOk.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(310, 410)
        Me.cmdCancel.Margin = New System.Windows.Forms.Padding(6)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(134, 50)
        Me.cmdCancel.TabIndex = 17
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(18, 30)
        Me.Label1.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(160, 25)
        Me.Label1.TabIndex = 19
        Me.Label1.Text = "Strategy Name:"
        '
        'lstProfiles
        '
        Me.lstProfiles.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.lstProfiles.FormattingEnabled = True
        Me.lstProfiles.Location = New System.Drawing.Point(304, 23)
        Me.lstProfiles.Margin = New System.Windows.Forms.Padding(6)
        Me.lstProfiles.Name = "lstProfiles"
        Me.lstProfiles.Size = New System.Drawing.Size(276, 33)
        Me.lstProfiles.TabIndex = 20
        '
        'cmdShortFormula
        '
        Me.cmdShortFormula.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdShortFormula.Location = New System.Drawing.Point(9, 76)
        Me.cmdShortFormula.Margin = New System.Windows.Forms.Padding(6)
        Me.cmdShortFormula.Name = "cmdShortFormula"
        Me.cmdShortFormula.Size = New System.Drawing.Size(253, 46)
        Me.cmdShortFormula.TabIndex = 23
        Me.cmdShortFormula.Text = "Short Filter Formula"
        '
        'txtFilterShort
        '
        Me.txtFilterShort.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtFilterShort.Location = New System.Drawing.Point(304, 84)
        Me.txtFilterShort.Margin = New System.Windows.Forms.Padding(6)
        Me.txtFilterShort.MaxLength = 100
        Me.txtFilterShort.Name = "txtFilterShort"
        Me.txtFilterShort.Size = New System.Drawing.Size(276, 31)
        Me.txtFilterShort.TabIndex = 24
        '
        'cmdLongFormula
        '
        Me.cmdLongFormula.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdLongFormula.Location = New System.Drawing.Point(9, 25)
        Me.cmdLongFormula.Margin = New System.Windows.Forms.Padding(6)
        Me.cmdLongFormula.Name = "cmdLongFormula"
        Me.cmdLongFormula.Size = New System.Drawing.Size(253, 46)
        Me.cmdLongFormula.TabIndex = 21
        Me.cmdLongFormula.Text = "Long Filter Formula"
        '
        'txtFilterLong
        '
        Me.txtFilterLong.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtFilterLong.Location = New System.Drawing.Point(304, 33)
        Me.txtFilterLong.Margin = New System.Windows.Forms.Padding(6)
        Me.txtFilterLong.MaxLength = 100
        Me.txtFilterLong.Name = "txtFilterLong"
        Me.txtFilterLong.Size = New System.Drawing.Size(276, 31)
        Me.txtFilterLong.TabIndex = 22
        '
        'fraFilters
        '
        Me.fraFilters.Controls.Add(Me.cmdShortFormula)
        Me.fraFilters.Controls.Add(Me.txtFilterLong)
        Me.fraFilters.Controls.Add(Me.txtFilterShort)
        Me.fraFilters.Controls.Add(Me.cmdLongFormula)
        Me.fraFilters.Location = New System.Drawing.Point(609, 83)
        Me.fraFilters.Name = "fraFilters"
        Me.fraFilters.Size = New System.Drawing.Size(595, 140)
        Me.fraFilters.TabIndex = 25
        Me.fraFilters.TabStop = False
        Me.fraFilters.Text = "Data Collection Filters"
        Me.fraFilters.Visible = False
        '
        'fraProfile
        '
        Me.fraProfile.Controls.Add(Me.lstProfiles)
        Me.fraProfile.Controls.Add(Me.Label1)
        Me.fraProfile.Location = New System.Drawing.Point(6, 8)
        Me.fraProfile.Name = "fraProfile"
        Me.fraProfile.Size = New System.Drawing.Size(595, 70)
        Me.fraProfile.TabIndex = 26
        Me.fraProfile.TabStop = False
        Me.fraProfile.Text = "Strategy"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.lblBenchmark)
        Me.GroupBox1.Controls.Add(Me.lblVolatility)
        Me.GroupBox1.Controls.Add(Me.lblIndex)
        Me.GroupBox1.Controls.Add(Me.txtBenchmark)
        Me.GroupBox1.Controls.Add(Me.txtVolatility)
        Me.GroupBox1.Controls.Add(Me.txtIndex)
        Me.GroupBox1.Location = New System.Drawing.Point(609, 229)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(595, 147)
        Me.GroupBox1.TabIndex = 27
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Reference Symbols"
        Me.GroupBox1.Visible = False
        '
        'lblBenchmark
        '
        Me.lblBenchmark.AutoSize = True
        Me.lblBenchmark.Location = New System.Drawing.Point(19, 109)
        Me.lblBenchmark.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.lblBenchmark.Name = "lblBenchmark"
        Me.lblBenchmark.Size = New System.Drawing.Size(126, 25)
        Me.lblBenchmark.TabIndex = 28
        Me.lblBenchmark.Text = "Benchmark:"
        '
        'lblVolatility
        '
        Me.lblVolatility.AutoSize = True
        Me.lblVolatility.Location = New System.Drawing.Point(18, 70)
        Me.lblVolatility.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.lblVolatility.Name = "lblVolatility"
        Me.lblVolatility.Size = New System.Drawing.Size(99, 25)
        Me.lblVolatility.TabIndex = 27
        Me.lblVolatility.Text = "Volatility:"
        '
        'lblIndex
        '
        Me.lblIndex.AutoSize = True
        Me.lblIndex.Location = New System.Drawing.Point(18, 30)
        Me.lblIndex.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.lblIndex.Name = "lblIndex"
        Me.lblIndex.Size = New System.Drawing.Size(70, 25)
        Me.lblIndex.TabIndex = 26
        Me.lblIndex.Text = "Index:"
        '
        'txtBenchmark
        '
        Me.txtBenchmark.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtBenchmark.Location = New System.Drawing.Point(304, 106)
        Me.txtBenchmark.Margin = New System.Windows.Forms.Padding(6)
        Me.txtBenchmark.MaxLength = 100
        Me.txtBenchmark.Name = "txtBenchmark"
        Me.txtBenchmark.Size = New System.Drawing.Size(130, 31)
        Me.txtBenchmark.TabIndex = 25
        Me.txtBenchmark.Text = "SPY"
        Me.txtBenchmark.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txtVolatility
        '
        Me.txtVolatility.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtVolatility.Location = New System.Drawing.Point(304, 67)
        Me.txtVolatility.Margin = New System.Windows.Forms.Padding(6)
        Me.txtVolatility.MaxLength = 100
        Me.txtVolatility.Name = "txtVolatility"
        Me.txtVolatility.Size = New System.Drawing.Size(130, 31)
        Me.txtVolatility.TabIndex = 24
        Me.txtVolatility.Text = "$VIX"
        Me.txtVolatility.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txtIndex
        '
        Me.txtIndex.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtIndex.Location = New System.Drawing.Point(304, 24)
        Me.txtIndex.Margin = New System.Windows.Forms.Padding(6)
        Me.txtIndex.MaxLength = 100
        Me.txtIndex.Name = "txtIndex"
        Me.txtIndex.Size = New System.Drawing.Size(130, 31)
        Me.txtIndex.TabIndex = 23
        Me.txtIndex.Text = "$SPX"
        Me.txtIndex.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'fraExperts
        '
        Me.fraExperts.Controls.Add(Me.tdbExperts)
        Me.fraExperts.Location = New System.Drawing.Point(6, 84)
        Me.fraExperts.Name = "fraExperts"
        Me.fraExperts.Size = New System.Drawing.Size(595, 223)
        Me.fraExperts.TabIndex = 28
        Me.fraExperts.TabStop = False
        Me.fraExperts.Text = "Experts"
        '
        'tdbExperts
        '
        Me.tdbExperts.AllowColMove = False
        Me.tdbExperts.AllowRowSelect = False
        Me.tdbExperts.AllowRowSizing = C1.Win.C1TrueDBGrid.RowSizingEnum.None
        Me.tdbExperts.AllowSort = False
        Me.tdbExperts.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.tdbExperts.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.tdbExperts.ExtendRightColumn = True
        Me.tdbExperts.FlatStyle = C1.Win.C1TrueDBGrid.FlatModeEnum.Standard
        Me.tdbExperts.GroupByCaption = "Drag a column header here to group by that column"
        Me.tdbExperts.Images.Add(CType(resources.GetObject("tdbExperts.Images"), System.Drawing.Image))
        Me.tdbExperts.Location = New System.Drawing.Point(9, 36)
        Me.tdbExperts.Margin = New System.Windows.Forms.Padding(6)
        Me.tdbExperts.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.HighlightRow
        Me.tdbExperts.MultiSelect = C1.Win.C1TrueDBGrid.MultiSelectEnum.None
        Me.tdbExperts.Name = "tdbExperts"
        Me.tdbExperts.PreviewInfo.Location = New System.Drawing.Point(0, 0)
        Me.tdbExperts.PreviewInfo.Size = New System.Drawing.Size(0, 0)
        Me.tdbExperts.PreviewInfo.ZoomFactor = 75.0R
        Me.tdbExperts.PrintInfo.PageSettings = CType(resources.GetObject("tdbExperts.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
        Me.tdbExperts.RecordSelectors = False
        Me.tdbExperts.Size = New System.Drawing.Size(575, 178)
        Me.tdbExperts.TabIndex = 2
        Me.tdbExperts.PropBag = resources.GetString("tdbExperts.PropBag")
        '
        'fraMinimumSignalRating
        '
        Me.fraMinimumSignalRating.Controls.Add(Me.opt85)
        Me.fraMinimumSignalRating.Controls.Add(Me.opt80)
        Me.fraMinimumSignalRating.Controls.Add(Me.opt75)
        Me.fraMinimumSignalRating.Controls.Add(Me.opt70)
        Me.fraMinimumSignalRating.Controls.Add(Me.opt65)
        Me.fraMinimumSignalRating.Location = New System.Drawing.Point(6, 315)
        Me.fraMinimumSignalRating.Name = "fraMinimumSignalRating"
        Me.fraMinimumSignalRating.Size = New System.Drawing.Size(594, 75)
        Me.fraMinimumSignalRating.TabIndex = 29
        Me.fraMinimumSignalRating.TabStop = False
        Me.fraMinimumSignalRating.Text = "Minimum Signal Rating"
        '
        'opt85
        '
        Me.opt85.AutoSize = True
        Me.opt85.Location = New System.Drawing.Point(501, 30)
        Me.opt85.Name = "opt85"
        Me.opt85.Size = New System.Drawing.Size(79, 29)
        Me.opt85.TabIndex = 4
        Me.opt85.TabStop = True
        Me.opt85.Text = "85+"
        Me.opt85.UseVisualStyleBackColor = True
        '
        'opt80
        '
        Me.opt80.AutoSize = True
        Me.opt80.Location = New System.Drawing.Point(377, 30)
        Me.opt80.Name = "opt80"
        Me.opt80.Size = New System.Drawing.Size(79, 29)
        Me.opt80.TabIndex = 3
        Me.opt80.TabStop = True
        Me.opt80.Text = "80+"
        Me.opt80.UseVisualStyleBackColor = True
        '
        'opt75
        '
        Me.opt75.AutoSize = True
        Me.opt75.Location = New System.Drawing.Point(253, 30)
        Me.opt75.Name = "opt75"
        Me.opt75.Size = New System.Drawing.Size(79, 29)
        Me.opt75.TabIndex = 2
        Me.opt75.TabStop = True
        Me.opt75.Text = "75+"
        Me.opt75.UseVisualStyleBackColor = True
        '
        'opt70
        '
        Me.opt70.AutoSize = True
        Me.opt70.Location = New System.Drawing.Point(129, 30)
        Me.opt70.Name = "opt70"
        Me.opt70.Size = New System.Drawing.Size(79, 29)
        Me.opt70.TabIndex = 1
        Me.opt70.TabStop = True
        Me.opt70.Text = "70+"
        Me.opt70.UseVisualStyleBackColor = True
        '
        'opt65
        '
        Me.opt65.AutoSize = True
        Me.opt65.Checked = True
        Me.opt65.Location = New System.Drawing.Point(5, 30)
        Me.opt65.Name = "opt65"
        Me.opt65.Size = New System.Drawing.Size(79, 29)
        Me.opt65.TabIndex = 0
        Me.opt65.TabStop = True
        Me.opt65.Text = "65+"
        Me.opt65.UseVisualStyleBackColor = True
        '
        'frmBlockFulgentAI
        '
        Me.AcceptButton = Me.cmdOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(12.0!, 25.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(609, 468)
        Me.Controls.Add(Me.fraMinimumSignalRating)
        Me.Controls.Add(Me.fraExperts)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.fraProfile)
        Me.Controls.Add(Me.fraFilters)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.chkTrain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(6)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmBlockFulgentAI"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Fulgent AI Settings"
        Me.fraFilters.ResumeLayout(False)
        Me.fraFilters.PerformLayout()
        Me.fraProfile.ResumeLayout(False)
        Me.fraProfile.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.fraExperts.ResumeLayout(False)
        CType(Me.tdbExperts, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraMinimumSignalRating.ResumeLayout(False)
        Me.fraMinimumSignalRating.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents chkTrain As System.Windows.Forms.CheckBox
    Friend WithEvents cmdOk As Button
    Friend WithEvents cmdCancel As Button
    Friend WithEvents Label1 As Label
    Friend WithEvents lstProfiles As ComboBox
    Friend WithEvents cmdShortFormula As Button
    Friend WithEvents txtFilterShort As System.Windows.Forms.TextBox
    Friend WithEvents cmdLongFormula As Button
    Friend WithEvents txtFilterLong As System.Windows.Forms.TextBox
    Friend WithEvents fraFilters As System.Windows.Forms.GroupBox
    Friend WithEvents fraProfile As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents lblBenchmark As Label
    Friend WithEvents lblVolatility As Label
    Friend WithEvents lblIndex As Label
    Friend WithEvents txtBenchmark As TextBox
    Friend WithEvents txtVolatility As TextBox
    Friend WithEvents txtIndex As TextBox
    Friend WithEvents fraExperts As GroupBox
    Friend WithEvents tdbExperts As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Friend WithEvents fraMinimumSignalRating As GroupBox
    Friend WithEvents opt85 As RadioButton
    Friend WithEvents opt80 As RadioButton
    Friend WithEvents opt75 As RadioButton
    Friend WithEvents opt70 As RadioButton
    Friend WithEvents opt65 As RadioButton
End Class
