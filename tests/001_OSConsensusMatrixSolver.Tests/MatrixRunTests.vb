''' <summary>
''' The training progress form's Stop: with Manual set (no epoch limit) and no convergence stop,
''' training runs until Stop is clicked, and keeps the best matrix found.
''' </summary>
Public Class MatrixRunTests

    <Fact>
    Public Sub StopEndsManualTrainingAndKeepsTheMatrix()
        Using oData As New MatrixData()
            Dim afTarget(99) As Single
            Dim aafInputs(99)() As Single
            For i As Integer = 0 To 99
                ' The inputs cover a 10 by 10 grid: i = 37 gives inputs 7 and 3 and a target of
                ' 0.07 - 0.06 = 0.01.
                aafInputs(i) = New Single() {i Mod 10, (i \ 10) Mod 10}
                afTarget(i) = 0.01F * aafInputs(i)(0) - 0.02F * aafInputs(i)(1)
            Next
            ' The samples go to the short table only, matching the short-side training below.
            oData.AddSamples(False, "IBM", afTarget, aafInputs)
            Dim oLong As CMatrix = oData.NewMatrix(2)
            Dim oShort As CMatrix = oData.NewMatrix(2)
            oLong.TrainFor = CMatrix.enuTrainFor.enuTrainForShort
            oShort.Manual = True
            oShort.ConvergenceStop = 0

            Using oForm As New frmMatrixRun()
                oForm.Show()
                ' Stop is clicked after 500 ms from the UI thread's timer. Run must still return
                ' True, with the best matrix kept.
                Dim oTimer As New Timer() With {.Interval = 500}
                AddHandler oTimer.Tick, Sub()
                                            oTimer.Stop()
                                            oForm.cmdStop.PerformClick()
                                        End Sub
                oTimer.Start()
                Assert.True(oForm.Run(MatrixData.BLOCK_ID, Nothing, oLong, oShort, New Integer() {0, 0}, New Integer() {0, 0}, True))
            End Using

            Dim nIterations, nOOS As Integer
            Dim afCertainty() As Single = Nothing, afOOS() As Single = Nothing
            oShort.GetCertainty(oData.Path, MatrixData.BLOCK_ID, True, Nothing, nIterations, afCertainty, nOOS, afOOS)
            ' More than one epoch ran, and the last certainty is no lower than the first.
            Assert.True(nIterations > 1)
            Assert.True(afCertainty(nIterations - 1) >= afCertainty(0))
            Dim bLong, bShort As Boolean
            Using oConn As OSUtility.CADOConnection = oData.Connect()
                oShort.CheckMatrixExistance(oConn, MatrixData.BLOCK_ID, bLong, bShort)
            End Using
            Assert.False(bLong)
            Assert.True(bShort)
        End Using
    End Sub

End Class
