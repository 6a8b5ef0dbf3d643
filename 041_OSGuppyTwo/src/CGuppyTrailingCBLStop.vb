' Trails a stop behind a countback line from CGuppyCBL.CalculateCountback, built from lows for
' longs and from highs for shorts, with the Count parameter as its count. CalculateExit walks the
' bars after entry. On a bar that makes a new extreme, it moves the stop to the rounded countback
' value, but only when that value improves the stop. It ends the trade on the first bar whose
' stop-side price reaches the stop. Plot repeats this walk for each trade from
' oSignals.GetNextTrade and draws the stop as a staircase, with mbUseClosePrice choosing closes or
' highs and lows in both paths.
Imports System.Drawing
Imports EldeLin

Public Class CGuppyTrailingCBLStop : Inherits CStopBase

    Public Sub New()
        MyBase.InitializeStop(bUseClosePrice:=False, bStopLossType:=True, nUnit:=enuPriceUnit.enuPriceUnitPercent, nTerm:=enuTerm.enuTermNone, _
                    bUseCalcOption:=True, _
                    bPriceBased:=True, bUseActiveOption:=False, nEntryCalcOption:=INSStops.enuEntryCalcOptions.enuEntry, _
                    bHasThreshold:=False)


        Const sDESC As String = "After the stop level is violated we 'sleep' for a period of time and check the stop again."

        MyBase.InitializeDescription("Guppy Trailing CBL Stop", "G-TCBLS", sDESC)

        Dim sCaptions() As String = {"Stop Level"}
        Dim anLineColors() As Color = {Color.Red}
        Dim aenuLineStyle() As enuLineStyle = {enuLineStyle.enuLineStyleSolid}
        Dim anLineWidths() As Short = {1}
        MyBase.InitializeDisplaySettings(1, sCaptions, anLineColors, aenuLineStyle, anLineWidths)

        Dim sParamNames() As String = {"Count"}
        Dim aenuParamTypes() As enuParamType = {enuParamType.enuParamTypeInteger}
        Dim afParamValues() As Single = {3}
        ' Count is the only parameter, default 3, and is passed to CalculateCountback as an
        ' integer.
        MyBase.InitializeParameters(1, sParamNames, aenuParamTypes, afParamValues)

        Dim afMins() As Single = {1}
        Dim afMaxs() As Single = {4}
        Dim abRelMinChecked() As Boolean = {False}
        MyBase.InitializeParameterDisplaySettings(afMins, afMaxs, abRelMinChecked)

        Dim afOptMin() As Single = {1}
        Dim afOptMax() As Single = {4}
        Dim afOptStep() As Single = {1}
        Dim abOptimize() As Boolean = {False}
        ' Optimization would step Count from 1 to 4 by 1, but it is off by default.
        MyBase.InitializeOptimization(afOptMin, afOptMax, afOptStep, abOptimize)
    End Sub

    Public Overrides Sub CalculateExit(ByVal bLong As Boolean, _
                    ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal lEntryRec As Integer, _
                    ByVal fEntryPrice As Single, ByVal bCloseThruStop As Boolean, _
                    ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, _
                    ByRef tExitInfo As INSStops.TypeExitInfo)

        ' Sized for the whole series so bars are indexed by absolute position, though only the
        ' span from entry to exit bar is requested below.
        Dim afCBL(oDP.NumRec - 1) As Single
        Dim afExtremePrice, fOldStop, fStop As Single
        Dim i As Integer

        'Store Entry Price
        fOldStop = fEntryPrice
        fStop = fEntryPrice

        Dim afStopL() As Single
        Dim afStopS() As Single

        ' With bCloseThruStop the stop is tested against closes; otherwise a long is tested
        ' against lows and a short against highs, so an intrabar touch counts.
        If bCloseThruStop Then
            afStopL = oDP.ArrClose()
            afStopS = oDP.ArrClose()
        Else
            afStopL = oDP.ArrHigh()
            afStopS = oDP.ArrLow()
        End If

        Dim afHighPrice() As Single
        Dim afLowPrice() As Single

        If mbUseClosePrice Then
            afHighPrice = oDP.ArrClose()
            afLowPrice = oDP.ArrClose()
        Else
            afHighPrice = oDP.ArrHigh()
            afLowPrice = oDP.ArrLow()
        End If

        ' The countback span runs from entry to the incoming exit bar inclusive, so entry bar 10
        ' and exit bar 20 request 20 - 10 + 1 = 11 bars.
        If bLong Then
            ' A long's countback is built from the lows, from the entry bar through the exit bar.
            CGuppyCBL.CalculateCountback(lEntryRec, tExitInfo.nExitBar - lEntryRec + 1, afLowPrice, CInt(MyBase.ParameterValue(0)), False, afCBL)

            fOldStop = afCBL(lEntryRec)
            fStop = afCBL(lEntryRec)
            afExtremePrice = afHighPrice(lEntryRec)

            For i = lEntryRec + 1 To tExitInfo.nExitBar

                If afHighPrice(i) > afExtremePrice Then

                    afExtremePrice = afHighPrice(i)

                    ' The stop only ratchets up, so a new high with a lower countback value leaves
                    ' it alone; for example, with stop 50.00 and a high of 55 above the prior
                    ' extreme of 54, a countback value of 51.23 becomes the stop after RoundLevel
                    ' snaps it to the tick size.
                    If afCBL(i) > fStop Then
                        fStop = RoundLevel(afCBL(i), oDP.TickSize)
                    End If
                End If

                'Use the trailing stop for comparison with the actual stop level.
                fOldStop = fStop

                ' The stop is tested on the same bar that raised it; on a hit the loss level, exit
                ' bar and pivot stop-loss signal are written, and with no hit tExitInfo keeps the
                ' exit bar it came in with.
                If (afStopS(i) <= fOldStop) Then

                    tExitInfo.fCurrentLossLevel = fOldStop
                    tExitInfo.nExitBar = i
                    tExitInfo.nSigExit = enuStops.enuStopLossPivot
                    tExitInfo.bActive = True
                    Exit Sub

                End If
            Next i

        Else

            ' Shorts mirror the long path, with countback from highs and the flag set True, and
            ' the stop moves only down on new lows.
            CGuppyCBL.CalculateCountback(lEntryRec, tExitInfo.nExitBar - lEntryRec + 1, afHighPrice, CInt(MyBase.ParameterValue(0)), True, afCBL)

            fOldStop = afCBL(lEntryRec)
            fStop = afCBL(lEntryRec)
            afExtremePrice = afLowPrice(lEntryRec)

            For i = lEntryRec + 1 To tExitInfo.nExitBar

                If afLowPrice(i) < afExtremePrice Then

                    afExtremePrice = afLowPrice(i)

                    If afCBL(i) < fStop Then
                        fStop = RoundLevel(afCBL(i), oDP.TickSize)
                    End If
                End If

                'Use the trailing stop for comparison with the actual stop level.
                fOldStop = fStop

                ' A high, or a close under bCloseThruStop, at or above the stop ends the short
                ' with the same exit fields as the long side.
                If (afStopL(i) >= fOldStop) Then
                    tExitInfo.fCurrentLossLevel = fOldStop
                    tExitInfo.nExitBar = i
                    tExitInfo.nSigExit = enuStops.enuStopLossPivot
                    tExitInfo.bActive = True
                    Exit Sub
                End If
            Next i
        End If

    End Sub

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, _
                        ByVal oPlot As CSystemPlotBase, ByVal anLongAdvisor() As Short, _
                        ByVal anShortAdvisor() As Short)

        Dim afCBL(oDP.NumRec - 1) As Single
        Dim afCBLShort(oDP.NumRec - 1) As Single

        ' With no bars there is nothing to draw; the arrays above are then empty.
        If oDP.NumRec <= 0 Then
            Exit Sub
        End If

        Dim lEntryIdx, lExitIdx, lEndIdx, lEntryAdvisor As Integer
        Dim bLong As Boolean
        Dim fEntryPrice, fHHLL, fOldStop, fStop As Single

        Dim afTStop(oDP.NumRec - 1) As Single
        Dim afHighPrice() As Single
        Dim afLowPrice() As Single
        Dim j, k As Integer

        If mbUseClosePrice Then
            afHighPrice = oDP.ArrClose()
            afLowPrice = oDP.ArrClose()
        Else
            afHighPrice = oDP.ArrHigh()
            afLowPrice = oDP.ArrLow()
        End If

        ' Both countback lines are built once over the whole series and reused for every trade; if
        ' either call fails nothing is drawn.
        If Not CGuppyCBL.CalculateCountback(0, oDP.NumRec, afLowPrice, CInt(MyBase.ParameterValue(0)), False, afCBL) Then Exit Sub

        If Not CGuppyCBL.CalculateCountback(0, oDP.NumRec, afHighPrice, CInt(MyBase.ParameterValue(0)), True, afCBLShort) Then Exit Sub

        Dim rtn As Boolean = oSignals.GetNextTrade(0, lEntryIdx, lExitIdx, lEndIdx, lEntryAdvisor, _
                        fEntryPrice, bLong)

        While rtn

            If bLong Then

                fHHLL = afCBL(lEntryIdx)
                fStop = afCBL(lEntryIdx)

                afTStop(lEntryIdx) = fHHLL
                ' Here fOldStop holds the highest high since entry rather than a stop, and j marks
                ' the bar where the current flat step of the line began.
                fOldStop = afHighPrice(lEntryIdx)

                j = lEntryIdx

                For k = lEntryIdx + 1 To lExitIdx


                    If afHighPrice(k) > fOldStop Then

                        fOldStop = afHighPrice(k)

                        If afCBL(k) > fStop Then
                            fStop = RoundLevel(afCBL(k), oDP.TickSize)
                            ' Each raise draws one stair: a flat segment at the old level from j
                            ' to k, then a vertical one at bar k up to the new countback value,
                            ' after which k starts the next step.
                            oPlot.PlotPriceLine(j, afCBL(j), k, afCBL(j), MyBase.manLineColor(0), MyBase.manLineStyle(0), MyBase.manLineWidth(0))
                            oPlot.PlotPriceLine(k, afCBL(j), k, afCBL(k), MyBase.manLineColor(0), MyBase.manLineStyle(0), MyBase.manLineWidth(0))
                            j = k
                        End If
                    End If


                    fHHLL = fStop

                    ' The hit test uses afLowPrice, so an intrabar low touch ends the drawn trade
                    ' unless mbUseClosePrice is set; a hit moves lExitIdx to k and closes the
                    ' final flat step there.
                    If afLowPrice(k) <= fHHLL Then
                        lExitIdx = k
                        afTStop(k) = fHHLL
                        oPlot.PlotPriceLine(j, afCBL(j), k, afCBL(j), MyBase.manLineColor(0), MyBase.manLineStyle(0), MyBase.manLineWidth(0))
                        Exit For
                    ElseIf k = lExitIdx Then
                        oPlot.PlotPriceLine(j, afCBL(j), k, afCBL(j), MyBase.manLineColor(0), MyBase.manLineStyle(0), MyBase.manLineWidth(0))
                    End If

                    afTStop(k) = fHHLL
                Next k

            Else

                ' The short side draws the same staircase from afCBLShort, stepping down on new
                ' lows and ending when a high reaches the stop.
                fHHLL = afCBLShort(lEntryIdx)
                fStop = afCBLShort(lEntryIdx)

                afTStop(lEntryIdx) = fHHLL
                fOldStop = afLowPrice(lEntryIdx)

                j = lEntryIdx

                For k = lEntryIdx + 1 To lExitIdx


                    If afLowPrice(k) < fOldStop Then

                        fOldStop = afLowPrice(k)

                        If afCBLShort(k) < fStop Then
                            fStop = RoundLevel(afCBLShort(k), oDP.TickSize)
                            oPlot.PlotPriceLine(j, afCBLShort(j), k, afCBLShort(j), MyBase.manLineColor(0), MyBase.manLineStyle(0), MyBase.manLineWidth(0))
                            oPlot.PlotPriceLine(k, afCBLShort(j), k, afCBLShort(k), MyBase.manLineColor(0), MyBase.manLineStyle(0), MyBase.manLineWidth(0))
                            j = k
                        End If
                    End If


                    fHHLL = fStop

                    If afHighPrice(k) >= fHHLL Then
                        lExitIdx = k
                        afTStop(k) = fHHLL
                        oPlot.PlotPriceLine(j, afCBLShort(j), k, afCBLShort(j), MyBase.manLineColor(0), MyBase.manLineStyle(0), MyBase.manLineWidth(0))
                        Exit For
                    ElseIf k = lExitIdx Then
                        oPlot.PlotPriceLine(j, afCBLShort(j), k, afCBLShort(j), MyBase.manLineColor(0), MyBase.manLineStyle(0), MyBase.manLineWidth(0))
                    End If

                    afTStop(k) = fHHLL
                Next k

            End If

            ' Trades are fetched from bar 0 first, each later search starts at the lEndIdx just
            ' returned, and drawing stops once GetNextTrade returns False.
            rtn = oSignals.GetNextTrade(lEndIdx, lEntryIdx, lExitIdx, lEndIdx, lEntryAdvisor, _
                            fEntryPrice, bLong)
        End While

    End Sub

    Public Overrides ReadOnly Property Summary() As String
        Get
            Return "Guppy Trailing CBL Stop."
        End Get
    End Property
End Class
