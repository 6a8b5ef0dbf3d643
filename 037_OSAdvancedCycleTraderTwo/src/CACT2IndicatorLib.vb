''' <summary>
''' The library's own calculations: the focused (cycle-tuned) CCI and RSI, the OptiSmooth filter
''' and the SmoothD oscillator. Each fills an array over records 0 to lStartRec + lNumRec - 1 from
''' the records lStartRec onwards only; a record with no value holds FLT_FLOOR.
''' </summary>
Public Class CACT2IndicatorLib

    ''' <summary>
    ''' CCI whose period on each record is the focused period (FocusedPeriods): the typical price's
    ''' distance from its mean over that period, over 0.015 times its mean deviation. Values start
    ''' nMaxPer - 1 records after lStartRec.
    ''' </summary>
    Public Function indFocusedCCI(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal nMinPer As Integer, ByVal nMaxPer As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afCCI() As Single) As Boolean
        Dim anPeriod() As Integer = Nothing
        If Not FocusedPeriods(lStartRec, lNumRec, nMinPer, nMaxPer, afClose, anPeriod) Then Return False

        Dim lLastRec As Integer = lStartRec + lNumRec - 1
        Dim afTP(lLastRec) As Double
        afCCI = NewSeries(lLastRec)
        For lIdx As Integer = lStartRec To lLastRec
            afTP(lIdx) = (CDbl(afHigh(lIdx)) + afLow(lIdx) + afClose(lIdx)) / 3
        Next lIdx

        Dim nPer As Integer, fMean As Double, fDev As Double
        For lIdx As Integer = lStartRec + nMaxPer - 1 To lLastRec
            nPer = anPeriod(lIdx)
            fMean = 0
            For j As Integer = lIdx - nPer + 1 To lIdx
                fMean += afTP(j)
            Next j
            fMean /= nPer
            fDev = 0
            For j As Integer = lIdx - nPer + 1 To lIdx
                fDev += Math.Abs(afTP(j) - fMean)
            Next j
            fDev /= nPer
            afCCI(lIdx) = If(fDev > 0, CSng((afTP(lIdx) - fMean) / (0.015 * fDev)), 0)
        Next lIdx

        Return True
    End Function

    ''' <summary>
    ''' RSI over half the focused period of each record (at least one change): the share of the up
    ''' moves in all moves of the closes over that many changes, 0 to 100 (50 with no move); over
    ''' a whole cycle the moves would cancel. Values start nMaxPer records after lStartRec.
    ''' </summary>
    Public Function indFocusedRelStrengthIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal nMinPer As Integer, ByVal nMaxPer As Integer, ByRef afClose() As Single, ByRef afRSI() As Single) As Boolean
        Dim anPeriod() As Integer = Nothing
        If Not FocusedPeriods(lStartRec, lNumRec, nMinPer, nMaxPer, afClose, anPeriod) Then Return False

        Dim lLastRec As Integer = lStartRec + lNumRec - 1
        Dim fUp As Double, fDown As Double, fChange As Double
        afRSI = NewSeries(lLastRec)
        For lIdx As Integer = lStartRec + nMaxPer To lLastRec
            fUp = 0
            fDown = 0
            For j As Integer = lIdx - Math.Max(anPeriod(lIdx) \ 2, 1) + 1 To lIdx
                fChange = CDbl(afClose(j)) - afClose(j - 1)
                If fChange > 0 Then fUp += fChange Else fDown -= fChange
            Next j
            afRSI(lIdx) = If(fUp + fDown > 0, CSng(100 * fUp / (fUp + fDown)), 50)
        Next lIdx

        Return True
    End Function

    ''' <summary>
    ''' OptiSmooth filter: a two-pole low-pass filter of afData with a cut-off period of nPeriods,
    ''' started on the first two values. Values from lStartRec on.
    ''' </summary>
    Public Function indOptiSmooth(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal nPeriods As Integer, ByRef afData() As Single, ByRef afOptiSmooth() As Single) As Boolean
        If lStartRec < 0 OrElse lNumRec <= 0 OrElse nPeriods < 2 OrElse afData Is Nothing Then Return False
        Dim lLastRec As Integer = lStartRec + lNumRec - 1
        If lLastRec > afData.GetUpperBound(0) Then Return False

        Dim fA As Double = Math.Exp(-Math.Sqrt(2) * Math.PI / nPeriods)
        Dim fC2 As Double = 2 * fA * Math.Cos(Math.Sqrt(2) * Math.PI / nPeriods)
        Dim fC3 As Double = -fA * fA
        Dim fC1 As Double = 1 - fC2 - fC3
        Dim afFilt(lLastRec) As Double
        afOptiSmooth = NewSeries(lLastRec)
        For lIdx As Integer = lStartRec To lLastRec
            If lIdx < lStartRec + 2 Then
                afFilt(lIdx) = afData(lIdx)
            Else
                afFilt(lIdx) = fC1 * (CDbl(afData(lIdx)) + afData(lIdx - 1)) / 2 + fC2 * afFilt(lIdx - 1) + fC3 * afFilt(lIdx - 2)
            End If
            afOptiSmooth(lIdx) = CSng(afFilt(lIdx))
        Next lIdx

        Return True
    End Function

    ''' <summary>
    ''' SmoothD: the OptiSmooth of afData over nShortPer less the one over nLongPer, and its trigger
    ''' line, the OptiSmooth of SmoothD over nTriggerPer. Both lines start on the same record,
    ''' Max(nShortPer, nLongPer) + nTriggerPer records after lStartRec, where the filters have
    ''' settled.
    ''' </summary>
    Public Function indSmoothD(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal nShortPer As Integer, ByVal nLongPer As Integer, ByVal nTriggerPer As Integer, ByRef afData() As Single, ByRef afSmoothD() As Single, ByRef afTrigger() As Single) As Boolean
        Dim afShort() As Single = Nothing, afLong() As Single = Nothing
        If Not indOptiSmooth(lStartRec, lNumRec, nShortPer, afData, afShort) Then Return False
        If Not indOptiSmooth(lStartRec, lNumRec, nLongPer, afData, afLong) Then Return False

        Dim lLastRec As Integer = lStartRec + lNumRec - 1
        afSmoothD = NewSeries(lLastRec)
        For lIdx As Integer = lStartRec To lLastRec
            afSmoothD(lIdx) = afShort(lIdx) - afLong(lIdx)
        Next lIdx
        If Not indOptiSmooth(lStartRec, lNumRec, nTriggerPer, afSmoothD, afTrigger) Then Return False

        For lIdx As Integer = lStartRec To Math.Min(lStartRec + Math.Max(nShortPer, nLongPer) + nTriggerPer - 1, lLastRec)
            afSmoothD(lIdx) = FLT_FLOOR
            afTrigger(lIdx) = FLT_FLOOR
        Next lIdx

        Return True
    End Function

    ''' <summary>
    ''' The focused period of each record from lStartRec + nMaxPer - 1 on: of the whole periods
    ''' nMinPer to nMaxPer, the one with the most spectral power (discrete Fourier transform) in the
    ''' last nMaxPer closes, taken off their least-squares line. False when the periods or the range
    ''' cannot give one.
    ''' </summary>
    Private Shared Function FocusedPeriods(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal nMinPer As Integer, ByVal nMaxPer As Integer, ByVal afClose() As Single, ByRef anPeriod() As Integer) As Boolean
        Dim lLastRec As Integer = lStartRec + lNumRec - 1
        If lStartRec < 0 OrElse nMinPer < 1 OrElse nMaxPer < nMinPer OrElse lNumRec < nMaxPer OrElse afClose Is Nothing Then Return False
        If lLastRec > afClose.GetUpperBound(0) Then Return False

        Dim afX(nMaxPer - 1) As Double
        Dim fSumY As Double, fSumXY As Double, fSlope As Double, fMid As Double = (nMaxPer - 1) / 2
        Dim fRe As Double, fIm As Double, fPower As Double, fBest As Double
        ReDim anPeriod(lLastRec)
        For lIdx As Integer = lStartRec + nMaxPer - 1 To lLastRec
            fSumY = 0
            fSumXY = 0
            For j As Integer = 0 To nMaxPer - 1
                fSumY += afClose(lIdx - nMaxPer + 1 + j)
                fSumXY += (j - fMid) * afClose(lIdx - nMaxPer + 1 + j)
            Next j
            fSlope = If(nMaxPer > 1, fSumXY / (nMaxPer * (nMaxPer * nMaxPer - 1) / 12.0), 0)
            For j As Integer = 0 To nMaxPer - 1
                afX(j) = afClose(lIdx - nMaxPer + 1 + j) - fSumY / nMaxPer - fSlope * (j - fMid)
            Next j

            fBest = -1
            For nPer As Integer = nMinPer To nMaxPer
                fRe = 0
                fIm = 0
                For j As Integer = 0 To nMaxPer - 1
                    fRe += afX(j) * Math.Cos(2 * Math.PI * j / nPer)
                    fIm += afX(j) * Math.Sin(2 * Math.PI * j / nPer)
                Next j
                fPower = fRe * fRe + fIm * fIm
                If fPower > fBest Then
                    fBest = fPower
                    anPeriod(lIdx) = nPer
                End If
            Next nPer
        Next lIdx

        Return True
    End Function

    ''' <summary>
    ''' An array over records 0 to lLastRec that holds no value yet.
    ''' </summary>
    Private Shared Function NewSeries(ByVal lLastRec As Integer) As Single()
        Dim afSeries(lLastRec) As Single
        For lIdx As Integer = 0 To lLastRec
            afSeries(lIdx) = FLT_FLOOR
        Next lIdx
        Return afSeries
    End Function

End Class
