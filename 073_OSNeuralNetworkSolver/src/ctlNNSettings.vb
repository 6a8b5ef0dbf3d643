' Binds a settings page to two CNeuralNetwork objects. Initialize fills the lists and shows the
' long network's values while mbLoading keeps the change handlers quiet. After that, any edit
' re-runs EnableControls and sets mbDirty. ValidateInput checks the text boxes. GetValues or
' SaveSettings then copy the controls into both networks through WriteNetwork. With Automatic
' checked, the size and rate boxes are disabled and each network computes those values itself.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

''' <summary>
''' The network settings page of the NN Score block's dialog (098 frmBlockScoring): Initialize
''' shows the long and short networks' settings, GetValues writes them back. Both networks share
''' the settings shown; with Automatic checked each network sizes its layers, samples and rates
''' from its own number of inputs (CNeuralNetwork.SetAutomaticSettings). Dirty tells the dialog
''' that trained networks no longer match.
''' </summary>
Public Class ctlNNSettings

    ''' <summary>
    ''' Both network fields hold the objects passed to Initialize. ChangeInput, SaveSettings,
    ''' SetAutomaticSettings and the Automatic handler do nothing while these are Nothing, that is,
    ''' before Initialize.
    ''' </summary>
    Private moLongNN As CNeuralNetwork
    Private moShortNN As CNeuralNetwork
    ''' <summary>
    ''' While True, every change handler returns at once, so filling controls from code neither
    ''' marks the page dirty nor re-runs EnableControls.
    ''' </summary>
    Private mbLoading As Boolean
    ''' <summary>
    ''' Set by any user edit and by ChangeInput, and cleared only at the end of Initialize.
    ''' </summary>
    Private mbDirty As Boolean

    ''' <summary>
    ''' Shows the settings of oLongNN (oShortNN takes the same). bShowTrainFor offers the choice of
    ''' sides, bResearch the data-mining run. With a strategy-finder delegate the settings are shown
    ''' but locked, as the finder varies the block's parameters and not its training.
    ''' </summary>
    Public Sub Initialize(ByVal oLongNN As CNeuralNetwork, ByVal oShortNN As CNeuralNetwork, ByVal bShowLong As Boolean, ByVal bShowTrainFor As Boolean, ByVal bResearch As Boolean, ByVal delAddParam As EldeLin.CStrategyBlockBase.DelegateAddStrategyFinderParameter)
        Dim sNativeInfo As String = String.Empty

        Try
            ' Set before any control is touched, because clearing the lists and setting Text or
            ' Checked below raises the handled change events.
            mbLoading = True
            moLongNN = oLongNN
            moShortNN = oShortNN

            ' The list order must match the enum numbering: ShowNetwork sets SelectedIndex from
            ' the enum value, and WriteNetwork casts SelectedIndex back to the enum.
            cmbTransfer.Items.Clear()
            cmbTransfer.Items.Add(TL("Hyperbolic tangent"))
            cmbTransfer.Items.Add(TL("Sigmoid"))
            cmbTrainFor.Items.Clear()
            cmbTrainFor.Items.Add(TL("Long and Short"))
            cmbTrainFor.Items.Add(TL("Long"))
            cmbTrainFor.Items.Add(TL("Short"))
            cmbRescale.Items.Clear()
            cmbRescale.Items.Add(TL("None"))
            cmbRescale.Items.Add(TL("Linear"))
            cmbRescale.Items.Add(TL("Z-score"))
            ' In the order of CNeuralNetwork.enuDynamicStepType.
            cmbDynamicStep.Items.Clear()
            cmbDynamicStep.Items.Add(TL("Daily"))
            cmbDynamicStep.Items.Add(TL("Weekly"))
            cmbDynamicStep.Items.Add(TL("Monthly"))
            cmbDynamicStep.Items.Add(TL("Quarterly"))
            cmbDynamicStep.Items.Add(TL("Yearly"))
            cmbDynamicStep.Items.Add(TL("Biyearly"))

            ' Only the long network's values are shown; GetValues later writes these same values
            ' into the short network too.
            ShowNetwork(oLongNN)
            chkShowLong.Checked = bShowLong
            ShowInputs(oLongNN.Inputs, oShortNN.Inputs)

            lblTrainFor.Visible = bShowTrainFor
            cmbTrainFor.Visible = bShowTrainFor
            chkDataMining.Visible = bResearch

            ' Without a strategy-finder delegate all four frames stay editable.
            fraNetwork.Enabled = delAddParam Is Nothing
            fraTraining.Enabled = delAddParam Is Nothing
            fraConvergence.Enabled = delAddParam Is Nothing
            fraDataPeriod.Enabled = delAddParam Is Nothing

            ' Runs after the values are loaded, so the enabled states follow the loaded check
            ' boxes and options.
            EnableControls()

            ' Cleared last: setting the boxes above raised their change events.
            mbLoading = False
            mbDirty = False
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>Writes the settings shown to both networks (call ValidateInput first).</summary>
    Public Sub GetValues(ByRef oLongNN As CNeuralNetwork, ByRef oShortNN As CNeuralNetwork, ByRef bShowLong As Boolean)
        Dim sNativeInfo As String = String.Empty

        Try
            ' Both networks receive identical settings. With Automatic checked, each then resizes
            ' from its own Inputs, so their sizes can still differ.
            WriteNetwork(oLongNN)
            WriteNetwork(oShortNN)
            bShowLong = chkShowLong.Checked
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>The block's inputs changed: the networks take the new counts.</summary>
    Public Sub ChangeInput(ByVal nLongInputs As Integer, ByVal nShortInputs As Integer)
        If moLongNN Is Nothing Then Exit Sub
        ' CShort throws an OverflowException for counts above 32767.
        moLongNN.Inputs = CShort(nLongInputs)
        moShortNN.Inputs = CShort(nShortInputs)
        ShowInputs(nLongInputs, nShortInputs)
        ' Networks trained for the old input counts no longer fit, so the page counts as changed.
        mbDirty = True
    End Sub

    ''' <summary>Writes the settings shown to the networks given at Initialize, with these input counts.</summary>
    Public Sub SaveSettings(ByVal nLongInputs As Integer, ByVal nShortInputs As Integer)
        ' Unlike ChangeInput, this leaves mbDirty untouched.
        If moLongNN Is Nothing Then Exit Sub
        moLongNN.Inputs = CShort(nLongInputs)
        moShortNN.Inputs = CShort(nShortInputs)
        WriteNetwork(moLongNN)
        WriteNetwork(moShortNN)
    End Sub

    ''' <summary>
    ''' With Automatic checked, sizes the long (bLong) or short network for nInputs inputs; the
    ''' long network's sizes are shown.
    ''' </summary>
    Public Sub SetAutomaticSettings(ByVal nInputs As Integer, ByVal bLong As Boolean)
        Dim oNN As CNeuralNetwork = If(bLong, moLongNN, moShortNN)

        If oNN Is Nothing OrElse Not chkAutomatic.Checked Then Exit Sub
        oNN.Inputs = CShort(nInputs)
        ' Recomputes the sizes and rates from the Inputs just set.
        oNN.SetAutomaticSettings()
        If bLong Then
            ' The previous mbLoading value is restored rather than cleared, so a call made during
            ' loading does not end loading early. While it is True, the box updates in ShowSizes
            ' do not mark the page dirty.
            Dim bLoading As Boolean = mbLoading
            mbLoading = True
            ' Only the long network is shown, matching what Initialize displays.
            ShowSizes(oNN)
            mbLoading = bLoading
        End If
    End Sub

    ''' <summary>Takes the place and size of the (hidden) control that marks it on the form.</summary>
    Public Sub SetControlSize(ByVal oControl As System.Windows.Forms.Control)
        Dim sNativeInfo As String = String.Empty

        Try
            ' Parent is set first so the page joins the marker's container before taking its
            ' anchor, size, location and dock.
            Parent = oControl.Parent
            Anchor = oControl.Anchor
            Size = oControl.Size
            Location = oControl.Location
            Dock = oControl.Dock
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Checks each box holds a number in its range; the first that does not gets the focus and,
    ''' with bShowMessage, a message.
    ''' </summary>
    Public Function ValidateInput(ByVal bShowMessage As Boolean) As Boolean
        ' Checks run in the page's order and stop at the first failure, so at most one message
        ' appears. For example, "0" neurons parses but is below 1, so the check fails and
        ' txtHidden gets the focus.
        If Not CheckRange(txtHidden, 1, 1000, "number of hidden neurons", bShowMessage) Then Return False
        ' The second layer is checked only when the extra layer is on; otherwise WriteNetwork
        ' stores 0 and ignores the box.
        If chkExtraLayer.Checked AndAlso Not CheckRange(txtHiddenTwo, 1, 1000, "number of neurons of the second layer", bShowMessage) Then Return False
        If Not CheckRange(txtLearningRate, 0.0001, 10, "learning rate", bShowMessage) Then Return False
        If Not CheckRange(txtMomentum, 0, 1, "momentum", bShowMessage) Then Return False
        If Not CheckRange(txtMaxError, 0, 100, "maximum error", bShowMessage) Then Return False
        If Not CheckRange(txtOutlier, 0, 100, "outlier limit", bShowMessage) Then Return False
        If Not CheckRange(txtMaxSamples, 10, Integer.MaxValue, "maximum number of samples", bShowMessage) Then Return False
        ' The share boxes are checked only when their option is on.
        If chkValidation.Checked AndAlso Not CheckRange(txtValidation, 1, 50, "share of validation samples", bShowMessage) Then Return False
        If chkGeneralization.Checked AndAlso Not CheckRange(txtGeneralization, 1, 50, "share of generalization samples", bShowMessage) Then Return False
        If Not CheckRange(txtEpochs, 1, Integer.MaxValue, "number of epochs", bShowMessage) Then Return False
        If Not CheckRange(txtBarsPriorTo, 1, Integer.MaxValue, "number of bars", bShowMessage) Then Return False
        Return True
    End Function

    Public ReadOnly Property Dirty() As Boolean
        Get
            Return mbDirty
        End Get
    End Property

    Private Function CheckRange(ByVal txtBox As System.Windows.Forms.TextBox, ByVal fMin As Double, ByVal fMax As Double, ByVal sName As String, ByVal bShowMessage As Boolean) As Boolean
        Dim fValue As Double

        ' The text is trimmed and parsed with the current culture, and both bounds are inclusive.
        ' Fractions pass here, so "12.5" neurons is accepted and later rounded by CShort in
        ' WriteNetwork.
        If Double.TryParse(Trim(txtBox.Text), fValue) AndAlso fValue >= fMin AndAlso fValue <= fMax Then Return True
        If bShowMessage Then
            ' The setting's name is translated on its own, then placed with the bounds into %1 to
            ' %3.
            MsgBox(TL("The %1 must be a number from %2 to %3.", TL(sName), fMin, fMax), MsgBoxStyle.Exclamation, TL("Network Settings"))
        End If
        ' The focus moves even when no message is shown.
        txtBox.Focus()
        Return False
    End Function

    Private Sub ShowInputs(ByVal nLongInputs As Integer, ByVal nShortInputs As Integer)
        lblInputs.Text = TL("Inputs: %1 long, %2 short.", nLongInputs, nShortInputs)
    End Sub

    Private Sub ShowSizes(ByVal oNN As CNeuralNetwork)
        ' These are exactly the values that Automatic computes and that EnableControls disables.
        txtHidden.Text = CStr(oNN.HiddenNeurons)
        chkExtraLayer.Checked = oNN.ExtraLayer
        txtHiddenTwo.Text = CStr(oNN.HiddenNeuronsTwo)
        txtLearningRate.Text = CStr(oNN.LearningRate)
        chkAdaptive.Checked = oNN.Adaptive
        txtMomentum.Text = CStr(oNN.Momentum)
        txtMaxError.Text = CStr(oNN.MaxError)
        txtOutlier.Text = CStr(oNN.OutlierStDev)
        txtMaxSamples.Text = CStr(oNN.MaxSamples)
    End Sub

    Private Sub ShowNetwork(ByVal oNN As CNeuralNetwork)
        ShowSizes(oNN)
        cmbTransfer.SelectedIndex = CInt(oNN.TransferFunction)
        cmbTrainFor.SelectedIndex = CInt(oNN.TrainFor)
        chkGlobal.Checked = oNN.Global
        chkAutomatic.Checked = oNN.Automatic
        chkValidation.Checked = oNN.Validation
        txtValidation.Text = CStr(oNN.ValidationSamples)
        chkGeneralization.Checked = oNN.Generalization
        txtGeneralization.Text = CStr(oNN.GeneralizationSamples)
        cmbRescale.SelectedIndex = CInt(oNN.RescaleMethod)
        chkDataMining.Checked = oNN.DataMining
        optManual.Checked = oNN.Manual
        ' The two option pairs are set opposite to each other from one flag each, so exactly one
        ' option of each pair is checked.
        optEpochs.Checked = Not oNN.Manual
        txtEpochs.Text = CStr(oNN.Epochs)
        optBackTest.Checked = oNN.BackTest
        optBarsPriorTo.Checked = Not oNN.BackTest
        txtBarsPriorTo.Text = CStr(oNN.BarsPriorTo)
        ' A LastDate older than the picker's MinDate, such as an unset date, would be rejected by
        ' the DateTimePicker, so today's date is shown instead.
        dtpLastDate.Value = If(oNN.LastDate < dtpLastDate.MinDate, Today, oNN.LastDate)
        chkDynamic.Checked = oNN.Dynamic
        cmbDynamicStep.SelectedIndex = CInt(oNN.DynamicStep)
    End Sub

    Private Sub WriteNetwork(ByVal oNN As CNeuralNetwork)
        ' Math.Max maps SelectedIndex -1 (no selection) to enum value 0.
        oNN.TransferFunction = CType(Math.Max(0, cmbTransfer.SelectedIndex), CNeuralNetwork.enuTransferFunction)
        oNN.TrainFor = CType(Math.Max(0, cmbTrainFor.SelectedIndex), CNeuralNetwork.enuTrainFor)
        oNN.Global = chkGlobal.Checked
        oNN.Automatic = chkAutomatic.Checked
        oNN.Validation = chkValidation.Checked
        oNN.ValidationSamples = CSng(txtValidation.Text)
        oNN.Generalization = chkGeneralization.Checked
        oNN.GeneralizationSamples = CSng(txtGeneralization.Text)
        oNN.RescaleMethod = CType(Math.Max(0, cmbRescale.SelectedIndex), CNeuralNetwork.enuRescaleMethod)
        oNN.DataMining = chkDataMining.Checked
        oNN.Manual = optManual.Checked
        oNN.Epochs = CInt(txtEpochs.Text)
        oNN.BackTest = optBackTest.Checked
        oNN.BarsPriorTo = CInt(txtBarsPriorTo.Text)
        ' Only the date part is stored; any time of day is dropped.
        oNN.LastDate = dtpLastDate.Value.Date
        oNN.Dynamic = chkDynamic.Checked
        oNN.DynamicStep = CType(Math.Max(0, cmbDynamicStep.SelectedIndex), CNeuralNetwork.enuDynamicStepType)
        ' When Automatic is checked, the manual size boxes are never read.
        If chkAutomatic.Checked Then
            ' Each network's sizes follow its own number of inputs.
            oNN.SetAutomaticSettings()
        Else
            oNN.HiddenNeurons = CShort(txtHidden.Text)
            oNN.ExtraLayer = chkExtraLayer.Checked
            ' Without an extra layer the second layer is stored as 0, whatever its box holds.
            oNN.HiddenNeuronsTwo = CShort(If(chkExtraLayer.Checked, txtHiddenTwo.Text, "0"))
            oNN.LearningRate = CSng(txtLearningRate.Text)
            oNN.Adaptive = chkAdaptive.Checked
            oNN.Momentum = CSng(txtMomentum.Text)
            oNN.MaxError = CSng(txtMaxError.Text)
            oNN.OutlierStDev = CSng(txtOutlier.Text)
            oNN.MaxSamples = CInt(txtMaxSamples.Text)
        End If
    End Sub

    Private Sub EnableControls()
        ' Size and rate boxes are editable only when Automatic is off, matching the branch
        ' WriteNetwork takes.
        Dim bManualSizes As Boolean = Not chkAutomatic.Checked
        txtHidden.Enabled = bManualSizes
        chkExtraLayer.Enabled = bManualSizes
        ' The second-layer box also needs the extra layer checked.
        txtHiddenTwo.Enabled = bManualSizes AndAlso chkExtraLayer.Checked
        txtLearningRate.Enabled = bManualSizes
        chkAdaptive.Enabled = bManualSizes
        txtMomentum.Enabled = bManualSizes
        txtMaxError.Enabled = bManualSizes
        txtOutlier.Enabled = bManualSizes
        txtMaxSamples.Enabled = bManualSizes
        txtValidation.Enabled = chkValidation.Checked
        txtGeneralization.Enabled = chkGeneralization.Checked
        txtEpochs.Enabled = optEpochs.Checked
        txtBarsPriorTo.Enabled = optBarsPriorTo.Checked
        ' The last date belongs to the bars-prior-to choice, so it shares that option's state.
        dtpLastDate.Enabled = optBarsPriorTo.Checked
        cmbDynamicStep.Enabled = chkDynamic.Checked
    End Sub

    Private Sub chkAutomatic_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkAutomatic.CheckedChanged
        If mbLoading Then Exit Sub
        ' Checking Automatic resizes only the long network, so the shown values update; the short
        ' network is resized later in WriteNetwork. Unchecking leaves the computed values in the
        ' boxes and simply makes them editable.
        If chkAutomatic.Checked AndAlso moLongNN IsNot Nothing Then SetAutomaticSettings(moLongNN.Inputs, True)
        EnableControls()
        mbDirty = True
    End Sub

    ''' <summary>Any other change: the trained networks no longer match the settings.</summary>
    Private Sub SettingChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
        txtHidden.TextChanged, chkExtraLayer.CheckedChanged, txtHiddenTwo.TextChanged, cmbTransfer.SelectedIndexChanged, cmbTrainFor.SelectedIndexChanged,
        chkGlobal.CheckedChanged, txtLearningRate.TextChanged, chkAdaptive.CheckedChanged, txtMomentum.TextChanged, txtMaxError.TextChanged,
        txtOutlier.TextChanged, txtMaxSamples.TextChanged, chkValidation.CheckedChanged, txtValidation.TextChanged, chkGeneralization.CheckedChanged,
        txtGeneralization.TextChanged, cmbRescale.SelectedIndexChanged, chkDataMining.CheckedChanged, optManual.CheckedChanged, optEpochs.CheckedChanged,
        txtEpochs.TextChanged, optBackTest.CheckedChanged, optBarsPriorTo.CheckedChanged, txtBarsPriorTo.TextChanged, dtpLastDate.ValueChanged,
        chkDynamic.CheckedChanged, cmbDynamicStep.SelectedIndexChanged
        ' Ignores events raised while Initialize or SetAutomaticSettings fill the controls.
        If mbLoading Then Exit Sub
        EnableControls()
        mbDirty = True
    End Sub

End Class
