' Implements the indicator math behind the ind*CPP entry points, plus a date-aligned close lookup
' and a generic array copy. Each entry point checks its counts and copies its inputs out of the
' caller's arrays with Slice. It then computes into new arrays through shared helpers such as SMA,
' EMA, Highest, Lowest, AccumDist, CCI and RateOfChange, and copies the results back with Store.
' All inputs are copied before any Store, so an output may share a Single array with an input. A
' rejected call returns before Store, so its outputs keep whatever they held.
Option Explicit On

''' <summary>
''' Shared state of the indicator library and the ind*CPP routines CIndicatorLib calls. Each
''' routine takes the first element of every series by reference, as the callers pass
''' afData(lStartRec), and reads or writes nNumRec elements from there, so index 0 below is the
''' caller's lStartRec. Bars before a full window get 0. A nonzero result means success.
''' </summary>
Friend Module modMain

    ''' <summary>
    ''' Single.MinValue, the most negative finite Single. GetClose writes it for bars the other
    ''' symbol lacks, and EMA passes it through as a gap instead of averaging it.
    ''' </summary>
    Private Const FLT_FLOOR As Single = -3.4028235E+38!

    ' The product authorization that CIndicatorLib.Initialize fills.
    Friend goSecurity As New CSecurity

    ''' <summary>
    ''' Nothing in gives Nothing out. Array.Clone makes a shallow copy: for value types such as
    ''' Single the copy is independent of the source, while reference elements are shared.
    ''' </summary>
    Friend Function CopyArray(Of T)(ByVal aData() As T) As T()
        If aData Is Nothing Then Return Nothing
        Return CType(aData.Clone(), T())
    End Function

    ''' <summary>
    ''' Closes of another symbol at oDP's periodicity, one per bar of oDP matched by date.
    ''' Bars the symbol lacks get FLT_FLOOR. Nothing when the symbol has no data.
    ''' </summary>
    Friend Function GetClose(ByVal oDP As CNSDPBase, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String) As Single()
        ' The other symbol is requested at oDP's own periodicity and compression, with its type
        ' left unset, so its bars can be matched to oDP's by date.
        Dim oSymbol As CNSDPBase = oDP.GetDPEx(sSymbol, sCountry, sExchange, enuSymbolType.enuSymbolTypeNotSet, oDP.Periodicity, oDP.Compression)
        ' OrElse stops at the Nothing test, so NumRec is never read on a missing symbol. An empty
        ' oDP also returns Nothing rather than an empty array.
        If oSymbol Is Nothing OrElse oSymbol.NumRec <= 0 OrElse oDP.NumRec <= 0 Then Return Nothing

        ' The array is sized by oDP, not by the other symbol, so afClose(i) belongs to oDP's bar i
        ' whatever the other symbol's record count.
        Dim afClose(oDP.NumRec - 1) As Single
        For i As Integer = 0 To oDP.NumRec - 1
            Dim nRec As Integer = oSymbol.FindRecordByDate(oDP.Date(i))
            ' A negative record number means no matching date. Example: oDP dated d0, d1, d2, with
            ' the symbol lacking d1, gives {Close at d0, FLT_FLOOR, Close at d2}.
            afClose(i) = If(nRec < 0, FLT_FLOOR, oSymbol.Close(nRec))
        Next
        Return afClose
    End Function

