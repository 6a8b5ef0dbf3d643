Option Strict Off
Option Explicit On

Imports EldeLin
Imports OSUtility
Imports System.Runtime.InteropServices

<ComClass("D966DD26-38E3-4D61-8E27-70D4A757AE0D", "E85A5CA4-10C8-42A3-8F78-78F9CA284FCB")>
Partial Public Class CIndicatorLib
    Inherits EldeLin.CIndicatorLibBase

    ''' <summary>
    ''' COM-visible entry point for the indicator routines. Most methods check the requested range,
    ''' size the output array, and then either compute in managed code or hand the first element of
    ''' each slice to a native routine together with the record count.
    ''' </summary>
    Private Const FLT_CEIL As Single = 3.4028235E+38!
    ''' <summary>
    ''' Marks a bar with no value. Bollinger writes it to bars that have no full window, and Beta
    ''' treats a reference close equal to it, or to zero, as a gap.
    ''' </summary>
    Private Const FLT_FLOOR As Single = -3.4028235E+38!
    Private Shared mbCustNumSet As Boolean = False
    Private Shared mnCustNum As Integer = 0

    Public Sub Initialize()
        Dim sNativeExceptionInfo As String = System.String.Empty

        ' The filter runs before the stack unwinds, which is why Marshal.GetExceptionPointers can
        ' still reach the native exception record here. Exceptions that FilterNativeException
        ' rejects are not caught and propagate to the caller.
        Try
            goSecurity.Initialize()
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeExceptionInfo)

            'Say the line below nine times fast...
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)

        End Try
    End Sub

    Public Sub ReInitialize()
        Dim sNativeExceptionInfo As String = System.String.Empty

        Try
            ' Unlike Initialize, this skips the call when goSecurity has not been created.
            If goSecurity IsNot Nothing Then goSecurity.Initialize()
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeExceptionInfo)

            'Say the line below nine times fast...
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)

        End Try
    End Sub

    ''' <summary>
    ''' lStartRec and lNumRec are not passed on, so the range is left to CScanCount. When an
    ''' exception is logged, the function falls through and returns the Boolean default, False.
    ''' </summary>
    Public Overrides Function indScanCount(ByVal oDP As EldeLin.CNSDPBase,
                                           ByVal lStartRec As Integer,
                               ByVal lNumRec As Integer,
                               ByVal sScanName As String,
                               ByVal nPeriods As Integer,
                               ByRef afValues() As Single) As Boolean
        Dim sNativeExceptionInfo As String = System.String.Empty

        Try
            Return CScanCount.CalcIndicator(oDP, sScanName, nPeriods, afValues)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeExceptionInfo)

            'Say the line below nine times fast...
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)

        End Try
    End Function

    Public Overrides Function indAccumDist(ByVal lStartRec As Integer,
                                ByVal lNumRec As Integer,
                                ByRef afHigh() As Single,
                                ByRef afLow() As Single,
                                ByRef afClose() As Single,
                                ByRef afVolume() As Single,
                                ByRef afAccumDist() As Single) As Boolean
        Dim sNativeExceptionInfo As String = System.String.Empty

        Try
            ' With zero or negative lNumRec nothing is touched and the result is False.
            If lNumRec > 0 Then
                ' This sets the upper bound to the last bar of the range while keeping any earlier
                ' values. For example, lStartRec 10 and lNumRec 5 give bound 14, so bars 10 to 14
                ' receive output. The input arrays must reach index lStartRec, or the element
                ' access throws before the native call.
                ReDim Preserve afAccumDist(lStartRec + lNumRec - 1)
                Return (indAccumDistCPP(afHigh(lStartRec), afLow(lStartRec), afClose(lStartRec), afVolume(lStartRec), afAccumDist(lStartRec), lNumRec) <> 0)
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeExceptionInfo)

            'Say the line below nine times fast...
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)

        End Try

    End Function

    Public Overrides Function indADX(ByVal lStartRec As Integer,
                          ByVal lNumRec As Integer,
                          ByRef afHigh() As Single,
                          ByRef afLow() As Single,
                          ByRef afClose() As Single,
                          ByVal nPeriods As Integer,
                          ByRef afADX() As Single,
                          ByRef afADXR() As Single,
                          ByRef afPlusDIp() As Single,
                          ByRef afMinusDIp() As Single) As Boolean
        Dim sNativeExceptionInfo As String = System.String.Empty

        Try
            If lNumRec > 0 Then
                ReDim Preserve afADX(lStartRec + lNumRec - 1)
                ReDim Preserve afPlusDIp(lStartRec + lNumRec - 1)
                ReDim Preserve afMinusDIp(lStartRec + lNumRec - 1)
                ReDim Preserve afADXR(lStartRec + lNumRec - 1)
                ' The native argument order is ADX, +DI, -DI, ADXR, which differs from this
                ' method's parameter order, so keep the two orders mapped as written.
                Return (indADXCPP(afHigh(lStartRec), afLow(lStartRec), afClose(lStartRec), nPeriods, _
                    afADX(lStartRec), afPlusDIp(lStartRec), afMinusDIp(lStartRec), afADXR(lStartRec), lNumRec) <> 0)
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeExceptionInfo)

            'Say the line below nine times fast...
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)

        End Try
    End Function

    Public Overrides Function indDirectionalIndexMinus(ByVal nStartBar As Integer,
                                           ByVal nEndBar As Integer,
                                           ByVal nPeriods As Integer,
                                           ByRef afHigh() As Single,
                                           ByRef afLow() As Single,
                                           ByRef afClose() As Single,
                                           ByRef afMinusDI() As Single) As Boolean
        Dim sNativeExceptionInfo As String = System.String.Empty

        'Purpose: This function generates the Directional Index Minus (-DI) technical indicator.
        'Inputs:  nStartBar, nEndBar - defines the portion of the input data array to operate on.
        '                              The start/end bar index, 0 - N-1.
        '         afHigh() - High price n-dimensional array to operate on.
        '         afLow() - Low price n-dimensional array to operate on.
        '         afClose() - Close price n-dimensional array to operate on.
        '         nPeriods - Amount of days to use in calculation.
        'Outputs: afMinusDI() - calculated result is placed into this n-dimensional array.
        'Returns: TRUE - successful calculation
        '         FALSE - unsuccessful calculation
        'Calls:   indADX()
        'More info: TECHNICAL INDICATORS from A to Z, page 639

        Dim afADX() As Single        'Average Directional Movement.
        Dim afADXR() As Single        'Average Directional Movement Rating.
        Dim afPlusDI() As Single        'Directional Index Plus (+DI).
        Dim bResult As Boolean

        Try
            ' These three are scratch outputs that indADX requires. Only afMinusDI is returned to
            ' the caller. The Preserve keeps the caller's values below nStartBar.
            ReDim afADX(nEndBar)
            ReDim afADXR(nEndBar)
            ReDim afPlusDI(nEndBar)
            ReDim Preserve afMinusDI(nEndBar)

            'Preset the result value array.
            bResult = False

            '1. Validate all input data.
            If (nStartBar < 0) Or (nStartBar > nEndBar) Then
                ' Exit Function leaves with the function's default result, False. A period count
                ' of zero is not rejected here.
                Exit Function
            ElseIf nEndBar < 0 Then
                Exit Function
            ElseIf nEndBar > UBound(afClose) Then
                Exit Function
            ElseIf nPeriods < 0 Then
                Exit Function
            End If

            '2. Call the appropriate supporting technical indicator to do the dirty work.
            If indADX(nStartBar, nEndBar - nStartBar + 1, afHigh, afLow, afClose, nPeriods, afADX, afADXR, afPlusDI, afMinusDI) = True Then
                bResult = True
            Else
                bResult = False
                Exit Function
            End If


        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeExceptionInfo)

            'Say the line below nine times fast...
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)

        End Try

        Return bResult
    End Function

    Public Overrides Function indDirectionalIndexPlus(ByVal nStartBar As Integer,
                                          ByVal nEndBar As Integer,
                                          ByVal nPeriods As Integer,
                                          ByRef afHigh() As Single,
                                          ByRef afLow() As Single,
                                          ByRef afClose() As Single,
                                          ByRef afPlusDI() As Single) As Boolean
        Dim sNativeExceptionInfo As String = System.String.Empty

        'Purpose: This function generates the Directional Index Plus (+DI) technical indicator.
        'Inputs:  nStartBar, nEndBar - defines the portion of the input data array to operate on.
        '                              The start/end bar index, 0 - N-1.
        '         afHigh() - High price n-dimensional array to operate on.
        '         afLow() - Low price n-dimensional array to operate on.
        '         afClose() - Close price n-dimensional array to operate on.
        '         nPeriods - Amount of days to use in calculation.
        'Outputs: afPlusDI() - calculated result is placed into this n-dimensional array.
        'Returns: TRUE - successful calculation
        '         FALSE - unsuccessful calculation
        'Calls:   indADX()
        'More info: TECHNICAL INDICATORS from A to Z, page 640

        Dim afADX() As Single        'Average Directional Movement.
        Dim afADXR() As Single        'Average Directional Movement Rating.
        Dim afMinusDI() As Single
        Dim bResult As Boolean

        Try
            ' This mirrors the -DI method. Here afPlusDI keeps its earlier values and the other
            ' three are scratch.
            ReDim afADX(nEndBar)
            ReDim afADXR(nEndBar)
            ReDim Preserve afPlusDI(nEndBar)
            ReDim afMinusDI(nEndBar)

            'Preset the result value array.
            bResult = False

            '1. Validate all input data.
            If (nStartBar < 0) Or (nStartBar > nEndBar) Then
                Exit Function
            ElseIf nEndBar < 0 Then
                Exit Function
            ElseIf nEndBar > UBound(afClose) Then
                Exit Function
            ElseIf nPeriods < 0 Then
                Exit Function
            End If

            '2. Call the appropriate supporting technical indicator to do the dirty work.
            If indADX(nStartBar, nEndBar - nStartBar + 1, afHigh, afLow, afClose, nPeriods, afADX, afADXR, _
                         afPlusDI, afMinusDI) = True Then
                bResult = True
            Else
                bResult = False
                Exit Function
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeExceptionInfo)

            'Say the line below nine times fast...
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)

        End Try

        Return bResult
    End Function

    Public Overrides Function indBearPower(ByVal lStartRec As Integer,
                                 ByVal lNumRec As Integer,
                                 ByRef afLow() As Single,
                                 ByRef afClose() As Single,
                                 ByVal lPeriods As Integer,
                                 ByRef afBearPower() As Single) As Boolean
        Dim sNativeExceptionInfo As String = System.String.Empty

        Dim aExpMovAvg() As Single

        Try
            If lNumRec > 0 Then
                ' lPeriods must lie between 1 and the last index of the range. For example,
                ' lStartRec 0 and lNumRec 20 allow at most 19.
                If (lPeriods > lStartRec + lNumRec - 1) Or (lPeriods <= 0) Then Exit Function
                ReDim Preserve afBearPower(lStartRec + lNumRec - 1)
                ' The native routine reads the moving average from lStartRec, so aExpMovAvg must
                ' cover the same range as afLow.
                Dim bResult As Boolean = indExpMovAvg(lStartRec, lNumRec, afClose, lPeriods, aExpMovAvg)
                bResult = (indBearPowerCPP(afLow(lStartRec), aExpMovAvg(lStartRec), afBearPower(lStartRec), lNumRec) <> 0)
                Return bResult
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeExceptionInfo)

            'Say the line below nine times fast...
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)

        End Try
    End Function

    ''' <summary>
    ''' Beta is the least-squares slope of the target's percent change against the reference's
    ''' percent change over a rolling nPeriods-bar window.
    ''' </summary>
    Public Overrides Function indBeta(ByVal nStartRec As Integer,
                                      ByVal nNumRec As Integer,
                                      ByVal nPeriods As Integer,
                                      ByRef afTargetClose() As Single,
                                      ByRef afReferenceClose() As Single,
                                      ByRef afBeta() As Single) As Boolean
        Dim sNativeExceptionInfo As String = System.String.Empty

        'Purpose: This function calculates the BETA(tm) index.
        'Inputs:  nStartRec - The start bar index, 0 - N-1.
        '         nNumRec - defines the portion of the input data array to operate on.
        '         nPeriods - Number of days/periods to calculate BETA.
        '         afTargetClose() - series Close data array.
        '         afReferenceClose() - Reference Close data array (for example, for the S&P500 index)
        'Outputs: afBeta() - calculated result is placed into this n-dimensional array.
        'Returns: TRUE - successful calculation
        '         FALSE - unsuccessful calculation
        '
        'Note:    The BETA(tm) function calculates stock volatility against an index or overall market.
        '         A BETA less than 1 indicates smaller than average volatility and a BETA greater than
        '         1 indicates an above-average volatility.  Lower BETA stocks are safer than higher BETA
        '         stocks and usually are more consistent earners.
        '
        'More info: Charting your way to Trading Profits, page 54-55

        Dim i As Integer
        Dim nStartIndx As Integer
        Dim nEndIndx As Integer
        Dim fTargetChange As Single
        Dim fReferenceChange As Single
        Dim afTargetChange() As Single
        Dim afReferenceChange() As Single
        Dim afSumXY() As Single
        Dim afSumX() As Single
        Dim afSumY() As Single
        Dim afSumXSqr() As Single
        Dim fTemp As Single

        Try
            nEndIndx = nStartRec + nNumRec - 1

            ReDim afSumXY(nEndIndx)
            ReDim afSumX(nEndIndx)
            ReDim afSumY(nEndIndx)
            ReDim afSumXSqr(nEndIndx)
            ' This is not a Preserve, so all earlier output is cleared. Bars that never get a full
            ' window stay 0.
            ReDim afBeta(nEndIndx)
            ReDim afTargetChange(nEndIndx)
            ReDim afReferenceChange(nEndIndx)

            'Done at the beginning of the function, outside the main loop:
            'Find the start index (in case there are null values at the beginning of the array)
            For nStartIndx = (nStartRec + 1) To nEndIndx
                nStartRec = nStartRec + 1
                If (afReferenceClose(nStartIndx) <> 0) And _
                                    (afReferenceClose(nStartIndx) <> FLT_FLOOR) Then Exit For
            Next nStartIndx

            ' Each change needs the previous close, so the loop begins one bar after the start.
            For i = (nStartRec + 1) To nEndIndx
                If ((afReferenceClose(i) = 0) Or _
                    (afReferenceClose(i) = FLT_FLOOR) Or _
                    (afReferenceClose(i - 1) = 0)) Or _
                    (afReferenceClose(i - 1) = FLT_FLOOR) Then
                    ' Across a gap Beta carries forward, and the sums carry forward less the oldest
                    ' change once the window is full. The change arrays stay 0 for
                    ' this bar, so when it later leaves the window it subtracts nothing.
                    afBeta(i) = afBeta(i - 1)
                    afSumXY(i) = afSumXY(i - 1)
                    afSumX(i) = afSumX(i - 1)
                    afSumY(i) = afSumY(i - 1)
                    afSumXSqr(i) = afSumXSqr(i - 1)
                    If (i > nPeriods + nStartRec) And (i > nPeriods) Then
                        afSumXY(i) -= afTargetChange(i - nPeriods) * afReferenceChange(i - nPeriods)
                        afSumX(i) -= afTargetChange(i - nPeriods)
                        afSumY(i) -= afReferenceChange(i - nPeriods)
                        afSumXSqr(i) -= CSng(afReferenceChange(i - nPeriods) ^ 2)
                    End If
                Else
                    'Get share % change.
                    fTargetChange = ((afTargetClose(i) - afTargetClose(i - 1)) / afTargetClose(i - 1)) * 100
                    fReferenceChange = ((afReferenceClose(i) - afReferenceClose(i - 1)) / afReferenceClose(i - 1)) * 100
                    afTargetChange(i) = fTargetChange
                    afReferenceChange(i) = fReferenceChange

                    'Cumulate sums.
                    afSumXY(i) = afSumXY(i - 1) + (fTargetChange * fReferenceChange)
                    afSumX(i) = afSumX(i - 1) + fTargetChange
                    afSumY(i) = afSumY(i - 1) + fReferenceChange
                    ' This accumulates the square of the reference change, the x-variance term of
                    ' the slope.
                    afSumXSqr(i) = afSumXSqr(i - 1) + CSng(fReferenceChange ^ 2)

                    ' The first Beta appears at nStartRec + nPeriods + 1. At that bar the sums
                    ' hold nPeriods + 1 changes, and removing the oldest leaves exactly nPeriods.
                    ' For example, start 0 and nPeriods 3 give the first Beta at bar 4, covering
                    ' changes 2 to 4.
                    If (i > nPeriods + nStartRec) Then
                        'For the next time through, remove this day's contribution from the sums(s).
                        If (i > nPeriods) Then
                            afSumXY(i) -= afTargetChange(i - nPeriods) * afReferenceChange(i - nPeriods)
                            afSumX(i) -= afTargetChange(i - nPeriods)
                            afSumY(i) -= afReferenceChange(i - nPeriods)
                            afSumXSqr(i) -= CSng(afReferenceChange(i - nPeriods) ^ 2)
                        End If

                        ' This is the denominator n·ΣY² − (ΣY)². It is zero when every reference
                        ' change in the window is equal.
                        fTemp = (nPeriods * afSumXSqr(i)) - CSng(afSumY(i) ^ 2)

                        'Check for /0 case.
                        If fTemp = 0 Then
                            If i > 0 Then
                                'Persist previous day's value.
                                If afBeta(i - 1) > 0 Then
                                    afBeta(i) = afBeta(i - 1)
                                Else
                                    afBeta(i) = 0
                                End If
                            End If
                        Else
                            'Calculate the BETA(tm) index.
                            afBeta(i) = ((nPeriods * afSumXY(i)) - (afSumX(i) * afSumY(i))) / fTemp
                        End If
                    End If
                End If
            Next i


            'Return code.
            Return True
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeExceptionInfo)

            'Say the line below nine times fast...
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)

        End Try
    End Function

    Public Overrides Function indBollingerBands(ByVal nStartRec As Integer,
                                      ByVal nNumRec As Integer,
                                      ByRef afArrClose() As Single,
                                      ByVal nPeriods As Integer,
                                      ByVal fDeviations As Single,
                                      ByRef afDest1() As Single,
                                      ByRef afDest2() As Single,
                                      ByRef afDest3() As Single,
                                      ByRef afDest4() As Single) As Boolean
        Dim sNativeExceptionInfo As String = System.String.Empty

        'Purpose: To calculate the BollingerBands indicator.
        'Inputs:  nStartRec - defines the portion of the input data array to operate on.
        '                              The start index.
        '         nNumRec - Number of records.
        '         afArrClose() - Close price data array to operate on.
        '         nPeriods - Amount of days(observations) to use in calculating the indicator.
        '         fDeviations - Amount above/below the standard deviation.
        'Outputs: afDest1() - calculated result is placed into this n-dimensional array (Overbought).
        '         afDest2() - Standard Deviation n-dimensional data array.
        '         afDest3() - m-day Simple Moving Average n-dimensional data array.
        '         afDest4() - calculated result is placed into this n-dimensional array (Oversold).
        'Returns: TRUE - successful calculation
        '         FALSE - unsuccessful calculation
        'Globals: None
        'Format:  BollingerBands = SimpleMovingAverage +- (StandardDeviation * Number Of Deviations)

        Dim bSuccess1 As Boolean
        Dim bSuccess2 As Boolean
        Dim i As Integer

        Try
            If nNumRec > 0 Then
                'Validate input data.
                If (nPeriods > nStartRec + nNumRec - 1) Or (nPeriods <= 0) Then Exit Function

                ' The standard deviation is computed only if the moving average succeeded.
                ' bSuccess2 otherwise stays False, so either failure returns False.
                bSuccess1 = indSimpleMovAvg(nStartRec, nNumRec, afArrClose, nPeriods, afDest3)
                If bSuccess1 = True Then
                    bSuccess2 = indStdDev(nStartRec, nNumRec, afArrClose, nPeriods, afDest2)
                End If
                If bSuccess2 = False Then
                    Exit Function
                End If

                ' This is not a Preserve, so both bands are cleared before they are filled.
                ReDim afDest1(nStartRec + nNumRec - 1)
                ReDim afDest4(nStartRec + nNumRec - 1)
                ' Bars before the first full window get FLT_FLOOR. For example, start 0 and 20
                ' periods leave bars 0 to 18 empty and put the first band at bar 19.
                For i = nStartRec To nStartRec + nNumRec - 1
                    If i >= nStartRec + nPeriods - 1 Then Exit For
                    afDest1(i) = FLT_FLOOR
                    afDest4(i) = FLT_FLOOR
                Next i
                For i = nStartRec + nPeriods - 1 To nStartRec + nNumRec - 1

                    'Check for null values.
                    If (afDest2(i) = FLT_FLOOR) _
                        Or (afDest3(i) = FLT_FLOOR) Then
                        afDest1(i) = FLT_FLOOR
                        afDest4(i) = FLT_FLOOR
                    Else
                        'Calculate the BollingerBands indicator.
                        afDest1(i) = afDest3(i) + (fDeviations * afDest2(i))
                        afDest4(i) = afDest3(i) - (fDeviations * afDest2(i))
                    End If
                Next i

            Else
                Exit Function
            End If
            Return True
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeExceptionInfo)

            'Say the line below nine times fast...
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)

        End Try
    End Function

    Public Overrides Function indBullPower(ByVal lStartRec As Integer,
                                 ByVal lNumRec As Integer,
                                 ByRef afHigh() As Single,
                                 ByRef afClose() As Single,
                                 ByVal lPeriods As Integer,
                                 ByRef afBullPower() As Single) As Boolean
        Dim sNativeExceptionInfo As String = System.String.Empty

        Dim aExpMovAvg() As Single

        Try
            If lNumRec > 0 Then
                If (lPeriods > lStartRec + lNumRec - 1) Or (lPeriods <= 0) Then Exit Function
                ' This mirrors Bear Power, using the high instead of the low.
                ReDim Preserve afBullPower(lStartRec + lNumRec - 1)
                Dim bResult As Boolean = indExpMovAvg(lStartRec, lNumRec, afClose, lPeriods, aExpMovAvg)
                bResult = (indBullPowerCPP(afHigh(lStartRec), aExpMovAvg(lStartRec), afBullPower(lStartRec), lNumRec) <> 0)
                Return bResult
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeExceptionInfo)

            'Say the line below nine times fast...
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)

        End Try

    End Function

    Public Overrides Function indCCI(ByVal lStartRec As Integer,
                          ByVal lNumRec As Integer,
                          ByRef afHigh() As Single,
                          ByRef afLow() As Single,
                          ByRef afClose() As Single,
                          ByVal nPeriods As Integer,
                          ByRef afCCI() As Single) As Boolean
        Dim sNativeExceptionInfo As String = System.String.Empty

        Try
            If lNumRec > 0 Then
                ' The period count is passed to the native routine without any range check here.
                ReDim Preserve afCCI(lStartRec + lNumRec - 1)
                Return (indCCICPP(afHigh(lStartRec), afLow(lStartRec), afClose(lStartRec), nPeriods, _
                        afCCI(lStartRec), lNumRec) <> 0)
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeExceptionInfo)

            'Say the line below nine times fast...
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)

        End Try
    End Function

    Public Overrides Function indCCIDalriza(ByVal lStartRec As Integer,
                                 ByVal lNumRec As Integer,
                                 ByRef afHigh() As Single,
                                 ByRef afLow() As Single,
                                 ByRef afClose() As Single,
                                 ByVal nPeriods As Integer,
                                 ByRef afCCI() As Single) As Boolean
        Dim sNativeExceptionInfo As String = System.String.Empty

        Try
            If lNumRec > 0 Then
                ' This has the same contract as indCCI. Only the native routine differs.
                ReDim Preserve afCCI(lStartRec + lNumRec - 1)
                Return (indCCIDalrizaCPP(afHigh(lStartRec), afLow(lStartRec), afClose(lStartRec), nPeriods, _
                                afCCI(lStartRec), lNumRec) <> 0)
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeExceptionInfo)

            'Say the line below nine times fast...
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)

        End Try
    End Function

    Public Overrides Function indChaikinOsc(ByVal lStartRec As Integer,
                                 ByVal lNumRec As Integer,
                                 ByRef afHigh() As Single,
                                 ByRef afLow() As Single,
                                 ByRef afClose() As Single,
                                 ByRef afVolume() As Single,
                                 ByRef afChaikinOsc() As Single) As Boolean
        Dim sNativeExceptionInfo As String = System.String.Empty

        Try
            If lNumRec > 0 Then
                ReDim Preserve afChaikinOsc(lStartRec + lNumRec - 1)
                Return (indChaikinOscCPP(afHigh(lStartRec), afLow(lStartRec), afClose(lStartRec), afVolume(lStartRec), afChaikinOsc(lStartRec), _
                            lNumRec) <> 0)
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeExceptionInfo)

            'Say the line below nine times fast...
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)

        End Try
    End Function

    Public Overrides Function indChoppiness(ByVal nStartRec As Integer,
                                 ByVal nNumRec As Integer,
                                 ByRef afHigh() As Single,
                                 ByRef afLow() As Single,
                                 ByRef afClose() As Single,
                                 ByVal nPeriod As Integer,
                                 ByRef afChoppiness() As Single) As Boolean
        Dim sNativeExceptionInfo As String = System.String.Empty

        'Purpose: This function calculates The Choppiness Index.
        'Inputs:  nStartRec - defines the portion of the input data array to operate on.
        '                     The start index (0 - N-1).
        '         nNumRec - Number of records.
        '         afHigh() - High price data array to operate on.
        '         afLow() - Low price data array to operate on.
        '         afClose() - Close price data array to operate on.
        '         nPeriod - Time period for calculation (ie: 14/days)
        'Outputs: afChoppiness() - n-dimensional array to put the results into
        'Returns: TRUE - successful calculation
        '         FALSE - unsuccessful calculation
        'More info:  The chop indicator is scored on a scale from 0 to 100, low to high.
        '            A conventional assessment of Choppiness says that below 50 means the
        '            market is very choppy and not possible to play, in addition to being
        '            very disorderly. Above 50 the market is said to be more orderly and
        '            directional.
        'Format: 100 * log(sum (wi of NDayATR)/(HHn - LLn)/log(14)
        '         Where : wi - Average True Range over period i

        Dim i As Integer
        Dim afSum() As Single
        Dim afHigh14() As Single
        Dim afLow14() As Single
        Dim afWildersVolatility() As Single

        Try
            ' At least nPeriod + 1 records are needed, because each bar's range also looks at the
            ' close nPeriod + 1 bars back.
            If nNumRec < 1 Then Exit Function
            If nPeriod < 1 Then Exit Function
            If nNumRec < nPeriod + 1 Then Exit Function

            'Calculate the Wilder's volitility index.
            If indWildersVolatility(nStartRec, nNumRec, afHigh, afLow, afClose, 1, afWildersVolatility) = False Then Exit Function

            'Calculate the 14-day simple moving sum of the Wilder's Volitility Index.
            If indSimpleMovAvg(nStartRec + 1, nNumRec - 1, afWildersVolatility, nPeriod, afSum) = False Then Exit Function

            'Calculate the 14-day HH/LL - 14-day highest-high (HH), 14-day lowest-low (LL)
            If indHighestHigh(nStartRec, nNumRec, afHigh, nPeriod, afHigh14) = False Then Exit Function
            If indLowestLow(nStartRec, nNumRec, afLow, nPeriod, afLow14) = False Then Exit Function

            'Calculate the Choppiness Index.
            ReDim afChoppiness(nStartRec + nNumRec - 1)
            For i = (nStartRec + nPeriod + 1) To (nStartRec + nNumRec - 1)
                ' This widens the highest high and lowest low to include the close just before the
                ' window. For example, nPeriod 14 at bar 15 uses the close at bar 0.
                afHigh14(i) = Math.Max(afHigh14(i), afClose(i - nPeriod - 1))
                afLow14(i) = Math.Min(afLow14(i), afClose(i - nPeriod - 1))
                If afHigh14(i) - afLow14(i) = 0 Then
                    ' A flat range would divide by zero, so the previous value carries forward. At
                    ' the first bar that value is 0.
                    afChoppiness(i) = afChoppiness(i - 1)
                Else
                    ' Multiplying the average by nPeriod turns it back into a sum. The divisor is
                    ' log(14) whatever nPeriod is. For example, a sum of 28 over a range of 14
                    ' gives 100·ln2/ln14 ≈ 26.3.
                    afChoppiness(i) = (100 * Math.Log((afSum(i) * nPeriod) / (afHigh14(i) - afLow14(i))) / Math.Log(14))
                End If
            Next i

            Return True
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeExceptionInfo)

            'Say the line below nine times fast...
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionInfo, False)

        End Try
    End Function

End Class
