' Computes technical-analysis indicator series over Single price and volume arrays, writing each
' result into an output array indexed by record number over the window lStartRec/nStartRec through
' start + count - 1. Many routines are built from other indicator routines of the class: Keltner
' channels use typical price and simple moving averages, the regression curve and line use the
' least squares fit, the regression moving average and slope histogram start from the regression
' curve, the MACD histogram smooths indMACD, the mass index ends in a moving sum, and the
' volatility index starts from a standard deviation. Each function returns True only after a full
' pass; invalid input, a failed inner call or a GoTo Error_Encountered leave or set False.
' Exceptions that modOTError.FilterNativeException accepts are logged through modOTError.LogError
' instead of being rethrown.
Imports EldeLin
Imports EldeLin.CIndicatorLibBase
Imports System.Runtime.InteropServices

Partial Public Class CIndicatorLib
    Inherits CIndicatorLibBase


    ''' <summary>
    ''' Builds an upper and a lower band as the simple moving average of typical price plus or minus
    ''' the simple moving average of the high-low range. Both averages use lPeriods. Invalid counts,
    ''' too-short input arrays or lPeriods &gt; index make it return False without logging.
    ''' </summary>
    Public Overrides Function indKeltnerChannel _
        (ByVal lStartRec As Integer, _
         ByVal lNumRec As Integer, _
         ByRef afHigh() As Single, _
         ByRef afLow() As Single, _
         ByRef afClose() As Single, _
         ByVal lPeriods As Integer, _
         ByRef afKeltnerChUp() As Single, _
         ByRef afKeltnerChDown() As Single) _
         As Boolean
        Dim iFile As Integer
        Dim szPosition As String = String.Empty
        Dim bSuccess As Boolean

        Try
            'If array bounds are valid
            If lNumRec > 0 Then
                If lPeriods > 0 Then
                    'If the Array's not big enough to hold the data
                    Dim index As Integer = (lStartRec + lNumRec - 1)
                    If index < 0 Then Exit Function 'Invalid array size

                    ' Both outputs are reallocated before the bounds checks, so any later early
                    ' exit hands the caller zero-filled arrays of length index + 1.
                    ReDim afKeltnerChUp(index)
                    ReDim afKeltnerChDown(index)

                    'If array bounds are valid
                    If index <= UBound(afClose) And _
                        index <= UBound(afHigh) And _
                        index <= UBound(afLow) Then
                        'If any periods are too long to process the array
                        If lPeriods <= index Then
                            ' Every work array is sized to the full last index rather than to
                            ' lNumRec, so record numbers index the inputs and work arrays alike.
                            Dim afRange() As Single
                            Dim afTypicalPrice() As Single
                            Dim afKeltnerMA() As Single
                            Dim afRangeMA() As Single

                            ReDim afRange(index)
                            ReDim afTypicalPrice(index)
                            ReDim afKeltnerMA(index)
                            ReDim afRangeMA(index)

                            ' Only records from lStartRec onward get a range, and earlier slots
                            ' stay 0. For example, a high of 12 and a low of 10 give a range of 2.
                            For iFile = lStartRec To index
                                afRange(iFile) = afHigh(iFile) - afLow(iFile)
                            Next

                            ' The typical-price series must exist before it can be averaged, so
                            ' this call comes first.
                            bSuccess = indTypicalPrice _
                                (lStartRec, _
                                 lNumRec, _
                                 afHigh, _
                                 afLow, _
                                 afClose, _
                                 afTypicalPrice)
                            ' Error_Encountered is inside the Try, so a failed inner call sets
                            ' False and falls through to End Try without logging.
                            If bSuccess = False Then
                                GoTo Error_Encountered
                            End If

                            bSuccess = indSimpleMovAvg _
                                (lStartRec, _
                                 lNumRec, _
                                 afTypicalPrice, _
                                 lPeriods, _
                                 afKeltnerMA)
                            If bSuccess = False Then
                                GoTo Error_Encountered
                            End If

                            ' The averaged range is the band half-width. For example, a price
                            ' average of 100 and a range average of 4 give an upper band of 104
                            ' and a lower band of 96.
                            bSuccess = indSimpleMovAvg _
                                (lStartRec, _
                                 lNumRec, _
                                 afRange, _
                                 lPeriods, _
                                 afRangeMA)
                            If bSuccess = False Then
                                GoTo Error_Encountered
                            End If

                            For iFile = lStartRec To index
                                ' Compares the absolute record number with lPeriods, not the
                                ' offset from lStartRec. With lStartRec 0 and lPeriods 10, records
                                ' 0 through 10 (eleven records) get FLT_FLOOR. With lStartRec 50,
                                ' no record is floored by this test.
                                If iFile <= lPeriods Then
                                    afKeltnerChUp(iFile) = FLT_FLOOR
                                    afKeltnerChDown(iFile) = FLT_FLOOR
                                Else
                                    ' A band that is zero or negative is replaced by FLT_FLOOR, so
                                    ' a charted channel never shows a non-positive price.
                                    If (afKeltnerMA(iFile) + afRangeMA(iFile)) > 0 Then
                                        afKeltnerChUp(iFile) = afKeltnerMA(iFile) + afRangeMA(iFile)
                                    Else
                                        afKeltnerChUp(iFile) = FLT_FLOOR
                                    End If

                                    ' For example, an average of 3 and a range average of 5 give
                                    ' -2, so the lower band becomes FLT_FLOOR while the upper band
                                    ' is 8.
                                    If (afKeltnerMA(iFile) - afRangeMA(iFile)) > 0 Then
                                        afKeltnerChDown(iFile) = afKeltnerMA(iFile) - afRangeMA(iFile)
                                    Else
                                        afKeltnerChDown(iFile) = FLT_FLOOR
                                    End If
                                End If
                            Next

                            ' This is the only place that sets True; Exit Function just below
                            ' keeps it from reaching the Error_Encountered label.
                            indKeltnerChannel = True
                        End If ' If any periods are too long to process the array
                    End If  ' If array bounds are valid
                End If  ' lPeriods > 0
            End If  ' lNumRec > 0

            Exit Function

Error_Encountered:
            indKeltnerChannel = False

        Catch exc As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, szPosition)
            modOTError.LogError _
                (exc, Err.Number, Err.Description, _
                      exc.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + szPosition, False)
        End Try

    End Function

    ''' <summary>
    ''' Evaluates, at every record, the least-squares line fitted up to that record, using the
    ''' record number itself as x. nPeriods is passed through to indLeastSquaresFit unchanged.
    ''' </summary>
    Public Overrides Function indLinearRegressionCurve _
         (ByVal nStartRec As Integer, _
          ByVal nNumRec As Integer, _
          ByRef afData() As Single, _
          ByVal nPeriods As Integer, _
          ByRef afIndicator() As Single) _
          As Boolean
        Dim nFile As Integer
        Dim szPosition As String = String.Empty
        Dim bSuccess As Boolean

        Try
            Dim slope As Single()
            Dim intercept As Single()

            'This regression is done over time, so the first array can be ignored
            ReDim slope(nStartRec + nNumRec - 1)
            ReDim intercept(nStartRec + nNumRec - 1)
            ' The output is reallocated before the fit runs, so a failed fit still returns a
            ' zero-filled array of the window's length.
            ReDim afIndicator(nStartRec + nNumRec - 1)

            bSuccess = indLeastSquaresFit _
                (nStartRec, _
                 nNumRec, _
                 Nothing, _
                 afData, _
                 nPeriods, _
                 slope, _
                 intercept)
            If bSuccess = False Then
                GoTo Error_Encountered
            End If

            'Get the least squares fit of the data
            For nFile = nStartRec To (nStartRec + nNumRec - 1)
                ' The x value is the absolute record number. For example, slope 0.5 and intercept
                ' 10 at record 20 give 0.5 * 20 + 10 = 20.
                afIndicator(nFile) = slope(nFile) * nFile + intercept(nFile)
            Next

            indLinearRegressionCurve = True
            Exit Function

Error_Encountered:
            indLinearRegressionCurve = False

        Catch exc As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, szPosition)
            modOTError.LogError _
                (exc, Err.Number, Err.Description, _
                      exc.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + szPosition, False)
        End Try

    End Function

    ''' <summary>
    ''' Uses the same fit as indLinearRegressionCurve but keeps only the slope and intercept of the
    ''' last record. It draws that one straight line back across the whole window, so earlier points
    ''' lie on today's fit rather than on their own.
    ''' </summary>
    Public Overrides Function indLinearRegressionLine _
         (ByVal nStartRec As Integer, _
          ByVal nNumRec As Integer, _
          ByRef afData() As Single, _
          ByVal nPeriods As Integer, _
          ByRef afIndicator() As Single) _
          As Boolean
        Dim nFile As Integer
        Dim szPosition As String = String.Empty
        Dim bSuccess As Boolean

        Try
            Dim slope As Single()
            Dim intercept As Single()

            'This regression is done over time, so the first array can be ignored
            ReDim slope(nStartRec + nNumRec - 1)
            ReDim intercept(nStartRec + nNumRec - 1)
            ReDim afIndicator(nStartRec + nNumRec - 1)

            bSuccess = indLeastSquaresFit _
                (nStartRec, _
                 nNumRec, _
                 Nothing, _
                 afData, _
                 nPeriods, _
                 slope, _
                 intercept)
            If bSuccess = False Then
                GoTo Error_Encountered
            End If

            ' The last index of the window holds the fit that ends at the newest record.
            Dim msngSlope As Single = slope(nStartRec + nNumRec - 1)
            Dim msngIntercept As Single = intercept(nStartRec + nNumRec - 1)

            For nFile = nStartRec To (nStartRec + nNumRec - 1)
                ' For example, slope 0.2 and intercept 5 give 7 at record 10 and 7.2 at record 11,
                ' a straight line with constant step.
                afIndicator(nFile) = msngSlope * nFile + msngIntercept
            Next

            indLinearRegressionLine = True
            Exit Function