#Region "Slices"
    ''' <summary>
    ''' Copies the nNumRec values that follow fFirst in memory into a new array. Unsafe.Add does no
    ''' bounds check, so the caller must make sure that many elements exist from fFirst on.
    ''' </summary>
    Private Function Slice(ByRef fFirst As Single, ByVal nNumRec As Integer) As Single()
        Dim af(nNumRec - 1) As Single
        For i As Integer = 0 To nNumRec - 1
            af(i) = System.Runtime.CompilerServices.Unsafe.Add(fFirst, i)
        Next
        Return af
    End Function

    ''' <summary>
    ''' Writes af.Length values from fFirst on. Every caller here passes an array of nNumRec
    ''' elements, matching what Slice read.
    ''' </summary>
    Private Sub Store(ByVal af() As Single, ByRef fFirst As Single)
        For i As Integer = 0 To af.Length - 1
            System.Runtime.CompilerServices.Unsafe.Add(fFirst, i) = af(i)
        Next
    End Sub

    ''' <summary>
    ''' Keeps a running Double sum: each bar adds its value and, once the window is full, drops the
    ''' value nPeriods back. Example: 1, 2, 3, 4 with nPeriods 3 gives 0, 0, 2, 3 (sums 6 and 9). If
    ''' nPeriods exceeds the length, every output is 0.
    ''' </summary>
    Private Function SMA(ByVal afData() As Single, ByVal nPeriods As Integer) As Single()
        Dim afOut(afData.Length - 1) As Single
        Dim dSum As Double
        For i As Integer = 0 To afData.Length - 1
            dSum += afData(i)
            If i >= nPeriods Then dSum -= afData(i - nPeriods)
            If i >= nPeriods - 1 Then afOut(i) = CSng(dSum / nPeriods)
        Next
        Return afOut
    End Function

    ' Seeded with the first value; k = 2 / (n + 1). FLT_FLOOR inputs stay FLT_FLOOR and are skipped.
    Private Function EMA(ByVal afData() As Single, ByVal nPeriods As Integer) As Single()
        Dim afOut(afData.Length - 1) As Single
        Dim dK As Double = 2.0 / (nPeriods + 1)
        Dim dEMA As Double, bSeeded As Boolean
        For i As Integer = 0 To afData.Length - 1
            If afData(i) = FLT_FLOOR Then
                afOut(i) = FLT_FLOOR
            Else
                ' In a single-line If, both statements after Else belong to it, so the first value
                ' that is not FLT_FLOOR seeds the average and sets bSeeded. Example: nPeriods 3
                ' gives k = 0.5, and 10, 12 yields 10, 11.
                If bSeeded Then dEMA += dK * (afData(i) - dEMA) Else dEMA = afData(i) : bSeeded = True
                afOut(i) = CSng(dEMA)
            End If
        Next
        Return afOut
    End Function

    ''' <summary>
    ''' Starts from af(nEnd) and scans the nPeriods - 1 bars before it, so nEnd must be at least
    ''' nPeriods - 1. With nPeriods 1 the loop is empty and af(nEnd) is returned; Lowest works the
    ''' same way.
    ''' </summary>
    Private Function Highest(ByVal af() As Single, ByVal nEnd As Integer, ByVal nPeriods As Integer) As Single
        Dim f As Single = af(nEnd)
        For j As Integer = nEnd - nPeriods + 1 To nEnd - 1
            If af(j) > f Then f = af(j)
        Next
        Return f
    End Function

    Private Function Lowest(ByVal af() As Single, ByVal nEnd As Integer, ByVal nPeriods As Integer) As Single
        Dim f As Single = af(nEnd)
        For j As Integer = nEnd - nPeriods + 1 To nEnd - 1
            If af(j) < f Then f = af(j)
        Next
        Return f
    End Function

    Private Function AccumDist(ByVal afH() As Single, ByVal afL() As Single, ByVal afC() As Single, ByVal afV() As Single) As Single()
        Dim afOut(afC.Length - 1) As Single
        Dim dAD As Double
        For i As Integer = 0 To afC.Length - 1
            ' A bar with H = L adds nothing, which avoids a division by zero, but the bar still
            ' repeats the running total. Example: H 10, L 8, C 9.5, V 100 adds (1.5 - 0.5) / 2 *
            ' 100 = 50.
            If afH(i) <> afL(i) Then dAD += ((afC(i) - afL(i)) - (afH(i) - afC(i))) / (afH(i) - afL(i)) * afV(i)
            afOut(i) = CSng(dAD)
        Next
        Return afOut
    End Function

    Private Function CCI(ByVal afH() As Single, ByVal afL() As Single, ByVal afC() As Single, ByVal nPeriods As Integer) As Single()
        Dim n As Integer = afC.Length
        Dim afTP(n - 1) As Single, afOut(n - 1) As Single
        For i As Integer = 0 To n - 1
            afTP(i) = (afH(i) + afL(i) + afC(i)) / 3
        Next
        Dim afAvg() As Single = SMA(afTP, nPeriods)
        For i As Integer = nPeriods - 1 To n - 1
            Dim dDev As Double = 0
            For j As Integer = i - nPeriods + 1 To i
                ' The deviation of every bar in the window is measured from the window's own
                ' average afAvg(i), not from each bar's own average.
                dDev += Math.Abs(afTP(j) - afAvg(i))
            Next
            dDev /= nPeriods
            ' A window with zero mean deviation, where all typical prices are equal, leaves the
            ' output at 0.
            If dDev <> 0 Then afOut(i) = CSng((afTP(i) - afAvg(i)) / (0.015 * dDev))
        Next
        Return afOut
    End Function
#End Region

