' Computes random walk index high and low lines from high, low and close prices. It adds a long at
' each record whose high line exceeds 1 and a short at each whose low line is below -1, and can
' draw both lines. CreateSignals and CreatePlot both call RunSignals, over the host's range or
' over every record. RunSignals calls CalcRandomWalkIndicator, which gets true ranges from
' CalcTrueRange, seeds a set of mean true ranges, then scores each record and slides those means
' forward one record. Signals carry no state between records, so consecutive records can each
' signal.
Imports EldeLin
Public Class CSystemRWI
    Inherits EldeLin.CSystemBase

    ''' <summary>
    ''' Names the system, its lines and its parameters for the host, in the order the code reads
    ''' manLine*(0..1) and mafParamValue(0..1).
    ''' </summary>
    Public Sub New()
        InitializeSystem(enuSystemClass.enuSystemClassOscillator)
        InitializeDescription("Random Walk Breakout", "RWI", "Random walk index breaking out above 1")
        InitializeDisplaySettings(2, New String() {"RWI High", "RWI Low"})
        ' mafParamValue(0) is the shortest and mafParamValue(1) the longest lookback; the defaults
        ' are 2 and 20.
        InitializeParameters(2, New String() {"Minimum Window", "Maximum Window"}, _
            New enuParamType() {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger}, _
            New Single() {2, 20})
    End Sub

#Region " Configuration "

#Region " AdvisorText "

    Public Overrides ReadOnly Property AdvisorText() As String
        Get
            Dim sStackTrace As String = String.Empty
            Try
                Return "a Random Walk Breakout"
            Catch oEx As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sStackTrace)
                EldeLin.modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)
            End Try
        End Get
    End Property

#End Region

#Region " WarmupPeriod "

    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        Dim sStackTrace As String = String.Empty
        ' The warmup is afMaxParm(1), the maximum window, rounded by CInt.
        Try
            '* Returns Period 2 (lookback Period) ;
            Return CInt(afMaxParm(1))
        Catch oEx As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sStackTrace)
            EldeLin.modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)
        End Try
    End Function

#End Region

#End Region

#Region " CreateSignals "

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase)
        Dim sStackTrace As String = String.Empty
        Try
            RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)
        Catch oEx As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sStackTrace)
            EldeLin.modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)
        End Try
    End Sub

#End Region

#Region " CreatePlot "

    Public Overrides Sub CreatePlot(ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase)
        Dim sStackTrace As String = String.Empty
        Try
            RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)
        Catch oEx As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sStackTrace)
            EldeLin.modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)
        End Try
    End Sub

#End Region

#Region " RunSignals "

    Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase, ByVal bPlot As Boolean)
        Dim lNumRecs, lMinWin, lMaxRw1 As Integer
        Dim afRWIHi(), afRWILo(), afRWISum() As Single
        Dim lStartIdxForSig As Integer
        Dim bWithinLong, bWithinShort As Boolean
        Dim fMin, fMax As Single

        Dim afArrLevel(5) As Single, astrLevelText(5) As String

        If lEndRec < lStartRec Then Exit Sub
        lNumRecs = lEndRec - lStartRec + 1
        '* Get the System Parameters *
        lMinWin = CInt(mafParamValue(0))
        lMaxRw1 = CInt(mafParamValue(1))

        ' With the default maximum of 20, at least 21 records are needed. A minimum above the
        ' maximum is rejected, while a minimum equal to it or one below passes but scores every
        ' record 0.
        If lNumRecs <= 0 Or lNumRecs <= lMaxRw1 Or lMinWin > lMaxRw1 Then Exit Sub        '* Insufficient Period to process Signal *
        '* Calculate the Random Walk Indicator Components *
        CalcRandomWalkIndicator(lStartRec, lEndRec, lMinWin, lMaxRw1, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, afRWIHi, afRWILo, afRWISum)

        '* Run the signal
        For lStartIdxForSig = lStartRec To lEndRec                    'Cycle through price data
            ' Records before lStartRec + lMaxRw1 hold 0 and cannot signal; a record with both
            ' lines beyond their thresholds gets neither signal.
            bWithinLong = afRWIHi(lStartIdxForSig) > 1
            bWithinShort = afRWILo(lStartIdxForSig) < -1
            If Not (bWithinLong And bWithinShort) Then
                If bWithinLong Then                                         'Buy Breakout exists
                    oSignals.AddSignalToPlot(enuSignals.enuSignalsLong, lStartIdxForSig, -1, enuPCDChartZone.enuChartZoneSystemPlot)
                ElseIf bWithinShort Then                                    'Sell Breakout exists
                    oSignals.AddSignalToPlot(enuSignals.enuSignalsShort, lStartIdxForSig, 1, enuPCDChartZone.enuChartZoneSystemPlot)
                End If
            End If
        Next lStartIdxForSig

        '* Plot the Indicator on the chart *
        If bPlot Then
            Dim afDestMin, afDestMax As Single()
            '* Calculate Min Max arrays
            afDestMin = oIndicators.indMinArray(lStartRec, lNumRecs, afRWIHi, afRWILo)
            afDestMax = oIndicators.indMaxArray(lStartRec, lNumRecs, afRWIHi, afRWILo)

            lStartIdxForSig = GetStartIndex(afDestMin)
            fMin = oIndicators.indMin(lStartRec + lStartIdxForSig, lNumRecs - lStartIdxForSig, afDestMin)
            fMax = oIndicators.indMax(lStartRec, lNumRecs, afDestMax)
            '* Set the Levels to the Level Parameters *
            afArrLevel(0) = 0
            ' The five levels, 0, fMin, fMax, 1 and -1, match the count passed to
            ' PlotFullScaleCustom; fMin and fMax get empty labels.
            afArrLevel(1) = fMin
            afArrLevel(2) = fMax
            afArrLevel(3) = 1
            afArrLevel(4) = -1
            astrLevelText(0) = CStr(0)
            astrLevelText(1) = ""
            astrLevelText(2) = ""
            astrLevelText(3) = CStr(1)
            astrLevelText(4) = CStr(-1)
            oPlot.PlotFullScaleCustom(5, afArrLevel, astrLevelText, afDestMin, afDestMax, True, oPlot.Palette(enuPCDPalette.enuPalScale))
            lStartIdxForSig = GetStartIndex(afRWIHi)
            oPlot.PlotFullIndicator(lStartIdxForSig, lEndRec, afRWIHi, manLineColor(0), manLineStyle(0), manLineWidth(0), afDestMin, afDestMax)

            lStartIdxForSig = GetStartIndex(afRWILo)
            oPlot.PlotFullIndicator(lStartIdxForSig, lEndRec, afRWILo, manLineColor(1), manLineStyle(1), manLineWidth(1), afDestMin, afDestMax)
            '* Plot the Signals  *
            oPlot.PlotFullSignals(oSignals, afDestMin, afDestMax)
        End If
    End Sub

