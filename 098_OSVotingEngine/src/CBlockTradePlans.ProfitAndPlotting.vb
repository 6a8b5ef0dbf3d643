' Computes profit, return and percentage figures for trade-plan positions and orders, and draws
' trade-plan steps and fulcrum levels on a chart. GetMultilegOrderFillPrice and
' ConvertToUnderlyerPrice turn a multi-leg condition into a fill price and then into an underlying
' price. CalculateTradeStats appends one annualized result per plan exit to a position's per-exit
' arrays, and AppendOrder appends one order record per call; each uses a running count to pick the
' next slot. PlotTradeStep passes one reused signal object to each condition's Plot. PlotFulcrums
' gathers every line into shared by-ref arrays and draws them all in a single call.
Imports System.Drawing
Imports System.Math
Imports System.Runtime.Serialization
Imports EldeLin
Imports OSUtility
Imports MiviVio
Imports OSUtility.modOptionsUtils
Imports OSUtility.CStrategyBlockUtils
Imports OSUtility.CSignals
Imports OSUtility.modSignals
Imports OSUtility.modDateTime
Imports OSUtility.modProfit
Imports EldeLin.modOTError
Imports EldeLin.CIndiLib
Imports OSUtility.CalcHelper
Imports OSUtility.modTradeConditionTemplates
Imports EldeLin.OptionUtils


Partial Public Class CBlockTradePlans
    Inherits CStrategyBlockBase
    Implements ISerializable