#Region "Moving averages"
    Friend Function indSimpleMovAvgCPP(ByRef fData As Single, ByVal nPeriods As Integer, ByRef fMovAvg As Single, ByVal nNumRec As Integer) As Integer
        If nNumRec <= 0 Or nPeriods <= 0 Then Return 0
        Store(SMA(Slice(fData, nNumRec), nPeriods), fMovAvg)
        Return 1
    End Function

    Friend Function indExpMovAvgCPP(ByRef fData As Single, ByVal nPeriods As Integer, ByRef fExpMovAvg As Single, ByVal nNumRec As Integer) As Integer
        If nNumRec <= 0 Or nPeriods <= 0 Then Return 0
        Store(EMA(Slice(fData, nNumRec), nPeriods), fExpMovAvg)
        Return 1
    End Function

    ' Weights 1 for the oldest bar up to nPeriods for the newest.
    Friend Function indWeightedMovAvgCPP(ByRef fData As Single, ByVal nPeriods As Integer, ByRef fWeightedMovAvg As Single, ByVal nNumRec As Integer) As Integer
        If nNumRec <= 0 Or nPeriods <= 0 Then Return 0
        Dim afData() As Single = Slice(fData, nNumRec)
        Dim afOut(nNumRec - 1) As Single
        ' The weights 1..n sum to this value. Example: nPeriods 3 gives 6, and data 1, 2, 3
        ' averages (3*3 + 2*2 + 1*1) / 6 = 14 / 6, about 2.33.
        Dim dWeights As Double = nPeriods * (nPeriods + 1) / 2
        For i As Integer = nPeriods - 1 To nNumRec - 1
            Dim dSum As Double = 0
            For j As Integer = 0 To nPeriods - 1
                dSum += (nPeriods - j) * afData(i - j)
            Next
            afOut(i) = CSng(dSum / dWeights)
        Next
        Store(afOut, fWeightedMovAvg)
        Return 1
    End Function

    ' MACD = EMA(nPeriod1) - EMA(nPeriod2).
    Friend Function indMacdCPP(ByRef fData As Single, ByVal nPeriod1 As Integer, ByVal nPeriod2 As Integer, ByRef fMACD As Single, ByVal nNumRec As Integer) As Integer
        If nNumRec <= 0 Or nPeriod1 <= 0 Or nPeriod2 <= 0 Then Return 0
        Dim afData() As Single = Slice(fData, nNumRec)
        ' Both averages are seeded with the first value, so MACD is 0 on the first bar and has a
        ' value on every bar, not only after a full window.
        Dim af1() As Single = EMA(afData, nPeriod1), af2() As Single = EMA(afData, nPeriod2)
        For i As Integer = 0 To nNumRec - 1
            af1(i) -= af2(i)
        Next
        Store(af1, fMACD)
        Return 1
    End Function

    ' TRIX: the one-bar rate of change in percent of the triple exponential average (EMA of EMA
    ' of EMA, each over nPeriods).
    Friend Function indTrixCPP(ByRef fClose As Single, ByVal nPeriods As Integer, ByRef fTrix As Single, ByVal nNumRec As Integer) As Integer
        If nNumRec <= 0 Or nPeriods <= 0 Then Return 0
        ' RateOfChange gives 0 on the first bar, so TRIX does too. Each EMA starts at bar 0, so
        ' there is no warm-up gap.
        Store(RateOfChange(EMA(EMA(EMA(Slice(fClose, nNumRec), nPeriods), nPeriods), nPeriods)), fTrix)
        Return 1
    End Function

    ' Momentum of the TRIX line: 100 * (TRIX - TRIX[1]) / TRIX[1].
    Friend Function indTrixMomentumCPP(ByRef fClose As Single, ByVal nPeriods As Integer, ByRef fTrixMomentum As Single, ByVal nNumRec As Integer) As Integer
        If nNumRec <= 0 Or nPeriods <= 0 Then Return 0
        ' The second RateOfChange sees a TRIX of 0 at bar 0, so both bar 0 and bar 1 come out 0.
        Store(RateOfChange(RateOfChange(EMA(EMA(EMA(Slice(fClose, nNumRec), nPeriods), nPeriods), nPeriods))), fTrixMomentum)
        Return 1
    End Function

    ' 100 * (T - T[1]) / T[1]; 0 on the first bar and where T[1] is 0.
    Private Function RateOfChange(ByVal afT() As Single) As Single()
        Dim afOut(afT.Length - 1) As Single
        For i As Integer = 1 To afT.Length - 1
            ' Example: 50 then 51 gives 100 * 1 / 50 = 2.
            If afT(i - 1) <> 0 Then afOut(i) = 100 * (afT(i) - afT(i - 1)) / afT(i - 1)
        Next
        Return afOut
    End Function
#End Region

