' Generates long entry signals from an 11-period CCI of high, low and close. CreateSignals and
' CreatePlot both go through RunSignals, which checks that there are more bars than the CCI
' period, computes the CCI and passes it to GenerateSignalsCTX1 starting mnPeriods bars later.
' That method runs a state machine over the CCI against the ±100 zones to mark turn-ups and
' turn-downs. It then emits a long signal only where a marked turn-up also passes four price and
' volatility filters. mnPeriods serves as both the CCI period and the reported warmup.
Imports EldeLin.CEnumParam
Imports EldeLin.CSingleParam
Imports EldeLin.CIntegerParam
Imports EldeLin.CStringParam
Imports EldeLin.enuSystemClass
Imports EldeLin.enuLineStyle
Imports EldeLin.enuPriceUnit
Imports EldeLin.enuParamType
Imports EldeLin.enuStops
Imports EldeLin.enuSignals
Imports EldeLin.enuPCDChartZone
Public Class CSystemCTX1
    Inherits EldeLin.CSystemBase

    Private mnPeriods As Integer = 11

    Public Sub New()

        Dim sSummary As String
        Dim asDispLabels() As String
        Dim aclrLineColors() As System.Drawing.Color
        Dim alLineStyles() As EldeLin.enuLineStyle
        Dim anLineSizes() As Short

        Dim asParamNames() As String
        Dim aeDataTypes() As EldeLin.enuParamType

        Dim afParamMin() As Single
        Dim afParamMax() As Single
        Dim afParamStep() As Single
        Dim afParamLastDefault() As Single

        Dim afLabelX() As Single
        Dim afLabelY() As Single

        Dim abOptParameter() As Boolean

        sSummary = "System generates CTX-1 signals"

        'Initialize arrays...a structure is not necessary
        ReDim asDispLabels(-1)
        ReDim aclrLineColors(-1)
        ReDim alLineStyles(-1)
        ReDim anLineSizes(-1)

        ReDim asParamNames(-1)
        ReDim aeDataTypes(-1)

        ReDim afParamMin(-1)
        ReDim afParamMax(-1)
        ReDim afParamStep(-1)
        ReDim afParamLastDefault(-1)

        ReDim afLabelX(-1)
        ReDim afLabelY(-1)

        ReDim abOptParameter(-1)

        ' All arrays above are zero-length, so the calls below register an oscillator-class system
        ' with no parameters, display lines or optimization ranges.
        Call InitializeSystem(enuSystemClass.enuSystemClassOscillator)
        Call InitializeDescription("CTX-1", "CTX-1", sSummary)
        Call InitializeDisplaySettings(asDispLabels.Length, asDispLabels, _
            aclrLineColors, alLineStyles, anLineSizes)
        Call InitializeParameters(asParamNames.Length, asParamNames, _
            aeDataTypes, afParamLastDefault)
        Call InitializeParameterDisplaySettings(afLabelY, afLabelX)
        Call InitializeOptimization(afParamMin, afParamMax, afParamStep, _
            abOptParameter)

    End Sub

    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        Return mnPeriods
    End Function

    Public Overrides Sub CreateSignals(lStartRec As Integer, lEndRec As Integer, oDP As EldeLin.CNSDPBase, oSignals As EldeLin.CSignalsBase, oIndicators As EldeLin.CIndicatorLibBase)
        Call RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)
    End Sub

    Public Overrides Sub CreatePlot(oDP As EldeLin.CNSDPBase, oSignals As EldeLin.CSignalsBase, oIndicators As EldeLin.CIndicatorLibBase, oPlot As EldeLin.CSystemPlotBase)
        ' Plotting always covers every record, from 0 to NumRec - 1.
        Call RunSignals(0, oDP.NumRec - 1, oDP, oSignals, _
            oIndicators, oPlot, True)
    End Sub

    Private Sub RunSignals(lStartRec As Integer, lEndRec As Integer, oDP As EldeLin.CNSDPBase, oSignals As EldeLin.CSignalsBase, oIndicators As EldeLin.CIndicatorLibBase, oPlot As EldeLin.CSystemPlotBase, bPlot As Boolean)


        Dim afCCI() As Single
        Dim lDataLength As Integer

        lDataLength = lEndRec - lStartRec + 1

        ' Needs more bars than the CCI period: with lStartRec 0, lEndRec 11 gives length 12 and
        ' proceeds, while lEndRec 10 gives 11 and exits.
        If lDataLength <= 0 Or mnPeriods < 1 Or lDataLength <= mnPeriods Then
            Exit Sub
        End If

        If oIndicators.indCCI(lStartRec, lDataLength, oDP.ArrHigh(), _
            oDP.ArrLow, oDP.ArrClose, mnPeriods, afCCI) = False Then Exit Sub

        ' Signal generation starts mnPeriods bars after lStartRec, skipping the CCI look-back;
        ' because the length exceeds mnPeriods, this start never passes lEndRec, and afCCI is read
        ' there by absolute bar index.
        GenerateSignalsCTX1(lStartRec + mnPeriods, lEndRec, oDP, oIndicators, afCCI, oSignals)


    End Sub

    Private Sub GenerateSignalsCTX1(lStartRec As Integer, lEndRec As Integer, oDP As EldeLin.CNSDPBase, oIndicators As EldeLin.CIndicatorLibBase, ByRef afDest() As Single, oSignals As EldeLin.CSignalsBase)


        ' Fixed settings: TII inputs 60 and 30, and 14- and 2-bar periods for Wilder's volatility,
        ' with the same 2 and 14 also passed to the gap counter.
        Const nWaveCountRequired As Integer = 60
        Const nWaveHeight As Single = 30
        Const nBreakoutPeriod As Integer = 14
        Const nShortPeriod As Integer = 2

        'Parameter values
        Dim afClose() As Single = oDP.ArrClose()

        Dim afHighestHigh() As Single
        Dim afTII() As Single
        Dim afGapCounter() As Single
        Dim afVolatility1() As Single
        Dim afVolatility2() As Single

        Dim afHigh() As Single = oDP.ArrHigh()
        Dim afLow() As Single = oDP.ArrLow()

        Dim fLowerZone As Single
        Dim fUpperZone As Single


        Dim bFirstCross As Boolean
        Dim bLongArmed As Boolean
        Dim bShortArmed As Boolean
        Dim bJustCrossed As Boolean
        Dim lBar As Integer
        Dim fLastBar As Single
        Dim bCrossInto As Boolean
        Dim nCrossIntoCode As Integer
        Dim abLongEntries() As Boolean
        Dim abShortEntries() As Boolean

        ' Each filter indicator covers the same range; if any call fails, the method returns with
        ' no signals added.
        If Not oIndicators.indHighestHigh(lStartRec, lEndRec - lStartRec + 1, _
                afHigh, 5, afHighestHigh) Then Exit Sub

        If Not oIndicators.indTrendIntensityIndex(lStartRec, lEndRec - lStartRec + 1, _
              afClose, nWaveCountRequired, nWaveHeight, afTII) Then Exit Sub

        If Not oIndicators.indGapCounter(lStartRec, lEndRec - lStartRec + 1, _
            oDP.ArrOpen, afHigh, _
            afLow, afClose, _
            nShortPeriod, 1, _
            enuPriceUnit.enuPriceUnitPoints, nBreakoutPeriod, True, False, _
            afGapCounter) Then Exit Sub

        If Not oIndicators.indWildersVolatility(lStartRec, lEndRec - lStartRec + 1, _
            afHigh, afLow, afClose, nBreakoutPeriod, afVolatility1) Then Exit Sub

        If Not oIndicators.indWildersVolatility(lStartRec, lEndRec - lStartRec + 1, _
                afHigh, afLow, afClose, nShortPeriod, afVolatility2) Then Exit Sub

        'Initialize variables
        fLowerZone = -100
        fUpperZone = 100

        bFirstCross = True
        bLongArmed = False
        bShortArmed = False

        lBar = lStartRec
        ' Sized to lEndRec so entries can be stored by absolute bar index from 0 to lEndRec.
        ReDim abLongEntries(lEndRec)
        ReDim abShortEntries(lEndRec)

        If lBar <= lEndRec Then
            fLastBar = afDest(lBar)
            lBar += 1
        End If

        Do While (lBar <= lEndRec)

            ' Entry tests run first and need the side to be armed, the previous CCI beyond the
            ' zone, and the current value turning back. bJustCrossed is False until the first
            ' entry and blocks these tests on the bar right after an entry. Example: CCI -90,
            ' -120, -130, -110 arms long at -120 (first cross), skips -130 because it is still
            ' falling, and marks a long entry at -110.
            If Not bJustCrossed AndAlso bLongArmed AndAlso fLastBar < fLowerZone AndAlso afDest(lBar) > fLastBar Then
                'The signal turned up below the lower zone (long entry)
                bCrossInto = True
                abLongEntries(lBar) = True
                nCrossIntoCode = 1
                bLongArmed = False
                ' A long entry arms the short side, so the next entry can only be a turn-down
                ' above +100 unless the CCI first re-crosses below -100.
                bShortArmed = True
            ElseIf Not bJustCrossed AndAlso bShortArmed AndAlso fLastBar > fUpperZone AndAlso afDest(lBar) < fLastBar Then
                'The signal turned down above the upper zone (short entry)
                bCrossInto = True
                abShortEntries(lBar) = True
                nCrossIntoCode = 2
                bLongArmed = True
                bShortArmed = False
            ElseIf fLastBar > fLowerZone AndAlso afDest(lBar) < fLowerZone Then
                'The signal crossed below the lower zone
                If nCrossIntoCode = 1 OrElse bFirstCross Then
                    nCrossIntoCode = 0
                    bLongArmed = True
                    bFirstCross = False
                End If
            ElseIf fLastBar < fUpperZone AndAlso afDest(lBar) > fUpperZone Then
                'The signal crossed above the upper zone
                If nCrossIntoCode = 2 OrElse bFirstCross Then
                    nCrossIntoCode = 0
                    bShortArmed = True
                    bFirstCross = False
                End If
            End If

            ' A flag set on this bar becomes bJustCrossed for exactly the next bar and then
            ' clears, giving a one-bar pause after each entry.
            If bCrossInto = True Then
                bJustCrossed = True
                bCrossInto = False
            Else
                If bJustCrossed = True Then
                    bJustCrossed = False
                End If
            End If

            fLastBar = afDest(lBar)
            lBar = lBar + 1
        Loop

        For lBar = lStartRec To lEndRec
            If abLongEntries(lBar) = True Then

                ' Keeps a long entry only when all four hold: the low is below the 5-bar highest
                ' high minus 14-period volatility, TII exceeds 95, the gap counter is below 1, and
                ' the close is more than a quarter of the 2-period volatility under the high.
                If (afLow(lBar) < (afHighestHigh(lBar) - afVolatility1(lBar))) AndAlso (afTII(lBar) > 95) AndAlso afGapCounter(lBar) < 1 AndAlso afClose(lBar) < afHigh(lBar) - afVolatility2(lBar) * 0.25 Then
                    oSignals.AddSignalToPlot(enuSignals.enuSignalsLong, lBar, afDest(lBar), enuPCDChartZone.enuChartZoneSystemPlot)
                End If
            End If
        Next lBar

    End Sub


End Class
