Imports System.Drawing
Imports EldeLin

Public Class CSystemVWAPBounce
    Inherits CSystemBase

#Region " Constructors "

    ''' <summary>
    ''' Sets up seven display lines and fourteen parameters; every parameter array indexed 0 to
    ''' 13 must stay aligned with sParamNames.
    ''' </summary>
    Public Sub New()
        Dim strDescriptionShort, strDescriptionLong As String

        strDescriptionShort = "VWAP-B"

        'Build a string that describes this system in detail
        strDescriptionLong = "" & _
            "Uses the VWAP Bands indicator to fire bounce in the direction of short term trend."

        '------------------------------------------------------------------------
        'Initialize the system description
        InitializeSystem(enuSystemClass.enuSystemClassMovingAverage)

        InitializeDescription("VWAP Bounce", strDescriptionShort, strDescriptionLong)

        '------------------------------------------------------------------------
        'Initialize Display Settings (Signal Lines)
        Dim sSignalNames(6) As String
        ' Slots 0 to 2 are the lower bands, 3 is the centre and 4 to 6 are the upper bands;
        ' CreatePlot and the signal calls pick colors and styles by these slots.
        sSignalNames(0) = "Low3"
        sSignalNames(1) = "Low2"
        sSignalNames(2) = "Low1"
        sSignalNames(3) = "VWAP Indicator"
        sSignalNames(4) = "High1"
        sSignalNames(5) = "High2"
        sSignalNames(6) = "High3"

        Dim arrForeColors(6) As Color
        arrForeColors(0) = Color.Green
        arrForeColors(1) = Color.Green
        arrForeColors(2) = Color.Green
        arrForeColors(3) = Color.Blue
        arrForeColors(4) = Color.Red
        arrForeColors(5) = Color.Red
        arrForeColors(6) = Color.Red

        Dim arrLineStyles(6) As enuLineStyle
        arrLineStyles(0) = enuLineStyle.enuLineStyleSolid
        arrLineStyles(1) = enuLineStyle.enuLineStyleSolid
        arrLineStyles(2) = enuLineStyle.enuLineStyleSolid
        arrLineStyles(3) = enuLineStyle.enuLineStyleSolid
        arrLineStyles(4) = enuLineStyle.enuLineStyleSolid
        arrLineStyles(5) = enuLineStyle.enuLineStyleSolid
        arrLineStyles(6) = enuLineStyle.enuLineStyleSolid

        Dim nLineWidths(6) As Int16
        nLineWidths(0) = 1
        nLineWidths(1) = 1
        nLineWidths(2) = 1
        nLineWidths(3) = 1
        nLineWidths(4) = 1
        nLineWidths(5) = 1
        nLineWidths(6) = 1

        'Initialize the signal line display (default line widths)
        InitializeDisplaySettings(sSignalNames.Length, sSignalNames, arrForeColors, arrLineStyles, Nothing)

        '------------------------------------------------------------------------
        'Initialize Parameters
        Dim sParamNames(13) As String
        sParamNames(0) = "Boundary"
        sParamNames(1) = "Boundary Periods"
        sParamNames(2) = "Use Band"
        sParamNames(3) = "Method"
        sParamNames(4) = "Periods"
        sParamNames(5) = "Anchor Size (ATRs)"
        sParamNames(6) = "Anchor Lookback (bars)"
        sParamNames(7) = "ARM Level (ATRs)"
        sParamNames(8) = "Cushion (ATRs)"
        sParamNames(9) = "Trigger Distance (ATRs)"
        sParamNames(10) = "TriggerTime (bars)"
        sParamNames(11) = "ATR Periods"
        sParamNames(12) = "Deviations (Bands)"
        sParamNames(13) = "Plot Bands"

        Dim enuParamTypes(13) As enuParamType
        enuParamTypes(0) = enuParamType.enuParamTypeEnum
        enuParamTypes(1) = enuParamType.enuParamTypeInteger
        enuParamTypes(2) = enuParamType.enuParamTypeEnum
        enuParamTypes(3) = enuParamType.enuParamTypeEnum
        enuParamTypes(4) = enuParamType.enuParamTypePeriod
        enuParamTypes(5) = enuParamType.enuParamTypeFloat
        enuParamTypes(6) = enuParamType.enuParamTypeInteger
        enuParamTypes(7) = enuParamType.enuParamTypeFloat
        enuParamTypes(8) = enuParamType.enuParamTypeFloat
        enuParamTypes(9) = enuParamType.enuParamTypeInteger
        enuParamTypes(10) = enuParamType.enuParamTypeInteger
        enuParamTypes(11) = enuParamType.enuParamTypePeriod
        enuParamTypes(12) = enuParamType.enuParamTypeFloat
        enuParamTypes(13) = enuParamType.enuParamTypeBoolean

        Dim fDefaults(13) As Single
        Dim fIncrements(13) As Single
        Dim fMaximums(13) As Single
        Dim fMinimums(13) As Single
        Dim fOptMaximums(13) As Single
        Dim fOptIncrements(13) As Single
        Dim bAllowOptimize(13) As Boolean
        Dim bDisplayFlags(13) As Boolean

        ' A Boundary default of 1 is Daily in its list, which becomes periodicity 2 once read.
        fDefaults(0) = 1
        fDefaults(1) = 1
        fDefaults(2) = 0
        fDefaults(3) = 1
        fDefaults(4) = 100
        fDefaults(5) = 2
        fDefaults(6) = 10
        fDefaults(7) = 0.5
        fDefaults(8) = 0.5
        fDefaults(9) = 0.5
        fDefaults(10) = 20
        fDefaults(11) = 50
        fDefaults(12) = 1
        fDefaults(13) = 1

        fIncrements(0) = 1
        fIncrements(1) = 1
        fIncrements(2) = 0
        fIncrements(3) = 1
        fIncrements(4) = 1
        fIncrements(5) = 0.1
        fIncrements(6) = 1
        fIncrements(7) = 0.1
        fIncrements(8) = 0.1
        fIncrements(9) = 1
        fIncrements(10) = 0.1
        fIncrements(11) = 1
        fIncrements(12) = 0.1
        fIncrements(13) = False

        fMaximums(0) = 3
        fMaximums(1) = 100
        fMaximums(2) = 3
        fMaximums(3) = 3
        fMaximums(4) = 300
        fMaximums(5) = 10
        fMaximums(6) = 20
        fMaximums(7) = 10
        fMaximums(8) = 10
        fMaximums(9) = 200
        fMaximums(10) = 10
        fMaximums(11) = 20
        fMaximums(12) = 3
        fMaximums(13) = 1

        fMinimums(0) = 1
        fMinimums(1) = 1
        fMinimums(2) = 0
        fMinimums(3) = 1
        fMinimums(4) = 5
        fMinimums(5) = 0.5
        fMinimums(6) = 1
        fMinimums(7) = 0.1
        fMinimums(8) = 0.5
        fMinimums(9) = 1
        fMinimums(10) = 0.1
        fMinimums(11) = 1
        fMinimums(12) = 0.1
        fMinimums(13) = False

        fOptMaximums(0) = 3
        fOptMaximums(1) = 100
        fOptMaximums(2) = 3
        fOptMaximums(3) = 3
        fOptMaximums(4) = 200
        fOptMaximums(5) = 10
        fOptMaximums(6) = 20
        fOptMaximums(7) = 10
        fOptMaximums(8) = 10
        fOptMaximums(9) = 200
        fOptMaximums(10) = 10
        fOptMaximums(11) = 20
        fOptMaximums(12) = 3
        fOptMaximums(13) = 1

        fOptIncrements(0) = 1
        fOptIncrements(1) = 1
        fOptIncrements(2) = 1
        fOptIncrements(3) = 1
        fOptIncrements(4) = 5
        fOptIncrements(5) = 0.5
        fOptIncrements(6) = 1
        fOptIncrements(7) = 0.1
        fOptIncrements(8) = 0.5
        fOptIncrements(9) = 1
        fOptIncrements(10) = 1
        fOptIncrements(11) = 1
        fOptIncrements(12) = 0.1
        fOptIncrements(13) = 1

        bAllowOptimize(0) = False
        bAllowOptimize(1) = False
        bAllowOptimize(2) = False
        bAllowOptimize(3) = False
        bAllowOptimize(4) = False
        bAllowOptimize(5) = False
        bAllowOptimize(6) = False
        bAllowOptimize(7) = False
        bAllowOptimize(8) = False
        bAllowOptimize(9) = False
        bAllowOptimize(10) = False
        bAllowOptimize(11) = False
        bAllowOptimize(12) = False
        bAllowOptimize(13) = False

        bDisplayFlags(0) = False
        bDisplayFlags(1) = False
        bDisplayFlags(2) = False
        bDisplayFlags(3) = True
        bDisplayFlags(4) = False
        bDisplayFlags(5) = False
        bDisplayFlags(6) = False
        bDisplayFlags(7) = False
        bDisplayFlags(8) = False
        bDisplayFlags(9) = False
        bDisplayFlags(10) = False
        bDisplayFlags(11) = False
        bDisplayFlags(12) = False
        bDisplayFlags(13) = False

        'Initialize the system parameters
        InitializeParameters(sParamNames.Length, sParamNames, enuParamTypes, fDefaults)

        'Initialize the parameter display
        Dim nSeparatorLine(3) As Integer
        Dim sInt32ValueNames(2)() As String
        nSeparatorLine(0) = 4
        nSeparatorLine(1) = 0
        nSeparatorLine(2) = 5
        nSeparatorLine(3) = 3

        'Legal values of the list parameters
        Dim nLegalValues()() As Integer
        ' Each inner array lists the legal values of one list parameter, and the matching
        ' array of labels must have the same length; "0 - VWAP" to "4 - All" are the values
        ' CreateSignals reads as the selected band.
        nLegalValues = New Integer()() {New Integer() {1, 2, 3, 4}, New Integer() {0, 0, 0}, New Integer() {0, 1, 2, 3, 4}, New Integer() {1, 2, 3}}
        sInt32ValueNames = New String()() {New String() {"1 - Daily", "2 - Weekly", "3 - Monthly", "4 - Quarterly"}, New String() {"", "", ""}, New String() {"0 - VWAP", "1 - First", "2 - Second", "3 - Third", "4 - All"}, New String() {"1. ABS(VWAP - Close)", "2. VWAP - Close", "3. Close"}}
        'now call the display
        InitializeParameterDisplaySettings(fIncrements, _
                                        fMaximums, _
                                        bDisplayFlags, _
                                        nSeparatorLine, _
                                        nLegalValues, _
                                        sInt32ValueNames)

        'initiallize the optimization settings
        InitializeOptimization(fMinimums, _
                                        fOptMaximums, _
                                        fOptIncrements, _
                                        bAllowOptimize)

    End Sub