Error_Encountered:
            indLinearRegressionLine = False

        Catch exc As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, szPosition)
            modOTError.LogError _
                (exc, Err.Number, Err.Description, _
                      exc.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + szPosition, False)
        End Try

    End Function

    ''' <summary>
    ''' Runs a simple moving average with nMAPeriods over the regression curve computed with
    ''' nPeriods. If the curve fails, the function returns its default False and afLinRegMA is not
    ''' touched.
    ''' </summary>
    Public Overrides Function indLinearRegressionMovingAverage _
            (ByVal nStartRec As Integer, _
             ByVal nNumRec As Integer, _
             ByRef afData() As Single, _
             ByVal nPeriods As Integer, _
             ByVal nMAPeriods As Integer, _
             ByRef afLinRegMA() As Single) _
             As Boolean
        Dim szPosition As String = String.Empty

        Try
            ' This array starts as Nothing; it is filled by indLinearRegressionCurve, which
            ' reallocates its ByRef output to the window's length.
            Dim afLinRegCurve As Single()
            Dim bSuccess As Boolean = indLinearRegressionCurve _
                                      (nStartRec, _
                                       nNumRec, _
                                       afData, _
                                       nPeriods, _
                                       afLinRegCurve)

            'If the linear regression was computed successfully
            If bSuccess Then
                'Compute the linear regression moving average from the curve
                bSuccess = indSimpleMovAvg _
                           (nStartRec, _
                            nNumRec, _
                            afLinRegCurve, _
                            nMAPeriods, _
                            afLinRegMA)
                ' The result mirrors the moving average's success, because the curve has already
                ' succeeded on this path.
                indLinearRegressionMovingAverage = bSuccess
            End If

            Exit Function

Error_Encountered:
            indLinearRegressionMovingAverage = False

        Catch exc As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, szPosition)
            modOTError.LogError _
                (exc, Err.Number, Err.Description, _
                      exc.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + szPosition, False)
        End Try

    End Function

    ''' <summary>
    ''' Smooths the regression curve twice with exponential moving averages (first nMAPeriods1 over
    ''' the curve, then nMAPeriods2 over that result) and outputs their difference. Bad input
    ''' returns False and leaves afLinRegSlopeHist unchanged.
    ''' </summary>
    Public Overrides Function indLinearRegressionSlopeHistogram _
        (ByVal nStartRec As Integer, _
         ByVal nNumRec As Integer, _
         ByRef afData() As Single, _
         ByVal nPeriods As Integer, _
         ByVal nMAPeriods1 As Integer, _
         ByVal nMAPeriods2 As Integer, _
         ByRef afLinRegSlopeHist() As Single) As Boolean
        Dim nFile As Integer
        Dim szPosition As String = String.Empty
        Dim bSuccess As Boolean

        Try
            'If starting record > number of records
            If (nStartRec > nNumRec) Then
                indLinearRegressionSlopeHistogram = False
                Exit Function
            End If

            ' The window must be at least as long as the longest of the three periods. For
            ' example, periods 14, 9 and 5 need nNumRec of at least 14.
            If nNumRec < Math.Max(Math.Max(nPeriods, nMAPeriods1), nMAPeriods2) Then
                indLinearRegressionSlopeHistogram = False
                Exit Function
            End If

            ' afAccelerator receives the regression curve from the next call; afMA1 and afMA2 are
            ' filled by the ByRef EMA calls below.
            Dim afAccelerator() As Single
            Dim afMA1() As Single
            Dim afMA2() As Single

            bSuccess = indLinearRegressionCurve _
                (nStartRec, _
                 nNumRec, _
                 afData, _
                 nPeriods, _
                 afAccelerator)
            If bSuccess = False Then
                GoTo Error_Encountered
            End If

            ' The first EMA covers records nStartRec + nMAPeriods1 to nStartRec + nNumRec - 1. For
            ' example, nStartRec 0, nNumRec 100 and nMAPeriods1 10 give start 10 and count 90.
            bSuccess = indExpMovAvg(nStartRec + nMAPeriods1, _
                                    nNumRec - nMAPeriods1, _
                                    afAccelerator, _
                                    nMAPeriods1, _
                                    afMA1)

            If bSuccess = False Then
                GoTo Error_Encountered
            End If

            ' The second average smooths afMA1, not the curve. With nStartRec 0, nNumRec 100 and
            ' nMAPeriods2 5, it starts at record 5 with count 95, so it ends on record 99, the
            ' same last record as the first average.
            bSuccess = indExpMovAvg(nStartRec + nMAPeriods2, _
                                    nNumRec - nMAPeriods2, _
                                    afMA1, _
                                    nMAPeriods2, _
                                    afMA2)

            If bSuccess = False Then
                GoTo Error_Encountered
            End If

            'Compute output array
            ReDim afLinRegSlopeHist(nStartRec + nNumRec - 1)
            For nFile = nStartRec To (nStartRec + nNumRec - 1)
                ' For example, afMA1 of 1.5 and afMA2 of 1.2 give 0.3; a positive bar means the
                ' less-smoothed series is above the double-smoothed one.
                afLinRegSlopeHist(nFile) = afMA1(nFile) - afMA2(nFile)
            Next

            ' Every failure path has already jumped to Error_Encountered, so bSuccess is True
            ' here.
            indLinearRegressionSlopeHistogram = bSuccess
            Exit Function

