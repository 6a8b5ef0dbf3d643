' Computes technical indicators over single-precision price series. Some are computed in VB loops
' here; others check their arguments, size the output and pass the range to a routine whose name
' ends in CPP. The methods share one convention: StartRec is the index of the first record, NumRec
' is the record count, and the output is sized to StartRec + NumRec - 1, its last index. Several
' indicators are built on others: the commodity selection index uses true range, a simple average
' and ADX; the adaptive average uses the moving sum; the two envelope methods use the simple and
' exponential averages. An early Exit Function leaves the Boolean result at its default False, so
' callers see False for rejected arguments and for any step that failed.
Imports EldeLin
Imports System.Math

Partial Public Class CIndicatorLib
    Inherits CIndicatorLibBase


    ''' <summary>
    ''' Multiplies ADXR by the average true range and scales the product by the price factor, the
    ''' square root of the margin and the commission. The result is written to afCommSelIndex from
    ''' nStartRec onward. The true range, the simple average of the true range (the ATR) and ADX
    ''' must all succeed before any output is written.
    ''' </summary>
    Public Overrides Function indCommoditySelectionIndex(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal dMargin As Double, ByVal dPriceFactor As Double, ByVal nPeriods As Integer, ByVal fCommission As Single, ByRef afCommSelIndex() As Single) As Boolean
        Dim sngClearingMargin As Single, sngPriceFactor As Single

        Dim bRet As Boolean
        Dim nCount As Integer

        Dim afTR(), afATR(), afADX(), afADXR(), afPlusDI(), afMinusDI() As Single

        Dim strError As String = ""

        Try

            sngClearingMargin = CSng(dMargin)
            sngPriceFactor = CSng(dPriceFactor)

            ' A zero margin would make the square root in the divisor zero, and a zero price
            ' factor would zero every result. Requiring 150 + fCommission to be above zero keeps
            ' the last divisor positive.
            If sngClearingMargin = 0 Then indCommoditySelectionIndex = False : Exit Function
            If sngPriceFactor = 0 Then indCommoditySelectionIndex = False : Exit Function
            If (150 + fCommission) <= 0 Then indCommoditySelectionIndex = False : Exit Function

            ' These exits do not assign the result, so the function returns the default False.
            If nNumRec <= 0 Then Exit Function

            ' nPeriods may be at most the last index. For example, with start 0 and 10 records the
            ' last index is 9, so nPeriods must be between 1 and 9.
            If nPeriods > (nStartRec + nNumRec - 1) Or nPeriods <= 0 Then Exit Function

            ' The order matters: afTR must exist before it can be averaged into afATR. afADXR is
            ' the only one of the four ADX outputs used below.
            bRet = indTrueRange(nStartRec, nNumRec, afHigh, afLow, afClose, afTR)
            If Not bRet Then indCommoditySelectionIndex = False : Exit Function

            bRet = indSimpleMovAvg(nStartRec, nNumRec, afTR, nPeriods, afATR)
            If Not bRet Then indCommoditySelectionIndex = False : Exit Function

            bRet = indADX(nStartRec, nNumRec, afHigh, afLow, afClose, nPeriods, afADX, afADXR, afPlusDI, afMinusDI)
            If Not bRet Then indCommoditySelectionIndex = False : Exit Function

            ' ReDim without Preserve discards whatever the caller's array held. Slots before
            ' nStartRec are then filled with FLT_FLOOR to mark them as having no value.
            ReDim afCommSelIndex(nStartRec + nNumRec - 1)

            For nCount = 0 To nStartRec + nNumRec - 1
                If nCount < nStartRec Then
                    afCommSelIndex(nCount) = FLT_FLOOR
                Else
                    ' Worked example: ADXR 30, ATR 2, price factor 50, margin 2500 (square root
                    ' 50) and commission 0 give 30 * 2 * (50 / 50 / 150) * 100 = 40.
                    afCommSelIndex(nCount) = afADXR(nCount) * _
                                              afATR(nCount) * _
                                              (sngPriceFactor / CSng(Sqrt(sngClearingMargin)) / (150 + fCommission)) _
                                              * 100
                End If
            Next

            indCommoditySelectionIndex = bRet

        Catch ex As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, strError)
            ' Only exceptions accepted by the FilterNativeException clause reach this handler. The
            ' managed stack and the native details gathered in strError are logged, and the
            ' function returns False.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + strError, False)
        End Try
    End Function

    ''' <summary>
    ''' Exponential moving average. This method validates the range and passes the work to
    ''' indExpMovAvgCPP.
    ''' </summary>
    Public Overrides Function indExpMovAvg(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afData() As Single, ByVal nPeriods As Integer, ByRef afExpMovAvg() As Single) As Boolean
        Dim bRet As Boolean
        Dim nCount As Integer

        Dim strError As String = ""

        Try

            If lNumRec <= 0 Then Exit Function

            If nPeriods > (lStartRec + lNumRec - 1) Or nPeriods <= 0 Then Exit Function

            ' Rejects any range that runs past the end of afData, so the routine is never handed
            ' records that do not exist.
            If (lStartRec + lNumRec) > afData.Length Then Exit Function

            ' Preserve keeps any values the caller already had before lStartRec, while the array
            ' is grown or shrunk to end at the last requested record.
            ReDim Preserve afExpMovAvg(lStartRec + lNumRec - 1)

            ' The elements at lStartRec are passed together with lNumRec, so the start offset is
            ' applied here rather than inside the routine.
            bRet = indExpMovAvgCPP(afData(lStartRec), nPeriods, afExpMovAvg(lStartRec), lNumRec)

            indExpMovAvg = bRet

        Catch ex As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, strError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + strError, False)
        End Try
    End Function

    ''' <summary>
    ''' Rolling lowest low over nPeriods records. A running minimum is carried forward, and the
    ''' window is rescanned only when the value leaving it was the current minimum.
    ''' </summary>
    Public Overrides Function indLowestLow(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afLow() As Single, ByVal nPeriods As Integer, ByRef afLowestLow() As Single) As Boolean
        Dim nPreLen As Integer
        Dim nCount, nCount2 As Integer
        Dim sngLowestLow As Single

        Dim strError As String = ""

        Try

            ' Limits the warm-up loop to the records that actually exist when nPeriods exceeds
            ' nNumRec.
            nPreLen = Min(nPeriods, nNumRec)

            If nNumRec <= 0 Or nPeriods < 1 Or nStartRec < 0 Then
                Exit Function
            End If

            ReDim Preserve afLowestLow(nStartRec + nNumRec - 1)
            ' Seeding with the first low means the warm-up loop's first comparison keeps that
            ' value.
            sngLowestLow = afLow(nStartRec)

            ' Before a full window exists, each output is the minimum of all records seen so far
            ' from nStartRec.
            For nCount = nStartRec To nStartRec + nPreLen - 1
                If afLow(nCount) < sngLowestLow Then
                    sngLowestLow = afLow(nCount)
                End If
                afLowestLow(nCount) = sngLowestLow
            Next

            ' Example with nPeriods 2 and lows 5, 3, 4, 6: the warm-up gives 5 and 3. At index 2
            ' the leaving value 5 is not the minimum, so the result stays 3. At index 3 the
            ' leaving value 3 is the minimum, so the window is rescanned to 4, and 6 does not beat
            ' it, giving 4.
            For nCount = nStartRec + nPeriods To nStartRec + nNumRec - 1
                ' Equality means the minimum may have just dropped out of the window. The minimum
                ' is rebuilt from the remaining nPeriods - 1 records, and the new record is then
                ' compared below.
                If afLow(nCount - nPeriods) = sngLowestLow Then
                    sngLowestLow = afLow(nCount - nPeriods + 1)
                    For nCount2 = nCount - nPeriods + 2 To nCount - 1
                        If afLow(nCount2) < sngLowestLow Then
                            sngLowestLow = afLow(nCount2)
                        End If
                    Next
                End If
                If afLow(nCount) < sngLowestLow Then
                    sngLowestLow = afLow(nCount)
                End If
                afLowestLow(nCount) = sngLowestLow
            Next nCount

            indLowestLow = True

        Catch ex As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, strError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + strError, False)
        End Try
    End Function

    ''' <summary>
    ''' MACD of afData using two periods. Both periods are checked against the same range rule
    ''' before indMacdCPP is called.
    ''' </summary>
    Public Overrides Function indMACD(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afData() As Single, ByVal nPeriod1 As Integer, ByVal nPeriod2 As Integer, ByRef afMACD() As Single) As Boolean
        Dim bRet As Boolean
        Dim nCount As Integer

        Dim strError As String = ""

        Try

            If lNumRec <= 0 Then Exit Function

            If nPeriod1 > (lStartRec + lNumRec - 1) Or nPeriod1 <= 0 Then Exit Function
            If nPeriod2 > (lStartRec + lNumRec - 1) Or nPeriod2 <= 0 Then Exit Function

            ReDim Preserve afMACD(lStartRec + lNumRec - 1)

            ' Only the slots from lStartRec onward are handed to the routine. Earlier slots keep
            ' whatever Preserve retained.
            bRet = indMacdCPP(afData(lStartRec), nPeriod1, nPeriod2, afMACD(lStartRec), lNumRec)

            indMACD = bRet

        Catch ex As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, strError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + strError, False)
        End Try
    End Function

    ''' <summary>
    ''' Momentum over nPeriods. This method validates the range and delegates to indMomentumCPP,
    ''' starting at lStartRec.
    ''' </summary>
    Public Overrides Function indMomentum(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal nPeriods As Integer, ByRef afMomentum() As Single) As Boolean
        Dim bRet As Boolean
        Dim nCount As Integer

        Dim strError As String = ""

        Try

            If lNumRec <= 0 Then Exit Function

            If nPeriods > (lStartRec + lNumRec - 1) Or nPeriods <= 0 Then Exit Function

            ReDim Preserve afMomentum(lStartRec + lNumRec - 1)

            bRet = indMomentumCPP(afClose(lStartRec), nPeriods, afMomentum(lStartRec), lNumRec)

            indMomentum = bRet

        Catch ex As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, strError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + strError, False)
        End Try
    End Function

    ''' <summary>
    ''' Money flow index built from high, low, close and volume. All four input arrays are passed
    ''' from the same start index.
    ''' </summary>
    Public Overrides Function indMoneyFlowIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByVal nPeriods As Integer, ByRef afMoneyFlow() As Single) As Boolean
        Dim bRet As Boolean
        Dim nCount As Integer

        Dim strError As String = ""

        Try

            If lNumRec <= 0 Then Exit Function

            If nPeriods > (lStartRec + lNumRec - 1) Or nPeriods <= 0 Then Exit Function

            ReDim Preserve afMoneyFlow(lStartRec + lNumRec - 1)

            ' All four inputs and the output start at lStartRec, so the arrays are expected to be
            ' aligned record for record.
            bRet = indMoneyFlowIndexCPP(afHigh(lStartRec), afLow(lStartRec), afClose(lStartRec), afVolume(lStartRec), nPeriods, afMoneyFlow(lStartRec), lNumRec)

            indMoneyFlowIndex = bRet

        Catch ex As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, strError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + strError, False)
        End Try
    End Function

    ''' <summary>
    ''' Adaptive moving average. Each record's smoothing weight moves between the slow and fast
    ''' weights according to an efficiency ratio: the net price change over nEffPeriods divided by
    ''' the sum of the absolute one-step changes over the same span.
    ''' </summary>
    Public Overrides Function indMovingAverageAdaptive(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afPrice() As Single, ByVal nFastPeriods As Integer, ByVal nSlowPeriods As Integer, ByVal nEffPeriods As Integer, ByRef afMovAvgAdapt() As Single) As Boolean
        Dim bRet As Boolean
        Dim nCount As Integer
        Dim sngSlowWeight, sngFastWeight, sngWeight As Single
        Dim sngEffRatio, sngEffRatioAbs As Single

        Dim afSumEffRatio() As Single
        Dim afAbsPriceDiff() As Single

        Dim strError As String = ""

        Try
            If nNumRec <= 0 Then Exit Function
            If nFastPeriods < 1 Then Exit Function
            If nSlowPeriods < 1 Then Exit Function

            ReDim afSumEffRatio(nStartRec + nNumRec - 1)
            ReDim afAbsPriceDiff(nStartRec + nNumRec - 1)

            ' The loop starts one record after nStartRec, so afAbsPriceDiff(nStartRec) stays 0.
            ' That slot therefore adds nothing to the first moving sums.
            For nCount = nStartRec + 1 To nStartRec + nNumRec - 1
                afAbsPriceDiff(nCount) = Abs(afPrice(nCount) - afPrice(nCount - 1))
            Next

            ' The moving sum over nEffPeriods is the denominator of the efficiency ratio.
            ' indMovingSum also fails when nEffPeriods exceeds nNumRec.
            bRet = indMovingSum(nStartRec, nNumRec, afAbsPriceDiff, nEffPeriods, afSumEffRatio)
            If Not bRet Then Exit Function

            ' Smoothing weights of the form 2 / (n + 1). For example, fast 2 gives about 0.667 and
            ' slow 30 gives about 0.0645.
            sngFastWeight = 2 / (nFastPeriods + 1)
            sngSlowWeight = 2 / (nSlowPeriods + 1)

            ReDim Preserve afMovAvgAdapt(nStartRec + nNumRec - 1)

            ' The first nEffPeriods records have no ratio, so they are marked FLT_FLOOR. The last
            ' of them is then overwritten with the price to seed the recurrence.
            For nCount = nStartRec To nStartRec + nEffPeriods - 1
                afMovAvgAdapt(nCount) = FLT_FLOOR
            Next
            afMovAvgAdapt(nStartRec + nEffPeriods - 1) = afPrice(nStartRec + nEffPeriods - 1)

            For nCount = nStartRec + nEffPeriods To nStartRec + nNumRec - 1
                ' When the sum is zero (flat prices), the ratio from the previous record is kept.
                ' That ratio is 0 if none has been computed yet, which gives the pure slow weight.
                If afSumEffRatio(nCount) <> 0 Then
                    sngEffRatio = (afPrice(nCount) - afPrice(nCount - nEffPeriods)) / afSumEffRatio(nCount)
                ElseIf nCount > 0 Then
                    sngEffRatio = sngEffRatio
                End If
                sngEffRatioAbs = Abs(sngEffRatio)
                ' With a ratio of 0.5 and the weights above: 0.5 * (0.667 - 0.0645) + 0.0645 is
                ' about 0.366. Squaring it gives about 0.134, so squaring pulls weak trends
                ' further toward slow smoothing.
                sngWeight = sngEffRatioAbs * (sngFastWeight - sngSlowWeight) + sngSlowWeight
                sngWeight = sngWeight * sngWeight
                ' Each value moves from the previous one toward the current price by the weight.
                ' This depends on slot nCount - 1 having been seeded or computed first.
                afMovAvgAdapt(nCount) = afMovAvgAdapt(nCount - 1) + (sngWeight * (afPrice(nCount) - afMovAvgAdapt(nCount - 1)))
            Next

            indMovingAverageAdaptive = True

        Catch ex As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, strError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + strError, False)
        End Try
    End Function

    ''' <summary>
    ''' Simple moving averages of the highs and lows are scaled up and down by the percentages. The
    ''' bands are then shifted by nOffset records, so output nCount shows the scaled average from
    ''' nCount - nOffset.
    ''' </summary>
    Public Overrides Function indMovingAverageEnvelope(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByVal nMAPeriods As Integer, ByVal nOffset As Integer, ByVal fPctAbove As Single, ByVal fPctBelow As Single, ByRef afEnvHigh() As Single, ByRef afEnvLow() As Single) As Boolean
        Dim bRet As Boolean
        Dim nCount As Integer
        Dim fFactorHi As Single, fFactorLo As Single
        Dim afLowMAData() As Single
        Dim afHighMAData() As Single
        Dim strError As String = ""

        Try

            fFactorHi = 1 + fPctAbove / 100
            fFactorLo = 1 - fPctBelow / 100

            ' An offset larger than the record count would leave no valid output. The same applies
            ' to a period below one.
            If nOffset > nNumRec Then indMovingAverageEnvelope = False : Exit Function
            If nMAPeriods < 1 Then indMovingAverageEnvelope = False : Exit Function

            bRet = indSimpleMovAvg(nStartRec, nNumRec, afHigh, nMAPeriods, afHighMAData)
            If Not bRet Then Exit Function

            bRet = indSimpleMovAvg(nStartRec, nNumRec, afLow, nMAPeriods, afLowMAData)
            If Not bRet Then Exit Function

            ' For example, fPctAbove 5 gives a factor of 1.05. Only records with a full averaging
            ' window are scaled.
            For nCount = nStartRec + nMAPeriods - 1 To nStartRec + nNumRec - 1
                afHighMAData(nCount) = afHighMAData(nCount) * fFactorHi
                afLowMAData(nCount) = afLowMAData(nCount) * fFactorLo
            Next

            ' Both output arrays are recreated, so nothing the caller passed in survives.
            ReDim afEnvLow(nStartRec + nNumRec - 1)
            ReDim afEnvHigh(nStartRec + nNumRec - 1)

            For nCount = nStartRec To nStartRec + nNumRec - 1
                ' With start 0, nMAPeriods 3 and nOffset 2, the first full average is at index 2.
                ' Outputs are therefore valid only from index 4. A negative offset instead marks
                ' the trailing records as FLT_FLOOR.
                If nCount - nOffset > nStartRec + nNumRec - 1 Or nCount - nOffset < nStartRec + nMAPeriods - 1 Then
                    afEnvHigh(nCount) = FLT_FLOOR
                    afEnvLow(nCount) = FLT_FLOOR
                Else
                    afEnvHigh(nCount) = afHighMAData(nCount - nOffset)
                    afEnvLow(nCount) = afLowMAData(nCount - nOffset)
                End If
            Next

            indMovingAverageEnvelope = bRet

        Catch ex As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, strError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + strError, False)
        End Try
    End Function

    ''' <summary>
    ''' Rolling sum over nPeriods records. sngSum starts at 0, so records before the window fills
    ''' hold partial sums. For example, with periods 3 and data 1, 2, 3, 4, the output is 1, 3, 6,
    ''' 9.
    ''' </summary>
    Public Overrides Function indMovingSum(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afData() As Single, ByVal nPeriods As Integer, ByRef afMovingSum() As Single) As Boolean
        Dim nCount As Integer
        Dim sngSum As Single

        Dim strError As String = ""

        Try

            If nNumRec <= 0 Then Exit Function

            ' The window cannot be longer than the number of records.
            If nPeriods > nNumRec Then Exit Function
            ReDim Preserve afMovingSum(nStartRec + nNumRec - 1)

            For nCount = nStartRec To nStartRec + nNumRec - 1
                ' Once the window is full, the value leaving it is removed.
                If nCount >= nStartRec + nPeriods Then
                    ' If the leaving value was FLT_FLOOR, it was never added as itself. The
                    ' average stored at that position is removed in its place.
                    If afData(nCount - nPeriods) <> FLT_FLOOR Then
                        sngSum = sngSum - afData(nCount - nPeriods)
                    ElseIf nPeriods > 1 Then
                        sngSum = sngSum - (afMovingSum(nCount - nPeriods) / nPeriods)
                    Else
                        sngSum = sngSum
                    End If
                End If
                ' An incoming FLT_FLOOR is replaced by the mean of the sum so far over the other
                ' nPeriods - 1 slots. This keeps the sum on the same scale.
                If afData(nCount) <> FLT_FLOOR Then
                    sngSum = sngSum + afData(nCount)
                ElseIf nPeriods > 1 Then
                    sngSum = sngSum + (sngSum / (nPeriods - 1))
                Else
                    sngSum = sngSum
                End If
                ' Partial sums are stored too, so callers such as the adaptive average see a value
                ' in every slot.
                afMovingSum(nCount) = sngSum
            Next

            indMovingSum = True

        Catch ex As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, strError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + strError, False)
        End Try
    End Function

    ''' <summary>
    ''' Negative volume index from closes and volumes. There is no period argument, so only the
    ''' record count is checked before indNegVolIndexCPP is called.
    ''' </summary>
    Public Overrides Function indNegVolumeIndexExp(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afNegVolume() As Single) As Boolean
        Dim bRet As Boolean
        Dim nCount As Integer

        Dim strError As String = ""

        Try

            If lNumRec <= 0 Then Exit Function

            ReDim Preserve afNegVolume(lStartRec + lNumRec - 1)

            bRet = indNegVolIndexCPP(afClose(lStartRec), afVolume(lStartRec), afNegVolume(lStartRec), lNumRec)

            indNegVolumeIndexExp = bRet

        Catch ex As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, strError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + strError, False)
        End Try
    End Function

    ''' <summary>
    ''' Positive volume index. This mirrors the negative version, with the same single check before
    ''' indPosVolIndexCPP is called.
    ''' </summary>
    Public Overrides Function indPosVolumeIndexExp(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afPosVolume() As Single) As Boolean
        Dim bRet As Boolean
        Dim nCount As Integer

        Dim strError As String = ""

        Try

            If lNumRec <= 0 Then Exit Function

            ReDim Preserve afPosVolume(lStartRec + lNumRec - 1)

            bRet = indPosVolIndexCPP(afClose(lStartRec), afVolume(lStartRec), afPosVolume(lStartRec), lNumRec)

            indPosVolumeIndexExp = bRet

        Catch ex As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, strError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + strError, False)
        End Try
    End Function

    ''' <summary>
    ''' Exponential averages of the highs and lows are computed through indExpMovAvg and then
    ''' scaled. The same fPercent is used for both bands, so 2 gives factors of 1.02 and 0.98.
    ''' </summary>
    Public Overrides Function indPriceEnvelopes(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByVal nPeriods As Integer, ByVal fPercent As Single, ByRef afHighResult() As Single, ByRef afLowResult() As Single) As Boolean
        Dim sngFactorHi, sngFactorLo As Single
        Dim bRet As Boolean
        Dim nCount As Integer

        Dim strError As String = ""

        Try

            sngFactorHi = 1 + fPercent / 100
            sngFactorLo = 1 - fPercent / 100

            If nNumRec <= 0 Or nPeriods < 1 Then Exit Function

            bRet = indExpMovAvg(nStartRec, nNumRec, afHigh, nPeriods, afHighResult)
            If Not bRet Then Exit Function

            bRet = indExpMovAvg(nStartRec, nNumRec, afLow, nPeriods, afLowResult)
            If Not bRet Then Exit Function

            ' Scaling starts at nStartRec + nPeriods, so the records before it keep the unscaled
            ' averages.
            For nCount = nStartRec + nPeriods To nStartRec + nNumRec - 1
                afHighResult(nCount) *= sngFactorHi
                afLowResult(nCount) *= sngFactorLo
            Next

            indPriceEnvelopes = bRet

        Catch ex As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, strError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + strError, False)
        End Try
    End Function

    ''' <summary>
    ''' On-balance volume. This method resizes the output and delegates to indOnBalanceVolCPP from
    ''' lStartRec.
    ''' </summary>
    Public Overrides Function indOnBalanceVol(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afOBVolume() As Single) As Boolean
        Dim bRet As Boolean
        Dim nCount As Integer

        Dim strError As String = ""

        Try

            If lNumRec <= 0 Then Exit Function

            ReDim Preserve afOBVolume(lStartRec + lNumRec - 1)

            bRet = indOnBalanceVolCPP(afClose(lStartRec), afVolume(lStartRec), afOBVolume(lStartRec), lNumRec)

            indOnBalanceVol = bRet

        Catch ex As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, strError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + strError, False)
        End Try
    End Function

    ''' <summary>
    ''' Parabolic stop-and-reverse. nIncr holds the trend direction (1 for long, -1 for short), and
    ''' nCount2 counts records since the last reversal. sngEP is the extreme point of the current
    ''' trend. sngSAR tracks the trend's most extreme point and becomes the opening SAR of the next
    ''' trend.
    ''' </summary>
    Public Overrides Function indParabolicSAR(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal fSARStep As Single, ByVal fSARMax As Single, ByRef afParabolicSAR() As Single) As Boolean
        Dim bRet As Boolean
        Dim nCount, nCount2 As Integer
        Dim sngSARAccEFFactor As Single
        Dim nIncr As Integer
        Dim sngEP, sngSAR As Single

        Dim strError As String = ""

        Try

            If nNumRec <= 0 Then Exit Function

            ReDim afParabolicSAR(nStartRec + nNumRec - 1)

            ' The calculation starts long, with the first low as the initial SAR and the first
            ' high as the extreme point.
            sngSARAccEFFactor = 0.02
            nIncr = 1
            sngEP = afHigh(nStartRec)
            sngSAR = afLow(nStartRec)

            For nCount = nStartRec To nStartRec + nNumRec - 1
                ' nCount2 is 0 on the first record and right after each reversal. The acceleration
                ' factor is reset to 0.02 here rather than to fSARStep, and the carried sngSAR
                ' becomes this record's value.
                If nCount2 = 0 Then
                    sngSARAccEFFactor = 0.02             'set acceleration factor to .02
                    afParabolicSAR(nCount) = sngSAR
                    If nIncr = 1 Then sngEP = afHigh(nCount) _
                    Else sngEP = afLow(nCount)  'calculate extreme point
                End If

                If nIncr = 1 Then                    'in a long position
                    If nCount2 > 0 Then
                        ' The SAR moves toward the extreme point by the acceleration factor. For
                        ' example, a previous SAR of 10, an extreme point of 12 and a factor of
                        ' 0.02 give 10.04.
                        afParabolicSAR(nCount) = afParabolicSAR(nCount - 1) _
                        + sngSARAccEFFactor * (sngEP _
                        - afParabolicSAR(nCount - 1))

                        ' A long SAR may not rise above either of the two prior lows. If it would,
                        ' it is set to the lower of them. At index 1 only one earlier low exists.
                        If nCount > 1 Then
                            If afParabolicSAR(nCount) > afLow(nCount - 1) Or _
                            afParabolicSAR(nCount) > afLow(nCount - 2) Then
                                If afLow(nCount - 2) < afLow(nCount - 1) Then
                                    afParabolicSAR(nCount) = afLow(nCount - 2)
                                Else : afParabolicSAR(nCount) = afLow(nCount - 1)
                                End If
                            End If
                        Else
                            If afParabolicSAR(nCount) > afLow(nCount - 1) Then
                                afParabolicSAR(nCount) = afLow(nCount - 1)
                            End If
                        End If

                        ' Each new high raises the extreme point and adds fSARStep to the factor,
                        ' capped at fSARMax. For example, 0.02 plus a step of 0.02 gives 0.04.
                        If afHigh(nCount) > sngEP Then
                            sngEP = afHigh(nCount)
                            sngSARAccEFFactor = sngSARAccEFFactor + fSARStep
                            If sngSARAccEFFactor > fSARMax Then sngSARAccEFFactor = fSARMax
                        End If
                        ' Keeps sngSAR at the highest extreme point of this long trend, so a short
                        ' trend starts from it.
                        If sngEP > sngSAR Then sngSAR = sngEP
                    End If
                    ' Setting nCount2 to -1 makes the increment at the end of the loop bring it to
                    ' 0. The next record then starts the new trend, while this record keeps the
                    ' SAR it just computed.
                    If afLow(nCount) < afParabolicSAR(nCount) Then   'reverse position!
                        nIncr = -1
                        nCount2 = -1
                    End If
                Else                                 'in a short position
                    ' This is the short-side mirror: the SAR falls toward the lowest low and may
                    ' not drop below either of the two prior highs.
                    If nCount2 > 0 Then
                        afParabolicSAR(nCount) = afParabolicSAR(nCount - 1) _
                        + sngSARAccEFFactor * (sngEP _
                        - afParabolicSAR(nCount - 1))

                        If nCount > 1 Then
                            If afParabolicSAR(nCount) < afHigh(nCount - 1) Or _
                            afParabolicSAR(nCount) < afHigh(nCount - 2) Then
                                If afHigh(nCount - 2) > afHigh(nCount - 1) Then
                                    afParabolicSAR(nCount) = afHigh(nCount - 2)
                                Else : afParabolicSAR(nCount) = afHigh(nCount - 1)
                                End If
                            End If
                        Else
                            If afParabolicSAR(nCount) < afHigh(nCount - 1) Then
                                afParabolicSAR(nCount) = afHigh(nCount - 1)
                            End If
                        End If

                        ' Each new low extends the short extreme point and accelerates the factor,
                        ' capped at fSARMax.
                        If afLow(nCount) < sngEP Then
                            sngEP = afLow(nCount)
                            sngSARAccEFFactor = sngSARAccEFFactor + fSARStep
                            If sngSARAccEFFactor > fSARMax Then sngSARAccEFFactor = fSARMax
                        End If
                        If sngEP < sngSAR Then sngSAR = sngEP
                    End If
                    ' A high above the SAR reverses the trend to long, using the same nCount2
                    ' reset as the long side.
                    If afHigh(nCount) > afParabolicSAR(nCount) Then   'reverse position!
                        nIncr = 1
                        nCount2 = -1
                    End If
                End If
                ' Counts records within the current trend. Only the value 0 triggers the
                ' start-of-trend branch.
                nCount2 = nCount2 + 1
            Next

            indParabolicSAR = True

        Catch ex As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, strError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + strError, False)
        End Try
    End Function

    ''' <summary>
    ''' Rate of change over nPeriods. This method applies the standard period and range checks, then
    ''' delegates to indPriceRateOfChangeCPP.
    ''' </summary>
    Public Overrides Function indPriceRateOfChange(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal nPeriods As Integer, ByRef afROC() As Single) As Boolean
        Dim bRet As Boolean
        Dim nCount As Integer

        Dim strError As String = ""

        Try

            If lNumRec <= 0 Then Exit Function

            If nPeriods > (lStartRec + lNumRec - 1) Or nPeriods <= 0 Then Exit Function

            ReDim Preserve afROC(lStartRec + lNumRec - 1)

            bRet = indPriceRateOfChangeCPP(afClose(lStartRec), nPeriods, afROC(lStartRec), lNumRec)

            indPriceRateOfChange = bRet

        Catch ex As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, strError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + strError, False)
        End Try
    End Function

End Class