#End Region

#Region " Base Class Overrides "
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer

        ' This is the longer of Periods and ATR Periods; the defaults of 100 and 50 give 100.
        Return Math.Max(CInt(mafParamValue(4)), CInt(mafParamValue(11)))
    End Function

    Public Overrides Sub CreateSignals(nStartRec As Integer, _
                                nEndRec As Integer, _
                                oDP As CNSDPBase, _
                                oSignals As CSignalsBase, _
                                oIndicators As CIndicatorLibBase)
        Dim nMethod As Integer
        Dim nPeriods As Integer
        Dim nDeviations As Single
        Dim anUseBand As Integer
        Dim nVWAPPeriodicity As Integer
        Dim afBandLevel() As Single = Nothing

        Dim afBandLevels(3)() As Single
        Dim afVWAPLevel(3)() As Single

        Dim bResult As Boolean
        Dim nBand As Integer
        Dim nSelectedBand As Integer
        Dim anDates() As Integer = Nothing

        Dim oDP_Local As CNSDPBase = oDP
        Dim oIndicators_Local As CIndicatorLibBase = oIndicators
        Dim nStartRec_Local As Integer = nStartRec
        ' This is an inclusive count, so records 0 to 99 give a lookback of 100.
        Dim nLookBack_Local As Integer = nEndRec - nStartRec + 1

        'Get all of the parameter settings
        nVWAPPeriodicity = CInt(mafParamValue(0) + 1)
        ' The periodicity above is Boundary plus one, so Daily (1) reaches the indicator as 2.
        ' Boundary Periods goes in as the indicator's method argument and Method as its band
        ' argument.
        nMethod = CInt(mafParamValue(1))
        anUseBand = CInt(mafParamValue(3))
        nPeriods = CInt(mafParamValue(4))
        nDeviations = mafParamValue(12)

        Dim nDates() As Date = oDP.ArrDate()
        Dim nHigh() As Single = oDP.ArrHigh()
        Dim nLow() As Single = oDP.ArrLow()
        Dim nClose() As Single = oDP.ArrClose()
        Dim nVolume() As Single = oDP.ArrVolume

        ' The VWAP level arrays are filled in reverse slot order (2, 1, 0), and slot 3 of both
        ' arrays is never filled. On failure no signals are created.
        bResult = CVWAPBandsIndicator.indVWAPBands(oDP_Local, oIndicators_Local, nStartRec_Local, nLookBack_Local, nVWAPPeriodicity, nMethod, anUseBand, nPeriods, nDeviations, nDates, nHigh, nLow, nClose, nVolume, _
                            afVWAPLevel(2), afVWAPLevel(1), afVWAPLevel(0), afBandLevel, afBandLevels(0), afBandLevels(1), afBandLevels(2), anDates)

        If Not bResult Then
            Return
        End If

        ' 0 runs only the centre VWAP, 1 to 3 run one band pair, and 4 runs the centre and all
        ' three pairs.
        nSelectedBand = CInt(mafParamValue(2))

        'Run the VWAP itself
        If nSelectedBand = 4 OrElse nSelectedBand = 0 Then
            ' The centre line is both the side filter and the level tested, for longs and
            ' shorts. Every call passes False for breakout and reversal, so only the bounce
            ' rules apply.
            RunSystemSignals(True, afBandLevel, afBandLevel, oDP, oSignals, Nothing, False, mafParamValue(8), mafParamValue(9), mafParamValue(5), CInt(mafParamValue(6)), CInt(mafParamValue(10)), CInt(mafParamValue(11)), ArrLineColor(3), False, mafParamValue(7), False)
            RunSystemSignals(False, afBandLevel, afBandLevel, oDP, oSignals, Nothing, False, mafParamValue(8), mafParamValue(9), mafParamValue(5), CInt(mafParamValue(6)), CInt(mafParamValue(10)), CInt(mafParamValue(11)), ArrLineColor(3), False, mafParamValue(7), False)
        End If

        If nSelectedBand = 4 Then
            'Run the VWAP bands
            For nBand = 0 To 2
                ' Longs test the lower-band arrays (afBandLevels, drawn in the Low slots) and
                ' shorts test the upper ones (afVWAPLevel, drawn in the High slots), both
                ' filtered against the centre VWAP.
                RunSystemSignals(True, afBandLevel, afBandLevels(nBand), oDP, oSignals, Nothing, False, mafParamValue(8), mafParamValue(9), mafParamValue(5), CInt(mafParamValue(6)), CInt(mafParamValue(10)), CInt(mafParamValue(11)), ArrLineColor(nBand), False, mafParamValue(7), False)
                RunSystemSignals(False, afBandLevel, afVWAPLevel(nBand), oDP, oSignals, Nothing, False, mafParamValue(8), mafParamValue(9), mafParamValue(5), CInt(mafParamValue(6)), CInt(mafParamValue(10)), CInt(mafParamValue(11)), ArrLineColor(3 + nBand), False, mafParamValue(7), False)
            Next
        ElseIf nSelectedBand > 0 Then
            'Run the selected band
            RunSystemSignals(True, afBandLevel, afBandLevels(nSelectedBand - 1), oDP, oSignals, Nothing, False, mafParamValue(8), mafParamValue(9), mafParamValue(5), CInt(mafParamValue(6)), CInt(mafParamValue(10)), CInt(mafParamValue(11)), ArrLineColor(nSelectedBand), False, mafParamValue(7), False)
            RunSystemSignals(False, afBandLevel, afVWAPLevel(nSelectedBand - 1), oDP, oSignals, Nothing, False, mafParamValue(8), mafParamValue(9), mafParamValue(5), CInt(mafParamValue(6)), CInt(mafParamValue(10)), CInt(mafParamValue(11)), ArrLineColor(3 + nSelectedBand), False, mafParamValue(7), False)
        End If

    End Sub

    Public Overrides Sub CreatePlot(oDP As CNSDPBase, oSignals As CSignalsBase, oIndicators As CIndicatorLibBase, oPlot As CSystemPlotBase)

        Dim nVWAPPeriodicity As Integer
        Dim afBandLevel() As Single = Nothing
        Dim anDates() As Integer

        Dim afVWAPLevel(3)() As Single
        Dim afBandLevels(3)() As Single

        Dim nBand As Integer
        Dim nSelectedBand As Integer

        'Get all of the parameter settings

        nVWAPPeriodicity = CInt(mafParamValue(0) + 1)
        ' The bands are recomputed over the whole series, from record 0 to NumRec, independent
        ' of any signal range.
        If Not CVWAPBandsIndicator.indVWAPBands(oDP, oIndicators, 0, oDP.NumRec, nVWAPPeriodicity, CInt(mafParamValue(1)), CInt(mafParamValue(3)), CInt(mafParamValue(4)), mafParamValue(12), oDP.ArrDate(), oDP.ArrHigh(), oDP.ArrLow(), oDP.ArrClose(), oDP.ArrVolume(), afVWAPLevel(2), afVWAPLevel(1), afVWAPLevel(0), afBandLevel, afBandLevels(0), afBandLevels(1), afBandLevels(2), anDates) Then
            Return
        End If

        'plot the band
        If mafParamValue(13) <> 0 Then
            ' The centre uses display slot 3, afVWAPLevel(n) uses slot 4 + n, and
            ' afBandLevels(n) uses slot n.
            CVWAPIndicator.PlotBand(oPlot, oDP.Periodicity, nVWAPPeriodicity, oDP.NumRec, afBandLevel, anDates, manLineColor(3), manLineStyle(3), manLineWidth(3))
            For nBand = 0 To 2
                CVWAPIndicator.PlotBand(oPlot, oDP.Periodicity, nVWAPPeriodicity, oDP.NumRec, afVWAPLevel(nBand), anDates, manLineColor(4 + nBand), manLineStyle(4 + nBand), manLineWidth(4 + nBand))
                CVWAPIndicator.PlotBand(oPlot, oDP.Periodicity, nVWAPPeriodicity, oDP.NumRec, afBandLevels(nBand), anDates, manLineColor(nBand), manLineStyle(nBand), manLineWidth(nBand))
            Next
        End If

        ' The signals repeat the CreateSignals selection, but pass the plot along.
        nSelectedBand = CInt(mafParamValue(2))

        'Run the VWAP itself
        If nSelectedBand = 4 OrElse nSelectedBand = 0 Then
            RunSystemSignals(True, afBandLevel, afBandLevel, oDP, oSignals, oPlot, True, mafParamValue(8), mafParamValue(9), mafParamValue(5), CInt(mafParamValue(6)), CInt(mafParamValue(10)), CInt(mafParamValue(11)), ArrLineColor(3), False, mafParamValue(7), False)
            RunSystemSignals(False, afBandLevel, afBandLevel, oDP, oSignals, oPlot, True, mafParamValue(8), mafParamValue(9), mafParamValue(5), CInt(mafParamValue(6)), CInt(mafParamValue(10)), CInt(mafParamValue(11)), ArrLineColor(3), False, mafParamValue(7), False)
        End If

        If nSelectedBand = 4 Then
            'Run the VWAP bands
            For nBand = 0 To 2
                RunSystemSignals(True, afBandLevel, afBandLevels(nBand), oDP, oSignals, oPlot, True, mafParamValue(8), mafParamValue(9), mafParamValue(5), CInt(mafParamValue(6)), CInt(mafParamValue(10)), CInt(mafParamValue(11)), ArrLineColor(nBand), False, mafParamValue(7), False)
                RunSystemSignals(False, afBandLevel, afVWAPLevel(nBand), oDP, oSignals, oPlot, True, mafParamValue(8), mafParamValue(9), mafParamValue(5), CInt(mafParamValue(6)), CInt(mafParamValue(10)), CInt(mafParamValue(11)), ArrLineColor(4 + nBand), False, mafParamValue(7), False)
            Next
        ElseIf nSelectedBand <> 0 Then
            'Run the selected band
            RunSystemSignals(True, afBandLevel, afBandLevels(nSelectedBand - 1), oDP, oSignals, oPlot, True, mafParamValue(8), mafParamValue(9), mafParamValue(5), CInt(mafParamValue(6)), CInt(mafParamValue(10)), CInt(mafParamValue(11)), ArrLineColor(3 + nSelectedBand), False, mafParamValue(7), False)
            RunSystemSignals(False, afBandLevel, afVWAPLevel(nSelectedBand - 1), oDP, oSignals, oPlot, True, mafParamValue(8), mafParamValue(9), mafParamValue(5), CInt(mafParamValue(6)), CInt(mafParamValue(10)), CInt(mafParamValue(11)), ArrLineColor(3 - nSelectedBand), False, mafParamValue(7), False)
        End If


    End Sub
