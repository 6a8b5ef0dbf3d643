''' <summary>
''' Exits a trade when price reaches a pivot-based profit target fixed at the entry bar. It falls
''' back to a contingency level when that target is not positive or lies on the wrong side of the
''' entry price. CalculateExit and Plot repeat the same steps: adjust the entry price by the
''' entry-calculation option, read the target for the trade's side from CalculatePivotTarget, check
''' it against entry, then round it or replace it with GetContingencyLevel. CalculateExit scans bars
''' for the first touch and records it in tExitInfo, while Plot draws the level as a flat line
''' across each trade.
''' </summary>
Public Class CStopCustomTarget
    Inherits EldeLin.CStopBase
    Public Sub New()

        Dim sDescription As String

        sDescription = "Signals an exit when price moves to the profit side " & _
            "of a custom target level."
        MyBase.InitializeStop(False, False, EldeLin.enuPriceUnit.enuPriceUnitPercent, False, True, False, EldeLin.INSStops.enuEntryCalcOptions.enuEntry, False)
        MyBase.InitializeDescription("Custom Target", "Custom Target", sDescription, "CT")

        Dim sDisplayNames() As String = {"Stop Level", "Pivots"}
        Dim aclrLineColor() As Drawing.Color = {Drawing.Color.Green, Drawing.Color.Gray}
        Dim aeLineStyle() As EldeLin.enuLineStyle = {EldeLin.enuLineStyle.enuLineStyleSolid, EldeLin.enuLineStyle.enuLineStyleSolid}
        Dim anLineWidth() As Short = {1, 1}
        MyBase.InitializeDisplaySettings(sDisplayNames.Length, sDisplayNames, aclrLineColor, aeLineStyle, anLineWidth)

        Dim sParamNames() As String = {"Pivot Sensitivity", "ATR Periods", "Cycles", "All Cycles", "Target %", "Contingency Level"}
        Dim aeParamType() As EldeLin.enuParamType = {EldeLin.enuParamType.enuParamTypeFloat, EldeLin.enuParamType.enuParamTypeInteger, EldeLin.enuParamType.enuParamTypeInteger, EldeLin.enuParamType.enuParamTypeBoolean, EldeLin.enuParamType.enuParamTypeFloat, EldeLin.enuParamType.enuParamTypeFloat}
        ' Defaults are sensitivity 1.0, 14 ATR periods, 5 cycles, All Cycles 1, a 75 percent
        ' target and a contingency level of 3.0.
        Dim afParamValue() As Single = {1.0!, 14, 5, 1, 75.0!, 3.0!}
        MyBase.InitializeParameters(sParamNames.Length, sParamNames, aeParamType, afParamValue)

        Dim afParamIncrement() As Single = {1.0!, 2.0!, 1.0!, 0.0!, 0.0!, 1.0!}
        Dim afParamMinimum() As Single = {5.0!, 100.0!, 10.0!, 1.0!, 2, 6.0!}
        Dim afParamMaximum() As Single = {1.0!, 1.0!, 1.0!, 1.0!, 5.0!, 0.5!}
        Dim abParamOptimize() As Boolean = {False, False, False, False, False, False}
        Dim afParamStep() As Single = {1.0!, 2.0!, 1.0!, 0.0!, 0.0!, 1.0!}
        Dim afParamMin() As Single = {5.0!, 100.0!, 10.0!, 1.0!, 2, 6.0!}
        ' Only the Contingency Level, index 5, is flagged True in this extra display setting.
        Dim abParamOpt() As Boolean = {False, False, False, False, False, True}
        MyBase.InitializeParameterDisplaySettings(afParamStep, afParamMin, abParamOpt)
        MyBase.InitializeOptimization(afParamIncrement, afParamMinimum, afParamMaximum, abParamOptimize)

    End Sub

    Public Overrides Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal fEntryValue As Single, _
                                       ByVal bCloseThruStop As Boolean, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, _
                                       ByRef tExitInfo As EldeLin.INSStops.TypeExitInfo)

        ' Declare variables
        Dim fProfitLevel As Single
        Dim bProfit As Boolean
        Dim nLoopCnt As Integer
        Dim nEndBar As Integer
        Dim afHighArray() As Single
        Dim afLowArray() As Single
        Dim afTargetArray() As Single

        '-- If no entry, do nothing.
        If lEntryRec <= 0 Then
            Exit Sub
        End If
        ' Together with the check above, this keeps the entry bar in the range 1 to NumRec - 1, so
        ' the prior bar read by the Close and HighLow options exists.
        If lEntryRec >= oDP.NumRec Then
            Exit Sub
        End If
        ' An ATR Periods value of zero or less leaves tExitInfo untouched, since this returns
        ' before bActive is set.
        If MyBase.ParameterValue(1) <= 0 Then
            Exit Sub
        End If

        ' Calculate the entry price if required
        Select Case mnEntryCalcOption
            Case EldeLin.INSStops.enuEntryCalcOptions.enuEntry
                '-- All set now...
            Case EldeLin.INSStops.enuEntryCalcOptions.enuOpen
                '-- Get the day's open
                fEntryValue = oDP.Open(lEntryRec)
            Case EldeLin.INSStops.enuEntryCalcOptions.enuClose
                ' The Close and HighLow options read the bar before entry; for example, a long
                ' entry at record 50 with HighLow takes High(49).
                fEntryValue = oDP.Close(lEntryRec - 1)
            Case EldeLin.INSStops.enuEntryCalcOptions.enuHighLow
                If bLong = True Then
                    fEntryValue = oDP.High(lEntryRec - 1)
                Else
                    fEntryValue = oDP.Low(lEntryRec - 1)
                End If

            Case Else
                System.Diagnostics.Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
        End Select

        ' Initialize the stop and calculate the profit level for the trade.
        tExitInfo.bActive = True
        ' bActive is already set, so if the target calculation fails the stop stays active with
        ' its profit levels and exit bar unchanged. Passing Not bLong means a long trade reads the
        ' array built with False, the upper target, and a short trade reads the lower one.
        If CalculatePivotTarget(MyBase.ParameterValue(0), MyBase.ParameterValue(1), MyBase.ParameterValue(2), MyBase.ParameterValue(3), MyBase.ParameterValue(4), oDP, Not bLong, afTargetArray, Nothing) = False Then
            Exit Sub
        End If
        ' The target is sampled once, at the entry bar, and held for the whole trade.
        fProfitLevel = afTargetArray(lEntryRec)
        If bLong = True Then
            ' For example, a long entry at 100 with a target of 104 passes. A target of 98, or any
            ' value at or below 0, fails, and the contingency level is used instead.
            bProfit = ((fProfitLevel > 0) AndAlso (fProfitLevel > fEntryValue))
        Else
            bProfit = ((fProfitLevel > 0) AndAlso (fProfitLevel < fEntryValue))
        End If
        If bProfit = True Then
            ' Only the pivot target is rounded here; the contingency level is used as
            ' GetContingencyLevel returns it.
            tExitInfo.fCurrentProfitLevel = RoundLevel(fProfitLevel, oDP.TickSize)
        Else
            ' Passes the trade side, the stop's unit, the Contingency Level parameter, the
            ' adjusted entry price and ATR Periods converted to Integer by CInt.
            tExitInfo.fCurrentProfitLevel = GetContingencyLevel(lEntryRec, bLong, mnUnit, MyBase.ParameterValue(5), fEntryValue, CInt(MyBase.ParameterValue(1)), False, oDP)
        End If

        ' Next and current levels are equal because the level does not move after entry.
        tExitInfo.fNextProfitLevel = tExitInfo.fCurrentProfitLevel

        ' Compare the high (long) or low (short) of each bar against the
        ' profit level to determine if an exit takes place.
        If bLong = True Then
            ' Long premise.  Compare each bar's high to the profit level.
            If mbUseClosePrice = True Then
                afHighArray = oDP.ArrClose
            Else
                afHighArray = oDP.ArrHigh
            End If

            ' The scan runs from the entry bar through the exit bar already held in tExitInfo,
            ' inclusive, so an exit can occur on the entry bar itself. If no bar reaches the
            ' level, nExitBar and nSigExit keep their incoming values.
            nEndBar = tExitInfo.nExitBar
            For nLoopCnt = lEntryRec To nEndBar

                ' For example, with a level of 104.00 and highs of 102.50, 103.75 and 104.25 from
                ' entry onward, the third bar becomes the exit bar.
                If afHighArray(nLoopCnt) >= tExitInfo.fCurrentProfitLevel Then
                    tExitInfo.nExitBar = nLoopCnt
                    tExitInfo.nSigExit = EldeLin.enuStops.enuStopProfitPivot
                    Exit Sub
                End If

            Next nLoopCnt
        Else
            ' Short premise.  Compare each bar's low to the profit level.
            If MyBase.UseClosePrice = True Then
                ' With the close option set, a short exits only when a close reaches the level,
                ' not an intraday low.
                afLowArray = oDP.ArrClose
            Else
                afLowArray = oDP.ArrLow
            End If

            nEndBar = tExitInfo.nExitBar
            For nLoopCnt = lEntryRec To nEndBar

                ' Mirror of the long test: a low at or below the level triggers the exit, and the
                ' first qualifying bar wins.
                If afLowArray(nLoopCnt) <= tExitInfo.fCurrentProfitLevel Then
                    tExitInfo.nExitBar = nLoopCnt
                    tExitInfo.nSigExit = EldeLin.enuStops.enuStopProfitPivot
                    Exit Sub
                End If

            Next nLoopCnt
        End If
    End Sub

    ''' <summary>
    ''' Targets for both sides are computed once for all trades. Each trade from GetNextTrade then
    ''' gets a fixed level, using the same entry adjustment and target test as CalculateExit, drawn
    ''' from its entry bar to its exit bar.
    ''' </summary>
    Public Overrides Sub Plot(ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, oIndicators As EldeLin.CIndicatorLibBase, _
                              ByVal oPlot As EldeLin.CSystemPlotBase, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short)
        Dim bReturn As Boolean
        Dim bLong As Boolean
        Dim lEntryRec As Integer
        Dim lEntryDate As Integer
        Dim lExitRec As Integer
        Dim fEntryPrice As Single
        Dim lExitDate As Integer
        Dim fProfitLevel As Single
        Dim fNextProfitLevel As Single
        Dim bProfit As Boolean
        Dim afHighArray() As Single
        Dim afLowArray() As Single

        Dim afTargetArray() As Single
        Dim afTargetArray2() As Single

        ' Do nothing if there is no data
        If oDP.NumRec <= 0 Then Exit Sub

        ' Exit if the parameters have not been initiallized yet.
        If MyBase.ParameterValue(1) <= 0 Then Exit Sub

        '-- Calculate the upper and lower targets
        If CalculatePivotTarget(MyBase.ParameterValue(0), MyBase.ParameterValue(1), MyBase.ParameterValue(2), MyBase.ParameterValue(3), MyBase.ParameterValue(4), oDP, False, afTargetArray, Nothing) = False Then
            Exit Sub
        End If
        If CalculatePivotTarget(MyBase.ParameterValue(0), MyBase.ParameterValue(1), MyBase.ParameterValue(2), MyBase.ParameterValue(3), MyBase.ParameterValue(4), oDP, True, afTargetArray2, Nothing) = False Then
            Exit Sub
        End If

        If mbUseClosePrice = True Then
            afHighArray = oDP.ArrClose
            afLowArray = oDP.ArrClose
        Else
            afHighArray = oDP.ArrHigh
            afLowArray = oDP.ArrLow
        End If

        ' The search starts at record 0. An entry at record 0 is skipped, since it has no prior bar.
        bReturn = oSignals.GetNextTrade(0, lEntryRec, lExitRec, lEntryDate, lExitDate, fEntryPrice, bLong)
        If bReturn AndAlso lEntryRec = 0 Then bReturn = oSignals.GetNextTrade(lExitRec, lEntryRec, lExitRec, lEntryDate, lExitDate, fEntryPrice, bLong)

        ' Plot the stop for each trade which began during the test period
        Do While bReturn = True

            ' Calculate the entry price if required
            Select Case mnEntryCalcOption

                Case EldeLin.INSStops.enuEntryCalcOptions.enuEntry
                    '-- All set now...
                Case EldeLin.INSStops.enuEntryCalcOptions.enuOpen
                    '-- Get the day's open
                    fEntryPrice = oDP.Open(lEntryRec)
                Case EldeLin.INSStops.enuEntryCalcOptions.enuClose
                    fEntryPrice = oDP.Close(lEntryRec - 1)
                Case EldeLin.INSStops.enuEntryCalcOptions.enuHighLow
                    If bLong = True Then
                        fEntryPrice = oDP.High(lEntryRec - 1)
                    Else
                        fEntryPrice = oDP.Low(lEntryRec - 1)
                    End If
                Case Else
                    System.Diagnostics.Debug.Assert(False, "Invalid entry calculation option in Plot!")
            End Select

            If bLong = True Then
                ' afTargetArray came from the False call and serves long trades, while
                ' afTargetArray2 came from the True call and serves short trades, matching Not
                ' bLong in CalculateExit.
                fNextProfitLevel = afTargetArray(lEntryRec)
                bProfit = ((fNextProfitLevel > 0) AndAlso (fNextProfitLevel > fEntryPrice))
            Else
                fNextProfitLevel = afTargetArray2(lEntryRec)
                bProfit = ((fNextProfitLevel > 0) AndAlso (fNextProfitLevel < fEntryPrice))
            End If

            ' Calculate the profit level of the stop at the start of the trade
            If bProfit = True Then
                fProfitLevel = RoundLevel(fNextProfitLevel, oDP.TickSize)
            Else
                ' These are the same contingency arguments as in CalculateExit, so the plotted and
                ' tested levels agree for the same trade.
                fProfitLevel = GetContingencyLevel(lEntryRec, bLong, mnUnit, MyBase.ParameterValue(5), fEntryPrice, CInt(MyBase.ParameterValue(1)), False, oDP)
            End If
            ' The line is flat from the entry record to the exit record because the level is fixed
            ' for the trade.
            oPlot.PlotPriceLine(lEntryRec, fProfitLevel, lExitRec, fProfitLevel, Me.manLineColor(0), MyBase.LineStyle(0), MyBase.LineWidth(0))

            ' Calculate for each position until the system ends
            bReturn = oSignals.GetNextTrade(lExitRec, lEntryRec, lExitRec, lEntryDate, lExitDate, fEntryPrice, bLong)
        Loop
    End Sub
    Public Overrides ReadOnly Property Summary() As String
        Get
            Dim fTargetPct As Single
            Dim ReturnString As String = ""
            ' Only the Target % parameter is reported; the sentence leaves out sensitivity, cycles
            ' and the contingency level.
            fTargetPct = MyBase.ParameterValue(4)
            ReturnString = "Target stop with a profit level of " & Format(fTargetPct, "") & " percent."
            Return ReturnString
        End Get
    End Property

End Class