Error_Encountered:
            indLinearRegressionSlopeHistogram = False

        Catch exc As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, szPosition)
            modOTError.LogError _
                (exc, Err.Number, Err.Description, _
                      exc.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + szPosition, False)
        End Try

    End Function

    ''' <summary>
    ''' Computes the MACD line with indMACD (lPeriod1, lPeriod2), takes a signal line as the
    ''' lPeriod3 exponential moving average of it, and outputs MACD minus signal. Any failed
    ''' precondition exits with the default False and no logging.
    ''' </summary>
    Public Overrides Function indMACDHistogram _
        (ByVal lStartRec As Integer, _
         ByVal lNumRec As Integer, _
         ByRef afClose() As Single, _
         ByVal lPeriod1 As Integer, _
         ByVal lPeriod2 As Integer, _
         ByVal lPeriod3 As Integer, _
         ByRef afMACDValues() As Single) As Boolean
        Dim iFile As Integer
        Dim bSuccess As Boolean
        Dim szPosition As String = String.Empty

        Try
            'If array bounds are valid
            If lNumRec > 0 Then
                If (lPeriod1 > 0) And (lPeriod2 > 0) And _
                    (lPeriod3 > 0) Then
                    Dim index As Integer = (lStartRec + lNumRec - 1)
                    'If the Array's not big enough to hold the data
                    If index < 0 Then Exit Function 'Invalid array size
                    ' The output is reallocated before the bounds and period checks, so later
                    ' rejections still return a zero-filled array.
                    ReDim afMACDValues(index)

                    'If array bounds are valid
                    If index <= UBound(afClose) Then
                        'If any periods are too long to process the array
                        If (lPeriod1 <= index) And (lPeriod2 <= index) And _
                            (lPeriod3 <= index) Then
                            Dim afMACD() As Single
                            Dim afSignal() As Single

                            'Redim the array that will hold the macd values
                            If index >= 0 Then
                                ReDim afMACD(index)

                                'Redim the array that will hold the moving average values
                                ReDim afSignal(index)

                                ' afMACD must be filled first because the signal line below is an
                                ' average of it.
                                indMACD _
                                    (lStartRec, _
                                     lNumRec, _
                                     afClose, _
                                     lPeriod1, _
                                     lPeriod2, _
                                     afMACD)
                                'If the indicator data were retrieved
                                bSuccess = indExpMovAvg _
                                    (lStartRec, _
                                     lNumRec, _
                                     afMACD, _
                                     lPeriod3, _
                                     afSignal)
                                ' Only the signal call's result is tested before the histogram is
                                ' built.
                                If bSuccess Then
                                    'calculate the macd histogram from the values
                                    For iFile = lStartRec To _
                                        (lStartRec + lNumRec - 1)
                                        ' For example, a MACD of 1.2 and a signal of 0.8 give a
                                        ' histogram value of 0.4.
                                        afMACDValues(iFile) = _
                                            afMACD(iFile) - _
                                            afSignal(iFile)
                                    Next

                                    indMACDHistogram = True
                                End If
                            End If
                        End If 'If any periods are too long to process the array
                    End If  'If array bounds are valid
                End If  'If the periods are > 0
            End If  'if lNumRec > 0
Error_Encountered:
            Exit Function
        Catch exc As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, szPosition)
            modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + szPosition, False)
        End Try
    End Function

    ''' <summary>
    ''' Counts how often the close crossed its nPeriod exponential moving average within the last
    ''' nLookBack records. The count is scaled by 50 * nPeriod / nLookBack. Crossings that fall
    ''' before the loop's start record are not counted.
    ''' </summary>
    Public Overrides Function indMACrossOverCount _
        (ByVal nStartRec As Integer, _
         ByVal nNumRec As Integer, _
         ByRef afClose() As Single, _
         ByVal nPeriod As Integer, _
         ByVal nLookBack As Integer, _
         ByRef afMAXOverCountValues() As Single) As Boolean
        Dim bSuccess As Boolean
        Dim nRec As Integer
        Dim afMovAvg() As Single
        Dim szPosition As String = String.Empty

        ' The average is taken from record 0 over nStartRec + nNumRec records, so values exist for
        ' the record before nStartRec that each crossing test reads. This call runs before the
        ' period checks below.
        Try
            'Get moving average array
            bSuccess = indExpMovAvg _
                    (0, _
                     nStartRec + nNumRec, _
                     afClose, _
                     nPeriod, _
                     afMovAvg)

            'If Error or invalid inputs
            If (afMovAvg Is Nothing) Or _
               (nPeriod < 2) Or _
                (nLookBack < 2) Then
                ' nPeriod and nLookBack below 2 are rejected, as is a moving average that was
                ' never produced; afMAXOverCountValues is then left unchanged.
                indMACrossOverCount = False
                Exit Function
            End If

            ' Output slots before nStartRec, and any record not above nLookBack, stay 0.
            ReDim afMAXOverCountValues(nStartRec + nNumRec - 1)
            Dim nCount() As Integer
            ' nCount is a running count carried from record to record. abCrossOver marks the
            ' records where a crossing occurred, so that crossing can be subtracted once it leaves
            ' the window.
            ReDim nCount(nStartRec + nNumRec - 1)
            Dim abCrossOver() As Boolean
            ReDim abCrossOver(nStartRec + nNumRec - 1)

            'Calculate overCount index
            For nRec = Math.Max(nStartRec, 1) To _
                       (nStartRec + nNumRec - 1)
                If nRec < nPeriod Then
                    nCount(nRec) = 0
                End If
                ' Both comparisons are strict: a close exactly equal to the average on either
                ' record counts as no crossing.
                If (afClose(nRec) > afMovAvg(nRec)) And _
                   (afClose(nRec - 1) < afMovAvg(nRec - 1)) Then
                    'This is a bullish or "upward" cross-over
                    nCount(nRec) = nCount(nRec - 1) + 1
                    abCrossOver(nRec) = True
                ElseIf (afClose(nRec) < afMovAvg(nRec)) And _
                   (afClose(nRec - 1) > afMovAvg(nRec - 1)) Then
                    'This is a bearish or "downward" cross-over
                    nCount(nRec) = nCount(nRec - 1) + 1
                    abCrossOver(nRec) = True
                Else
                    ' With no crossing, the previous record's count carries forward unchanged.
                    nCount(nRec) = nCount(nRec - 1)
                    abCrossOver(nRec) = False
                End If
                If nRec > nLookBack Then
                    ' Removes the crossing that has just left the window. With nLookBack 5, the
                    ' count at record 12 adds record 12 and drops record 7, so it covers records 8
                    ' through 12.
                    If abCrossOver(nRec - nLookBack) = True Then
                        nCount(nRec) -= 1
                    End If
                End If
                ' 50 * nPeriod * nCount is integer, but / is floating division, so fractions
                ' survive. For example, nPeriod 3, a count of 1 and nLookBack 20 give 150 / 20 =
                ' 7.5.
                If nRec > nLookBack Then afMAXOverCountValues(nRec) = (50 * nPeriod * nCount(nRec)) / nLookBack
            Next

            ' The result is the moving-average call's success, since its array was already checked
            ' for Nothing above.
            indMACrossOverCount = bSuccess
            Exit Function

