' Computes and draws an exit stop for one trade at a time from three price distances: a fixed loss
' stop, a trailing cushion, and a gain threshold that must be passed before the trailing stop can
' fire. CalculateExit walks the bars from entry to exit and records the first exit it finds. Plot
' repeats the same bar logic for every trade that the signals object returns, then draws the
' trailing and fixed stop lines. Both turn each parameter into a price distance through GetStop,
' using the unit held in mnUnit. Both also read a Trend Intensity Index over closes to decide
' whether a trailing stop hit should instead restart the stop from the current bar.
Imports System.Math
Imports OSIndicators
Imports EldeLin


Public Class CRS1IntelligentStop
    Inherits EldeLin.CStopBase

    ''' <summary>
    ''' Parameter slots 0 to 3 hold the threshold, trailing cushion, fixed cushion and ATR periods.
    ''' When no stop is hit before lEnd, nExitBar and nSigExit are left as they came in. On a hit,
    ''' nSigExit becomes 320, nExitBar becomes that bar, and the method returns at once. The first
    ''' bar processed only sets up the levels and is never tested for an exit.
    ''' </summary>
    Public Overrides Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByRef tExitInfo As EldeLin.INSStops.TypeExitInfo)
        Dim fTrendIntensity() As Single = Nothing          'A New array used to store the array returned from the indicator
        Dim afHigh() As Single, afLow() As Single
        Dim bTriggerReached As Boolean = False
        Dim lEnd As Integer, lRec As Integer '-- the record indexes
        Dim fTrailingStop As Single
        Dim fFixedStop As Single
        Dim fTrailExitPrice As Single
        Dim bThresholdCrossed As Boolean
        Dim fTrailAmount As Single
        ' A non-positive entry bar means there is no trade. In ATR mode, a period count of zero or
        ' less leaves GetStop with no usable ATR. Both cases return before bActive is set.
        If lEntryRec <= 0 Then Exit Sub
        If mafParamValue(3) <= 0 And mnUnit = enuPriceUnit.enuPriceUnitATR Then Exit Sub
        tExitInfo.bActive = True
        ' An exit bar already set by the caller caps the scan, so this stop can only find an
        ' earlier exit. Otherwise the scan runs to the last record.
        If tExitInfo.nExitBar > 0 Then lEnd = tExitInfo.nExitBar Else lEnd = oDP.NumRec - 1
        ' With close prices chosen, the close series serves as both high and low, so thresholds
        ' and stops are tested on closes only.
        If mbUseClosePrice = True Then
            afHigh = oDP.ArrClose
            afLow = oDP.ArrClose
        Else
            afHigh = oDP.ArrHigh
            afLow = oDP.ArrLow
        End If
        '-- Calculate indicators
        If oIndicators.indTrendIntensityIndex(Max(0, lEntryRec - 90), lEnd - Max(0, lEntryRec - 90) + 1, oDP.ArrClose, 60, 30, fTrendIntensity) = False Then Exit Sub
        ' The Trend Intensity Index above covers up to 90 bars before entry through lEnd, with
        ' arguments 60 and 30. Its result is read directly by record index below. A False return
        ' ends the method with bActive already set.
        If bLong = True Then
            For lRec = lEntryRec To lEnd
                If bTriggerReached = False Then
                    ' A reference price is chosen while the stop is not armed, which happens on
                    ' the first bar or on the bar after a Trend Intensity override. Under enuEntry
                    ' it is the caller's entry price on the entry bar and the close on any later
                    ' re-arm. The other options use the bar's open, close or low.
                    Select Case mnEntryCalcOption
                        Case INSStops.enuEntryCalcOptions.enuEntry
                            If lRec <> lEntryRec Then fEntryValue = oDP.Close(lRec)
                        Case INSStops.enuEntryCalcOptions.enuOpen
                            fEntryValue = oDP.Open(lRec)
                        Case INSStops.enuEntryCalcOptions.enuClose
                            fEntryValue = oDP.Close(lRec)
                        Case INSStops.enuEntryCalcOptions.enuHighLow
                            fEntryValue = oDP.Low(lRec)
                        Case Else
                            Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
                    End Select
                    ' Example in ATR units with ATR 2, the default parameters 2, 1, 4 and a
                    ' reference of 100: fixed stop 100 - 8 = 92, cushion 2, first trailing price
                    ' 98, threshold 100 + 4 = 104. Because every level is rebuilt here, a re-arm
                    ' discards the old levels and the threshold must be crossed again.
                    fFixedStop = fEntryValue - GetStop(oDP, lRec, fEntryValue, mafParamValue(2))
                    fTrailingStop = GetStop(oDP, lRec, fEntryValue, mafParamValue(1))
                    fTrailExitPrice = fEntryValue - fTrailingStop
                    fTrailAmount = fEntryValue + GetStop(oDP, lRec, fEntryValue, mafParamValue(0))
                    bThresholdCrossed = False
                    bTriggerReached = True
                Else
                    '-- We're in the trade. See if we can tighten thing before evaluating for exit.
                    fTrailExitPrice = System.Math.Max(fTrailExitPrice, afLow(lRec) - fTrailingStop)
                    ' The trailing price set above only ever rises, following the bar's low minus
                    ' the cushion. In the example, a bar with low 103 and high 105 lifts it from
                    ' 98 to 101. Since 105 exceeds 104, that bar also arms the trailing stop for
                    ' itself and every later bar.
                    If afHigh(lRec) > fTrailAmount Then bThresholdCrossed = True
                    '-- Check for a fixed stop loss exit
                    If afLow(lRec) < fFixedStop Then
                        ' The fixed stop is tested before the trailing stop and is never
                        ' overridden by the Trend Intensity Index. Both exits share signal code
                        ' 320.
                        tExitInfo.nSigExit = 320
                        tExitInfo.nExitBar = lRec
                        Exit Sub
                    End If
                    ' The trailing stop can fire only after the threshold has been crossed. In the
                    ' example, a later low of 100.5 under 101 triggers it.
                    If bThresholdCrossed And afLow(lRec) < fTrailExitPrice Then
                        '-- We are long and above the upper reversal threshold. If the Trend Intensity Index is above 80, 
                        '--   do not exit.
                        If fTrendIntensity(lRec) > 80 Then
                            ' A reading above 80 cancels this exit and disarms the stop, so the
                            ' next bar picks a fresh reference and recomputes every level without
                            ' being tested for an exit.
                            bTriggerReached = False
                        Else
                            '-- Exit the trade if maxgain - cushion is less than the minimum gain target and we have met the target.
                            tExitInfo.nSigExit = 320
                            tExitInfo.nExitBar = lRec
                            Exit Sub
                        End If
                    End If
                End If
            Next lRec
        Else
            ' The short side mirrors the long one: the stops sit above the reference, the
            ' threshold sits below it, and the trailing price only falls, following the high plus
            ' the cushion.
            For lRec = lEntryRec To lEnd
                If bTriggerReached = False Then
                    Select Case mnEntryCalcOption
                        Case INSStops.enuEntryCalcOptions.enuEntry
                            If lRec <> lEntryRec Then fEntryValue = oDP.Close(lRec)
                        Case INSStops.enuEntryCalcOptions.enuOpen
                            fEntryValue = oDP.Open(lRec)
                        Case INSStops.enuEntryCalcOptions.enuClose
                            fEntryValue = oDP.Close(lRec)
                        Case INSStops.enuEntryCalcOptions.enuHighLow
                            ' For shorts under enuHighLow the bar's high is the reference, just as
                            ' the low is for longs.
                            fEntryValue = oDP.High(lRec)
                        Case Else
                            Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
                    End Select
                    ' Short example with ATR 2, parameters 2, 1, 4 and a reference of 100: fixed
                    ' stop 108, first trailing price 102, threshold 96.
                    fFixedStop = fEntryValue + GetStop(oDP, lRec, fEntryValue, mafParamValue(2))
                    fTrailingStop = GetStop(oDP, lRec, fEntryValue, mafParamValue(1))
                    fTrailExitPrice = fEntryValue + fTrailingStop
                    fTrailAmount = fEntryValue - GetStop(oDP, lRec, fEntryValue, mafParamValue(0))
                    bThresholdCrossed = False
                    bTriggerReached = True
                Else
                    '-- We are short. See if there's a tighter Trailing stop
                    fTrailExitPrice = System.Math.Min(fTrailExitPrice, afHigh(lRec) + fTrailingStop)
                    If afLow(lRec) < fTrailAmount Then bThresholdCrossed = True
                    ' As on the long side, the fixed stop is checked first and exits regardless of
                    ' the Trend Intensity Index.
                    If afHigh(lRec) > fFixedStop Then
                        tExitInfo.nSigExit = 320
                        tExitInfo.nExitBar = lRec
                        Exit Sub
                    End If
                    If bThresholdCrossed And afHigh(lRec) > fTrailExitPrice Then
                        '-- We are short and above the lower reversal threshold. If the Trend Intensity Index is below 20, 
                        '--   do not exit.
                        If fTrendIntensity(lRec) < 20 Then
                            ' A reading under 20 re-arms the stop instead of exiting, mirroring
                            ' the long side's check for readings above 80.
                            bTriggerReached = False
                        Else
                            '-- Exit the trade if maxgain - cushion is less than the minimum gain target and we have met the target.
                            tExitInfo.nSigExit = 320
                            tExitInfo.nExitBar = lRec
                            Exit Sub
                        End If
                    End If
                End If
            Next lRec
        End If
    End Sub

    ''' <summary>
    ''' Turns a parameter into a price distance, which callers add to or subtract from the reference
    ''' price. The second argument is the bar the levels are set on, and the ATR is read one bar
    ''' before it, over the number of periods in slot 3.
    ''' </summary>
    Private Function GetStop(ByVal oDP As EldeLin.CNSDPBase, ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByVal fValue As Single) As Single
        Dim fStop As Single, fATR As Single
        If mnUnit = enuPriceUnit.enuPriceUnitATR Then
            fATR = oDP.ATREx(lEntryRec - 1, CInt(mafParamValue(3)))
            ' An ATR of zero, below zero or beyond about 1e38 falls back to 1% of the reference
            ' price whatever the parameter, for example 0.5 for a price of 50.
            If fATR > -1.0E+38 And fATR < 1.0E+38 And fATR > 0 Then fStop = fValue * fATR Else fStop = fEntryValue * 0.01F
        ElseIf mnUnit = enuPriceUnit.enuPriceUnitPercent Then
            ' Percent example: a parameter of 2 on a price of 100 gives a distance of 2.
            fStop = fEntryValue * fValue / 100
        ElseIf mnUnit = enuPriceUnit.enuPriceUnitPip And oDP.SymbolType = enuSymbolType.enuSymbolTypeCommodity Then
            ' Pips are scaled by the symbol's pip size only for commodity symbols. Points, and
            ' pips on any other symbol type, use the raw parameter value.
            fStop = fValue * CSng(oDP.ProfitData.Pip)
        Else
            fStop = fValue
        End If
        GetStop = fStop
    End Function

    ''' <summary>
    ''' Replays the stop logic for each trade the signals object reports and stores each bar's
    ''' trailing price in fValue. Segments are collected in the coordinate arrays and drawn in one
    ''' call at the end. The fixed stop is drawn immediately as a horizontal price line.
    ''' </summary>
    Public Overrides Sub Plot(ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short)
        Dim fTrendIntensity() As Single = Nothing               '-- Used to store value returned by indicator
        Dim afHigh() As Single, afLow() As Single
        Dim bTriggerReached As Boolean = False
        Dim lEntryBar As Integer, lExitBar As Integer
        Dim lPrevTradeExit As Integer, lNextTradeEntry As Integer
        Dim fEntryValue As Single
        Dim bLong As Boolean
        Dim fTrailingStop As Single
        Dim fFixedStop As Single
        Dim fTrailExitPrice As Single
        Dim fExtremePrice As Single
        Dim bThresholdCrossed As Boolean
        Dim lThresholdBar As Integer
        Dim bContinue As Boolean
        '-- Arrays to hold the x and y axis values for drawing polylines. Each element of the
        '--   array represents a polyline.
        Dim aafXCoord()() As Single = Nothing
        Dim aafYCoord()() As Single = Nothing
        Dim alUBound() As Integer = Nothing
        Dim anLineStyle() As Short = Nothing
        Dim lLastPlotLine As Integer
        Dim lEndBar As Integer
        Dim lRec As Integer
        Dim fValue() As Single
        '-- Bomb out if there's no data.
        If oDP.NumRec <= 0 Then Exit Sub
        If mafParamValue(3) <= 0 And mnUnit = enuPriceUnit.enuPriceUnitATR Then Exit Sub
        If mbUseClosePrice = True Then
            afHigh = oDP.ArrClose
            afLow = oDP.ArrClose
        Else
            afHigh = oDP.ArrHigh
            afLow = oDP.ArrLow
        End If
        '-- Calculate indicators
        If oIndicators.indTrendIntensityIndex(0, oDP.NumRec, oDP.ArrClose, 60, 30, fTrendIntensity) = False Then Exit Sub
        ' fValue holds one trailing price per record and is filled only for bars that fall inside
        ' trades.
        ReDim fValue(oDP.NumRec - 1)
        ' The trade search starts at bar 0. The loop ends when GetNextTrade returns False or
        ' reports an entry bar of 0 or less.
        bContinue = oSignals.GetNextTrade(0, lEntryBar, lExitBar, lPrevTradeExit, lNextTradeEntry, fEntryValue, bLong)
        Do While bContinue And lEntryBar > 0
            ' Each trade starts unarmed, so its first bar sets up fresh levels.
            bTriggerReached = False
            If bLong = True Then
                For lRec = lEntryBar To lExitBar
                    If bTriggerReached = False Then
                        Select Case mnEntryCalcOption
                            Case INSStops.enuEntryCalcOptions.enuEntry
                                If lRec <> lEntryBar Then fEntryValue = oDP.Close(lRec)
                            Case INSStops.enuEntryCalcOptions.enuOpen
                                fEntryValue = oDP.Open(lRec)
                            Case INSStops.enuEntryCalcOptions.enuClose
                                fEntryValue = oDP.Close(lRec)
                            Case INSStops.enuEntryCalcOptions.enuHighLow
                                fEntryValue = oDP.Low(lRec)
                            Case Else
                                Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
                        End Select
                        ' lEndBar marks where this set of levels begins, and lThresholdBar stays 0
                        ' until the threshold is crossed. Both are reset on each re-arm.
                        lThresholdBar = 0
                        lEndBar = lRec
                        fFixedStop = fEntryValue - GetStop(oDP, lRec, fEntryValue, mafParamValue(2))
                        fTrailingStop = GetStop(oDP, lRec, fEntryValue, mafParamValue(1))
                        fTrailExitPrice = fEntryValue - fTrailingStop
                        fExtremePrice = fEntryValue + GetStop(oDP, lRec, fEntryValue, mafParamValue(0))
                        bThresholdCrossed = False
                        bTriggerReached = True
                        fValue(lRec) = fTrailExitPrice
                    Else
                        '-- We are long. See if there's a tighter Trailing stop
                        fTrailExitPrice = System.Math.Max(fTrailExitPrice, afLow(lRec) - fTrailingStop)
                        If afHigh(lRec) > fExtremePrice Then bThresholdCrossed = True
                        ' Only the first crossing bar after a setup is kept, as the point where
                        ' the dotted part of the trailing line turns solid.
                        If lThresholdBar <= 0 And bThresholdCrossed = True Then
                            lThresholdBar = lRec
                        End If
                        ' The drawing below runs when the bar's low breaks the active stop: the
                        ' trailing price once the threshold has been crossed, the fixed stop
                        ' before that. It also runs on the last record.
                        fValue(lRec) = fTrailExitPrice
                        '-- Plot the trailing stop
                        If afLow(lRec) < CSng(IIf(bThresholdCrossed = True, fTrailExitPrice, fFixedStop)) Or lRec = oDP.NumRec - 1 Then
                            '-- We are long and above the upper reversal threshold. If the Trend Intensity Index is above 80, 
                            '--   do not exit.
                            If fTrendIntensity(lRec) > 80 Then
                                ' Unlike CalculateExit, a hit does not end the loop. Lines are
                                ' drawn up to this bar and scanning continues to the trade's exit
                                ' bar, re-arming only on a reading above 80.
                                bTriggerReached = False
                            End If
                            ' Without a crossing, the threshold bar falls back to the trade's exit
                            ' bar.
                            If lThresholdBar = 0 Then lThresholdBar = lExitBar
                            If bThresholdCrossed = True Then
                                ' The trailing line is dotted from the setup bar to the crossing
                                ' bar and solid from there to the current bar.
                                modStops.PlotPolyLine(lEndBar, lThresholdBar, fValue, enuLineStyle.enuLineStyleDot, aafXCoord, aafYCoord, alUBound, anLineStyle, lLastPlotLine)
                            End If
                            If lThresholdBar > 0 Then
                                modStops.PlotPolyLine(lThresholdBar, lRec, fValue, enuLineStyle.enuLineStyleSolid, aafXCoord, aafYCoord, alUBound, anLineStyle, lLastPlotLine)
                            End If
                            ' The fixed stop is drawn as a flat line from the setup bar to this
                            ' bar, using display slot 2, which is red and solid by default.
                            oPlot.PlotPriceLine(lEndBar, fFixedStop, lRec, fFixedStop, manLineColor(2), manLineStyle(2), manLineWidth(2))
                        End If
                    End If
                Next lRec
            Else
                ' The short trade mirrors the long loop. Highs are tested against stops above the
                ' reference, lows against the threshold below it, and a reading under 20 re-arms.
                For lRec = lEntryBar To lExitBar
                    If bTriggerReached = False Then
                        Select Case mnEntryCalcOption
                            Case INSStops.enuEntryCalcOptions.enuEntry
                                If lRec <> lEntryBar Then fEntryValue = oDP.Close(lRec)
                            Case INSStops.enuEntryCalcOptions.enuOpen
                                fEntryValue = oDP.Open(lRec)
                            Case INSStops.enuEntryCalcOptions.enuClose
                                fEntryValue = oDP.Close(lRec)
                            Case INSStops.enuEntryCalcOptions.enuHighLow
                                fEntryValue = oDP.High(lRec)
                            Case Else
                                Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
                        End Select
                        lThresholdBar = 0
                        lEndBar = lRec
                        fFixedStop = fEntryValue + GetStop(oDP, lRec, fEntryValue, mafParamValue(2))
                        fTrailingStop = GetStop(oDP, lRec, fEntryValue, mafParamValue(1))
                        fTrailExitPrice = fEntryValue + fTrailingStop
                        fExtremePrice = fEntryValue - GetStop(oDP, lRec, fEntryValue, mafParamValue(0))
                        bThresholdCrossed = False
                        bTriggerReached = True
                        fValue(lRec) = fTrailExitPrice
                    Else
                        '-- We are short. See if there's a tighter Trailing stop
                        fTrailExitPrice = System.Math.Min(fTrailExitPrice, afHigh(lRec) + fTrailingStop)
                        If afLow(lRec) < fExtremePrice Then bThresholdCrossed = True
                        If lThresholdBar <= 0 And bThresholdCrossed = True Then
                            lThresholdBar = lRec
                        End If
                        fValue(lRec) = fTrailExitPrice
                        '-- Plot the trailing stop
                        If afHigh(lRec) > CSng(IIf(bThresholdCrossed = True, fTrailExitPrice, fFixedStop)) Or lRec = oDP.NumRec - 1 Then
                            '-- We are short and above the lower reversal threshold. If the Trend Intensity Index is below 20, 
                            '--   do not exit.
                            If fTrendIntensity(lRec) < 20 Then
                                bTriggerReached = False
                            End If
                            If lThresholdBar = 0 Then lThresholdBar = lExitBar
                            If bThresholdCrossed = True Then
                                modStops.PlotPolyLine(lEndBar, lThresholdBar, fValue, enuLineStyle.enuLineStyleDot, aafXCoord, aafYCoord, alUBound, anLineStyle, lLastPlotLine)
                            End If
                            If lThresholdBar > 0 Then
                                modStops.PlotPolyLine(lThresholdBar, lRec, fValue, enuLineStyle.enuLineStyleSolid, aafXCoord, aafYCoord, alUBound, anLineStyle, lLastPlotLine)
                            End If
                            oPlot.PlotPriceLine(lEndBar, fFixedStop, lRec, fFixedStop, manLineColor(2), manLineStyle(2), manLineWidth(2))
                        End If
                    End If
                Next lRec
            End If
            ' Passing lPrevTradeExit as the start moves the search past the trade just drawn.
            bContinue = oSignals.GetNextTrade(lPrevTradeExit, lEntryBar, lExitBar, lPrevTradeExit, lNextTradeEntry, fEntryValue, bLong)
        Loop
        ' All collected segments are drawn together over the full record range, with the whole
        ' display settings arrays passed in.
        modStops.PlotPriceMultiPolyLine(oPlot, 0, oDP.NumRec - 1, aafXCoord, aafYCoord, alUBound, anLineStyle, lLastPlotLine, manLineColor, manLineStyle, manLineWidth)
    End Sub


    ''' <summary>
    ''' Describes the three distance parameters in the current unit and leaves out the ATR period
    ''' count. An unknown unit raises a debug assertion and falls back to text without a unit.
    ''' </summary>
    Public Overrides ReadOnly Property Summary() As String
        Get
            Select Case mnUnit
                Case enuPriceUnit.enuPriceUnitPoints
                    Return "RS1I Stop with a threshold of " & mafParamValue(0).ToString & " points, a Trailing stop of " & mafParamValue(1).ToString & " points, and a Fixed stop of " & mafParamValue(2).ToString & " points."
                Case enuPriceUnit.enuPriceUnitPercent
                    Return "RS1I Stop with a threshold of " & mafParamValue(0).ToString & " percent, a Trailing  stop of " & mafParamValue(1).ToString & " percent, and a Fixed stop of " & mafParamValue(2).ToString & " percent."
                Case enuPriceUnit.enuPriceUnitATR
                    Return "RS1I Stop with a threshold of " & mafParamValue(0).ToString & " ATR, a Trailing stop of " & mafParamValue(1).ToString & " ATR,  and a Fixed stop of " & mafParamValue(2).ToString & " ATR."
                Case enuPriceUnit.enuPriceUnitPip
                    Return "RS1I Stop with a threshold of " & mafParamValue(0).ToString & " ATR, a Trailing stop of " & mafParamValue(1).ToString & " PIP,  and a Fixed stop of " & mafParamValue(2).ToString & " PIP."
                Case Else
                    Debug.Assert(False, "")
                    Return "RS1I Stop with a threshold of " & mafParamValue(0).ToString & ", a Trailing stop of " & mafParamValue(1).ToString & ", and a Fixed stop of " & mafParamValue(2).ToString & "."
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Registers four parameters. Slots 0 to 2 are the threshold, trailing cushion and fixed
    ''' cushion, ranging from 0 to 10 in steps of 0.5 with defaults 2, 1 and 4. Slot 3 is ATR
    ''' periods, ranging from 2 to 250 with a default of 14. It also sets up three display lines:
    ''' purple, dark gray dotted, and red, the last being the fixed stop line in Plot.
    ''' </summary>
    Public Sub New()
        Dim sDesc As String = TL("Signals an exit when price moves to the gain side a specified threshold, and then moves to the loss side of a cushion relative to the greatest gain achieved.")
        Dim asLineLabels() As String = {"Threshold", "Trailing Cushion", "FL Cushion", "ATR Periods"}
        Dim anParamTypes() As enuParamType = {enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeInteger}
        Dim afValues() As Single = {2, 1, 4, 14}
        Dim afOptMinValue() As Single = {0, 0, 0, 2}
        Dim afOptMaxValue() As Single = {10, 10, 10, 250}
        Dim afStepValue() As Single = {0.5, 0.5, 0.5, 1}
        Dim abUseParam() As Boolean = {False, False, False, False}
        Dim afMinValue() As Single = {0, 0, 0, 2}
        Dim afMaxValue() As Single = {10, 10, 10, 250}
        Dim abDefaultUseParam() As Boolean = {True, True, True, False}
        Dim alDefaultLineColors() As System.Drawing.Color = {Color.Purple, Color.DarkGray, Color.Red}
        Dim anDefaultLineStyle() As enuLineStyle = {enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleDot, enuLineStyle.enuLineStyleSolid}

        '-- Initialize object based on values above.
        MyBase.InitializeStop(True, True, EldeLin.enuPriceUnit.enuPriceUnitATR, True, False, False, 2, False)
        MyBase.InitializeDescription("RS1 Intelligent Stop", "RS1I Stop", sDesc, "RS1I")
        MyBase.InitializeDisplaySettings(3, Nothing, alDefaultLineColors, anDefaultLineStyle, Nothing)
        ' Slot 3 of these four is the ATR period count read by GetStop and by the guards in
        ' CalculateExit and Plot.
        MyBase.InitializeParameters(4, asLineLabels, anParamTypes, afValues)
        MyBase.InitializeParameterDisplaySettings(afMinValue, afMaxValue, Nothing, Nothing, Nothing, Nothing)
        MyBase.InitializeOptimization(afOptMinValue, afOptMaxValue, afStepValue, abUseParam)
    End Sub

End Class