#Region "Oscillators"
    ' Wilder's RSI: first averages are plain means of the first nPeriods changes, then
    ' avg = (avg * (n - 1) + change) / n.
    Friend Function indRelStrengthIndexCPP(ByRef fClose As Single, ByVal nPeriods As Integer, ByRef fRSI As Single, ByVal nNumRec As Integer) As Integer
        If nNumRec <= 0 Or nPeriods <= 0 Then Return 0
        Dim afC() As Single = Slice(fClose, nNumRec)
        Dim afOut(nNumRec - 1) As Single
        Dim dGain, dLoss As Double
        For i As Integer = 1 To nNumRec - 1
            Dim dChange As Double = afC(i) - afC(i - 1)
            Dim dUp As Double = Math.Max(dChange, 0), dDown As Double = Math.Max(-dChange, 0)
            ' Adding each change divided by n over the first nPeriods changes builds their plain
            ' mean by bar nPeriods, which is the first bar with an output.
            If i <= nPeriods Then
                dGain += dUp / nPeriods
                dLoss += dDown / nPeriods
            Else
                dGain = (dGain * (nPeriods - 1) + dUp) / nPeriods
                dLoss = (dLoss * (nPeriods - 1) + dDown) / nPeriods
            End If
            If i >= nPeriods Then
                If dLoss = 0 Then
                    ' With no losses, the result is 100 when there were gains and 50 when prices
                    ' did not move at all.
                    afOut(i) = If(dGain = 0, 50, 100)
                Else
                    ' Example: nPeriods 2 and closes 10, 11, 10.5 give a gain of 0.5 and a loss of
                    ' 0.25 at bar 2, so RSI = 100 - 100 / 3, about 66.67.
                    afOut(i) = CSng(100 - 100 / (1 + dGain / dLoss))
                End If
            End If
        Next
        Store(afOut, fRSI)
        Return 1
    End Function

    ' %K = 100 * (C - LL) / (HH - LL) over nPeriodK, smoothed by an SMA of nPeriodKslow (1 gives
    ' the fast %K); %D is the SMA of %K over nPeriodD.
    Friend Function indStochasticCPP(ByRef fHigh As Single, ByRef fLow As Single, ByRef fClose As Single, ByVal nPeriodK As Integer, ByVal nPeriodKslow As Integer, ByVal nPeriodD As Integer, ByRef fKPerc As Single, ByRef fDPerc As Single, ByVal nNumRec As Integer) As Integer
        If nNumRec <= 0 Or nPeriodK <= 0 Or nPeriodKslow <= 0 Or nPeriodD <= 0 Then Return 0
        Dim afH() As Single = Slice(fHigh, nNumRec), afL() As Single = Slice(fLow, nNumRec), afC() As Single = Slice(fClose, nNumRec)
        Dim afRaw(nNumRec - 1) As Single, afK(nNumRec - 1) As Single, afD(nNumRec - 1) As Single
        For i As Integer = nPeriodK - 1 To nNumRec - 1
            Dim fHH As Single = Highest(afH, i, nPeriodK), fLL As Single = Lowest(afL, i, nPeriodK)
            ' A flat window, where the highest high equals the lowest low, gives 50 instead of
            ' dividing by zero.
            afRaw(i) = If(fHH = fLL, 50, 100 * (afC(i) - fLL) / (fHH - fLL))
        Next
        ' This is the first bar whose smoothing window holds only raw values from full nPeriodK
        ' windows. Example: nPeriodK 5 and nPeriodKslow 3 give bar 6, and nPeriodD 3 then starts
        ' %D at bar 8.
        Dim nFirstK As Integer = nPeriodK + nPeriodKslow - 2
        For i As Integer = nFirstK To nNumRec - 1
            Dim dSum As Double = 0
            For j As Integer = i - nPeriodKslow + 1 To i
                dSum += afRaw(j)
            Next
            afK(i) = CSng(dSum / nPeriodKslow)
        Next
        For i As Integer = nFirstK + nPeriodD - 1 To nNumRec - 1
            Dim dSum As Double = 0
            For j As Integer = i - nPeriodD + 1 To i
                dSum += afK(j)
            Next
            afD(i) = CSng(dSum / nPeriodD)
        Next
        Store(afK, fKPerc)
        Store(afD, fDPerc)
        Return 1
    End Function

    ' 100 * (HH - C) / (HH - LL); indWillR turns the sign, so its callers read -100..0.
    Friend Function indWILLRCPP(ByRef fHigh As Single, ByRef fLow As Single, ByRef fClose As Single, ByVal nPeriods As Integer, ByRef fWILLR As Single, ByVal nNumRec As Integer) As Integer
        If nNumRec <= 0 Or nPeriods <= 0 Then Return 0
        Dim afH() As Single = Slice(fHigh, nNumRec), afL() As Single = Slice(fLow, nNumRec), afC() As Single = Slice(fClose, nNumRec)
        Dim afOut(nNumRec - 1) As Single
        For i As Integer = nPeriods - 1 To nNumRec - 1
            Dim fHH As Single = Highest(afH, i, nPeriods), fLL As Single = Lowest(afL, i, nPeriods)
            ' A flat window leaves 0 rather than dividing by zero.
            If fHH <> fLL Then afOut(i) = 100 * (fHH - afC(i)) / (fHH - fLL)
        Next
        Store(afOut, fWILLR)
        Return 1
    End Function

    ' (TP - SMA(TP)) / (0.015 * mean deviation), TP = (H + L + C) / 3.
    Friend Function indCCICPP(ByRef fHigh As Single, ByRef fLow As Single, ByRef fClose As Single, ByVal nPeriods As Integer, ByRef fCCI As Single, ByVal nNumRec As Integer) As Integer
        If nNumRec <= 0 Or nPeriods <= 0 Then Return 0
        Store(CCI(Slice(fHigh, nNumRec), Slice(fLow, nNumRec), Slice(fClose, nNumRec), nPeriods), fCCI)
        Return 1
    End Function

    Friend Function indCCIDalrizaCPP(ByRef fHigh As Single, ByRef fLow As Single, ByRef fClose As Single, ByVal nPeriods As Integer, ByRef fCCI As Single, ByVal nNumRec As Integer) As Integer
        ' Passes every argument through unchanged, so both names give the same CCI.
        Return indCCICPP(fHigh, fLow, fClose, nPeriods, fCCI, nNumRec)
    End Function

    ' 100 * C / C[n].
    Friend Function indMomentumCPP(ByRef fClose As Single, ByVal nPeriods As Integer, ByRef fMomentum As Single, ByVal nNumRec As Integer) As Integer
        If nNumRec <= 0 Or nPeriods <= 0 Then Return 0
        Dim afC() As Single = Slice(fClose, nNumRec)
        Dim afOut(nNumRec - 1) As Single
        For i As Integer = nPeriods To nNumRec - 1
            ' Bars before nPeriods, and bars whose earlier close is 0, stay 0. Example: C 105 and
            ' C[n] 100 give 105, so 100 means no change.
            If afC(i - nPeriods) <> 0 Then afOut(i) = 100 * afC(i) / afC(i - nPeriods)
        Next
        Store(afOut, fMomentum)
        Return 1
    End Function

    ' 100 * (C - C[n]) / C[n].
    Friend Function indPriceRateOfChangeCPP(ByRef fClose As Single, ByVal nPeriods As Integer, ByRef fROC As Single, ByVal nNumRec As Integer) As Integer
        If nNumRec <= 0 Or nPeriods <= 0 Then Return 0
        Dim afC() As Single = Slice(fClose, nNumRec)
        Dim afOut(nNumRec - 1) As Single
        For i As Integer = nPeriods To nNumRec - 1
            ' Example: C 105 and C[n] 100 give 5. Unlike indMomentumCPP, no change reads 0 rather
            ' than 100.
            If afC(i - nPeriods) <> 0 Then afOut(i) = 100 * (afC(i) - afC(i - nPeriods)) / afC(i - nPeriods)
        Next
        Store(afOut, fROC)
        Return 1
    End Function

    ''' <summary>
    ''' Subtracts the caller's EMA series from the high bar by bar, so the EMA must be indexed over
    ''' the same bars. There is no window, so every bar gets a value.
    ''' </summary>
    Friend Function indBullPowerCPP(ByRef fHigh As Single, ByRef fExpMovAvg As Single, ByRef fBullPower As Single, ByVal nNumRec As Integer) As Integer
        If nNumRec <= 0 Then Return 0
        Dim afH() As Single = Slice(fHigh, nNumRec), afE() As Single = Slice(fExpMovAvg, nNumRec)
        For i As Integer = 0 To nNumRec - 1
            afH(i) -= afE(i)
        Next
        Store(afH, fBullPower)
        Return 1
    End Function

    ''' <summary>
    ''' Works the same way as indBullPowerCPP, with the low in place of the high.
    ''' </summary>
    Friend Function indBearPowerCPP(ByRef fLow As Single, ByRef fExpMovAvg As Single, ByRef fBearPower As Single, ByVal nNumRec As Integer) As Integer
        If nNumRec <= 0 Then Return 0
        Dim afL() As Single = Slice(fLow, nNumRec), afE() As Single = Slice(fExpMovAvg, nNumRec)
        For i As Integer = 0 To nNumRec - 1
            afL(i) -= afE(i)
        Next
        Store(afL, fBearPower)
        Return 1
    End Function

    ' Wilder's directional movement. TR, +DM and -DM are summed over the first nPeriods changes
    ' and then smoothed as S = S - S / n + x; DX = 100 * |+DI - -DI| / (+DI + -DI); the first ADX
    ' is the mean of nPeriods DX values, then ADX = (ADX * (n - 1) + DX) / n;
    ' ADXR = (ADX + ADX n bars back) / 2.
    Friend Function indADXCPP(ByRef fHigh As Single, ByRef fLow As Single, ByRef fClose As Single, ByVal nPeriods As Integer, ByRef fADX As Single, ByRef fPlusDI As Single, ByRef fMinusDI As Single, ByRef fADXR As Single, ByVal nNumRec As Integer) As Integer
        If nNumRec <= 0 Or nPeriods <= 0 Then Return 0
        Dim afH() As Single = Slice(fHigh, nNumRec), afL() As Single = Slice(fLow, nNumRec), afC() As Single = Slice(fClose, nNumRec)
        Dim afADX(nNumRec - 1) As Single, afPlus(nNumRec - 1) As Single, afMinus(nNumRec - 1) As Single, afADXR(nNumRec - 1) As Single
        Dim dTR, dPlusDM, dMinusDM, dDXSum, dADX As Double
        For i As Integer = 1 To nNumRec - 1
            Dim dUp As Double = afH(i) - afH(i - 1), dDown As Double = afL(i - 1) - afL(i)
            ' Only the larger of the two moves counts, and only if it is positive; equal moves
            ' give neither +DM nor -DM.
            Dim dP As Double = If(dUp > dDown And dUp > 0, dUp, 0)
            Dim dM As Double = If(dDown > dUp And dDown > 0, dDown, 0)
            ' True range reaches to the previous close, so a gap counts. Example: previous close
            ' 10, high 12, low 11 gives 2, not 1.
            Dim dT As Double = Math.Max(afH(i), afC(i - 1)) - Math.Min(afL(i), afC(i - 1))
            If i <= nPeriods Then
                dTR += dT : dPlusDM += dP : dMinusDM += dM
            Else
                dTR += dT - dTR / nPeriods
                dPlusDM += dP - dPlusDM / nPeriods
                dMinusDM += dM - dMinusDM / nPeriods
            End If
            ' Until nPeriods changes have been summed, nothing is output, so +DI, -DI, ADX and
            ' ADXR stay 0.
            If i < nPeriods Then Continue For

            If dTR <> 0 Then
                afPlus(i) = CSng(100 * dPlusDM / dTR)
                afMinus(i) = CSng(100 * dMinusDM / dTR)
            End If
            Dim dDX As Double = 0
            ' Uses the Single-rounded DI values stored just above; if both are 0, DX is 0.
            If afPlus(i) + afMinus(i) <> 0 Then dDX = 100 * Math.Abs(afPlus(i) - afMinus(i)) / (afPlus(i) + afMinus(i))
            ' DX values from bar nPeriods to 2 * nPeriods - 2 are summed, n - 1 of them, and the
            ' DX at 2 * nPeriods - 1 makes n. Example: nPeriods 14 gives DI from bar 14, ADX from
            ' bar 27 and ADXR from bar 41.
            If i < 2 * nPeriods - 1 Then
                dDXSum += dDX
                Continue For
            ElseIf i = 2 * nPeriods - 1 Then
                dADX = (dDXSum + dDX) / nPeriods
            Else
                dADX = (dADX * (nPeriods - 1) + dDX) / nPeriods
            End If
            afADX(i) = CSng(dADX)
            ' Starting ADXR at 3 * nPeriods - 1 makes its older term the first ADX at 2 * nPeriods
            ' - 1, never a 0 from before it.
            If i >= 3 * nPeriods - 1 Then afADXR(i) = (afADX(i) + afADX(i - nPeriods)) / 2
        Next
        Store(afADX, fADX)
        Store(afPlus, fPlusDI)
        Store(afMinus, fMinusDI)
        Store(afADXR, fADXR)
        Return 1
    End Function

    ' Standard error of the least-squares line over nPeriods bars: Sqrt(Sum(residual^2) / (n - 2)).
    Friend Function indStdErrRegCPP(ByRef fData As Single, ByVal nPeriods As Integer, ByRef fStdErr As Single, ByVal nNumRec As Integer) As Integer
        If nNumRec <= 0 Or nPeriods <= 2 Then Return 0
        Dim afY() As Single = Slice(fData, nNumRec)
        Dim afOut(nNumRec - 1) As Single
        Dim n As Double = nPeriods
        ' x runs 0..n-1, so its sums have closed forms. Example: nPeriods 3 gives SumX 3 and SumXX
        ' 5, and the slope's denominator n*SumXX - SumX^2 = 6, which stays positive for every n of
        ' 2 or more.
        Dim dSumX As Double = n * (n - 1) / 2, dSumXX As Double = (n - 1) * n * (2 * n - 1) / 6
        For i As Integer = nPeriods - 1 To nNumRec - 1
            Dim dSumY, dSumXY As Double
            ' In Visual Basic, a Dim without an initializer inside a loop keeps its value from the
            ' previous pass, so both sums are reset here.
            dSumY = 0 : dSumXY = 0
            For j As Integer = 0 To nPeriods - 1
                dSumY += afY(i - nPeriods + 1 + j)
                dSumXY += j * afY(i - nPeriods + 1 + j)
            Next
            Dim dSlope As Double = (n * dSumXY - dSumX * dSumY) / (n * dSumXX - dSumX * dSumX)
            Dim dIntercept As Double = (dSumY - dSlope * dSumX) / n
            Dim dSS As Double = 0
            For j As Integer = 0 To nPeriods - 1
                Dim dRes As Double = afY(i - nPeriods + 1 + j) - (dIntercept + dSlope * j)
                dSS += dRes * dRes
            Next
            ' Example: 1, 2, 3 lie on a line, so every residual is 0 and the error is 0.
            afOut(i) = CSng(Math.Sqrt(dSS / (n - 2)))
        Next
        Store(afOut, fStdErr)
        Return 1
    End Function
#End Region

#Region "Volume"
    ' 100 - 100 / (1 + positive flow / negative flow) over nPeriods, flow = TP * volume.
    Friend Function indMoneyFlowIndexCPP(ByRef fHigh As Single, ByRef fLow As Single, ByRef fClose As Single, ByRef fVolume As Single, ByVal nPeriods As Integer, ByRef fMoneyFlow As Single, ByVal nNumRec As Integer) As Integer
        If nNumRec <= 0 Or nPeriods <= 0 Then Return 0
        Dim afH() As Single = Slice(fHigh, nNumRec), afL() As Single = Slice(fLow, nNumRec), afC() As Single = Slice(fClose, nNumRec), afV() As Single = Slice(fVolume, nNumRec)
        Dim afTP(nNumRec - 1) As Single, afOut(nNumRec - 1) As Single
        For i As Integer = 0 To nNumRec - 1
            afTP(i) = (afH(i) + afL(i) + afC(i)) / 3
        Next
        ' Starts at nPeriods, not nPeriods - 1, because each bar is compared with the bar before
        ' it, so j - 1 must be at least 0. A bar whose TP equals the previous one counts in
        ' neither flow.
        For i As Integer = nPeriods To nNumRec - 1
            Dim dPos, dNeg As Double
            ' The sums are reset here for the same loop-scoped Dim reason as in indStdErrRegCPP.
            dPos = 0 : dNeg = 0
            For j As Integer = i - nPeriods + 1 To i
                If afTP(j) > afTP(j - 1) Then dPos += afTP(j) * afV(j)
                If afTP(j) < afTP(j - 1) Then dNeg += afTP(j) * afV(j)
            Next
            ' With no negative flow the result is 100, or 50 when there was no flow either way.
            afOut(i) = If(dNeg = 0, If(dPos = 0, 50, 100), CSng(100 - 100 / (1 + dPos / dNeg)))
        Next
        Store(afOut, fMoneyFlow)
        Return 1
    End Function

    ' Running total of volume: added on an up close, taken away on a down close; starts at 0.
    Friend Function indOnBalanceVolCPP(ByRef fClose As Single, ByRef fVolume As Single, ByRef fOBVolume As Single, ByVal nNumRec As Integer) As Integer
        If nNumRec <= 0 Then Return 0
        Dim afC() As Single = Slice(fClose, nNumRec), afV() As Single = Slice(fVolume, nNumRec)
        Dim afOut(nNumRec - 1) As Single
        For i As Integer = 1 To nNumRec - 1
            ' Math.Sign gives -1, 0 or 1, so an unchanged close adds nothing. Example: closes 10,
            ' 11, 11, 10 with volumes 5, 6, 7, 8 give 0, 6, 6, -2.
            afOut(i) = afOut(i - 1) + Math.Sign(afC(i) - afC(i - 1)) * afV(i)
        Next
        Store(afOut, fOBVolume)
        Return 1
    End Function

    ' Index starting at 1000 that moves by the close's percent change on bars whose volume fell
    ' (negative index) or rose (positive index), and holds otherwise.
    Private Function VolumeIndex(ByRef fClose As Single, ByRef fVolume As Single, ByRef fIndex As Single, ByVal nNumRec As Integer, ByVal nSign As Integer) As Integer
        If nNumRec <= 0 Then Return 0
        Dim afC() As Single = Slice(fClose, nNumRec), afV() As Single = Slice(fVolume, nNumRec)
        Dim afOut(nNumRec - 1) As Single
        afOut(0) = 1000
        For i As Integer = 1 To nNumRec - 1
            afOut(i) = afOut(i - 1)
            ' Multiplying by C / C[1] moves the index by the percent change. Example: 1000, with
            ' the close going from 50 to 51 on a qualifying bar, becomes 1020. A previous close of
            ' 0 holds the value.
            If Math.Sign(afV(i) - afV(i - 1)) = nSign And afC(i - 1) <> 0 Then afOut(i) = afOut(i - 1) * afC(i) / afC(i - 1)
        Next
        Store(afOut, fIndex)
        Return 1
    End Function

    Friend Function indNegVolIndexCPP(ByRef fClose As Single, ByRef fVolume As Single, ByRef fNegVolume As Single, ByVal nNumRec As Integer) As Integer
        ' -1 selects bars whose volume fell from the previous bar.
        Return VolumeIndex(fClose, fVolume, fNegVolume, nNumRec, -1)
    End Function

    Friend Function indPosVolIndexCPP(ByRef fClose As Single, ByRef fVolume As Single, ByRef fPosVolume As Single, ByVal nNumRec As Integer) As Integer
        ' 1 selects bars whose volume rose; unchanged volume moves neither index.
        Return VolumeIndex(fClose, fVolume, fPosVolume, nNumRec, 1)
    End Function

    ' The accumulation as a percentage of the period's volume, -100..100: 100 * sum of
    ' ((C - O) / (H - L)) * V over sum of V, over nPeriods. nType 1 (the simple averages of both)
    ' gives the same ratio.
    Friend Function indVolAccumulationCPP(ByRef fOpen As Single, ByRef fClose As Single, ByRef fHigh As Single, ByRef fLow As Single, ByRef fVolume As Single, ByVal nPeriods As Integer, ByRef fVolAccumulation As Single, ByVal nNumRec As Integer, ByVal nType As Integer) As Integer
        If nNumRec <= 0 Or nPeriods <= 0 Then Return 0
        Dim afO() As Single = Slice(fOpen, nNumRec), afC() As Single = Slice(fClose, nNumRec), afH() As Single = Slice(fHigh, nNumRec), afL() As Single = Slice(fLow, nNumRec), afV() As Single = Slice(fVolume, nNumRec)
        Dim afVac(nNumRec - 1) As Single
        For i As Integer = 0 To nNumRec - 1
            ' A bar with H = L adds 0 accumulation, but its volume still counts in the divisor.
            ' Example with nPeriods 1: O 10, C 11, H 12, L 10, V 100 gives 50, so 50 percent.
            If afH(i) <> afL(i) Then afVac(i) = (afC(i) - afO(i)) / (afH(i) - afL(i)) * afV(i)
        Next
        Dim afOut() As Single = SMA(afVac, nPeriods), afVol() As Single = SMA(afV, nPeriods)
        For i As Integer = 0 To nNumRec - 1
            ' Bars before a full window have both averages at 0 and get 0 here rather than
            ' dividing by zero.
            afOut(i) = If(afVol(i) = 0, 0, 100 * afOut(i) / afVol(i))
        Next
        Store(afOut, fVolAccumulation)
        Return 1
    End Function

    ' SMA(volume, nPeriods1) - SMA(volume, nPeriods2).
    Friend Function indVolOscCPP(ByRef fVolume As Single, ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer, ByRef fVolOsc As Single, ByVal nNumRec As Integer) As Integer
        If nNumRec <= 0 Or nPeriods1 <= 0 Or nPeriods2 <= 0 Then Return 0
        Dim afV() As Single = Slice(fVolume, nNumRec)
        Dim af1() As Single = SMA(afV, nPeriods1), af2() As Single = SMA(afV, nPeriods2)
        Dim afOut(nNumRec - 1) As Single
        ' Starts where the longer window is full. Example: periods 5 and 10 give values from bar
        ' 9; earlier bars stay 0.
        For i As Integer = Math.Max(nPeriods1, nPeriods2) - 1 To nNumRec - 1
            afOut(i) = af1(i) - af2(i)
        Next
        Store(afOut, fVolOsc)
        Return 1
    End Function

    ' Running total of ((C - L) - (H - C)) / (H - L) * V.
    Friend Function indAccumDistCPP(ByRef fHigh As Single, ByRef fLow As Single, ByRef fClose As Single, ByRef fVolume As Single, ByRef fAccumDist As Single, ByVal nNumRec As Integer) As Integer
        If nNumRec <= 0 Then Return 0
        Store(AccumDist(Slice(fHigh, nNumRec), Slice(fLow, nNumRec), Slice(fClose, nNumRec), Slice(fVolume, nNumRec)), fAccumDist)
        Return 1
    End Function

    ' EMA(3) - EMA(10) of the accumulation/distribution line.
    Friend Function indChaikinOscCPP(ByRef fHigh As Single, ByRef fLow As Single, ByRef fClose As Single, ByRef fVolume As Single, ByRef fChaikinOsc As Single, ByVal nNumRec As Integer) As Integer
        If nNumRec <= 0 Then Return 0
        Dim afAD() As Single = AccumDist(Slice(fHigh, nNumRec), Slice(fLow, nNumRec), Slice(fClose, nNumRec), Slice(fVolume, nNumRec))
        ' Both EMAs are seeded with the first A/D value, so the oscillator is 0 on the first bar.
        Dim af3() As Single = EMA(afAD, 3), af10() As Single = EMA(afAD, 10)
        For i As Integer = 0 To nNumRec - 1
            af3(i) -= af10(i)
        Next
        Store(af3, fChaikinOsc)
        Return 1
    End Function
#End Region

#Region "Zig zag"
    ''' <summary>
    ''' For each bar, the index (from the first element) of the last confirmed peak and valley, or
    ''' -1. A peak is confirmed once the low falls fPercent below the highest high since the last
    ''' valley, a valley once the high rises fPercent above the lowest low since the last peak.
    ''' </summary>
    Friend Function indZigZagOldCPP(ByRef fHigh As Single, ByRef fLow As Single, ByVal fPercent As Single, ByRef nPeaks As Integer, ByRef nValleys As Integer, ByVal nNumRec As Integer) As Integer
        If nNumRec <= 0 Or fPercent < 0 Then Return 0
        Dim afH() As Single = Slice(fHigh, nNumRec), afL() As Single = Slice(fLow, nNumRec)
        Dim nPeak As Integer = -1, nValley As Integer = -1
        Dim nHi As Integer = 0, nLo As Integer = 0, nDir As Integer = 0
        For i As Integer = 0 To nNumRec - 1
            ' The highest high and lowest low are tracked since the last turn. nDir 0 at the start
            ' lets either a peak or a valley be confirmed first.
            If afH(i) > afH(nHi) Then nHi = i
            If afL(i) < afL(nLo) Then nLo = i
            ' The threshold is a percent of the absolute extreme, and i > nHi requires the drop to
            ' come on a later bar than the high. Example: with fPercent 10, a high of 100 needs a
            ' later low of 90 or below to be confirmed as a peak.
            If nDir >= 0 AndAlso afH(nHi) - afL(i) >= Math.Abs(afH(nHi)) * fPercent / 100 AndAlso i > nHi Then
                ' After a peak, the valley search restarts from this bar, and only a valley can be
                ' confirmed next.
                nPeak = nHi : nDir = -1 : nLo = i
            ElseIf nDir <= 0 AndAlso afH(i) - afL(nLo) >= Math.Abs(afL(nLo)) * fPercent / 100 AndAlso i > nLo Then
                ' Likewise, after a valley the peak search restarts here and only a peak can come
                ' next.
                nValley = nLo : nDir = 1 : nHi = i
            End If
            ' Both outputs are Integer series written through their first elements, one value per
            ' bar, so each must hold nNumRec elements.
            System.Runtime.CompilerServices.Unsafe.Add(nPeaks, i) = nPeak
            System.Runtime.CompilerServices.Unsafe.Add(nValleys, i) = nValley
        Next
        Return 1
    End Function
#End Region

End Module
