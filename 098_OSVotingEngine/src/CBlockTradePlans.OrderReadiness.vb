' Decides when trade-plan orders can fill on a bar and at what price, then books the fills against
' positions. IsOrderReady and IsMultilegOrderReady first call GetUseableRecords to map the start,
' signal and current bars onto usable records and a date. They then compare computed stop or limit
' levels with the bar's high and low; for multileg orders, GetMultilegPrices first nets the leg
' prices into one combined bar. GetOrderFillPrice picks the fill bar and price, and ProcessExit
' and ProcessEntryMultileg use that price to update each CTradePlanPosition's last order record,
' prices and closable quantity before recording the order through CalculateTradeStats and
' AppendOrder. Calculated periods are resolved against a base-periodicity series from GetDP, so
' their record indexes differ from those of oDP.
Option Strict Off
Option Explicit On

Imports EldeLin
Imports OSUtility

Partial Public Class CBlockTradePlans
    Inherits CStrategyBlockBase

#Region "Member Variables"
#End Region


#Region "Paste in Start of Class"

#Region "Process Orders"
    ''' <summary>
    ''' Fills one single-leg order against oPosition and returns the fill price and fill date
    ''' through dFillPrice and dCurrentDate, which GetOrderFillPrice sets. fLastOrderPrice goes to
    ''' the fill logic as the entry price for offsets and open-price handling, while the trade stats
    ''' use the price stored on the position.
    ''' </summary>
    Private Sub ProcessExit(ByVal oData As CTradePlanData, ByVal oTPOrder As ITradePlanOrder, ByVal oOption As IOptionContract, ByVal oPosition As CTradePlanPosition, ByVal nStartRec As Integer, ByVal nRec As Integer, _
                             ByVal fLastOrderPrice As Single, ByRef dFillPrice As Double, ByRef dCurrentDate As Date)
        Dim fShares As Single
        With oData
            ' Buy and Cover add shares and every other action subtracts them; for example a Sell
            ' of 200 gives fShares = -200, which later brings a 200-share long position to zero.
            If oTPOrder.OrderAction = IOrder.enuOrderAction.enuCover Or oTPOrder.OrderAction = IOrder.enuOrderAction.enuBuy Then fShares = oTPOrder.Quantity Else fShares = -1 * oTPOrder.Quantity
            ' The closable quantity passed here is the one before this order is added, so the fill
            ' logic sees the position as it stood.
            dFillPrice = GetOrderFillPrice(oTPOrder, .oDP, oOption, nStartRec, nRec, oPosition.nLastOrderRec, fLastOrderPrice, oPosition.fClosableQuantity, .bLossStop, .bPositionStop, .bDirection, dCurrentDate)
            ' This must run before nLastOrderRec is overwritten after the stats, because it
            ' counts bars from the previous order to this one.
            Dim nBarsPos As Integer = .oOTDP.ArrTBO(nRec) - .oOTDP.ArrTBO(oPosition.nLastOrderRec)
            ' The order number joins symbol, record and fill price, so two fills of the same
            ' symbol on the same record at the same price get identical numbers.
            oTPOrder.OrderNumber = .oDP.Symbol & "-" & nRec & "-" & dFillPrice
            ' This reads nLastOrderRec and fLastOrderPrice before they are replaced by this fill
            ' below, so the stats start from the previous order.
            CalculateTradeStats(oPosition, oPosition.nLastOrderRec, nRec, oPosition.fLastOrderPrice, dFillPrice, _
                                 .oOTDP.ArrTBO, .oDP.ProfitData, .tCommissions, nBarsPos, .nNumBarsPerYear)
            oPosition.nLastOrderRec = nRec
            oPosition.fPrevOrderPrice = oPosition.fLastOrderPrice
            oPosition.fLastOrderPrice = dFillPrice
            ' On the first order there is no earlier price, so the previous price is set equal to
            ' this fill instead of staying at zero or below; for example a first fill at 50 leaves
            ' both prices at 50.
            If oPosition.fPrevOrderPrice <= 0 Then oPosition.fPrevOrderPrice = oPosition.fLastOrderPrice
            oPosition.fClosableQuantity += fShares
            ' The position counts as flat when the remaining quantity is within MIN_QUANTITY of
            ' zero, which absorbs Single rounding; the exit is only recorded on the strategy order
            ' when the current condition has no further step.
            If Math.Abs(oPosition.fClosableQuantity) <= MIN_QUANTITY And .oCurrentCondition.NextStep = 0 Then
                ' For calculated periods the exit record is looked up by the fill date rounded to
                ' the second, because the fill date can come from the base series whose indexes do
                ' not match oDP; the position's last order record moves to that record too.
                If .oDP.Period.Calculated Then
                    .oStrategyOrder.nExitRec = .oDP.FindRecordByDate(CUtility.RoundDateToSecond(dCurrentDate))
                    oPosition.nLastOrderRec = .oStrategyOrder.nExitRec
                Else
                    .oStrategyOrder.nExitRec = nRec
                End If
                .oStrategyOrder.fExitValue = dFillPrice
            End If
            ' The False argument marks this as a single-leg order; ProcessEntryMultileg passes
            ' True in the same position.
            AppendOrder(.oStrategyOrder, oPosition, .oCurrentCondition, fShares, .dStopPrice, .dLimitPrice, dFillPrice, nRec, dCurrentDate, .oOTDP.ArrTBO(nRec), .oTradePlan.CurrentStep, oTPOrder.LegID, .sCondition, .tCommissions, False, .oDP.Close(nRec), .nNumPlanOrders)
        End With
    End Sub

    ''' <summary>
    ''' Fills every order of the current condition as one multileg entry. One combined fill price
    ''' comes from GetMultilegOrderFillPrice and is returned to the caller, but each leg is booked
    ''' at its own last price, taken from the position list that call returns.
    ''' </summary>
    Private Sub ProcessEntryMultileg(ByVal oData As CTradePlanData, ByVal nStartRec As Integer, ByVal nRec As Integer, _
                                      ByVal fLastOrderPrice As Single, ByRef dFillPrice As Double, ByRef dCurrentDate As Date)

        Dim colPositions As List(Of CPositionInfo) = Nothing
        ' colPositions starts as Nothing and is filled by this call; the loop below reads it
        ' directly.
        dFillPrice = GetMultilegOrderFillPrice(oData, oData.oDP, nStartRec, nRec, fLastOrderPrice, colPositions, dCurrentDate)
        Dim fShares As Single, oOption As IOptionContract, fClose As Double

        For Each oOrder As ITradePlanOrder In oData.oCurrentCondition.Orders
            ' Every leg gets the same order number, built from the combined fill price rather than
            ' the leg's own price.
            oOrder.OrderNumber = oData.oDP.Symbol & "-" & nRec & "-" & dFillPrice
            If oOrder.OrderAction = IOrder.enuOrderAction.enuBuy Or oOrder.OrderAction = IOrder.enuOrderAction.enuCover Then
                fShares = oOrder.Quantity
            Else : fShares = -1 * oOrder.Quantity
            End If
            oOption = GetOptionData(oOrder, oData)

            Dim oPosition As CTradePlanPosition = GetPositionData(oOrder, oOption, oData)
            ' Matches the leg by LegID to take that leg's last price as its booking price.
            For Each oPosData As CPositionInfo In colPositions
                If oPosData.LegID = oPosition.nLegID Then
                    fClose = oPosData.Last
                    Exit For
                End If
            Next oPosData
            ' A leg with no open quantity opens the trade, so its order number becomes the
            ' strategy order's source and its record the entry record; with several opening legs
            ' the last one processed wins.
            If oPosition.fClosableQuantity = 0 Then
                oData.oStrategyOrder.sSource = oOrder.OrderNumber
                If oData.oDP.Period.Calculated Then
                    oData.oStrategyOrder.nEntryRec = oData.oDP.FindRecordByDate(CUtility.RoundDateToSecond(dCurrentDate))
                Else
                    oData.oStrategyOrder.nEntryRec = nRec
                End If
            End If
            ' Legs that already hold quantity get stats from their previous order to this bar,
            ' with the bar count taken from the ArrTBO difference; opening legs only set the entry
            ' value.
            If oPosition.fClosableQuantity <> 0 Then
                CalculateTradeStats(oPosition, oPosition.nLastOrderRec, nRec, oPosition.fLastOrderPrice, fClose, _
                                     oData.oOTDP.ArrTBO, oData.oDP.ProfitData, oData.tCommissions, oData.oOTDP.ArrTBO(nRec) - oData.oOTDP.ArrTBO(oPosition.nLastOrderRec), oData.nNumBarsPerYear)
            Else
                oData.oStrategyOrder.fEntryValue = fClose
            End If
            ' As in ProcessExit, the prices and record are replaced only after the stats above
            ' have read the old ones.
            oPosition.fPrevOrderPrice = oPosition.fLastOrderPrice
            oPosition.fLastOrderPrice = fClose
            If oPosition.fPrevOrderPrice <= 0 Then oPosition.fPrevOrderPrice = oPosition.fLastOrderPrice
            oPosition.nLastOrderRec = nRec
            oPosition.fClosableQuantity += fShares
            ' Unlike ProcessExit, a leg that goes flat records the exit without checking the
            ' condition's next step.
            If Math.Abs(oPosition.fClosableQuantity) <= MIN_QUANTITY Then
                If oData.oDP.Period.Calculated Then
                    oData.oStrategyOrder.nExitRec = oData.oDP.FindRecordByDate(CUtility.RoundDateToSecond(dCurrentDate))
                Else
                    oData.oStrategyOrder.nExitRec = nRec
                End If
                oData.oStrategyOrder.fExitValue = fClose
            End If
            AppendOrder(oData.oStrategyOrder, oPosition, oData.oCurrentCondition, fShares, oData.dStopPrice, oData.dLimitPrice, fClose, nRec, dCurrentDate, oData.oOTDP.ArrTBO(nRec), oData.oTradePlan.CurrentStep, oOrder.LegID, oData.sCondition, oData.tCommissions, True, oData.oDP.Close(nRec), oData.nNumPlanOrders)
        Next oOrder

    End Sub

    ''' <summary>
    ''' Decides whether the combined multileg order can fill on nCurrentRec. Only market-open and
    ''' limit types are handled; any other multileg order type falls through the Select and returns
    ''' False. When a limit is ready, its price is returned both as dLimitPrice and as dOrderLevel.
    ''' </summary>
    Private Function IsMultilegOrderReady(ByVal oCondition As ITradeCondition, ByVal oDP As CNSDPBase, ByVal nSigRec As Integer, ByVal nStartRec As Integer, ByVal nCurrentRec As Integer, ByVal bAnyOpenPosition As Boolean, ByVal dEntry As Double, _
                                          ByRef dLimitPrice As Double, ByRef dOrderLevel As Double) As Boolean
        Dim nUseableRec As Integer, nUseableSigRec As Integer, bReady As Boolean
        Dim dCurrDate As Date
        Dim nOrderType As IOrder.enuOrderType = oCondition.MultiLegOrderType
        Dim fTotalOpen As Single, fTotalHigh As Single, fTotalLow As Single, fTotalClose As Single, fTotalClosePrior As Single
        Dim colPositions As List(Of CPositionInfo) = Nothing

        ' bMultileg is True here, so GetUseableRecords leaves the order type unchanged.
        If Not GetUseableRecords(oDP, nStartRec, nCurrentRec, nSigRec, True, nUseableRec, nUseableSigRec, dCurrDate, nOrderType) Then Return False

        ' The totals start at zero as fresh locals, which matters because GetMultilegPrices adds
        ' to them instead of resetting them.
        If Not GetMultilegPrices(oCondition, oDP, nStartRec, nCurrentRec, fTotalClose, fTotalOpen, fTotalHigh, fTotalLow, fTotalClosePrior, colPositions) Then Return False

        Select Case nOrderType
            Case IOrder.enuOrderType.enuMarketOpen 'in theory should never get here - at market Multileg orders not supported
                ' Needs at least one bar after the usable record; for example with nUseableRec =
                ' 10 the order is ready from record 11.
                bReady = (nCurrentRec >= nUseableRec + 1)
            Case IOrder.enuOrderType.enuLimit
                ' An open position lets the limit be checked on the current bar without waiting
                ' for the next one.
                bReady = (nCurrentRec >= nUseableRec + 1) Or bAnyOpenPosition
                If bReady Then
                    ' The limit price is derived from the leg list and the net close, open and
                    ' prior close of the combination, using the condition's level, unit and offset
                    ' direction and the current ATR.
                    dLimitPrice = COrderUtils.GetPriceFromOffsetMultileg(colPositions, oDP, oDP.Close(nCurrentRec), oDP.Date(nCurrentRec), fTotalClose, fTotalOpen, fTotalClosePrior, oCondition.MultiLegOrderLevel, oDP.ATR(nCurrentRec), _
                                                                         oCondition.MultiLegOffsetDirection, oCondition.MultiLegOrderLevelUnit, dEntry, False)
                    ' The limit counts as reachable when it is at or above the net low of the
                    ' combined bar, compared through CompareDoubleToSingle with 0.00001 as the
                    ' third argument.
                    bReady = CompareDoubleToSingle(dLimitPrice, fTotalLow, 0.00001) >= 0
                    If bReady Then dOrderLevel = dLimitPrice
                End If
        End Select

        Return bReady
    End Function

    ''' <summary>
    ''' Builds one CPositionInfo per leg and nets the legs' bar prices into a combined bar: bought
    ''' legs (Buy, Cover) add their prices and sold legs subtract them. For example buying a call
    ''' closing at 2.50 and selling one closing at 1.00 gives fTotalClose = 1.50. Returns False part
    ''' way through, with the totals partly summed, when the base series, a record or an option
    ''' contract cannot be found.
    ''' </summary>
    Private Function GetMultilegPrices(ByVal oCondition As ITradeCondition, ByVal oDP As CNSDPBase, ByVal nStartRec As Integer, ByVal nCurrentRec As Integer, ByRef fTotalClose As Single, ByRef fTotalOpen As Single, ByRef fTotalHigh As Single, ByRef fTotalLow As Single, _
                                       ByRef fTotalClosePrior As Single, ByRef colPositions As List(Of CPositionInfo)) As Boolean
        Dim oOption As IOptionContract, fOpen As Single, fHigh As Single, fLow As Single, fClose As Single, dDate As Date, fClosePrior As Single
        Dim oDP_sym As CNSDPBase

        ' The list is always replaced, so any list the caller passed in is discarded.
        colPositions = New List(Of CPositionInfo)

        For Each oOrder As ITradePlanOrder In oCondition.Orders
            If oOrder.OrderClass = IOrder.enuOrderClass.enuStockFuture OrElse _
            oOrder.OrderClass = IOrder.enuOrderClass.enuCall OrElse oOrder.OrderClass = IOrder.enuOrderClass.enuPut Then
                'set current rec to calc period
                If oDP.Period.Calculated Then
                    ' For calculated periods leg prices come from the base-periodicity series, and
                    ' nCurrentRec is remapped onto that series by date.
                    oDP_sym = oDP.GetDP(enuDPConfirmation.enuDPConfirmationTimeFrame, oDP.Period.BasePeriodicity, oDP.Period.BaseCompression)
                    If oDP_sym Is Nothing Then Return False
                    Dim nRec As Integer = oDP_sym.FindRecordByDate(dDate)
                    If nRec < 0 Then Return False 'this should not happen
                    nCurrentRec = nRec
                Else
                    oDP_sym = oDP
                End If
            End If

            Dim oPosData = New CPositionInfo(oDP_sym, True)
            Dim bBuy As Boolean

            If oOrder.OrderClass = IOrder.enuOrderClass.enuPut OrElse oOrder.OrderClass = IOrder.enuOrderClass.enuCall Then
                ' The contract is built from the order at nStartRec; if it cannot be built, the
                ' whole multileg price set fails.
                oOption = CreateOptionContractInOrder(oOrder, oDP, nStartRec, False)
                If oOption Is Nothing Then Return False

                oPosData.Contract = oOption.Contract
                oPosData.Symbol = oOption.Contract.Symbol
                oPosData.SymbolType = enuSymbolType.enuSymbolTypeOption
                ' Option legs count 100 per contract and other legs 1; sold legs are negated
                ' below, so a sold option leg carries -100.
                oPosData.Quantity = 100
            Else
                oPosData.Symbol = oDP.Symbol
                oPosData.SymbolType = oDP.SymbolType
                oPosData.Quantity = 1
            End If

            oPosData.OrderClass = oOrder.OrderClass

            bBuy = oOrder.OrderAction = IOrder.enuOrderAction.enuBuy Or oOrder.OrderAction = IOrder.enuOrderAction.enuCover

            If Not bBuy Then
                oPosData.Quantity *= -1
            End If

            Select Case oOrder.OrderClass
                Case IOrder.enuOrderClass.enuStockFuture
                    fHigh = oDP_sym.High(nCurrentRec)
                    fLow = oDP_sym.Low(nCurrentRec)
                    fClose = oDP_sym.Close(nCurrentRec)
                Case IOrder.enuOrderClass.enuCall, IOrder.enuOrderClass.enuPut
                    ' Option prices are read through the contract's history against the selected
                    ' series, and only option legs read a prior close from the bar before.
                    fHigh = oOption.HistHigh(oDP_sym, nCurrentRec)
                    fLow = oOption.HistLow(oDP_sym, nCurrentRec)
                    fClose = oOption.HistClose(oDP_sym, nCurrentRec)
                    fClosePrior = oOption.HistClose(oDP_sym, nCurrentRec - 1)
            End Select
            oPosData.Last = fClose
            oPosData.LegID = oOrder.LegID
            colPositions.Add(oPosData)

            If bBuy Then
                fTotalClose += fClose
                fTotalOpen += fOpen
                fTotalHigh += fHigh
                fTotalLow += fLow
                fTotalClosePrior += fClosePrior
            Else
                fTotalClose -= fClose
                fTotalOpen -= fOpen
                fTotalHigh -= fHigh
                fTotalLow -= fLow
                fTotalClosePrior -= fClosePrior
            End If
        Next oOrder
        Return True

    End Function

    ''' <summary>
    ''' Decides whether one order can fill on nCurrentRec and, when it can, returns the triggering
    ''' price in dOrderLevel along with the stop or limit price. Readiness first needs enough bars
    ''' after the start or signal record, then the computed level must lie within the bar's range
    ''' for the order's side. Stop-limit orders take two passes: the stop check, then a recursive
    ''' call for the limit check.
    ''' </summary>
    Private Function IsOrderReady(ByVal oOrder As ITradePlanOrder, ByVal oDP As CNSDPBase, ByVal oOption As IOptionContract, ByVal nSigRec As Integer, ByVal nStartRec As Integer, ByVal nCurrentRec As Integer, ByVal bAnyOpenPosition As Boolean, ByVal dEntry As Double, _
                                  ByRef dStopPrice As Double, ByRef dLimitPrice As Double, ByRef dOrderLevel As Double) As Boolean
        Dim nUseableRec As Integer, nUseableSigRec As Integer
        Dim nOrderType As IOrder.enuOrderType = oOrder.OrderType
        Dim bLong As Boolean = (oOrder.OrderAction = IOrder.enuOrderAction.enuBuy Or oOrder.OrderAction = IOrder.enuOrderAction.enuCover)
        Dim dCurrDate As Date
        Dim fHighUnderlying As Single, fLowUnderlying As Single, fCloseUnderlying As Single
        Dim oDP_sym As CNSDPBase
        Dim nRec As Integer
        Dim bTradePlan As Boolean
        Dim bReady As Boolean

        ' nOrderType is passed ByRef, so outside trade and simulation modes a calculated-period
        ' stop order comes back as market-open and is judged as one below.
        If Not GetUseableRecords(oDP, nStartRec, nCurrentRec, nSigRec, False, nUseableRec, nUseableSigRec, dCurrDate, nOrderType) Then Return False

        If oOrder.OrderClass = IOrder.enuOrderClass.enuStockFuture OrElse oOrder.OrderClass = IOrder.enuOrderClass.enuCall OrElse _
            oOrder.OrderClass = IOrder.enuOrderClass.enuPut Then

            'set current rec to calc period
            If oDP.Period.Calculated Then bTradePlan = True Else bTradePlan = False
            ' For calculated periods bar prices come from the base-periodicity series at the
            ' current date, and nCurrentRec is swapped for that series' record.
            If bTradePlan Then
                oDP_sym = oDP.GetDP(enuDPConfirmation.enuDPConfirmationTimeFrame, oDP.Period.BasePeriodicity, oDP.Period.BaseCompression)
                If oDP_sym Is Nothing Then Return False
                nRec = oDP_sym.FindRecordByDate(dCurrDate)
                If nRec < 0 Then Return False 'this should not happen
                ' Limit-open and limit-close orders look at the following base bar; if none exists
                ' yet the order cannot be ready.
                If nOrderType = IOrder.enuOrderType.enuLimitOpen OrElse nOrderType = IOrder.enuOrderType.enuLimitClose Then
                    nRec += 1
                    If nRec >= oDP_sym.NumRec Then Return False
                End If
                nCurrentRec = nRec
            Else : oDP_sym = oDP
            End If
        End If

        'Futures are stored as option contracts but combired into one underlying bar
        Select Case oOrder.OrderClass
            ' Option prices come from the contract's history, while the two spread classes read
            ' pair prices by date from oDP itself and so need no remapped record.
            Case IOrder.enuOrderClass.enuCall, IOrder.enuOrderClass.enuPut
                fHighUnderlying = oOption.HistHigh(oDP_sym, nCurrentRec)
                fLowUnderlying = oOption.HistLow(oDP_sym, nCurrentRec)
                fCloseUnderlying = oOption.HistClose(oDP_sym, nCurrentRec)
            Case IOrder.enuOrderClass.enuSpreadA
                fHighUnderlying = oDP.PairPrice1(enuPrice.enuHigh, dCurrDate)
                fLowUnderlying = oDP.PairPrice1(enuPrice.enuLow, dCurrDate)
                fCloseUnderlying = oDP.PairPrice1(enuPrice.enuClose, dCurrDate)
            Case IOrder.enuOrderClass.enuSpreadB
                fHighUnderlying = oDP.PairPrice2(enuPrice.enuHigh, dCurrDate)
                fLowUnderlying = oDP.PairPrice2(enuPrice.enuLow, dCurrDate)
                fCloseUnderlying = oDP.PairPrice2(enuPrice.enuClose, dCurrDate)
            Case IOrder.enuOrderClass.enuStockFuture
                fHighUnderlying = oDP_sym.High(nCurrentRec)
                fLowUnderlying = oDP_sym.Low(nCurrentRec)
                fCloseUnderlying = oDP_sym.Close(nCurrentRec)
        End Select

        Select Case True
            Case nOrderType = IOrder.enuOrderType.enuMarketOpen
                ' A market-open order with a positive StopOffset is ready at once; otherwise it
                ' waits for a bar after the usable record.
                If oOrder.StopOffset > 0 Then
                    bReady = True
                ElseIf nCurrentRec >= nUseableRec + 1 Then
                    bReady = True
                End If

            Case nOrderType = IOrder.enuOrderType.enuLimitStop
                ' Limit-stop orders are ready straight away while any position is open.
                If bAnyOpenPosition Then
                    bReady = True
                ElseIf nCurrentRec >= nUseableRec + 1 Then
                    bReady = True
                End If

            Case nOrderType = IOrder.enuOrderType.enuLimitOpen, nOrderType = IOrder.enuOrderType.enuLimitClose
                bReady = nCurrentRec >= nUseableRec + 1

            ' AndAlso binds tighter than OrElse, so this case is a plain limit order or a
            ' stop-limit whose stop has already triggered.
            Case nOrderType = IOrder.enuOrderType.enuLimit OrElse nOrderType = IOrder.enuOrderType.enuStopLimit AndAlso oOrder.StopTriggered
                'if there is an open position OR the current date is after the current bar, BP can be limited to the previous close
                If oOrder.LimitOffsetUnit = IOrder.enuOffsetUnit.enuOffsetUnitPercent Then
                    ' Percent offsets count from the signal record and other units from the start
                    ' record; for example with nUseableSigRec = 12 a percent-offset limit can be
                    ' ready from record 13.
                    bReady = nCurrentRec >= nUseableSigRec + 1 Or bAnyOpenPosition
                Else
                    bReady = nCurrentRec >= nUseableRec + 1 Or bAnyOpenPosition
                End If
                If bReady Then
                    ' Stock and future orders price the offset from oDP alone; option orders also
                    ' pass the contract and the side.
                    If oOrder.OrderClass = IOrder.enuOrderClass.enuStockFuture Then
                        dLimitPrice = COrderUtils.GetPriceFromOffset(oDP, nStartRec, oOrder.ATRPeriods, oOrder.LimitOffset, oOrder.LimitOffsetDirection, oOrder.LimitOffsetUnit, dEntry, False)
                    Else
                        dLimitPrice = COrderUtils.GetPriceFromOffset(oDP, oOption.Contract, nStartRec, oOrder.ATRPeriods, oOrder.LimitOffset, oOrder.LimitOffsetDirection, oOrder.LimitOffsetUnit, dEntry, bLong, False)
                    End If
                    ' A zero limit price means no level was worked out, so the order is not ready.
                    If dLimitPrice <> 0 Then
                        If oOrder.OrderAction = IOrder.enuOrderAction.enuBuy Or oOrder.OrderAction = IOrder.enuOrderAction.enuCover Then
                            ' A buy limit fills when the bar trades down to it, so the limit must
                            ' be at or above the bar low, and a sell limit must be at or below the
                            ' bar high; for example a buy limit of 50 on a bar with low 49.80 is
                            ' ready.
                            bReady = CompareDoubleToSingle(dLimitPrice, fLowUnderlying, 0.00001) >= 0
                        Else : bReady = CompareDoubleToSingle(dLimitPrice, fHighUnderlying, 0.00001) <= 0
                        End If
                    Else : bReady = False
                    End If
                    If bReady Then
                        dOrderLevel = dLimitPrice
                    End If
                End If

            ' Same precedence as the limit case: a stop-market order, or a stop-limit whose stop
            ' has not triggered yet.
            Case nOrderType = IOrder.enuOrderType.enuStopMarket OrElse nOrderType = IOrder.enuOrderType.enuStopLimit AndAlso Not oOrder.StopTriggered
                'if there is an open position OR the current date is after the current bar, BP can be stoped to the previous close
                If oOrder.StopOffsetUnit = IOrder.enuOffsetUnit.enuOffsetUnitPercent Then
                    bReady = nCurrentRec >= nUseableSigRec + 1 Or bAnyOpenPosition
                Else
                    bReady = nCurrentRec >= nUseableRec + 1 Or bAnyOpenPosition
                End If
                If bReady Then
                    If oOrder.OrderClass = IOrder.enuOrderClass.enuStockFuture Then
                        dStopPrice = COrderUtils.GetPriceFromOffset(oDP, nStartRec, oOrder.ATRPeriods, oOrder.StopOffset, oOrder.StopOffsetDirection, oOrder.StopOffsetUnit, dEntry, False)
                    Else
                        dStopPrice = COrderUtils.GetPriceFromOffset(oDP, oOption.Contract, nStartRec, oOrder.ATRPeriods, oOrder.StopOffset, oOrder.StopOffsetDirection, oOrder.StopOffsetUnit, dEntry, bLong, False)
                    End If
                    If dStopPrice <> 0 Then
                        ' Stops work the other way from limits: a sell stop needs the bar low at
                        ' or below the stop, and a buy stop needs the bar high at or above it; for
                        ' example a sell stop at 48 is ready on a bar whose low is 47.50.
                        If oOrder.OrderAction = IOrder.enuOrderAction.enuSell Or oOrder.OrderAction = IOrder.enuOrderAction.enuSellShort Then
                            bReady = CompareDoubleToSingle(dStopPrice, fLowUnderlying, 0.00001) >= 0
                        Else : bReady = CompareDoubleToSingle(dStopPrice, fHighUnderlying, 0.00001) <= 0
                        End If
                    Else : bReady = False
                    End If
                    If bReady Then
                        dOrderLevel = dStopPrice
                    End If
                End If

        End Select

        'if it is a stop limit order and it is turned on - call it again to see if the order should actually go
        If nOrderType = IOrder.enuOrderType.enuStopLimit And bReady AndAlso Not oOrder.StopTriggered Then
            ' StopTriggered is stored on the order itself, so it stays set for later bars, and the
            ' recursive call takes the limit case; that second pass cannot recurse again because
            ' StopTriggered is now True.
            oOrder.StopTriggered = bReady
            Return IsOrderReady(oOrder, oDP, oOption, nSigRec, nStartRec, nCurrentRec, bAnyOpenPosition, dEntry, dStopPrice, dLimitPrice, dOrderLevel)
        End If

        Return bReady

    End Function

    ''' <summary>
    ''' Maps the start, signal and current records to the records and date the readiness checks use,
    ''' and may change the order type. For non-calculated periods the inputs pass through and the
    ''' date is that of nCurrentRec. For calculated periods the start record moves to the last
    ''' record of its date, and the call fails before that record or when it is the final record,
    ''' since no later bar exists to fill on.
    ''' </summary>
    Private Function GetUseableRecords(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer, ByVal nCurrentRec As Integer, ByVal nSigRec As Integer, ByVal bMultileg As Boolean, _
                                               ByRef nUseableRec As Integer, ByRef nUseableSigRec As Integer, ByRef dCurrDate As Date, _
                                               ByRef nUseableOrderType As IOrder.enuOrderType) As Boolean
        Dim oOptDP As COTDPBase
        Dim nRec As Integer

        If oDP.Period.Calculated Then
            oOptDP = oDP
            nUseableRec = CStrategyBlockUtils.MoveRecordToLastOfSameDate(oOptDP, nStartRec)
            If nCurrentRec < nUseableRec Then Return False 'return false if any day prior to the last historical date
            If nUseableRec = oDP.NumRec - 1 Then Return False ' return false if this is the last historical date

            ' In calculated periods the signal record is not tracked separately; both point at the
            ' same record.
            nUseableSigRec = nUseableRec

            nRec = CStrategyBlockUtils.MoveRecordToLastOfSameDate(oOptDP, nCurrentRec)
            If nRec < 0 Then Return False 'date must be found in option series
            ' The date used is the close date of the last record sharing the current record's
            ' date.
            dCurrDate = oDP.CloseDate(nRec)
            If Not bMultileg Then
                ' The replacement order type reaches the caller through the ByRef parameter.
                If goGlobals.Mode <> enuMode.TRADES_MODE AndAlso goGlobals.Mode <> enuMode.SIMULATION_MODE Then 'not allowed in ledger time or loss optimization
                    If nUseableOrderType = IOrder.enuOrderType.enuStopMarket OrElse nUseableOrderType = IOrder.enuOrderType.enuStopLimit Then
                        nUseableOrderType = IOrder.enuOrderType.enuMarketOpen
                    End If
                End If
            End If
        Else
            nUseableRec = nStartRec
            nUseableSigRec = nSigRec
            dCurrDate = oDP.Date(nCurrentRec)
        End If

        Return True
    End Function
    ''' <summary>
    ''' Rejects an order whose quantity is zero or negative, or whose limit or stop price, worked
    ''' out at nStartRec with the stock form of GetPriceFromOffset, is zero or negative. Orders that
    ''' are neither limit nor stop types are checked for quantity only.
    ''' </summary>
    Private Function IsOrderValid(ByVal oOrder As ITradePlanOrder, ByVal oDP As CNSDPBase, ByVal nStartRec As Integer, ByVal dEntry As Double) As Boolean
        If oOrder.Quantity <= 0 Then Return False
        If COrderUtils.IsLimitOrder(oOrder.OrderType) AndAlso _
                    COrderUtils.GetPriceFromOffset(oDP, nStartRec, oOrder.ATRPeriods, oOrder.LimitOffset, _
                                         oOrder.LimitOffsetDirection, oOrder.LimitOffsetUnit, dEntry, False) <= 0 Then Return False
        If COrderUtils.IsStopOrder(oOrder.OrderType) AndAlso COrderUtils.GetPriceFromOffset(oDP, nStartRec, oOrder.ATRPeriods, oOrder.StopOffset, _
                                                                    oOrder.StopOffsetDirection, oOrder.StopOffsetUnit, dEntry, False) <= 0 Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Works out the fill price of a single-leg order and returns the fill bar's date in
    ''' dCurrentDate. It chooses the series and record to fill on, reads the start bar's close and
    ''' the fill bar's open, high and low, computes stop and limit prices for the order type, and
    ''' lets COrderUtils.GetFillPrice pick the price. Early exits return Nothing, which is 0 for a
    ''' Double.
    ''' </summary>
    Private Function GetOrderFillPrice(ByVal oOrder As ITradePlanOrder, ByVal oDP As CNSDPBase, ByVal oOption As IOptionContract, ByVal nStartRec As Integer, ByVal nCurrentRec As Integer, _
                                        ByVal nLastOrderRec As Integer, ByVal dEntry As Double, ByVal fCloseableQuantity As Single, ByVal bLossStop As Boolean, _
                                         ByVal bPositionStop As Boolean, ByVal bDirection As Boolean, ByRef dCurrentDate As Date) As Double
        Dim fOpen As Single, fClose As Single, fHigh As Single, fLow As Single, fCloseCurrent As Single
        Dim oFillDP As CNSDPBase
        Dim nFillStartRec As Integer, nFillRec As Integer
        Dim bTradePlan As Boolean
        Dim fStopPrice As Double, fLimitPrice As Double
        Dim dFillPrice As Double
        Dim bBuy As Boolean = (oOrder.OrderAction = IOrder.enuOrderAction.enuBuy Or oOrder.OrderAction = IOrder.enuOrderAction.enuCover)
        Dim dEntryDate As Date, dFill As Date, nRec As Integer

        dEntryDate = oDP.Date(nStartRec)
        If oDP.Period.Calculated Then
            ' In calculated periods the fill date is the close date of the last record sharing the
            ' start record's date, not the current record's date.
            nRec = CStrategyBlockUtils.MoveRecordToLastOfSameDate(oDP, nStartRec)
            If nRec < 0 Then Return Nothing
            dFill = oDP.CloseDate(nRec)
        Else : dFill = oDP.Date(nCurrentRec)
        End If
        ' Set before the class-specific branch so spread orders and uncalculated periods keep this
        ' date.
        dCurrentDate = dFill

        If oOrder.OrderClass = IOrder.enuOrderClass.enuStockFuture OrElse oOrder.OrderClass = IOrder.enuOrderClass.enuCall OrElse _
            oOrder.OrderClass = IOrder.enuOrderClass.enuPut Then
            'set current rec to calc period
            If oDP.Period.Calculated Then bTradePlan = True Else bTradePlan = False
            If bTradePlan Then
                oFillDP = oDP.GetDP(enuDPConfirmation.enuDPConfirmationTimeFrame, oDP.Period.BasePeriodicity, oDP.Period.BaseCompression)
                If oFillDP Is Nothing Then Return Nothing
                nFillStartRec = oFillDP.FindRecordByDate(dEntryDate)
                nFillRec = oFillDP.FindRecordByDate(dFill)
                If nFillStartRec < 0 OrElse nFillRec < 0 Then Return Nothing
                ' Except for limit-stop orders, the fill happens on the base bar after the found
                ' one and fails when no such bar exists; dCurrentDate then moves to that bar's
                ' date.
                If oOrder.OrderType <> IOrder.enuOrderType.enuLimitStop Then
                    nFillRec += 1
                    If nFillRec >= oFillDP.NumRec Then Return Nothing
                End If
                dCurrentDate = oFillDP.Date(nFillRec)
            Else : oFillDP = oDP
                nFillStartRec = nStartRec
                nFillRec = nCurrentRec
            End If
        End If

        'Futures are stored as option contracts but combired into one underlying bar
        Select Case oOrder.OrderClass
            Case IOrder.enuOrderClass.enuCall, IOrder.enuOrderClass.enuPut
                ' fClose is taken at the start record as the reference close, while open, high and
                ' low come from the fill bar.
                fClose = oOption.HistClose(oFillDP, nFillStartRec)
                fOpen = oOption.HistOpen(oFillDP, nFillRec)
                fCloseCurrent = oOption.HistClose(oFillDP, nFillRec)
                fLow = oOption.HistLow(oFillDP, nFillRec)
                fHigh = oOption.HistHigh(oFillDP, nFillRec)
            Case IOrder.enuOrderClass.enuSpreadA
                fClose = oDP.PairPrice1(enuPrice.enuClose, dEntryDate)
                fOpen = oDP.PairPrice1(enuPrice.enuOpen, dCurrentDate)
                fCloseCurrent = oDP.PairPrice1(enuPrice.enuClose, dCurrentDate)
                fLow = oDP.PairPrice1(enuPrice.enuLow, dCurrentDate)
                fHigh = oDP.PairPrice1(enuPrice.enuHigh, dCurrentDate)
            Case IOrder.enuOrderClass.enuSpreadB
                fClose = oDP.PairPrice2(enuPrice.enuClose, dEntryDate)
                fOpen = oDP.PairPrice2(enuPrice.enuOpen, dCurrentDate)
                fCloseCurrent = oDP.PairPrice2(enuPrice.enuClose, dCurrentDate)
                fLow = oDP.PairPrice2(enuPrice.enuLow, dCurrentDate)
                fHigh = oDP.PairPrice2(enuPrice.enuHigh, dCurrentDate)
            Case IOrder.enuOrderClass.enuStockFuture
                fClose = oFillDP.Close(nFillStartRec)
                fOpen = oFillDP.Open(nFillRec)
                fCloseCurrent = oFillDP.Close(nFillRec)
                fLow = oFillDP.Low(nFillRec)
                fHigh = oFillDP.High(nFillRec)
        End Select

        Select Case oOrder.OrderType
            Case IOrder.enuOrderType.enuMarketOpen
                ' For a market-open order with a positive StopOffset the offset value itself is
                ' the stop price; when filling on the same record as the last order with a known
                ' entry price, that entry price replaces the bar open.
                If oOrder.StopOffset > 0 Then
                    fStopPrice = CSng(oOrder.StopOffset)
                    If nCurrentRec = nLastOrderRec AndAlso dEntry <> 0 Then 'set open to price entered
                        fOpen = dEntry
                    End If
                End If
            Case IOrder.enuOrderType.enuStopMarket
                If oOrder.OrderClass = IOrder.enuOrderClass.enuStockFuture Then
                    fStopPrice = COrderUtils.GetPriceFromOffset(oDP, nStartRec, oOrder.ATRPeriods, oOrder.StopOffset, oOrder.StopOffsetDirection, oOrder.StopOffsetUnit, dEntry, False)
                Else
                    fStopPrice = COrderUtils.GetPriceFromOffset(oDP, oOption.Contract, nStartRec, oOrder.ATRPeriods, oOrder.StopOffset, oOrder.StopOffsetDirection, oOrder.StopOffsetUnit, dEntry, bBuy, False)
                End If
            Case IOrder.enuOrderType.enuLimit
                If oOrder.OrderClass = IOrder.enuOrderClass.enuStockFuture Then
                    fLimitPrice = COrderUtils.GetPriceFromOffset(oDP, nStartRec, oOrder.ATRPeriods, oOrder.LimitOffset, oOrder.LimitOffsetDirection, oOrder.LimitOffsetUnit, dEntry, False)
                Else
                    fLimitPrice = COrderUtils.GetPriceFromOffset(oDP, oOption.Contract, nStartRec, oOrder.ATRPeriods, oOrder.LimitOffset, oOrder.LimitOffsetDirection, oOrder.LimitOffsetUnit, dEntry, bBuy, False)
                End If
            Case IOrder.enuOrderType.enuStopLimit
                If oOrder.OrderClass = IOrder.enuOrderClass.enuStockFuture Then
                    fLimitPrice = COrderUtils.GetPriceFromOffset(oDP, nStartRec, oOrder.ATRPeriods, oOrder.LimitOffset, oOrder.LimitOffsetDirection, oOrder.LimitOffsetUnit, dEntry, False)
                    fStopPrice = COrderUtils.GetPriceFromOffset(oDP, nStartRec, oOrder.ATRPeriods, oOrder.StopOffset, oOrder.StopOffsetDirection, oOrder.StopOffsetUnit, dEntry, False)
                Else
                    fLimitPrice = COrderUtils.GetPriceFromOffset(oDP, oOption.Contract, nStartRec, oOrder.ATRPeriods, oOrder.LimitOffset, oOrder.LimitOffsetDirection, oOrder.LimitOffsetUnit, dEntry, bBuy, False)
                    fStopPrice = COrderUtils.GetPriceFromOffset(oDP, oOption.Contract, nStartRec, oOrder.ATRPeriods, oOrder.StopOffset, oOrder.StopOffsetDirection, oOrder.StopOffsetUnit, dEntry, bBuy, False)
                End If
            ' Other order types pass no stop or limit price.
            Case Else
                fStopPrice = 0
                fLimitPrice = 0
        End Select

        ' The loss-stop, position-stop and direction flags and the closable quantity from the
        ' caller go straight to GetFillPrice.
        dFillPrice = COrderUtils.GetFillPrice(oOrder.OrderClass, oOrder.OrderType, oOrder.OrderAction, bLossStop, bPositionStop, bDirection, fStopPrice, fLimitPrice, fCloseableQuantity, fOpen, fHigh, fLow, fClose, True)
        'if high/low moved to its max/min, check if high/low equals open or is between high and low figure it is gap through and set the fill price to open, which is then adjusted for slippage
        If oOrder.OrderType <> IOrder.enuOrderType.enuLimitStop AndAlso Not (CompareDoubleToSingle(dFillPrice, fLow, 0.00001) >= 0 And CompareDoubleToSingle(dFillPrice, fHigh, 0.00001) <= 0) Then
            dFillPrice = fOpen
        End If

        Return dFillPrice

    End Function

#End Region


#End Region

End Class
