Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

''' <summary>
''' The matrix settings page of the Consensus block's settings (098 frmBlockConsensusSettings):
''' Initialize shows a matrix's settings, GetValues writes them to a matrix. Dirty, NeedMining and
''' NeedSamples tell the caller which stored results the changes make stale: any change needs a
''' new matrix, a new bin count, scope or data-mining choice new statistics, and a new side or
''' collection period new samples.
''' </summary>
Public Class ctlMatrixSettings

    Private moMatrix As CMatrix
    Private mbLoading As Boolean
    Private mbDirty As Boolean
    Private mbNeedMining As Boolean
    Private mbNeedSamples As Boolean

    ''' <summary>
    ''' Shows oMatrix's settings. bShowTrainFor offers the choice of sides, bResearch the
    ''' data-mining-only run. With a strategy-finder delegate the settings are shown but locked, as
    ''' the finder varies the block's parameters and not its training.
    ''' </summary>
    Public Sub Initialize(ByVal oMatrix As CMatrix, ByVal bShowTrainFor As Boolean, ByVal bResearch As Boolean, ByVal delAddParam As EldeLin.CStrategyBlockBase.DelegateAddStrategyFinderParameter)
        Dim sNativeInfo As String = String.Empty

        Try
            mbLoading = True
            moMatrix = oMatrix

            cmbTrainFor.Items.Clear()
            cmbTrainFor.Items.Add(TL("Long and Short"))
            cmbTrainFor.Items.Add(TL("Long"))
            cmbTrainFor.Items.Add(TL("Short"))

            txtOrder.Text = CStr(oMatrix.NumBins)
            chkGlobal.Checked = oMatrix.Global
            cmbTrainFor.SelectedIndex = CInt(oMatrix.TrainFor)
            chkDataMining.Checked = oMatrix.DataMining
            chkAutomatic.Checked = oMatrix.Automatic
            txtPopulation.Text = CStr(oMatrix.Population)
            txtSurvivors.Text = CStr(oMatrix.Survivors)
            txtMutation.Text = CStr(oMatrix.MutationRate)
            txtMaxSamples.Text = CStr(oMatrix.MaxSamples)
            optManual.Checked = oMatrix.Manual
            optEpochs.Checked = Not oMatrix.Manual
            txtEpochs.Text = CStr(oMatrix.Epochs)
            txtConvergenceStop.Text = CStr(oMatrix.ConvergenceStop)
            optBackTest.Checked = oMatrix.BackTest
            optBarsPriorTo.Checked = Not oMatrix.BackTest
            txtBarsPriorTo.Text = CStr(oMatrix.BarsPriorTo)
            dtpLastDate.Value = oMatrix.LastDate

            lblTrainFor.Visible = bShowTrainFor
            cmbTrainFor.Visible = bShowTrainFor
            chkDataMining.Visible = bResearch

            fraMatrix.Enabled = delAddParam Is Nothing
            fraGASettings.Enabled = delAddParam Is Nothing
            fraConvergence.Enabled = delAddParam Is Nothing
            fraDataPeriod.Enabled = delAddParam Is Nothing

            EnableControls()
            If chkAutomatic.Checked Then SetAutomaticSettings()

            ' Cleared last: setting the boxes above raised their change events.
            mbLoading = False
            mbDirty = False
            mbNeedMining = False
            mbNeedSamples = False
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>Writes the settings shown to oMatrix (call ValidateInput first).</summary>
    Public Sub GetValues(ByRef oMatrix As CMatrix)
        Dim sNativeInfo As String = String.Empty

        Try
            oMatrix.NumBins = CShort(txtOrder.Text)
            oMatrix.Global = chkGlobal.Checked
            oMatrix.TrainFor = CType(Math.Max(0, cmbTrainFor.SelectedIndex), CMatrix.enuTrainFor)
            oMatrix.DataMining = chkDataMining.Checked
            oMatrix.Automatic = chkAutomatic.Checked
            oMatrix.Population = CInt(txtPopulation.Text)
            oMatrix.Survivors = CInt(txtSurvivors.Text)
            oMatrix.MutationRate = CInt(txtMutation.Text)
            oMatrix.MaxSamples = CInt(txtMaxSamples.Text)
            oMatrix.Manual = optManual.Checked
            oMatrix.Epochs = CInt(txtEpochs.Text)
            oMatrix.ConvergenceStop = CInt(txtConvergenceStop.Text)
            oMatrix.BackTest = optBackTest.Checked
            oMatrix.BarsPriorTo = CInt(txtBarsPriorTo.Text)
            oMatrix.LastDate = dtpLastDate.Value.Date
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' With Automatic checked, sets the genetic algorithm from the matrix's number of inputs and
    ''' the bins shown: a population of 10 per input (at least 100), one survivor in 20 (at least
    ''' 5), 10% mutation and about 100 samples per bin (at least 10000).
    ''' </summary>
    Public Sub SetAutomaticSettings()
        Dim nPopulation As Integer
        Dim nBins As Integer

        If Not chkAutomatic.Checked OrElse moMatrix Is Nothing Then Exit Sub
        If Not Integer.TryParse(txtOrder.Text, nBins) Then nBins = moMatrix.NumBins
        nPopulation = Math.Max(100, 10 * moMatrix.Inputs)
        txtPopulation.Text = CStr(nPopulation)
        txtSurvivors.Text = CStr(Math.Max(5, nPopulation \ 20))
        txtMutation.Text = "10"
        txtMaxSamples.Text = CStr(Math.Max(10000, 100 * moMatrix.Inputs * nBins))
    End Sub

    ''' <summary>Takes the place and size of the (hidden) control that marks it on the form.</summary>
    Public Sub SetControlSize(ByVal oControl As System.Windows.Forms.Control)
        Dim sNativeInfo As String = String.Empty

        Try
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
    ''' Checks each box holds a whole number in its range; the first that does not gets the focus
    ''' and, with bShowMessage, a message.
    ''' </summary>
    Public Function ValidateInput(ByVal bShowMessage As Boolean) As Boolean
        Dim nPopulation As Integer

        If Not CheckRange(txtOrder, 2, 100, "bins per variable", bShowMessage) Then Return False
        If Not CheckRange(txtPopulation, 2, 100000, "population size", bShowMessage) Then Return False
        nPopulation = CInt(txtPopulation.Text)
        If Not CheckRange(txtSurvivors, 1, nPopulation - 1, "number of survivors", bShowMessage) Then Return False
        If Not CheckRange(txtMutation, 0, 100, "mutation rate", bShowMessage) Then Return False
        If Not CheckRange(txtMaxSamples, 10, Integer.MaxValue, "maximum number of samples", bShowMessage) Then Return False
        If Not CheckRange(txtEpochs, 1, Integer.MaxValue, "number of epochs", bShowMessage) Then Return False
        If Not CheckRange(txtConvergenceStop, 0, Integer.MaxValue, "convergence stop", bShowMessage) Then Return False
        If Not CheckRange(txtBarsPriorTo, 1, Integer.MaxValue, "number of bars", bShowMessage) Then Return False
        Return True
    End Function

    Private Function CheckRange(ByVal txtBox As System.Windows.Forms.TextBox, ByVal nMin As Integer, ByVal nMax As Integer, ByVal sName As String, ByVal bShowMessage As Boolean) As Boolean
        Dim nValue As Integer

        If Integer.TryParse(Trim(txtBox.Text), nValue) AndAlso nValue >= nMin AndAlso nValue <= nMax Then Return True
        If bShowMessage Then
            MsgBox(TL("The %1 must be a whole number from %2 to %3.", TL(sName), nMin, nMax), MsgBoxStyle.Exclamation, TL("Matrix Settings"))
        End If
        txtBox.Focus()
        Return False
    End Function

    Private Sub EnableControls()
        txtPopulation.Enabled = Not chkAutomatic.Checked
        txtSurvivors.Enabled = Not chkAutomatic.Checked
        txtMutation.Enabled = Not chkAutomatic.Checked
        txtMaxSamples.Enabled = Not chkAutomatic.Checked
        txtEpochs.Enabled = optEpochs.Checked
        txtBarsPriorTo.Enabled = optBarsPriorTo.Checked
        dtpLastDate.Enabled = optBarsPriorTo.Checked
    End Sub

    Private Sub chkAutomatic_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkAutomatic.CheckedChanged
        If mbLoading Then Exit Sub
        EnableControls()
        SetAutomaticSettings()
        mbDirty = True
    End Sub

    ''' <summary>Changes that only need the matrix trained again.</summary>
    Private Sub TrainingChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPopulation.TextChanged, txtSurvivors.TextChanged, txtMutation.TextChanged, txtMaxSamples.TextChanged, txtEpochs.TextChanged, txtConvergenceStop.TextChanged, optManual.CheckedChanged, optEpochs.CheckedChanged
        If mbLoading Then Exit Sub
        EnableControls()
        mbDirty = True
    End Sub

    ''' <summary>Changes of the bins, scope or data-mining run: the statistics are stale too.</summary>
    Private Sub MiningChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrder.TextChanged, chkGlobal.CheckedChanged, chkDataMining.CheckedChanged
        If mbLoading Then Exit Sub
        If sender Is txtOrder Then SetAutomaticSettings()
        mbDirty = True
        mbNeedMining = True
    End Sub

    ''' <summary>Changes of the sides or the collection period: new samples are needed.</summary>
    Private Sub SamplesChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbTrainFor.SelectedIndexChanged, optBackTest.CheckedChanged, optBarsPriorTo.CheckedChanged, txtBarsPriorTo.TextChanged, dtpLastDate.ValueChanged
        If mbLoading Then Exit Sub
        EnableControls()
        mbDirty = True
        mbNeedMining = True
        mbNeedSamples = True
    End Sub

    Public ReadOnly Property Dirty() As Boolean
        Get
            Return mbDirty
        End Get
    End Property

    Public ReadOnly Property NeedMining() As Boolean
        Get
            Return mbNeedMining
        End Get
    End Property

    Public ReadOnly Property NeedSamples() As Boolean
        Get
            Return mbNeedSamples
        End Get
    End Property

End Class