Error_Encountered:
            indMACrossOverCount = False

        Catch exc As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, szPosition)
            modOTError.LogError _
                (exc, Err.Number, Err.Description, _
                      exc.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + szPosition, False)
        End Try

    End Function

    ''' <summary>
    ''' Computes the bar range divided by volume for each record. A zero-volume record repeats the
    ''' previous record's value, or 0 when it is the first record of the window. nNumRec of zero or
    ''' less returns False.
    ''' </summary>
    Public Overrides Function indMarketFacilitationIndex(ByVal nStartRec As Integer, _
                                                         ByVal nNumRec As Integer, _
                                                         ByRef afHigh() As Single, _
                                                         ByRef afLow() As Single, _
                                                         ByRef afVolume() As Single, _
                                                         ByRef afMarketFacIndex() As Single) As Boolean
        Dim nRec As Integer
        Dim szPosition As String = String.Empty

        Try
            If nNumRec <= 0 Then
                indMarketFacilitationIndex = False
                Exit Function
            End If

            ' Preserve keeps the caller's values before nStartRec; a Nothing array is simply
            ' created at the needed length.
            ReDim Preserve afMarketFacIndex(nStartRec + nNumRec - 1)

            For nRec = nStartRec To (nStartRec + nNumRec - 1)
                ' For example, a high of 12, a low of 10 and a volume of 400 give 2 / 400 = 0.005.
                If afVolume(nRec) <> 0 Then
                    afMarketFacIndex(nRec) = (afHigh(nRec) - afLow(nRec)) / afVolume(nRec)
                ElseIf nRec > nStartRec Then
                    afMarketFacIndex(nRec) = afMarketFacIndex(nRec - 1)
                Else
                    afMarketFacIndex(nRec) = 0
                End If
            Next

            indMarketFacilitationIndex = True
            Exit Function

Error_Encountered:
            indMarketFacilitationIndex = False

        Catch exc As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, szPosition)
            modOTError.LogError _
                (exc, Err.Number, Err.Description, _
                 exc.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + szPosition, False)
        End Try

    End Function

    ''' <summary>
    ''' Takes the high-low range, smooths it with an exponential moving average, smooths that again
    ''' with the same nMAPeriods, and forms the single-to-double ratio. The result and afMassIndex
    ''' come from indMovingSum over the ratio with nMIPeriods.
    ''' </summary>
    Public Overrides Function indMassIndex _
        (ByVal nStartRec As Integer, _
         ByVal nNumRec As Integer, _
         ByRef afHigh() As Single, _
         ByRef afLow() As Single, _
         ByVal nMAPeriods As Integer, _
         ByVal nMIPeriods As Integer, _
         ByRef afMassIndex() As Single) As Boolean
        Dim nRec As Integer
        Dim bSuccess As Boolean
        Dim afRange() As Single
        Dim szPosition As String = String.Empty

        Try
            'If array bounds are valid
            If nNumRec <= 0 Then GoTo Error_Encountered
            If nMAPeriods < 1 Then GoTo Error_Encountered
            If nMIPeriods < 1 Then GoTo Error_Encountered

            ' Range slots before nStartRec stay 0.
            ReDim afRange(nStartRec + nNumRec - 1)

            'First calculate range
            For nRec = nStartRec To (nStartRec + nNumRec - 1)
                afRange(nRec) = afHigh(nRec) - afLow(nRec)
            Next

            'Calculate single MA of range
            Dim afMA() As Single
            ' afMA is filled by this ByRef call and then becomes the input of the second
            ' smoothing.
            bSuccess = indExpMovAvg(nStartRec, nNumRec, afRange, nMAPeriods, afMA)

            If bSuccess = False Then GoTo Error_Encountered

            'Calculate second MA of range
            Dim afDoubleMA() As Single
            ' Smoothing the already-smoothed range with the same period makes the denominator of
            ' the ratio lag the numerator.
            bSuccess = indExpMovAvg(nStartRec, nNumRec, afMA, nMAPeriods, afDoubleMA)

            If bSuccess = False Then GoTo Error_Encountered

            'Calculate 1st/2nd MA ratio: here is where we have to check for
            'Div/0, which we (naturally) can't do until we're done with the
            'double MA...
            Dim afMARatio() As Single
            ReDim afMARatio(nStartRec + nNumRec - 1)

            For nRec = nStartRec To (nStartRec + nNumRec - 1)
                ' For example, afMA of 2.2 and afDoubleMA of 2.0 give 1.1. If the next record's
                ' double average is 0, that record repeats 1.1. At record 0, and at nStartRec when
                ' the previous slot was never written, the value stays at the ReDim default of 0.
                If afDoubleMA(nRec) <> 0 Then
                    afMARatio(nRec) = afMA(nRec) / afDoubleMA(nRec)
                Else
                    If nRec > 0 Then
                        'If Double MA = 0, just repeat previous day's index value:
                        afMARatio(nRec) = afMARatio(nRec - 1)
                    End If
                End If
            Next

            ' The moving sum's success becomes the function result directly.
            indMassIndex = indMovingSum _
                    (nStartRec, nNumRec, afMARatio, nMIPeriods, afMassIndex)
            Exit Function

