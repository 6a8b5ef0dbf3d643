Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

Imports EldeLin
Imports OSUtility

Imports System.Data.SqlClient

Partial Public Class CIndicatorLib
    Inherits CIndicatorLibBase
#Region " Class Constants "

    'Technical indicators

#End Region '  Class Constants

#Region " Support Indicators "

#Region " Structures "


#End Region '  Structs

#End Region '  Support Indicators

#Region " Classification indicators "

#End Region ' Classification indicators

#Region " Trend indicators "

#End Region ' Trend indicators

#Region " Overlay indicators "


#End Region ' Overlay indicators

#Region " Funny Indicators "


#End Region ' Funny Indicators

#Region " Oscillator indicators "

#End Region ' Oscillator indicators

#Region " Other indicators "


    Public Overrides Function indWildersVolatility(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afWVI() As Single) As Boolean
        ' /*!
        ' * J. Welles Wilder's Volatility index = Average True Range of price change from previous session
        ' * Param - lPeriods: The number of periods to be used in the calculation
        ' */

        Dim sNativeStack As String = String.Empty
        Try
            Dim afATR() As Single
            Dim Sum As Single


            ' Exit Function without a value returns False.
            If lNumRec <= 0 Then Exit Function
            Dim nEnd As Integer = lStartRec + lNumRec - 1
            If nEnd < 0 Then Exit Function
            ' Outputs are reallocated before the bound checks, so afWVI comes back as zeros when a
            ' later check rejects the call.
            ReDim afATR(nEnd)
            ReDim afWVI(nEnd)

            If nEnd > UBound(afClose) Or nEnd > UBound(afHigh) Or nEnd > UBound(afLow) Then Exit Function
            ' lPeriods may equal nEnd, which leaves one smoothing step, at bar nEnd.
            If lPeriods <= 0 Or lPeriods > nEnd Then Exit Function

            'Calculate simple moving average of the true range to get a starting point
            afATR(0) = Math.Abs(afHigh(0) - afLow(0))
            ' Bar 0 has no previous close, so its range is high minus low only.
            Sum = afATR(0)

            ' The seed always starts at bar 0; lStartRec only sets the last bar nEnd.
            For lI As Integer = 1 To lPeriods - 1
                afATR(lI) = ATR(afHigh(lI), afLow(lI), afClose(lI - 1))
                Sum = Sum + afATR(lI)
            Next
            ' The seed is the plain mean of the first lPeriods ranges, stored at bar lPeriods - 1;
            ' earlier bars stay 0. Ranges 2, 4 and 3 with 3 periods give 3.
            afWVI(lPeriods - 1) = Sum / lPeriods

            'Apply Wilder's smoothing to the true range
            For lI As Integer = lPeriods To nEnd
                afATR(lI) = ATR(afHigh(lI), afLow(lI), afClose(lI - 1))
                ' Wilder smoothing weighs the prior value by lPeriods - 1: prior 3, range 6 and 3
                ' periods give (2 * 3 + 6) / 3 = 4.
                afWVI(lI) = (((lPeriods - 1) * afWVI(lI - 1)) + afATR(lI)) / lPeriods
            Next

            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            ' The filter fills sNativeStack before this handler runs. An exception it rejects
            ' propagates, while a logged one makes the call return False.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Function

    Public Overrides Function indZeroLagExponentialMovingAverage(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afPrice() As Single, ByVal lPeriods As Integer, ByRef afZEMA() As Single) As Boolean
        ' Created by John Ehlers to smooth data without introducing lag
        ' EMA does not eliminate lag, LagEMA Removes lag by reducing the lag of the data with (2 * price - price[n])and smoothing with EMA

        Dim sNativeStack As String = String.Empty
        Try
            Dim lI As Integer
            Dim fSmoothFactor As Single
            Dim lLagDist As Integer
            Dim afTemp() As Single
            Dim lStart As Integer

            If lNumRec <= 0 Then Exit Function
            If lPeriods <= 0 Then Exit Function
            If lPeriods > lStartRec + lNumRec - 1 Then Exit Function

            Dim nEnd As Integer = lStartRec + lNumRec - 1
            If nEnd < 0 Then Exit Function
            If nEnd > UBound(afPrice) Then Exit Function

            ReDim afTemp(lStartRec + lNumRec - 1)
            ReDim afZEMA(lStartRec + lNumRec - 1)

            ' Bar 0 has no previous EMA for afTemp(lI - 1), so the loop starts at 1 and bar 0 is
            ' marked FLT_FLOOR when the range begins there.
            If lStartRec >= 1 Then
                lStart = lStartRec
            Else
                lStart = 1
                afZEMA(0) = FLT_FLOOR
            End If

            ' 2/(periods +1) is smoothFactor
            fSmoothFactor = 2 / (lPeriods + 1)
            ' Assigning to an Integer rounds the half quotient to even, and an odd result is then
            ' raised by one: periods 4 gives 2, 6 gives 2, 7 gives 4.
            lLagDist = (lPeriods - 1) / 2
            If lLagDist Mod 2 = 1 Then
                lLagDist = lLagDist + 1
            End If

            ' If the EMA fails, the call returns False with afZEMA already reallocated.
            If indExpMovAvg(lStartRec, lNumRec, afPrice, lPeriods, afTemp) Then
                For lI = lStart To lStartRec + lNumRec - 1

                    'Initialize to the floor value first to ensure we won't have any partial 
                    'data in results.
                    afZEMA(lI) = FLT_FLOOR

                    'Zero lag smoothed data
                    If lI >= lPeriods - 1 Then
                        ' lLagDist never exceeds lPeriods - 1, so the guard above keeps lI -
                        ' lLagDist at 0 or more. The smoothing uses the previous bar's plain EMA
                        ' from afTemp, not the previous zero-lag value.
                        afZEMA(lI) = fSmoothFactor * (2 * afPrice(lI) - afPrice(lI - lLagDist)) + (1 - fSmoothFactor) * afTemp(lI - 1)
                    End If
                Next lI

                Return True
            End If

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Function

    Public Overrides Function indLinearRegressionSlope(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal nPeriods As Integer, ByRef afData() As Single, ByRef afSlope() As Single, ByRef afLinRegression() As Single) As Boolean
        ' Linear Regression Slope is simply the slope of a line fitted over N periods of 
        ' data using a least squares method

        Dim sNativeStack As String = String.Empty
        Dim afIntercept() As Single
        Try
            Dim lI As Integer

            ' Preserve keeps caller values outside the computed bars; the outputs are resized
            ' before validation.
            ReDim Preserve afSlope(nStartRec + nNumRec - 1)
            ReDim Preserve afLinRegression(nStartRec + nNumRec - 1)
            ReDim Preserve afIntercept(nStartRec + nNumRec - 1)

            indLinearRegressionSlope = False

            If nStartRec < 0 Or nStartRec > nStartRec + nNumRec - 1 Then Exit Function
            If nStartRec + nNumRec - 1 < 0 Then Exit Function
            If nStartRec + nNumRec - 1 > UBound(afData) Then Exit Function
            ' An nPeriods of 0 passes this check.
            If nPeriods < 0 Then Exit Function

            If Not indLeastSquaresFit(nStartRec, nNumRec, Nothing, afData, nPeriods, afSlope, afIntercept) Then
                indLinearRegressionSlope = False
                Exit Function
            End If

            For lI = nStartRec To nStartRec + nNumRec - 1

                If lI >= nStartRec + nPeriods - 1 Then
                    ' The line is evaluated at x = lI, the absolute bar index.
                    afLinRegression(lI) = afSlope(lI) * lI + afIntercept(lI)
                Else
                    ' Bars before a full window get 0 in both outputs.
                    afLinRegression(lI) = 0
                    afSlope(lI) = 0
                End If
            Next lI

            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Function

    Public Overrides Function indChaikinMoneyFlow(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal nPeriods As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVol() As Single, ByRef afChaikinMoney() As Single) As Boolean

        Dim sNativeStack As String = String.Empty
        Dim fSumAD As Single
        Dim fSumVol As Single
        Try
            Dim lI As Integer
            Dim afADFactor() As Single
            Dim afSumAD() As Single
            Dim afSumVol() As Single

            ReDim afADFactor(nStartRec + nNumRec - 1)
            ReDim afSumAD(nStartRec + nNumRec - 1)
            ReDim afSumVol(nStartRec + nNumRec - 1)
            ReDim afChaikinMoney(nStartRec + nNumRec - 1)

            indChaikinMoneyFlow = False

            If nStartRec < 0 Or nStartRec > nStartRec + nNumRec - 1 Then Exit Function
            If nStartRec + nNumRec - 1 < 0 Then Exit Function
            ' afHigh, afLow and afVol must reach the same last index as afClose.
            If nStartRec + nNumRec - 1 > UBound(afClose) Then Exit Function
            If nPeriods <= 0 Then Exit Function

            For lI = nStartRec To nStartRec + nNumRec - 1

                'Calculate A/D Factor
                'A/D = VOL * (((CLOSE - LOW) - (HIGH - CLOSE)) / (HIGH - LOW))
                If (afHigh(lI) - afLow(lI)) = 0 Then
                    afChaikinMoney(lI) = FLT_FLOOR
                Else
                    ' High 10, low 8, close 9.5 and volume 100 give 100 * (1.5 - 0.5) / 2 = 50.
                    afADFactor(lI) = afVol(lI) * ((afClose(lI) - afLow(lI) - (afHigh(lI) - afClose(lI))) / (afHigh(lI) - afLow(lI)))

                    'calculate the sum of the ADFactor
                    fSumAD = fSumAD + afADFactor(lI)

                    'calculate the sum of the volumes
                    fSumVol = fSumVol + afVol(lI)

                    If lI >= nStartRec + nPeriods - 1 Then
                        afSumAD(lI) = fSumAD
                        afSumVol(lI) = fSumVol

                        'Calculate ChaikinMoneyFlow
                        ' CMF(lI) = SumAD / SumVol
                        If afSumVol(lI) = 0 Then
                            afChaikinMoney(lI) = FLT_FLOOR
                        Else
                            afChaikinMoney(lI) = afSumAD(lI) / afSumVol(lI)
                        End If

                        ' Dropping the oldest bar after the output leaves nPeriods - 1 bars for
                        ' the next add: with 3 periods at bar 5, bar 3 goes and bar 6 then joins 4
                        ' and 5.
                        fSumAD = fSumAD - afADFactor(lI - (nPeriods - 1))
                        If (afHigh(lI - (nPeriods - 1)) - afLow(lI - (nPeriods - 1))) <> 0 Then
                            fSumVol = fSumVol - afVol(lI - (nPeriods - 1))
                        End If
                    Else
                        ' Bars before the first full window are marked FLT_FLOOR.
                        afChaikinMoney(lI) = FLT_FLOOR
                    End If
                End If

            Next lI

            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Function


    'Chande Momentum Oscillator attempts to gauge the velocity of price activity.
    'Sees momentum as a ratio between the total gain and total loss of the stock during a specific time period.

    'Momentum oscillators provide the best buy signals when they are moving about the lower oscillator bound and provide the best sell signals in the 
    'upper range of the oscillator. They should always be viewed within the context of the primary trend, that is, the trend of the next largest time 
    'frame (next largest time frame is usually measured in a multiple of 5 - 10 times the current time frame).

    'SumU = Total movement up for the specified time periods (upward shift in stock prices)
    'SumD = Total movement down for the specified time periods (downward shift in stock prices)

    'Buy : Overbought and then a sell signal goes below the selected oversold criteria (usually -50)
    'Sell : Oversold and then a buy signal goes above the selected overbought criteria (usually 50)

    ' CMO utilizes the same calculation as RSI except that in the numerator of CMO, down days are not subtracted from up days
    'CMO = 100 * ((SH-SL)/(SH+SL))
    'SH = sum of higher closes
    ' Sl = sum of lower closes
    'In this calculation higher/lower closes should be based on a predetermined look-back period, usually the 9 or 14 day look-back intervals.

    Public Overrides Function indChandeMomentumOscillator(ByVal nStartBar As Integer, ByVal nEndBar As Integer, ByVal nPeriods As Integer, ByRef afClose() As Single, ByRef afChandeMomentumOscillator() As Single) As Boolean
        ' compute the Chande Momentum Oscillator
        ' this is an oscillator designed by Peter Chande to indicate the direction and 
        ' momentum (ChandeMomentumOscillator = 100 * ((SH-SL)/(SH+SL)).
        ' 
        '   Input:  afClose    - Close array
        '           nStartBar  - start bar
        '           nEndBar    - end bar
        '           nPeriods   - periods
        ' Output:, afChandeMomentumOscillator - ChandeMomentumOscillator
        ' note:   invalid data saved as 0

        Dim sNativeStack As String = String.Empty
        Dim fSH, fSL As Single
        Dim afComp() As Single
        Dim asSign() As String
        Try
            Dim lI As Integer


            ' Preserve keeps caller values outside the computed bars, including bar nStartBar,
            ' which this loop never writes.
            ReDim Preserve afChandeMomentumOscillator(nEndBar)
            ReDim Preserve afComp(nEndBar)
            ReDim Preserve asSign(nEndBar)

            indChandeMomentumOscillator = False

            If nStartBar < 0 Or nStartBar > nEndBar Then Exit Function
            If nEndBar < 0 Then Exit Function
            If nEndBar > UBound(afClose) Then Exit Function
            If nPeriods < 0 Then Exit Function

            For lI = nStartBar + 1 To nEndBar

                If (afClose(lI) > afClose(lI - 1)) Then
                    afComp(lI) = afClose(lI) - afClose(lI - 1)
                    fSH = fSH + afComp(lI)
                    asSign(lI) = "UP"
                Else
                    afComp(lI) = afClose(lI - 1) - afClose(lI)
                    fSL = fSL + afComp(lI)
                    asSign(lI) = "DOWN"
                End If

                If (lI >= nStartBar + nPeriods) Then
                    ' asSign at nStartBar is never set in this call, so the first drop matches
                    ' neither branch and the window holds exactly nPeriods changes, bars nStartBar
                    ' + 1 to nStartBar + nPeriods.
                    If asSign(lI - nPeriods) = "UP" Then
                        fSH = fSH - afComp(lI - nPeriods)
                    ElseIf asSign(lI - nPeriods) = "DOWN" Then
                        fSL = fSL - afComp(lI - nPeriods)
                    End If

                    ' With no movement in the window the bar keeps its prior value. SH 6 and SL 2
                    ' give 100 * 4 / 8 = 50; results range from -100 to 100.
                    If fSH + fSL <> 0 Then
                        afChandeMomentumOscillator(lI) = 100 * ((fSH - fSL) / (fSH + fSL))
                    End If
                Else
                    afChandeMomentumOscillator(lI) = 0
                End If
            Next lI

            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Function

    Public Overrides Function indForecastOscillator(ByVal nStartBar As Integer, ByVal nEndBar As Integer, ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer, ByRef afClose() As Single, ByRef afForecastOscillator() As Single, ByRef afTrigger() As Single) As Boolean
        ' compute the Forecast Oscillator indicator, which is obtained as difference
        ' between the latest close price and the time series forecast, expressed in
        ' terms of percentage of the close (forecastOscillator = (close - tsf)/close*100).
        '
        '   Input: afClose   - Close array
        '          nStartBar - start bar
        '          nEndBar   - end bar
        '          nPeriods1  - periods
        '          nPeriods2  - periods of the trigger
        '
        ' Output: afForecastOscillator -  Forecast Oscillator indicator
        '         afTrigger -  Trigger indicator
        '
        ' note:   invalid data saved as 0

        Dim sNativeStack As String = String.Empty
        Dim afTimeSeriesForecast() As Single
        Try
            Dim lI As Integer
            Dim TimeSeriesForecast As CTimeSeriesForecast

            TimeSeriesForecast = New CTimeSeriesForecast

            ReDim Preserve afTimeSeriesForecast(nEndBar)
            ReDim Preserve afForecastOscillator(nEndBar)
            ReDim Preserve afTrigger(nEndBar)

            indForecastOscillator = False

            If nStartBar < 0 Or nStartBar > nEndBar Then Exit Function
            If nEndBar < 0 Then Exit Function
            If nEndBar > UBound(afClose) Then Exit Function
            If nPeriods1 < 0 Then Exit Function
            If nPeriods2 < 0 Then Exit Function

            If Not indTimeSeriesForecast(nStartBar, nEndBar, nPeriods1, afClose, afTimeSeriesForecast) Then
                indForecastOscillator = False
                Exit Function
            End If

            For lI = (nStartBar + 1) To nEndBar

                ' Bars up to nStartBar + nPeriods1 - 1 keep their preserved values.
                If lI > (nStartBar + nPeriods1 - 1) Then
                    If afClose(lI) <> 0 Then
                        ' The close is compared with the forecast made one bar earlier for this
                        ' bar: close 105 against 100 gives 5 * 100 / 105, about 4.76.
                        afForecastOscillator(lI) = (afClose(lI) - afTimeSeriesForecast(lI - 1)) * 100 / afClose(lI)
                    Else
                        afForecastOscillator(lI) = 0
                    End If
                End If

            Next lI

            ' The trigger's result is ignored; the call returns True either way.
            If Not indSimpleMovAvg(nStartBar + 1, nEndBar - (nStartBar + 1) + 1, afForecastOscillator, nPeriods2, afTrigger) Then
            End If

            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Function


    Public Overrides Function indKlingerOscillator(ByVal nStartBar As Integer, ByVal nEndBar As Integer, _
                                         ByVal nPeriods As Integer, ByRef afHigh() As Single, _
                                         ByRef afLow() As Single, ByRef afClose() As Single, _
                                         ByRef afVolume() As Single, _
                                         ByRef afKlingerOscillator() As Single, _
                                         ByRef afTrigger() As Single) As Boolean
        ' Klinger Oscillator intends to be a long-term indicator of money flow while remaining 
        ' sensitive enough to detect short-term fluctuations.
        ' 
        ' The Klinger Oscillator studies big picture money flow, but is sensitive enough to detect 
        ' short term fluctuations. By using price movement to help calculate volume, it discloses 
        ' long-term price trends.
        ' 
        ' In its standard form the Oscillator is created by first calculating trend, outputting a 
        ' +1 (yes) or -1 (no), if HLC/3 is greater than HLC of the previous day/3 or smaller.
        ' Secondly, the 'Volume Force' is calculated, basically substituted volume for an 
        ' approximation of volume flow.
        '
        ' Volume Force = volume x Abs(2 x (DM / CM) - 1) x Trend x 100
        ' Klinger Oscillator = EMA (VF, 34) -   EMA(VF, 55)
        ' Trigger = EMA (Klinger, nPeriods)
        '
        ' In practice, Klinger Oscillator maintains the signal line and compares it to the Oscillator 
        ' to identify trends.
        ' 
        '   Input: nStartBar   - start bar
        '          nEndBar     - end bar
        '          nPeriods    - periods to calculate trigger
        '          afHigh()  - Hight Array
        '          afLow()   - Low
        '          afClose() - Array
        '          afVolume() - array
        ' Output: afKlingerOscillator - array
        '         afTrigger - array

        Dim sNativeStack As String = String.Empty
        Dim afHLC() As Single
        Dim anTrend() As Integer    ' 0 for first, 1 if HLC > HLC prev else -1
        Dim afDM() As Single        ' High - Low of the day
        Dim afSumDM() As Single     ' Cummulative DM for trend
        Dim afVF() As Single        ' Volume Force
        Dim afEMA34() As Single     ' EMA 34 of Volume force
        Dim afEMA55() As Single     ' EMA 55 of Volume force   
        Try
            Dim lI As Integer

            ReDim Preserve afHLC(nEndBar)
            ReDim Preserve anTrend(nEndBar)
            ReDim Preserve afDM(nEndBar)
            ReDim Preserve afSumDM(nEndBar)
            ReDim Preserve afVF(nEndBar)
            ReDim Preserve afEMA34(nEndBar)
            ReDim Preserve afEMA55(nEndBar)
            ReDim Preserve afKlingerOscillator(nEndBar)
            ReDim Preserve afTrigger(nEndBar)

            indKlingerOscillator = False

            If nStartBar < 0 Or nStartBar > nEndBar Then Exit Function
            If nEndBar < 0 Then Exit Function
            ' afLow, afClose and afVolume must reach the same last index as afHigh.
            If nEndBar > UBound(afHigh) Then Exit Function
            If nPeriods < 0 Then Exit Function


            For lI = nStartBar + 1 To nEndBar
                ' Calculate Trend for the Date, Need for the Volume force calculation
                '
                afHLC(lI) = afHigh(lI) + afLow(lI) + afClose(lI)
                ' H + L + C is not divided by 3, which does not change the comparison. afHLC and
                ' anTrend at nStartBar are never filled in this call, so the first bar compares
                ' against 0.
                If (afHLC(lI) > afHLC(lI - 1)) Then
                    anTrend(lI) = 1
                ElseIf (afHLC(lI) < afHLC(lI - 1)) Then
                    anTrend(lI) = -1
                Else
                    ' Equal values carry the previous trend forward.
                    anTrend(lI) = anTrend(lI - 1)
                End If

                ' Calculate Dm for the Date.  The Cumulative DM shows trend.
                '
                afDM(lI) = afHigh(lI) - afLow(lI)
                ' A trend change restarts the cumulative range from the previous and current bars;
                ' otherwise it grows by this bar's range.
                If (anTrend(lI) <> anTrend(lI - 1)) Then
                    afSumDM(lI) = afDM(lI) + afDM(lI - 1)
                ElseIf (anTrend(lI) = anTrend(lI - 1)) Then
                    afSumDM(lI) = afSumDM(lI - 1) + afDM(lI)
                End If

                ' Calculate volume for the date and we have the long-term money flow VF
                '
                If afSumDM(lI) = 0 Then
                Else
                    ' Volume 1000, range 2 and cumulative range 8 give |2 * 0.25 - 1| = 0.5, so
                    ' 1000 * 0.5 * 1 * 100 = 50000. A zero cumulative range leaves VF at 0.
                    afVF(lI) = afVolume(lI) * Math.Abs((2 * (afDM(lI) / afSumDM(lI)) - 1)) * anTrend(lI) * 100
                End If

            Next lI

            'Make EMA34 and EMA55 of the volume force
            If indExpMovAvg(nStartBar + 1, nEndBar - (nStartBar + 1) + 1, afVF, 34, afEMA34) And _
                indExpMovAvg(nStartBar + 1, nEndBar - (nStartBar + 1) + 1, afVF, 55, afEMA55) = True Then
                ' Reached only when both averages succeed; And evaluates both calls.
                For lI = nStartBar + 1 To nEndBar
                    'EMA34 - EMA55
                    afKlingerOscillator(lI) = afEMA34(lI) - afEMA55(lI)
                Next
                ' The trigger's result is ignored; nPeriods is used only here.
                If indExpMovAvg(nStartBar + 1, nEndBar - (nStartBar + 1) + 1, afKlingerOscillator, nPeriods, afTrigger) = True Then
                End If
                Return True
            Else
                indKlingerOscillator = False
                Exit Function

            End If

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Function

    Public Overrides Function indTimeSeriesForecast(ByVal nStartBar As Integer, ByVal nEndBar As Integer, ByVal nPeriods As Integer, ByRef afClose() As Single, ByRef afTimeSeriesForecast() As Single) As Boolean
        ' compute the time series forecast. The predictor uses the linear regression equation
        ' which computes y of the next bar. Time series would be calculated as
        '
        ' LinRegSlope(1) (of all the available past data) + intercept
        '
        ' To compute the intercept we use the line equation: y = mx + q,
        ' hence q = y - mx; as y, we put the lastly observed y value, thus
        ' slope*x(lI) (lI = last index).
        '
        ' To compute q at each point we use as provisional condition for
        ' the intercept slope*x(lI), meaning that we put at each evaluation
        ' y = TSF(lI-1), eventually set to Close(lI-1) if TSF is not avaliable;
        ' (TSF(lI-1) = m*x(lI-1) + q => q = TSF(lI-1) - m*x(lI-1) => q = m*x(lI) +
        ' Close(lI-1) - m*x(lI-1) with Close(lI-1) = mx(lI-1)) because y = mx+q
        ' with y = Close(lI-1); since from the first observation it is possible
        ' to extract the q, for sure the first TSF is Close(1).
        '
        ' If we would perform a second iteration, computing the time series on
        ' the forecasted TSF:
        '
        ' Close(2) = m*1 + q, q = TSF(1) - m*x(1); the TSF(2) = m*2 + q =
        ' m*2 + TSF(1) - m*x(1) = m + TSF(1); so setting to close the TSF
        ' at each evaluation, we solve to know the exact y (=TSF) value, while
        ' this procedure enhances to forecast the TSF as a linear extrapolation
        ' of the TSF of the previous iteration.
        '
        '   Input: nStartBar  - start bar
        '          nEndBar    - end bar
        '          nPeriods   - periods
        '          afClose    - close array
        ' Output: afTimeSeriesForecast - Time Series values

        Dim sNativeStack As String = String.Empty
        Dim afLinRegIntercept() As Single
        Dim afLinRegCoeff() As Single
        Try
            Dim lI As Integer
            Dim nTotalRec As Integer

            nTotalRec = nEndBar - nStartBar + 1

            ReDim Preserve afTimeSeriesForecast(nEndBar)
            ReDim Preserve afLinRegIntercept(nEndBar)
            ReDim Preserve afLinRegCoeff(nEndBar)

            indTimeSeriesForecast = False

            If nStartBar < 0 Or nStartBar > nEndBar Then Exit Function
            If nEndBar < 0 Then Exit Function
            If nEndBar > UBound(afClose) Then Exit Function
            If nPeriods < 0 Then Exit Function


            ' The fitted-line output of indLinearRegressionSlope lands in afLinRegIntercept, so
            ' that array holds the line's value at each bar rather than an intercept.
            If indLinearRegressionSlope(nStartBar, nTotalRec, nPeriods, afClose, afLinRegCoeff, afLinRegIntercept) Then
                For lI = nStartBar To nEndBar
                    ' The line's value at bar lI plus one slope is the line extended one bar
                    ' ahead: fitted 50 with slope 2 at bar 10 forecasts 52 for bar 11. Bars before
                    ' a full window have both values 0, so their forecast is 0.
                    afTimeSeriesForecast(lI) = afLinRegIntercept(lI) + afLinRegCoeff(lI)
                Next
                Return True
            Else
                indTimeSeriesForecast = False
                Exit Function
            End If

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Function
#End Region ' Other indicators

