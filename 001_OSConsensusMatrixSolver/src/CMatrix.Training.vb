Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports OSUtility

''' <summary>
''' Training: the block's collected samples (_Data table: Target, Input1..N, Condition1..N) are
''' binned, their statistics per bin become the data-mining statistics and the first matrix, and a
''' genetic algorithm then improves the coefficients.
''' </summary>
Partial Public Class CMatrix

    ''' <summary>
    ''' Every fifth sample is held out of training and only measured (out-of-sample certainty).
    ''' </summary>
    Private Const OOS_EVERY As Integer = 5

    ''' <summary>
    ''' Reads one side's samples from the database at Path: the symbol's rows for a per-symbol
    ''' matrix given a symbol, else all, the latest MaxSamples of them. Returns the number read.
    ''' </summary>
    Public Function GetDataSet(ByVal bLong As Boolean, ByVal sUniqueID As String, ByVal sSymbol As String, ByRef afData(,) As Single, ByRef abConditions(,) As Boolean, ByRef afTarget() As Single) As Integer
        Dim oConn As New CADOConnection(ConnectionString(msPath))
        Dim sTable As String = sUniqueID & CStr(IIf(bLong, LONG_DATA_TABLE, SHORT_DATA_TABLE))
        Dim dtData As DataTable
        Dim oRows As New List(Of DataRow)
        Dim nFirst, nSample, nInput As Integer

        oConn.Open()
        If oConn.TableExists(sTable) Then
            dtData = oConn.GetDataTable("SELECT * FROM [" & sTable & "] ORDER BY [Rec] ASC", sTable)
            For Each oRow As DataRow In dtData.Rows
                If mbGlobal OrElse String.IsNullOrEmpty(sSymbol) OrElse String.Compare(CStr(oRow("Symbol")), sSymbol, True) = 0 Then oRows.Add(oRow)
            Next
        End If
        oConn.Close()
        oConn.Dispose()

        If mnMaxSamples > 0 Then nFirst = Math.Max(0, oRows.Count - mnMaxSamples)
        If oRows.Count - nFirst = 0 Then Return 0
        ReDim afData(oRows.Count - nFirst - 1, mnNumInputs - 1)
        ReDim abConditions(oRows.Count - nFirst - 1, mnNumInputs - 1)
        ReDim afTarget(oRows.Count - nFirst - 1)
        For nSample = 0 To oRows.Count - nFirst - 1
            afTarget(nSample) = CSng(oRows(nFirst + nSample)("Target"))
            For nInput = 0 To mnNumInputs - 1
                afData(nSample, nInput) = CSng(oRows(nFirst + nSample)("Input" & (nInput + 1)))
                abConditions(nSample, nInput) = CBool(oRows(nFirst + nSample)("Condition" & (nInput + 1)))
            Next
        Next
        Return oRows.Count - nFirst
    End Function

    ''' <summary>
    ''' Trains one side on its collected samples and saves the result (see SaveMatrix). Call
    ''' SetBinArray first for the inputs' types. False when there are fewer than two samples.
    ''' </summary>
    Public Function Train(ByVal bLong As Boolean, ByVal sUniqueID As String, ByVal sSymbol As String) As Boolean
        Dim sNativeInfo As String = String.Empty
        Dim afData(,) As Single = Nothing
        Dim abConditions(,) As Boolean = Nothing
        Dim afTarget() As Single = Nothing
        Dim anBins() As Short = manBins
        Dim nSamples As Integer

        Try
            mbQuit = False
            nSamples = GetDataSet(bLong, sUniqueID, sSymbol, afData, abConditions, afTarget)
            If nSamples < 2 Then Return False

            ResetMatrixDimension()
            If anBins IsNot Nothing AndAlso anBins.Length = mnNumInputs Then manBins = anBins
            CreateGrid(afData, afTarget, nSamples)
            CalculateStatistics(afData, abConditions, afTarget, nSamples)
            If Not mbDataMining Then
                TrainCoefficients(afData, abConditions, afTarget, nSamples)
            End If
            SaveMatrix(bLong, sUniqueID, sSymbol)
            Return True
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Bin bounds per input: halfway between the codes of a filter (0/1) or a system (0/1/2);
    ''' for other inputs the values that split the sorted samples into bins of equal count.
    ''' </summary>
    Private Sub CreateGrid(ByVal afData(,) As Single, ByVal afTarget() As Single, ByVal nSamples As Integer)
        Dim afSorted(nSamples - 1) As Single
        Dim nInput, nBound, nSample As Integer

        For nInput = 0 To mnNumInputs - 1
            If manBins(nInput) < mnNumBins Then
                For nBound = 0 To manBins(nInput) - 2
                    mafGrid(nInput, nBound) = nBound + 0.5!
                Next
            Else
                For nSample = 0 To nSamples - 1
                    afSorted(nSample) = afData(nSample, nInput)
                Next
                Array.Sort(afSorted)
                For nBound = 0 To manBins(nInput) - 2
                    mafGrid(nInput, nBound) = afSorted(CInt(Math.Floor((nBound + 1) * nSamples / manBins(nInput))))
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Target statistics of the samples in each bin of each input, counting only samples whose
    ''' condition for that input holds.
    ''' </summary>
    Private Sub CalculateStatistics(ByVal afData(,) As Single, ByVal abConditions(,) As Boolean, ByVal afTarget() As Single, ByVal nSamples As Integer)
        Dim nInput, nBin, nSample, nCount As Integer
        Dim aoTargets() As List(Of Single)
        Dim aoValues() As List(Of Single)
        Dim afSorted() As Single
        Dim dSum, dSumSq As Double

        ReDim matVariableStats(mnNumInputs - 1)
        For nInput = 0 To mnNumInputs - 1
            ReDim aoTargets(manBins(nInput) - 1)
            ReDim aoValues(manBins(nInput) - 1)
            For nBin = 0 To manBins(nInput) - 1
                aoTargets(nBin) = New List(Of Single)
                aoValues(nBin) = New List(Of Single)
            Next
            For nSample = 0 To nSamples - 1
                If abConditions(nSample, nInput) Then
                    nBin = GetBin(nInput, afData(nSample, nInput))
                    aoTargets(nBin).Add(afTarget(nSample))
                    aoValues(nBin).Add(afData(nSample, nInput))
                End If
            Next

            With matVariableStats(nInput)
                nCount = manBins(nInput) - 1
                ReDim .afAvg(nCount) : ReDim .afMax(nCount) : ReDim .afMin(nCount)
                ReDim .afBinHigh(nCount) : ReDim .afBinLow(nCount) : ReDim .afMedian(nCount)
                ReDim .afQuartileDown(nCount) : ReDim .afQuartileUp(nCount) : ReDim .afStDev(nCount)
                ReDim .anSamples(nCount)
                For nBin = 0 To nCount
                    .anSamples(nBin) = aoTargets(nBin).Count
                    If aoTargets(nBin).Count > 0 Then
                        afSorted = aoTargets(nBin).ToArray()
                        Array.Sort(afSorted)
                        dSum = 0
                        dSumSq = 0
                        For Each fTarget As Single In afSorted
                            dSum += fTarget
                            dSumSq += CDbl(fTarget) * fTarget
                        Next
                        .afAvg(nBin) = CSng(dSum / afSorted.Length)
                        .afStDev(nBin) = CSng(Math.Sqrt(Math.Max(0, dSumSq / afSorted.Length - (dSum / afSorted.Length) ^ 2)))
                        .afMin(nBin) = afSorted(0)
                        .afMax(nBin) = afSorted(afSorted.Length - 1)
                        .afMedian(nBin) = Quantile(afSorted, 0.5)
                        .afQuartileDown(nBin) = Quantile(afSorted, 0.25)
                        .afQuartileUp(nBin) = Quantile(afSorted, 0.75)
                        .afBinLow(nBin) = aoValues(nBin).Min()
                        .afBinHigh(nBin) = aoValues(nBin).Max()
                    End If
                Next
            End With
        Next
    End Sub

    ''' <summary>Linear interpolation between the sorted values around the fraction.</summary>
    Private Shared Function Quantile(ByVal afSorted() As Single, ByVal dFraction As Double) As Single
        Dim dPos As Double = dFraction * (afSorted.Length - 1)
        Dim nLow As Integer = CInt(Math.Floor(dPos))
        Dim nHigh As Integer = Math.Min(nLow + 1, afSorted.Length - 1)

        Return CSng(afSorted(nLow) + (dPos - nLow) * (CDbl(afSorted(nHigh)) - afSorted(nLow)))
    End Function

    ''' <summary>
    ''' Certainty of a coefficient set on the samples of one part (in-sample or out-of-sample):
    ''' 100 * (1 - SSE / SST), SST taken around the part's mean target. Samples where no input votes
    ''' predict the mean.
    ''' </summary>
    Private Function Certainty(ByVal afCoef(,) As Single, ByVal anBin(,) As Integer, ByVal abConditions(,) As Boolean, ByVal afTarget() As Single, ByVal nSamples As Integer, ByVal bOOS As Boolean, ByVal dMean As Double) As Single
        Dim nSample, nInput, nVotes As Integer
        Dim dSum, dPred, dSSE, dSST As Double

        For nSample = 0 To nSamples - 1
            If ((nSample Mod OOS_EVERY) = OOS_EVERY - 1) = bOOS Then
                dSum = 0
                nVotes = 0
                For nInput = 0 To mnNumInputs - 1
                    If abConditions(nSample, nInput) Then
                        dSum += afCoef(nInput, anBin(nSample, nInput))
                        nVotes += 1
                    End If
                Next
                dPred = CDbl(IIf(nVotes = 0, dMean, dSum / Math.Max(nVotes, 1)))
                dSSE += (afTarget(nSample) - dPred) ^ 2
                dSST += (afTarget(nSample) - dMean) ^ 2
            End If
        Next
        If dSST = 0 Then Return 0
        Return CSng(100 * (1 - dSSE / dSST))
    End Function

    ''' <summary>
    ''' Genetic algorithm over the coefficients. The first individual is the statistics' bin
    ''' averages (empty bins take the mean target); the others are it plus noise. Each epoch keeps
    ''' the Survivors best by in-sample certainty and breeds the rest from them (each coefficient
    ''' from either parent, mutated with MutationRate percent chance). Stops after Epochs (unless
    ''' Manual), after ConvergenceStop epochs without a better individual, or on Quit. The best
    ''' individual becomes the matrix, and the output grid spans its predictions on all samples.
    ''' </summary>
    Private Sub TrainCoefficients(ByVal afData(,) As Single, ByVal abConditions(,) As Boolean, ByVal afTarget() As Single, ByVal nSamples As Integer)
        Dim oRandom As New Random(1)
        Dim anBin(nSamples - 1, mnNumInputs - 1) As Integer
        Dim nInput, nBin, nSample, nInd, nEpoch, nStale As Integer
        Dim dMean, dMeanIS, dMeanOOS, dSumSq As Double
        Dim nIS, nOOS As Integer
        Dim fSigma As Single
        Dim nPopulation As Integer = Math.Max(2, mnPopulation)
        Dim nSurvivors As Integer = Math.Max(1, Math.Min(mnSurvivors, nPopulation - 1))
        Dim aafPop(nPopulation - 1)(,) As Single
        Dim afFitness(nPopulation - 1) As Single
        Dim anOrder() As Integer
        Dim fBest As Single = Single.MinValue
        Dim oCertainty As New List(Of Single)
        Dim oOOSCertainty As New List(Of Single)

        For nSample = 0 To nSamples - 1
            dMean += afTarget(nSample)
            dSumSq += CDbl(afTarget(nSample)) * afTarget(nSample)
            If (nSample Mod OOS_EVERY) = OOS_EVERY - 1 Then
                dMeanOOS += afTarget(nSample) : nOOS += 1
            Else
                dMeanIS += afTarget(nSample) : nIS += 1
            End If
            For nInput = 0 To mnNumInputs - 1
                anBin(nSample, nInput) = GetBin(nInput, afData(nSample, nInput))
            Next
        Next
        dMean /= nSamples
        If nIS > 0 Then dMeanIS /= nIS
        If nOOS > 0 Then dMeanOOS /= nOOS
        fSigma = CSng(Math.Sqrt(Math.Max(0, dSumSq / nSamples - dMean ^ 2)))

        For nInput = 0 To mnNumInputs - 1
            For nBin = 0 To mnNumBins - 1
                If nBin < manBins(nInput) AndAlso matVariableStats(nInput).anSamples(nBin) > 0 Then
                    mafCoefficients(nInput, nBin) = matVariableStats(nInput).afAvg(nBin)
                Else
                    mafCoefficients(nInput, nBin) = CSng(dMean)
                End If
            Next
        Next
        For nInd = 0 To nPopulation - 1
            aafPop(nInd) = CType(mafCoefficients.Clone(), Single(,))
            If nInd > 0 Then Mutate(aafPop(nInd), oRandom, fSigma, 100)
            afFitness(nInd) = Certainty(aafPop(nInd), anBin, abConditions, afTarget, nSamples, False, dMeanIS)
        Next

        Do
            anOrder = Enumerable.Range(0, nPopulation).OrderByDescending(Function(n) afFitness(n)).ToArray()
            nEpoch += 1
            If afFitness(anOrder(0)) > fBest + 0.0001 Then
                fBest = afFitness(anOrder(0))
                mafCoefficients = CType(aafPop(anOrder(0)).Clone(), Single(,))
                nStale = 0
            Else
                nStale += 1
            End If
            oCertainty.Add(fBest)
            oOOSCertainty.Add(Certainty(mafCoefficients, anBin, abConditions, afTarget, nSamples, True, dMeanOOS))
            RaiseEvent Epoch(nEpoch, oCertainty(nEpoch - 1), oOOSCertainty(nEpoch - 1))

            If mbQuit Then Exit Do
            If Not mbManual AndAlso nEpoch >= mnEpochs Then Exit Do
            If mnConvergenceStop > 0 AndAlso nStale >= mnConvergenceStop Then Exit Do

            Dim aafNext(nPopulation - 1)(,) As Single
            Dim afNextFitness(nPopulation - 1) As Single
            For nInd = 0 To nSurvivors - 1
                aafNext(nInd) = aafPop(anOrder(nInd))
                afNextFitness(nInd) = afFitness(anOrder(nInd))
            Next
            For nInd = nSurvivors To nPopulation - 1
                aafNext(nInd) = Crossover(aafPop(anOrder(oRandom.Next(nSurvivors))), aafPop(anOrder(oRandom.Next(nSurvivors))), oRandom)
                Mutate(aafNext(nInd), oRandom, fSigma * 0.25!, mnMutationRate)
                afNextFitness(nInd) = Certainty(aafNext(nInd), anBin, abConditions, afTarget, nSamples, False, dMeanIS)
            Next
            aafPop = aafNext
            afFitness = afNextFitness
        Loop

        mafCertainty = oCertainty.ToArray()
        mafOOSCertainty = oOOSCertainty.ToArray()
        CreateOutputGrid(afData, abConditions, nSamples)
    End Sub

    Private Function Crossover(ByVal afMother(,) As Single, ByVal afFather(,) As Single, ByVal oRandom As Random) As Single(,)
        Dim afChild(mnNumInputs - 1, mnNumBins - 1) As Single
        Dim nInput, nBin As Integer

        For nInput = 0 To mnNumInputs - 1
            For nBin = 0 To mnNumBins - 1
                afChild(nInput, nBin) = CSng(IIf(oRandom.Next(2) = 0, afMother(nInput, nBin), afFather(nInput, nBin)))
            Next
        Next
        Return afChild
    End Function

    ''' <summary>Adds normal noise of the given spread to each coefficient with nRate percent chance.</summary>
    Private Sub Mutate(ByVal afCoef(,) As Single, ByVal oRandom As Random, ByVal fSigma As Single, ByVal nRate As Integer)
        Dim nInput, nBin As Integer
        Dim dNormal As Double

        For nInput = 0 To mnNumInputs - 1
            For nBin = 0 To manBins(nInput) - 1
                If oRandom.Next(100) < nRate Then
                    dNormal = Math.Sqrt(-2 * Math.Log(1 - oRandom.NextDouble())) * Math.Cos(2 * Math.PI * oRandom.NextDouble())
                    afCoef(nInput, nBin) += CSng(dNormal * fSigma)
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' 101 evenly spaced predictions from the lowest to the highest the matrix makes on the
    ''' samples, so score 0 is its most bearish call and 100 its most bullish.
    ''' </summary>
    Private Sub CreateOutputGrid(ByVal afData(,) As Single, ByVal abConditions(,) As Boolean, ByVal nSamples As Integer)
        Dim afInputs(mnNumInputs - 1) As Single
        Dim abShow(mnNumInputs - 1) As Boolean
        Dim nSample, nInput, n As Integer
        Dim fPrediction As Single
        Dim fMin As Single = Single.MaxValue
        Dim fMax As Single = Single.MinValue

        For nSample = 0 To nSamples - 1
            For nInput = 0 To mnNumInputs - 1
                afInputs(nInput) = afData(nSample, nInput)
                abShow(nInput) = abConditions(nSample, nInput)
            Next
            fPrediction = RunFuzzyLogic(afInputs, abShow)
            If Not Single.IsNaN(fPrediction) Then
                fMin = Math.Min(fMin, fPrediction)
                fMax = Math.Max(fMax, fPrediction)
            End If
        Next
        If fMin > fMax Then
            fMin = 0
            fMax = 1
        ElseIf fMin = fMax Then
            fMax = fMin + 1
        End If
        For n = 0 To OUTPUT_GRID_POINTS
            mafOutputGrid(n) = CSng(fMin + (CDbl(fMax) - fMin) * n / OUTPUT_GRID_POINTS)
        Next
    End Sub

    ''' <summary>
    ''' Shows and returns a report on the collected samples that fall in the same bins as the
    ''' given input values: per input the samples sharing its bin and their average target, then
    ''' the samples sharing every voting input's bin.
    ''' </summary>
    Public Function DisplaySampleReport(ByVal sUniqueID As String, ByVal afValues() As Single, ByVal abConditions() As Boolean, ByVal bLong As Boolean) As String
        Dim sNativeInfo As String = String.Empty
        Dim afData(,) As Single = Nothing
        Dim abSampleConditions(,) As Boolean = Nothing
        Dim afTarget() As Single = Nothing
        Dim nSamples, nSample, nInput, nBin, nCount, nAll As Integer
        Dim dSum, dSumAll As Double
        Dim bAll As Boolean
        Dim sReport As String

        Try
            nSamples = GetDataSet(bLong, sUniqueID, Nothing, afData, abSampleConditions, afTarget)
            sReport = TL(CStr(IIf(bLong, "Long samples: ", "Short samples: "))) & nSamples & vbNewLine
            If nSamples > 0 AndAlso CheckGridExistance() Then
                For nInput = 0 To mnNumInputs - 1
                    nBin = GetBin(nInput, afValues(nInput))
                    nCount = 0
                    dSum = 0
                    For nSample = 0 To nSamples - 1
                        If GetBin(nInput, afData(nSample, nInput)) = nBin Then
                            nCount += 1
                            dSum += afTarget(nSample)
                        End If
                    Next
                    sReport &= TL("Variable ") & (nInput + 1) & ": " & TL("bin ") & nBin & ", " & nCount & TL(" samples")
                    If nCount > 0 Then sReport &= ", " & TL("average target ") & Format(dSum / nCount, "0.0000")
                    sReport &= vbNewLine
                Next
                For nSample = 0 To nSamples - 1
                    bAll = True
                    For nInput = 0 To mnNumInputs - 1
                        If abConditions(nInput) AndAlso GetBin(nInput, afData(nSample, nInput)) <> GetBin(nInput, afValues(nInput)) Then bAll = False
                    Next
                    If bAll Then
                        nAll += 1
                        dSumAll += afTarget(nSample)
                    End If
                Next
                sReport &= TL("Samples matching all variables: ") & nAll
                If nAll > 0 Then sReport &= ", " & TL("average target ") & Format(dSumAll / nAll, "0.0000")
                sReport &= vbNewLine
            End If
            MsgBox(sReport, MsgBoxStyle.Information, TL("Sample Report"))
            Return sReport
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

End Class
