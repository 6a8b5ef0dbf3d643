''' <summary>
''' The matrix settings control as 098's frmBlockConsensusSettings uses it: Initialize with the long
''' matrix, SetAutomaticSettings after the inputs change, ValidateInput, the Dirty / NeedMining /
''' NeedSamples flags and GetValues into both matrices.
''' </summary>
Public Class MatrixSettingsTests

    Private Shared Function Find(Of T As Control)(ByVal oParent As Control, ByVal sName As String) As T
        Return CType(oParent.Controls.Find(sName, True)(0), T)
    End Function

    <Fact>
    Public Sub ShowsEditsAndWritesTheSettings()
        Dim oMatrix As New CMatrix()
        oMatrix.Inputs = 4
        oMatrix.NumBins = 8
        oMatrix.Automatic = False
        oMatrix.Population = 40
        oMatrix.Survivors = 4
        oMatrix.TrainFor = CMatrix.enuTrainFor.enuTrainForShort
        oMatrix.BackTest = False
        oMatrix.BarsPriorTo = 500
        oMatrix.LastDate = #6/30/2020#
        Using oForm As New Form(), oCtl As New ctlMatrixSettings()
            oForm.Controls.Add(oCtl)
            ' The control is initialized with the long matrix only, and its values are read back
            ' into both matrices below.
            oCtl.Initialize(oMatrix, True, True, Nothing)
            Assert.Equal("8", Find(Of TextBox)(oCtl, "txtOrder").Text)
            ' Short shows as index 2, and index 0 is read back as enuTrainForBoth at the end of
            ' this test.
            Assert.Equal(2, Find(Of ComboBox)(oCtl, "cmbTrainFor").SelectedIndex)
            ' A freshly initialized control is not Dirty.
            Assert.False(oCtl.Dirty)

            ' Population alone: retrain only.
            Find(Of TextBox)(oCtl, "txtPopulation").Text = "60"
            ' A population change sets Dirty but not NeedMining, so only retraining is flagged.
            Assert.True(oCtl.Dirty)
            Assert.False(oCtl.NeedMining)
            ' Bins: new statistics; the side: new samples.
            Find(Of TextBox)(oCtl, "txtOrder").Text = "12"
            ' A new bin count sets NeedMining without NeedSamples; only changing the side sets
            ' NeedSamples.
            Assert.True(oCtl.NeedMining)
            Assert.False(oCtl.NeedSamples)
            Find(Of ComboBox)(oCtl, "cmbTrainFor").SelectedIndex = 0
            Assert.True(oCtl.NeedSamples)

            Assert.True(oCtl.ValidateInput(False))
            Dim oLong As New CMatrix(), oShort As New CMatrix()
            ' The same control writes both matrices, so long and short receive identical edited
            ' values.
            oCtl.GetValues(oLong)
            oCtl.GetValues(oShort)
            Assert.Equal(12S, oShort.NumBins)
            Assert.Equal(60, oLong.Population)
            Assert.Equal(CMatrix.enuTrainFor.enuTrainForBoth, oLong.TrainFor)
            Assert.False(oLong.BackTest)
            Assert.Equal(500, oLong.BarsPriorTo)
            Assert.Equal(#6/30/2020#, oLong.LastDate)
        End Using
    End Sub

    <Fact>
    Public Sub AutomaticSettingsFollowTheInputs()
        Dim oMatrix As New CMatrix()
        oMatrix.Inputs = 3
        Using oForm As New Form(), oCtl As New ctlMatrixSettings()
            oForm.Controls.Add(oCtl)
            oCtl.Initialize(oMatrix, True, False, Nothing)
            ' With Automatic left at the new matrix's default, the population box is disabled.
            Assert.False(Find(Of TextBox)(oCtl, "txtPopulation").Enabled)
            ' The settings form adds inputs, then asks for the automatic settings again.
            oMatrix.Inputs = 30
            ' The control reads Inputs from the matrix passed to Initialize, so changing
            ' oMatrix.Inputs takes effect here; for 30 inputs the expected values are 300, 15 and
            ' 30000.
            oCtl.SetAutomaticSettings()
            Assert.Equal("300", Find(Of TextBox)(oCtl, "txtPopulation").Text)
            Assert.Equal("15", Find(Of TextBox)(oCtl, "txtSurvivors").Text)
            Assert.Equal("30000", Find(Of TextBox)(oCtl, "txtMaxSamples").Text)
            Assert.False(Find(Of CheckBox)(oCtl, "chkDataMining").Visible)
        End Using
    End Sub

    <Fact>
    Public Sub SurvivorsMustBeFewerThanThePopulation()
        Dim oMatrix As New CMatrix()
        oMatrix.Automatic = False
        oMatrix.Population = 10
        oMatrix.Survivors = 10
        Using oForm As New Form(), oCtl As New ctlMatrixSettings()
            oForm.Controls.Add(oCtl)
            oCtl.Initialize(oMatrix, True, False, Nothing)
            ' Survivors equal to Population fail validation; 9 against 10 passes; a non-numeric
            ' bin count fails again.
            Assert.False(oCtl.ValidateInput(False))
            Find(Of TextBox)(oCtl, "txtSurvivors").Text = "9"
            Assert.True(oCtl.ValidateInput(False))
            Find(Of TextBox)(oCtl, "txtOrder").Text = "x"
            Assert.False(oCtl.ValidateInput(False))
        End Using
    End Sub

    <Fact>
    Public Sub StrategyFinderLocksTheSettings()
        Using oForm As New Form(), oCtl As New ctlMatrixSettings()
            oForm.Controls.Add(oCtl)
            ' Passing any callback here instead of Nothing makes the control disable both the
            ' genetic-algorithm and matrix groups.
            oCtl.Initialize(New CMatrix(), True, False, Sub(asParam, nType, bDisplay, fMin, fMax, fStep)
                                                       End Sub)
            Assert.False(Find(Of GroupBox)(oCtl, "fraGASettings").Enabled)
            Assert.False(Find(Of GroupBox)(oCtl, "fraMatrix").Enabled)
        End Using
    End Sub

End Class