#Region " Intercomm Indicators "


    Public Function SeasonalityPerDay(ByVal oDP As CNSDPBase, ByVal oDPReference As CNSDPBase, ByVal nStartYear As Integer, ByVal nEndYear As Integer, ByRef afSeasonalityPerDay() As Single) As Boolean
        Dim sNativeStack As String = String.Empty
        Dim afSeasonalityPerDayReference() As Single
        Try
            Dim nRet As Boolean

            '-------------------------------------------------------------------------
            'Error Checks

            If oDP.NumRec <= 1 Then
                SeasonalityPerDay = False
                Exit Function
            End If
            If oDPReference.NumRec <= 1 Then
                SeasonalityPerDay = False
                Exit Function
            End If

            '-------------------------------------------------------------------------
            'Make sure the years coincide and find the minimum year
            If nStartYear < Math.Max(oDP.Date(0).Year, oDPReference.Date(0).Year) Then
                nStartYear = Math.Max(oDP.Date(0).Year, oDPReference.Date(0).Year)
            End If
            If nEndYear > Math.Min(oDP.Date(oDP.NumRec - 1).Year, oDPReference.Date(oDPReference.NumRec - 1).Year) Then
                nEndYear = Math.Min(oDP.Date(oDP.NumRec - 1).Year, oDPReference.Date(oDPReference.NumRec - 1).Year)
            End If


            '------------------------------------------------------------------------- 
            'For the moment, one fixed calendar for the period is used

            'Get seasonality for both stock and for reference data
            nRet = SeasonalityPerDay(oDP, nStartYear, nEndYear, afSeasonalityPerDay) _
                AndAlso SeasonalityPerDay(oDPReference, nStartYear, nEndYear, afSeasonalityPerDayReference)

            ' Subtracting the reference gives the stock's seasonality relative to it: 1.2 against
            ' 0.5 gives 0.7. Only the shorter length is compared, so extra entries in
            ' afSeasonalityPerDay stay unchanged.
            If nRet Then
                For lI As Integer = 0 To Math.Min(afSeasonalityPerDay.Length, afSeasonalityPerDayReference.Length) - 1
                    afSeasonalityPerDay(lI) = afSeasonalityPerDay(lI) - afSeasonalityPerDayReference(lI)
                Next
            End If
            ' Returns the result of the two per-series calls.
            SeasonalityPerDay = nRet
            Exit Function

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            Exit Function
        End Try

    End Function

#End Region ' Intercomm Indicators
End Class ' CIndicatorLib
