' Computes range- and trend-based technical indicators over arrays of bar prices, one value per
' record index, as overrides of EldeLin.CIndicatorLibBase. Each method takes a start record and a
' count, checks its inputs, and fills a result array indexed by absolute record number. It returns
' True when done, and False when input is rejected or a caught exception is logged. Several
' methods are chains of others in the class. indTradingChannelIndex runs indTypicalPrice and then
' indExpMovAvg three times, and indTriangularMovingAverage runs indSimpleMovAvg twice.
' indVerticalHorizontalFilter combines highest-high, lowest-low and moving-sum helpers, and
' indVolatilityPriceRatio feeds indWildersVolatility into indSimpleMovAvg. Records without a value
' are left at zero, carried forward or set to FLT_FLOOR, depending on the method.
Imports EldeLin
Imports System.Runtime.InteropServices

Partial Public Class CIndicatorLib
    Inherits EldeLin.CIndicatorLibBase

    ''' <summary>
    ''' Computes the swing index for records lStartRec through lStartRec + lNumRec - 1, each from
    ''' the current bar plus the previous bar's open and close, scaled by fLimitMove. It returns
    ''' False without computing when the count is not positive, the limit is negative or any price
    ''' array stops short of the last record.
    ''' </summary>
    Public Overrides Function indSwingIndex(ByVal lStartRec As Integer, _
                                    ByVal lNumRec As Integer, _
                                    ByRef afOpen() As Single, _
                                    ByRef afHigh() As Single, _
                                    ByRef afLow() As Single, _
                                    ByRef afClose() As Single, _
                                    ByVal fLimitMove As Single, _
                                    ByRef afSwingIndex() As Single) _
                                    As Boolean

        ' Declared outside the Try so that the exception filter and the logging call in the Catch
        ' both reach the same variable; every method in this class follows this pattern.
        Dim strStack As String = String.Empty

        Try
            'Purpose:   Swing Index as defined in Wilder's
            '           "New Concepts in Technical Trading Systems"

            ' Calculate the value for all records
            ' based on the previous day's data

            indSwingIndex = False

            Dim lEndRec As Integer
            Dim lRec As Integer
            Dim fR As Single
            Dim fTR As Single
            Dim fH_C As Single
            Dim fL_C As Single
            Dim fH_L As Single

            ' lEndRec is the last record index; a non-positive count or a negative end index
            ' returns False before anything is written.
            If lNumRec <= 0 Then Exit Function

            lEndRec = lStartRec + lNumRec - 1
            If lEndRec < 0 Then Exit Function

            ' The output is sized before the limit and bounds checks, so a call rejected by those
            ' checks still returns a zero-filled array of lEndRec + 1 entries along with False.
            ReDim afSwingIndex(lEndRec)

            If fLimitMove < 0 Then Exit Function

            ' All four price arrays must reach the last record, because each record and its
            ' predecessor are read.
            If (lEndRec > UBound(afOpen)) Or _
               (lEndRec > UBound(afClose)) Or _
               (lEndRec > UBound(afHigh)) Or _
               (lEndRec > UBound(afLow)) Then

                Exit Function
            End If

            ' Record 0 has no previous bar, so the loop starts at 1 at the earliest; entries
            ' before the start stay at zero.
            If lStartRec >= 1 Then
                lRec = lStartRec
            Else
                lRec = 1
            End If

            ' Reusing lRec as both the loop variable and its start value works because the start
            ' expression is evaluated once before the loop begins.
            For lRec = lRec To lEndRec

                'TR = max(H-C', L-C', H-L)
                If Math.Abs(afHigh(lRec) - afClose(lRec - 1)) > Math.Abs(afLow(lRec) - afClose(lRec - 1)) Then
                    ' fTR takes the larger of the high and low distances from the previous close;
                    ' on a tie the low distance is used, which is equal anyway. It serves as the K
                    ' factor in the final formula.
                    fTR = Math.Abs(afHigh(lRec) - afClose(lRec - 1))
                Else
                    fTR = Math.Abs(afLow(lRec) - afClose(lRec - 1))
                End If

                ' These three distances decide which form of R applies below.
                fH_C = Math.Abs(afHigh(lRec) - afClose(lRec - 1))
                fL_C = Math.Abs(afLow(lRec) - afClose(lRec - 1))
                fH_L = Math.Abs(afHigh(lRec) - afLow(lRec))

                'R= TR-.5*TR8+.25*3DC
                If (fH_C > fL_C) And (fH_C > fH_L) Then
                    ' Used only when the high-to-previous-close distance is strictly the largest
                    ' of the three.
                    fR = fH_C - 0.5! * fL_C + _
                         0.25! * Math.Abs(afClose(lRec - 1) - afOpen(lRec - 1))
                ElseIf (fL_C > fH_C) And (fL_C > fH_L) Then

                        ' Used only when the low-to-previous-close distance is strictly the
                        ' largest of the three.
                        fR = fL_C - 0.5! * fH_C + _
                             0.25! * Math.Abs(afClose(lRec - 1) - afOpen(lRec - 1))

                Else
                    ' Reached whenever neither close distance is strictly largest, which includes
                    ' ties. For example, with H-C' = L-C' = 1 and H-L = 0.8, R is 0.8 plus the
                    ' quarter open-close term.
                    fR = Math.Abs(afHigh(lRec) - afLow(lRec)) + _
                         0.25! * Math.Abs(afClose(lRec - 1) - afOpen(lRec - 1))
                End If

                'K = Max(|H-C'|,|L-C'|)
                If fR = 0 Or fLimitMove = 0 Or afClose(lRec) = FLT_FLOOR Then
                    ' A zero R or zero limit would divide by zero, and a close equal to FLT_FLOOR
                    ' marks a record with no price, so these records get 0 instead.
                    afSwingIndex(lRec) = 0
                Else
                    ' Operators apply left to right. With C' = 10, C = 11, O' = 9.5, O = 10.5, H =
                    ' 11.5, L = 10.2 and limit 3, R = 1.525 and K = 1.5. The result is 50 * 1.375
                    ' / 1.525 * 1.5 / 3 ≈ 22.54.
                    afSwingIndex(lRec) = _
                        50 * (afClose(lRec) - afClose(lRec - 1) + _
                              0.5! * (afClose(lRec) - afOpen(lRec)) + _
                              0.25! * (afClose(lRec - 1) - afOpen(lRec - 1))) / fR * _
                        fTR / fLimitMove
                End If

            Next

            ' Reached only after every record in range has been written; any earlier exit leaves
            ' the False set at the top.
            indSwingIndex = True

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, strStack)
            ' The Catch runs only for exceptions that modOTError.FilterNativeException accepts;
            ' any others propagate. After logging, the function returns the False assigned at the
            ' top, so the caller sees failure rather than an exception. The handler is the same in
            ' every method below.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStack, False)
        End Try
    End Function

    ''' <summary>
    ''' Builds the trading channel index through a chain of helpers. The chain takes the typical
    ''' price, an exponential average of it, a deviation series and its own average, and a
    ''' channel-style ratio. An exponential average of that ratio is then turned into a running
    ''' total. Both periods must be positive and no larger than the last record index.
    ''' </summary>
    Public Overrides Function indTradingChannelIndex(ByVal lStartRec As Integer, _
                                    ByVal lNumRec As Integer, _
                                    ByRef afHigh() As Single, _
                                    ByRef afLow() As Single, _
                                    ByRef afClose() As Single, _
                                    ByVal lPeriod1 As Integer, _
                                    ByVal lPeriod2 As Integer, _
                                    ByRef afTCI() As Single) _
                                    As Boolean

        Dim strStack As String = String.Empty

        Try
            'Purpose:   Trading Channel Index = (TCI) as defined in
            '           "Investor's Quotient, An Inquiry into the Art
            '           of Stock Market Profit" by Jake Bernstein

            ' Calculate the value for all records
            ' based on the previous day's data

            indTradingChannelIndex = False

            Dim lEndRec As Integer
            Dim lRec As Integer
            Dim fX() As Single
            Dim fM() As Single
            Dim fC() As Single
            Dim fDev() As Single
            Dim fD() As Single
            Dim fTM() As Single
            Dim fCI() As Single
            Dim bOk As Boolean

            If lNumRec <= 0 Then Exit Function
            If (lPeriod1 <= 0) Or (lPeriod2 <= 0) Then Exit Function
            ' The periods are compared with the last record index using the same expression that
            ' sets lEndRec just below.
            If (lPeriod1 > (lStartRec + lNumRec - 1)) _
                Or (lPeriod2 > (lStartRec + lNumRec - 1)) Then

                Exit Function
            End If

            lEndRec = lStartRec + lNumRec - 1
            If (lEndRec < 0) Then Exit Function

            If (lEndRec > UBound(afClose)) _
               Or (lEndRec > UBound(afHigh)) _
               Or (lEndRec > UBound(afLow)) Then

                Exit Function
            End If

            ' Unlike indSwingIndex, the output is sized only after the bounds check, so a rejected
            ' call leaves the caller's array as it was.
            ReDim afTCI(lEndRec)

            'X = TP=(H+L+C)/3
            ReDim fX(lEndRec)
            ReDim fM(lEndRec)
            ReDim fC(lEndRec)
            ReDim fDev(lEndRec)
            ReDim fD(lEndRec)
            ReDim fTM(lEndRec)
            ' Every working array spans index 0 to lEndRec, so it can be indexed by absolute
            ' record number like the inputs.
            ReDim fCI(lEndRec)

            ' The arrays are passed in a different order from indTypicalPrice's parameter list of
            ' high, low, close; since the typical price is the plain average of the three, the
            ' result is the same.
            bOk = indTypicalPrice(lStartRec, lNumRec, afClose, afHigh, afLow, fX)
            If Not bOk Then Exit Function

            'M = MA(X, P)
            bOk = indExpMovAvg(lStartRec, lNumRec, fX, lPeriod1, fM)
            If Not bOk Then Exit Function

            'C = CUM(1)
            For lRec = lStartRec + 1 To lEndRec
                If lRec >= lPeriod1 Then
                    ' Each C value is the sum of this record's and the previous record's average
                    ' only: averages 10 and 10.2 give 20.2. Records below lPeriod1 are set to 0,
                    ' and the entry at lStartRec is never written, so it stays 0.
                    fC(lRec) = fM(lRec) + fM(lRec - 1)
                Else
                    fC(lRec) = 0
                End If
            Next

            'Dev = ABS(X - C)
            For lRec = lStartRec + 1 To lEndRec
                ' Dev at lStartRec is never written and stays 0.
                fDev(lRec) = Math.Abs(fX(lRec) - fC(lRec))
            Next

            'D = MA(ABS(Dev),P)
            bOk = indExpMovAvg(lStartRec + 1, lNumRec - 1, fDev, lPeriod1, fD)
            ' The deviation average above therefore starts at lStartRec + 1 with one fewer record.
            If Not bOk Then Exit Function

            'TM = Cum(1, P)
            For lRec = lStartRec + 1 To lEndRec
                If lRec >= lPeriod1 Then
                    ' The same two-term sum as C, applied to the averaged deviation.
                    fTM(lRec) = fD(lRec) + fD(lRec - 1)
                Else
                    fTM(lRec) = 0
                End If
            Next

            'CI = (x-c)/(.015tm)
            For lRec = lStartRec + 1 To lEndRec
                ' A zero TM, which includes every record below lPeriod1, gives CI 0 instead of
                ' dividing by zero.
                If fTM(lRec) = 0 Then
                    fCI(lRec) = 0
                Else
                    ' 0.015 is a Double literal, so the division is done in Double and narrowed to
                    ' Single on assignment. For example, X - C = 3 and TM = 200 give 3 / 3 = 1.
                    fCI(lRec) = (fX(lRec) - fC(lRec)) / (0.015 * fTM(lRec))
                End If
            Next

            'TCI = MA(CI, P)
            bOk = indExpMovAvg(lStartRec + 1, lNumRec - 1, fCI, lPeriod2, afTCI)
            If Not bOk Then Exit Function

            'TCI = CUM(MA(CI, P))
            For lRec = lStartRec + 1 To lEndRec
                If lRec >= lPeriod2 Then
                    ' The loop runs forward, so afTCI(lRec - 1) already holds the running total
                    ' when it is added, making this a true cumulative sum: averages 1, 2 and 3
                    ' become 1, 3 and 6. Records from lStartRec + 1 up to lPeriod2 - 1 are reset
                    ' to 0.
                    afTCI(lRec) = afTCI(lRec) + afTCI(lRec - 1)
                Else
                    afTCI(lRec) = 0
                End If
            Next

            indTradingChannelIndex = True

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, strStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStack, False)
        End Try
    End Function

    ''' <summary>
    ''' Expresses each bar's high-low range as a percentage of the previous bar's range. With fewer
    ''' than two records it returns False and leaves the output untouched; the price arrays are not
    ''' bounds-checked here.
    ''' </summary>
    Public Overrides Function indTradingRange(ByVal nStartRec As Integer, _
                                    ByVal nNumRec As Integer, _
                                    ByRef afHigh() As Single, _
                                    ByRef afLow() As Single, _
                                    ByRef afTradingRange() As Single) _
                                    As Boolean

        Dim strStack As String = String.Empty

        Try
            'Purpose:   Weekly Trading Range as defined in "Encyclopedia of
            '           Technical Market Indictors" by Colby & Meyers page 274

            ' Calculate the value for all records
            ' based on the previous day's data

            indTradingRange = False

            Dim nRec As Integer

            If (nNumRec > 1) Then
                ReDim afTradingRange(nStartRec + nNumRec - 1)
                ' Marks index 0 through nStartRec + 1 as FLT_FLOOR. The entry at nStartRec + 1 is
                ' then overwritten by the first ratio unless the previous range is zero. Requiring
                ' nNumRec > 1 keeps nStartRec + 1 inside the array.
                For nRec = 0 To (nStartRec + 1)
                    afTradingRange(nRec) = FLT_FLOOR
                Next

                'Today's trading range
                'is as an expression of the percentage
                'of yesterday's trading range

                For nRec = (nStartRec + 1) To (nStartRec + nNumRec - 1)
                    ' A zero previous range leaves the entry as it was: FLT_FLOOR at nStartRec +
                    ' 1, and 0 beyond it.
                    If (afHigh(nRec - 1) - afLow(nRec - 1)) = 0 Then
                    Else
                        ' For example, today's range of 3 after yesterday's range of 2 gives 3 / 2
                        ' * 100 = 150; a value under 100 means the range narrowed.
                        afTradingRange(nRec) = (afHigh(nRec) - afLow(nRec)) / _
                                (afHigh(nRec - 1) - afLow(nRec - 1)) * 100
                    End If
                Next

                indTradingRange = True
            End If

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, strStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStack, False)
        End Try
    End Function

    ''' <summary>
    ''' Gives, for each bar, how far the close sits below the high as a percentage of the bar's
    ''' range. There is no input validation, and the function returns True whenever no exception
    ''' occurs.
    ''' </summary>
    Public Overrides Function indTradingRangeToClose(ByVal nStartRec As Integer, _
                                    ByVal nNumRec As Integer, _
                                    ByRef afHigh() As Single, _
                                    ByRef afLow() As Single, _
                                    ByRef afClose() As Single, _
                                    ByRef afTradingRange() As Single) _
                                    As Boolean

        Dim strStack As String = String.Empty

        Try
            'Purpose:   Trading Range to Close as defined by Granville

            ' Calculate the value for all records

            indTradingRangeToClose = False

            Dim nRec As Integer

            ' Sized and zero-filled to the last record; the loop starts one past nStartRec, so the
            ' entry at nStartRec stays 0 even though only the current bar is read.
            ReDim afTradingRange(nStartRec + nNumRec - 1)

            For nRec = (nStartRec + 1) To (nStartRec + nNumRec - 1)
                ' A bar with no range keeps 0.
                If afHigh(nRec) - afLow(nRec) = 0 Then
                Else
                    ' For example, high 12, low 10 and close 11.5 give 0.5 / 2 * 100 = 25; a close
                    ' at the high gives 0 and a close at the low gives 100.
                    afTradingRange(nRec) = (afHigh(nRec) - afClose(nRec)) / _
                        (afHigh(nRec) - afLow(nRec)) * 100
                End If
            Next

            indTradingRangeToClose = True

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, strStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStack, False)
        End Try
    End Function

    ''' <summary>
    ''' Measures what share of the recent deviation from a moving average lies above it. The simple
    ''' moving average uses nMajorPeriod closes. Distances above and below it are totalled over a
    ''' sliding window of nMinorPeriod records.
    ''' </summary>
    Public Overrides Function indTrendIntensityIndex(ByVal nStartRec As Integer, _
                                       ByVal nNumRec As Integer, _
                                       ByRef afClose() As Single, _
                                       ByVal nMajorPeriod As Integer, _
                                       ByVal nMinorPeriod As Integer, _
                                       ByRef afTII() As Single) _
                                       As Boolean

        Dim strStack As String = String.Empty

        Try
            'Purpose:   Trend Intensity Index (TII) as defined by Linda
            '           Bradford Raschke's free paper "The Trend Intensity
            '           Index" (www.Turtletrader.com is where this data can
            '           be found as of 2/27/2000)

            ' Calculate the value for all records

            indTrendIntensityIndex = False

            Dim nRec As Integer
            Dim afMa() As Single
            Dim dSumPos As Double
            Dim dSumNeg As Double

            ' The first output lands at nStartRec + nMajorPeriod + nMinorPeriod, so the count must
            ' exceed the two periods combined.
            If (nNumRec <= (nMajorPeriod + nMinorPeriod)) Then Exit Function
            If nMinorPeriod <= 0 Then Exit Function
            If nMajorPeriod <= 0 Then Exit Function

            'Calculate a simple moving average
            'based on the major period
            If Not indSimpleMovAvg(nStartRec, nNumRec, afClose, nMajorPeriod, afMa) Then
                indTrendIntensityIndex = False
                Exit Function
            End If

            ' Zero-filled, so every record before the first computed one reads as 0.
            ReDim afTII(nStartRec + nNumRec - 1)

            'Total the closing values above and below the
            'simple moving average for the minor period
            For nRec = (nStartRec + nMajorPeriod) To (nStartRec + nMajorPeriod + nMinorPeriod - 1)
                ' Seeds the two totals over the first nMinorPeriod records after the major period
                ' without producing output. A close equal to the average adds 0 to the negative
                ' side. The totals are Doubles, so the repeated adding and subtracting is done at
                ' double precision.
                If afClose(nRec) > afMa(nRec) Then
                    dSumPos = dSumPos + (afClose(nRec) - afMa(nRec))
                Else
                    dSumNeg = dSumNeg + (afMa(nRec) - afClose(nRec))
                End If
            Next

            'For all remaining records, subtract the oldest record and add the
            'new record and then calculate the TII
            For nRec = (nStartRec + nMajorPeriod + nMinorPeriod) To (nStartRec + nNumRec - 1)
                ' Drops the record leaving the window, nMinorPeriod back, using the same
                ' above-or-below test it was added with, so each total keeps covering exactly
                ' nMinorPeriod records.
                If afClose(nRec - nMinorPeriod) > afMa(nRec - nMinorPeriod) Then
                    dSumPos = dSumPos - (afClose(nRec - nMinorPeriod) - afMa(nRec - nMinorPeriod))
                Else
                    dSumNeg = dSumNeg - (afMa(nRec - nMinorPeriod) - afClose(nRec - nMinorPeriod))
                End If

                If afClose(nRec) > afMa(nRec) Then
                    dSumPos = dSumPos + (afClose(nRec) - afMa(nRec))
                Else
                    dSumNeg = dSumNeg + (afMa(nRec) - afClose(nRec))
                End If

                If (dSumPos + dSumNeg) <> 0 Then
                    ' For example, a positive total of 6 and a negative total of 2 give 100 * 6 /
                    ' 8 = 75; if every close in the window is above the average, the result is
                    ' 100.
                    afTII(nRec) = 100 * (dSumPos / (dSumPos + dSumNeg))
                Else
                    ' When both totals are zero the previous value is carried; at the first
                    ' computed record that previous value is the 0 from the sizing above.
                    afTII(nRec) = afTII(nRec - 1)
                End If
            Next

            indTrendIntensityIndex = True

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, strStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStack, False)
        End Try
    End Function

    ''' <summary>
    ''' Smooths afPrice with two simple moving averages in a row, splitting lPeriods between them so
    ''' that their combined span equals lPeriods.
    ''' </summary>
    Public Overrides Function indTriangularMovingAverage(ByVal lStartRec As Integer, _
                                         ByVal lNumRec As Integer, _
                                         ByRef afPrice() As Single, _
                                         ByVal lPeriods As Integer, _
                                         ByRef afTMA() As Single) _
                                         As Boolean

        Dim strStack As String = String.Empty

        Try
            'Purpose:   Triangular Moving Average (TMA)

            Dim lEndRec As Integer
            Dim lRec As Integer
            Dim bOk As Boolean
            Dim lP1 As Integer
            Dim afSMA1() As Single

            indTriangularMovingAverage = False

            If lNumRec <= 0 Then Exit Function
            If lPeriods <= 0 Then Exit Function
            lEndRec = lStartRec + lNumRec - 1
            ' lPeriods is compared with the last record index, not with the count.
            If (lPeriods > lEndRec) Then Exit Function
            If (lEndRec < 0) Then Exit Function

            If (lEndRec > UBound(afPrice)) Then Exit Function

            ReDim afTMA(lEndRec)
            ' afSMA1 holds the first-pass average at absolute record positions. lP1 below is the
            ' floor of lPeriods / 2 plus 1. For lPeriods 5, lP1 is 3 and both passes use 3,
            ' spanning 3 + 3 - 1 = 5 bars. For lPeriods 6, lP1 is 4, so the first pass uses 3 and
            ' the second uses 4, spanning 3 + 4 - 1 = 6 bars.
            ReDim afSMA1(lEndRec)

            'Determine the period for first SMA
            lP1 = CInt(Int(lPeriods / 2)) + 1

            'Calculate the first SMA
            If lPeriods Mod 2 = 1 Then
                'Calculate the SMA using the
                'calculated period
                bOk = indSimpleMovAvg(lStartRec, lNumRec, afPrice, lP1, afSMA1)
                If Not bOk Then Exit Function
            Else
                'Calculate the SMA using the
                'calculated period minus one
                bOk = indSimpleMovAvg(lStartRec, lNumRec, afPrice, lP1 - 1, afSMA1)
                If Not bOk Then Exit Function
            End If

            'Calculate the second SMA which
            'is the Triangular MA
            bOk = indSimpleMovAvg(lStartRec + lP1, lNumRec - lP1, afSMA1, lP1, afTMA)
            ' The second pass starts lP1 records later with lP1 fewer records, so the leading
            ' entries of afTMA hold whatever indSimpleMovAvg leaves there.
            If Not bOk Then Exit Function

            ' The upper bound is lPeriods itself, an absolute index rather than an offset from
            ' lStartRec. Within that range, any zero or negative average is replaced with
            ' FLT_FLOOR; later records are left as computed.
            For lRec = lStartRec To lPeriods
                If afTMA(lRec) <= 0 Then
                    afTMA(lRec) = FLT_FLOOR
                End If
            Next

            indTriangularMovingAverage = True

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, strStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStack, False)
        End Try
    End Function

    ''' <summary>
    ''' Averages high, low and close for each record from lStartRec to the last. For example, high
    ''' 12, low 9 and close 10.5 give 31.5 / 3 = 10.5.
    ''' </summary>
    Public Overrides Function indTypicalPrice(ByVal lStartRec As Integer, _
                                    ByVal lNumRec As Integer, _
                                    ByRef afHigh() As Single, _
                                    ByRef afLow() As Single, _
                                    ByRef afClose() As Single, _
                                    ByRef afTypicalPrice() As Single) _
                                    As Boolean

        Dim strStack As String = String.Empty

        Try
            'Purpose:   Typical Price as defined by above list and
            '           "Technical Analysis of Commodity Prices"
            '           (Copyright 1980) by William F. Eng

            ' Calculate the value for all records
            ' based on the previous day's data

            indTypicalPrice = False

            Dim lEndRec As Integer
            Dim lRec As Integer

            If lNumRec <= 0 Then Exit Function
            lEndRec = lStartRec + lNumRec - 1
            If lEndRec < 0 Then Exit Function
            ' Sized before the bounds check, so a rejected call still returns a zeroed array along
            ' with False.
            ReDim afTypicalPrice(lEndRec)

            If (lEndRec > UBound(afClose)) Or _
               (lEndRec > UBound(afHigh)) Or _
               (lEndRec > UBound(afLow)) Then

                Exit Function
            End If

            For lRec = lStartRec To lEndRec
                ' Records before lStartRec stay 0.
                afTypicalPrice(lRec) = (afHigh(lRec) + afLow(lRec) + afClose(lRec)) / 3
            Next

            indTypicalPrice = True

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, strStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStack, False)
        End Try
    End Function

    ''' <summary>
    ''' Blends buying pressure relative to true range over three windows, weighted 4, 2 and 1 for
    ''' lPeriod1, lPeriod2 and lPeriod3, into a percentage. Each window is summed afresh for every
    ''' record, so the cost grows with the period lengths.
    ''' </summary>
    Public Overrides Function indUltimateOscillator(ByVal lStartRec As Integer, _
                                        ByVal lNumRec As Integer, _
                                        ByRef afHigh() As Single, _
                                        ByRef afLow() As Single, _
                                        ByRef afClose() As Single, _
                                        ByVal lPeriod1 As Integer, _
                                        ByVal lPeriod2 As Integer, _
                                        ByVal lPeriod3 As Integer, _
                                        ByRef afUltimateOsc() As Single) _
                                        As Boolean

        Dim strStack As String = String.Empty

        Try
            '   Purpose:    Ultimate Oscillator

            Dim lEndRec As Integer
            Dim lRec As Integer
            Dim lP As Integer
            Dim fBP1 As Single
            Dim fBP2 As Single
            Dim fBP3 As Single
            Dim fTR1 As Single
            Dim fTR2 As Single
            Dim fTR3 As Single
            Dim afTrueRange() As Single
            Dim afBuyingPres() As Single

            indUltimateOscillator = False

            If lNumRec <= 0 Then Exit Function
            If (lPeriod1 <= 0) Or _
               (lPeriod2 <= 0) Or _
               (lPeriod3 <= 0) Then

                Exit Function
            End If

            lEndRec = lStartRec + lNumRec - 1
            If (lEndRec < 0) Then Exit Function
            ' Sized before the bounds and period checks, so those rejections return a zeroed array
            ' and False.
            ReDim afUltimateOsc(lEndRec)

            If (lEndRec > UBound(afClose)) Or _
               (lEndRec > UBound(afHigh)) Or _
               (lEndRec > UBound(afLow)) Then

                Exit Function
            End If

            ' Each period must fit within the records up to lEndRec.
            If (lPeriod1 > lEndRec) Or _
               (lPeriod2 > lEndRec) Or _
               (lPeriod3 > lEndRec) Then

                Exit Function
            End If

            ' Both helper series cover every record from 0, not just from lStartRec, because the
            ' windows reach back before the start.
            ReDim afTrueRange(lEndRec)
            ReDim afBuyingPres(lEndRec)

            ' Record 0 has no previous close, so its true range is the bar's own span and its
            ' buying-pressure floor is its low.
            afTrueRange(0) = Math.Abs(afHigh(0) - afLow(0))
            afBuyingPres(0) = afLow(0)

            For lP = 1 To lEndRec
                afTrueRange(lP) = ATR(afHigh(lP), afLow(lP), _
                                           afClose(lP - 1))

                ' The floor is the lower of today's low and the previous close; close minus this
                ' floor is the buying pressure summed below.
                If afLow(lP) < afClose(lP - 1) Then
                    afBuyingPres(lP) = afLow(lP)
                Else
                    afBuyingPres(lP) = afClose(lP - 1)
                End If
            Next

            For lRec = lStartRec To lEndRec

                'Initialize values
                fBP1 = 0
                fTR1 = 0
                fBP2 = 0
                fTR2 = 0
                fBP3 = 0
                fTR3 = 0

                'Calculate intermediate values
                If lRec >= (lPeriod1 - 1) Then
                    ' A window is summed only once lRec reaches period - 1, so it runs from lRec -
                    ' period + 1 and never goes below index 0. Before that its sums stay 0, which
                    ' the zero check below turns into an output of 0.
                    For lP = (lRec - lPeriod1) + 1 To lRec
                        fBP1 = fBP1 + (afClose(lP) - afBuyingPres(lP))
                        fTR1 = fTR1 + afTrueRange(lP)
                    Next

                    'Average values
                    fBP1 = fBP1 / lPeriod1
                    fTR1 = fTR1 / lPeriod1
                End If

                'Calculate intermediate values
                If lRec >= (lPeriod2 - 1) Then
                    For lP = (lRec - lPeriod2) + 1 To lRec
                        fBP2 = fBP2 + (afClose(lP) - afBuyingPres(lP))
                        fTR2 = fTR2 + afTrueRange(lP)
                    Next

                    'Average values
                    fBP2 = fBP2 / lPeriod2
                    fTR2 = fTR2 / lPeriod2
                End If

                'Calculate intermediate values
                If lRec >= (lPeriod3 - 1) Then
                    For lP = (lRec - lPeriod3) + 1 To lRec
                        fBP3 = fBP3 + (afClose(lP) - afBuyingPres(lP))
                        fTR3 = fTR3 + afTrueRange(lP)
                    Next

                    'Average values
                    fBP3 = fBP3 / lPeriod3
                    fTR3 = fTR3 / lPeriod3
                End If

                'Calculate the ultimate oscillator
                If (fTR1 = 0) Or (fTR2 = 0) Or (fTR3 = 0) Then
                    ' Because of this check, no value appears until the longest window is full,
                    ' and any window with no range also gives 0.
                    afUltimateOsc(lRec) = 0
                Else
                    ' For example, ratios of 0.6, 0.5 and 0.4 give (2.4 + 1.0 + 0.4) / 7 * 100,
                    ' about 54.29.
                    afUltimateOsc(lRec) = _
                        ((fBP1 / fTR1 * 4) + (fBP2 / fTR2 * 2) + (fBP3 / fTR3)) / 7 * 100
                End If
            Next

            indUltimateOscillator = True

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, strStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStack, False)
        End Try
    End Function

    ''' <summary>
    ''' Compares the spread of closes over nPeriods with the total of their bar-to-bar moves: the
    ''' highest close minus the lowest, divided by the sum of absolute changes.
    ''' </summary>
    Public Overrides Function indVerticalHorizontalFilter(ByVal nStartRec As Integer, _
                               ByVal nNumRec As Integer, _
                               ByRef afClose() As Single, _
                               ByVal nPeriods As Integer, _
                               ByRef afVHF() As Single) _
                               As Boolean

        Dim strStack As String = String.Empty

        Try
            'Purpose:   Vertical Horizontal Filter (VHF) as defined in Technical
            '           Analysis of Stocks & Commodities magazines Volume 10:3
            '           pages 112-113 and presented by Adam White

            ' Calculate the value for all records

            indVerticalHorizontalFilter = False

            Dim nRec As Integer
            Dim afHh(), afLl(), afSumDelta() As Single
            Dim afAbsDelta() As Single

            If (nNumRec <= 0) Then
                indVerticalHorizontalFilter = False
                Exit Function
            End If

            ' At least two periods are required.
            If (nPeriods <= 1) Then
                indVerticalHorizontalFilter = False
                Exit Function
            End If

            ' ReDim Preserve keeps any values already in the caller's array. Records before the
            ' first computed one therefore keep their earlier contents, or 0 if the array is new.
            ReDim Preserve afVHF(nStartRec + nNumRec - 1)

            'Calculate the highest high
            If Not indHighestHigh(nStartRec, nNumRec, afClose, nPeriods, afHh) Then
                indVerticalHorizontalFilter = False
                Exit Function
            End If

            'Calculate the lowest low
            If Not indLowestLow(nStartRec, nNumRec, afClose, nPeriods, afLl) Then
                indVerticalHorizontalFilter = False
                Exit Function
            End If

            'Calculate the absolute value of
            'the delta in the closing value
            afAbsDelta = New Single(nStartRec + nNumRec - 1) {}
            ' The entry at nStartRec has no previous close in range and stays 0.
            For nRec = nStartRec + 1 To nStartRec + nNumRec - 1
                afAbsDelta(nRec) = Math.Abs(afClose(nRec) - afClose(nRec - 1))
            Next

            'Calculate the sum of the
            'absolute value of the delta in the closing value
            If Not indMovingSum(nStartRec, nNumRec, afAbsDelta, nPeriods, afSumDelta) Then
                indVerticalHorizontalFilter = False
                Exit Function
            End If

            'Calculate all remaining records
            For nRec = (nStartRec + nPeriods) To (nStartRec + nNumRec - 1)
                ' A zero delta sum carries the previous value. A high of 110, a low of 100 and a
                ' delta sum of 25 give 0.4.
                If afSumDelta(nRec) <> 0 Then
                    ' Both extremes come from afClose, so the numerator is the spread of closes,
                    ' not of highs and lows.
                    afVHF(nRec) = (afHh(nRec) - afLl(nRec)) / afSumDelta(nRec)
                Else
                    ' At the first computed record this carries whatever the preserved array held
                    ' just before it.
                    afVHF(nRec) = afVHF(nRec - 1)
                End If
            Next

            indVerticalHorizontalFilter = True

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, strStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStack, False)
        End Try
    End Function

    ''' <summary>
    ''' Divides each bar's true range by the mean true range of the last lPeriods bars, the current
    ''' bar included.
    ''' </summary>
    Public Overrides Function indVolatilityRatio(ByVal lStartRec As Integer, _
                                    ByVal lNumRec As Integer, _
                                    ByRef afHigh() As Single, _
                                    ByRef afLow() As Single, _
                                    ByRef afClose() As Single, _
                                    ByVal lPeriods As Integer, _
                                    ByRef afVolatilityRatio() As Single) _
                                    As Boolean

        Dim strStack As String = String.Empty

        Try
            'Purpose:   Volatility Ratio as presented in "Technical Analysis of
            '           Stocks and Commodities" by
            '           Volume 1:6 November/December 1983 page 164

            Dim lEndRec As Integer
            Dim lRec As Integer
            Dim lP As Integer
            Dim f As Single
            Dim afTrueRange() As Single

            indVolatilityRatio = False

            If lNumRec <= 0 Then Exit Function

            lEndRec = lStartRec + lNumRec - 1
            If lEndRec < 0 Then Exit Function

            ' Sized before the bounds and period checks, so those rejections return a zeroed array
            ' along with False.
            ReDim afVolatilityRatio(lEndRec)

            If (lEndRec > UBound(afClose)) Or _
               (lEndRec > UBound(afHigh)) Or _
               (lEndRec > UBound(afLow)) Then

                Exit Function
            End If

            If (lPeriods <= 0) Or (lPeriods > lEndRec) Then Exit Function

            ' True range is computed from record 0 over the whole array, because windows reach
            ' back before lStartRec.
            ReDim afTrueRange(lEndRec)
            afTrueRange(0) = Math.Abs(afHigh(0) - afLow(0))
            For lRec = 1 To lEndRec
                afTrueRange(lRec) = ATR(afHigh(lRec), afLow(lRec), afClose(lRec - 1))
            Next

            For lRec = lStartRec To lEndRec
                'Initialize values
                afVolatilityRatio(lRec) = FLT_FLOOR

                ' FLT_FLOOR stays when the window is not yet full or the mean is zero. For
                ' example, ranges 1, 2 and 3 with lPeriods 3 give a mean of 2 and a ratio of 3 / 2
                ' = 1.5.
                If lRec >= (lPeriods - 1) Then
                    'Initialize values
                    f = 0

                    'Calculate intermediate values
                    For lP = (lRec - lPeriods) + 1 To lRec
                        f = f + afTrueRange(lP)
                    Next

                    'Average values
                    f = f / lPeriods

                    'Now calculate the Volatility Ratio
                    If f <> 0 Then
                        afVolatilityRatio(lRec) = afTrueRange(lRec) / f
                    End If
                End If
            Next

            indVolatilityRatio = True

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, strStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStack, False)
        End Try
    End Function

    ''' <summary>
    ''' Divides the volatility from indWildersVolatility by the close, then takes a simple moving
    ''' average of that ratio over lMAPeriods. lVolPeriods and lMAPeriods are passed on without
    ''' checks here. The output array is not sized here; it is handed to indSimpleMovAvg.
    ''' </summary>
    Public Overrides Function indVolatilityPriceRatio(ByVal lStartRec As Integer, _
                                         ByVal lNumRec As Integer, _
                                         ByRef afHigh() As Single, _
                                         ByRef afLow() As Single, _
                                         ByRef afClose() As Single, _
                                         ByVal lVolPeriods As Integer, _
                                         ByVal lMAPeriods As Integer, _
                                         ByRef afVolatilityPriceRatio() As Single) _
                                         As Boolean

        Dim strStack As String = String.Empty

        Try
            'Purpose:   Price Ratio

            Dim lEndRec As Integer
            Dim lRec As Integer
            Dim bOk As Boolean
            Dim afVolatility() As Single
            Dim afSMA() As Single

            indVolatilityPriceRatio = False

            If lNumRec <= 0 Then Exit Function
            ' A start beyond the count is rejected; no bounds check on the price arrays follows.
            If lStartRec > lNumRec Then Exit Function
            lEndRec = lStartRec + lNumRec - 1
            ' afSMA holds the volatility-to-close ratio that the moving average below reads.
            ReDim afSMA(lEndRec)

            'Calculate the volatility
            bOk = indWildersVolatility(lStartRec, lNumRec, afHigh, afLow, _
                    afClose, lVolPeriods, afVolatility)
            If Not bOk Then Exit Function

            For lRec = lStartRec To lEndRec
                ' A zero close would divide by zero, so any close at or below zero gives 0. For
                ' example, volatility 2 with a close of 50 gives 0.04.
                If afClose(lRec) > 0 Then
                    afSMA(lRec) = afVolatility(lRec) / afClose(lRec)
                Else
                    afSMA(lRec) = 0
                End If
            Next

            'Calculate the simple moving average
            'of the volatility
            bOk = indSimpleMovAvg(lStartRec, lNumRec, afSMA, lMAPeriods, _
                                  afVolatilityPriceRatio)

            If Not bOk Then Exit Function
            indVolatilityPriceRatio = True

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, strStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStack, False)
        End Try
    End Function

End Class