#Region " Private Methods"

    ''' <summary>
    ''' Returns the fill price of the current condition's multi-leg order. A limit order gets its
    ''' price from an offset, with dEntry as the reference price; a market order fills at fVal1 from
    ''' GetMultilegPrices. The result is 0 when the prices cannot be read, when no last record
    ''' exists for the start date, or when the order type is neither limit nor market. dCurrentDate
    ''' and colPositions are passed back to the caller by reference.
    ''' </summary>
    Private Function GetMultilegOrderFillPrice(ByVal oData As CTradePlanData, ByVal oDP As CNSDPBase, ByVal nStartRec As Integer, ByVal nCurrentRec As Integer, ByVal dEntry As Double, ByRef colPositions As List(Of CPositionInfo), ByRef dCurrentDate As Date) As Double

        Dim nNewRecord As Integer
        Dim dDate As Date
        Dim fVal1 As Single
        Dim fVal2 As Single
        Dim fTable As Single
        Dim fUnderlyerPrice As Single
        Dim dFillPrice As Double
        Dim fATR As Single

        dDate = oDP.Date(nStartRec)

        ' For a calculated period, the reported date is the close date of the last record that
        ' shares the start record's date, not the current record's date.
        If oDP.Period.Calculated Then
            nNewRecord = CStrategyBlockUtils.MoveRecordToLastOfSameDate(oDP, nStartRec)
            ' A negative record means no record was found for that date; the method returns 0 and
            ' leaves dCurrentDate unset.
            If nNewRecord < 0 Then GoTo Error_Renamed
            dCurrentDate = oDP.CloseDate(nNewRecord)
        Else
            dCurrentDate = oDP.Date(nCurrentRec)
        End If

        ' GetMultilegPrices fills the leg values, the underlyer price and colPositions by
        ' reference. A False result ends the method with a fill price of 0.
        If GetMultilegPrices(oData.oCurrentCondition, oDP, nStartRec, nCurrentRec, fVal1, fVal2, fTable, fUnderlyerPrice, fATR, colPositions) = False Then
            Return 0
        End If

        Select Case oData.oCurrentCondition.MultiLegOrderType
            Case IOrder.enuOrderType.enuLimit
                ' The limit price is worked out from the current record's close, date and ATR,
                ' together with the leg values and the underlyer price. The condition supplies the
                ' level, its unit and the offset direction.
                dFillPrice = COrderUtils.GetPriceFromOffsetMultileg(colPositions, oDP, oDP.Close(nCurrentRec), oDP.Date(nCurrentRec), fVal1, fVal2, fUnderlyerPrice, oData.oCurrentCondition.MultiLegOrderLevel, oDP.ATR(nCurrentRec), oData.oCurrentCondition.MultiLegOffsetDirection, oData.oCurrentCondition.MultiLegOrderLevelUnit, dEntry, False)

            Case IOrder.enuOrderType.enuMarket
                dFillPrice = fVal1

        End Select

        Return dFillPrice

Error_Renamed:
        Return 0

    End Function

    ''' <summary>
    ''' Puts the single position into a one-element list and asks PositionValueToPrice to express
    ''' its value (quantity times fill price) as an underlying price at nRec. The price comes back
    ''' through fPrice. For example, a quantity of 2 filled at 3.5 passes a value of 7.
    ''' </summary>
    Private Function ConvertToUnderlyerPrice(ByVal oTPPosition As CTradePlanPosition, ByVal oData As CTradePlanData, ByVal nRec As Integer, ByVal dFillPrice As Double) As Single

        Dim oPositionInfo As CPositionInfo
        Dim lstPositions As List(Of CPositionInfo)
        Dim fPrice As Single

        oPositionInfo = CreatePositionInfo(oTPPosition, oData)
        lstPositions = New List(Of CPositionInfo)
        lstPositions.Add(oPositionInfo)
        PositionValueToPrice(oPositionInfo.Quantity * dFillPrice, lstPositions, oData.oDP, nRec, oData.oDP.Close(nRec), True, fPrice)
        Return fPrice

    End Function

    ''' <summary>
    ''' Records the results of one plan exit. It computes gross profit and commissions, then writes
    ''' the annualized net and gross returns, the span in years and the absolute quantity into slot
    ''' nNumPlanExits of the position's arrays. It then advances that count, so every call adds
    ''' exactly one slot.
    ''' </summary>
    Private Sub CalculateTradeStats(ByVal oPosition As CTradePlanPosition, _
                                     ByVal nEntryRec As Integer, ByVal nExitRec As Integer, _
                                     ByVal fEntryValue As Single, ByVal fExitValue As Single, _
                                     ByVal anTBO() As Integer, _
                                     ByVal oProfitData As IProfitData, _
                                     ByVal tCommissions As TypeTradeCommissions, _
                                     ByVal nBarsInTrade As Integer, _
                                     ByVal nNumBarsPerYear As Integer)

        Dim fGross As Single
        Dim fProceeds As Single
        Dim fBase As Double

        ' A trade that opens and closes on the same bar counts as one bar, so the per-bar division
        ' below has a nonzero divisor.
        If nBarsInTrade = 0 Then nBarsInTrade = 1
        ' Calculate runs first so that the profit data, including the margin read below, reflects
        ' this entry and exit before commissions and the return base are taken from it.
        oProfitData.Calculate(nEntryRec, fEntryValue, nExitRec, fExitValue)
        ' The direction comes from the sign of the closable quantity: positive is long, zero or
        ' negative is short. Gross profit uses the position's own profit data, not the oProfitData
        ' argument.
        fGross = CalculateGrossProfit(oPosition.fClosableQuantity > 0, oPosition.oProfitData, anTBO, nNumBarsPerYear, nEntryRec, fEntryValue, nExitRec, fExitValue)
        ' fProceeds holds the commissions, which are subtracted from gross profit to give the net
        ' return.
        fProceeds = CalculateCommissions(tCommissions, oProfitData, fEntryValue, fExitValue)

        ' A ReDim Preserve to upper bound nNumPlanExits keeps earlier exits and makes the arrays
        ' one element longer. For example, with 2 exits recorded the arrays grow to length 3 and
        ' slot 2 is the new one.
        ReDim Preserve oPosition.afReturnNet(oPosition.nNumPlanExits)
        ReDim Preserve oPosition.afReturnGross(oPosition.nNumPlanExits)
        ReDim Preserve oPosition.afTimeWidth(oPosition.nNumPlanExits)
        ReDim Preserve oPosition.afAmountInvested(oPosition.nNumPlanExits)

        ' Futures and options measure returns against margin; every other symbol type measures
        ' against the entry value.
        If (oProfitData.SymbolType = enuSymbolType.enuSymbolTypeFuture) _
                OrElse (oProfitData.SymbolType = enuSymbolType.enuSymbolTypeFuture) _
                OrElse (oProfitData.SymbolType = enuSymbolType.enuSymbolTypeOption) _
                OrElse (oProfitData.SymbolType = enuSymbolType.enuSymbolTypeFuture) Then
            fBase = oProfitData.Margin
        Else
            fBase = fEntryValue
        End If

        ' Worked example: gross 50, commissions 10, base 1000, 5 bars and 250 bars per year give
        ' (40 / 1000 / 5) × 250 = 2.0, the annualized net return as a fraction.
        oPosition.afReturnNet(oPosition.nNumPlanExits) = ((fGross - fProceeds) / CSng(fBase) / nBarsInTrade) * nNumBarsPerYear
        oPosition.afReturnGross(oPosition.nNumPlanExits) = (fGross / CSng(fBase) / nBarsInTrade) * nNumBarsPerYear
        ' Span in years, for example 5 bars / 250 bars per year = 0.02.
        oPosition.afTimeWidth(oPosition.nNumPlanExits) = nBarsInTrade / nNumBarsPerYear
        oPosition.afAmountInvested(oPosition.nNumPlanExits) = Abs(oPosition.fClosableQuantity)
        oPosition.nNumPlanExits += 1

    End Sub

    ''' <summary>
    ''' Returns the price difference in the trade's favour: close minus entry for a long trade,
    ''' entry minus close for a short one. The difference is scaled by PriceFactor only when that
    ''' factor exceeds 1. For example, a long trade entered at 100 and closed at 103 gives 150 with
    ''' a factor of 50 and 3 with a factor of 1. If an exception passes the native filter, it is
    ''' logged and the function returns its default of 0.
    ''' </summary>
    Public Function CalculateProfit(ByVal fClose As Single, ByVal fEntryPrice As Single, ByVal oProfitData As IProfitData, ByVal bLong As Boolean) As Single

        Dim fNewProfit As Single
        Dim fSign As Single
        Const sPROCEDURE_NAME As String = "CalculateProfit"
        Dim sNativeStackTrace As String = String.Empty

        Try

            If bLong = True Then
                fSign = 1
            Else
                fSign = -1
            End If

            ' A PriceFactor of 1 or less leaves the raw price difference unscaled.
            If oProfitData.PriceFactor > 1 Then
                If fSign > 0 Then
                    fNewProfit = (fClose - fEntryPrice) * oProfitData.PriceFactor * fSign
                Else
                    fNewProfit = (fEntryPrice - fClose) * oProfitData.PriceFactor * Abs(fSign)
                End If
            Else
                If fSign > 0 Then
                    fNewProfit = (fSign * fClose) - (fSign * fEntryPrice)
                Else
                    fNewProfit = (Math.Abs(fSign) * fEntryPrice) - (Math.Abs(fSign) * fClose)
                End If
            End If

            Return fNewProfit

        Catch excep As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStackTrace)

            LogError(excep, Err.Number, Err.Description, excep.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeStackTrace)

        End Try

    End Function

    ''' <summary>
    ''' Builds a fresh TypeProfit and lets its Calculate work out the figures for the given
    ''' direction, entry and exit. The TBO array and bars per year are passed through unchanged.
    ''' Only the gross profit is returned, and a logged exception gives 0.
    ''' </summary>
    Public Function CalculateGrossProfit(ByVal bLong As Boolean, _
                                          ByVal oProfitData As IProfitData, _
                                          ByVal anTBOs() As Integer, _
                                          ByVal nNumBarsPerYear As Integer, _
                                          ByVal nBarEntry As Integer, _
                                          ByVal fPriceEntry As Single, _
                                          ByVal nBarExit As Integer, _
                                          ByVal fPriceExit As Single) As Single

        Const sPROCEDURE_NAME As String = "CalculateGrossProfit"
        Dim sNativeStackTrace As String = String.Empty

        Try
            Dim ofProfit As TypeProfit = Nothing
            ' IIf picks the long or short sign from bLong before the calculation runs.
            ofProfit.Calculate(anTBOs, nNumBarsPerYear, _
                                oProfitData, 0, IIf(bLong, enuSigSign.enuLong, enuSigSign.enuShort), _
                                nBarEntry, fPriceEntry, nBarExit, fPriceExit)
            CalculateGrossProfit = ofProfit.fGross

        Catch excep As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStackTrace)

            LogError(excep, Err.Number, Err.Description, excep.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeStackTrace)

        End Try

    End Function

    ''' <summary>
    ''' Runs the same TypeProfit calculation as CalculateGrossProfit but returns the percentage
    ''' gross figure. A caller that needs both values runs the calculation twice.
    ''' </summary>
    Public Function CalculateGrossProfitPerc(ByVal bLong As Boolean, _
                                              ByVal oProfitData As IProfitData, _
                                              ByVal anTBOs() As Integer, _
                                              ByVal nNumBarsPerYear As Integer, _
                                              ByVal nBarEntry As Integer, _
                                              ByVal fPriceEntry As Single, _
                                              ByVal nBarExit As Integer, _
                                              ByVal fPriceExit As Single) As Single

        Const sPROCEDURE_NAME As String = "CalculateGrossProfit"
        Dim sNativeStackTrace As String = String.Empty

        Try
            Dim ofProfit As TypeProfit = Nothing
            ofProfit.Calculate(anTBOs, nNumBarsPerYear, _
                                oProfitData, 0, IIf(bLong, enuSigSign.enuLong, enuSigSign.enuShort), _
                                nBarEntry, fPriceEntry, nBarExit, fPriceExit)
            CalculateGrossProfitPerc = ofProfit.fPctGross


        Catch excep As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStackTrace)

            LogError(excep, Err.Number, Err.Description, excep.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeStackTrace)

        End Try

    End Function

    ''' <summary>
    ''' Fills in performance fields for the first nNumOrders orders. An order is processed only if
    ''' it has an exit record, both executions, and nonzero entry and exit values. For such an order
    ''' the method stores the margin, the gross and net profit percentages, and the APR from
    ''' afAPRNet at the same index. Orders that fail these checks are left untouched.
    ''' </summary>
    Public Sub CalculateTradePlanOrders(ByVal oDP As CNSDPBase, _
                                         ByVal alTBO() As Integer, _
                                         ByVal nNumBarsPerYear As Integer, _
                                         ByVal oProfitData As IProfitData, _
                                         ByVal aoOrders() As COrderStrategy, _
                                         ByVal afAPRNet() As Single, _
                                         ByVal afAPRGross() As Single, _
                                         ByVal nNumOrders As Integer)

        Dim nOrder As Integer
        Dim dBase As Double
        Dim fGross As Single
        Dim oSign As enuSigSign
        Dim nBarsInTrade As Integer
        Const sPROCEDURE_NAME As String = "CalculateTradePPlanOrders"
        Dim sNativeStackTrace As String = String.Empty

        Try

            'loop through all orders and calc performance stats
            For nOrder = 0 To nNumOrders - 1

                ' An exit record of 0 is treated as no exit, so the order is skipped.
                If (aoOrders(nOrder).nExitRec <> 0) Then

                    If (aoOrders(nOrder).nEntryExecution <> 0) And (aoOrders(nOrder).nExitExecution <> 0) And (aoOrders(nOrder).fEntryValue <> 0) And (aoOrders(nOrder).fExitValue <> 0) Then

                        ' Calculate runs before Margin is read so that the stored margin belongs
                        ' to this order's entry and exit.
                        oProfitData.Calculate(aoOrders(nOrder).nEntryRec, aoOrders(nOrder).fEntryValue, aoOrders(nOrder).nExitRec, aoOrders(nOrder).fExitValue)
                        aoOrders(nOrder).fMargin = oProfitData.Margin

                        ' alTBO is indexed by record; the difference between exit and entry gives
                        ' the bars spent in the trade.
                        nBarsInTrade = alTBO(aoOrders(nOrder).nExitRec) - alTBO(aoOrders(nOrder).nEntryRec)

                        oSign = IIf(aoOrders(nOrder).bLong = False, enuSigSign.enuShort, enuSigSign.enuLong)

                        ' UseMargin chooses the base. A zero base zeroes the APR and both
                        ' percentages instead of computing them.
                        If oProfitData.UseMargin = True Then
                            dBase = aoOrders(nOrder).fMargin
                        Else
                            dBase = aoOrders(nOrder).fEntryValue
                        End If

                        If (dBase = 0) Or (oSign = 0) Then
                            aoOrders(nOrder).fAPR = 0
                            aoOrders(nOrder).fProfitPctGross = 0
                            aoOrders(nOrder).fProfitPctNet = 0
                        Else
                            ' The final flag selects gross (False) or net (True). The result is a
                            ' fraction, scaled by 100 into a percentage: for example 0.034 becomes
                            ' 3.4.
                            fGross = COrders.CalculateProfitPercentUnWeighted(aoOrders(nOrder), oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType, oDP.ProfitData.PriceFactor, aoOrders(nOrder).fMargin, False)
                            aoOrders(nOrder).fProfitPctGross = fGross * 100

                            fGross = COrders.CalculateProfitPercentUnWeighted(aoOrders(nOrder), oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType, oDP.ProfitData.PriceFactor, aoOrders(nOrder).fMargin, True)
                            aoOrders(nOrder).fProfitPctNet = fGross * 100

                            ' afAPRNet must line up index by index with aoOrders and hold at least
                            ' nNumOrders values.
                            aoOrders(nOrder).fAPR = afAPRNet(nOrder)
                        End If

                    End If

                End If

            Next

        Catch excep As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStackTrace)

            LogError(excep, Err.Number, Err.Description, excep.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeStackTrace)

        End Try

    End Sub

    ''' <summary>
    ''' Draws the current trade-plan step. This runs only when data exists and the step has started.
    ''' It first draws an optional vertical marker at the step's end record. Then, for each enuBoth
    ''' or enuVirtual condition that has a stop, it builds an entry signal plus an exit signal at
    ''' nPlotEndRec, lets the condition plot its stop, and collects any stop plot info into
    ''' oStopsPlotInfo.
    ''' </summary>
    Private Sub PlotTradeStep(ByVal oData As CTradePlanData, _
                               ByVal oSystemPlot As CSystemPlotBase, _
                               ByVal oStopsPlotInfo As CStopsPlotInfo, _
                               ByVal oDisplaySettings As INSDisplaySettings)

        Dim oSignal As New CSignals
        Dim oCondition As ITradeCondition
        Dim oSignalType As enuSignals
        Dim nStopStartRec As Integer
        Dim fFromValue As Single
        Dim oStopPlotinfo As CStopPlotInfo
        Dim nColor As Integer

        If Not oData.oDP Is Nothing AndAlso oData.oDP.NumRec > 0 AndAlso oData.oCurrentStep.Started Then
            'Get start record for the stop
            nStopStartRec = oData.nStartRec
            ' When the start record is at or before the signal record, the stop starts one record
            ' later: for example, start 10 with signal 10 gives 11.
            If nStopStartRec <= oData.nSigRec Then nStopStartRec += 1

            If oData.oTradePlan.LongSide = True Then
                oSignalType = enuSignals.enuSignalsLong
            Else
                oSignalType = enuSignals.enuSignalsShort
            End If

            'Get number of records
            Dim nEndRec As Integer
            If Not oDisplaySettings Is Nothing Then

                ' The marker colour comes from the chart options as a Win32 colour, defaulting to
                ' white.
                nColor = oDisplaySettings.LineColor("ChartOptions", "ColorTPMarkersStrategies", ColorTranslator.ToWin32(Color.White))

                ' nPlotEndRec is used when it falls before nRec or after the stop start. Otherwise
                ' the later of nRec and the stop start is used. For example, with nRec 12, stop
                ' start 15 and nPlotEndRec 13, neither test holds, so the end record is 15.
                If oData.nPlotEndRec < oData.nRec OrElse oData.nPlotEndRec > nStopStartRec Then
                    nEndRec = oData.nPlotEndRec
                Else
                    If oData.nRec > nStopStartRec Then
                        nEndRec = oData.nRec
                    Else
                        nEndRec = nStopStartRec
                    End If
                End If

                ' The marker is skipped on the last record of the data, unless that record is also
                ' nRec. The colour goes from Win32 to ARGB to OLE.
                If nEndRec <> oData.oDP.NumRec - 1 OrElse nEndRec = oData.nRec Then
                    oSystemPlot.PlotPriceVerticalMarker(nEndRec, oData.oDP.High(nEndRec), oData.oDP.Low(nEndRec), ColorTranslator.ToOle(Color.FromArgb(nColor)), enuLineStyle.enuLineStyleSolid, 1)
                End If

            End If

            ' The marker needs display settings, but conditions are plotted even without them; the
            ' settings object is simply passed on.
            For Each oCondition In oData.oCurrentStep.Conditions
                If oCondition.ConditionType = ITradeCondition.enuConditionType.enuBoth OrElse _
                    oCondition.ConditionType = ITradeCondition.enuConditionType.enuVirtual Then

                    If Not oCondition.Stop Is Nothing Then
                        ' A stop is plotted only when its start record is nonnegative and the plot
                        ' end is at or after it.
                        If nStopStartRec >= 0 And oData.nPlotEndRec >= nStopStartRec Then

                            ' A position-based stop gets the entry value plus the positions array.
                            ' Any other stop gets a reference price from the underlyer leg: its
                            ' last order price when the step started and ended on the same record,
                            ' otherwise its previous order price. If that leg is absent,
                            ' fFromValue keeps its value from an earlier condition, which is 0 on
                            ' the first pass.
                            If oCondition.Stop.PositionBased = True Then
                                oSignal.AddSignal(oSignalType, oData.fEntryValue, nStopStartRec, oData.aoPositions)
                                oSignal.AddSignal(enuSignals.enuSignalsExit, oData.nPlotEndRec)
                            Else
                                If oData.nStartRec = oData.nEndRec Then
                                    If oData.colPositions.ContainsKey(oData.nUnderlyerLegID) Then
                                        fFromValue = oData.colPositions.Item(oData.nUnderlyerLegID).fLastOrderPrice
                                    End If
                                ElseIf oData.colPositions.ContainsKey(oData.nUnderlyerLegID) Then
                                    fFromValue = oData.colPositions.Item(oData.nUnderlyerLegID).fPrevOrderPrice
                                End If
                                oSignal.AddSignal(oSignalType, fFromValue, nStopStartRec)
                                oSignal.AddSignal(enuSignals.enuSignalsExit, oData.nPlotEndRec)
                            End If

                            ' Stop plot info is kept only when Plot returns True and the info is
                            ' not Nothing.
                            If oCondition.Plot(oData.oDP, oSignal, goIndiLib, oSystemPlot, oDisplaySettings, oData.anLongScore, oData.anShortScore, oStopPlotinfo) Then
                                If Not oStopPlotinfo Is Nothing Then oStopsPlotInfo.Stops.Add(oStopPlotinfo)
                            End If

                            ' The signal object is shared across conditions, so it is reset to
                            ' stop this condition's signals from reaching the next one.
                            oSignal.Reset()
                        End If

                    End If
                End If
            Next

        End If

    End Sub

    ''' <summary>
    ''' Records the colour, width and style of line number nNumLines (counting from 1) in slot
    ''' nNumLines − 1. When space runs short, all three arrays grow together by 16. A count of 0
    ''' does nothing. For example, with empty arrays and nNumLines 1, the arrays grow to 16 and slot
    ''' 0 is written; at nNumLines 16 with length 16 they grow to 32.
    ''' </summary>
    Private Sub AddFulcrumDiplayLine(ByVal nNumLines As Integer, ByVal atFulcrumInfo As CPlottableBase.TypeFulcrumPlotInfo, ByRef anLineColor() As Integer, ByRef anLineWidth() As Short, ByRef anLineStyle() As enuLineStyle)

        Dim nCurrentArrayLength As Integer

        If nNumLines = 0 Then Exit Sub

        If Not anLineColor Is Nothing Then
            nCurrentArrayLength = anLineColor.Length
        End If

        If nNumLines + 1 > nCurrentArrayLength Then
            nCurrentArrayLength += 16
            ReDim Preserve anLineColor(nCurrentArrayLength - 1)
            ReDim Preserve anLineWidth(nCurrentArrayLength - 1)
            ReDim Preserve anLineStyle(nCurrentArrayLength - 1)
        End If

        anLineColor(nNumLines - 1) = atFulcrumInfo.nColor
        anLineWidth(nNumLines - 1) = atFulcrumInfo.nWidth
        anLineStyle(nNumLines - 1) = atFulcrumInfo.nStyle

    End Sub

    ''' <summary>
    ''' Draws fulcrum levels for orders that exit inside the visible range, but only when fulcrums
    ''' are enabled and CalculateFulcrumPosition succeeds. For each such order with a positive
    ''' fulcrum record, it sets the fulcrum levels. It then adds horizontal lines from the fulcrum
    ''' record to the order's fulcrum end record: long and short price lines, plus trade-cushion and
    ''' fulcrum-zone lines when those cushions are active. Line data and styles pile up in shared
    ''' arrays, and everything is drawn in one multi-line call.
    ''' </summary>
    Private Sub PlotFulcrums(ByVal sUniqueID As String, ByVal sStrategyName As String, ByVal oDP As CNSDPBase, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal oPlot As CSystemPlotExBase, ByVal bFulcrum As Boolean, ByVal oFulcrum As IFulcrum, ByVal oFulcrumMgr As IFulcrumManager, ByVal nEntryType As ITradePlan.enuEntryType, ByVal aoOrders() As COrderStrategy, ByVal oDisplaySettings As INSDisplaySettings)

        Dim fPrice1 As Single
        Dim fPrice2 As Single

        Dim afValues()() As Single
        Dim afEndRecValues()() As Single
        Dim anYPositions() As Integer
        Dim anLineWidth() As Short
        Dim nMaxLineCount As Integer
        Dim oOrder As COrderStrategy
        Dim nFulcrumRec As Integer
        Dim fPriceDeviation1() As Single
        Dim fPriceDeviation2() As Single
        Dim bUsePriceDev1 As Boolean
        Dim bUsePriceDev2 As Boolean

        Dim bPlotLongLine As Boolean
        Dim bPlotShortLine As Boolean

        Dim anLineColor() As Integer
        Dim anLineWidths() As Short
        Dim anLineStyles() As enuLineStyle

        If bFulcrum = True Then
            bFulcrum = CalculateFulcrumPosition(sStrategyName, sUniqueID, oDP, fPriceDeviation1, fPriceDeviation2, bUsePriceDev1, bUsePriceDev2)
        End If

        If bFulcrum = True Then

            ' The four entries are 0 long, 1 short, 2 trade cushion and 3 fulcrum zone. Each name,
            ' prefixed with "Fulcrum_", is also the settings key for that entry's colour, width
            ' and style.
            Dim oFulcrumDisplayInfo(3) As CPlottableBase.TypeFulcrumPlotInfo
            Dim nStyle As enuLineStyle = enuLineStyle.enuLineStyleSolid

            oFulcrumDisplayInfo(0).sName = "Long Position"
            oFulcrumDisplayInfo(1).sName = "Short Position"
            oFulcrumDisplayInfo(2).sName = "Trade Cushion"
            oFulcrumDisplayInfo(3).sName = "Fulcrum Zone"

            Dim nMax = oFulcrumDisplayInfo.Length - 1
            For nIndex As Integer = 0 To nMax

                oFulcrumDisplayInfo(nIndex).nColor = oDisplaySettings.LineColor("Fulcrum_" & oFulcrumDisplayInfo(nIndex).sName, "Color", ColorTranslator.ToWin32(Color.Black))
                oFulcrumDisplayInfo(nIndex).nWidth = oDisplaySettings.LineWidth("Fulcrum_" & oFulcrumDisplayInfo(nIndex).sName, "Width", 1)
                ' From index 2 on, the default style becomes dotted, so the cushion and zone lines
                ' default to dots while the position lines default to solid. Stored settings can
                ' override these defaults.
                If nIndex > 1 Then
                    nStyle = enuLineStyle.enuLineStyleDot
                End If
                oFulcrumDisplayInfo(nIndex).nStyle = oDisplaySettings.LineStyle("Fulcrum_" & oFulcrumDisplayInfo(nIndex).sName, "Style", nStyle)
            Next

            For Each oOrder In aoOrders

                ' The exit record must lie in [nStartRec, nStartRec + nNumRec − 1]; for example, a
                ' start of 100 with 50 records covers 100 through 149.
                If oOrder.nExitRec >= nStartRec And oOrder.nExitRec <= nStartRec + nNumRec - 1 Then
                    nFulcrumRec = oOrder.nFulcrumRec
                    If bFulcrum = True And nFulcrumRec > 0 Then
                        ' Each price is updated only when its deviation is in use; otherwise it
                        ' keeps the value from an earlier order, which is 0 at first.
                        If bUsePriceDev1 = True Then
                            fPrice1 = fPriceDeviation1(nFulcrumRec)
                        End If

                        If bUsePriceDev2 = True Then
                            fPrice2 = fPriceDeviation2(nFulcrumRec)
                        End If

                        ' This runs before any cushion level is read from oFulcrum below.
                        oFulcrumMgr.EstablishFulcrumLevels(oDP, nFulcrumRec, fPrice1, fPrice2, oFulcrum)

                        ' A long line requires the first deviation and a plan that is not
                        ' shorts-only. When RespectSignalDirection is on, the order must also be
                        ' long; the short line mirrors these tests.
                        bPlotLongLine = bUsePriceDev1 AndAlso _
                            nEntryType <> ITradePlan.enuEntryType.enuShorts AndAlso _
                            CBool(IIf(oFulcrum.RespectSignalDirection, oOrder.bLong, True))

                        bPlotShortLine = bUsePriceDev2 AndAlso _
                            nEntryType <> ITradePlan.enuEntryType.enuLongs AndAlso _
                            CBool(IIf(oFulcrum.RespectSignalDirection, Not oOrder.bLong, True))

                        ' long trade cushion

                        If bPlotLongLine = True Then

                            ' The line's style is then written to slot nMaxLineCount − 1 of the
                            ' style arrays, which keeps them aligned with the line data.
                            OSStops.modStops.PlotLine(nFulcrumRec, fPrice1, oOrder.nFulcrumEndRec, fPrice1, nMaxLineCount, afValues, afEndRecValues, anYPositions, anLineWidth, nMaxLineCount)
                            AddFulcrumDiplayLine(nMaxLineCount, oFulcrumDisplayInfo(0), anLineColor, anLineWidths, anLineStyles)

                        End If

                        ' short trade cushion

                        If bPlotShortLine = True Then

                            OSStops.modStops.PlotLine(nFulcrumRec, fPrice2, oOrder.nFulcrumEndRec, fPrice2, nMaxLineCount, afValues, afEndRecValues, anYPositions, anLineWidth, nMaxLineCount)
                            AddFulcrumDiplayLine(nMaxLineCount, oFulcrumDisplayInfo(1), anLineColor, anLineWidths, anLineStyles)

                        End If

                        If oFulcrum.TradingCushionActive = True Then
                            ' long trade cushion

                            If bPlotLongLine = True Then

                                ' The upper trade-cushion level goes with the long side and the
                                ' lower with the short side. Both use the trade-cushion style.
                                OSStops.modStops.PlotLine(nFulcrumRec, oFulcrum.TradingUpperCushionLevel, oOrder.nFulcrumEndRec, oFulcrum.TradingUpperCushionLevel, nMaxLineCount, afValues, afEndRecValues, anYPositions, anLineWidth, nMaxLineCount)
                                AddFulcrumDiplayLine(nMaxLineCount, oFulcrumDisplayInfo(2), anLineColor, anLineWidths, anLineStyles)

                            End If

                            ' short trade cushion

                            If bPlotShortLine = True Then

                                OSStops.modStops.PlotLine(nFulcrumRec, oFulcrum.TradingLowerCushionLevel, oOrder.nFulcrumEndRec, oFulcrum.TradingLowerCushionLevel, nMaxLineCount, afValues, afEndRecValues, anYPositions, anLineWidth, nMaxLineCount)
                                AddFulcrumDiplayLine(nMaxLineCount, oFulcrumDisplayInfo(2), anLineColor, anLineWidths, anLineStyles)

                            End If

                        End If

                        If oFulcrum.FulcrumCushionActive = True Then
                            ' long trade cushion

                            If bPlotLongLine = True Then

                                OSStops.modStops.PlotLine(nFulcrumRec, oFulcrum.FulcrumUpperCushionLevel, oOrder.nFulcrumEndRec, oFulcrum.FulcrumUpperCushionLevel, nMaxLineCount, afValues, afEndRecValues, anYPositions, anLineWidth, nMaxLineCount)
                                AddFulcrumDiplayLine(nMaxLineCount, oFulcrumDisplayInfo(3), anLineColor, anLineWidths, anLineStyles)

                            End If

                            ' short trade cushion

                            If bPlotShortLine = True Then

                                OSStops.modStops.PlotLine(nFulcrumRec, oFulcrum.FulcrumLowerCushionLevel, oOrder.nFulcrumEndRec, oFulcrum.FulcrumLowerCushionLevel, nMaxLineCount, afValues, afEndRecValues, anYPositions, anLineWidth, nMaxLineCount)
                                AddFulcrumDiplayLine(nMaxLineCount, oFulcrumDisplayInfo(3), anLineColor, anLineWidths, anLineStyles)

                            End If

                        End If

                    End If
                End If
            Next

            ' All collected lines are drawn across the whole data range, from record 0 to NumRec −
            ' 1, in a single call.
            OSStops.modStops.PlotPriceMultiLine(oPlot, 0, oDP.NumRec - 1, afValues, afEndRecValues, anYPositions, anLineWidth, nMaxLineCount, anLineColor, anLineStyles, anLineWidths)

        End If

    End Sub

#End Region

#Region " Shared Private Methods"

    ''' <summary>
    ''' For call or put orders, selects a contract from the option data using the order's moneyness
    ''' offset, ITM, roll and expiration settings, at the record's close and date. bForceModeledData
    ''' is passed through. Any other order class returns Nothing, as does a logged exception.
    ''' </summary>
    Shared Function CreateOptionContractInOrder(ByVal oOrder As ITradePlanOrder, ByVal oDp As CNSDPBase, ByVal nRec As Integer, ByVal bForceModeledData As Boolean) As IOptionContract

        Const sPROCEDURE_NAME As String = "CreateOptionContractFromTPOrder"
        Dim sNativeStackTrace As String = String.Empty

        Try

            Dim oContract As IOptionContract = Nothing

            With oOrder

                If .OrderClass = IOrder.enuOrderClass.enuCall OrElse .OrderClass = IOrder.enuOrderClass.enuPut Then

                    ' The IIf argument is True for a call and False for a put.
                    oContract = oDp.OptionData.GetContractsByInTheMoney(.OptionOffsetAmount, .OptionITM, .OptionOffset, .OptionRoll, .OptionExpiration, CBool(IIf(.OrderClass = IOrder.enuOrderClass.enuCall, True, False)), oDp.Close(nRec), oDp.Date(nRec), oDp.Symbol, False, False, bForceModeledData)

                End If
            End With
            Return oContract

        Catch excep As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStackTrace)

            LogError(excep, Err.Number, Err.Description, excep.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeStackTrace)

        End Try

    End Function

    ''' <summary>
    ''' Allows an entry when the direction suits the plan's entry type (Both or the matching side)
    ''' and the signal either lacks the exit bit or has every TradingLong bit set. For example, a
    ''' long signal without the exit bit under enuBoth gives True, and a short under enuLongs gives
    ''' False.
    ''' </summary>
    Private Function IsValidEntry(ByVal bLong As Boolean, ByVal nCurrentSig As Integer, ByVal nEntryType As ITradePlan.enuEntryType) As Boolean

        Return (bLong AndAlso (nEntryType = ITradePlan.enuEntryType.enuBoth Or nEntryType = ITradePlan.enuEntryType.enuLongs) _
               Or (Not bLong AndAlso (nEntryType = ITradePlan.enuEntryType.enuBoth Or nEntryType = ITradePlan.enuEntryType.enuShorts))) _
               And ((nCurrentSig And enuSignals.enuSignalsExit) = 0 Or (nCurrentSig And enuSignals.enuSignalsTradingLong) = enuSignals.enuSignalsTradingLong)

    End Function

    ''' <summary>
    ''' Returns 1 for plans that target options. Otherwise it returns the largest order exposure
    ''' over all virtual or both conditions, found as InitialQuantity × QuantityPercent / 100; for
    ''' example, 200 × 25 / 100 = 50. With no such orders the result is 0.
    ''' </summary>
    Private Function LargestExposure(ByVal oPlan As ITradePlan) As Single

        Dim oStep As ITradeStep
        Dim oCondition As ITradeCondition
        Dim oOrder As ITradePlanOrder
        Dim fExposure As Single
        Dim fLargetExposure As Single

        If oPlan.TemplateTarget = ITradePlanTemplate.enuTemplateTarget.enuOptions Then
            Return 1
        End If

        For Each oStep In oPlan.Steps
            For Each oCondition In oStep.Conditions

                If oCondition.ConditionType = ITradeCondition.enuConditionType.enuVirtual _
                        Or oCondition.ConditionType = ITradeCondition.enuConditionType.enuBoth Then

                    For Each oOrder In oCondition.Orders()
                        fExposure = oPlan.InitialQuantity * (oOrder.QuantityPercent / 100)
                        If fExposure > fLargetExposure Then fLargetExposure = fExposure
                    Next
                End If

            Next
        Next

        Return fLargetExposure

    End Function

#End Region

    ''' <summary>
    ''' Writes a new COrderTradePlan at index nNumPlanOrders of the order's array and then
    ''' increments that caller-owned counter by reference. The record copies the symbol identity
    ''' from the position, the order type and event from the condition's leg, and the exchange rate,
    ''' margin and price factor from the position's profit data, along with the prices and
    ''' commissions.
    ''' </summary>
    Private Sub AppendOrder(ByVal oOrder As COrderStrategy, _
                            ByVal oPosition As CTradePlanPosition, ByVal oCurrentCondition As ITradeCondition, _
                            ByVal fQuantity As Single, ByVal dStopPrice As Double, ByVal dLimitPrice As Double, ByVal fFillPrice As Single, _
                            ByVal nRecord As Integer, ByVal dDate As Date, ByVal nTBO As Integer, _
                            ByVal nCurrentStep As Integer, ByVal nLegID As Integer, _
                            ByVal sCondition As String, _
                            ByVal tCommissions As TypeTradeCommissions, _
                            ByVal bEntry As Boolean, _
                            ByVal fUnderlyerPrice As Single, _
                            ByRef nNumPlanOrders As Integer)

        Dim oTPPosition As CTradePlanPosition

        oTPPosition = DirectCast(oPosition, CTradePlanPosition)

        ' When the array is full, it is resized to upper bound 2 × nNumPlanOrders. For example, a
        ' length of 0 with a count of 0 becomes length 1, and a length of 4 with a count of 4
        ' becomes length 9.
        If oOrder.aoOrderTradePlan.Length >= nNumPlanOrders Then ReDim Preserve oOrder.aoOrderTradePlan(((2 * nNumPlanOrders)))
        ' The exchange rate is set for this record and fill price before commissions, ExchangeRate
        ' and Margin are read below.
        oTPPosition.oProfitData.SetExchangeRate(nRecord, fFillPrice)

        oOrder.aoOrderTradePlan(nNumPlanOrders) = New COrderTradePlan
        With oOrder.aoOrderTradePlan(nNumPlanOrders)
            .sSymbol = oTPPosition.sSymbol
            .sCountry = oTPPosition.sCountry
            .sExchange = oTPPosition.sExchange
            .nSymbolType = oTPPosition.nSymbolType
            .fQuantity = fQuantity
            .dDate = dDate

            ' With no condition, or a leg ID past the end of the condition's orders, the record is
            ' marked as not submitted with no order type.
            If oCurrentCondition Is Nothing OrElse nLegID >= oCurrentCondition.Orders.Count Then
                .nOrderEvent = IOrder.enuOrderEvent.enuOrderNotSubmitted
                .nOrderType = IOrder.enuOrderType.enuNoOrder
            Else
                .nOrderType = oCurrentCondition.Orders(nLegID).OrderType
                .nOrderEvent = oCurrentCondition.Orders(nLegID).OrderEvent
            End If

            .nTBO = nTBO
            .fPrice = fFillPrice
            .dStopPrice = dStopPrice
            .dLimitPrice = dLimitPrice
            .fUnderlyerPrice = fUnderlyerPrice
            .sCondition = sCondition
            ' bEntry tells the commission calculation whether this fill is an entry or an exit.
            .fCommissions = CalcTradePlanCommissions(tCommissions, oTPPosition.oProfitData, fFillPrice, fQuantity, bEntry)
            .fExchangeRate = CSng(oTPPosition.oProfitData.ExchangeRate)
            .dMargin = oTPPosition.oProfitData.Margin
            .dPriceFactor = oTPPosition.oProfitData.PriceFactor
            .nStep = CShort(nCurrentStep)
            .nLegID = CShort(nLegID)

            ' The order counts as on the main symbol when the position has no alternate symbol;
            ' when it has one, the record stores the result of Clone rather than the position's
            ' own object.
            .bMainSymbol = oTPPosition.oSymbolX Is Nothing

            If Not oTPPosition.oSymbolX Is Nothing Then
                .oTradeOnSymbolX = oTPPosition.oSymbolX.Clone
            End If
        End With
        nNumPlanOrders += 1

    End Sub


End Class
