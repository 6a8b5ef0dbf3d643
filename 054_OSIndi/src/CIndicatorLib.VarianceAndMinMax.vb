' Computes price and volume indicators over the record window lStartRec to lStartRec+lNumRec-1 of
' parallel Single arrays. Stochastic, TRIX, volume, weighted-average and Williams %R results come
' from native routines in modMain, which receive each series as its element at the start record
' plus the record count. True range, variance, covariance and the min/max helpers are computed
' here in managed code. Output arrays are resized so their last index is the window's last record.
' Exceptions accepted by modOTError.FilterNativeException are logged, and the function then
' returns its type's default: False, 0 or Nothing.
Imports System.Math
Imports EldeLin


Partial Public Class CIndicatorLib
    Inherits CIndicatorLibBase


#Region "Interface module for all indicators (v 1.1.22.0)"

#Region "Private constants"
#End Region

#Region "Overrides"
    ''' <summary>
    ''' The native call gets each series from lStartRec onward plus lNumRec, and its nonzero result
    ''' becomes True; any rejected input exits early with the default False.
    ''' </summary>
    Public Overrides Function indStochastic(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, _
                ByRef afLow() As Single, ByRef afClose() As Single, ByVal nPeriodK As Integer, _
                ByVal nPeriodKslow As Integer, ByVal nPeriodD As Integer, ByRef afKPerc() As Single, ByRef afDPerc() As Single) _
                As Boolean

        Const METHOD_NAME As String = "indStochastic"
        Dim succeeded As Boolean
        ' Passed to the exception filter and appended to the logged stack text, so native crash
        ' details reach the log.
        Dim nativeExceptionInfo As String = String.Empty

        Try
            If lNumRec <= 0 Then Exit Function
            ' Each period must be at least 1 and no larger than the window's last index, not its
            ' length; with lStartRec=0 and lNumRec=10 the largest allowed period is 9.
            If nPeriodK > lStartRec + lNumRec - 1 Or nPeriodK <= 0 Then Exit Function
            If nPeriodKslow > lStartRec + lNumRec - 1 Or nPeriodKslow <= 0 Then Exit Function
            If nPeriodD > lStartRec + lNumRec - 1 Or nPeriodD <= 0 Then Exit Function

            ' ReDim Preserve keeps values below lStartRec and sets the upper bound to the last
            ' record, so lStartRec=5 and lNumRec=20 give an upper bound of 24; a longer array is
            ' cut to that bound.
            ReDim Preserve afKPerc(lStartRec + lNumRec - 1)
            ReDim Preserve afDPerc(lStartRec + lNumRec - 1)


            ' The native routine writes into the output arrays starting at their lStartRec
            ' element, which is why both were sized before this call.
            succeeded = (modMain.indStochasticCPP(afHigh(lStartRec), afLow(lStartRec), afClose(lStartRec), _
                        nPeriodK, nPeriodKslow, nPeriodD, afKPerc(lStartRec), afDPerc(lStartRec), lNumRec) <> 0)
            Return succeeded

        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), nativeExceptionInfo)
            ' Logs the exception with the native details; execution then falls out of the
            ' function, which returns False.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                            "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeExceptionInfo, False)

        End Try
    End Function

    ''' <summary>
    ''' Only lNumRec is checked here; nPeriods is passed to the native routine as given.
    ''' </summary>
    Public Overrides Function indTrix(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                ByRef afClose() As Single, ByVal nPeriods As Integer, ByRef afTrix() As Single) _
                As Boolean

        Const METHOD_NAME As String = "indTrix"
        Dim succeeded As Boolean
        Dim nativeExceptionInfo As String = String.Empty

        Try
            If lNumRec <= 0 Then Exit Function
            ' Sized before the call so the native routine has lNumRec slots to write from
            ' afTrix(lStartRec).
            ReDim Preserve afTrix(lStartRec + lNumRec - 1)
            succeeded = (modMain.indTrixCPP(afClose(lStartRec), nPeriods, afTrix(lStartRec), lNumRec) <> 0)
            Return succeeded

        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), nativeExceptionInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                            "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeExceptionInfo, False)

        End Try
    End Function

    Public Overrides Function indTrixMomentum(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                ByRef afClose() As Single, ByVal nPeriods As Integer, ByRef afTrixMomentum() As Single) _
                As Boolean

        Const METHOD_NAME As String = "indTrixMomentum"
        Dim succeeded As Boolean
        Dim nativeExceptionInfo As String = String.Empty

        Try
            If lNumRec <= 0 Then Exit Function
            ' Same period rule as indStochastic: 1 up to the window's last index.
            If nPeriods > lStartRec + lNumRec - 1 Or nPeriods <= 0 Then Exit Function


            ReDim Preserve afTrixMomentum(lStartRec + lNumRec - 1)
            succeeded = (modMain.indTrixMomentumCPP(afClose(lStartRec), nPeriods, afTrixMomentum(lStartRec), lNumRec) <> 0)
            Return succeeded

        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), nativeExceptionInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                            "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeExceptionInfo, False)

        End Try
    End Function

    ''' <summary>
    ''' Fills the window with the true range; the first record has no prior close, so it uses plain
    ''' high minus low.
    ''' </summary>
    Public Overrides Function indTrueRange(ByVal nStartRec As Integer, ByVal nNumRec As Integer, _
                ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, _
                ByRef afTrueRange() As Single) As Boolean

        Const METHOD_NAME As String = "indTrueRange"
        Dim i As Integer
        Dim nativeExceptionInfo As String = String.Empty

        Try
            If nNumRec <= 0 Then Exit Function

            ReDim Preserve afTrueRange(nStartRec + nNumRec - 1)

            ' Record nStartRec cannot look back, even when earlier data exists in the arrays.
            afTrueRange(nStartRec) = afHigh(nStartRec) - afLow(nStartRec)
            For i = nStartRec + 1 To nStartRec + nNumRec - 1
                ' A previous close below today's low extends the range down to that close; for
                ' example, prev close 10 with high 12 and low 11 gives 12-10=2.
                If afClose(i - 1) < afLow(i) Then
                    afTrueRange(i) = afHigh(i) - afClose(i - 1)
                ElseIf afClose(i - 1) > afHigh(i) Then
                    ' A gap down: the previous close above today's high extends the range up,
                    ' giving prevClose minus low.
                    afTrueRange(i) = afClose(i - 1) - afLow(i)
                Else
                    ' The previous close lies within today's bar, so the bar's own span is the
                    ' range; together the three branches equal max(high, prevClose) minus min(low,
                    ' prevClose).
                    afTrueRange(i) = afHigh(i) - afLow(i)
                End If
            Next i

            Return True

        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), nativeExceptionInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                            "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeExceptionInfo, False)

        End Try
    End Function

    ''' <summary>
    ''' Rolling population variance: keeps a running sum and sum of squares in Double and computes
    ''' (sumSq - sum*sum/n)/n for each full window, updating both sums by one element per step.
    ''' </summary>
    Public Overrides Function indVariance(ByVal nStartRec As Integer, ByVal nNumRec As Integer, _
                ByRef afData() As Single, ByVal nPeriods As Integer, ByRef afVariance() As Single) _
                As Boolean

        Const METHOD_NAME As String = "indVariance"
        Dim i As Integer
        Dim fSum As Double
        Dim fPowerSum As Double
        Dim nativeExceptionInfo As String = String.Empty

        Try
            ' Empty windows and periods below 1 return False before the output is resized.
            If nNumRec <= 0 Then Return False
            If nPeriods < 1 Then Return False

            ReDim Preserve afVariance(nStartRec + nNumRec - 1)

            'Fill till the first period available with FLT_FLOOR
            For i = nStartRec To Min(nStartRec + nNumRec - 1, nStartRec + nPeriods - 1)
                fSum += afData(i)
                fPowerSum += (afData(i) * afData(i))
                afVariance(i) = FLT_FLOOR
            Next i

            ' Only true when nPeriods <= nNumRec; otherwise every output stays FLT_FLOOR and the
            ' method still returns True.
            If nStartRec + nPeriods - 1 <= nStartRec + nNumRec - 1 Then
                ' For data 2,4,6 and nPeriods=3: sum=12, sumSq=56, so (56-144/3)/3 = 8/3, about
                ' 2.667.
                afVariance(nStartRec + nPeriods - 1) = _
                  (fPowerSum - ((fSum * fSum) / nPeriods)) / nPeriods

                ' Same clamp as in the sliding loop, because the first window can also round
                ' slightly below zero.
                If afVariance(nStartRec + nPeriods - 1) < 0 Then _
                        afVariance(nStartRec + nPeriods - 1) = 0
            End If

            ' Slides the window one record at a time, so each step costs O(1) instead of
            ' re-summing nPeriods values.
            For i = nStartRec + nPeriods To nStartRec + nNumRec - 1
                ' Drops the element that leaves the window (i-nPeriods) and adds the new one;
                ' continuing the example with 8, sum becomes 12-2+8=18.
                fSum -= afData(i - nPeriods)
                fSum += afData(i)

                ' The sum of squares is updated the same way: 56-4+64=116, giving (116-324/3)/3 =
                ' 8/3 again for the window 4,6,8.
                fPowerSum -= (afData(i - nPeriods) * afData(i - nPeriods))
                fPowerSum += (afData(i) * afData(i))

                afVariance(i) = _
                  (fPowerSum - ((fSum * fSum) / nPeriods)) / nPeriods

                'Rounding can introduce errors that lead
                'to a negative variance. If we find one,
                'just set it to 0.
                If afVariance(i) < 0 Then _
                    afVariance(i) = 0
            Next i

            Return True

        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), nativeExceptionInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                            "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeExceptionInfo, False)

        End Try
    End Function

    ''' <summary>
    ''' Rolling population covariance of two series: (sumXY - sumX*sumY/n)/n over each full window,
    ''' with running sums updated one element at a time as in indVariance.
    ''' </summary>
    Public Overrides Function indCoVariance(ByVal nStartRec As Integer, _
                ByVal nNumRec As Integer, ByVal afData1() As Single, ByVal afData2() As Single, _
                ByVal nPeriods As Integer, ByRef afCoVariance() As Single) As Boolean

        Const METHOD_NAME As String = "indCoVariance"
        Dim i As Integer
        Dim fSum1 As Double
        Dim fSum2 As Double
        Dim fSumBoth As Double
        Dim nativeExceptionInfo As String = String.Empty

        Try
            If nNumRec <= 0 Then Return False
            If nPeriods < 1 Then Return False

            ' Both input arrays must cover the same indices as the output, because every loop
            ' reads afData1 and afData2 at the same i.
            ReDim Preserve afCoVariance(nStartRec + nNumRec - 1)

            'Fill till the first period available with FLT_FLOOR
            For i = nStartRec To Min(nStartRec + nNumRec - 1, nStartRec + nPeriods - 1)
                fSum1 += afData1(i)
                fSum2 += afData2(i)
                fSumBoth += (afData1(i) * afData2(i))

                afCoVariance(i) = FLT_FLOOR
            Next i

            If nStartRec + nPeriods - 1 <= nStartRec + nNumRec - 1 Then
                ' For x=1,2,3 and y=2,4,6: sum1=6, sum2=12, sumBoth=28, so (28-72/3)/3 = 4/3.
                afCoVariance(nStartRec + nPeriods - 1) = (fSumBoth - ((fSum1 * fSum2) / _
                                nPeriods)) / nPeriods
            End If

            ' Each step removes the pair at i-nPeriods and adds the pair at i in all three sums.
            For i = nStartRec + nPeriods To nStartRec + nNumRec - 1
                fSum1 -= afData1(i - nPeriods)
                fSum1 += afData1(i)

                fSum2 -= afData2(i - nPeriods)
                fSum2 += afData2(i)

                fSumBoth -= (afData1(i - nPeriods) * afData2(i - nPeriods))
                fSumBoth += (afData1(i) * afData2(i))

                ' There is no clamp to zero here because covariance may be negative.
                afCoVariance(i) = (fSumBoth - ((fSum1 * fSum2) / nPeriods)) _
                  / nPeriods
            Next i

            Return True

        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), nativeExceptionInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                            "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeExceptionInfo, False)

        End Try
    End Function

    ''' <summary>
    ''' Sizes the output and delegates to the native volume accumulation routine, passing nType
    ''' through.
    ''' </summary>
    Public Overrides Function indVolAccumulation(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, _
                ByRef afVolume() As Single, ByVal nPeriods As Integer, ByVal nType As Integer, _
                ByRef afVolAccumulation() As Single) As Boolean

        Const METHOD_NAME As String = "indVolAccumulation"
        Dim succeeded As Boolean
        Dim nativeExceptionInfo As String = String.Empty

        Try
            If lNumRec <= 0 Then Exit Function
            ReDim Preserve afVolAccumulation(lStartRec + lNumRec - 1)

            ' The native argument order is open, close, high, low, volume, then periods, output,
            ' count and nType, which differs from this method's parameter order; keep that order
            ' when editing.
            succeeded = (modMain.indVolAccumulationCPP(afOpen(lStartRec), afClose(lStartRec), _
                                                      afHigh(lStartRec), afLow(lStartRec), _
                                                      afVolume(lStartRec), nPeriods, _
                                                      afVolAccumulation(lStartRec), lNumRec, nType) <> 0)
            Return succeeded

        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), nativeExceptionInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                            "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeExceptionInfo, False)

        End Try

    End Function

    ''' <summary>
    ''' Both period counts go to the native routine unchecked; only lNumRec is validated here.
    ''' </summary>
    Public Overrides Function indVolOsc(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                    ByRef afVolume() As Single, ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer, _
                    ByRef afVolOsc() As Single) As Boolean
        Const METHOD_NAME As String = "indVolOsc"
        Dim succeeded As Boolean
        Dim nativeExceptionInfo As String = String.Empty

        Try
            If lNumRec <= 0 Then Exit Function
            ReDim Preserve afVolOsc(lStartRec + lNumRec - 1)

            ' The native routine reads volume from lStartRec and writes afVolOsc from the same
            ' index for lNumRec records.
            succeeded = (modMain.indVolOscCPP(afVolume(lStartRec), nPeriods1, nPeriods2, _
                                                afVolOsc(lStartRec), lNumRec) <> 0)
            Return succeeded

        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), nativeExceptionInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                            "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeExceptionInfo, False)

        End Try
    End Function

    ''' <summary>
    ''' Sizes the output and passes the window to the native weighted moving average routine.
    ''' </summary>
    Public Overrides Function indWeightedMovAvg(ByVal lStartRec As Integer, _
            ByVal lNumRec As Integer, ByRef afData() As Single, _
            ByVal nPeriods As Integer, ByRef afWeightedMovAvg() As Single) As Boolean

        Const METHOD_NAME As String = "indWeightedMovAvg"
        Dim succeeded As Boolean
        Dim nativeExceptionInfo As String = String.Empty

        Try
            If lNumRec <= 0 Then Exit Function
            ReDim Preserve afWeightedMovAvg(lStartRec + lNumRec - 1)

            ' nPeriods is passed as given; a nonzero native result means success.
            succeeded = (modMain.indWeightedMovAvgCPP(afData(lStartRec), nPeriods, _
                            afWeightedMovAvg(lStartRec), lNumRec) <> 0)
            Return succeeded

        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), nativeExceptionInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                            "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeExceptionInfo, False)

        End Try
    End Function

    ''' <summary>
    ''' Computes Williams %R natively, then flips the sign of every value in the window.
    ''' </summary>
    Public Overrides Function indWillR(ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, _
                ByVal nPeriods As Integer, ByRef afWILLR() As Single) As Boolean

        Const METHOD_NAME As String = "indWill%"
        Dim succeeded As Boolean
        Dim i As Integer
        Dim nativeExceptionInfo As String = String.Empty

        Try
            If lNumRec <= 0 Then Exit Function

            ReDim Preserve afWILLR(lStartRec + lNumRec - 1)

            ' The native routine writes its results into afWILLR starting at lStartRec.
            succeeded = (modMain.indWILLRCPP(afHigh(lStartRec), afLow(lStartRec), afClose(lStartRec), _
                            nPeriods, afWILLR(lStartRec), lNumRec) <> 0)

            'Make it positive to match TASC definition
            If succeeded Then
                ' Only the window's records are negated, so a native value of -20 becomes 20;
                ' values below lStartRec are left unchanged.
                For i = lStartRec To lStartRec + lNumRec - 1
                    afWILLR(i) = -(afWILLR(i))
                Next i
            End If

            Return succeeded

        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), nativeExceptionInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                            "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeExceptionInfo, False)

        End Try
    End Function

    ''' <summary>
    ''' Linear scan for the smallest value in the window; returns 0 when nNumRec is zero or
    ''' negative.
    ''' </summary>
    Public Overrides Function indMin(ByVal nStartRec As Integer, ByVal nNumRec As Integer, _
                ByRef afValues() As Single) As Single
        Const METHOD_NAME As String = "indMin"
        Dim i As Integer
        Dim retValue As Single
        Dim nativeExceptionInfo As String = String.Empty

        Try
            If nNumRec <= 0 Then Exit Function

            ' Seeds the scan with the first record, so a one-record window returns that record.
            retValue = afValues(nStartRec)

            For i = nStartRec + 1 To nStartRec + nNumRec - 1
                ' Strict less-than keeps the earliest of equal minima.
                If afValues(i) < retValue Then retValue = afValues(i)
            Next i

            Return retValue

        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), nativeExceptionInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                            "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeExceptionInfo, False)

        End Try
    End Function

    ''' <summary>
    ''' Returns a new array whose element i is the smaller of afValues1(i) and afValues2(i) within
    ''' the window; empty windows give Nothing.
    ''' </summary>
    Public Overrides Function indMinArray(ByVal lStartRec As Integer, _
                ByVal lNumRec As Integer, ByRef afValues1() As Single, _
                ByRef afValues2() As Single) As Single()
        Const METHOD_NAME As String = "indMinArray"
        Dim i As Integer
        Dim afRetValue() As Single
        Dim nativeExceptionInfo As String = String.Empty

        Try
            If lNumRec <= 0 Then Return Nothing

            ' A fresh array rather than ReDim Preserve, so indices below lStartRec are 0 and the
            ' inputs are not modified.
            ReDim afRetValue(lStartRec + lNumRec - 1)
            For i = lStartRec To lStartRec + lNumRec - 1
                ' On a tie the else branch picks afValues2, which holds the same value.
                If afValues1(i) < afValues2(i) Then
                    afRetValue(i) = afValues1(i)
                Else
                    afRetValue(i) = afValues2(i)
                End If
            Next i

            Return afRetValue

        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), nativeExceptionInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                            "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeExceptionInfo, False)

        End Try
    End Function

    ''' <summary>
    ''' Mirror of indMin: linear scan for the largest value; returns 0 when nNumRec is zero or
    ''' negative.
    ''' </summary>
    Public Overrides Function indMax(ByVal nStartRec As Integer, ByVal nNumRec As Integer, _
                ByRef afValues() As Single) As Single
        Const METHOD_NAME As String = "indMax"
        Dim i As Integer
        Dim retValue As Single
        Dim nativeExceptionInfo As String = String.Empty

        Try
            If nNumRec <= 0 Then Exit Function

            retValue = afValues(nStartRec)

            For i = nStartRec + 1 To nStartRec + nNumRec - 1
                ' Strict greater-than keeps the earliest of equal maxima.
                If afValues(i) > retValue Then retValue = afValues(i)
            Next i

            Return retValue

        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), nativeExceptionInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                            "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeExceptionInfo, False)

        End Try
    End Function

    ''' <summary>
    ''' Element-wise maximum of two series within the window, in a new array whose indices below
    ''' lStartRec are 0; empty windows give Nothing.
    ''' </summary>
    Public Overrides Function indMaxArray(ByVal lStartRec As Integer, _
                ByVal lNumRec As Integer, ByRef afValues1() As Single, _
                ByRef afValues2() As Single) As Single()
        Const METHOD_NAME As String = "indMaxArray"
        Dim i As Integer
        Dim afRetValue() As Single
        Dim nativeExceptionInfo As String = String.Empty

        Try
            If lNumRec <= 0 Then Return Nothing

            ReDim afRetValue(lStartRec + lNumRec - 1)
            For i = lStartRec To lStartRec + lNumRec - 1
                ' On a tie afValues2 is taken; the value is the same either way.
                If afValues1(i) > afValues2(i) Then
                    afRetValue(i) = afValues1(i)
                Else
                    afRetValue(i) = afValues2(i)
                End If
            Next i

            Return afRetValue

        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), nativeExceptionInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                            "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeExceptionInfo, False)

        End Try
    End Function

    ''' <summary>
    ''' Returns the array that indHighestHigh leaves in afTemp when it reports True, and Nothing
    ''' otherwise.
    ''' </summary>
    Public Overrides Function indMovingMaximum(ByVal lStartRec As Integer, _
                ByVal lNumRec As Integer, ByVal nPeriods As Integer, _
                        ByRef afValues() As Single) As Single()
        Const METHOD_NAME As String = "indMovingMaximum"
        Dim afTemp() As Single
        Dim nativeExceptionInfo As String = String.Empty

        Try
            ' indHighestHigh takes the values before nPeriods, the reverse of this method's
            ' parameter order.
            If indHighestHigh(lStartRec, lNumRec, afValues, nPeriods, afTemp) = True Then
                Return afTemp
            Else
                Return Nothing
            End If

        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), nativeExceptionInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                            "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeExceptionInfo, False)

        End Try
    End Function

    ''' <summary>
    ''' Returns the array that indLowestLow leaves in afTemp when it reports True, and Nothing
    ''' otherwise.
    ''' </summary>
    Public Overrides Function indMovingMinimum(ByVal lStartRec As Integer, _
                ByVal lNumRec As Integer, ByVal nPeriods As Integer, _
                        ByRef afValues() As Single) As Single()
        Const METHOD_NAME As String = "indMovingMinimum"
        Dim afTemp() As Single
        Dim nativeExceptionInfo As String = String.Empty

        Try
            ' As in indMovingMaximum, the values array comes before nPeriods in this call.
            If indLowestLow(lStartRec, lNumRec, afValues, nPeriods, afTemp) = True Then
                Return afTemp
            Else
                Return Nothing
            End If

        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), nativeExceptionInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                            "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeExceptionInfo, False)

        End Try
    End Function
#End Region

#End Region

End Class
