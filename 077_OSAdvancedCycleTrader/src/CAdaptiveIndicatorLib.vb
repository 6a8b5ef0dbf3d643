' Computes cycle-adaptive ADX, CCI, EMA, EMA deviation, RSI and TRIX series over records lStartRec
' through lStartRec + lNumRec - 1. Each public method resizes its outputs up to that last index
' and calls the shared CalculatePeriod to get a per-bar cycle length from a price series. It then
' runs recursive smoothing whose factor, 2/(period+1), changes bar by bar with that length. Every
' method returns False for a non-positive count or when CalculatePeriod rejects its inputs; in the
' latter case the outputs are already resized and hold zeros.
Imports EldeLin

Public Class CAdaptiveIndicatorLib

    'Adaptive Average Directional Movement
    Public Function indAdaptADX(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal nMinPer As Integer, ByVal nMaxPer As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afAdaptADX() As Single, ByRef afAdaptADXR() As Single, ByRef afAdaptPlusDIp() As Single, ByRef afAdaptMinusDIp() As Single) As Boolean
        If lNumRec <= 0 Then Return False

        ReDim afAdaptADX(lStartRec + lNumRec - 1)
        ReDim afAdaptPlusDIp(lStartRec + lNumRec - 1)
        ReDim afAdaptMinusDIp(lStartRec + lNumRec - 1)
        ReDim afAdaptADXR(lStartRec + lNumRec - 1)

        Dim afPeriod() As Single
        If CalculatePeriod(afClose, nMinPer, nMaxPer, lStartRec, lNumRec, afPeriod) = False Then Return False

        Dim f2PerK As Single, fDiffP As Single, fDiffM As Single
        Dim f2P As Double, f2M As Double, f2DX As Double
        Dim fTR As Double
        Dim fPrevDIp As Double, fPrevDIm As Double, fPrevTR As Double, fPrevDX As Double
        For lIdx As Integer = Math.Max(lStartRec, 1) To lStartRec + lNumRec - 1
            ' With period 6 the factor is 2/7, about 0.286, so the new value weighs 28.6% and the
            ' previous smoothed value 71.4%.
            f2PerK = 2.0 / (afPeriod(lIdx) + 1)
            fDiffP = afHigh(lIdx) - afHigh(lIdx - 1)
            fDiffM = afLow(lIdx - 1) - afLow(lIdx)
            ' Only the larger move survives, floored at zero. For example, high 10 to 12 gives
            ' fDiffP 2 and low 9 to 8.5 gives fDiffM 0.5, so fDiffP stays 2 and fDiffM becomes 0.
            ' A tie keeps only the downward move.
            If fDiffP > fDiffM Then
                fDiffM = 0
                fDiffP = Math.Max(fDiffP, 0)
            Else
                fDiffP = 0
                fDiffM = Math.Max(fDiffM, 0)
            End If

            f2P = f2PerK * fDiffP + (1 - f2PerK) * fPrevDIp
            f2M = f2PerK * fDiffM + (1 - f2PerK) * fPrevDIm
            fTR = f2PerK * (Math.Max(afHigh(lIdx), afClose(lIdx - 1)) - Math.Min(afLow(lIdx), afClose(lIdx - 1))) + (1 - f2PerK) * fPrevTR

            ' When both smoothed moves are zero, DX repeats its previous value instead of dividing
            ' by zero.
            If f2P + f2M > 0 Then
                f2DX = f2PerK * (Math.Abs(f2P - f2M) / (f2P + f2M)) + (1 - f2PerK) * fPrevDX
            Else
                f2DX = fPrevDX
            End If

            If fTR > 0 Then
                afAdaptMinusDIp(lIdx) = 100 * CSng(f2M / fTR)
                afAdaptPlusDIp(lIdx) = 100 * CSng(f2P / fTR)
            Else
                afAdaptMinusDIp(lIdx) = 0
                afAdaptPlusDIp(lIdx) = 0
            End If
            afAdaptADX(lIdx) = 100 * CSng(f2DX)
            ' ADXR averages the current ADX with the ADX one adaptive period back. That index uses
            ' the period rounded by CInt and is floored at 0; bars before the loop start read as
            ' zero.
            afAdaptADXR(lIdx) = CSng(0.5 * (afAdaptADX(lIdx) + afAdaptADX(Math.Max(lIdx - CInt(afPeriod(lIdx)), 0))))

            fPrevDX = f2DX
            fPrevDIp = f2P
            fPrevDIm = f2M
            fPrevTR = fTR
        Next lIdx

        Return True
    End Function

    'Adaptive Commodity Channel Index
    Public Function indAdaptCCI(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal nMinPer As Integer, ByVal nMaxPer As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afAdaptCCI() As Single) As Boolean
        If lNumRec <= 0 Then Return False

        ReDim afAdaptCCI(lStartRec + lNumRec - 1)

        Dim afPeriod() As Single
        If CalculatePeriod(afClose, nMinPer, nMaxPer, lStartRec, lNumRec, afPeriod) = False Then Return False

        Dim fPrevEMA As Double, fPrevEMADev As Double
        Dim f2PerK As Single, fTP As Single
        Dim f2EMA As Double, f2EMADev As Double
        For lIdx As Integer = lStartRec To lStartRec + lNumRec - 1
            f2PerK = 2.0 / (afPeriod(lIdx) + 1)
            ' The EMA and the mean deviation of typical price both start at zero, and a zero
            ' deviation yields 0 instead of a division.
            fTP = (afHigh(lIdx) + afLow(lIdx) + afClose(lIdx)) / 3.0
            f2EMA = f2PerK * fTP + (1 - f2PerK) * fPrevEMA
            f2EMADev = f2PerK * Math.Abs(fTP - f2EMA) + (1 - f2PerK) * fPrevEMADev
            If f2EMADev > 0 Then
                afAdaptCCI(lIdx) = CSng((fTP - f2EMA) / (0.015 * f2EMADev))
            Else
                afAdaptCCI(lIdx) = 0
            End If
            fPrevEMA = f2EMA
            fPrevEMADev = f2EMADev
        Next lIdx

        Return True
    End Function

    'Adaptive Exponential Moving Average
    Public Function indAdaptExpMovAvg(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal nMinPer As Integer, ByVal nMaxPer As Integer, ByRef afData() As Single, ByRef afAdaptExpMovAvg() As Single) As Boolean
        If lNumRec <= 0 Then Return False

        ReDim afAdaptExpMovAvg(lStartRec + lNumRec - 1)

        Dim f2PerK As Single, fPrevEMA As Double
        Dim f2EMA As Double
        ' Seeding with the first input makes the first output equal that input.
        fPrevEMA = afData(lStartRec)

        Dim afPeriod() As Single
        If CalculatePeriod(afData, nMinPer, nMaxPer, lStartRec, lNumRec, afPeriod) = False Then Return False

        For lIdx As Integer = lStartRec To lStartRec + lNumRec - 1
            f2PerK = 2.0 / (afPeriod(lIdx) + 1)
            f2EMA = f2PerK * afData(lIdx) + (1 - f2PerK) * fPrevEMA
            afAdaptExpMovAvg(lIdx) = CSng(f2EMA)

            fPrevEMA = f2EMA
        Next lIdx

        Return True
    End Function

    'Adaptation of Exponential Moving Average Envelope
    Public Function indAdaptDev(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afData() As Single, ByRef afEMA() As Single, ByVal nMinPer As Integer, ByVal nMaxPer As Integer, ByRef afStdDev() As Single) As Boolean
        ' Smooths the absolute gap between afData and afEMA bar by bar, seeded with the first gap,
        ' so afEMA must cover the same records. The period comes from afData.
        If nNumRec <= 0 Then Return False

        ReDim afStdDev(nStartRec + nNumRec - 1)

        Dim f2PerK As Single, fPrevDev As Double
        Dim f2Dev As Double
        fPrevDev = Math.Abs(afData(nStartRec) - afEMA(nStartRec))

        Dim afPeriod() As Single
        If CalculatePeriod(afData, nMinPer, nMaxPer, nStartRec, nNumRec, afPeriod) = False Then Return False

        For lIdx As Integer = nStartRec To nStartRec + nNumRec - 1
            f2PerK = 2.0 / (afPeriod(lIdx) + 1)
            f2Dev = f2PerK * Math.Abs(afData(lIdx) - afEMA(lIdx)) + (1 - f2PerK) * fPrevDev
            afStdDev(lIdx) = CSng(f2Dev)

            fPrevDev = Math.Abs(f2Dev)
        Next lIdx

        Return True
    End Function

    'Adaptive Relative Strength Index
    Public Function indAdaptRelStrengthIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal nMinPer As Integer, ByVal nMaxPer As Integer, ByRef afClose() As Single, ByRef afAdaptRSI() As Single) As Boolean
        If lNumRec <= 0 Then Return False

        ReDim afAdaptRSI(lStartRec + lNumRec - 1)

        Dim afPeriod() As Single
        If CalculatePeriod(afClose, nMinPer, nMaxPer, lStartRec, lNumRec, afPeriod) = False Then Return False

        Dim f2PerK As Single, fPrevUp As Double, fPrevDown As Double
        Dim f2Up As Double, f2Down As Double
        For lIdx As Integer = Math.Max(lStartRec, 1) To lStartRec + lNumRec - 1
            f2PerK = 2.0 / (afPeriod(lIdx) + 1)
            ' Gains and losses from close to close are smoothed separately from zero; a smoothed
            ' gain of 0.6 and loss of 0.2 give 100*0.6/0.8 = 75.
            f2Up = f2PerK * Math.Max(afClose(lIdx) - afClose(lIdx - 1), 0) + (1 - f2PerK) * fPrevUp
            f2Down = f2PerK * Math.Max(afClose(lIdx - 1) - afClose(lIdx), 0) + (1 - f2PerK) * fPrevDown
            If f2Up + f2Down > 0 Then
                afAdaptRSI(lIdx) = CSng(100 * f2Up / (f2Up + f2Down))
            Else
                ' On flat prices both are zero and the previous output is repeated; at the first
                ' loop bar that is the zero left by ReDim.
                afAdaptRSI(lIdx) = afAdaptRSI(lIdx - 1)
            End If

            fPrevUp = f2Up
            fPrevDown = f2Down
        Next lIdx

        Return True
    End Function

    'Adaptive Triple EMA oscillator
    Public Function indAdaptTrix(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal nMinPer As Integer, ByVal nMaxPer As Integer, ByRef afClose() As Single, ByRef afTrix() As Single) As Boolean
        If lNumRec <= 0 Then Return False

        ReDim afTrix(lStartRec + lNumRec - 1)

        Dim f2PerK As Single
        Dim f21EMA As Double, f22EMA As Double, f23EMA As Double
        Dim fPrev1EMA As Double, fPrev2EMA As Double, fPrev3EMA As Double
        ' All three stages are seeded with the first close, so the first output is 0 whenever that
        ' close is positive.
        fPrev1EMA = afClose(lStartRec)
        fPrev2EMA = afClose(lStartRec)
        fPrev3EMA = afClose(lStartRec)

        Dim afPeriod() As Single
        If CalculatePeriod(afClose, nMinPer, nMaxPer, lStartRec, lNumRec, afPeriod) = False Then Return False

        For lIdx As Integer = lStartRec To lStartRec + lNumRec - 1
            f2PerK = 2.0 / (afPeriod(lIdx) + 1)
            f21EMA = f2PerK * afClose(lIdx) + (1 - f2PerK) * fPrev1EMA
            f22EMA = f2PerK * f21EMA + (1 - f2PerK) * fPrev2EMA
            f23EMA = f2PerK * f22EMA + (1 - f2PerK) * fPrev3EMA
            ' Output is the percent change of the third stage against its previous value, and a
            ' non-positive previous value yields 0.
            If fPrev3EMA > 0 Then
                afTrix(lIdx) = 100 * CSng(f23EMA / fPrev3EMA - 1)
            Else
                afTrix(lIdx) = 0
            End If

            fPrev1EMA = f21EMA
            fPrev2EMA = f22EMA
            fPrev3EMA = f23EMA
        Next lIdx

        Return True
    End Function

    ''' <summary>
    ''' Writes a cycle length per bar to afPer, clamped to nMinPeriods..nMaxPeriods from index 6 on.
    ''' The local Double arrays start at zero, so every recursion begins from zero state, and
    ''' lookbacks of up to six bars before the first computed bar read zeros.
    ''' </summary>
    Private Shared Function CalculatePeriod(ByVal afData() As Single, ByVal nMinPeriods As Integer, ByVal nMaxPeriods As Integer, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afPer() As Single) As Boolean
        Dim lLastRec As Integer = lStartRec + lNumRec - 1
        Dim afSmooth(lLastRec) As Double
        Dim afDetrender(lLastRec) As Double
        Dim afI1(lLastRec) As Double
        Dim afI2(lLastRec) As Double
        Dim afJI(lLastRec) As Double
        Dim afQ1(lLastRec) As Double
        Dim afQ2(lLastRec) As Double
        Dim afJQ(lLastRec) As Double
        Dim afRe(lLastRec) As Double
        Dim afIm(lLastRec) As Double
        Dim afPeriod(lLastRec) As Double
        ReDim afPer(lLastRec)
        Dim fRe1 As Double, fRe2 As Double, fIm1 As Double, fIm2 As Double
        Dim lIdx As Integer

        If nMinPeriods < 2 Then Return False
        If nMaxPeriods < 3 Then Return False
        ' The last record must be index 6 or later because the filters reach six bars back. Bars
        ' lStartRec through 5 get a placeholder period of 6, which may lie outside the min/max
        ' range, and index 6 is overwritten by the loop.
        If lLastRec < 6 Then Return False
        If lStartRec < 6 Then
            For lIdx = lStartRec To 6
                afPer(lIdx) = 6
            Next lIdx
        End If

        For lIdx = Math.Max(lStartRec, 6) To lLastRec
            'Compute price and smooth it
            afSmooth(lIdx) = (4 * afData(lIdx) + 3 * afData(lIdx - 1) + 2 * afData(lIdx - 2) + afData(lIdx - 3)) / 10
            ' The gain uses the previous bar's period, which is 0 at the first computed bar, so it
            ' starts at 0.332.
            afDetrender(lIdx) = (0.25 * afSmooth(lIdx) + 0.75 * afSmooth(lIdx - 2) - 0.75 * afSmooth(lIdx - 4) - 0.25 * afSmooth(lIdx - 6)) * (0.046 * afPeriod(lIdx - 1) + 0.332)

            'Compute Hilbert transform
            afQ1(lIdx) = (0.25 * afDetrender(lIdx) + 0.75 * afDetrender(lIdx - 2) - 0.75 * afDetrender(lIdx - 4) - 0.25 * afDetrender(lIdx - 6)) * (0.046 * afPeriod(lIdx - 1) + 0.332)
            afI1(lIdx) = afDetrender(lIdx - 3)

            'Advance the phase of the I and Q components
            afJI(lIdx) = 0.25 * afI1(lIdx) + 0.75 * afI1(lIdx - 2) - 0.75 * afI1(lIdx - 4) - 0.25 * afI1(lIdx - 6)
            afJQ(lIdx) = 0.25 * afQ1(lIdx) + 0.75 * afQ1(lIdx - 2) - 0.75 * afQ1(lIdx - 4) - 0.25 * afQ1(lIdx - 6)

            'Phasor addition and smoothing of I and Q components
            afI2(lIdx) = afI1(lIdx) - afJQ(lIdx)
            afQ2(lIdx) = afQ1(lIdx) + afJI(lIdx)
            afI2(lIdx) = 0.15 * afI2(lIdx) + 0.85 * afI2(lIdx - 1)
            afQ2(lIdx) = 0.15 * afQ2(lIdx) + 0.85 * afQ2(lIdx - 1)

            'Compute the phasor (Re, Im) from the in-phase and quadrature components
            fRe1 = afI2(lIdx) * afI2(lIdx - 1)
            fRe2 = afI2(lIdx) * afQ2(lIdx - 1)
            fIm1 = afQ2(lIdx) * afQ2(lIdx - 1)
            fIm2 = afQ2(lIdx) * afI2(lIdx - 1)
            afRe(lIdx) = fRe1 + fIm1
            afIm(lIdx) = fRe2 - fIm2
            afRe(lIdx) = 0.2 * afRe(lIdx) + 0.8 * afRe(lIdx - 1)
            afIm(lIdx) = 0.2 * afIm(lIdx) + 0.8 * afIm(lIdx - 1)

            ' If either component is zero, afPeriod keeps its initial zero and only the limits
            ' below set it.
            If afIm(lIdx) <> 0 And afRe(lIdx) <> 0 Then
                afPeriod(lIdx) = 6.28 / Math.Atan(afIm(lIdx) / afRe(lIdx))
            End If

            'Limit rate of change to 150%
            If afPeriod(lIdx) > 1.5 * afPeriod(lIdx - 1) Then afPeriod(lIdx) = 1.5 * afPeriod(lIdx - 1)
            ' Both rate limits are relative to the previous estimate; when that is zero, as at the
            ' first bar, they force zero and only the minimum clamp lifts it.
            If afPeriod(lIdx) < 0.67 * afPeriod(lIdx - 1) Then afPeriod(lIdx) = 0.67 * afPeriod(lIdx - 1)

            'Restrict period range
            If afPeriod(lIdx) < nMinPeriods Then afPeriod(lIdx) = nMinPeriods
            If afPeriod(lIdx) > nMaxPeriods Then afPeriod(lIdx) = nMaxPeriods

            'Final smoothing
            afPeriod(lIdx) = 0.2 * afPeriod(lIdx) + 0.8 * afPeriod(lIdx - 1)
            ' With a minimum of 6 at the first bar, the value is clamped to 6 and smoothed to
            ' 0.2*6 + 0.8*0 = 1.2, which is raised back to 6 here. afPeriod keeps 1.2 for the next
            ' bar.
            afPer(lIdx) = Math.Min(CSng(nMaxPeriods), Math.Max(CSng(nMinPeriods), CSng(afPeriod(lIdx))))
        Next lIdx

        Return True
    End Function

End Class
