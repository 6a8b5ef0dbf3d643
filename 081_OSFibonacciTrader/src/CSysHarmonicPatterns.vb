' Scans a price series for five-point harmonic chart patterns and emits a long or short signal,
' optionally drawing the pattern, when one is found. The constructor registers three plot lines
' and nine parameters with the base class, and CreatePlot and CreateSignals both delegate to
' RunSignals. RunSignals computes a Wilder volatility (ATR) series and steps a CPivots tracker bar
' by bar. It waits for price to bounce a set number of ATRs off the forming pivot, then snaps four
' swing ratios to Fibonacci levels with FindFibLevel and hands them to CheckPattern. The
' pattern-enable flags are class fields refreshed from the parameter values at the start of every
' RunSignals call.
#Region "Option Statements"

Option Strict On
Option Explicit On
Option Infer Off

#End Region

#Region "CSysHarmonicPatterns Class"

''' <summary>
''' A system for identifying and plotting harmonic chart patterns as detailed
''' in Scott Carney's ‘Harmonic Trading’ strategy. 
''' </summary>
Public Class CSysHarmonicPatterns

    Inherits EldeLin.CSystemBase

    ''' <summary>
    ''' Fibonacci ratio buckets returned by FindFibLevel. Members run from 1 to 15 in ascending
    ''' ratio order, and the Identify functions depend on that order for range tests. For example,
    ''' AC &gt;= Fib38 And AC &lt;= Fib89 accepts 0.382, 0.5, 0.618, 0.786 and 0.886. FibOther sits
    ''' last, so it fails every upper-bounded range, and a member inserted between two others would
    ''' fall inside any range spanning them.
    ''' </summary>
    Public Enum enuFib
        Fib38 = 1
        Fib50
        Fib62
        Fib79
        Fib89
        Fib100
        Fib113
        Fib127
        Fib162
        Fib200
        Fib224
        Fib262
        Fib300
        Fib362
        FibOther
    End Enum

    ''' <summary>
    ''' Pattern-enable flags, overwritten from parameters 3 to 8 at the start of each RunSignals
    ''' call and read only by CheckPattern, so they hold the values of the most recent run.
    ''' </summary>
    Dim bABCD As Boolean
    Dim bBat As Boolean
    Dim bButterfly As Boolean
    Dim bCrab As Boolean
    Dim bGartley As Boolean
    Dim b50 As Boolean

#Region "CSysHarmonicPatterns Procedures"

    ''' <summary>
    ''' Set the model variables
    ''' </summary>
    Public Sub New()


        Dim sComment As String = " "

        ' The three display arrays are index-aligned: entry 0 styles the long pattern legs, entry
        ' 1 the short pattern legs and entry 2 the colour of the pattern name text, matching the
        ' count of 3 passed to InitializeDisplaySettings.
        Dim asDisplayName(2) As String
        asDisplayName(0) = "Long Pattern"
        asDisplayName(1) = "Short Pattern"
        asDisplayName(2) = "Ratio"

        Dim aclrLine(2) As System.Drawing.Color
        aclrLine(0) = System.Drawing.Color.Green
        aclrLine(1) = System.Drawing.Color.Red
        aclrLine(2) = System.Drawing.Color.Black

        Dim aenuLineStyle(2) As EldeLin.enuLineStyle
        aenuLineStyle(0) = EldeLin.enuLineStyle.enuLineStyleSolid
        aenuLineStyle(1) = EldeLin.enuLineStyle.enuLineStyleSolid
        aenuLineStyle(2) = EldeLin.enuLineStyle.enuLineStyleSolid

        Dim anLineWidth(2) As Short
        anLineWidth(0) = 1
        anLineWidth(1) = 1
        anLineWidth(2) = 1

        ' The nine parameter arrays are index-aligned with asParamName, and RunSignals reads them
        ' by position: 0 pivot sense, 1 ATR periods, 2 bounce size, 3 to 8 pattern switches in
        ' this name order, so reordering names changes what each read means.
        Dim asParamName As String() = {"Pivot Sense", "ATR Periods", "Bounce Size", "AB=CD", "Bat", "Butterfly", "Crab", "Gartley", "5-0"}
        Dim aenuParamType As EldeLin.enuParamType() = {EldeLin.enuParamType.enuParamTypeFloat, EldeLin.enuParamType.enuParamTypePeriod, EldeLin.enuParamType.enuParamTypeFloat, EldeLin.enuParamType.enuParamTypeBoolean, _
                                                      EldeLin.enuParamType.enuParamTypeBoolean, EldeLin.enuParamType.enuParamTypeBoolean, EldeLin.enuParamType.enuParamTypeBoolean, EldeLin.enuParamType.enuParamTypeBoolean, _
                                                      EldeLin.enuParamType.enuParamTypeBoolean}
        Dim afMaxParam() As Single = {2, 50, 0.5, -1, -1, -1, -1, -1, -1}
        Dim afDisplayMinParam() As Single = {0, 2, 0, -1, -1, -1, -1, -1, -1}
        Dim afDisplayMaxParam() As Single = {10, 100, 5, 0, 0, 0, 0, 0, 0}
        Dim afMinParam() As Single = {0, 2, 0, -1, -1, -1, -1, -1, -1}
        ' Each pattern switch defaults to 0, which RunSignals treats as disabled, so no pattern is
        ' tested until a user sets one nonzero.
        Dim afDefaultParam() As Single = {10, 100, 5, 0, 0, 0, 0, 0, 0}
        Dim afParamStepSize() As Single = {1, 1, 0.25, 1, 1, 1, 1, 1, 1}
        Dim abOptimize() As Boolean = {False, False, False, False, False, False, False, False, False}


        InitializeSystem(EldeLin.enuSystemClass.enuSystemClassPattern)

        InitializeDescription("Harmonic Patterns", "HP", sComment)

        InitializeDisplaySettings(3, asDisplayName, aclrLine, aenuLineStyle, anLineWidth)

        InitializeParameters(9, asParamName, aenuParamType, afMaxParam)
        InitializeParameterDisplaySettings(afDisplayMinParam, afDisplayMaxParam)

        InitializeOptimization(afMinParam, afDefaultParam, afParamStepSize, abOptimize)


    End Sub


    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Find the harmonic patterns over all records and plot them.
    ''' </summary>
    ''' <param name="oDP">Price and date object</param>
    ''' <param name="oSignals">Signals object</param>
    ''' <param name="oIndicators">Indicators library object</param>
    ''' <param name="oPlot">Plot object</param>
    ''' -----------------------------------------------------------------------------
    Public Overrides Sub CreatePlot(ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase)

        ' Scans every record with bPlot True, so each match is both signalled and drawn.
        RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True, manLineColor, manLineStyle, manLineWidth)

    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Find the harmonic patterns and add their signals without plotting.
    ''' </summary>
    ''' <param name="oDP">Price and date object</param>
    ''' <param name="oSignals">Signals object</param>
    ''' <param name="oIndicators">Indicators library object</param>
    ''' -----------------------------------------------------------------------------
    Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase)

        ' Passes Nothing for the plot object, which RunSignals tolerates because every oPlot use
        ' there sits behind the bPlot test.
        RunSignals(nStartRec, nEndRec, oDP, oSignals, oIndicators, Nothing, False, manLineColor, manLineStyle, manLineWidth)

    End Sub


    Public Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer

        ' Index 1 is the ATR Periods slot, so an ATR period of 50 gives a warm-up of 50 bars.
        WarmupPeriod = CInt(afMaxParam(1))

    End Function

#Region "Harmonic Pattern Procedures"

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Walk the pivots, check the Fibonacci ratios of the last swings against the
    ''' enabled harmonic patterns, add a signal for each pattern found and
    ''' optionally plot its legs and name.
    ''' </summary>
    ''' <param name="oDP">Price and date object</param>
    ''' <param name="oIndicators">Indicators library object</param>
    ''' <param name="oPlot">Plot object</param>
    ''' -----------------------------------------------------------------------------
    Private Sub RunSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, _
                           ByVal oPlot As EldeLin.CSystemPlotBase, ByVal bPlot As Boolean, ByVal anColor() As Integer, ByVal anStyle() As EldeLin.enuLineStyle, ByVal anWidth() As Short)


        ' Parameters are read by position: index 2 is the bounce size in ATR multiples, index 1
        ' the ATR period count and index 0 the pivot sensitivity handed to CPivots.
        Dim fBounceSize As Single = ParameterValue(2)
        Dim fNewPivotSinceLastBounce As Single
        Dim nCount As Integer
        Dim abTopOK As Boolean
        Dim abBotOK As Boolean
        Dim nPeriods As Integer = CInt(ParameterValue(1))
        Dim fSense As Single = ParameterValue(0)
        Dim afHigh() As Single = oDP.ArrHigh
        Dim afLow() As Single = oDP.ArrLow
        Dim afClose() As Single = oDP.ArrClose
        ' Starts as Nothing and is indexed per bar below, so it relies on indWildersVolatility
        ' filling it.
        Dim afATR() As Single = Nothing
        Dim enuPivot1 As enuFib
        Dim enuPivot2 As enuFib
        Dim enuPivot3 As enuFib
        Dim enuPivot4 As enuFib
        Dim sMsg As String = Nothing

        ' Any nonzero parameter value enables a pattern, so both 1 and -1 switch it on.
        bABCD = (mafParamValue(3) <> 0)
        bBat = (mafParamValue(4) <> 0)
        bButterfly = (mafParamValue(5) <> 0)
        bCrab = (mafParamValue(6) <> 0)
        bGartley = (mafParamValue(7) <> 0)
        b50 = (mafParamValue(8) <> 0)

        ' With fewer than two records the loop below would have no bars after the seeding call, so
        ' the method stops before computing volatility.
        If oDP.NumRec < 2 Then Exit Sub

        oIndicators.indWildersVolatility(0, oDP.NumRec, afHigh, afLow, afClose, nPeriods, afATR)

        Dim oPivots As New CPivots(afHigh, afLow, afClose, 0, fSense)
        With oPivots
            ' Bar 0 is passed separately to seed the tracker, then the loop feeds bars 1 onward
            ' one at a time, and the members read below are taken after each bar's call.
            .bCalculatePivots(afHigh, afLow, afClose, afATR, 0)
            For i As Integer = 1 To oDP.NumRec - 1
                ' A nonzero return counts as a new pivot, and nCount gates the pattern tests
                ' below.
                If .bCalculatePivots(afHigh, afLow, afClose, afATR, i) <> 0 Then
                    nCount += 1
                End If

                ' If last pivot was a peak then look for a new low pivot
                If .nPivotType < 0 Then
                    ' Long setup: the close must rise above the forming low by fBounceSize times
                    ' this bar's ATR. For example, a low of 100 with ATR 2 and bounce 5 needs a
                    ' close above 110. abTopOK stops the same swing from being tested twice; it is
                    ' cleared here and set again only in the Else branch.
                    If afClose(i) > (.fNewPivot + (fBounceSize * afATR(i))) And abTopOK Then
                        ' Stores the pivot level at this bounce. The variable is shared with the
                        ' short branch, so each side's re-arm test compares against whichever
                        ' bounce came last.
                        fNewPivotSinceLastBounce = .fNewPivot
                        abTopOK = False
                        ' Five points are needed, so tests wait until more than four pivots have
                        ' been counted.
                        If nCount > 4 Then
                            ' The points afLowPivot(1), afHighPivot(1), afLowPivot(0),
                            ' afHighPivot(0) and fNewPivot act as X, A, B, C and D, and the four
                            ' calls yield the XD, XB, AC and BD ratios in the order CheckPattern
                            ' takes them.
                            enuPivot1 = FindFibLevel(.afLowPivot(1), .afHighPivot(1), .fNewPivot)
                            enuPivot2 = FindFibLevel(.afLowPivot(1), .afHighPivot(1), .afLowPivot(0))
                            enuPivot3 = FindFibLevel(.afHighPivot(1), .afLowPivot(0), .afHighPivot(0))
                            enuPivot4 = FindFibLevel(.afLowPivot(0), .afHighPivot(0), .fNewPivot)

                            ' CheckPattern writes the matched name into sMsg, and the signal is
                            ' placed on the bounce bar i rather than on the pivot bar.
                            If CheckPattern(enuPivot1, enuPivot2, enuPivot3, enuPivot4, sMsg) Then
                                oSignals.AddSignal(EldeLin.enuSignals.enuSignalsLong, i)
                                If bPlot Then
                                    ' Draws the legs D-C, C-B, B-A and A-X with display entry 0,
                                    ' then writes the pattern name one ATR below point B in the
                                    ' entry 2 colour.
                                    oPlot.PlotPriceLine(.anHighBar(0), .afHighPivot(0), .nNewPivotBar, .fNewPivot, manLineColor(0), manLineStyle(0), manLineWidth(0))
                                    oPlot.PlotPriceLine(.anHighBar(0), .afHighPivot(0), .anLowBar(0), .afLowPivot(0), manLineColor(0), manLineStyle(0), manLineWidth(0))
                                    oPlot.PlotPriceLine(.anHighBar(1), .afHighPivot(1), .anLowBar(0), .afLowPivot(0), manLineColor(0), manLineStyle(0), manLineWidth(0))
                                    oPlot.PlotPriceLine(.anHighBar(1), .afHighPivot(1), .anLowBar(1), .afLowPivot(1), manLineColor(0), manLineStyle(0), manLineWidth(0))
                                    oPlot.PlotPriceText(.anLowBar(0), .afLowPivot(0) - afATR(i), sMsg, , , manLineColor(2))
                                End If
                            End If
                        End If
                    Else
                        ' Re-arms the long test once the forming pivot falls below the level
                        ' stored at the last bounce of either side.
                        If .fNewPivot < fNewPivotSinceLastBounce Then abTopOK = True
                    End If

                ' Mirrors the long branch for a forming high: a close below it by fBounceSize
                ' ATRs, gated by abBotOK, triggers the short test.
                ElseIf .nPivotType > 0 Then
                    ' If last pivot was a PeakAndValley then look for a new high pivot
                    If afClose(i) < (.fNewPivot - (fBounceSize * afATR(i))) And abBotOK Then
                        fNewPivotSinceLastBounce = .fNewPivot
                        abBotOK = False
                        If nCount > 4 Then

                            ' Here afHighPivot(1), afLowPivot(1), afHighPivot(0), afLowPivot(0)
                            ' and fNewPivot act as X, A, B, C and D, so the ratio roles match the
                            ' long case with highs and lows swapped.
                            enuPivot1 = FindFibLevel(.afHighPivot(1), .afLowPivot(1), .fNewPivot)
                            enuPivot2 = FindFibLevel(.afHighPivot(1), .afLowPivot(1), .afHighPivot(0))
                            enuPivot3 = FindFibLevel(.afLowPivot(1), .afHighPivot(0), .afLowPivot(0))
                            enuPivot4 = FindFibLevel(.afHighPivot(0), .afLowPivot(0), .fNewPivot)


                            ' A match adds a short signal at bar i and, when plotting, draws the
                            ' legs with display entry 1 and places the name one ATR below point B,
                            ' the high pivot.
                            If CheckPattern(enuPivot1, enuPivot2, enuPivot3, enuPivot4, sMsg) Then
                                oSignals.AddSignal(EldeLin.enuSignals.enuSignalsShort, i)
                                abBotOK = False
                                If bPlot Then
                                    oPlot.PlotPriceLine(.nNewPivotBar, .fNewPivot, .anLowBar(0), .afLowPivot(0), manLineColor(1), manLineStyle(1), manLineWidth(1))
                                    oPlot.PlotPriceLine(.anHighBar(0), .afHighPivot(0), .anLowBar(0), .afLowPivot(0), manLineColor(1), manLineStyle(1), manLineWidth(1))
                                    oPlot.PlotPriceLine(.anHighBar(0), .afHighPivot(0), .anLowBar(1), .afLowPivot(1), manLineColor(1), manLineStyle(1), manLineWidth(1))
                                    oPlot.PlotPriceLine(.anHighBar(1), .afHighPivot(1), .anLowBar(1), .afLowPivot(1), manLineColor(1), manLineStyle(1), manLineWidth(1))
                                    oPlot.PlotPriceText(.anHighBar(0), .afHighPivot(0) - afATR(i), sMsg, , , manLineColor(2))
                                End If
                            End If
                        End If
                    Else
                        ' Re-arms the short test once the forming pivot rises above the stored
                        ' bounce level.
                        If .fNewPivot > fNewPivotSinceLastBounce Then abBotOK = True
                    End If
                End If

            Next
        End With
    End Sub

    ''' <summary>
    ''' Measures the move from B to C as a fraction of the move from A to B and snaps it to the
    ''' nearest listed level, walking neighbouring pairs in ascending order. The first level closer
    ''' than its successor wins. Example: A 100, B 120, C 107.6 gives 12.4 / 20 = 0.62, nearer 0.618
    ''' than 0.5 or 0.79, so Fib62. Ratios below 0.382 still map to Fib38.
    ''' </summary>
    Private Function FindFibLevel(ByVal A As Single, ByVal B As Single, ByVal C As Single) As enuFib

        ' Absolute values make the ratio independent of direction, so the same call serves long
        ' and short legs. If A equals B, the Single division yields Infinity or NaN, and either
        ' fails every comparison and returns FibOther.
        Dim fRatio As Single = Math.Abs(B - C) / Math.Abs(A - B)
        If Math.Abs(fRatio - 0.382) < Math.Abs(fRatio - 0.5) Then
            Return enuFib.Fib38
        ElseIf Math.Abs(fRatio - 0.5) < Math.Abs(fRatio - 0.618) Then
            Return enuFib.Fib50
        ElseIf Math.Abs(fRatio - 0.618) < Math.Abs(fRatio - 0.79) Then
            Return enuFib.Fib62
        ElseIf Math.Abs(fRatio - 0.786) < Math.Abs(fRatio - 0.886) Then
            Return enuFib.Fib79
        ElseIf Math.Abs(fRatio - 0.886) < Math.Abs(fRatio - 1) Then
            Return enuFib.Fib89
        ElseIf Math.Abs(fRatio - 1) < Math.Abs(fRatio - 1.13) Then
            Return enuFib.Fib100
        ElseIf Math.Abs(fRatio - 1.13) < Math.Abs(fRatio - 1.27) Then
            Return enuFib.Fib113
        ElseIf Math.Abs(fRatio - 1.27) < Math.Abs(fRatio - 1.618) Then
            Return enuFib.Fib127
        ElseIf Math.Abs(fRatio - 1.618) < Math.Abs(fRatio - 2) Then
            Return enuFib.Fib162
        ElseIf Math.Abs(fRatio - 2) < Math.Abs(fRatio - 2.24) Then
            Return enuFib.Fib200
        ElseIf Math.Abs(fRatio - 2.24) < Math.Abs(fRatio - 2.618) Then
            Return enuFib.Fib224
        ElseIf Math.Abs(fRatio - 2.618) < Math.Abs(fRatio - 3) Then
            Return enuFib.Fib262
        ElseIf Math.Abs(fRatio - 3) < Math.Abs(fRatio - 3.618) Then
            Return enuFib.Fib300
        ElseIf Math.Abs(fRatio - 3.618) < Math.Abs(fRatio - 4) Then
            ' Anything nearer 4 than 3.618, that is above about 3.81, becomes FibOther. For
            ' example, 5 is 1.382 from 3.618 but 1 from 4.
            Return enuFib.Fib362
        Else
            Return enuFib.FibOther
        End If

    End Function

    ''' <summary>
    ''' Tries each enabled pattern in a fixed order and stops at the first match, leaving its name
    ''' in msg. Order settles overlaps: XD Fib79, XB Fib62, AC Fib79 and BD Fib127 satisfy both
    ''' Gartley and AB=CD, and report GARTLEY when Gartley is enabled. Alt-Bat and Bat share the
    ''' bBat switch.
    ''' </summary>
    Private Function CheckPattern(ByVal XD As enuFib, ByVal XB As enuFib, ByVal AC As enuFib, ByVal BD As enuFib, ByRef msg As String) As Boolean

        If bBat AndAlso IdentifyAltBat(XD, XB, AC, BD, msg) Then Return True
        If bBat AndAlso IdentifyBat(XD, XB, AC, BD, msg) Then Return True
        If bButterfly AndAlso IdentifyButterfly(XD, XB, AC, BD, msg) Then Return True
        If bGartley AndAlso IdentifyGartley(XD, XB, AC, BD, msg) Then Return True
        If bCrab AndAlso IdentifyCrab(XD, XB, AC, BD, msg) Then Return True
        If bABCD AndAlso IdentifyABCD(XD, XB, AC, BD, msg) Then Return True
        If b50 AndAlso Identify50(XD, XB, AC, BD, msg) Then Return True


        ' When nothing matches, msg keeps whatever it held before, which RunSignals never reads
        ' because it uses sMsg only after a True result.
        Return False

    End Function


    ''' <summary>
    ''' Butterfly: XD at 1.27 or 1.618, XB at 0.786, AC from 0.382 to 0.886 and BD from 1.618 to
    ''' 2.618, with the ranges relying on enuFib order.
    ''' </summary>
    Private Function IdentifyButterfly(ByVal XD As enuFib, ByVal XB As enuFib, ByVal AC As enuFib, ByVal BD As enuFib, ByRef msg As String) As Boolean

        If (XD = enuFib.Fib127 Or XD = enuFib.Fib162) And XB = enuFib.Fib79 And _
           (AC >= enuFib.Fib38 And AC <= enuFib.Fib89) And _
           (BD >= enuFib.Fib162 And BD <= enuFib.Fib262) Then

            msg = "BUTTERFLY"
            Return True

        Else

            Return False

        End If

    End Function


    ''' <summary>
    ''' Bat: XD at 0.886, XB at 0.382 or 0.5, AC from 0.382 to 0.886 and BD from 1.618 to 2.618.
    ''' </summary>
    Private Function IdentifyBat(ByVal XD As enuFib, ByVal XB As enuFib, ByVal AC As enuFib, ByVal BD As enuFib, ByRef msg As String) As Boolean

        If (XD = enuFib.Fib89) And _
           (XB = enuFib.Fib38 Or XB = enuFib.Fib50) And _
           (AC >= enuFib.Fib38 And AC <= enuFib.Fib89) And _
           (BD >= enuFib.Fib162 And BD <= enuFib.Fib262) Then

            msg = "BAT"
            Return True

        Else

            Return False

        End If

    End Function


    ''' <summary>
    ''' Crab: XD at 1.618, XB from 0.382 to 0.618, AC from 0.382 to 0.886 and BD from 2.24 to 3.618,
    ''' covering Fib224, Fib262, Fib300 and Fib362.
    ''' </summary>
    Private Function IdentifyCrab(ByVal XD As enuFib, ByVal XB As enuFib, ByVal AC As enuFib, ByVal BD As enuFib, ByRef msg As String) As Boolean

        If (XD = enuFib.Fib162) And _
           (XB = enuFib.Fib38 Or XB = enuFib.Fib50 Or XB = enuFib.Fib62) And _
           (AC >= enuFib.Fib38 And AC <= enuFib.Fib89) And _
           (BD >= enuFib.Fib224 And BD <= enuFib.Fib362) Then

            msg = "CRAB"
            Return True

        Else

            Return False

        End If

    End Function


    ''' <summary>
    ''' Gartley: XD at 0.786, XB at 0.618, AC from 0.382 to 0.886 and BD at 1.27 or 1.618, the only
    ''' two members from Fib127 to Fib162.
    ''' </summary>
    Private Function IdentifyGartley(ByVal XD As enuFib, ByVal XB As enuFib, ByVal AC As enuFib, ByVal BD As enuFib, ByRef msg As String) As Boolean

        If XD = enuFib.Fib79 And _
           XB = enuFib.Fib62 And _
           (AC >= enuFib.Fib38 And AC <= enuFib.Fib89) And _
           (BD <= enuFib.Fib162 And BD >= enuFib.Fib127) Then

            msg = "GARTLEY"
            Return True

        Else

            Return False

        End If

    End Function

    ''' <summary>
    ''' Alternate bat: XD at 1.13, XB at 0.382, AC from 0.382 to 0.886 and BD from 2.0 to 3.618.
    ''' </summary>
    Private Function IdentifyAltBat(ByVal XD As enuFib, ByVal XB As enuFib, ByVal AC As enuFib, ByVal BD As enuFib, ByRef msg As String) As Boolean


        If XD = enuFib.Fib113 And _
            XB = enuFib.Fib38 And _
            (AC >= enuFib.Fib38 And AC <= enuFib.Fib89) And _
            (BD >= enuFib.Fib200 And BD <= enuFib.Fib362) Then

            msg = "ALT-BAT"
            Return True

        Else

            Return False

        End If

    End Function

    ''' <summary>
    ''' Checks only the C and D legs, accepting AC 0.618 with BD 1.618 or AC 0.786 with BD 1.27. XD
    ''' and XB are ignored, so it can match points that fail every five-point test.
    ''' </summary>
    Private Function IdentifyABCD(ByVal XD As enuFib, ByVal XB As enuFib, ByVal AC As enuFib, ByVal BD As enuFib, ByRef msg As String) As Boolean

        If (AC = enuFib.Fib62 And BD = enuFib.Fib162) Or (AC = enuFib.Fib79 And BD = enuFib.Fib127) Then

            msg = "AB=CD"
            Return True

        Else

            Return False

        End If

    End Function

    ''' <summary>
    ''' 5-0: ignores XD and requires XB from 1.13 to 1.618, AC from 1.618 to 2.24 and BD at 0.5.
    ''' Because BD must be Fib50, no other test here accepts the same ratios.
    ''' </summary>
    Private Function Identify50(ByVal XD As enuFib, ByVal XB As enuFib, ByVal AC As enuFib, ByVal BD As enuFib, ByRef msg As String) As Boolean

        If (XB >= enuFib.Fib113 And XB <= enuFib.Fib162) And _
            (AC >= enuFib.Fib162 And AC <= enuFib.Fib224) And _
            (BD = enuFib.Fib50) Then

            msg = "5-0"
            Return True

        Else

            Return False

        End If

    End Function

#End Region

#End Region

End Class
#End Region
