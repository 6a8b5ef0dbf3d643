<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlMatrixSettings
    Inherits System.Windows.Forms.UserControl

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
    Friend WithEvents fraMatrix As System.Windows.Forms.GroupBox
    Friend WithEvents lblOrder As System.Windows.Forms.Label
    Friend WithEvents txtOrder As System.Windows.Forms.TextBox
    Friend WithEvents chkGlobal As System.Windows.Forms.CheckBox
    Friend WithEvents lblTrainFor As System.Windows.Forms.Label
    Friend WithEvents cmbTrainFor As System.Windows.Forms.ComboBox
    Friend WithEvents chkDataMining As System.Windows.Forms.CheckBox
    Friend WithEvents fraGASettings As System.Windows.Forms.GroupBox
    Friend WithEvents chkAutomatic As System.Windows.Forms.CheckBox
    Friend WithEvents lblPopulation As System.Windows.Forms.Label
    Friend WithEvents txtPopulation As System.Windows.Forms.TextBox
    Friend WithEvents lblSurvivors As System.Windows.Forms.Label
    Friend WithEvents txtSurvivors As System.Windows.Forms.TextBox
    Friend WithEvents lblMutation As System.Windows.Forms.Label
    Friend WithEvents txtMutation As System.Windows.Forms.TextBox
    Friend WithEvents lblMaxSamples As System.Windows.Forms.Label
    Friend WithEvents txtMaxSamples As System.Windows.Forms.TextBox
    Friend WithEvents fraConvergence As System.Windows.Forms.GroupBox
    Friend WithEvents optManual As System.Windows.Forms.RadioButton
    Friend WithEvents optEpochs As System.Windows.Forms.RadioButton
    Friend WithEvents txtEpochs As System.Windows.Forms.TextBox
    Friend WithEvents lblEpochs As System.Windows.Forms.Label
    Friend WithEvents lblConvergenceStop As System.Windows.Forms.Label
    Friend WithEvents txtConvergenceStop As System.Windows.Forms.TextBox
    Friend WithEvents fraDataPeriod As System.Windows.Forms.GroupBox
    Friend WithEvents optBackTest As System.Windows.Forms.RadioButton
    Friend WithEvents optBarsPriorTo As System.Windows.Forms.RadioButton
    Friend WithEvents txtBarsPriorTo As System.Windows.Forms.TextBox
    Friend WithEvents lblBarsPriorTo As System.Windows.Forms.Label
    Friend WithEvents dtpLastDate As System.Windows.Forms.DateTimePicker

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.fraMatrix = New System.Windows.Forms.GroupBox()
        Me.lblOrder = New System.Windows.Forms.Label()
        Me.txtOrder = New System.Windows.Forms.TextBox()
        Me.chkGlobal = New System.Windows.Forms.CheckBox()
        Me.lblTrainFor = New System.Windows.Forms.Label()
        Me.cmbTrainFor = New System.Windows.Forms.ComboBox()
        Me.chkDataMining = New System.Windows.Forms.CheckBox()
        Me.fraGASettings = New System.Windows.Forms.GroupBox()
        Me.chkAutomatic = New System.Windows.Forms.CheckBox()
        Me.lblPopulation = New System.Windows.Forms.Label()
        Me.txtPopulation = New System.Windows.Forms.TextBox()
        Me.lblSurvivors = New System.Windows.Forms.Label()
        Me.txtSurvivors = New System.Windows.Forms.TextBox()
        Me.lblMutation = New System.Windows.Forms.Label()
        Me.txtMutation = New System.Windows.Forms.TextBox()
        Me.lblMaxSamples = New System.Windows.Forms.Label()
        Me.txtMaxSamples = New System.Windows.Forms.TextBox()
        Me.fraConvergence = New System.Windows.Forms.GroupBox()
        Me.optManual = New System.Windows.Forms.RadioButton()
        Me.optEpochs = New System.Windows.Forms.RadioButton()
        Me.txtEpochs = New System.Windows.Forms.TextBox()
        Me.lblEpochs = New System.Windows.Forms.Label()
        Me.lblConvergenceStop = New System.Windows.Forms.Label()
        Me.txtConvergenceStop = New System.Windows.Forms.TextBox()
        Me.fraDataPeriod = New System.Windows.Forms.GroupBox()
        Me.optBackTest = New System.Windows.Forms.RadioButton()
        Me.optBarsPriorTo = New System.Windows.Forms.RadioButton()
        Me.txtBarsPriorTo = New System.Windows.Forms.TextBox()
        Me.lblBarsPriorTo = New System.Windows.Forms.Label()
        Me.dtpLastDate = New System.Windows.Forms.DateTimePicker()
        Me.fraMatrix.SuspendLayout()
        Me.fraGASettings.SuspendLayout()
        Me.fraConvergence.SuspendLayout()
        Me.fraDataPeriod.SuspendLayout()
        Me.SuspendLayout()
        '
        'fraMatrix
        '
        Me.fraMatrix.Controls.Add(Me.lblOrder)
        Me.fraMatrix.Controls.Add(Me.txtOrder)
        Me.fraMatrix.Controls.Add(Me.chkGlobal)
        Me.fraMatrix.Controls.Add(Me.lblTrainFor)
        Me.fraMatrix.Controls.Add(Me.cmbTrainFor)
        Me.fraMatrix.Controls.Add(Me.chkDataMining)
        Me.fraMatrix.Location = New System.Drawing.Point(0, 0)
        Me.fraMatrix.Name = "fraMatrix"
        Me.fraMatrix.Size = New System.Drawing.Size(198, 150)
        Me.fraMatrix.TabIndex = 0
        Me.fraMatrix.TabStop = False
        Me.fraMatrix.Text = "Matrix Settings"
        '
        'lblOrder
        '
        Me.lblOrder.Location = New System.Drawing.Point(8, 22)
        Me.lblOrder.Name = "lblOrder"
        Me.lblOrder.Size = New System.Drawing.Size(120, 16)
        Me.lblOrder.Text = "Bins per variable:"
        '
        'txtOrder
        '
        Me.txtOrder.Location = New System.Drawing.Point(134, 19)
        Me.txtOrder.Name = "txtOrder"
        Me.txtOrder.Size = New System.Drawing.Size(56, 20)
        Me.txtOrder.TabIndex = 1
        '
        'chkGlobal
        '
        Me.chkGlobal.Location = New System.Drawing.Point(8, 46)
        Me.chkGlobal.Name = "chkGlobal"
        Me.chkGlobal.Size = New System.Drawing.Size(182, 20)
        Me.chkGlobal.TabIndex = 2
        Me.chkGlobal.Text = "One matrix for all symbols"
        '
        'lblTrainFor
        '
        Me.lblTrainFor.Location = New System.Drawing.Point(8, 76)
        Me.lblTrainFor.Name = "lblTrainFor"
        Me.lblTrainFor.Size = New System.Drawing.Size(60, 16)
        Me.lblTrainFor.Text = "Train for:"
        '
        'cmbTrainFor
        '
        Me.cmbTrainFor.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTrainFor.Location = New System.Drawing.Point(70, 72)
        Me.cmbTrainFor.Name = "cmbTrainFor"
        Me.cmbTrainFor.Size = New System.Drawing.Size(120, 21)
        Me.cmbTrainFor.TabIndex = 3
        '
        'chkDataMining
        '
        Me.chkDataMining.Location = New System.Drawing.Point(8, 104)
        Me.chkDataMining.Name = "chkDataMining"
        Me.chkDataMining.Size = New System.Drawing.Size(182, 20)
        Me.chkDataMining.TabIndex = 4
        Me.chkDataMining.Text = "Data mining only"
        '
        'fraGASettings
        '
        Me.fraGASettings.Controls.Add(Me.chkAutomatic)
        Me.fraGASettings.Controls.Add(Me.lblPopulation)
        Me.fraGASettings.Controls.Add(Me.txtPopulation)
        Me.fraGASettings.Controls.Add(Me.lblSurvivors)
        Me.fraGASettings.Controls.Add(Me.txtSurvivors)
        Me.fraGASettings.Controls.Add(Me.lblMutation)
        Me.fraGASettings.Controls.Add(Me.txtMutation)
        Me.fraGASettings.Controls.Add(Me.lblMaxSamples)
        Me.fraGASettings.Controls.Add(Me.txtMaxSamples)
        Me.fraGASettings.Location = New System.Drawing.Point(204, 0)
        Me.fraGASettings.Name = "fraGASettings"
        Me.fraGASettings.Size = New System.Drawing.Size(198, 150)
        Me.fraGASettings.TabIndex = 1
        Me.fraGASettings.TabStop = False
        Me.fraGASettings.Text = "Genetic Algorithm Settings"
        '
        'chkAutomatic
        '
        Me.chkAutomatic.Location = New System.Drawing.Point(8, 20)
        Me.chkAutomatic.Name = "chkAutomatic"
        Me.chkAutomatic.Size = New System.Drawing.Size(182, 20)
        Me.chkAutomatic.TabIndex = 0
        Me.chkAutomatic.Text = "Automatic"
        '
        'lblPopulation
        '
        Me.lblPopulation.Location = New System.Drawing.Point(8, 50)
        Me.lblPopulation.Name = "lblPopulation"
        Me.lblPopulation.Size = New System.Drawing.Size(110, 16)
        Me.lblPopulation.Text = "Population size:"
        '
        'txtPopulation
        '
        Me.txtPopulation.Location = New System.Drawing.Point(124, 47)
        Me.txtPopulation.Name = "txtPopulation"
        Me.txtPopulation.Size = New System.Drawing.Size(66, 20)
        Me.txtPopulation.TabIndex = 1
        '
        'lblSurvivors
        '
        Me.lblSurvivors.Location = New System.Drawing.Point(8, 75)
        Me.lblSurvivors.Name = "lblSurvivors"
        Me.lblSurvivors.Size = New System.Drawing.Size(110, 16)
        Me.lblSurvivors.Text = "Survivors:"
        '
        'txtSurvivors
        '
        Me.txtSurvivors.Location = New System.Drawing.Point(124, 72)
        Me.txtSurvivors.Name = "txtSurvivors"
        Me.txtSurvivors.Size = New System.Drawing.Size(66, 20)
        Me.txtSurvivors.TabIndex = 2
        '
        'lblMutation
        '
        Me.lblMutation.Location = New System.Drawing.Point(8, 100)
        Me.lblMutation.Name = "lblMutation"
        Me.lblMutation.Size = New System.Drawing.Size(110, 16)
        Me.lblMutation.Text = "Mutation rate (%):"
        '
        'txtMutation
        '
        Me.txtMutation.Location = New System.Drawing.Point(124, 97)
        Me.txtMutation.Name = "txtMutation"
        Me.txtMutation.Size = New System.Drawing.Size(66, 20)
        Me.txtMutation.TabIndex = 3
        '
        'lblMaxSamples
        '
        Me.lblMaxSamples.Location = New System.Drawing.Point(8, 125)
        Me.lblMaxSamples.Name = "lblMaxSamples"
        Me.lblMaxSamples.Size = New System.Drawing.Size(110, 16)
        Me.lblMaxSamples.Text = "Maximum samples:"
        '
        'txtMaxSamples
        '
        Me.txtMaxSamples.Location = New System.Drawing.Point(124, 122)
        Me.txtMaxSamples.Name = "txtMaxSamples"
        Me.txtMaxSamples.Size = New System.Drawing.Size(66, 20)
        Me.txtMaxSamples.TabIndex = 4
        '
        'fraConvergence
        '
        Me.fraConvergence.Controls.Add(Me.optManual)
        Me.fraConvergence.Controls.Add(Me.optEpochs)
        Me.fraConvergence.Controls.Add(Me.txtEpochs)
        Me.fraConvergence.Controls.Add(Me.lblEpochs)
        Me.fraConvergence.Controls.Add(Me.lblConvergenceStop)
        Me.fraConvergence.Controls.Add(Me.txtConvergenceStop)
        Me.fraConvergence.Location = New System.Drawing.Point(0, 156)
        Me.fraConvergence.Name = "fraConvergence"
        Me.fraConvergence.Size = New System.Drawing.Size(198, 150)
        Me.fraConvergence.TabIndex = 2
        Me.fraConvergence.TabStop = False
        Me.fraConvergence.Text = "Convergence Settings"
        '
        'optManual
        '
        Me.optManual.Location = New System.Drawing.Point(8, 20)
        Me.optManual.Name = "optManual"
        Me.optManual.Size = New System.Drawing.Size(182, 20)
        Me.optManual.TabIndex = 0
        Me.optManual.Text = "Stop manually"
        '
        'optEpochs
        '
        Me.optEpochs.Location = New System.Drawing.Point(8, 46)
        Me.optEpochs.Name = "optEpochs"
        Me.optEpochs.Size = New System.Drawing.Size(60, 20)
        Me.optEpochs.TabIndex = 1
        Me.optEpochs.Text = "After"
        '
        'txtEpochs
        '
        Me.txtEpochs.Location = New System.Drawing.Point(70, 46)
        Me.txtEpochs.Name = "txtEpochs"
        Me.txtEpochs.Size = New System.Drawing.Size(60, 20)
        Me.txtEpochs.TabIndex = 2
        '
        'lblEpochs
        '
        Me.lblEpochs.Location = New System.Drawing.Point(136, 49)
        Me.lblEpochs.Name = "lblEpochs"
        Me.lblEpochs.Size = New System.Drawing.Size(56, 16)
        Me.lblEpochs.Text = "epochs"
        '
        'lblConvergenceStop
        '
        Me.lblConvergenceStop.Location = New System.Drawing.Point(8, 80)
        Me.lblConvergenceStop.Name = "lblConvergenceStop"
        Me.lblConvergenceStop.Size = New System.Drawing.Size(182, 30)
        Me.lblConvergenceStop.Text = "Stop after this many epochs without improvement:"
        '
        'txtConvergenceStop
        '
        Me.txtConvergenceStop.Location = New System.Drawing.Point(70, 114)
        Me.txtConvergenceStop.Name = "txtConvergenceStop"
        Me.txtConvergenceStop.Size = New System.Drawing.Size(60, 20)
        Me.txtConvergenceStop.TabIndex = 3
        '
        'fraDataPeriod
        '
        Me.fraDataPeriod.Controls.Add(Me.optBackTest)
        Me.fraDataPeriod.Controls.Add(Me.optBarsPriorTo)
        Me.fraDataPeriod.Controls.Add(Me.txtBarsPriorTo)
        Me.fraDataPeriod.Controls.Add(Me.lblBarsPriorTo)
        Me.fraDataPeriod.Controls.Add(Me.dtpLastDate)
        Me.fraDataPeriod.Location = New System.Drawing.Point(204, 156)
        Me.fraDataPeriod.Name = "fraDataPeriod"
        Me.fraDataPeriod.Size = New System.Drawing.Size(198, 150)
        Me.fraDataPeriod.TabIndex = 3
        Me.fraDataPeriod.TabStop = False
        Me.fraDataPeriod.Text = "Data Collection Period"
        '
        'optBackTest
        '
        Me.optBackTest.Location = New System.Drawing.Point(8, 20)
        Me.optBackTest.Name = "optBackTest"
        Me.optBackTest.Size = New System.Drawing.Size(182, 20)
        Me.optBackTest.TabIndex = 0
        Me.optBackTest.Text = "Use backtest period"
        '
        'optBarsPriorTo
        '
        Me.optBarsPriorTo.Location = New System.Drawing.Point(8, 46)
        Me.optBarsPriorTo.Name = "optBarsPriorTo"
        Me.optBarsPriorTo.Size = New System.Drawing.Size(20, 20)
        Me.optBarsPriorTo.TabIndex = 1
        '
        'txtBarsPriorTo
        '
        Me.txtBarsPriorTo.Location = New System.Drawing.Point(30, 46)
        Me.txtBarsPriorTo.Name = "txtBarsPriorTo"
        Me.txtBarsPriorTo.Size = New System.Drawing.Size(60, 20)
        Me.txtBarsPriorTo.TabIndex = 2
        '
        'lblBarsPriorTo
        '
        Me.lblBarsPriorTo.Location = New System.Drawing.Point(96, 49)
        Me.lblBarsPriorTo.Name = "lblBarsPriorTo"
        Me.lblBarsPriorTo.Size = New System.Drawing.Size(94, 16)
        Me.lblBarsPriorTo.Text = "bars prior to"
        '
        'dtpLastDate
        '
        Me.dtpLastDate.Format = System.Windows.Forms.DateTimePickerFormat.Short
        Me.dtpLastDate.Location = New System.Drawing.Point(30, 74)
        Me.dtpLastDate.Name = "dtpLastDate"
        Me.dtpLastDate.Size = New System.Drawing.Size(110, 20)
        Me.dtpLastDate.TabIndex = 3
        '
        'ctlMatrixSettings
        '
        Me.Controls.Add(Me.fraMatrix)
        Me.Controls.Add(Me.fraGASettings)
        Me.Controls.Add(Me.fraConvergence)
        Me.Controls.Add(Me.fraDataPeriod)
        Me.Name = "ctlMatrixSettings"
        Me.Size = New System.Drawing.Size(402, 311)
        Me.fraMatrix.ResumeLayout(False)
        Me.fraMatrix.PerformLayout()
        Me.fraGASettings.ResumeLayout(False)
        Me.fraGASettings.PerformLayout()
        Me.fraConvergence.ResumeLayout(False)
        Me.fraConvergence.PerformLayout()
        Me.fraDataPeriod.ResumeLayout(False)
        Me.fraDataPeriod.PerformLayout()
        Me.ResumeLayout(False)
    End Sub

End Class
