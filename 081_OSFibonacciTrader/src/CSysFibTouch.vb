' Trading system that turns swing pivots from CPivots into long and short signals at a Fibonacci
' level of the latest swing. Each time a pivot is confirmed, RunSignals recomputes an entry price
' as the Level parameter times the newest high-to-low range, measured from the newest pivot. On
' later bars without a new pivot, once three pivots have passed, it signals when the length-2
' highest-high and lowest-low series straddle that price with Confirm Size ATRs to spare on one
' side. CreatePlot and CreateSignals both run RunSignals, which draws only when called from
' CreatePlot.
Imports System.Drawing

Public Class CSysFibTouch : Inherits EldeLin.CSystemBase

    Public Sub New()
        MyBase.New()

        Dim asBaseDescription As String = " " 'set short description to a single space to avoid default name
        Dim asLineNames() As String = {"Long Fib Level", "Short Fib Level"}

        Dim anSignalColours() As Color = {Color.Green, Color.Red}
        Dim aenuLineStyle() As EldeLin.enuLineStyle = {EldeLin.enuLineStyle.enuLineStyleSolid, EldeLin.enuLineStyle.enuLineStyleSolid}
        Dim asLineWidth() As Int16 = {1, 1}
        Dim asParams() As String = {"Pivot Sense", "ATR Periods", "Level", "Confirm Size"}
        Dim aenuParamTypes() As EldeLin.enuParamType = {EldeLin.enuParamType.enuParamTypeFloat, EldeLin.enuParamType.enuParamTypePeriod, EldeLin.enuParamType.enuParamTypeFloat, EldeLin.enuParamType.enuParamTypeFloat}
        ' Defaults are a sensitivity of 2, 50 ATR periods, a level of 1.618 of the swing range and
        ' a confirmation of 0.5 ATR.
        Dim afDefaultParam() As Single = {2, 50, 1.618, 0.5}
        Dim afDefaultParamMin() As Single = {0, 2, 0.38, 0}
        Dim afDefaultParamMax() As Single = {10, 100, 3.618, 5}
        Dim afDefaultOptStart() As Single = {0, 2, 0.38, 0}
        Dim afDefaultOptStop() As Single = {10, 100, 3.618, 5}
        Dim afDefaultParamStep() As Single = {1, 1, 1, 0.25}
        Dim abParamsUsed() As Boolean = {False, False, False, False}

        MyBase.InitializeSystem(EldeLin.enuSystemClass.enuSystemClassPattern)
        MyBase.InitializeDescription("Fibonacci Level Touch", "Fib-T", asBaseDescription)
        MyBase.InitializeDisplaySettings(2, asLineNames, anSignalColours, aenuLineStyle, asLineWidth)
        MyBase.InitializeParameters(4, asParams, aenuParamTypes, afDefaultParam)
        MyBase.InitializeParameterDisplaySettings(afDefaultParamMin, afDefaultParamMax)
        MyBase.InitializeOptimization(afDefaultOptStart, afDefaultOptStop, afDefaultParamStep, abParamsUsed)

    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase)

        ' Covers every bar with drawing switched on, and adds signals as well.
        RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True, manLineColor, manLineStyle, manLineWidth)


    End Sub

    Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase)
        ' gets called once for every pass

        RunSignals(nStartRec, nEndRec, oDP, oSignals, oIndicators, Nothing, False, manLineColor, manLineStyle, manLineWidth)

    End Sub

    Public Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer

        ' Warm-up equals the largest ATR period the run may use; the Single is converted to
        ' Integer on return.
        WarmupPeriod = afMaxParam(1)

    End Function


    Private Sub RunSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oInd As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase, ByVal bPlot As Boolean, ByVal anColor() As Integer, ByVal anStyle() As EldeLin.enuLineStyle, ByVal anWidth() As Int16)

        Dim apiv As CPivots
        Dim afh() As Single
        Dim afp() As Single
        Dim afl() As Single
        Dim afclose() As Single

        Dim fEntryZone As Single
        Dim fTriggerPercent As Single
        Dim fConfirmPercent As Single
        Dim fSense As Single
        Dim nAtrPeriods As Integer

        Dim atr() As Single
        Dim afHigh() As Single
        Dim afLow() As Single

        fSense = ParameterValue(0)
        nAtrPeriods = CInt(ParameterValue(1))
        fTriggerPercent = ParameterValue(2)
        fConfirmPercent = ParameterValue(3)

        afHigh = oDP.ArrHigh
        afLow = oDP.ArrLow
        afclose = oDP.ArrClose
        ReDim afp(oDP.NumRec - 1)
        afh = Nothing
        afl = Nothing
        atr = Nothing

        Dim nBar As Integer
        Dim nBarCount As Integer = 0
        Dim nEntryValue As Single

        ' CPivots reads bar 1 when it is built, so fewer than two bars produce nothing.
        If oDP.NumRec < 2 Then
            ' Must be at least two bars to caculate.
            Exit Sub
        End If

        ' Any failing library call ends the run with no signals.
        If Not oInd.indWildersVolatility(0, oDP.NumRec, afHigh, afLow, afclose, nAtrPeriods, atr) Then Exit Sub
        ' These length-2 series, rather than the single bar's high and low, are what the triggers
        ' test against the entry price.
        If Not oInd.indHighestHigh(0, oDP.NumRec, afHigh, 2, afh) Then Exit Sub
        If Not oInd.indLowestLow(0, oDP.NumRec, afLow, 2, afl) Then Exit Sub

        apiv = New CPivots(afHigh, afLow, afclose, 0, fSense)
        afp(0) = apiv.bCalculatePivots(afHigh, afLow, afclose, atr, 0)

        For nBar = 1 To oDP.NumRec - 1

            afp(nBar) = apiv.bCalculatePivots(afHigh, afLow, afclose, atr, nBar)

            ' A positive return means a new low pivot was just stored, so the entry price is
            ' measured up from it: high 120, low 100 and level 1.618 give 132.36, while 0.618
            ' gives 112.36.
            If afp(nBar) > 0 Then
                ' pivot high taken out, calculate new entry zone
                nEntryValue = apiv.afLowPivot(0) + (fTriggerPercent * (apiv.afHighPivot(0) - apiv.afLowPivot(0)))
                nBarCount = nBarCount + 1

            ElseIf afp(nBar) < 0 Then
                ' pivot low taken out, calculate new entry zone
                nEntryValue = apiv.afHighPivot(0) - (fTriggerPercent * (apiv.afHighPivot(0) - apiv.afLowPivot(0)))
                ' A negative return means a new high was stored, so the entry price runs down from
                ' it: 120 - 0.618 * 20 = 107.64. Both branches count pivots in nBarCount.
                nBarCount = nBarCount + 1

            Else
                ' Signals are tested only on bars without a new pivot and after three pivots,
                ' which also guarantees that nEntryValue has been set. A falling swing is tested
                ' for shorts and a rising one for longs, and every qualifying bar adds its own
                ' signal.
                If nBarCount > 2 And apiv.nPivotType < 0 Then

                    ' if new pivot broken placed opposide side of entry zone, Short Setup
                    ' check for short trigger
                    If afl(nBar) <= nEntryValue And afh(nBar) > (nEntryValue + (fConfirmPercent * atr(nBar))) Then
                        ' Short: the low series reaches the entry price and the high series stands
                        ' more than Confirm Size ATRs above it; entry 107.64, confirm 0.5 and ATR
                        ' 2 need a low at or below 107.64 and a high above 108.64.
                        oSignals.AddSignal(EldeLin.enuSignals.enuSignalsShort, nBar)

                        If bPlot Then
                            ' Draws the unconfirmed leg from the newest high to the running low
                            ' candidate, then the completed leg between the newest high and low,
                            ' using the short line settings.
                            oPlot.PlotPriceLine(apiv.anHighBar(0), apiv.afHighPivot(0), apiv.nNewPivotBar, apiv.fNewPivot, manLineColor(1), manLineStyle(1), manLineWidth(1))
                            oPlot.PlotPriceLine(apiv.anHighBar(0), apiv.afHighPivot(0), apiv.anLowBar(0), apiv.afLowPivot(0), manLineColor(1), manLineStyle(1), manLineWidth(1))
                        End If
                    End If

                ElseIf nBarCount > 2 And apiv.nPivotType > 0 Then

                    ' if new pivot broken placed opposide side of entry zone, Long Setup
                    ' check for long trigger
                    If afl(nBar) < (nEntryValue - (fConfirmPercent * atr(nBar))) And afh(nBar) >= nEntryValue Then
                        ' Long is the mirror case: the high series reaches the entry price while
                        ' the low series sits more than Confirm Size ATRs below it.
                        oSignals.AddSignal(EldeLin.enuSignals.enuSignalsLong, nBar)
                        If bPlot Then
                            ' The same two legs for a long, starting from the newest low and using
                            ' the long line settings.
                            oPlot.PlotPriceLine(apiv.anLowBar(0), apiv.afLowPivot(0), apiv.nNewPivotBar, apiv.fNewPivot, manLineColor(0), manLineStyle(0), manLineWidth(0))
                            oPlot.PlotPriceLine(apiv.anHighBar(0), apiv.afHighPivot(0), apiv.anLowBar(0), apiv.afLowPivot(0), manLineColor(0), manLineStyle(0), manLineWidth(0))
                        End If

                    End If
                End If
            End If


        Next nBar

        apiv = Nothing

    End Sub

End Class
