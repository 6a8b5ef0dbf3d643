Option Strict Off
Option Explicit On

Imports System
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.IO
Imports System.Xml.Serialization
Imports System.Runtime.InteropServices

Imports OSLanguage.CProfile

Imports EldeLin

Imports OSDataStoreAPI

Imports OSConsensusMatrix

Imports OSIndicators

Imports OSConsensusMatrixSolver

Imports C1.C1Excel
Imports System.Windows.Forms

Imports OSCommissions
Imports System.Collections.Generic


Partial Public Class CBlockTradePlans
    Inherits CStrategyBlockBase
    Implements ISerializable

#Region "Process Trade Plan"

    Private Function TestVirtualConditions(ByVal oData As CTradePlanData) As ITradeCondition
        Dim oTPCondition As ITradeCondition, oVirtualCondition As ITradeCondition = Nothing
        Dim bVConditionsSatisfied As Boolean, bNewVExit As Boolean
        Dim nVExecutedRec As Integer, nVExitCode As Integer, nTestExecutedRec As Integer, nNewVExitCode As Integer
        Dim nNewVExecutedRec As Integer, nVStopCount As Integer, s As Integer, k As Integer
        Dim dCurrentVLevel As Double, dNewVLevel As Double, dCurrentPrice As Double

        Dim fStopPrice As Single, fNewStopPrice As Single
        Dim bStopActive As Boolean, bNewStopActive As Boolean
        Dim nStartVRec As Integer
        Dim bVLossStop As Boolean
        Dim bVDirection As Boolean ' 1 for long
        Dim abPositiveStopArray() As Boolean

        ' Virtual stops are never tested on the signal bar itself; testing starts one bar later.
        nStartVRec = oData.nRec
        If nStartVRec = oData.nSigRec Then
            nStartVRec += 1
        End If

        ' These arrays have Count+1 slots, because VB bounds are inclusive. Only trigger
        ' conditions fill them, and they are trimmed to the used size after the loop.
        oData.oStrategyOrder.asStops = _
          New String(oData.oCurrentStep.Conditions.Count) {}
        oData.oStrategyOrder.afStopLevels = _
          New Single(oData.oCurrentStep.Conditions.Count) {}
        oData.oStrategyOrder.abStopActive = _
            New Boolean(oData.oCurrentStep.Conditions.Count) {}

        ' Starting at the end bar lets any exit inside the window qualify, and each accepted exit
        ' narrows the bar to beat.
        nVExecutedRec = oData.nEndRec
        ' Loop through all conditions to see if any virtual one is satisfied
        For s = 0 To oData.oCurrentStep.Conditions.Count - 1
            oTPCondition = oData.oCurrentStep.Conditions.Item(s)

            nNewVExecutedRec = nVExecutedRec
            bNewVExit = False
            bStopActive = False
            bNewStopActive = False
            dNewVLevel = 0.0
            dCurrentVLevel = 0.0
            If oTPCondition.ConditionType = ITradeCondition.enuConditionType.enuVirtual Or _
                oTPCondition.ConditionType = ITradeCondition.enuConditionType.enuVirtual Then

                ' Only check if stops were virtual
                If oTPCondition.VirtualType = EldeLin.ITradeCondition.enuVirtualType.enuStop Then
                    'Get stop's last order price for pricing the stop
                    If oTPCondition.Stop.PositionBased Then
                        fStopPrice = oData.fUnderlyerAtEntry
                    Else
                        If oData.colPositions.ContainsKey(oData.nUnderlyerLegID) Then
                            fStopPrice = oData.colPositions.Item(oData.nUnderlyerLegID).fLastOrderPrice
                        End If
                    End If

                    ' Virtual conditions can be either trigger conditions (ie. price)
                    bNewVExit = oTPCondition.TestStop(oData.oDP, OSVotingEngine.modMain.goIndiLib, oData.oTradePlan.LongSide, _
                                        nStartVRec, fStopPrice, oData.anLongScore, oData.anShortScore, _
                                        oData.aoPositions, nNewVExecutedRec, dNewVLevel, dCurrentVLevel, _
                                        bStopActive, fNewStopPrice, nNewVExitCode, bVDirection)

                    ' Or technical conditions (ie. MA Cross) so test their conditions for the whole bar
                    ' Should look for leftmost condition that satisfies oppeated with technical condition 
                    ' that triggers there.
                    ' Create strategy name by, for now, concatenating step number and whether long or short 
                    ' plan
                ElseIf oTPCondition.VirtualType = EldeLin.ITradeCondition.enuVirtualType.enuVBA Then
                    abPositiveStopArray = _
                        oTPCondition.TestVBA_Strategy(oData.sStrategyName, oData.sUniqueID & _
                        CStr(IIf(oData.oTradePlan.LongSide, "_LongPlan", "_ShortPlan")), _
                        oData.oDP, OSVotingEngine.modMain.goIndiLib, oData.oTradePlan.CurrentStep, s, _
                        oData.anLongScore, oData.anShortScore)
                    ' The VBA result array is indexed by record and must reach nEndRec. The first
                    ' true entry from the start bar onward is taken.
                    For nTestExecutedRec = nStartVRec To oData.nEndRec
                        bNewVExit = abPositiveStopArray(nTestExecutedRec)
                        If bNewVExit Then
                            nNewVExecutedRec = nTestExecutedRec
                            nNewVExitCode = 320
                            Exit For
                        End If
                    Next
                End If

                If bNewVExit Then
                    ' If there is already another virtual trade level executed on 
                    ' this bar, the closer one to the entry determines which comes
                    ' first.
                    ' For corridor type conditions assume that the upper corridor line
                    ' is closer to the entry than the lower line in the case of long plans
                    ' and for short plans the lower value is closer to entry
                    If nNewVExecutedRec <= nVExecutedRec Then
                        If dNewVLevel > 0 Then
                            If nNewVExecutedRec = nVExecutedRec And oData.dCurrentVirtualLevel > 0 Then
                                dCurrentPrice = oData.oDP.Open(nNewVExecutedRec)
                                bNewStopActive = Math.Abs(dNewVLevel - dCurrentPrice) _
                                    < Math.Abs(oData.dCurrentVirtualLevel - dCurrentPrice)
                            Else
                                bNewStopActive = True
                            End If
                        Else
                            bNewStopActive = oData.dCurrentVirtualLevel = 0 Or nNewVExecutedRec < nVExecutedRec
                        End If
                    End If
                    If bNewStopActive Then
                        oVirtualCondition = oTPCondition
                        nVExecutedRec = nNewVExecutedRec
                        nVExitCode = nNewVExitCode
                        oData.nVirtualExecutedRec = nVExecutedRec
                        oData.nVirtualExitCode = nVExitCode
                        If oTPCondition.VirtualType = EldeLin.ITradeCondition.enuVirtualType.enuVBA Then
                            ' A VBA exit stores no level. A priced stop found on the same bar by a
                            ' later condition therefore takes over, because the level comparison
                            ' at the same-bar test is skipped when the held level is zero.
                            oData.dCurrentVirtualLevel = 0
                        Else
                            oData.dCurrentVirtualLevel = dNewVLevel
                            oData.bLossStop = oTPCondition.Stop.StopLossType
                            oData.bPositionStop = oTPCondition.Stop.PositionBased
                            oData.bDirection = bVDirection
                        End If
                    End If
                End If

                ' Every trigger condition is recorded here, satisfied or not, so these arrays
                ' describe all stops of the step and not only the firing one.
                oData.oStrategyOrder.asStops(nVStopCount) = oTPCondition.StopInfo.sName
                oData.oStrategyOrder.afStopLevels(nVStopCount) = CSng(dCurrentVLevel)
                oData.oStrategyOrder.abStopActive(nVStopCount) = bStopActive
                nVStopCount += 1
            End If
        Next s
        If nVStopCount > 0 Then
            ReDim Preserve oData.oStrategyOrder.asStops(nVStopCount - 1)
            ReDim Preserve oData.oStrategyOrder.abStopActive(nVStopCount - 1)
            ReDim Preserve oData.oStrategyOrder.afStopLevels(nVStopCount - 1)
        Else
            ' An empty condition list leaves zero-length arrays rather than Nothing, so readers
            ' can rely on Length.
            ReDim oData.oStrategyOrder.asStops(-1)
            ReDim oData.oStrategyOrder.abStopActive(-1)
            ReDim oData.oStrategyOrder.afStopLevels(-1)
        End If
        ' Nothing means no virtual stop fired between the start bar and nEndRec.
        Return oVirtualCondition
    End Function

    Private Function TestOrderConditions(ByVal oData As OSVotingEngine.CTradePlanData) As ITradeCondition
        Dim oOption As IOptionContract = Nothing, oRetCondition As ITradeCondition = Nothing
        Dim nStartRec As Integer, nCurrRec As Integer, nTestOrderRec As Integer, nTestExecutedRec As Integer, nLegID As Integer
        Dim bTimeout As Boolean
        Dim dFillPrice As Double
        Dim fLastOrderPrice As Single
        Dim oOrderCondition As ITradeCondition, oTPOrder As EldeLin.ITradePlanOrder

        nStartRec = oData.nRec
        If nStartRec < oData.nSigRec Then
            nStartRec = oData.nSigRec
        End If
        oData.nOrderExecutedRec = oData.nEndRec

        ' Loop through all conditions to see if any order condition is satisfied
        For nCurrRec = 0 To oData.oCurrentStep.Conditions.Count - 1
            oOrderCondition = oData.oCurrentStep.Conditions(nCurrRec)
            If oOrderCondition.ConditionType = EldeLin.ITradeCondition.enuConditionType.enuOrder Then
                ' VB evaluates the loop bound once, on entry. Each later condition is searched
                ' only up to the earliest fill found by the conditions before it, so the returned
                ' condition is the leftmost fill.
                For nTestOrderRec = nStartRec To oData.nOrderExecutedRec
                    If oOrderCondition.MultiLegOrder Then
                        ' Elapsed bars are counted inclusively through TBO. For example,
                        ' TBO(start)=10 and TBO(test)=14 give 5 bars, which times out a limit of
                        ' 4. Symbol-price multileg orders and a zero limit never time out.
                        bTimeout = oOrderCondition.MultiLegOrderType <> EldeLin.IOrder.enuOrderType.enuLimit AndAlso _
                                (oOrderCondition.MultiLegTimeLimit > 0 AndAlso (oData.oOTDP.TBO(nTestOrderRec) - oData.oOTDP.TBO(nStartRec) + 1) > oOrderCondition.MultiLegTimeLimit)
                        If Not bTimeout Then
                            If IsMultilegOrderReady(oOrderCondition, oData.oDP, oData.nSigRec, nStartRec, nTestOrderRec, oData.bAnyOpenPosition, fLastOrderPrice, oData.dLimitPrice, dFillPrice) Then
                                ' On a tie with an earlier condition, >= lets the later condition
                                ' in the list replace it.
                                If oData.nOrderExecutedRec >= nTestOrderRec Then
                                    oData.nOrderExecutedRec = nTestOrderRec
                                    oRetCondition = oOrderCondition
                                End If
                            End If
                        Else
                            ' A multileg timeout does not return. It records the bar, and the exit
                            ' test below ends this condition's scan so the remaining conditions
                            ' are still tested.
                            oData.bCancelledEntry = oData.nNumPlanOrders = 0
                            oData.nTimeoutRec = nTestOrderRec
                        End If
                    Else
                        For Each oTPOrder In oOrderCondition.Orders
                            ' Modified 6/29/2006. Legs are excluded from consideration in plan if multi-leg. Single leg plans or orders that are day options are treated as normal orders in that we look for the appropriate leg only.
                            bTimeout = oTPOrder.TimeLimit > 0 AndAlso (oData.oOTDP.TBO(nTestOrderRec) - oData.oOTDP.TBO(nStartRec) + 1) > oTPOrder.TimeLimit
                            If Not bTimeout Then
                                nLegID = oTPOrder.LegID
                                If oData.colPositions.ContainsKey(nLegID) Then
                                    fLastOrderPrice = oData.colPositions.Item(nLegID).fLastOrderPrice
                                Else
                                    fLastOrderPrice = 0
                                End If

                                If oTPOrder.OrderClass = EldeLin.IOrder.enuOrderClass.enuCall Or oTPOrder.OrderClass = EldeLin.IOrder.enuOrderClass.enuPut Or oTPOrder.OrderClass = EldeLin.IOrder.enuOrderClass.enuSpread Then
                                    oOption = CreateOptionContractInOrder(oTPOrder, oData.oDP, nStartRec, False)
                                    ' We have to create option contract here    
                                    If oOption Is Nothing Then
                                        ' If an option contract cannot be built at the start bar,
                                        ' no condition is reported as satisfied.
                                        Return Nothing
                                    End If
                                End If

                                If IsOrderReady(oTPOrder, oData.oDP, oOption, oData.nSigRec, nStartRec, nTestOrderRec, _
                                        oData.bAnyOpenPosition, fLastOrderPrice, oData.dStopPrice, oData.dLimitPrice, dFillPrice) Then
                                    If oData.nOrderExecutedRec >= nTestOrderRec Then
                                        oData.nOrderExecutedRec = nTestOrderRec
                                        oRetCondition = oOrderCondition
                                    End If
                                End If

                            Else
                                ' A single-leg timeout stops the whole search and returns Nothing,
                                ' even if an earlier condition already filled. The entry counts as
                                ' cancelled only while no plan order has executed.
                                oData.bCancelledEntry = oData.nNumPlanOrders = 0
                                oData.nTimeoutRec = nTestOrderRec
                                Return Nothing
                            End If
                        Next
                    End If

                    ' Only look for leftmost order if not multileg order
                    If nTestOrderRec >= oData.nOrderExecutedRec Or (oOrderCondition.MultiLegOrder AndAlso bTimeout) Then Exit For

                Next
            End If
        Next
        Return oRetCondition
    End Function

    Private Sub SetOrderStopPrice(ByVal oOrderCondition As ITradeCondition, ByVal oOrder As ITradePlanOrder, ByVal oOption As EldeLin.IOptionContract,
                                    ByVal oDP As EldeLin.CNSDPBase, ByVal nRec As Integer, ByVal dStopPrice As Double)

        Dim fOptionPrice As Single

        ' Put stop price in order if it is on the order's level
        If oOrderCondition.ConditionType = ITradeCondition.enuConditionType.enuVirtual Then
            ' An option order's stop is the option value priced at the underlyer stop with the IV
            ' and interest of bar nRec. If that calculation fails, the previous StopOffset is
            ' kept.
            If oOrder.OrderType = EldeLin.IOrder.enuOrderType.enuStopTTO AndAlso _
              dStopPrice <> 0 Then
                ' The entry process should automatically save the order's stop price
                If oOrder.OrderClass = EldeLin.IOrder.enuOrderClass.enuCall Or oOrder.OrderClass = EldeLin.IOrder.enuOrderClass.enuPut Or oOrder.OrderClass = EldeLin.IOrder.enuOrderClass.enuSpread Then
                    With oOption.Contract
                        If OSUtility.modOptionsUtils.CalculateOptionValue(.Call,
                                CSng(dStopPrice), .StrikePrice, oOption.HistInterest(oDP, nRec),
                                oOption.HistIV(oDP, nRec), oDP.Date(nRec), _
                                .ExpirationDate, fOptionPrice) Then
                            oOrder.StopOffset = fOptionPrice
                        End If
                    End With
                Else
                    ' Still not sure whther this is a good thing. It makes the stop price the same as
                    '  the underlyer price and there isn't much point in running a multi-leg order
                    '  on the underlyer.
                    oOrder.StopOffset = dStopPrice
                End If
            End If

            ' For adjustable orders whose offsets are measured in stock price, the raw underlyer
            ' stop is used as the offset.
            If COrderUtils.IsAdjustable(oOrder.OrderType) Then
                If COrderUtils.IsLimitOrder(oOrder.OrderType) AndAlso oOrder.LimitOffsetUnit = IOrder.enuOffsetUnit.enuOffsetUnitNone Then
                    oOrder.LimitOffset = dStopPrice
                End If
                If COrderUtils.IsStopOrder(oOrder.OrderType) AndAlso oOrder.StopOffsetUnit = IOrder.enuOffsetUnit.enuOffsetUnitNone Then
                    ' The entry process should automatically save a future order's stop price
                    oOrder.StopOffset = dStopPrice
                End If
            End If
        ElseIf oOrderCondition.ConditionType = ITradeCondition.enuConditionType.enuOrder Then
                If oOrder.OrderType = EldeLin.IOrder.enuOrderType.enuLimit Then
                    ' A symbol-price order under an order-executed condition carries no stop
                    ' offset.
                    oOrder.StopOffset = 0
                End If
            End If
    End Sub

    Private Function GetPositionInfo(ByVal oData As CTradePlanData) As CPositionInfo()

        Dim anOrders As CPositionInfo(), oPosInfo As CPositionInfo

        Dim oTPPosition As CTradePlanPosition

        Dim nPosition As Integer

        If oData.colPositions.Count > 0 Then
            ReDim anOrders(oData.colPositions.Count - 1)

            ' Initialize positions for any handling in between the previous apply 
            ' (if any) and now.
            For nPosition = 0 To oData.colPositions.Count - 1
                oTPPosition = oData.colPositions.Values(nPosition)
                oPosInfo = CreatePositionInfo(oTPPosition, oData)
                anOrders(nPosition) = oPosInfo
            Next nPosition

        End If

        ' This returns Nothing when there are no positions. Otherwise the order follows
        ' colPositions.Values.
        Return anOrders

    End Function

    Private Shared Function CreatePositionInfo(ByVal oTPPosition As CTradePlanPosition, ByVal oData As CTradePlanData) As CPositionInfo
        Dim oPosInfo As CPositionInfo

        If Not oTPPosition.oSymbolX Is Nothing Then
            ' Option positions take their contract from colOptionData under the same leg ID, so
            ' that entry must exist.
            oPosInfo = New CPositionInfo(oData.oDP.GetDP(EldeLin.enuDPConfirmation.enuDPConfirmationTimeFrame, EldeLin.enuPeriodicity.enuPeriodDaily, 1), True)
            oPosInfo.Contract = oData.colOptionData.Item(oTPPosition.nLegID).Contract
            oPosInfo.Symbol = oTPPosition.oSymbolX.sSymbol
            oPosInfo.Country = oTPPosition.oSymbolX.sCountry
            oPosInfo.Exchange = oTPPosition.oSymbolX.sExchange
            ' This is the same constant GetPositionData passes when it builds oSymbolX.
            oPosInfo.SymbolType = INITIAL_TPORDER_SIZE

        Else
            oPosInfo = New CPositionInfo(Nothing, True)
            oPosInfo.Symbol = oData.oDP.Symbol
            oPosInfo.Country = oData.oDP.Country
            oPosInfo.Exchange = oData.oDP.Exchange
            oPosInfo.SymbolType = oData.oDP.SymbolType
        End If
        ' The entry price reported is the last order price, not dEntryPrice.
        oPosInfo.EntryPrice = oTPPosition.fLastOrderPrice
        oPosInfo.Quantity = oTPPosition.fClosableQuantity
        oPosInfo.StockPriceAtEntry = oTPPosition.fUnderlyerAtEntry
        Return oPosInfo
    End Function

    Private Function GetOptionData(ByVal oOrder As ITradePlanOrder, ByRef oData As CTradePlanData) As IOptionContract
        Dim oOption As IOptionContract

        If oOrder.OrderClass <> EldeLin.IOrder.enuOrderClass.enuStockFuture Then
            If oData.colOptionData.ContainsKey(oOrder.LegID) Then
                oOption = oData.colOptionData.Item(oOrder.LegID)
            Else
                ' Contracts are built at the plan start bar and cached per leg. A failed build is
                ' not cached, so it is retried on the next call.
                oOption = CreateOptionContractInOrder(oOrder, oData.oDP, oData.nStartRec, False)
                If Not oOption Is Nothing Then
                    oData.colOptionData.Add(oOrder.LegID, oOption)
                End If
            End If
        End If
        Return oOption

    End Function

    Private Function GetPositionData(ByVal oOrder As ITradePlanOrder, ByVal oOption As EldeLin.IOptionContract, ByRef oData As CTradePlanData) As CTradePlanPosition
        Dim oTPPosition As CTradePlanPosition

        If oData.colPositions.ContainsKey(oOrder.LegID) Then
            oTPPosition = oData.colPositions.Item(oOrder.LegID)
        Else
            oTPPosition = New CTradePlanPosition
            If oOrder.OrderClass = EldeLin.IOrder.enuOrderClass.enuStockFuture Then
                oTPPosition.sSymbol = oData.oDP.Symbol
                oTPPosition.sCountry = oData.oDP.Country
                oTPPosition.sExchange = oData.oDP.Exchange
                oTPPosition.nSymbolType = oData.oDP.SymbolType
            ElseIf oOrder.OrderClass = EldeLin.IOrder.enuOrderClass.enuSpreadA Then
                oTPPosition.sSymbol = oData.oDP.PairDP1.Symbol
                oTPPosition.sCountry = oData.oDP.PairDP1.Country
                oTPPosition.sExchange = oData.oDP.PairDP1.Exchange
                oTPPosition.nSymbolType = oData.oDP.PairDP1.SymbolType
            ElseIf oOrder.OrderClass = EldeLin.IOrder.enuOrderClass.enuSpreadB Then
                oTPPosition.sSymbol = oData.oDP.PairDP2.Symbol
                oTPPosition.sCountry = oData.oDP.PairDP2.Country
                oTPPosition.sExchange = oData.oDP.PairDP2.Exchange
                oTPPosition.nSymbolType = oData.oDP.PairDP2.SymbolType
            Else
                ' Treatment for options 
                oTPPosition.sSymbol = oData.oDP.Symbol
                oTPPosition.sCountry = oData.oDP.Country
                oTPPosition.sExchange = oData.oDP.Exchange
                oTPPosition.nSymbolType = oData.oDP.SymbolType
                ' Reaching here requires oOption to be set, since its Contract is read.
                oTPPosition.oSymbolX = New CSymbolX
                oTPPosition.oSymbolX.Initialize(oOption.Contract.Symbol, oData.oDP.Symbol, _
                        oData.oDP.Country, oData.oDP.Exchange, INITIAL_TPORDER_SIZE, 1, 0, 1, enuGlobalCurrencyIndicator.enuGlobalCurrencyBase)
                oTPPosition.nExpirationRec = oData.oDP.FindRecordByDate(oOption.Contract.ExpirationDate)
            End If

            oTPPosition.nLegID = oOrder.LegID
            ' -1 marks a leg with no fill yet.
            oTPPosition.nLastOrderRec = -1

            oData.colPositions.Add(oOrder.LegID, oTPPosition)
        End If
        ' The class and profit data are refreshed on every call, also for existing positions.
        oTPPosition.nOrderClass = oOrder.OrderClass

        If oTPPosition.nOrderClass = EldeLin.IOrder.enuOrderClass.enuSpreadA Then
            oTPPosition.oProfitData = oData.oDP.PairDP1.ProfitData
        ElseIf oTPPosition.nOrderClass = EldeLin.IOrder.enuOrderClass.enuSpreadB Then
            oTPPosition.oProfitData = oData.oDP.PairDP2.ProfitData
        Else
            oTPPosition.oProfitData = oData.oDP.ProfitData
        End If

        Return oTPPosition
    End Function

    ' If orders within a condition are successfully executed or if within a step 
    '   all conditions are met, the step is completed and the new stops are set.
    Private Sub ProcessOrders(ByVal oData As CTradePlanData)
        Dim oTPOrder As ITradePlanOrder = Nothing
        Dim oOption As EldeLin.IOptionContract
        Dim oTPPosition As CTradePlanPosition
        Dim nPosRec As Integer, nStartCtrRec As Integer, nTestExecutedRec As Integer
        ' This only moves forward, to the latest bar on which any order filled.
        Dim nCurrentExecutedRec As Integer = oData.nRec
        Dim bOrderFilled As Boolean = True
        Dim fOptionPrice As Single
        Dim oPositionList As New List(Of CPositionInfo)
        Dim oPosInfo As CPositionInfo
        ' Loop through all orders within a condition to see if they were all executed. 


        For Each oTPOrder In oData.oCurrentCondition.Orders()

            oOption = GetOptionData(oTPOrder, oData)
            oTPPosition = GetPositionData(oTPOrder, oOption, oData)

            ' Then try to process the order.
            For nPosRec = oData.nRec To oData.nEndRec
                If oData.oCurrentCondition.ConditionType = ITradeCondition.enuConditionType.enuOrder Then
                    oData.sCondition = COrderUtils.OrderTypeToString(oTPOrder.OrderType) & " order"
                End If

                If Not oTPOrder.OrderFilled Then
                    ProcessOrder(oData, oTPOrder, oOption, oTPPosition, oData.nRec, _
                        nPosRec, nTestExecutedRec)

                    ' If records were stepped back to execute orders in past bars, save the 
                    '  most advanced execution bar
                    If nTestExecutedRec > nCurrentExecutedRec Then
                        nCurrentExecutedRec = nTestExecutedRec
                    End If
                End If

                If oTPOrder.OrderFilled Then Exit For

            Next nPosRec

            ' Set condition as completed if the last order was successfully executed
            bOrderFilled = bOrderFilled And oTPOrder.OrderFilled

            ' If order succeeded calculate the stops.
            If oTPOrder.OrderFilled Then

                oPosInfo = CreatePositionInfo(oTPPosition, oData)
                oPositionList.Add(oPosInfo)

            End If
        Next oTPOrder


        ' Multiply the total abs value of all option positions after opening to get
        ' the underlyer price at entry to use if virtual positions are used to close 
        ' any one of the open positions.

        If Not oData.colOptionData Is Nothing AndAlso oData.colOptionData.Count > 0 Then
            ' The underlyer at entry is derived only when option legs exist, using the close of
            ' the latest fill bar.
            OSUtility.modOptionsUtils.PositionValueToPrice(CSng(OSUtility.CTradeStats.PositionValueAtEntry(oPositionList)), _
                    oPositionList, oData.oDP, nCurrentExecutedRec, oData.oDP.Close(nCurrentExecutedRec), True, fOptionPrice)
            oData.fUnderlyerAtEntry = fOptionPrice
        End If

        ' By putting the next value here, we verify that no order in the whole condition was
        '  ever executed.
        oData.oCurrentCondition.Satisfied = bOrderFilled
        ' If this final execution step executed more than one order, then step up 
        '   the current record removing the current order.
        oData.nRec = nCurrentExecutedRec
    End Sub

    ' If orders within a condition are successfully executed or if within a step 
    '  all conditions are met, the step is completed and the new stops are set.
    Private Sub ProcessOrdersMultileg(ByVal oData As CTradePlanData)
        Dim oTPOrder As ITradePlanOrder = Nothing
        Dim oOption As EldeLin.IOptionContract
        Dim oTPPosition As CTradePlanPosition
        Dim nPosRec As Integer, nStartCtrRec As Integer, nTestExecutedRec As Integer
        Dim nCurrentExecutedRec As Integer = oData.nRec
        Dim bOrderFilled As Boolean = True
        Dim fOptionPrice As Single
        Dim oPositionList As New List(Of CPositionInfo)
        Dim oPosInfo As CPositionInfo
        ' Loop through all orders within a condition to see if they were all executed. 

        If oData.oCurrentCondition.ConditionType = ITradeCondition.enuConditionType.enuOrder Then
            oData.sCondition = "Multileg " & COrderUtils.OrderTypeToString(oData.oCurrentCondition.MultiLegOrderType) & " order"
        End If

        ' Since this is multileg by design they must all have the same level and conditions
        '  so we validate with just the first one. If it is executed, then all are.
        ' Then try to process the order.
        For nPosRec = oData.nRec To oData.nEndRec
            ' The first leg's fill status stands for the whole multileg order.
            If Not oData.oCurrentCondition.Orders()(0).OrderFilled Then
                ProcessOrderMultileg(oData, oData.nRec, nPosRec, nTestExecutedRec)

                ' If records were stepped back to execute orders in past bars, save the 
                '  most advanced execution bar
                If nTestExecutedRec > nCurrentExecutedRec Then
                    nCurrentExecutedRec = nTestExecutedRec
                End If
            End If

            If oData.oCurrentCondition.Orders()(0).OrderFilled Then Exit For
        Next nPosRec

        For Each oTPOrder In oData.oCurrentCondition.Orders()

            oOption = GetOptionData(oTPOrder, oData)
            oTPPosition = GetPositionData(oTPOrder, oOption, oData)

            ' Set condition as completed if the last order was successfully executed
            bOrderFilled = bOrderFilled And oTPOrder.OrderFilled

            ' If order succeeded calculate the stops.
            If oTPOrder.OrderFilled Then

                oPosInfo = CreatePositionInfo(oTPPosition, oData)
                oPositionList.Add(oPosInfo)

            End If
        Next oTPOrder


        ' Multiply the total abs value of all option positions after opening to get
        ' the underlyer price at entry to use if virtual positions are used to close 
        ' any one of the open positions.

        If Not oData.colOptionData Is Nothing AndAlso oData.colOptionData.Count > 0 Then
            OSUtility.modOptionsUtils.PositionValueToPrice(CSng(OSUtility.CTradeStats.PositionValueAtEntry(oPositionList)), _
                    oPositionList, oData.oDP, nCurrentExecutedRec, oData.oDP.Close(nCurrentExecutedRec), True, fOptionPrice)
            oData.fUnderlyerAtEntry = fOptionPrice
        End If

        ' By putting the next value here, we verify that no order in the whole condition 
        '  was ever executed.
        oData.oCurrentCondition.Satisfied = bOrderFilled
        ' If this final execution step executed more than one order, then step up 
        '   the current record removing the current order.
        oData.nRec = nCurrentExecutedRec
    End Sub

    Private Sub ProcessOrder(ByVal oData As CTradePlanData, _
            ByVal oTPOrder As ITradePlanOrder, ByVal oOption As EldeLin.IOptionContract, _
            ByVal oPosition As CTradePlanPosition, ByVal nStartRec As Integer, ByVal nRec As Integer, _
            ByRef nExecutedRec As Integer)
        Dim dFillPrice As Double
        Dim dCurrentDate As Date
        Dim fOptionPrice As Single
        Dim fTradeQuantity As Single
        Dim fMarketConditionPrice As Single

        ' Save actual stop price
        SetOrderStopPrice(oData.oCurrentCondition, oTPOrder, oOption, oData.oDP, nRec, oData.dMarketStopPrice)

        ' Take a hit in the bars when an order was executed in prev. bars even if price
        '  was satisfied in current bar.
        '  It is only advantageous to take a hit if order is not executed at the open.
        If oData.oCurrentCondition IsNot Nothing AndAlso Not oData.oCurrentCondition.Stop Is Nothing Then
            oData.bLossStop = oData.oCurrentCondition.Stop.StopLossType
            oData.bPositionStop = oData.oCurrentCondition.Stop.PositionBased
        End If

        ' Transform quantity percent into real quantity
        oTPOrder.Quantity = oData.oTradePlan.InitialQuantity * (oTPOrder.QuantityPercent / 100)

        ' Set order event handler as order is now processing rather than pending.
        oTPOrder.OrderEvent = EldeLin.IOrder.enuOrderEvent.enuOrderExecuting
        ' The submit date is the plan's start bar, not the bar being tested.
        oTPOrder.DateSubmitted = oData.oDP.Date(oData.nStartRec)
        oTPOrder.OrderSubmitted = True

        ' Execute the order only if order level has been reached or surpassed
        ' If order type is "close on condition's last stop" or "close on current stop then test if in position"

        If oData.colPositions.ContainsKey(oTPOrder.LegID) Then
            fMarketConditionPrice = oData.colPositions.Item(oTPOrder.LegID).fLastOrderPrice
        Else
            fMarketConditionPrice = 0
        End If

        If IsOrderReady(oTPOrder, oData.oDP, oOption, oData.nSigRec, nStartRec, nRec, _
                oData.bAnyOpenPosition, fMarketConditionPrice, _
                oData.dStopPrice, oData.dLimitPrice, dFillPrice) Then

            ' A close order against a flat position (zero closable quantity) is routed through
            ' ProcessEntry.
            If oTPOrder.OrderAction = EldeLin.IOrder.enuOrderAction.enuBuy Or _
                    oTPOrder.OrderAction = EldeLin.IOrder.enuOrderAction.enuCover Or _
                    oPosition.fClosableQuantity = 0 Then
                ProcessEntry(oData, oTPOrder, oOption, oPosition, nStartRec, nRec, fMarketConditionPrice, dFillPrice, dCurrentDate)
            Else
                ProcessExit(oData, oTPOrder, oOption, oPosition, nStartRec, nRec, fMarketConditionPrice, dFillPrice, dCurrentDate)
            End If

            ' If order successfull set as evaluated
            oTPOrder.OrderEvent = EldeLin.IOrder.enuOrderEvent.enuOrderExecuted
            oTPOrder.ExecutedPrice = CType(dFillPrice, Single)
            oTPOrder.DateExecuted = dCurrentDate
            oTPOrder.OrderFilled = True

            oTPOrder.OrderError = oTPOrder.OrderEvent = EldeLin.IOrder.enuOrderEvent.enuOrderRejected

            ' If one position was open and we exited it entirely, then we reset the
            ' entry price.
            If oPosition.nNumOrders = 0 Then
                oPosition.dEntryPrice = oTPOrder.ExecutedPrice
                If Not oOption Is Nothing Then
                    oPosition.fUnderlyerAtEntry = ConvertToUnderlyerPrice(oPosition, oData, nRec, dFillPrice)
                Else
                    oPosition.fUnderlyerAtEntry = CSng(dFillPrice)
                End If
            End If

            Dim sLogDir As String = OSUtility.modAppUtils.UserAppPath & "\VoteLineLogs\"
            If OSUtility.modAppUtils.DirectoryExists(sLogDir) Then
                Dim sLogFile As String = sLogDir & OSUtility.modUtilityMain.goProfile.Name & ".csv"
                ' The log is restarted when nothing has been logged yet or the symbol sorts before
                ' the last one logged. Appending continues only while symbols arrive in ascending
                ' String.Compare order.
                If msLastLoggedSymbol.Length = 0 OrElse _
                  String.Compare(oPosition.sSymbol, msLastLoggedSymbol) < 0 Then
                    If IO.File.Exists(sLogFile) Then
                        IO.File.Delete(sLogFile)
                    End If
                End If
                msLastLoggedSymbol = oPosition.sSymbol
                ' A header is written only when the file is new, including right after the delete
                ' above.
                Dim bHasHeader As Boolean = Not IO.File.Exists(sLogFile)
                Dim oWriter As IO.StreamWriter = New IO.StreamWriter(sLogFile, True)
                If bHasHeader Then
                    oWriter.WriteLine(String.Format("Symbol, Execution Date, Order Action, Quantity, Executed Price"))
                End If

                With oTPOrder
                    oWriter.WriteLine(String.Format("{0},{1},{2},{3},{4}",
                                                    oPosition.sSymbol, .DateExecuted,
                                                    IIf(.OrderAction = IOrder.enuOrderAction.enuBuy Or .OrderAction = IOrder.enuOrderAction.enuCover, "Buy", "Sell"),
                                                    .Quantity, .ExecutedPrice))
                    oWriter.Flush()
                    oWriter.Close()
                End With
            End If

            oPosition.nNumOrders += 1

            ' nExecutedRec is left unchanged when the order is not ready, so the caller sees the
            ' last value it had.
            nExecutedRec = nRec

        End If
    End Sub

    Private Sub ProcessOrderMultileg(ByRef oData As OSVotingEngine.CTradePlanData,
            ByVal nStartRec As Integer, ByVal nRec As Integer, ByRef nExecutedRec As Integer)
        Dim dFillPrice As Double
        Dim dCurrentDate As Date
        Dim fOptionPrice As Single
        Dim fTradeQuantity As Single
        Dim fMarketConditionPrice As Single
        Dim oTPOrder As ITradePlanOrder
        Dim oOption As EldeLin.IOptionContract
        Dim oTPPosition As CTradePlanPosition

        ' Take a hit in the bars when an order was executed in prev. bars even if price 
        '  was satisfied in current bar.
        '  It is only advantageous to take a hit if order is not executed at the open.
        If oData.oCurrentCondition IsNot Nothing AndAlso Not oData.oCurrentCondition.Stop Is Nothing Then
            oData.bLossStop = oData.oCurrentCondition.Stop.StopLossType
            oData.bPositionStop = oData.oCurrentCondition.Stop.PositionBased
        End If

        ' After this loop, fMarketConditionPrice holds the last leg's price only, and that value
        ' is passed to the readiness test and the entry.
        For Each oTPOrder In oData.oCurrentCondition.Orders()
            ' Transform quantity percent into real quantity
            oTPOrder.Quantity = oData.oTradePlan.InitialQuantity * (oTPOrder.QuantityPercent / 100)

            ' Set order event handler as order is now processing rather than pending.
            oTPOrder.OrderEvent = EldeLin.IOrder.enuOrderEvent.enuOrderExecuting
            oTPOrder.DateSubmitted = oData.oDP.Date(oData.nStartRec)
            oTPOrder.OrderSubmitted = True

            ' Execute the order only if order level has been reached or surpassed
            ' If order type is "close on condition's last stop" or "close on current stop then test if in position"
            If oData.colPositions.ContainsKey(oTPOrder.LegID) Then
                fMarketConditionPrice = oData.colPositions.Item(oTPOrder.LegID).fLastOrderPrice
            Else
                fMarketConditionPrice = 0
            End If
        Next
        If IsMultilegOrderReady(oData.oCurrentCondition, oData.oDP, oData.nSigRec, _
                nStartRec, nRec, oData.bAnyOpenPosition, fMarketConditionPrice, oData.dLimitPrice, _
                dFillPrice) Then

            ' All legs share one fill price and fill date from the multileg entry.
            ProcessEntryMultileg(oData, nStartRec, nRec, fMarketConditionPrice, dFillPrice, dCurrentDate)

            For Each oTPOrder In oData.oCurrentCondition.Orders()
                oOption = GetOptionData(oTPOrder, oData)
                oTPPosition = GetPositionData(oTPOrder, oOption, oData)

                ' If order successfull set as evaluated
                oTPOrder.OrderEvent = EldeLin.IOrder.enuOrderEvent.enuOrderExecuted
                oTPOrder.ExecutedPrice = CType(dFillPrice, Single)
                oTPOrder.DateExecuted = dCurrentDate
                oTPOrder.OrderFilled = True
                oTPOrder.OrderError = oTPOrder.OrderEvent = EldeLin.IOrder.enuOrderEvent.enuOrderRejected

                ' If one position was open and we exited it entirely, then we reset the
                ' entry price.
                If oTPPosition.nNumOrders = 0 Then
                    oTPPosition.dEntryPrice = oTPOrder.ExecutedPrice
                    If Not oOption Is Nothing Then
                        oTPPosition.fUnderlyerAtEntry = ConvertToUnderlyerPrice(oTPPosition, oData, nRec, dFillPrice)
                    Else
                        oTPPosition.fUnderlyerAtEntry = CSng(dFillPrice)
                    End If
                End If
                oTPPosition.nNumOrders += 1
            Next
            nExecutedRec = nRec
        End If
    End Sub

    Private Sub ProcessEntry(ByVal oData As CTradePlanData, _
        ByVal oTPOrder As ITradePlanOrder, ByVal oOption As EldeLin.IOptionContract, ByVal oPosition As CTradePlanPosition, _
        ByVal nStartRec As Integer, ByVal nRec As Integer, ByVal fLastOrderPrice As Single, _
        ByRef dFillPrice As Double, ByRef dCurrentDate As Date)

        Dim fTradeQuantity As Single

        ' The loss, position and direction flags come from the stop that triggered this step and
        ' steer where in the bar the fill is taken.
        dFillPrice = GetOrderFillPrice(oTPOrder, oData.oDP, oOption, nStartRec, nRec, oPosition.nLastOrderRec, _
                                                     fLastOrderPrice, oPosition.fClosableQuantity, _
                                                     oData.bLossStop, oData.bPositionStop, oData.bDirection, dCurrentDate)

        ' For example, "ABC-250-101.5". Two fills of the same symbol on the same bar at the same
        ' price get equal numbers.
        oTPOrder.OrderNumber = oData.oDP.Symbol & "-" & nRec & "-" & dFillPrice

        If oTPOrder.OrderAction = EldeLin.IOrder.enuOrderAction.enuBuy Or oTPOrder.OrderAction = EldeLin.IOrder.enuOrderAction.enuCover Then
            fTradeQuantity = oTPOrder.Quantity
        Else
            fTradeQuantity = -oTPOrder.Quantity  ' reverse for closing trade
        End If

        ' Create trade strategy variable for evaluation outside this class
        ' Assigning strategy order execution variables
        ' Entries are assigned in ProcessEntry

        If oPosition.fClosableQuantity = 0 Then
            ' It is important to verify whether the opening position was closed
            '   and not just covered (partially closed).
            oData.oStrategyOrder.sSource = oTPOrder.OrderNumber
            ' With a calculated period, the entry record is found from the fill time rounded to
            ' the second rather than taken as nRec.
            If oData.oDP.Period.Calculated Then
                oData.oStrategyOrder.nEntryRec = oData.oDP.FindRecordByDate(OSUtility.CUtility.RoundDateToSecond(dCurrentDate))
            Else
                oData.oStrategyOrder.nEntryRec = nRec
            End If
        End If

        ' Increasing position or reversing position
        If oPosition.fClosableQuantity <> 0 Then
            CalculateTradeStats(oPosition, _
                oPosition.nLastOrderRec, _
                nRec, _
                oPosition.fLastOrderPrice, _
                CType(dFillPrice, Single), _
                oData.oOTDP.ArrTBO, _
                oData.oDP.ProfitData, _
                oData.tCommissions, (oData.oOTDP.ArrTBO(nRec) - oData.oOTDP.ArrTBO(oPosition.nLastOrderRec)), _
                oData.nNumBarsPerYear)
        Else
            oData.oStrategyOrder.fEntryValue = CType(dFillPrice, Single)
        End If

        oPosition.fPrevOrderPrice = oPosition.fLastOrderPrice
        oPosition.fLastOrderPrice = CType(dFillPrice, Single)
        ' On the first fill there is no earlier price, so the previous price mirrors the current
        ' one instead of staying zero.
        If oPosition.fPrevOrderPrice <= 0 Then
            oPosition.fPrevOrderPrice = oPosition.fLastOrderPrice
        End If
        oPosition.nLastOrderRec = nRec

        ' The quantity is updated after the trade stats, so those stats see the size held before
        ' this fill.
        oPosition.fClosableQuantity += fTradeQuantity

        ' The MIN_QUANTITY tolerance absorbs Single rounding. For example, +0.3 followed by -0.3
        ' can leave a tiny residue that still counts as flat.
        If Math.Abs(oPosition.fClosableQuantity) <= MIN_QUANTITY Then
            ' If there are other positions none of the value will matter
            '   since virtual stops are absolutely positioned (oppose to positionoffset stops).
            If oData.oDP.Period.Calculated Then
                oData.oStrategyOrder.nExitRec = oData.oDP.FindRecordByDate(OSUtility.CUtility.RoundDateToSecond(dCurrentDate))
            Else
                oData.oStrategyOrder.nExitRec = nRec
            End If
            oData.oStrategyOrder.fExitValue = CType(dFillPrice, Single)
        End If

        ' Add order to strategy order orders array
        ' Moved from in front of ProcessEntry to position after oPosition variable
        '   has been updated and strategy's new variable
        '   has been created

        AppendOrder(oData.oStrategyOrder, oPosition, oData.oCurrentCondition, fTradeQuantity, _
            oData.dStopPrice, oData.dLimitPrice, CType(dFillPrice, Single), nRec, dCurrentDate, _
            oData.oOTDP.ArrTBO(nRec), oData.oTradePlan.CurrentStep, oTPOrder.LegID, oData.sCondition, _
            oData.tCommissions, True, oData.oDP.Close(nRec), oData.nNumPlanOrders)
    End Sub

#End Region

End Class
