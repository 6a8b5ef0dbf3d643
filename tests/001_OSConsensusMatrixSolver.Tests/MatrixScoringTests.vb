''' <summary>
''' A matrix set up by hand, the way 079's Market Timing indicator builds one (Inputs, NumBins,
''' ResetMatrixDimension, SetCoefficient / SetGridValue / SetOutputGridValue, SetBinArray), then
''' scored with RunFuzzyLogic and RescaleScore.
''' </summary>
Public Class MatrixScoringTests

    ''' <summary>
    ''' Input 1: bins below 10, 10 to 20, from 20 with coefficients -0.5, 0, 0.5. Input 2: below
    ''' 0.3, 0.3 to 0.6, from 0.6 with 1, 0.2, -1. Output grid: -1 to 1 in steps of 0.02.
    ''' </summary>
    Private Shared Function HandMatrix() As CMatrix
        Dim aaCoefficients(,) As Single = {{-0.5F, 0, 0.5F}, {1, 0.2F, -1}}
        Dim aaGrid(,) As Single = {{10, 20}, {0.3F, 0.6F}}
        Dim oMatrix As New CMatrix()
        oMatrix.Inputs = 2
        oMatrix.NumBins = 3
        oMatrix.Global = True
        oMatrix.ResetMatrixDimension()
        For nStruct As Integer = 0 To 1
            For n As Integer = 0 To oMatrix.NumBins - 1
                oMatrix.SetCoefficient(nStruct, n, aaCoefficients(nStruct, n))
                If n < oMatrix.NumBins - 1 Then oMatrix.SetGridValue(nStruct, n, aaGrid(nStruct, n))
            Next
        Next
        For n As Integer = 0 To 100
            oMatrix.SetOutputGridValue(n, -1 + 0.02F * n)
        Next
        oMatrix.SetBinArray(New Integer() {3, 3})
        Return oMatrix
    End Function

    <Fact>
    Public Sub ConsensusOfTheVotingBinsIsRescaledToAScore()
        Dim oMatrix As CMatrix = HandMatrix()
        Dim abBoth() As Boolean = {True, True}

        Assert.Equal(0.5F, oMatrix.RunFuzzyLogic(New Single() {15, 0.1F}, abBoth), 5)
        Assert.Equal(75.0F, oMatrix.RescaleScore(oMatrix.RunFuzzyLogic(New Single() {15, 0.1F}, abBoth)), 3)
        Assert.Equal(37.5F, oMatrix.RescaleScore(oMatrix.RunFuzzyLogic(New Single() {25, 0.9F}, abBoth)), 3)
        ' A value on a bound belongs to the bin above it.
        Assert.Equal(55.0F, oMatrix.RescaleScore(oMatrix.RunFuzzyLogic(New Single() {10, 0.3F}, abBoth)), 3)
    End Sub

    <Fact>
    Public Sub OnlyInputsWhoseConditionHoldsVote()
        Dim oMatrix As CMatrix = HandMatrix()

        Assert.Equal(-0.5F, oMatrix.RunFuzzyLogic(New Single() {5, 0.45F}, New Boolean() {True, False}), 5)
        Assert.True(Single.IsNaN(oMatrix.RunFuzzyLogic(New Single() {5, 0.45F}, New Boolean() {False, False})))
        Assert.True(Single.IsNaN(oMatrix.RescaleScore(Single.NaN)))
    End Sub

    <Fact>
    Public Sub ScoresOutsideTheOutputGridAreExtended()
        Dim oMatrix As CMatrix = HandMatrix()

        Assert.Equal(110.0F, oMatrix.RescaleScore(1.2F), 3)
        Assert.Equal(-5.0F, oMatrix.RescaleScore(-1.1F), 3)
    End Sub

    <Fact>
    Public Sub MatrixRangeIsTheInputsLowestAndHighestScore()
        Dim oMatrix As CMatrix = HandMatrix()
        Dim fMin, fMax As Single

        oMatrix.GetMatrixRange(1, fMin, fMax)
        Assert.Equal(25.0F, fMin, 3)
        Assert.Equal(75.0F, fMax, 3)
        oMatrix.GetMatrixRange(2, fMin, fMax)
        Assert.Equal(0.0F, fMin, 3)
        Assert.Equal(100.0F, fMax, 3)
    End Sub

End Class
