<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmBlockConsensus
    Inherits EldeLin.frmBase

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents cmdEditSettings As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents fraMatrixInfo As System.Windows.Forms.GroupBox
    Public WithEvents fraFitnessResults As System.Windows.Forms.GroupBox
    Friend WithEvents lblInformationShort As System.Windows.Forms.Label
    Friend WithEvents lblInformationLong As System.Windows.Forms.Label
    Friend WithEvents fraFilter As System.Windows.Forms.GroupBox
    Friend WithEvents lblCutoff As System.Windows.Forms.Label
    Friend WithEvents lblctlCurvePlot1 As System.Windows.Forms.Label
    Friend WithEvents lblctlAIEditor As System.Windows.Forms.Label
    Friend WithEvents cmdAnalyze As System.Windows.Forms.Button
    Friend WithEvents lstSymbol As System.Windows.Forms.ComboBox
    Friend WithEvents fraSymbol As System.Windows.Forms.GroupBox
    Friend WithEvents lblSymbol As System.Windows.Forms.Label
    Friend WithEvents lstFilterType As System.Windows.Forms.ComboBox
    Friend WithEvents lblGreater As System.Windows.Forms.Label
    Friend WithEvents lblShortCutoff As System.Windows.Forms.Label
    Friend WithEvents lblLongCutoff As System.Windows.Forms.Label
    Public WithEvents txtShortCutoff As System.Windows.Forms.TextBox
    Friend WithEvents txtLongCutoff As System.Windows.Forms.TextBox
    Friend WithEvents cmdDeleteLog As System.Windows.Forms.Button
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.cmdEditSettings = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmdOK = New System.Windows.Forms.Button
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.fraMatrixInfo = New System.Windows.Forms.GroupBox
        Me.fraFitnessResults = New System.Windows.Forms.GroupBox
        Me.lblctlCurvePlot1 = New System.Windows.Forms.Label
        Me.lblInformationShort = New System.Windows.Forms.Label
        Me.lblctlAIEditor = New System.Windows.Forms.Label
        Me.lblInformationLong = New System.Windows.Forms.Label
        Me.lstSymbol = New System.Windows.Forms.ComboBox
        Me.fraFilter = New System.Windows.Forms.GroupBox
        Me.lblShortCutoff = New System.Windows.Forms.Label
        Me.lblLongCutoff = New System.Windows.Forms.Label
        Me.txtShortCutoff = New System.Windows.Forms.TextBox
        Me.txtLongCutoff = New System.Windows.Forms.TextBox
        Me.lblGreater = New System.Windows.Forms.Label
        Me.lstFilterType = New System.Windows.Forms.ComboBox
        Me.lblCutoff = New System.Windows.Forms.Label
        Me.cmdAnalyze = New System.Windows.Forms.Button
        Me.cmdDeleteLog = New System.Windows.Forms.Button
        Me.fraSymbol = New System.Windows.Forms.GroupBox
        Me.lblSymbol = New System.Windows.Forms.Label
        Me.fraMatrixInfo.SuspendLayout()
        Me.fraFitnessResults.SuspendLayout()
        Me.fraFilter.SuspendLayout()
        Me.fraSymbol.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdEditSettings
        '
        Me.cmdEditSettings.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdEditSettings.Location = New System.Drawing.Point(693, 446)
        Me.cmdEditSettings.Name = "cmdEditSettings"
        Me.cmdEditSettings.Size = New System.Drawing.Size(64, 24)
        Me.cmdEditSettings.TabIndex = 2
        Me.cmdEditSettings.Text = "&Settings"
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(765, 446)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(64, 24)
        Me.cmdCancel.TabIndex = 1
        Me.cmdCancel.Text = "&Cancel"
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.Location = New System.Drawing.Point(837, 446)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(64, 24)
        Me.cmdOK.TabIndex = 0
        Me.cmdOK.Text = "&OK"
        '
        'fraMatrixInfo
        '
        Me.fraMatrixInfo.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraMatrixInfo.Controls.Add(Me.fraFitnessResults)
        Me.fraMatrixInfo.Controls.Add(Me.lblInformationShort)
        Me.fraMatrixInfo.Controls.Add(Me.lblctlAIEditor)
        Me.fraMatrixInfo.Controls.Add(Me.lblInformationLong)
        Me.fraMatrixInfo.Location = New System.Drawing.Point(4, 69)
        Me.fraMatrixInfo.Name = "fraMatrixInfo"
        Me.fraMatrixInfo.Size = New System.Drawing.Size(900, 364)
        Me.fraMatrixInfo.TabIndex = 9
        Me.fraMatrixInfo.TabStop = False
        Me.fraMatrixInfo.Text = "Matrix Information"
        '
        'fraFitnessResults
        '
        Me.fraFitnessResults.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraFitnessResults.BackColor = System.Drawing.SystemColors.Control
        Me.fraFitnessResults.Controls.Add(Me.lblctlCurvePlot1)
        Me.fraFitnessResults.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraFitnessResults.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraFitnessResults.Location = New System.Drawing.Point(476, 113)
        Me.fraFitnessResults.Name = "fraFitnessResults"
        Me.fraFitnessResults.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraFitnessResults.Size = New System.Drawing.Size(416, 244)
        Me.fraFitnessResults.TabIndex = 56
        Me.fraFitnessResults.TabStop = False
        Me.fraFitnessResults.Text = "Convergence Results"
        '
        'lblctlCurvePlot1
        '
        Me.lblctlCurvePlot1.Location = New System.Drawing.Point(8, 16)
        Me.lblctlCurvePlot1.Name = "lblctlCurvePlot1"
        Me.lblctlCurvePlot1.Size = New System.Drawing.Size(404, 225)
        Me.lblctlCurvePlot1.TabIndex = 26
        Me.lblctlCurvePlot1.Text = "ctlCurvePlot1"
        Me.lblctlCurvePlot1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblctlCurvePlot1.Visible = False
        '
        'lblInformationShort
        '
        Me.lblInformationShort.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblInformationShort.Location = New System.Drawing.Point(393, 16)
        Me.lblInformationShort.Name = "lblInformationShort"
        Me.lblInformationShort.Size = New System.Drawing.Size(502, 88)
        Me.lblInformationShort.TabIndex = 55
        '
        'lblctlAIEditor
        '
        Me.lblctlAIEditor.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblctlAIEditor.Location = New System.Drawing.Point(6, 125)
        Me.lblctlAIEditor.Name = "lblctlAIEditor"
        Me.lblctlAIEditor.Size = New System.Drawing.Size(468, 222)
        Me.lblctlAIEditor.TabIndex = 57
        Me.lblctlAIEditor.Text = "lblctlAIEditor"
        Me.lblctlAIEditor.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblctlAIEditor.Visible = False
        '
        'lblInformationLong
        '
        Me.lblInformationLong.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblInformationLong.Location = New System.Drawing.Point(5, 16)
        Me.lblInformationLong.Name = "lblInformationLong"
        Me.lblInformationLong.Size = New System.Drawing.Size(544, 88)
        Me.lblInformationLong.TabIndex = 54
        '
        'lstSymbol
        '
        Me.lstSymbol.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstSymbol.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.lstSymbol.Items.AddRange(New Object() {"Long", "Short"})
        Me.lstSymbol.Location = New System.Drawing.Point(441, 26)
        Me.lstSymbol.Name = "lstSymbol"
        Me.lstSymbol.Size = New System.Drawing.Size(115, 21)
        Me.lstSymbol.TabIndex = 0
        '
        'fraFilter
        '
        Me.fraFilter.Controls.Add(Me.lblShortCutoff)
        Me.fraFilter.Controls.Add(Me.lblLongCutoff)
        Me.fraFilter.Controls.Add(Me.txtShortCutoff)
        Me.fraFilter.Controls.Add(Me.txtLongCutoff)
        Me.fraFilter.Controls.Add(Me.lblGreater)
        Me.fraFilter.Controls.Add(Me.lstFilterType)
        Me.fraFilter.Controls.Add(Me.lblCutoff)
        Me.fraFilter.Location = New System.Drawing.Point(4, 0)
        Me.fraFilter.Name = "fraFilter"
        Me.fraFilter.Size = New System.Drawing.Size(334, 71)
        Me.fraFilter.TabIndex = 4
        Me.fraFilter.TabStop = False
        Me.fraFilter.Text = "Filter"
        '
        'lblShortCutoff
        '
        Me.lblShortCutoff.Location = New System.Drawing.Point(186, 46)
        Me.lblShortCutoff.Name = "lblShortCutoff"
        Me.lblShortCutoff.Size = New System.Drawing.Size(51, 16)
        Me.lblShortCutoff.TabIndex = 5
        Me.lblShortCutoff.Text = "Shorts"
        '
        'lblLongCutoff
        '
        Me.lblLongCutoff.Location = New System.Drawing.Point(7, 47)
        Me.lblLongCutoff.Name = "lblLongCutoff"
        Me.lblLongCutoff.Size = New System.Drawing.Size(51, 16)
        Me.lblLongCutoff.TabIndex = 3
        Me.lblLongCutoff.Text = "Longs"
        '
        'txtShortCutoff
        '
        Me.txtShortCutoff.AcceptsReturn = True
        Me.txtShortCutoff.BackColor = System.Drawing.SystemColors.Window
        Me.txtShortCutoff.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtShortCutoff.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtShortCutoff.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtShortCutoff.Location = New System.Drawing.Point(253, 43)
        Me.txtShortCutoff.MaxLength = 6
        Me.txtShortCutoff.Name = "txtShortCutoff"
        Me.txtShortCutoff.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtShortCutoff.Size = New System.Drawing.Size(68, 20)
        Me.txtShortCutoff.TabIndex = 6
        '
        'txtLongCutoff
        '
        Me.txtLongCutoff.Location = New System.Drawing.Point(104, 44)
        Me.txtLongCutoff.MaxLength = 10
        Me.txtLongCutoff.Name = "txtLongCutoff"
        Me.txtLongCutoff.Size = New System.Drawing.Size(68, 20)
        Me.txtLongCutoff.TabIndex = 4
        Me.txtLongCutoff.Tag = ""
        '
        'lblGreater
        '
        Me.lblGreater.Location = New System.Drawing.Point(186, 15)
        Me.lblGreater.Name = "lblGreater"
        Me.lblGreater.Size = New System.Drawing.Size(26, 16)
        Me.lblGreater.TabIndex = 2
        Me.lblGreater.Text = ">="
        '
        'lstFilterType
        '
        Me.lstFilterType.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstFilterType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.lstFilterType.Location = New System.Drawing.Point(104, 12)
        Me.lstFilterType.Name = "lstFilterType"
        Me.lstFilterType.Size = New System.Drawing.Size(68, 21)
        Me.lstFilterType.TabIndex = 1
        '
        'lblCutoff
        '
        Me.lblCutoff.Location = New System.Drawing.Point(8, 15)
        Me.lblCutoff.Name = "lblCutoff"
        Me.lblCutoff.Size = New System.Drawing.Size(134, 18)
        Me.lblCutoff.TabIndex = 0
        Me.lblCutoff.Text = "Use signals with"
        '
        'cmdAnalyze
        '
        Me.cmdAnalyze.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdAnalyze.Location = New System.Drawing.Point(412, 446)
        Me.cmdAnalyze.Name = "cmdAnalyze"
        Me.cmdAnalyze.Size = New System.Drawing.Size(64, 24)
        Me.cmdAnalyze.TabIndex = 3
        Me.cmdAnalyze.Text = "&Analyze"
        '
        'cmdDeleteLog
        '
        Me.cmdDeleteLog.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdDeleteLog.Location = New System.Drawing.Point(144, 439)
        Me.cmdDeleteLog.Name = "cmdDeleteLog"
        Me.cmdDeleteLog.Size = New System.Drawing.Size(48, 35)
        Me.cmdDeleteLog.TabIndex = 10
        Me.cmdDeleteLog.Text = "Delete Log"
        '
        'fraSymbol
        '
        Me.fraSymbol.Controls.Add(Me.lblSymbol)
        Me.fraSymbol.Controls.Add(Me.lstSymbol)
        Me.fraSymbol.Location = New System.Drawing.Point(340, 0)
        Me.fraSymbol.Name = "fraSymbol"
        Me.fraSymbol.Size = New System.Drawing.Size(564, 71)
        Me.fraSymbol.TabIndex = 6
        Me.fraSymbol.TabStop = False
        Me.fraSymbol.Text = "Symbol"
        '
        'lblSymbol
        '
        Me.lblSymbol.Location = New System.Drawing.Point(6, 29)
        Me.lblSymbol.Name = "lblSymbol"
        Me.lblSymbol.Size = New System.Drawing.Size(193, 18)
        Me.lblSymbol.TabIndex = 1
        Me.lblSymbol.Text = "Show Matrix Information for Symbol"
        '
        'frmBlockConsensus
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.ClientSize = New System.Drawing.Size(906, 475)
        Me.Controls.Add(Me.fraSymbol)
        Me.Controls.Add(Me.fraFilter)
        Me.Controls.Add(Me.cmdDeleteLog)
        Me.Controls.Add(Me.cmdAnalyze)
        Me.Controls.Add(Me.cmdEditSettings)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.fraMatrixInfo)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.Name = "frmBlockConsensus"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "Consensus"
        Me.fraMatrixInfo.ResumeLayout(False)
        Me.fraFitnessResults.ResumeLayout(False)
        Me.fraFilter.ResumeLayout(False)
        Me.fraFilter.PerformLayout()
        Me.fraSymbol.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
