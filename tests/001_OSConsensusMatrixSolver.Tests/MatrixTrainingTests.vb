' Trains CMatrix through frmMatrixRun on temporary MatrixData databases, then checks the results
' the way the Consensus block uses them. The areas covered are scoring, reloading from tables,
' per-symbol storage, mining-only statistics, and bin layout by input type. The prediction and
' sample reports, the deletion calls and binary serialization are checked as well.
' AddAgreeingSamples writes the samples, Train runs the progress form for both sides with the same
' input types, and Answer clicks the confirmation boxes that some calls raise modally. Each test
' wraps its data in Using, so the file is deleted at the end.
Imports OSUtility

''' <summary>
''' The matrix as 098's Consensus block drives it: frmMatrixRun.Run trains on the collected
''' samples and saves; LoadDataTables / LoadMatrix bring it back; RunFuzzyLogic and RescaleScore
''' score; the settings form's Reset (frmMatrixReset, then DeleteMatrix / DeleteSamples /
''' ResetMatrix) removes it.
''' </summary>
Public Class MatrixTrainingTests

    ''' <summary>
    ''' 100 samples: k = i mod 10, Input1 = k, Input2 = 2k + 1, Target = 0.01 k. Both inputs agree,
    ''' so the bins' averages predict every target exactly.
    ''' </summary>
    Private Shared Sub AddAgreeingSamples(ByVal oData As MatrixData, ByVal bLong As Boolean, ByVal sSymbol As String, ByVal fSlope As Single)
        Dim afTarget(99) As Single
        Dim aafInputs(99)() As Single
        For i As Integer = 0 To 99
            ' Each k from 0 to 9 occurs ten times: i = 23 gives k = 3, inputs 3 and 7, and a
            ' target of 0.03 at slope 0.01.
            afTarget(i) = fSlope * (i Mod 10)
            aafInputs(i) = New Single() {i Mod 10, 2 * (i Mod 10) + 1}
        Next
        oData.AddSamples(bLong, sSymbol, afTarget, aafInputs)
    End Sub

    ''' <summary>
    ''' The form is shown non-modally before Run, and the same input types are passed for the long
    ''' and short sides. Run's result is returned, and the form is disposed afterwards.
    ''' </summary>
    Private Shared Function Train(ByVal oData As MatrixData, ByVal oLong As CMatrix, ByVal oShort As CMatrix, ByVal sSymbol As String, ByVal anTypes() As Integer) As Boolean
        Using oForm As New frmMatrixRun()
            oForm.Show()
            Return oForm.Run(MatrixData.BLOCK_ID, sSymbol, oLong, oShort, anTypes, anTypes, True)
        End Using
    End Function

    ''' <summary>
    ''' Polls the open forms every 200 ms and clicks the first button with this caption outside
    ''' frmMatrixReset. It must be armed before the call that raises the modal box.
    ''' </summary>
    Private Shared Function Answer(ByVal sButton As String) As Timer
        Dim oTimer As New Timer() With {.Interval = 200}
        AddHandler oTimer.Tick, Sub()
                                    For Each oForm As Form In Application.OpenForms
                                        For Each oControl As Control In oForm.Controls
                                            If TypeOf oControl Is Button AndAlso oControl.Text.Replace("&", "") = sButton AndAlso Not TypeOf oForm Is frmMatrixReset Then
                                                oTimer.Stop()
                                                CType(oControl, Button).PerformClick()
                                                Exit Sub
                                            End If
                                        Next
                                    Next
                                End Sub
        oTimer.Start()
        Return oTimer
    End Function

    <Fact>
    Public Sub TrainsPredictsSavesReloadsAndResets()
        Using oData As New MatrixData()
            AddAgreeingSamples(oData, True, "IBM", 0.01F)
            Dim oLong As CMatrix = oData.NewMatrix(2)
            Dim oShort As CMatrix = oData.NewMatrix(2)
            ' Training runs for at most 50 epochs, with ConvergenceStop set to 20.
            oLong.TrainFor = CMatrix.enuTrainFor.enuTrainForLong
            oLong.Epochs = 50
            oLong.ConvergenceStop = 20
            Assert.True(Train(oData, oLong, oShort, Nothing, New Integer() {0, 0}))

            ' Trained in memory: 3 and 7 fall in the bins of k = 3; scores run from 0 (k = 0) to 100.
            Assert.Equal(0.03F, oLong.RunFuzzyLogic(New Single() {3, 7}, New Boolean() {True, True}), 5)
            ' Outputs run from 0 for k = 0 to 0.09 for k = 9, so 0.03 rescales to 0.03 / 0.09 ×
            ' 100 = 33.333.
            Assert.Equal(33.333F, oLong.RescaleScore(oLong.RunFuzzyLogic(New Single() {3, 7}, New Boolean() {True, True})), 2)

            ' Reloaded as the block does it (LoadNetworksFromDB).
            Dim oLoaded As New CMatrix()
            Dim dtMatrix As DataTable = Nothing, dtGrid As DataTable = Nothing, dtOutput As DataTable = Nothing, dtCert As DataTable = Nothing
            Dim adtStats() As DataTable = Nothing
            Dim bLongExists, bShortExists As Boolean
            Dim oConn As CADOConnection = oData.Connect()
            ' Only the long side was trained, so only the long flag is set.
            Assert.True(oLoaded.CheckMatrixExistance(oConn, MatrixData.BLOCK_ID, bLongExists, bShortExists))
            Assert.True(bLongExists)
            Assert.False(bShortExists)
            Assert.True(oLoaded.LoadDataTables(oConn, True, MatrixData.BLOCK_ID, dtMatrix, dtGrid, dtOutput, dtCert, adtStats))
            oConn.Close()
            ' One statistics table comes back per input.
            Assert.Equal(2, adtStats.Length)
            ' The fresh matrix is given its input count before LoadMatrix rebuilds the grid from
            ' the tables.
            oLoaded.Inputs = 2
            Assert.True(oLoaded.LoadMatrix(dtMatrix, dtGrid, dtOutput, Nothing, New Integer() {0, 0}))
            Assert.True(oLoaded.CheckGridExistance())
            Assert.Equal(0.03F, oLoaded.RunFuzzyLogic(New Single() {3, 7}, New Boolean() {True, True}), 5)
            ' k = 9 gives inputs 9 and 19, the top output, which scores 100; k = 0 gives inputs 0
            ' and 1, which scores 0.
            Assert.Equal(100.0F, oLoaded.RescaleScore(oLoaded.RunFuzzyLogic(New Single() {9, 19}, New Boolean() {True, True})), 3)
            Assert.Equal(0.0F, oLoaded.RescaleScore(oLoaded.RunFuzzyLogic(New Single() {0, 1}, New Boolean() {True, True})), 3)

            ' Reset as the settings form does it: matrices and samples picked, statistics kept.
            Using oReset As New frmMatrixReset()
                oConn = oData.Connect()
                ' Literal False is passed for the side flags, so only the return values are used
                ' here.
                Dim bMatrix As Boolean = oLoaded.CheckMatrixExistance(oConn, MatrixData.BLOCK_ID, False, False)
                Dim bStats As Boolean = oLoaded.CheckStatsExistance(oConn, MatrixData.BLOCK_ID, False, False)
                Dim bSamples As Boolean = oLoaded.CheckDataExistance(oConn, MatrixData.BLOCK_ID, False, False)
                oConn.Close()
                oReset.Initialize(bMatrix, bStats, bSamples)
                CType(oReset.Controls("chkResetMatrices"), CheckBox).Checked = True
                CType(oReset.Controls("chkResetSamples"), CheckBox).Checked = True
                AddHandler oReset.Shown, Sub()
                                             Answer("Yes")
                                             oReset.cmdOK.PerformClick()
                                         End Sub
                Assert.Equal(DialogResult.OK, oReset.ShowDialog())
                Dim bDeleteMatrix, bDeleteStats, bDeleteSamples As Boolean
                oReset.GetValues(bDeleteMatrix, bDeleteStats, bDeleteSamples)
                ' Each delete runs once for the long side and once for the short side. ResetMatrix
                ' also clears the in-memory grid, so CheckGridExistance is False afterwards.
                If bDeleteMatrix Then
                    CMatrix.DeleteMatrix(oData.Path, MatrixData.BLOCK_ID, True)
                    CMatrix.DeleteMatrix(oData.Path, MatrixData.BLOCK_ID, False)
                    oLoaded.ResetMatrix()
                End If
                If bDeleteStats Then
                    CMatrix.DeleteStats(oData.Path, MatrixData.BLOCK_ID, True)
                    CMatrix.DeleteStats(oData.Path, MatrixData.BLOCK_ID, False)
                End If
                If bDeleteSamples Then
                    CMatrix.DeleteSamples(oData.Path, MatrixData.BLOCK_ID, True)
                    CMatrix.DeleteSamples(oData.Path, MatrixData.BLOCK_ID, False)
                End If
            End Using
            oConn = oData.Connect()
            ' Matrices and samples are gone, but the statistics survive because mining was never
            ' checked.
            Assert.False(oLoaded.CheckMatrixExistance(oConn, MatrixData.BLOCK_ID, False, False))
            Assert.False(oLoaded.CheckDataExistance(oConn, MatrixData.BLOCK_ID, False, False))
            Assert.True(oLoaded.CheckStatsExistance(oConn, MatrixData.BLOCK_ID, False, False))
            oConn.Close()
            Assert.False(oLoaded.CheckGridExistance())
        End Using
    End Sub

    ''' <summary>
    ''' Target = 0.01 x1 + 0.02 x2 on independent inputs: averaging the bins' averages halves each
    ''' effect, so the genetic algorithm must move the coefficients to raise the certainty.
    ''' </summary>
    <Fact>
    Public Sub GeneticAlgorithmRaisesTheCertainty()
        ' The 200 samples cover the 10 by 10 grid of x1 and x2 twice; the highest target is 0.09 +
        ' 0.18 = 0.27 at (9, 9).
        Using oData As New MatrixData()
            Dim afTarget(199) As Single
            Dim aafInputs(199)() As Single
            For i As Integer = 0 To 199
                aafInputs(i) = New Single() {i Mod 10, (i \ 10) Mod 10}
                afTarget(i) = 0.01F * aafInputs(i)(0) + 0.02F * aafInputs(i)(1)
            Next
            oData.AddSamples(True, "IBM", afTarget, aafInputs)
            Dim oLong As CMatrix = oData.NewMatrix(2)
            oLong.TrainFor = CMatrix.enuTrainFor.enuTrainForLong
            oLong.Epochs = 300
            oLong.ConvergenceStop = 60
            oLong.Population = 60
            ' A fresh short matrix only fills Run's short argument; the long side is the one
            ' trained.
            Assert.True(Train(oData, oLong, oData.NewMatrix(2), Nothing, New Integer() {0, 0}))

            Dim nIterations, nOOSIterations As Integer
            Dim afCertainty() As Single = Nothing, afOOSCertainty() As Single = Nothing
            oLong.GetCertainty(oData.Path, MatrixData.BLOCK_ID, True, Nothing, nIterations, afCertainty, nOOSIterations, afOOSCertainty)
            ' The test expects more than ConvergenceStop's 60 epochs and no more than the
            ' 300-epoch cap.
            Assert.InRange(nIterations, 61, 300)
            ' The in-sample and out-of-sample certainty series have one entry per epoch.
            Assert.Equal(nIterations, nOOSIterations)
            Assert.True(afCertainty(nIterations - 1) > afCertainty(0) + 10, afCertainty(0) & " -> " & afCertainty(nIterations - 1))
            Assert.True(afCertainty(nIterations - 1) > 90)
            Assert.True(afOOSCertainty(nIterations - 1) > 80)
            ' x1 = 9, x2 = 9 is the highest target (0.27): the matrix predicts it near there.
            Assert.Equal(0.27F, oLong.RunFuzzyLogic(New Single() {9, 9}, New Boolean() {True, True}), 1)

            ' The block's settings (sample counts) are read through CIni, on the host's DAO engine.
            Call New CUtility().SetDBEngine(New DAO.DBEngine)
            Dim sLong As String = Nothing, sShort As String = Nothing
            ' Without a trained short matrix, the short description comes back empty.
            oLong.GetNetworkInfo(oData.Path, MatrixData.BLOCK_ID, Nothing, sLong, sShort)
            Assert.Contains("Number of epochs: " & nIterations & ".", sLong)
            ' The certainty appears in the text formatted to two decimals.
            Assert.Contains("Final certainty: " & Format(afCertainty(nIterations - 1), "0.00") & " %.", sLong)
            Assert.Equal("", sShort)
        End Using
    End Sub

    <Fact>
    Public Sub PerSymbolMatricesAreSavedListedAndLoadedBySymbol()
        Using oData As New MatrixData()
            ' Two symbols with opposite slopes: the same inputs (3, 7) must score +0.03 for AAA
            ' and -0.03 for BBB.
            AddAgreeingSamples(oData, True, "AAA", 0.01F)
            AddAgreeingSamples(oData, True, "BBB", -0.01F)
            For Each sSymbol As String In New String() {"AAA", "BBB"}
                Dim oLong As CMatrix = oData.NewMatrix(2)
                ' Global False stores the matrix under the symbol passed to Train.
                oLong.Global = False
                oLong.TrainFor = CMatrix.enuTrainFor.enuTrainForLong
                oLong.Epochs = 10
                Assert.True(Train(oData, oLong, oData.NewMatrix(2), sSymbol, New Integer() {0, 0}))
            Next

            Dim oMatrix As CMatrix = oData.NewMatrix(2)
            oMatrix.Global = False
            Dim asSymbols() As String = Nothing
            Dim oConn As CADOConnection = oData.Connect()
            ' The trained symbols are listed in the order AAA, BBB.
            Assert.True(oMatrix.GetTrainedNets(oConn, MatrixData.BLOCK_ID, asSymbols))
            Assert.Equal(New String() {"AAA", "BBB"}, asSymbols)
            Assert.True(oMatrix.IsTrainedSymbol(oConn, MatrixData.BLOCK_ID, "BBB"))
            Assert.False(oMatrix.IsTrainedSymbol(oConn, MatrixData.BLOCK_ID, "CCC"))
            oConn.Close()

            Assert.True(oMatrix.LoadMatrix(True, MatrixData.BLOCK_ID, "BBB"))
            Assert.Equal(-0.03F, oMatrix.RunFuzzyLogic(New Single() {3, 7}, New Boolean() {True, True}), 5)
            Assert.True(oMatrix.LoadMatrix(True, MatrixData.BLOCK_ID, "AAA"))
            Assert.Equal(0.03F, oMatrix.RunFuzzyLogic(New Single() {3, 7}, New Boolean() {True, True}), 5)
            ' An untrained symbol loads nothing and returns False.
            Assert.False(oMatrix.LoadMatrix(True, MatrixData.BLOCK_ID, "CCC"))
        End Using
    End Sub

    <Fact>
    Public Sub DataMiningStoresOnlyTheBinStatistics()
        Using oData As New MatrixData()
            AddAgreeingSamples(oData, True, "IBM", 0.01F)
            Dim oLong As CMatrix = oData.NewMatrix(2)
            oLong.TrainFor = CMatrix.enuTrainFor.enuTrainForLong
            ' With DataMining set, training stores bin statistics but no matrix.
            oLong.DataMining = True
            Assert.True(Train(oData, oLong, oData.NewMatrix(2), Nothing, New Integer() {0, 0}))

            Dim oConn As CADOConnection = oData.Connect()
            Dim bLong, bShort As Boolean
            Assert.False(oLong.CheckMatrixExistance(oConn, MatrixData.BLOCK_ID, bLong, bShort))
            Assert.True(oLong.CheckStatsExistance(oConn, MatrixData.BLOCK_ID, bLong, bShort))
            Assert.True(bLong)
            Assert.False(bShort)
            oConn.Close()

            Dim oMatrix As CMatrix = oData.NewMatrix(2)
            ' A Nothing symbol loads the global statistics.
            Assert.True(oMatrix.LoadMatrixStatistics(True, MatrixData.BLOCK_ID, Nothing))
            ' Input 2 = 2k + 1: bin 3 holds the ten samples of k = 3 (value 7, target 0.03).
            With oMatrix.matVariableStats(1)
                ' NewMatrix sets 10 bins, and each of the ten values of input 2 fills its own bin,
                ' so the bin's low and high are both 7 and its deviation is 0.
                Assert.Equal(10, .anSamples.Length)
                Assert.Equal(10, .anSamples(3))
                Assert.Equal(0.03F, .afAvg(3), 5)
                Assert.Equal(0.03F, .afMedian(3), 5)
                Assert.Equal(7.0F, .afBinLow(3))
                Assert.Equal(7.0F, .afBinHigh(3))
                Assert.Equal(0.0F, .afStDev(3), 5)
            End With
        End Using
    End Sub

    ''' <summary>
    ''' A filter input (type 1) gets 2 bins and a system input (type 2) 3, split halfway between
    ''' their codes; GetCoefficient gives the bin and its range as the probe shows them.
    ''' </summary>
    <Fact>
    Public Sub FilterAndSystemInputsUseTwoAndThreeBins()
        Using oData As New MatrixData()
            Dim afTarget(59) As Single
            Dim aafInputs(59)() As Single
            For i As Integer = 0 To 59
                ' Input 1 takes codes 0 and 1, and input 2 takes 0, 1 and 2. Code 1 of input 2 has
                ' target +0.05, code 2 has -0.05, and code 0 has 0.
                aafInputs(i) = New Single() {i Mod 2, i Mod 3}
                afTarget(i) = CSng(IIf(i Mod 3 = 1, 0.05F, IIf(i Mod 3 = 2, -0.05F, 0)))
            Next
            oData.AddSamples(True, "IBM", afTarget, aafInputs)
            Dim oLong As CMatrix = oData.NewMatrix(2)
            oLong.TrainFor = CMatrix.enuTrainFor.enuTrainForLong
            oLong.Epochs = 20
            ' Types 1 and 2 give 2 bins for input 1 and 3 bins for input 2, split at 0.5 and 1.5.
            Assert.True(Train(oData, oLong, oData.NewMatrix(2), Nothing, New Integer() {1, 2}))

            Dim fLow, fHigh As Single
            Dim nBin As Integer
            ' For input 2, code 2 lands in bin 2, spanning 1.5 to 2. Code 1 of input 1 is in bin 1
            ' starting at 0.5, and code 0 of input 2 is in bin 0 from 0 to 0.5.
            oLong.GetCoefficient(1, 2, fLow, fHigh, nBin)
            Assert.Equal(2, nBin)
            Assert.Equal(1.5F, fLow)
            Assert.Equal(2.0F, fHigh)
            oLong.GetCoefficient(0, 1, fLow, fHigh, nBin)
            Assert.Equal(1, nBin)
            Assert.Equal(0.5F, fLow)
            oLong.GetCoefficient(1, 0, fLow, fHigh, nBin)
            Assert.Equal(0, nBin)
            Assert.Equal(0.0F, fLow)
            Assert.Equal(0.5F, fHigh)

            ' Only the system input votes: long above no signal above short, as the targets are.
            Dim fShort As Single = oLong.RunFuzzyLogic(New Single() {0, 2}, New Boolean() {False, True})
            Dim fNone As Single = oLong.RunFuzzyLogic(New Single() {0, 0}, New Boolean() {False, True})
            Dim fLong As Single = oLong.RunFuzzyLogic(New Single() {0, 1}, New Boolean() {False, True})
            ' The order follows the targets: code 1 (+0.05) above code 0 (0) above code 2 (-0.05).
            Assert.True(fLong > fNone AndAlso fNone > fShort, fLong & " " & fNone & " " & fShort)
            Dim afScores() As Single = Nothing, afTargets() As Single = Nothing
            ' One score and target per bin of the system input; the targets keep the same order,
            ' bin 1 > bin 0 > bin 2.
            Assert.True(oLong.GetScores(1, afScores, afTargets))
            Assert.Equal(3, afScores.Length)
            Assert.True(afTargets(1) > afTargets(0) AndAlso afTargets(0) > afTargets(2))
        End Using
    End Sub

    ''' <summary>
    ''' The analysis form's "Matrix Prediction" plot and the probe's sample report, on a trained
    ''' matrix of agreeing samples (each bin's samples share one target, 0.01 k).
    ''' </summary>
    <Fact>
    Public Sub PredictionAndSampleReportDescribeTheBins()
        Using oData As New MatrixData()
            AddAgreeingSamples(oData, True, "IBM", 0.01F)
            Dim oLong As CMatrix = oData.NewMatrix(2)
            oLong.TrainFor = CMatrix.enuTrainFor.enuTrainForLong
            oLong.Epochs = 5
            Assert.True(Train(oData, oLong, oData.NewMatrix(2), Nothing, New Integer() {0, 0}))

            Dim afActual() As Single = Nothing, afPredicted() As Single = Nothing
            Dim fTarget, fStdDev As Single
            ' Predicted and actual for bin 7 are both 0.07. The overall target 0.045 is the mean
            ' of 0.00 to 0.09, and 0.028723 is their population deviation: the square root of
            ' (0.00825 / 10).
            Assert.True(oLong.GetMatrixPrediction(0, oLong.matVariableStats(0).afAvg, afActual, afPredicted, fTarget, fStdDev))
            Assert.Equal(0.07F, afPredicted(7), 5)
            Assert.Equal(0.07F, afActual(7), 5)
            Assert.Equal(0.045F, fTarget, 5)
            Assert.Equal(0.028723F, fStdDev, 5)

            ' Armed first, so a box with an OK button raised while the report is built gets
            ' clicked.
            Answer("OK")
            Dim sReport As String = oLong.DisplaySampleReport(MatrixData.BLOCK_ID, New Single() {3, 7}, New Boolean() {True, True}, True)
            Assert.Contains("Long samples: 100", sReport)
            Assert.Contains("Variable 1: bin 3, 10 samples, average target 0.0300", sReport)
            Assert.Contains("Samples matching all variables: 10, average target 0.0300", sReport)
        End Using
    End Sub

    <Fact>
    Public Sub TooFewSamplesTrainsNothing()
        Using oData As New MatrixData()
            oData.AddSamples(True, "IBM", New Single() {0.1F}, New Single()() {New Single() {1, 2}})
            Dim oLong As CMatrix = oData.NewMatrix(2)
            ' A single sample is too few: Run returns False and no matrix is stored.
            Assert.False(Train(oData, oLong, oData.NewMatrix(2), Nothing, New Integer() {0, 0}))
            Dim oConn As CADOConnection = oData.Connect()
            Assert.False(oLong.CheckMatrixExistance(oConn, MatrixData.BLOCK_ID, False, False))
            oConn.Close()
        End Using
    End Sub

    <Fact>
    Public Sub DeleteResultsKeepsTheMatrixOnlyWhenResuming()
        Using oData As New MatrixData()
            AddAgreeingSamples(oData, True, "IBM", 0.01F)
            Dim oLong As CMatrix = oData.NewMatrix(2)
            oLong.TrainFor = CMatrix.enuTrainFor.enuTrainForLong
            oLong.Epochs = 5
            Assert.True(Train(oData, oLong, oData.NewMatrix(2), Nothing, New Integer() {0, 0}))

            ' With True the samples are removed and the matrix kept; with False both the matrix
            ' and the statistics are removed.
            CMatrix.DeleteResults(oData.Path, MatrixData.BLOCK_ID, True)
            Dim oConn As CADOConnection = oData.Connect()
            Assert.False(oLong.CheckDataExistance(oConn, MatrixData.BLOCK_ID, False, False))
            Assert.True(oLong.CheckMatrixExistance(oConn, MatrixData.BLOCK_ID, False, False))
            oConn.Close()
            CMatrix.DeleteResults(oData.Path, MatrixData.BLOCK_ID, False)
            oConn = oData.Connect()
            Assert.False(oLong.CheckMatrixExistance(oConn, MatrixData.BLOCK_ID, False, False))
            Assert.False(oLong.CheckStatsExistance(oConn, MatrixData.BLOCK_ID, False, False))
            oConn.Close()
        End Using
    End Sub

    ''' <summary>The block serializes its matrices (CBlockConsensus.GetObjectData).</summary>
    <Fact>
    Public Sub SerializedMatrixScoresTheSame()
        Using oData As New MatrixData()
            AddAgreeingSamples(oData, True, "IBM", 0.01F)
            Dim oLong As CMatrix = oData.NewMatrix(2)
            oLong.TrainFor = CMatrix.enuTrainFor.enuTrainForLong
            oLong.Epochs = 5
            oLong.BarsPriorTo = 250
            Assert.True(Train(oData, oLong, oData.NewMatrix(2), Nothing, New Integer() {0, 0}))

            Dim oFormatter As New Runtime.Serialization.Formatters.Binary.BinaryFormatter()
            Using oStream As New IO.MemoryStream()
                ' The trained matrix must survive a BinaryFormatter round trip with its settings
                ' and its scores.
                oFormatter.Serialize(oStream, oLong)
                oStream.Position = 0
                Dim oCopy As CMatrix = CType(oFormatter.Deserialize(oStream), CMatrix)
                Assert.Equal(250, oCopy.BarsPriorTo)
                Assert.Equal(CMatrix.enuTrainFor.enuTrainForLong, oCopy.TrainFor)
                Assert.Equal(oLong.RunFuzzyLogic(New Single() {5, 11}, New Boolean() {True, True}), oCopy.RunFuzzyLogic(New Single() {5, 11}, New Boolean() {True, True}))
                ' 0.05 over the 0 to 0.09 output range rescales to 55.556, the same as before
                ' serialization.
                Assert.Equal(55.556F, oCopy.RescaleScore(0.05F), 2)
            End Using
        End Using
    End Sub

End Class
