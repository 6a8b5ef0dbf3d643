' Partial training and evaluation code for a feed-forward network with one hidden layer, or two
' when mbExtraLayer is set, and a single linear output. RunNetwork does the forward pass and
' leaves each hidden activation in mafNet and mafNet2, and both trainers read those buffers right
' after calling it, so the forward pass must always run on the same record just before its deltas
' are computed. PerformBatchTrain sets up per-weight learning rates and outlier flags, then calls
' BatchTrain once per epoch and scores the result with CalculateCertainty. Weight arrays carry one
' extra row or element, the highest index, that holds the bias of the layer they feed.
Option Strict On
Imports System.Runtime.InteropServices
Imports EldeLin.modCommon
Imports OSUtility.modUtils
Imports OSUtility.modMiningUtils
Imports EldeLin.modOTError
Imports EldeLin.modMain
Imports EldeLin.modConstants


Partial Public Class CNeuralNetwork : Implements Runtime.Serialization.ISerializable

    ''' <summary>
    ''' Performs one stochastic update from a single record, applying the output error straight to
    ''' the weights with the shared rate mfLearningRate rather than the per-weight rates BatchTrain
    ''' uses.
    ''' </summary>
    Public Sub OnlineTrain(afInputs() As Single, fTarget As Single)
        Dim sProcName As String = String.Empty
        Try
            Dim nCnt As Integer
            Dim nCnt2 As Integer
            Dim fError As Double
            Dim afDeltahh() As Double
            Dim afDeltaho2() As Double

            ' ReDim zero-fills the delta arrays, which the two-layer branch relies on because it
            ' adds into afDeltahh across every second-layer neuron.
            ReDim afDeltahh(mnNumHiddenNeurons - 1)
            If mbExtraLayer Then
                ReDim afDeltaho2(mnNumHiddenNeuronsTwo - 1)

                ' The network must run first: it sets the error and refreshes mafNet and mafNet2,
                ' which the derivative terms below read.
                fError = fTarget - RunNetwork(afInputs)

                'calculor delta
                For nCnt = 0 To mnNumHiddenNeuronsTwo - 1
                    Select Case mnTransferFunction
                        Case enuTransferFunction.enuHyperbolicTangent
                            ' The derivatives come from the stored activated outputs: 1 - y^2 for
                            ' tanh and y(1 - y) for the sigmoid. In the tanh branch the product is
                            ' narrowed to Single before it is stored in the Double array.
                            afDeltaho2(nCnt) = CSng((1 - mafNet2(nCnt) ^ 2) * (mafWho(nCnt) * fError))
                        Case enuTransferFunction.enuSigmoid
                            afDeltaho2(nCnt) = (mafNet2(nCnt) * (1 - mafNet2(nCnt))) * (mafWho(nCnt) * fError)
                    End Select
                Next

                ' Each first-layer delta is the sum, over all second-layer neurons, of the link
                ' weight times that neuron's delta, scaled by the first-layer derivative.
                For nCnt = 0 To mnNumHiddenNeurons - 1
                    For nCnt2 = 0 To mnNumHiddenNeuronsTwo - 1
                        Select Case mnTransferFunction
                            Case enuTransferFunction.enuHyperbolicTangent
                                afDeltahh(nCnt) = CSng(afDeltahh(nCnt) + ((1 - mafNet(nCnt) ^ 2) * (mafWhh(nCnt, nCnt2) * afDeltaho2(nCnt2))))
                            Case enuTransferFunction.enuSigmoid
                                afDeltahh(nCnt) = afDeltahh(nCnt) _
                                    + ((mafNet(nCnt) * (1 - mafNet(nCnt))) * (mafWhh(nCnt, nCnt2) * afDeltaho2(nCnt2)))
                        End Select
                    Next
                Next

                'adjust bias weight in output
                mafWho(mnNumHiddenNeuronsTwo) = mafWho(mnNumHiddenNeuronsTwo) + mfLearningRate * 1 * fError

                'adjust weights in output
                For nCnt = 0 To mnNumHiddenNeuronsTwo - 1
                    ' All deltas were already computed from the pre-update mafWho, so changing the
                    ' output weights here does not affect the signal that is passed back.
                    mafWho(nCnt) = mafWho(nCnt) + mfLearningRate * mafNet2(nCnt) * fError
                    'adjust bias weight
                    mafWhh(mnNumHiddenNeurons, nCnt) = mafWhh(mnNumHiddenNeurons, nCnt) + mfLearningRate * 1 * afDeltaho2(nCnt) / mnNumHiddenNeuronsTwo
                Next

                'adjust weights in hidden
                For nCnt = 0 To mnNumHiddenNeurons - 1
                    For nCnt2 = 0 To mnNumHiddenNeuronsTwo - 1
                        ' Hidden-to-hidden steps are divided by the second-layer neuron count, so
                        ' a layer's total step does not grow with its width.
                        mafWhh(nCnt, nCnt2) = mafWhh(nCnt, nCnt2) + mfLearningRate * mafNet(nCnt) * afDeltaho2(nCnt2) / mnNumHiddenNeuronsTwo
                    Next
                    'adjust bias weight in hidden layer
                    mafWih(mnNumInputs, nCnt) = mafWih(mnNumInputs, nCnt) + mfLearningRate * 1 * afDeltahh(nCnt) / mnNumHiddenNeurons
                Next

                'adjust weights in input
                For nCnt = 0 To mnNumInputs - 1
                    For nCnt2 = 0 To mnNumHiddenNeurons - 1
                        ' Example: rate 0.1, input 2, delta 0.05 and 4 first-layer neurons give a
                        ' step of 0.1 * 2 * 0.05 / 4 = 0.0025.
                        mafWih(nCnt, nCnt2) = mafWih(nCnt, nCnt2) + mfLearningRate * afInputs(nCnt) * afDeltahh(nCnt2) / mnNumHiddenNeurons
                    Next
                Next
            Else
                ' Single-hidden-layer path: the output weights sit directly on mafNet, and the
                ' bias is held at mafWho(mnNumHiddenNeurons).
                fError = fTarget - RunNetwork(afInputs)

                'calculor delta
                For nCnt = 0 To mnNumHiddenNeurons - 1
                    Select Case mnTransferFunction
                        Case enuTransferFunction.enuHyperbolicTangent
                            ' Example (sigmoid): activation 0.5, output weight 0.2 and error 1
                            ' give a delta of 0.5 * 0.5 * 0.2 * 1 = 0.05. An unmatched
                            ' mnTransferFunction leaves the delta at 0.
                            afDeltahh(nCnt) = CSng((1 - mafNet(nCnt) ^ 2) * (mafWho(nCnt) * fError))
                        Case enuTransferFunction.enuSigmoid
                            afDeltahh(nCnt) = mafNet(nCnt) * (1 - mafNet(nCnt)) * (mafWho(nCnt) * fError)
                    End Select
                Next

                'adjust bias weight in output
                mafWho(mnNumHiddenNeurons) = mafWho(mnNumHiddenNeurons) + mfLearningRate * 1 * fError

                'adjust weights in output
                For nCnt = 0 To mnNumHiddenNeurons - 1
                    ' The output step uses the hidden activation times the raw error, with no
                    ' derivative, because the output neuron is linear.
                    mafWho(nCnt) = mafWho(nCnt) + mfLearningRate * mafNet(nCnt) * fError
                    'adjust bias weight in hidden layer
                    mafWih(mnNumInputs, nCnt) = mafWih(mnNumInputs, nCnt) + mfLearningRate * 1 * afDeltahh(nCnt) / mnNumHiddenNeurons
                Next

                'adjust weights in hidden
                For nCnt2 = 0 To mnNumInputs - 1
                    For nCnt = 0 To mnNumHiddenNeurons - 1
                        ' The input-to-hidden steps are scaled by 1 / mnNumHiddenNeurons, the same
                        ' scaling BatchTrain uses.
                        mafWih(nCnt2, nCnt) = mafWih(nCnt2, nCnt) + mfLearningRate * afInputs(nCnt2) * afDeltahh(nCnt) / mnNumHiddenNeurons
                    Next
                Next
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            ' An exception is caught only when FilterNativeException accepts it. sProcName goes to
            ' the filter and is appended to the logged stack text, and the weights keep whatever
            ' updates were applied before the failure.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine _
                     & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sProcName, False)
        End Try
    End Sub

    ''' <summary>
    ''' Runs epochs of full-batch training until the epoch cap, a stop request, a failed
    ''' CheckConvergence or (optionally) convergence is reached. It fills per-epoch certainty arrays
    ''' for the training, validation and generalization sets, and returns nLastEpoch through ByRef.
    ''' </summary>
    Public Function PerformBatchTrain(afDataSet(,) As Single, afTarget() As Single, _
                                      afDataValidation(,) As Single, afTargetValidation() As Single, _
                                      afDataGeneralization(,) As Single, afTargetGeneralization() As Single, _
                                      ByRef afCertainty() As Single, _
                                      ByRef afValidationCertainty() As Single, _
                                      ByRef afGeneralizationCertainty() As Single, _
                                      ByRef nLastEpoch As Integer, _
                                      ByVal bCheckConvergence As Boolean, _
                                      ByVal bLong As Boolean, ByVal sUniqueID As String, _
                                      ByVal sSymbol As String, dEndDate As Date, nIndividual As Integer) _
      As Boolean
        Dim sProcName As String = String.Empty
        Try
            Dim nCnt As Integer
            Dim bContinue As Boolean
            Dim bConverged As Boolean
            Dim fBest As Single = Single.NegativeInfinity
            Dim bNewBest As Boolean
            Dim abOutlier() As Boolean

            ' Each array gets mnNumEpochs + 1 slots because the epoch counter starts at 1, so
            ' index 0 stays 0.
            ReDim afCertainty(mnNumEpochs)
            If mbValidation Then ReDim afValidationCertainty(mnNumEpochs)
            If mbGeneralization Then ReDim afGeneralizationCertainty(mnNumEpochs)

            ' This must run before the first BatchTrain, because BatchTrain reads the per-weight
            ' rate arrays and average-gradient arrays allocated here, and calling it again resets
            ' them.
            Call InitializeAdaptiveLearningRates()

            'calculate extreme targets to exclude outliers
            Call CalculateExtremeTargets(afTarget, afTargetValidation, afTargetGeneralization, abOutlier)

            Do
                nCnt = nCnt + 1

                ' Each call is one epoch: a single weight update built from all training records,
                ' using the outlier flags computed once above.
                Call BatchTrain(afDataSet, afTarget, abOutlier)

                'calculate exact certainty for information purpose only
                afCertainty(nCnt) = CSng(Math.Round(CalculateCertainty(afDataSet, afTarget), mnPrecision))
                If mbValidation Then _
                   afValidationCertainty(nCnt) = CSng(CalculateCertainty(afDataValidation, afTargetValidation))
                If mbGeneralization Then _
                   afGeneralizationCertainty(nCnt) = CSng(CalculateCertainty(afDataGeneralization, _
                                                                             afTargetGeneralization))

                ' Listeners receive the live afCertainty array, which is filled only up to index
                ' nCnt.
                RaiseEvent BTRun(nCnt, afCertainty)

                If mbValidation Then
                    ' With validation, convergence is declared after epoch 50 once validation
                    ' certainty falls below its value ONLINE_TRAINING_ITERS epochs earlier, which
                    ' needs that constant to be at most nCnt.
                    If nCnt > 50 Then bConverged = afValidationCertainty(nCnt) < afValidationCertainty(nCnt - ONLINE_TRAINING_ITERS)
                    ' fBest starts at negative infinity, so the first validation score always
                    ' counts as a new best.
                    If fBest < afValidationCertainty(nCnt) Then
                        fBest = afValidationCertainty(nCnt)
                        bNewBest = True
                    Else
                        bNewBest = False
                    End If
                Else
                    ' Without validation, the test is a plateau: three equal rounded scores in a
                    ' row. For example, with mnPrecision 2, the scores 85.123, 85.124 and 85.119
                    ' all round to 85.12.
                    If nCnt > 2 Then bConverged = afCertainty(nCnt) = afCertainty(nCnt - 1) And _
                                                  afCertainty(nCnt - 1) = afCertainty(nCnt - 2)
                    bNewBest = ((nCnt Mod ONLINE_TRAINING_ITERS) = 0)
                End If

                If bCheckConvergence Then
                    ' Training goes on only while all conditions hold. The converged flag takes
                    ' part only when bCheckConvergence is True, otherwise the run ends only at the
                    ' epoch cap, on mbQuit, or when CheckConvergence returns False.
                    bContinue = nCnt < mnNumEpochs And Not bConverged And _
                                Not mbQuit And CheckConvergence()
                Else
                    bContinue = nCnt < mnNumEpochs And Not mbQuit And CheckConvergence()
                End If
                goProcess.DoEvents(True)
            Loop While bContinue

            ' nLastEpoch is the number of epochs actually run, which is also the last filled index
            ' of the certainty arrays.
            nLastEpoch = nCnt

            ' True is returned only when training stopped through mbQuit or a failed
            ' CheckConvergence. Otherwise the function reaches its end and returns the default
            ' False.
            If mbQuit Or Not CheckConvergence() Then
                PerformBatchTrain = True
                Exit Function
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine _
                     & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sProcName, False)
        End Try
    End Function

    ''' <summary>
    ''' Allocates per-weight learning rates and smoothed gradients with the same shapes as the
    ''' weight arrays, bias row included. Every rate starts at mfLearningRate and every average at
    ''' 0.
    ''' </summary>
    Private Sub InitializeAdaptiveLearningRates()
        Dim nCnt As Integer
        Dim nCnt2 As Integer

        ReDim mafAvgGradWih(mnNumInputs, mnNumHiddenNeurons - 1)
        ReDim mafLRateih(mnNumInputs, mnNumHiddenNeurons - 1)
        For nCnt = 0 To mnNumHiddenNeurons - 1
            For nCnt2 = 0 To mnNumInputs
                mafLRateih(nCnt2, nCnt) = mfLearningRate
            Next
        Next

        If mbExtraLayer Then
            ReDim mafAvgGradWhh(mnNumHiddenNeurons, mnNumHiddenNeuronsTwo - 1)
            ReDim mafLRatehh(mnNumHiddenNeurons, mnNumHiddenNeuronsTwo - 1)
            For nCnt2 = 0 To mnNumHiddenNeurons
                For nCnt = 0 To mnNumHiddenNeuronsTwo - 1
                    mafLRatehh(nCnt2, nCnt) = mfLearningRate
                Next
            Next
        End If

        ' The output arrays have one slot per last-layer neuron plus one for the output bias,
        ' indexed 0 to the neuron count inclusive.
        ReDim mafAvgGradWho(CInt(IIf(mbExtraLayer, mnNumHiddenNeuronsTwo, mnNumHiddenNeurons)))
        ReDim mafLRateho(CInt(IIf(mbExtraLayer, mnNumHiddenNeuronsTwo, mnNumHiddenNeurons)))
        For nCnt = 0 To CInt(IIf(mbExtraLayer, mnNumHiddenNeuronsTwo, mnNumHiddenNeurons))
            mafLRateho(nCnt) = mfLearningRate
        Next
    End Sub

    ''' <summary>
    ''' Scores the network as 100 * (1 - SSE / SST), where SST is the sum of squared targets, not
    ''' deviations from their mean. For example, targets 1 and 2 with outputs 1 and 1 give SSE 1 and
    ''' SST 5, so the score is 80. The score is negative when SSE exceeds SST.
    ''' </summary>
    Public Function CalculateCertainty(afDataSet(,) As Single, afTarget() As Single) As Double
        Dim sProcName As String = String.Empty
        Try
            Dim nCnt As Integer
            Dim nCnt2 As Integer
            Dim fTarget As Double
            Dim fOutput As Double
            Dim fSSE As Double
            Dim fSST As Double
            Dim afInput(mnNumInputs - 1) As Single

            ' The number of records comes from afTarget, so afDataSet must have at least that many
            ' rows and mnNumInputs columns.
            For nCnt = 0 To afTarget.Length - 1
                For nCnt2 = 0 To mnNumInputs - 1
                    afInput(nCnt2) = afDataSet(nCnt, nCnt2)
                Next
                fTarget = afTarget(nCnt)
                fOutput = RunNetwork(afInput)

                fSSE = fSSE + (fTarget - fOutput) ^ 2
                fSST = fSST + fTarget ^ 2
            Next

            ' When every target is 0, SST is 0 and the score is defined as 0 to avoid a division
            ' by zero.
            If fSST = 0 Then
                Return 0
            Else
                Return 100 * (1 - fSSE / fSST)
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine _
                     & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sProcName, False)
        End Try
    End Function

    ''' <summary>
    ''' Runs every record through the current network and returns the band mean residual ±
    ''' mfMaxError sample standard deviations. BatchTrain uses this band to clip the errors of
    ''' outlier records. For example, residuals 1 and 3 give mean 2 and deviation √2; with
    ''' mfMaxError 2 the bounds are about 4.83 and -0.83.
    ''' </summary>
    Private Function CalculateExtremeErrors(afDataSet(,) As Single, afTarget() As Single, nNumRecs As Integer, _
                                            ByRef fMaxError As Double, ByRef fMinError As Double) _
      As Boolean
        Dim nCnt As Integer
        Dim nCnt2 As Integer
        Dim fAvgError As Double
        Dim fSumSquares As Double
        Dim fStDev As Double
        Dim fTarget As Single
        Dim afInput(mnNumInputs - 1) As Single
        Dim fDeviation As Double
        Dim afDeviation(nNumRecs - 1) As Double

        For nCnt = 0 To nNumRecs - 1
            fTarget = afTarget(nCnt)
            For nCnt2 = 0 To mnNumInputs - 1
                afInput(nCnt2) = afDataSet(nCnt, nCnt2)
            Next

            fDeviation = fTarget - RunNetwork(afInput)
            afDeviation(nCnt) = fDeviation
            fAvgError = fAvgError + fDeviation
        Next

        ' When nNumRecs is 0, this Double division is 0/0, so both bounds come out as NaN rather
        ' than raising an error.
        fAvgError = fAvgError / nNumRecs

        For nCnt = 0 To nNumRecs - 1
            fSumSquares = fSumSquares + (afDeviation(nCnt) - fAvgError) ^ 2
        Next

        ' With a single record, the deviation stays 0 and both bounds collapse onto that record's
        ' residual.
        If nNumRecs > 1 Then
            fStDev = Math.Sqrt(fSumSquares / (nNumRecs - 1))
        End If

        ' Both bounds pass through CSng, so they keep only Single precision even though the
        ' parameters are Double.
        fMaxError = CSng(fAvgError + (mfMaxError * fStDev))
        fMinError = CSng(fAvgError - (mfMaxError * fStDev))
        Return True
    End Function

    ''' <summary>
    ''' Flags training targets that lie outside mean ± mfOutlierStDev sample standard deviations.
    ''' The validation and generalization arrays are accepted, but only afTarget is inspected.
    ''' </summary>
    Private Function CalculateExtremeTargets(ByRef afTarget() As Single, _
                                             ByRef afTargetVal() As Single, _
                                             ByRef afTargetGen() As Single, _
                                             ByRef abOutlier() As Boolean) _
      As Boolean
        Dim nCnt As Integer
        Dim fAvgTarget As Double
        Dim fSumSquares As Double
        Dim fStDev As Double
        Dim nNumRecs As Integer
        Dim fMax As Single
        Dim fMin As Single
        Dim nOutliers As Integer

        ' When there is no training target array, this returns False and abOutlier is left as it
        ' was passed in.
        If afTarget Is Nothing Then Return False

        nNumRecs = afTarget.Length
        ReDim abOutlier(nNumRecs - 1)

        For nCnt = 0 To nNumRecs - 1
            fAvgTarget = fAvgTarget + afTarget(nCnt)
        Next

        fAvgTarget = fAvgTarget / nNumRecs

        For nCnt = 0 To nNumRecs - 1
            fSumSquares = fSumSquares + (afTarget(nCnt) - fAvgTarget) ^ 2
        Next

        If nNumRecs > 1 Then
            fStDev = Math.Sqrt(fSumSquares / (nNumRecs - 1))
        End If

        ' Example: targets 0, 0, 0 and 10 give mean 2.5 and sample deviation 5. With
        ' mfOutlierStDev 1 the band is [-2.5, 7.5], so only the 10 is flagged.
        fMax = CSng(fAvgTarget + (mfOutlierStDev * fStDev))
        fMin = CSng(fAvgTarget - (mfOutlierStDev * fStDev))

        ' The two tests are independent, but with fMin ≤ fMax at most one can be true for any
        ' target.
        For nCnt = 0 To nNumRecs - 1
            If afTarget(nCnt) > fMax Then
                abOutlier(nCnt) = True
                nOutliers = nOutliers + 1
            End If

            If afTarget(nCnt) < fMin Then
                abOutlier(nCnt) = True
                nOutliers = nOutliers + 1
            End If

        Next

        Return True
    End Function

    ''' <summary>
    ''' Adjusts a single weight's learning rate from the gradient's sign history: the rate grows by
    ''' a fixed 0.01 while the sign holds and shrinks by a factor of 0.8 when it flips. It then
    ''' updates the smoothed gradient as 0.2 current + 0.8 previous. For example, average 0.5,
    ''' gradient 0.3 and rate 0.1 give rate 0.11 and average 0.46.
    ''' </summary>
    Private Sub AdaptLearningRate(fGradW As Double, ByRef fAvgGradW As Double, ByRef fLearningRate As Single)
        Dim fCurAvgW As Double
        Const fALPHA As Single = 0.8!

        'Local high-gain gradient estimate
        fCurAvgW = ((1 - fALPHA) * fGradW) + (fALPHA * fAvgGradW)

        'Step Size Adaptation
        Select Case Math.Sign(fAvgGradW * fGradW)
            ' A zero product means either the current gradient or the old average is 0, as on the
            ' first epoch after initialization, so the rate is left unchanged.
            Case 0
                'Do nothing
            Case 1
                'positive same sign -> inc
                fLearningRate = fLearningRate + 0.01!
            ' The sign is tested against the old average, before fAvgGradW is overwritten below,
            ' so this step must stay ahead of the assignment.
            Case -1
                'negative sign change -> dec
                fLearningRate = fLearningRate * 0.8!
        End Select

        ' The new average is stored only after the rate change, so the next call compares against
        ' the smoothed history that includes this gradient.
        fAvgGradW = fCurAvgW
    End Sub

    ''' <summary>
    ''' Performs one full-batch epoch: it sums the weight gradients over every record, then applies
    ''' a single update per weight, divided by the record count. It adds momentum from the previous
    ''' epoch's change, and per-weight rate adaptation when mbAdaptive is set.
    ''' </summary>
    Public Sub BatchTrain(afData(,) As Single, afTarget() As Single, abOutlier() As Boolean)
        Dim sProcName As String = String.Empty
        Try
            Dim nCnt As Integer
            Dim nCntInps As Integer
            Dim nCntHN As Integer
            Dim afDeltahh() As Double
            Dim afDeltah2() As Double
            Dim afDeltaho2() As Double
            Dim afInput(mnNumInputs - 1) As Single
            Dim fError As Double
            Dim fErrors(,) As Double
            Dim fErrorsIH(,) As Double
            Dim fTarget As Single
            Dim nNumRecs As Integer
            Dim bMomentum As Boolean
            Dim fMax As Double
            Dim fMin As Double

            ReDim afDeltahh(mnNumHiddenNeurons - 1)
            ReDim fErrorsIH(mnNumInputs, mnNumHiddenNeurons - 1)

            ' afDeltaho2 accumulates output-weight gradients, one slot per last-layer neuron plus
            ' the bias. It is reallocated to the second layer's width when mbExtraLayer is set.
            ReDim afDeltaho2(mnNumHiddenNeurons)
            If mbExtraLayer Then
                ReDim fErrors(mnNumHiddenNeurons, mnNumHiddenNeuronsTwo - 1)
                ReDim afDeltaho2(mnNumHiddenNeuronsTwo)
            End If

            nNumRecs = afTarget.Length

            ' The clipping band is computed once, from the weights as they stand before this
            ' epoch, and applied to every outlier record.
            CalculateExtremeErrors(afData, afTarget, nNumRecs, fMax, fMin)

            For nCnt = 0 To nNumRecs - 1
                fTarget = afTarget(nCnt)
                For nCntInps = 0 To mnNumInputs - 1
                    afInput(nCntInps) = afData(nCnt, nCntInps)
                Next

                ' This call refreshes mafNet and mafNet2 for the current record; the
                ' CalculateExtremeErrors pass overwrote them.
                fError = fTarget - RunNetwork(afInput)
                ' Only records flagged by CalculateExtremeTargets are clipped, and an error inside
                ' [fMin, fMax] is left unchanged.
                If abOutlier(nCnt) Then
                    If fError > fMax Then
                        fError = fMax
                    End If

                    If fError < fMin Then
                        fError = fMin
                    End If
                End If

                If mbExtraLayer Then
                    ' The per-record deltas are reset here because afDeltahh is summed over
                    ' second-layer neurons, and a value carried over would leak into the next
                    ' record.
                    ReDim afDeltahh(mnNumHiddenNeurons - 1)
                    ReDim afDeltah2(mnNumHiddenNeuronsTwo - 1)

                    For nCntHN = 0 To mnNumHiddenNeuronsTwo - 1
                        Select Case mnTransferFunction
                            Case enuTransferFunction.enuHyperbolicTangent
                                afDeltah2(nCntHN) = CSng((1 - mafNet2(nCntHN) ^ 2) * (mafWho(nCntHN) * fError))
                            Case enuTransferFunction.enuSigmoid
                                afDeltah2(nCntHN) = (mafNet2(nCntHN) * (1 - mafNet2(nCntHN))) * (mafWho(nCntHN) * fError)
                        End Select
                    Next

                    For nCntHN = 0 To mnNumHiddenNeurons - 1
                        For nCntInps = 0 To mnNumHiddenNeuronsTwo - 1
                            Select Case mnTransferFunction
                                Case enuTransferFunction.enuHyperbolicTangent
                                    afDeltahh(nCntHN) = CSng(afDeltahh(nCntHN) + ((1 - mafNet(nCntHN) ^ 2) * (mafWhh(nCntHN, nCntInps) * afDeltah2(nCntInps))))
                                Case enuTransferFunction.enuSigmoid
                                    afDeltahh(nCntHN) = afDeltahh(nCntHN) + ((mafNet(nCntHN) * (1 - mafNet(nCntHN))) * (mafWhh(nCntHN, nCntInps) * afDeltah2(nCntInps)))
                            End Select
                        Next
                    Next

                    'adjust bias weight in output
                    afDeltaho2(mnNumHiddenNeuronsTwo) = afDeltaho2(mnNumHiddenNeuronsTwo) + fError

                    'adjust weights in output and hidden
                    For nCntInps = 0 To mnNumHiddenNeuronsTwo - 1
                        'adjust bias weight in hidden layer
                        fErrors(mnNumHiddenNeurons, nCntInps) = fErrors(mnNumHiddenNeurons, nCntInps) + afDeltah2(nCntInps) * 1 / mnNumHiddenNeuronsTwo
                        ' The output gradients are summed as error × second-layer activation
                        ' across all records, and the output bias gets the raw error.
                        afDeltaho2(nCntInps) = afDeltaho2(nCntInps) + (fError * mafNet2(nCntInps))
                        For nCntHN = 0 To mnNumHiddenNeurons - 1
                            'adjust weights in hidden
                            fErrors(nCntHN, nCntInps) = fErrors(nCntHN, nCntInps) + (afDeltah2(nCntInps) * mafNet(nCntHN) / mnNumHiddenNeuronsTwo)
                        Next
                    Next

                    'adjust weights in input
                    For nCntHN = 0 To mnNumHiddenNeurons - 1
                        'adjust bias weight
                        fErrorsIH(mnNumInputs, nCntHN) = fErrorsIH(mnNumInputs, nCntHN) + afDeltahh(nCntHN) * 1 / mnNumHiddenNeurons
                        For nCntInps = 0 To mnNumInputs - 1
                            ' Input-to-hidden gradients are scaled by 1 / mnNumHiddenNeurons,
                            ' matching the OnlineTrain step, and the bias row mnNumInputs receives
                            ' the delta alone.
                            fErrorsIH(nCntInps, nCntHN) = fErrorsIH(nCntInps, nCntHN) + (afInput(nCntInps) * afDeltahh(nCntHN) / mnNumHiddenNeurons)
                        Next
                    Next
                Else
                    For nCntHN = 0 To mnNumHiddenNeurons - 1
                        Select Case mnTransferFunction
                            Case enuTransferFunction.enuHyperbolicTangent
                                ' In the single-layer path each delta is assigned rather than
                                ' summed, so no per-record reset is needed.
                                afDeltahh(nCntHN) = CSng((1 - mafNet(nCntHN) ^ 2) * mafWho(nCntHN) * fError)
                            Case enuTransferFunction.enuSigmoid
                                afDeltahh(nCntHN) = mafNet(nCntHN) * (1 - mafNet(nCntHN)) * mafWho(nCntHN) * fError
                        End Select
                    Next

                    'adjust bias weight in output
                    afDeltaho2(mnNumHiddenNeurons) = afDeltaho2(mnNumHiddenNeurons) + fError

                    'adjust weights in output
                    For nCntHN = 0 To mnNumHiddenNeurons - 1
                        'adjust bias weight in hidden layer
                        fErrorsIH(mnNumInputs, nCntHN) = fErrorsIH(mnNumInputs, nCntHN) + afDeltahh(nCntHN) * 1 / mnNumHiddenNeurons
                        ' The output gradient for each hidden neuron adds error × activation.
                        ' Together with the bias slot above, this yields the summed gradient for
                        ' each output weight.
                        afDeltaho2(nCntHN) = afDeltaho2(nCntHN) + (fError * mafNet(nCntHN))
                        For nCntInps = 0 To mnNumInputs - 1
                            fErrorsIH(nCntInps, nCntHN) = fErrorsIH(nCntInps, nCntHN) + (afDeltahh(nCntHN) * afInput(nCntInps) / mnNumHiddenNeurons)
                        Next
                    Next
                End If
            Next

            ' Momentum is applied only from the second epoch on, since the snapshot of the
            ' previous weights is first taken below on the first call.
            bMomentum = mafWho_1 IsNot Nothing AndAlso mfMomentum > 0

            'adjust weights using learning rate and previous changes and momentum
            'adjust weights in output
            If bMomentum Then
                ' The older snapshot must be copied before mafWho_1 is overwritten; afterwards _1
                ' holds the weights before this epoch and _2 those before the last.
                mafWho_2 = CType(mafWho_1.Clone, Double())
            End If
            mafWho_1 = CType(mafWho.Clone, Double())
            For nCnt = 0 To CInt(IIf(mbExtraLayer, mnNumHiddenNeuronsTwo, mnNumHiddenNeurons))
                ' The step is the per-weight rate times the mean gradient. For example, rate 0.1,
                ' summed gradient 5 and 50 records give +0.01.
                mafWho(nCnt) = mafWho(nCnt) + (mafLRateho(nCnt) * afDeltaho2(nCnt) / nNumRecs)

                If bMomentum Then
                    ' The momentum term repeats a fraction of last epoch's change. For example,
                    ' mfMomentum 0.5 and a previous change of +0.04 add 0.02.
                    mafWho(nCnt) = mafWho(nCnt) + (mfMomentum * (mafWho_1(nCnt) - mafWho_2(nCnt)))
                End If

                ' The rate is adapted after the weight is updated and is given the summed
                ' gradient, not the mean, so the new rate first applies on the next epoch.
                If mbAdaptive Then Call AdaptLearningRate(afDeltaho2(nCnt), mafAvgGradWho(nCnt), mafLRateho(nCnt))
            Next

            'adjust weights in hidden
            If mbExtraLayer Then
                If bMomentum Then
                    mafWhh_2 = CType(mafWhh_1.Clone, Double(,))
                End If

                mafWhh_1 = CType(mafWhh.Clone, Double(,))
                ' The loop runs to mnNumHiddenNeurons inclusive so that the bias row of mafWhh is
                ' updated too.
                For nCntHN = 0 To mnNumHiddenNeurons
                    For nCnt = 0 To mnNumHiddenNeuronsTwo - 1
                        mafWhh(nCntHN, nCnt) = mafWhh(nCntHN, nCnt) + (mafLRatehh(nCntHN, nCnt) * fErrors(nCntHN, nCnt) / nNumRecs)

                        If bMomentum Then
                            mafWhh(nCntHN, nCnt) = mafWhh(nCntHN, nCnt) + (mfMomentum * (mafWhh_1(nCntHN, nCnt) - mafWhh_2(nCntHN, nCnt)))
                        End If

                        If mbAdaptive Then Call AdaptLearningRate(fErrors(nCntHN, nCnt), mafAvgGradWhh(nCntHN, nCnt), mafLRatehh(nCntHN, nCnt))
                    Next
                Next
            End If

            'adjust weights in input
            If bMomentum Then
                mafWih_2 = CType(mafWih_1.Clone, Double(,))
            End If
            mafWih_1 = CType(mafWih.Clone, Double(,))
            ' The loop runs to mnNumInputs inclusive so that the hidden-layer bias row of mafWih
            ' is updated.
            For nCntInps = 0 To mnNumInputs
                For nCnt = 0 To mnNumHiddenNeurons - 1
                    mafWih(nCntInps, nCnt) = mafWih(nCntInps, nCnt) + (mafLRateih(nCntInps, nCnt) * fErrorsIH(nCntInps, nCnt) / nNumRecs)

                    If bMomentum Then
                        mafWih(nCntInps, nCnt) = mafWih(nCntInps, nCnt) + (mfMomentum * (mafWih_1(nCntInps, nCnt) - mafWih_2(nCntInps, nCnt)))
                    End If

                    If mbAdaptive Then Call AdaptLearningRate(fErrorsIH(nCntInps, nCnt), mafAvgGradWih(nCntInps, nCnt), mafLRateih(nCntInps, nCnt))
                Next
            Next

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine _
                     & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sProcName, False)
        End Try
    End Sub

    ''' <summary>
    ''' Runs a forward pass and returns the linear output. As a side effect it overwrites mafNet and
    ''' mafNet2, which the training routines read right after calling it.
    ''' </summary>
    Public Function RunNetwork(afInputs() As Single) As Double
        Dim sProcName As String = String.Empty
        Try
            Dim nCntHN As Integer
            Dim nCntHNTwo As Integer
            Dim nCntInps As Integer
            Dim fOut As Double

            ' When the grid or either weight array is missing, no pass is made and the default 0
            ' is returned.
            If mafGrid IsNot Nothing And mafWih IsNot Nothing And mafWho IsNot Nothing Then
                For nCntHN = 0 To mnNumHiddenNeurons - 1
                    ' Each hidden sum starts from the bias weight in row mnNumInputs, so that row
                    ' must exist in mafWih.
                    mafNet(nCntHN) = mafWih(mnNumInputs, nCntHN)
                    For nCntInps = 0 To mnNumInputs - 1
                        mafNet(nCntHN) = mafNet(nCntHN) + mafWih(nCntInps, nCntHN) * afInputs(nCntInps)
                    Next

                    'sum the neuron values and run through the transfer function
                    mafNet(nCntHN) = Activation(mafNet(nCntHN))
                Next

                If mbExtraLayer Then
                    'Hidden two ----------------------------------------------------------
                    For nCntHNTwo = 0 To mnNumHiddenNeuronsTwo - 1
                        ' The second layer likewise starts from its bias row,
                        ' mafWhh(mnNumHiddenNeurons, ·), and reads the first-layer activations
                        ' just computed.
                        mafNet2(nCntHNTwo) = mafWhh(mnNumHiddenNeurons, nCntHNTwo)
                        For nCntHN = 0 To mnNumHiddenNeurons - 1
                            mafNet2(nCntHNTwo) = mafNet2(nCntHNTwo) + (mafWhh(nCntHN, nCntHNTwo) * mafNet(nCntHN))
                        Next

                        'sum the neuron values and run through the transfer function
                        mafNet2(nCntHNTwo) = Activation(mafNet2(nCntHNTwo))
                    Next
                    'Output -----------------------------------------------------------
                    'add the bias value to the sum of the output
                    'add in the weight vector sum times the input value
                    fOut = mafWho(mnNumHiddenNeuronsTwo)
                    ' The output is not passed through Activation, so it is unbounded, which lets
                    ' it match targets outside the transfer function's range.
                    For nCntHNTwo = 0 To mnNumHiddenNeuronsTwo - 1
                        fOut = fOut + (mafNet2(nCntHNTwo) * mafWho(nCntHNTwo))
                    Next
                Else
                    fOut = mafWho(mnNumHiddenNeurons)
                    For nCntHN = 0 To mnNumHiddenNeurons - 1
                        fOut = fOut + (mafNet(nCntHN) * mafWho(nCntHN))
                    Next
                End If

                Return fOut
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine _
                     & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sProcName, False)
        End Try
    End Function

    Private Function Activation(dValue As Double) As Double
        '********************************************************************************
        'Purpose: Applies transfer function to value
        '
        'Inputs: [dValue] - Value to be transformed
        '
        'Outputs: none.
        '
        'Returns: Double
        '********************************************************************************

        'limit the range of the value to keep the exp function from overflowing
        dValue = Math.Min(dValue, 100)
        ' Clamping to ±100 keeps Math.Exp finite. At ±100, tanh is already ±1 and the sigmoid is
        ' essentially 0 or 1.
        dValue = Math.Max(dValue, -100)

        ' An mnTransferFunction that matches neither case returns the default 0.
        Select Case mnTransferFunction
            Case enuTransferFunction.enuHyperbolicTangent
                'bipolar sigmoid gives an output range from -1 to 1
                'hyperbolic tangent - gives bipolar output 
                '(X ^ 2 - 1) / (X ^ 2 + 1)
                Return (Math.Exp(dValue) - Math.Exp(-dValue)) / (Math.Exp(dValue) + Math.Exp(-dValue))
            Case enuTransferFunction.enuSigmoid
                'sigmoid gives a positive only output
                Return CDbl(1 / (1 + Math.Exp(dValue * -1)))
        End Select
    End Function

    ''' <summary>
    ''' Rescales one value for input nInp with the configured method, but only when the input's
    ''' mabPerf flag is set; otherwise the value is returned unchanged. When mafGrid is missing, the
    ''' default 0 is returned.
    ''' </summary>
    Public Function Rescale(fValue As Double, _
                            nInp As Integer) As Single
        Dim sProcName As String = String.Empty
        Try
            Dim fMaxY As Double
            Dim fMinY As Double

            'if rescaling is enabled
            If mafGrid IsNot Nothing Then
                If mabPerf(nInp) Then
                    Select Case mnRescaleMethod
                        Case enuRescaleMethod.enuNone
                            Return CSng(fValue)

                        Case enuRescaleMethod.enuLinear
                            ' The linear method maps the grid entry at mnSamplesOutOfRange to 0
                            ' and the entry at GRID_POINTS - mnSamplesOutOfRange to 1. For
                            ' example, with entries 10 and 20, the value 15 maps to 0.5.
                            fMaxY = mafGrid(nInp, mnSamplesOutOfRange)
                            fMinY = mafGrid(nInp, GRID_POINTS - mnSamplesOutOfRange)
                            If fMinY = fMaxY Then
                                Return CSng(fValue)
                            '[0...1]
                            Else
                                Return CSng((fValue - fMaxY) / (fMinY - fMaxY))
                            End If

                        Case enuRescaleMethod.enuZScore
                            ' The z-score method returns (value - mean) / standard deviation. For
                            ' example, mean 5, deviation 2 and value 9 give 2. A zero deviation
                            ' returns the value unchanged.
                            If matVariableStats(nInp).dStandardDeviation = 0.0# Then
                                Return CSng(fValue)
                            Else
                                Return CSng((fValue - matVariableStats(nInp).dAverage) / matVariableStats(nInp).dStandardDeviation)
                            End If

                    End Select
                Else
                    Return CSng(fValue)
                End If
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine _
                     & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sProcName, False)
        End Try
    End Function

End Class
