<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlNNSettings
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
    Friend WithEvents fraNetwork As System.Windows.Forms.GroupBox
    Friend WithEvents lblInputs As System.Windows.Forms.Label
    Friend WithEvents lblHidden As System.Windows.Forms.Label
    Friend WithEvents txtHidden As System.Windows.Forms.TextBox
    Friend WithEvents chkExtraLayer As System.Windows.Forms.CheckBox
    Friend WithEvents txtHiddenTwo As System.Windows.Forms.TextBox
    Friend WithEvents lblTransfer As System.Windows.Forms.Label
    Friend WithEvents cmbTransfer As System.Windows.Forms.ComboBox
    Friend WithEvents lblTrainFor As System.Windows.Forms.Label
    Friend WithEvents cmbTrainFor As System.Windows.Forms.ComboBox
    Friend WithEvents chkGlobal As System.Windows.Forms.CheckBox
    Friend WithEvents chkShowLong As System.Windows.Forms.CheckBox
    Friend WithEvents fraTraining As System.Windows.Forms.GroupBox
    Friend WithEvents chkAutomatic As System.Windows.Forms.CheckBox
    Friend WithEvents lblLearningRate As System.Windows.Forms.Label
    Friend WithEvents txtLearningRate As System.Windows.Forms.TextBox
    Friend WithEvents chkAdaptive As System.Windows.Forms.CheckBox
    Friend WithEvents lblMomentum As System.Windows.Forms.Label
    Friend WithEvents txtMomentum As System.Windows.Forms.TextBox
    Friend WithEvents lblMaxError As System.Windows.Forms.Label
    Friend WithEvents txtMaxError As System.Windows.Forms.TextBox
    Friend WithEvents lblOutlier As System.Windows.Forms.Label
    Friend WithEvents txtOutlier As System.Windows.Forms.TextBox
    Friend WithEvents lblMaxSamples As System.Windows.Forms.Label
    Friend WithEvents txtMaxSamples As System.Windows.Forms.TextBox
    Friend WithEvents chkValidation As System.Windows.Forms.CheckBox
    Friend WithEvents txtValidation As System.Windows.Forms.TextBox
    Friend WithEvents chkGeneralization As System.Windows.Forms.CheckBox
    Friend WithEvents txtGeneralization As System.Windows.Forms.TextBox
    Friend WithEvents lblRescale As System.Windows.Forms.Label
    Friend WithEvents cmbRescale As System.Windows.Forms.ComboBox
    Friend WithEvents chkDataMining As System.Windows.Forms.CheckBox
    Friend WithEvents fraConvergence As System.Windows.Forms.GroupBox
    Friend WithEvents optManual As System.Windows.Forms.RadioButton
    Friend WithEvents optEpochs As System.Windows.Forms.RadioButton
    Friend WithEvents txtEpochs As System.Windows.Forms.TextBox
    Friend WithEvents fraDataPeriod As System.Windows.Forms.GroupBox
    Friend WithEvents optBackTest As System.Windows.Forms.RadioButton
    Friend WithEvents optBarsPriorTo As System.Windows.Forms.RadioButton
    Friend WithEvents txtBarsPriorTo As System.Windows.Forms.TextBox
    Friend WithEvents lblBarsPriorTo As System.Windows.Forms.Label
    Friend WithEvents dtpLastDate As System.Windows.Forms.DateTimePicker
    Friend WithEvents chkDynamic As System.Windows.Forms.CheckBox
    Friend WithEvents cmbDynamicStep As System.Windows.Forms.ComboBox

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.fraNetwork = New System.Windows.Forms.GroupBox()
        Me.lblInputs = New System.Windows.Forms.Label()
        Me.lblHidden = New System.Windows.Forms.Label()
        Me.txtHidden = New System.Windows.Forms.TextBox()
        Me.chkExtraLayer = New System.Windows.Forms.CheckBox()
        Me.txtHiddenTwo = New System.Windows.Forms.TextBox()
        Me.lblTransfer = New System.Windows.Forms.Label()
        Me.cmbTransfer = New System.Windows.Forms.ComboBox()
        Me.lblTrainFor = New System.Windows.Forms.Label()
        Me.cmbTrainFor = New System.Windows.Forms.ComboBox()
        Me.chkGlobal = New System.Windows.Forms.CheckBox()
        Me.chkShowLong = New System.Windows.Forms.CheckBox()
        Me.fraTraining = New System.Windows.Forms.GroupBox()
        Me.chkAutomatic = New System.Windows.Forms.CheckBox()
        Me.lblLearningRate = New System.Windows.Forms.Label()
        Me.txtLearningRate = New System.Windows.Forms.TextBox()
        Me.chkAdaptive = New System.Windows.Forms.CheckBox()
        Me.lblMomentum = New System.Windows.Forms.Label()
        Me.txtMomentum = New System.Windows.Forms.TextBox()
        Me.lblMaxError = New System.Windows.Forms.Label()
        Me.txtMaxError = New System.Windows.Forms.TextBox()
        Me.lblOutlier = New System.Windows.Forms.Label()
        Me.txtOutlier = New System.Windows.Forms.TextBox()
        Me.lblMaxSamples = New System.Windows.Forms.Label()
        Me.txtMaxSamples = New System.Windows.Forms.TextBox()
        Me.chkValidation = New System.Windows.Forms.CheckBox()
        Me.txtValidation = New System.Windows.Forms.TextBox()
        Me.chkGeneralization = New System.Windows.Forms.CheckBox()
        Me.txtGeneralization = New System.Windows.Forms.TextBox()
        Me.lblRescale = New System.Windows.Forms.Label()
        Me.cmbRescale = New System.Windows.Forms.ComboBox()
        Me.chkDataMining = New System.Windows.Forms.CheckBox()
        Me.fraConvergence = New System.Windows.Forms.GroupBox()
        Me.optManual = New System.Windows.Forms.RadioButton()
        Me.optEpochs = New System.Windows.Forms.RadioButton()
        Me.txtEpochs = New System.Windows.Forms.TextBox()
        Me.fraDataPeriod = New System.Windows.Forms.GroupBox()
        Me.optBackTest = New System.Windows.Forms.RadioButton()
        Me.optBarsPriorTo = New System.Windows.Forms.RadioButton()
        Me.txtBarsPriorTo = New System.Windows.Forms.TextBox()
        Me.lblBarsPriorTo = New System.Windows.Forms.Label()
        Me.dtpLastDate = New System.Windows.Forms.DateTimePicker()
        Me.chkDynamic = New System.Windows.Forms.CheckBox()
        Me.cmbDynamicStep = New System.Windows.Forms.ComboBox()
        Me.fraNetwork.SuspendLayout()
        Me.fraTraining.SuspendLayout()
        Me.fraConvergence.SuspendLayout()
        Me.fraDataPeriod.SuspendLayout()
        Me.SuspendLayout()
        '
        'fraNetwork
        '
        Me.fraNetwork.Location = New System.Drawing.Point(0, 0)
        Me.fraNetwork.Name = "fraNetwork"
        Me.fraNetwork.Size = New System.Drawing.Size(400, 150)
        Me.fraNetwork.Text = "Network"
        '
        'lblInputs
        '
        Me.lblInputs.Location = New System.Drawing.Point(8, 18)
        Me.lblInputs.Name = "lblInputs"
        Me.lblInputs.Size = New System.Drawing.Size(380, 16)
        Me.lblInputs.Text = "Inputs:"
        '
        'lblHidden
        '
        Me.lblHidden.Location = New System.Drawing.Point(8, 40)
        Me.lblHidden.Name = "lblHidden"
        Me.lblHidden.Size = New System.Drawing.Size(150, 16)
        Me.lblHidden.Text = "Hidden neurons:"
        '
        'txtHidden
        '
        Me.txtHidden.Location = New System.Drawing.Point(160, 37)
        Me.txtHidden.Name = "txtHidden"
        Me.txtHidden.Size = New System.Drawing.Size(50, 20)
        Me.txtHidden.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'chkExtraLayer
        '
        Me.chkExtraLayer.Location = New System.Drawing.Point(220, 38)
        Me.chkExtraLayer.Name = "chkExtraLayer"
        Me.chkExtraLayer.Size = New System.Drawing.Size(100, 18)
        Me.chkExtraLayer.Text = "Second layer:"
        '
        'txtHiddenTwo
        '
        Me.txtHiddenTwo.Location = New System.Drawing.Point(330, 37)
        Me.txtHiddenTwo.Name = "txtHiddenTwo"
        Me.txtHiddenTwo.Size = New System.Drawing.Size(50, 20)
        Me.txtHiddenTwo.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblTransfer
        '
        Me.lblTransfer.Location = New System.Drawing.Point(8, 66)
        Me.lblTransfer.Name = "lblTransfer"
        Me.lblTransfer.Size = New System.Drawing.Size(150, 16)
        Me.lblTransfer.Text = "Transfer function:"
        '
        'cmbTransfer
        '
        Me.cmbTransfer.Location = New System.Drawing.Point(160, 63)
        Me.cmbTransfer.Name = "cmbTransfer"
        Me.cmbTransfer.Size = New System.Drawing.Size(160, 21)
        Me.cmbTransfer.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        '
        'lblTrainFor
        '
        Me.lblTrainFor.Location = New System.Drawing.Point(8, 92)
        Me.lblTrainFor.Name = "lblTrainFor"
        Me.lblTrainFor.Size = New System.Drawing.Size(150, 16)
        Me.lblTrainFor.Text = "Train for:"
        '
        'cmbTrainFor
        '
        Me.cmbTrainFor.Location = New System.Drawing.Point(160, 89)
        Me.cmbTrainFor.Name = "cmbTrainFor"
        Me.cmbTrainFor.Size = New System.Drawing.Size(160, 21)
        Me.cmbTrainFor.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        '
        'chkGlobal
        '
        Me.chkGlobal.Location = New System.Drawing.Point(8, 118)
        Me.chkGlobal.Name = "chkGlobal"
        Me.chkGlobal.Size = New System.Drawing.Size(180, 18)
        Me.chkGlobal.Text = "One network for all symbols"
        '
        'chkShowLong
        '
        Me.chkShowLong.Location = New System.Drawing.Point(200, 118)
        Me.chkShowLong.Name = "chkShowLong"
        Me.chkShowLong.Size = New System.Drawing.Size(190, 18)
        Me.chkShowLong.Text = "Show the long network"
        '
        'fraTraining
        '
        Me.fraTraining.Location = New System.Drawing.Point(0, 155)
        Me.fraTraining.Name = "fraTraining"
        Me.fraTraining.Size = New System.Drawing.Size(400, 205)
        Me.fraTraining.Text = "Training"
        '
        'chkAutomatic
        '
        Me.chkAutomatic.Location = New System.Drawing.Point(8, 18)
        Me.chkAutomatic.Name = "chkAutomatic"
        Me.chkAutomatic.Size = New System.Drawing.Size(200, 18)
        Me.chkAutomatic.Text = "Automatic"
        '
        'lblLearningRate
        '
        Me.lblLearningRate.Location = New System.Drawing.Point(8, 42)
        Me.lblLearningRate.Name = "lblLearningRate"
        Me.lblLearningRate.Size = New System.Drawing.Size(150, 16)
        Me.lblLearningRate.Text = "Learning rate:"
        '
        'txtLearningRate
        '
        Me.txtLearningRate.Location = New System.Drawing.Point(160, 39)
        Me.txtLearningRate.Name = "txtLearningRate"
        Me.txtLearningRate.Size = New System.Drawing.Size(60, 20)
        Me.txtLearningRate.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'chkAdaptive
        '
        Me.chkAdaptive.Location = New System.Drawing.Point(230, 40)
        Me.chkAdaptive.Name = "chkAdaptive"
        Me.chkAdaptive.Size = New System.Drawing.Size(160, 18)
        Me.chkAdaptive.Text = "Adaptive"
        '
        'lblMomentum
        '
        Me.lblMomentum.Location = New System.Drawing.Point(8, 66)
        Me.lblMomentum.Name = "lblMomentum"
        Me.lblMomentum.Size = New System.Drawing.Size(150, 16)
        Me.lblMomentum.Text = "Momentum:"
        '
        'txtMomentum
        '
        Me.txtMomentum.Location = New System.Drawing.Point(160, 63)
        Me.txtMomentum.Name = "txtMomentum"
        Me.txtMomentum.Size = New System.Drawing.Size(60, 20)
        Me.txtMomentum.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblMaxError
        '
        Me.lblMaxError.Location = New System.Drawing.Point(8, 90)
        Me.lblMaxError.Name = "lblMaxError"
        Me.lblMaxError.Size = New System.Drawing.Size(150, 16)
        Me.lblMaxError.Text = "Maximum error (%):"
        '
        'txtMaxError
        '
        Me.txtMaxError.Location = New System.Drawing.Point(160, 87)
        Me.txtMaxError.Name = "txtMaxError"
        Me.txtMaxError.Size = New System.Drawing.Size(60, 20)
        Me.txtMaxError.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblOutlier
        '
        Me.lblOutlier.Location = New System.Drawing.Point(230, 90)
        Me.lblOutlier.Name = "lblOutlier"
        Me.lblOutlier.Size = New System.Drawing.Size(100, 16)
        Me.lblOutlier.Text = "Outliers (StDev):"
        '
        'txtOutlier
        '
        Me.txtOutlier.Location = New System.Drawing.Point(330, 87)
        Me.txtOutlier.Name = "txtOutlier"
        Me.txtOutlier.Size = New System.Drawing.Size(50, 20)
        Me.txtOutlier.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblMaxSamples
        '
        Me.lblMaxSamples.Location = New System.Drawing.Point(8, 114)
        Me.lblMaxSamples.Name = "lblMaxSamples"
        Me.lblMaxSamples.Size = New System.Drawing.Size(150, 16)
        Me.lblMaxSamples.Text = "Maximum samples:"
        '
        'txtMaxSamples
        '
        Me.txtMaxSamples.Location = New System.Drawing.Point(160, 111)
        Me.txtMaxSamples.Name = "txtMaxSamples"
        Me.txtMaxSamples.Size = New System.Drawing.Size(60, 20)
        Me.txtMaxSamples.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'chkValidation
        '
        Me.chkValidation.Location = New System.Drawing.Point(8, 137)
        Me.chkValidation.Name = "chkValidation"
        Me.chkValidation.Size = New System.Drawing.Size(150, 18)
        Me.chkValidation.Text = "Validation (%):"
        '
        'txtValidation
        '
        Me.txtValidation.Location = New System.Drawing.Point(160, 135)
        Me.txtValidation.Name = "txtValidation"
        Me.txtValidation.Size = New System.Drawing.Size(60, 20)
        Me.txtValidation.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'chkGeneralization
        '
        Me.chkGeneralization.Location = New System.Drawing.Point(8, 161)
        Me.chkGeneralization.Name = "chkGeneralization"
        Me.chkGeneralization.Size = New System.Drawing.Size(150, 18)
        Me.chkGeneralization.Text = "Generalization (%):"
        '
        'txtGeneralization
        '
        Me.txtGeneralization.Location = New System.Drawing.Point(160, 159)
        Me.txtGeneralization.Name = "txtGeneralization"
        Me.txtGeneralization.Size = New System.Drawing.Size(60, 20)
        Me.txtGeneralization.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblRescale
        '
        Me.lblRescale.Location = New System.Drawing.Point(230, 138)
        Me.lblRescale.Name = "lblRescale"
        Me.lblRescale.Size = New System.Drawing.Size(60, 16)
        Me.lblRescale.Text = "Rescale:"
        '
        'cmbRescale
        '
        Me.cmbRescale.Location = New System.Drawing.Point(290, 135)
        Me.cmbRescale.Name = "cmbRescale"
        Me.cmbRescale.Size = New System.Drawing.Size(100, 21)
        Me.cmbRescale.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        '
        'chkDataMining
        '
        Me.chkDataMining.Location = New System.Drawing.Point(230, 161)
        Me.chkDataMining.Name = "chkDataMining"
        Me.chkDataMining.Size = New System.Drawing.Size(160, 18)
        Me.chkDataMining.Text = "Data mining"
        '
        'fraConvergence
        '
        Me.fraConvergence.Location = New System.Drawing.Point(0, 365)
        Me.fraConvergence.Name = "fraConvergence"
        Me.fraConvergence.Size = New System.Drawing.Size(400, 70)
        Me.fraConvergence.Text = "Convergence"
        '
        'optManual
        '
        Me.optManual.Location = New System.Drawing.Point(8, 18)
        Me.optManual.Name = "optManual"
        Me.optManual.Size = New System.Drawing.Size(150, 18)
        Me.optManual.Text = "Stop manually"
        '
        'optEpochs
        '
        Me.optEpochs.Location = New System.Drawing.Point(8, 42)
        Me.optEpochs.Name = "optEpochs"
        Me.optEpochs.Size = New System.Drawing.Size(150, 18)
        Me.optEpochs.Text = "Stop after (epochs):"
        '
        'txtEpochs
        '
        Me.txtEpochs.Location = New System.Drawing.Point(160, 40)
        Me.txtEpochs.Name = "txtEpochs"
        Me.txtEpochs.Size = New System.Drawing.Size(60, 20)
        Me.txtEpochs.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'fraDataPeriod
        '
        Me.fraDataPeriod.Location = New System.Drawing.Point(0, 440)
        Me.fraDataPeriod.Name = "fraDataPeriod"
        Me.fraDataPeriod.Size = New System.Drawing.Size(400, 120)
        Me.fraDataPeriod.Text = "Data Collection Period"
        '
        'optBackTest
        '
        Me.optBackTest.Location = New System.Drawing.Point(8, 18)
        Me.optBackTest.Name = "optBackTest"
        Me.optBackTest.Size = New System.Drawing.Size(200, 18)
        Me.optBackTest.Text = "Use backtest"
        '
        'optBarsPriorTo
        '
        Me.optBarsPriorTo.Location = New System.Drawing.Point(8, 42)
        Me.optBarsPriorTo.Name = "optBarsPriorTo"
        Me.optBarsPriorTo.Size = New System.Drawing.Size(60, 18)
        '
        'txtBarsPriorTo
        '
        Me.txtBarsPriorTo.Location = New System.Drawing.Point(70, 40)
        Me.txtBarsPriorTo.Name = "txtBarsPriorTo"
        Me.txtBarsPriorTo.Size = New System.Drawing.Size(60, 20)
        Me.txtBarsPriorTo.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblBarsPriorTo
        '
        Me.lblBarsPriorTo.Location = New System.Drawing.Point(135, 43)
        Me.lblBarsPriorTo.Name = "lblBarsPriorTo"
        Me.lblBarsPriorTo.Size = New System.Drawing.Size(70, 16)
        Me.lblBarsPriorTo.Text = "bars prior to"
        '
        'dtpLastDate
        '
        Me.dtpLastDate.Location = New System.Drawing.Point(210, 40)
        Me.dtpLastDate.Name = "dtpLastDate"
        Me.dtpLastDate.Size = New System.Drawing.Size(120, 20)
        Me.dtpLastDate.Format = System.Windows.Forms.DateTimePickerFormat.Short
        '
        'chkDynamic
        '
        Me.chkDynamic.Location = New System.Drawing.Point(8, 70)
        Me.chkDynamic.Name = "chkDynamic"
        Me.chkDynamic.Size = New System.Drawing.Size(150, 18)
        Me.chkDynamic.Text = "Dynamic, retrain:"
        '
        'cmbDynamicStep
        '
        Me.cmbDynamicStep.Location = New System.Drawing.Point(160, 68)
        Me.cmbDynamicStep.Name = "cmbDynamicStep"
        Me.cmbDynamicStep.Size = New System.Drawing.Size(120, 21)
        Me.cmbDynamicStep.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.fraNetwork.Controls.Add(Me.lblInputs)
        Me.fraNetwork.Controls.Add(Me.lblHidden)
        Me.fraNetwork.Controls.Add(Me.txtHidden)
        Me.fraNetwork.Controls.Add(Me.chkExtraLayer)
        Me.fraNetwork.Controls.Add(Me.txtHiddenTwo)
        Me.fraNetwork.Controls.Add(Me.lblTransfer)
        Me.fraNetwork.Controls.Add(Me.cmbTransfer)
        Me.fraNetwork.Controls.Add(Me.lblTrainFor)
        Me.fraNetwork.Controls.Add(Me.cmbTrainFor)
        Me.fraNetwork.Controls.Add(Me.chkGlobal)
        Me.fraNetwork.Controls.Add(Me.chkShowLong)
        Me.fraTraining.Controls.Add(Me.chkAutomatic)
        Me.fraTraining.Controls.Add(Me.lblLearningRate)
        Me.fraTraining.Controls.Add(Me.txtLearningRate)
        Me.fraTraining.Controls.Add(Me.chkAdaptive)
        Me.fraTraining.Controls.Add(Me.lblMomentum)
        Me.fraTraining.Controls.Add(Me.txtMomentum)
        Me.fraTraining.Controls.Add(Me.lblMaxError)
        Me.fraTraining.Controls.Add(Me.txtMaxError)
        Me.fraTraining.Controls.Add(Me.lblOutlier)
        Me.fraTraining.Controls.Add(Me.txtOutlier)
        Me.fraTraining.Controls.Add(Me.lblMaxSamples)
        Me.fraTraining.Controls.Add(Me.txtMaxSamples)
        Me.fraTraining.Controls.Add(Me.chkValidation)
        Me.fraTraining.Controls.Add(Me.txtValidation)
        Me.fraTraining.Controls.Add(Me.chkGeneralization)
        Me.fraTraining.Controls.Add(Me.txtGeneralization)
        Me.fraTraining.Controls.Add(Me.lblRescale)
        Me.fraTraining.Controls.Add(Me.cmbRescale)
        Me.fraTraining.Controls.Add(Me.chkDataMining)
        Me.fraConvergence.Controls.Add(Me.optManual)
        Me.fraConvergence.Controls.Add(Me.optEpochs)
        Me.fraConvergence.Controls.Add(Me.txtEpochs)
        Me.fraDataPeriod.Controls.Add(Me.optBackTest)
        Me.fraDataPeriod.Controls.Add(Me.optBarsPriorTo)
        Me.fraDataPeriod.Controls.Add(Me.txtBarsPriorTo)
        Me.fraDataPeriod.Controls.Add(Me.lblBarsPriorTo)
        Me.fraDataPeriod.Controls.Add(Me.dtpLastDate)
        Me.fraDataPeriod.Controls.Add(Me.chkDynamic)
        Me.fraDataPeriod.Controls.Add(Me.cmbDynamicStep)
        '
        'ctlNNSettings
        '
        Me.Name = "ctlNNSettings"
        Me.Size = New System.Drawing.Size(402, 566)
        Me.Controls.Add(Me.fraNetwork)
        Me.Controls.Add(Me.fraTraining)
        Me.Controls.Add(Me.fraConvergence)
        Me.Controls.Add(Me.fraDataPeriod)
        Me.fraNetwork.ResumeLayout(False)
        Me.fraTraining.ResumeLayout(False)
        Me.fraConvergence.ResumeLayout(False)
        Me.fraDataPeriod.ResumeLayout(False)
        Me.ResumeLayout(False)
    End Sub

End Class