#End Region

#Region " CalcRandomWalkIndicator "

    ''' <summary>
    ''' Output arrays are indexed by absolute record and hold 0 up to lStartRec + lLBMax - 1.
    ''' afMeanTR(k) is the mean true range of k + 1 consecutive records. It starts on the window
    ''' ending at index lStartRec + lLBMax - 1 and slides one record per scored record.
    ''' </summary>
    Private Shared Sub CalcRandomWalkIndicator(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lLBMin As Integer, ByVal lLBMax As Integer, ByVal afArrHigh() As Single, ByVal afArrLow() As Single, ByVal afArrClose() As Single, ByRef afRWIHi() As Single, ByRef afRWILo() As Single, ByRef afRWISum() As Single)
        ' ReDim without Preserve gives fresh zeroed arrays of lEndRec + 1 elements; afMeanTR gets
        ' one slot per lookback length from 1 to lLBMax.
        ReDim afRWIHi(lEndRec), afRWILo(lEndRec), afRWISum(lEndRec)
        Dim afTR(lEndRec), afMeanTR(lLBMax - 1) As Single
        Dim lLbp, lLbc, lIdx As Integer
        Dim fRWIh, fRWIl, fTR, fMeanTR, fMaxRWIh, fMaxRWIl As Single

        For lLbp = 0 To lLBMax - 1 : afMeanTR(lLbp) = 0 : Next lLbp
        For lLbp = lStartRec To lEndRec : afRWIHi(lLbp) = 0 : afRWILo(lLbp) = 0 : Next lLbp

        '* Complete the steps in lookback
        CalcTrueRange(afArrHigh, afArrLow, afArrClose, afTR, lStartRec, lEndRec)        'Calc True Range
        ' Seed example: with lStartRec 0 and lLBMax 3, afMeanTR(0) = TR(2), afMeanTR(1) = (TR(1) + TR(2)) / 2 and
        ' afMeanTR(2) = (TR(0) + TR(1) + TR(2)) / 3.
        For lLbp = lLBMax To 1 Step -1
            ' Runs lLbp times, summing the lLbp true ranges that end at index lStartRec + lLBMax -
            ' 1.
            For lLbc = lStartRec + lLBMax - 1 To lStartRec + lLBMax - lLbp Step -1
                afMeanTR(lLbp - 1) = afMeanTR(lLbp - 1) + afTR(lLbc)
            Next lLbc
            afMeanTR(lLbp - 1) = afMeanTR(lLbp - 1) / lLbp
        Next lLbp

        '* Complete the steps in determining RWI
        '* Look over time periods
        For lIdx = lStartRec + lLBMax To lEndRec
            ' The maxima restart at 0 for each record, so a negative ratio is never kept: afRWIHi
            ' stays at or above 0 and afRWILo at or below 0.
            fMaxRWIh = 0
            fMaxRWIl = 0
            fRWIh = 0
            fRWIl = 0
            lLbp = lLBMax

            ' lLbc always equals lIdx - lLbp, and the loop runs lLBMax - lLBMin - 1 times. The
            ' defaults 2 and 20 try 17 lookbacks, from 20 down to 4; with a minimum of lLBMax - 1
            ' or more the loop does not run.
            For lLbc = lIdx - lLBMax To lIdx - (lLBMin + 1) - 1
                ' afMeanTR(lLbp - 1) here holds the mean true range of records lIdx - lLbp to lIdx
                ' - 1, scaled by the square root of lLbp. A mean of 2 over 4 records gives 4, and
                ' a current high of 110 against a low of 102 four records back scores 8 / 4 = 2.
                fMeanTR = afMeanTR(lLbp - 1) * CSng(Math.Sqrt(Math.Abs(lLbp)))
                ' A zero scaled range leaves fRWIh and fRWIl at their values from the previous
                ' lookback, or 0 on the first, so no division by zero occurs.
                If fMeanTR <> 0 Then
                    fRWIh = (afArrHigh(lIdx) - afArrLow(lLbc)) / fMeanTR
                    fRWIl = (afArrHigh(lLbc) - afArrLow(lIdx)) / fMeanTR
                End If
                If fRWIh > fMaxRWIh Then fMaxRWIh = fRWIh
                If fRWIl > fMaxRWIl Then fMaxRWIl = fRWIl
                lLbp = lLbp - 1
            Next lLbc
            afRWIHi(lIdx) = fMaxRWIh
            afRWILo(lIdx) = -fMaxRWIl
            ' Only the excess over 1 counts toward afRWISum, after the untrimmed maxima have been
            ' stored. A high of 1.5 and a low of 1.2 give 0.5 - 0.2 = 0.3, and anything at or
            ' below 1 counts 0.
            If fMaxRWIh > 1 Then fMaxRWIh = fMaxRWIh - 1 Else fMaxRWIh = 0
            If fMaxRWIl > 1 Then fMaxRWIl = fMaxRWIl - 1 Else fMaxRWIl = 0
            afRWISum(lIdx) = fMaxRWIh - fMaxRWIl

            '* Recalculate the ATRs in the lookback
            For lLbp = 0 To lLBMax - 1
                ' Turns each mean of k + 1 records back into a sum, adds the new record and drops
                ' the oldest: for lIdx 10 and k 1, the mean of TR(8) and TR(9) becomes that of
                ' TR(9) and TR(10). The dropped index never falls below lStartRec, because lIdx is
                ' at least lStartRec + lLBMax and k + 1 is at most lLBMax.
                afMeanTR(lLbp) = afMeanTR(lLbp) * (lLbp + 1)
                afMeanTR(lLbp) += afTR(lIdx)
                afMeanTR(lLbp) -= afTR(lIdx - (lLbp + 1))
                afMeanTR(lLbp) /= (lLbp + 1)
            Next lLbp
        Next lIdx
    End Sub

#End Region

#Region " CalcTrueRange "

    ''' <summary>
    ''' Equals the larger of high and previous close minus the smaller of low and previous close: a
    ''' previous close of 10, a high of 12 and a low of 11 give 2. The first record of the range
    ''' uses high minus low even when earlier records exist.
    ''' </summary>
    Private Shared Sub CalcTrueRange(ByVal afArrHigh() As Single, ByVal afArrLow() As Single, ByVal afArrClose() As Single, ByRef afTR() As Single, ByVal lStartRec As Integer, ByVal lEndRec As Integer)
        Dim lStep As Integer

        '* Determine the current Range, HI-LO
        afTR(lStartRec) = afArrHigh(lStartRec) - afArrLow(lStartRec)
        '* Cycle through the loop
        For lStep = lStartRec + 1 To lEndRec
            '* DownGap (CLOSE < LO of the Current)
            If afArrClose(lStep - 1) < afArrLow(lStep) Then
                '* TR = HI Current - CLOSE Previous
                afTR(lStep) = afArrHigh(lStep) - afArrClose(lStep - 1)
                '* Upgap (CLOSE> HI of Current) *
            ElseIf afArrClose(lStep - 1) > afArrHigh(lStep) Then
                '* TR = CLOSE Previous - LO Current
                afTR(lStep) = afArrClose(lStep - 1) - afArrLow(lStep) '* Current TR
            Else
                '*TR = Hi Current - LO Current
                afTR(lStep) = afArrHigh(lStep) - afArrLow(lStep)
            End If
        Next lStep
    End Sub

#End Region

End Class '* CSystemRWI 