#End Region

#Region " System Signal Code "
    ''' <summary>
    ''' Splits the series into runs of constant band level, tests each run with TestVWAPLevel
    ''' and posts a Long or Short signal at the close of each signal bar. afVWAP and afBandLevel
    ''' are indexed by bar number, the same as oDP.
    ''' </summary>
    Public Sub RunSystemSignals(ByVal bLong As Boolean, _
                                ByVal afVWAP() As Single, _
                                ByVal afBandLevel() As Single, _
                                ByVal oDP As CNSDPBase, _
                                ByVal oSignals As CSignalsBase, _
                                ByVal oPlot As IOTSystemPlot, ByVal bPlot As Boolean, _
                                ByVal fCushionSize As Single, _
                                ByVal fTriggerDistance As Single, _
                                ByVal fAnchorSize As Single, _
                                ByVal nAnchorLookback As Integer, ByVal nTriggerTime As Integer, ByVal nATRPeriod As Integer, ByVal nLineColor As Integer, ByVal bBreakOutSystem As Boolean, ByVal fARMLevel As Single, ByVal bReversalSystem As Boolean)
        Dim fBandLevel As Single
        Dim fARMValue As Single

        Dim nStartBar As Integer
        Dim nEndBar As Integer
        Dim nBar As Integer
        Dim nLastBar As Integer
        Const MAX_ANCHOR_DISTANCE As Integer = 100

        Dim anARMBar() As Integer = Nothing
        Dim anSignalBar() As Integer = Nothing
        Dim afTrigger() As Single = Nothing
        Dim afCushionValue() As Single = Nothing

        Dim nBandCounter As Integer
        Dim nBandCounter2 As Integer

        Dim nLastCrossedBar As Integer
        Dim bNewCrossDetected As Boolean

        fBandLevel = afBandLevel(0)
        nLastCrossedBar = 0

        For nBandCounter = 1 To afBandLevel.Length - 1
            ' Leading zero levels are skipped; the first nonzero value becomes the current
            ' level and its bar becomes the segment start.
            If fBandLevel = 0 Then
                fBandLevel = afBandLevel(nBandCounter)
                nLastCrossedBar = nBandCounter
            Else
                ' Bars on the wrong side of the centre VWAP are passed over without ending the
                ' segment, so a level change seen on such a bar is handled on the next bar on
                ' the right side.
                If (bLong AndAlso oDP.High(nBandCounter) < afVWAP(nBandCounter)) OrElse (Not bLong AndAlso oDP.Low(nBandCounter) > afVWAP(nBandCounter)) Then
                    'the bar is on the wrong side of the VWAP
                    Continue For
                Else
                    ' A changed level closes the run: bars from nLastCrossedBar to the
                    ' previous bar are tested against the old level, then the new level starts
                    ' a run at this bar.
                    If fBandLevel <> afBandLevel(nBandCounter) Then
                        'check the system signals
                        nLastBar = nBandCounter - 1
                        bNewCrossDetected = TestVWAPLevel(bLong, fBandLevel, oDP, fCushionSize, fTriggerDistance, fAnchorSize, nAnchorLookback, nTriggerTime, nATRPeriod, bBreakOutSystem, fARMLevel, nLastCrossedBar, nLastBar, anARMBar, anSignalBar, afTrigger, afCushionValue, fARMValue, bReversalSystem)
                        If bNewCrossDetected Then
                            For nBandCounter2 = 0 To anARMBar.Length - 1
                                If bLong Then
                                    oSignals.AddSignalToPlot(enuSignals.enuSignalsLong, anSignalBar(nBandCounter2), oDP.Close(anSignalBar(nBandCounter2)), enuPCDChartZone.enuChartZonePricePlot)
                                Else
                                    oSignals.AddSignalToPlot(enuSignals.enuSignalsShort, anSignalBar(nBandCounter2), oDP.Close(anSignalBar(nBandCounter2)), enuPCDChartZone.enuChartZonePricePlot)
                                End If
                            Next
                        End If
                        fBandLevel = afBandLevel(nBandCounter)
                        nLastCrossedBar = nBandCounter
                    End If
                End If
            End If
        Next

        ' The last run, which no level change closes, is tested through the final bar.
        nLastBar = afBandLevel.Length - 1
        'check the system signals
        bNewCrossDetected = TestVWAPLevel(bLong, fBandLevel, oDP, fCushionSize, fTriggerDistance, fAnchorSize, nAnchorLookback, nTriggerTime, nATRPeriod, bBreakOutSystem, fARMLevel, nLastCrossedBar, nLastBar, anARMBar, anSignalBar, afTrigger, afCushionValue, fARMValue, bReversalSystem)
        If bNewCrossDetected Then
            For nBandCounter2 = 0 To anARMBar.Length - 1
                If bLong Then
                    oSignals.AddSignalToPlot(enuSignals.enuSignalsLong, anSignalBar(nBandCounter2), oDP.Close(anSignalBar(nBandCounter2)), enuPCDChartZone.enuChartZonePricePlot)
                Else
                    oSignals.AddSignalToPlot(enuSignals.enuSignalsShort, anSignalBar(nBandCounter2), oDP.Close(anSignalBar(nBandCounter2)), enuPCDChartZone.enuChartZonePricePlot)
                End If
            Next
        End If
    End Sub

    Friend Function TestVWAPLevel(ByVal bLong As Boolean, _
                                ByVal fVWAPLevel As Single, _
                                ByVal oDP As CNSDPBase, _
                                ByVal fCushionSize As Single, _
                                ByVal fTriggerDistance As Single, _
                                ByVal fAnchorSize As Single, _
                                ByVal nAnchorLookback As Integer, ByVal nTriggerTime As Integer, ByVal nATRPeriod As Integer, ByVal bBreakOutSystem As Boolean, ByVal fARMLevel As Single, _
                                ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByRef anARMRec() As Integer, ByRef anSignalRec() As Integer, ByRef afTrigger() As Single, ByRef afCushionValue() As Single, ByRef fARMValue As Single, ByVal bReversalSystem As Boolean) As Boolean

        Dim bResult As Boolean
        Dim fAnchor As Single
        Dim fCurATR As Single
        Dim fRecATR As Single
        Dim bARMCrossed As Boolean
        Dim fCushionValue As Single
        Dim fTrigger As Single
        Dim nARMCounter As Integer
        Dim nCurRec As Integer
        Dim nCurSignal As Integer

        ' The out arrays are rebuilt on every call, so results from an earlier band segment
        ' are discarded.
        ReDim anARMRec(10)
        ReDim anSignalRec(10)
        ReDim afTrigger(10)
        ReDim afCushionValue(10)

        'Get the current ATR
        fCurATR = oDP.ATREx(nStartRec, nATRPeriod)
        ' The ATR is read once at the segment's first bar, so the ARM level stays fixed for
        ' the whole segment, while cushion, trigger and anchor use the ATR of the arming bar.
        For nCurRec = nStartRec To nEndRec
            'Calculate the ARM level
            If bLong Then
                'ARM level is the level of the band + ARM level
                fARMValue = fVWAPLevel + fARMLevel * fCurATR * CInt(IIf(bBreakOutSystem, -1, 1))
                ' A long bounce with level 100, ARM 0.5 and ATR 2 gives ARM 101; the bar arms
                ' when its Low drops below 101 after the previous Low held at or above it.
                ' Breakout mode moves the level to 99 and looks for the High rising through
                ' it. nCurRec > 0 keeps bar -1 from being read.
                If bBreakOutSystem Then
                    bARMCrossed = (nCurRec > 0 AndAlso oDP.High(nCurRec) - fARMValue > 0 AndAlso oDP.High(nCurRec - 1) <= fARMValue)
                Else
                    bARMCrossed = (nCurRec > 0 AndAlso oDP.Low(nCurRec) - fARMValue < 0 AndAlso oDP.Low(nCurRec - 1) >= fARMValue)
                End If
            Else
                'ARM level is the level of the band - ARM level
                fARMValue = fVWAPLevel - fARMLevel * fCurATR * CInt(IIf(bBreakOutSystem, -1, 1))
                ' Mirror of the long case: level 100 gives ARM 99 for a short bounce, armed
                ' when the High rises above 99 after the previous High stayed at or below it.
                If bBreakOutSystem Then
                    bARMCrossed = (nCurRec > 0 AndAlso oDP.Low(nCurRec) - fARMValue < 0 AndAlso oDP.Low(nCurRec - 1) >= fARMValue)
                Else
                    bARMCrossed = (nCurRec > 0 AndAlso oDP.High(nCurRec) - fARMValue > 0 AndAlso oDP.High(nCurRec - 1) <= fARMValue)
                End If
            End If
            ' Start record 0 lets the penetration and anchor windows reach back before the
            ' segment start, limited only by the anchor lookback.
            If bARMCrossed Then
                'test the penetration
                bResult = IsValidPenetration(bLong, oDP, 0, nCurRec, nAnchorLookback, fARMValue, bReversalSystem)
                ' With level 100, ATR 2 and the defaults (cushion 0.5, trigger 0.5, anchor 2),
                ' a long gets cushion 99, trigger 101 and anchor 104, and a short gets 101, 99
                ' and 96.
                If bResult Then
                    'get the cushion value and the trigger value
                    fRecATR = oDP.ATREx(nCurRec, nATRPeriod)
                    'long cushion is the level of the band - (cushion * atr), short cushion is the level of the band + (cushion * atr)
                    fCushionValue = fVWAPLevel - fCushionSize * fRecATR * CInt(IIf(bLong, 1, -1))
                    'long trigger is the level of the band + (trigger * atr), short trigger is the level of the band - (trigger * atr)
                    fTrigger = fVWAPLevel + fTriggerDistance * fRecATR * CInt(IIf(bLong, 1, -1))
                    'long anchor is the level of the band + (anchor * atr), short anchor is the level of the band - (anchor * atr), reversed for breakouts
                    fAnchor = fVWAPLevel + fAnchorSize * fRecATR * CInt(IIf(bLong, 1, -1)) * CInt(IIf(bBreakOutSystem, -1, 1))
                    'test the anchor
                    bResult = IsValidAnchor(bLong, fAnchor, oDP, nAnchorLookback, 0, nCurRec, bBreakOutSystem)
                    ' The trigger search ends at nEndRec, the last bar of this band segment,
                    ' so a signal must fire before the band level changes.
                    If bResult Then
                        ' the signal fires only if price crosses the trigger before penetrating the cushion
                        If IsPriceAcrossTrigger(bLong, fTrigger, oDP, fCushionValue, nTriggerTime, nCurRec, nEndRec, bBreakOutSystem, nCurSignal) Then
                            anSignalRec(nARMCounter) = nCurSignal
                            anARMRec(nARMCounter) = nCurRec
                            afTrigger(nARMCounter) = fTrigger
                            afCushionValue(nARMCounter) = fCushionValue
                            nARMCounter = nARMCounter + 1
                            ' Capacity starts at 11 slots. After every tenth record the upper
                            ' bound grows to count + 10, so 10 records give 21 slots and the
                            ' next write always has a free slot.
                            If nARMCounter Mod 10 = 0 Then
                                ReDim Preserve anARMRec(nARMCounter + 10)
                                ReDim Preserve anSignalRec(nARMCounter + 10)
                                ReDim Preserve afTrigger(nARMCounter + 10)
                                ReDim Preserve afCushionValue(nARMCounter + 10)
                            End If
                            ' Setting the loop variable to the signal bar makes the scan
                            ' resume on the bar after the signal, so no new ARM is searched
                            ' for while a found trade is still unfolding.
                            nCurRec = nCurSignal
                        End If
                    End If
                End If
            End If
        Next

        ' With no signal the arrays keep 11 unfilled slots; callers read them only after a
        ' True result.
        If nARMCounter = 0 Then
            Return False
        Else
            ' This always holds because capacity stays above the count. Trimming leaves
            ' exactly one slot per signal, which RunSystemSignals relies on when it loops to
            ' anARMBar.Length - 1.
            If nARMCounter < anARMRec.Length Then
                ReDim Preserve anARMRec(nARMCounter - 1)
                ReDim Preserve anSignalRec(nARMCounter - 1)
                ReDim Preserve afTrigger(nARMCounter - 1)
                ReDim Preserve afCushionValue(nARMCounter - 1)
            End If
            Return True
        End If
    End Function

    'CHART-REVERSAL SUPPORT LEVEL RULES

    'DEFINITION: The level of a bar (or a series of bars) represents
    '            the Low for Up Support Levels and Highs for Down
    '            support lines.  This level can be either a point
    '            on a barchart or a trendline on a chart.
    'LEGAL: The level of a bar or series of bars is the closest that we can place
    '       a single support line.
    'ILLEGAL: No date level less than the Low of the bar (Long) chosen or the high
    '         of the bar (Short) chosen is legal.  If a juncture of trendlines is
    '         used, no line can be drawn inside the angle formed by the two lines must
    '         always connect the recent extreme points of the two lines

    Private Function IsValidPenetration(ByVal bLong As Boolean, ByVal oDP As CNSDPBase, ByVal nStartRec As Integer, ByVal nCurRec As Integer, ByVal nLookBack As Integer, ByVal fARMValue As Single, ByVal bReversalSystem As Boolean) As Boolean
        Dim nCounter As Integer

        ' Without reversal mode every arm passes; CreateSignals and CreatePlot always pass
        ' False here.
        If Not bReversalSystem Then
            Return True
        End If

        'Adjust the lookback range if necessary
        If nCurRec - nLookBack > nStartRec Then
            ' Same window as the anchor test: the nLookBack bars before nCurRec, not earlier
            ' than nStartRec.
            nStartRec = nCurRec - nLookBack
        End If

        ' In reversal mode a long is rejected if any earlier bar in the window already had its
        ' Low below the ARM level, and a short if any High was above it, so only the first
        ' penetration counts.
        If bLong Then
            For nCounter = nStartRec To nCurRec - 1
                If oDP.Low(nCounter) - fARMValue < 0 Then Return False
            Next
        Else
            For nCounter = nStartRec To nCurRec - 1
                If oDP.High(nCounter) - fARMValue > 0 Then Return False
            Next
        End If

        Return True

    End Function

    'CHART-REVERSAL SUPPORT ANCHOR RULES

    'DEFINITION:The anchor is the kay support level where a buyer is willing to buy
    '           in increasing quantities.  The anchor must be below the ARM (Long) or
    '           above the ARM (Short).  The anchor works to limit losses by preventing
    '           trades from being initiated too far below the support line of a chart.
    '           In reality the anchor should be set as wide as possible without
    '           penalizing a trade.
    'LEGAL:All Long anchors below the level of the ARM
    '      All Short anchors above the level of the ARM (manual exception to margin)
    'ILLEGAL:Anchors above the ARM for Long signals and below the ARM for Short signals

    Friend Function IsValidAnchor(ByVal bLong As Boolean, _
                            ByVal fAnchor As Single, _
                            ByVal oDP As CNSDPBase, _
                            ByVal nAnchorLookback As Integer, _
                            ByVal nStartRec As Integer, _
                            ByVal nCurRec As Integer, _
                            ByVal bBreakOutSystem As Boolean) As Boolean

        Dim fLine As Single
        Dim nLine As Integer

        ' The window is the nAnchorLookback bars before nCurRec, never earlier than nStartRec;
        ' nCurRec 50 with lookback 10 scans bars 40 to 49, and nCurRec itself is excluded.
        If nCurRec - nAnchorLookback > nStartRec Then
            nStartRec = nCurRec - nAnchorLookback
        End If

        ' In breakout mode a long needs the lowest Low in the window at or below the anchor,
        ' and a short needs the highest High at or above it.
        If bBreakOutSystem Then

            'get the anchor level from the lookback in the reverse direction
            If bLong Then
                'get the lowest low
                fLine = Single.MaxValue
            End If

            For nLine = nStartRec To nCurRec - 1
                If bLong Then
                    If fLine > oDP.Low(nLine) Then fLine = oDP.Low(nLine)
                Else
                    'get the highest high
                    If fLine < oDP.High(nLine) Then fLine = oDP.High(nLine)
                End If
            Next

            If Not bLong Then
                Return fLine >= fAnchor
            Else
                Return fLine <= fAnchor
            End If

        Else
            ' In bounce mode a long needs some High in the window at or above the anchor (104
            ' in the example above), and a short needs some Low at or below it, so price must
            ' have come from at least the anchor distance away.
            If Not bLong Then
                'get the lowest low
                fLine = Single.MaxValue
            End If

            For nLine = nStartRec To nCurRec - 1
                If Not bLong Then
                    If fLine > oDP.Low(nLine) Then fLine = oDP.Low(nLine)
                Else
                    'get the highest high
                    If fLine < oDP.High(nLine) Then fLine = oDP.High(nLine)
                End If
            Next


            ' If the window is empty the loop never runs: a long keeps 0 and a short keeps
            ' Single.MaxValue, so a positive anchor fails.
            If bLong Then
                Return fLine >= fAnchor
            Else
                Return fLine <= fAnchor
            End If
        End If
    End Function

    'CHART-REVERSAL SUPPORT TRIGGER RULES

    'DEFINITION:The trigger is the level above the ARM (for Shorts) or
    '           below the ARM (for Longs) where the price must go in
    '           order for the trigger to be activated.  If price moves
    '           inline with the trader (above the Buy level) and then
    '           trades press the level for Shorts, and below the SELL
    '           level for Longs, then the trigger is activated.
    'LEGAL: All actions that result in the price move to the trigger level for
    '       Longs and Shorts will have a legal STOP price
    'ILLEGAL: Price action that violates the level of the Buy trigger for Longs
    '         price action above the SELL trigger level for Shorts violate
    '         trading system rules.

    Friend Function IsPriceAcrossTrigger( _
                    ByVal bLong As Boolean, _
                    ByVal fTrigger As Single, _
                    ByVal oDP As CNSDPBase, _
                    ByVal fcushionValue As Single, _
                    ByVal nTriggerTime As Integer, _
                    ByVal nCurRec As Integer, _
                    ByVal nEndRec As Integer, ByVal bBreakOutSystem As Boolean, _
                    ByRef nSignalRec As Integer) As Boolean

        Dim nRec As Integer

        ' The window runs from the arming bar to nTriggerTime bars later, clipped to nEndRec;
        ' arming at bar 50 with trigger time 20 scans bars 50 to 70, the arming bar included.
        If nCurRec + nTriggerTime < nEndRec Then
            nEndRec = nCurRec + nTriggerTime
        End If

        For nRec = nCurRec To nEndRec
            If bLong Then
                ' The cushion test comes first, so a bar lying wholly beyond the cushion ends
                ' the search even if its close would also pass the trigger.
                If oDP.High(nRec) < fcushionValue Then
                    'exit if the cushion is penetrated
                    Exit For
                End If
                ' The signal bar is the first close beyond the trigger; nSignalRec is left
                ' untouched when False is returned.
                If oDP.Close(nRec) > fTrigger Then
                    nSignalRec = nRec
                    Return True
                End If
            Else
                If oDP.Low(nRec) > fcushionValue Then
                    'exit if the cushion is penetrated
                    Exit For
                End If
                If oDP.Close(nRec) < fTrigger Then
                    nSignalRec = nRec
                    Return True
                End If
            End If
        Next

        'OK, the price did not cross the trigger so this trade is nullified
        Return False
    End Function
#End Region

#Region " Helper Functions "

    ''' <summary>
    ''' Keeps up to nNumLevels horizontal segments, each two points from (nStartRec, fValue) to
    ''' (nEndRec, fValue); nLineIndex is the caller's running count.
    ''' </summary>
    Public Sub AddPlotLine(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal fValue As Single, ByRef afX(,) As Single, ByRef afY(,) As Single, ByRef anBox() As Integer, _
                     ByRef anNumPoints() As Integer, ByRef anStyleIndex() As Int16, ByRef anLineColor() As Integer, ByRef anLineStyle() As enuLineStyle, _
                     ByRef anLineWidth() As Int16, ByRef nLineIndex As Integer, ByVal nLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Int16, ByVal nNumLevels As Integer)

        Dim nIndex As Integer
        Dim nLevel As Integer

        ' An index of zero reallocates every array, dropping all earlier lines.
        If nLineIndex = 0 Then
            ReDim afX(nNumLevels - 1, 1)
            ReDim afY(nNumLevels - 1, 1)
            ReDim anBox(nNumLevels - 1)
            ReDim anNumPoints(nNumLevels - 1)
            ReDim anStyleIndex(nNumLevels - 1)
            ReDim anLineColor(nNumLevels - 1)
            ReDim anLineStyle(nNumLevels - 1)
            ReDim anLineWidth(nNumLevels - 1)
        End If

        ' Once every row is filled, the X and Y rows shift up by one, dropping row
        ' 0, and the new segment goes into the last row; the other arrays are not shifted.
        If nLineIndex >= nNumLevels Then
            nLevel = nNumLevels - 1
            For nIndex = 1 To nLevel
                afX(nIndex - 1, 0) = afX(nIndex, 0)
                afX(nIndex - 1, 1) = afX(nIndex, 1)
                afY(nIndex - 1, 0) = afY(nIndex, 0)
                afY(nIndex - 1, 1) = afY(nIndex, 1)
            Next
        Else
            nLevel = nLineIndex
        End If

        ' This is reached only when nNumLevels is 0 or less, and nothing is written.
        If nLevel < 0 Then
            Return
        End If

        afX(nLevel, 0) = nStartRec
        afX(nLevel, 1) = nEndRec
        afY(nLevel, 0) = fValue
        afY(nLevel, 1) = fValue
        ' The optional arrays may be Nothing and are then skipped; afX, afY and anNumPoints
        ' must already be allocated.
        If Not anBox Is Nothing Then
            anBox(nLevel) = 0
        End If
        anNumPoints(nLevel) = 2
        If Not anStyleIndex Is Nothing Then
            anStyleIndex(nLevel) = CShort(nLevel)
        End If
        If Not anLineColor Is Nothing Then
            anLineColor(nLevel) = nLineColor
        End If
        If Not anLineStyle Is Nothing Then
            anLineStyle(nLevel) = nLineStyle
        End If
        If Not anLineWidth Is Nothing Then
            anLineWidth(nLevel) = nLineWidth
        End If
        ' The count stops at nNumLevels, so later calls keep replacing the last row.
        If nLineIndex <= nNumLevels - 1 Then
            nLineIndex = nLineIndex + 1
        End If

    End Sub

#End Region

End Class