Error_Encountered:
            indMassIndex = False

        Catch exc As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, szPosition)
            modOTError.LogError _
                (exc, Err.Number, Err.Description, _
                 exc.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + szPosition, False)
        End Try
    End Function

    ''' <summary>
    ''' Computes the midpoint of high and low per record. For example, 12 and 10 give 11. It returns
    ''' True only when both input arrays reach the last index.
    ''' </summary>
    Public Overrides Function indMedianPrice _
        (ByVal lStartRec As Integer, _
         ByVal lNumRec As Integer, _
         ByRef afHigh() As Single, _
         ByRef afLow() As Single, _
         ByRef afMedianPrice() As Single) As Boolean
        Dim iFile As Integer
        Dim szPosition As String = String.Empty

        Try
            Dim index As Integer = (lStartRec + lNumRec - 1)

            If lNumRec > 0 And index >= 0 Then
                ' The output is resized with Preserve before the bounds check, so on failure the
                ' caller's earlier values survive but the array length changes.
                ReDim Preserve afMedianPrice(lStartRec + lNumRec - 1)

                'If array bounds are valid
                If index <= UBound(afHigh) And index <= UBound(afLow) Then
                    For iFile = lStartRec To index
                        ' Records before lStartRec are not written.
                        afMedianPrice(iFile) = (afHigh(iFile) + _
                                                afLow(iFile)) / 2
                    Next
                    indMedianPrice = True
                End If
            End If  'If lNumRec > 0
            Exit Function
        Catch exc As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, szPosition)
            modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + szPosition, False)
        End Try
    End Function

    ''' <summary>
    ''' Compares a short and a long exponential moving average of volume as a percentage of the
    ''' short one. Any failed check exits with the default False and no logging.
    ''' </summary>
    Public Overrides Function indPercentageVolumeOscillator _
        (ByVal lStartRec As Integer, _
         ByVal lNumRec As Integer, _
         ByRef afVolume() As Single, _
         ByVal lPeriod1 As Integer, _
         ByVal lPeriod2 As Integer, _
         ByRef afPercentageVolOsc() As Single) As Boolean
        Dim iFile As Integer
        Dim bSuccess As Boolean
        Dim bSuccess2 As Boolean
        Dim szPosition As String = String.Empty

        Try
            'If array bounds are valid
            If lNumRec > 0 Then
                If lPeriod1 > 0 And lPeriod2 > 0 Then
                    ' The window must hold at least as many records as each period, and each
                    ' period must also not exceed the last index.
                    If lNumRec >= lPeriod1 And _
                        lNumRec >= lPeriod2 Then

                        'If the Array's not big enough to hold the data
                        If (lStartRec + lNumRec - 1) >= 0 Then
                            'If array bounds are valid
                            If (lStartRec + lNumRec - 1) <= UBound(afVolume) Then
                                If (lPeriod1 <= (lStartRec + _
                                    lNumRec - 1)) And (lPeriod2 <= _
                                    (lStartRec + lNumRec - 1)) Then

                                    Dim afShortMA() As Single

                                    'Redim the array that will hold
                                    'the moving average values
                                    ReDim afShortMA(lStartRec + _
                                        lNumRec - 1)

                                    Dim afLongMA() As Single

                                    'Redim the array that will hold
                                    'the moving average values
                                    ReDim afLongMA(lStartRec + _
                                        lNumRec - 1)

                                    ReDim afPercentageVolOsc(lStartRec + _
                                        lNumRec - 1)


                                    ' Both averages are computed before either result is checked.
                                    bSuccess = indExpMovAvg _
                                        (lStartRec, _
                                         lNumRec, _
                                         afVolume, _
                                         lPeriod1, _
                                         afShortMA)

                                    bSuccess2 = indExpMovAvg _
                                        (lStartRec, _
                                         lNumRec, _
                                         afVolume, _
                                         lPeriod2, _
                                         afLongMA)

                                    ' Output slots are filled only when both averages succeeded;
                                    ' otherwise the reallocated output stays zero-filled.
                                    If bSuccess And bSuccess2 Then
                                        For iFile = lStartRec To _
                                            (lStartRec + lNumRec - 1)
                                            ' A zero short average would divide by zero, so that
                                            ' record is set to 0.
                                            If afShortMA(iFile) = 0 Then
                                                afPercentageVolOsc(iFile) = 0
                                            Else
                                                ' For example, a short average of 1200 and a long
                                                ' one of 1000 give (200 / 1200) * 100 ≈ 16.67.
                                                afPercentageVolOsc(iFile) = _
                                                    ((afShortMA(iFile) - _
                                                      afLongMA(iFile)) / _
                                                      afShortMA(iFile)) * 100
                                            End If
                                        Next

                                        indPercentageVolumeOscillator = True
                                    End If
                                End If ' (lPeriod1 <= (lStartRec + lNumRec - 1)) And (lPeriod2 <= (lStartRec + lNumRec - 1))
                            End If  'If array bounds are valid
                        End If  'If the Array's not big enough to hold the data
                    End If  'lNumRec >= lPeriod1 or lNumRec >= lPeriod2
                End If 'If lPeriod1 > 0 And lPeriod2 > 0
            End If  'If lNumRec > 0
            Exit Function
        Catch exc As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, szPosition)
            modOTError.LogError _
                (exc, Err.Number, Err.Description, _
                 exc.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + szPosition, False)
        End Try
    End Function

    ''' <summary>
    ''' Compares short and long simple moving averages of the close as a percentage of the short
    ''' one. Equal periods are accepted, and every record before the longer period has filled is
    ''' written as 0.
    ''' </summary>
    Public Overrides Function indPriceOscillator _
        (ByVal lStartRec As Integer, _
         ByVal lNumRec As Integer, _
         ByRef afClose() As Single, _
         ByVal lPeriodsShort As Integer, _
         ByVal lPeriodsLong As Integer, _
         ByRef afPriceOscillator() As Single) As Boolean
        Dim iFile As Integer
        Dim bSuccess As Boolean
        Dim szPosition As String = String.Empty
        Dim lLookBackPeriod As Integer

        Try
            'If array bounds are valid
            If lNumRec > 0 Then

                'If array bounds are valid
                If (lStartRec + lNumRec - 1) >= 0 Then
                    If ((lStartRec + lNumRec - 1) <= UBound(afClose)) Then
                        'If the period is given
                        If (lPeriodsShort > 0) And (lPeriodsLong > 0) Then
                            'short period must be shorter than
                            'long period, cannot be equal to zero
                            If lPeriodsShort <= lPeriodsLong Then
                                'If any periods are too long
                                'to process the array
                                If lPeriodsShort <= (lStartRec + _
                                    lNumRec - 1) And lPeriodsLong <= _
                                    (lStartRec + lNumRec - 1) Then
                                    Dim afShortMA() As Single

                                    'Redim the array that will hold
                                    'the moving average values
                                    ReDim afPriceOscillator(lStartRec + _
                                        lNumRec - 1)

                                    Dim afLongMA() As Single
                                    'Redim the array that will hold
                                    'the moving average values
                                    ReDim afShortMA(lStartRec + _
                                        lNumRec - 1)
                                    ReDim afLongMA(lStartRec + _
                                        lNumRec - 1)

                                    ' The output array is already reallocated here, so a failure
                                    ' below returns False with a zero-filled output.
                                    bSuccess = indSimpleMovAvg _
                                        (lStartRec, _
                                         lNumRec, _
                                         afClose, _
                                         lPeriodsShort, _
                                         afShortMA)
                                    ' Exit Function returns the default False without logging.
                                    If Not bSuccess Then Exit Function

                                    bSuccess = indSimpleMovAvg _
                                      (lStartRec, _
                                       lNumRec, _
                                       afClose, _
                                       lPeriodsLong, _
                                       afLongMA)
                                    If Not bSuccess Then Exit Function

                                    'Calculate lookback period so the indicator
                                    'does not draw values before the longer
                                    'moving average starts being meaningful.
                                    If lPeriodsLong > lPeriodsShort Then
                                        ' Since lPeriodsShort <= lPeriodsLong is already required
                                        ' above, the look-back always ends up equal to
                                        ' lPeriodsLong.
                                        lLookBackPeriod = lPeriodsLong
                                    Else
                                        lLookBackPeriod = lPeriodsShort
                                    End If

                                    For iFile = lStartRec To _
                                        (lStartRec + lNumRec - 1)
                                        afPriceOscillator(iFile) = 0
                                        ' For example, lStartRec 0 and a long period of 26 make
                                        ' record 25 the first that can be non-zero.
                                        If iFile >= (lStartRec + _
                                           lLookBackPeriod - 1) Then
                                            If afShortMA(iFile) <> 0 Then
                                                ' For example, a short average of 105 and a long one
                                                ' of 100 give 5 * 100 / 105 ≈ 4.76. A zero short
                                                ' average leaves the 0 written above.
                                                afPriceOscillator(iFile) = _
                                                ((afShortMA(iFile) - afLongMA(iFile)) * _
                                                 100 / afShortMA(iFile))
                                            End If
                                        End If
                                    Next
                                    indPriceOscillator = True
                                End If ' If any periods are too long to process the array
                            End If 'If lPeriodsShort is < lPeriodsLong
                        End If 'If the period is given
                    End If  'If array bounds are valid
                End If  'If array bounds are valid
            End If  'If lNumRec > 0
            Exit Function
        Catch exc As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, szPosition)
            modOTError.LogError _
                (exc, Err.Number, Err.Description, _
                 exc.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + szPosition, False)
        End Try
    End Function

    ''' <summary>
    ''' Feeds the standard deviation of the close into two decaying accumulators chosen by the
    ''' close's direction, and outputs 100 * dblLoss / (dblLoss + dblGains). The first
    ''' nStdDevPeriods records of the window are FLT_FLOOR. Non-positive counts or periods return
    ''' False.
    ''' </summary>
    Public Overrides Function indRelativeVolatilityIndex(ByVal nStartRec As Integer, _
                                                         ByVal nNumRec As Integer, _
                                                         ByRef afClose() As Single, _
                                                         ByVal nPeriods As Integer, _
                                                         ByVal nStdDevPeriods As Integer, _
                                                         ByRef afRVI() As Single) As Boolean

        Dim bSuccess As Boolean
        Dim nRec As Integer
        Dim afStdDev() As Single
        Dim dblMultiplier As Single
        Dim dblGains As Single
        Dim dblLoss As Single
        Dim szPosition As String = String.Empty

        Try
            If nNumRec <= 0 Then GoTo Error_Encountered
            If nPeriods <= 0 Then GoTo Error_Encountered
            If nStdDevPeriods <= 0 Then GoTo Error_Encountered

            ' Preserve keeps the caller's values before nStartRec; the window itself is fully
            ' written below.
            ReDim Preserve afRVI(nStartRec + nNumRec - 1)

            'Get standard deviation array
            bSuccess = indStdDev(nStartRec, nNumRec, afClose, nStdDevPeriods, afStdDev)

            If Not bSuccess Then GoTo Error_Encountered

            'Return False until we can start calculating the indicator
            For nRec = nStartRec To Math.Min((nStartRec + nStdDevPeriods - 1), (nStartRec + nNumRec - 1))
                ' The Math.Min bound keeps this loop inside the window when nStdDevPeriods exceeds
                ' nNumRec; the main loop then does not run.
                afRVI(nRec) = FLT_FLOOR
            Next

            'Used for smoothed moving average
            dblMultiplier = (nPeriods - 1) / nPeriods

            'Calculate output array
            For nRec = (nStartRec + nStdDevPeriods) To (nStartRec + nNumRec - 1)
                'Calculate the gains and the losses
                If (afClose(nRec) < afClose(nRec - 1)) Then
                    ' The accumulators start at 0 and decay by dblMultiplier = (nPeriods - 1) /
                    ' nPeriods, which is 13 / 14 ≈ 0.9286 for nPeriods 14. On a lower close, gains
                    ' 2 and a deviation of 0.5 become 2 * 0.9286 + 0.5 ≈ 2.357.
                    dblGains = (dblGains * dblMultiplier) + afStdDev(nRec)
                    dblLoss *= dblMultiplier
                ElseIf (afClose(nRec) > afClose(nRec - 1)) Then
                    ' On a higher close the deviation goes into dblLoss, so a run of higher closes
                    ' pushes the output toward 100.
                    dblGains *= dblMultiplier
                    dblLoss = (dblLoss * dblMultiplier) + afStdDev(nRec)
                Else
                    dblGains *= dblMultiplier
                    ' An unchanged close only decays both accumulators, so the ratio and the
                    ' output stay the same.
                    dblLoss *= dblMultiplier
                End If

                'Calculate the relative volatility index
                If (dblLoss + dblGains) <> 0 Then
                    ' For example, dblLoss 3 and dblGains 1 give 100 * 3 / 4 = 75.
                    afRVI(nRec) = ((100 * dblLoss) / (dblLoss + dblGains))
                Else
                    ' When both accumulators are still 0, as with flat closes from the start, the
                    ' previous value is repeated. For the first computed record, that previous
                    ' value is the FLT_FLOOR written above.
                    afRVI(nRec) = afRVI(nRec - 1)
                End If

            Next

            indRelativeVolatilityIndex = True
            Exit Function

Error_Encountered:
            indRelativeVolatilityIndex = False

        Catch exc As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, szPosition)
            modOTError.LogError _
                (exc, Err.Number, Err.Description, _
                 exc.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + szPosition, False)
        End Try

    End Function

End Class ' CIndicatorLib
