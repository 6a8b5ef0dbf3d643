' Turns per-bar entry signals into trade orders by walking the bars with a state machine. A signal
' bar becomes a pending entry, which CalcEntryOrder fills. Cache_CalculateExit and TradeCalculate
' then find the exit bar, CalcExitOrder fills the exit, and ApplyReEntryRules decides whether to
' re-enter or to take a reversal. The loop index is moved back or ahead so each state runs on the
' bar the previous state chose, and flags are cleared or OR-ed into anSig, so the array both
' drives and records the trades. A lighter overload only marks entry and exit flags in anSig and
' reports whether any trade opened.
Option Strict Off
Option Explicit On

Imports EldeLin
Imports EldeLin.Data
Imports OSNeuralNetworkSolver
Imports OSStops
Imports OSVotingEngineResource.OSVotingEngineResource
Imports System.Threading

Partial Public Class CBlockStops
    Inherits CStrategyBlockBase

    ' Names the class in the errors ApplyStops and CalcExitOrder throw again.
    Private mstrErrorTrace As String = "OSVotingEngine.CBlockStops"


    ''' <summary>
    ''' Returns the number of orders built. aoOrders starts with nNumSig slots, grows by doubling
    ''' while trades are found, and is trimmed to the exact count before return. anSig is rewritten
    ''' in place: bit 1 is a long signal and bit 2 a short one, as tested in the None state. nBeg
    ''' and nEnd are inclusive bar indices.
    ''' </summary>
    Friend Function ApplyStops(ByVal oDP As CNSDPBase, ByVal anTBO() As Integer, _
                                ByVal afClose() As Single, ByVal nNumBarsPerYear As Integer, _
                                ByVal tCommissions As TypeTradeCommissions, _
                                ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, _
                                ByRef anSig() As Integer, ByVal anExitSig() As Integer, ByVal nNumSig As Integer, _
                                ByRef aoOrders() As COrderStrategy, _
                                ByVal nBeg As Integer, ByVal nEnd As Integer, _
                                ByVal bUseRepeatingSignals As Boolean, ByVal bAllTrades As Boolean, _
                                        ByVal bMechanicalExits As Boolean, ByVal bOneOrderOnly As Boolean, _
                                                ByVal bCheckPendingSignals As Boolean) As Integer

        ' Method name placed in the rethrown error text.
        Const w As String = "ApplyStops"
        Dim i As Integer, nPrevSigBar As Integer, nPrevSigType As Integer

        Dim nState As enuSignalState, nSigState As enuSignalState, nOrdersCounter As Integer
        Dim tPerfStats As tPSTD, nCachedExits As Integer

        ' nCalcExitsFromBar is the entry bar the exit search starts from, nFromBar the signal bar
        ' an entry is tried from, nToBar the exit bar TradeCalculate returns, and nNextBar the bar
        ' CalcExitOrder reports after a filled exit.
        Dim nCalcExitsFromBar As Integer, nFromBar As Integer, nNextBar As Integer, nToBar As Integer
        Dim dmyFillPrice As Single, dmyFillLabel As String, dmyTCCost As Single, dmyTCLabel As String
        Dim dmyasBid() As String, dmyanBidSize() As Single, dmyablnBidAsk() As Boolean, dmybControlTBO As Boolean

        Dim dmyTradePeriod As INSTradePeriodPC
        Dim dmyBharArr As Integer, dmyIntraBarSearchDeep As Integer
        Dim dmyEntOrderInteractive As Boolean
        Dim nLastTradedBar As Integer

        Dim afDMYVolatility() As Single, afLastVolat() As Single, nDMYIBSBar As Integer, dmyaDate() As Date

        On Error GoTo ERROR_LABEL

        ' Execution types taken from the entry and exit settings and handed unchanged to the order
        ' calculations.
        Dim dmyEntExecType As enumEntryExecution = mtEntryExecution.mnExecution, dmyExitExecType As enumExitExecution = mtExitExecution.mnExecution


        ' -1 means no bar has opened a trade yet, so the first signal bar is never blocked by the
        ' same-bar check.
        nLastTradedBar = -1
        nOrdersCounter = 0
        ' One slot per expected signal; if nNumSig is 0 this gives an empty array.
        ReDim aoOrders(nNumSig - 1)

        nSigState = enuSignalState.None

        ' For a calculated period, bars dated before the first bar of the base-periodicity series
        ' get their signals zeroed, and nBeg is moved past them. The scan stops at the first bar
        ' on or after that date, so the main loop starts there.
        If oDP.Period.Calculated Then
            Dim dpBaseFuturesDates As CNSDPBase = oDP.GetDP(enuDPConfirmation.enuDPConfirmationTimeFrame, oDP.Period.BasePeriodicity, oDP.Period.BaseCompression)
            If dpBaseFuturesDates IsNot Nothing AndAlso dpBaseFuturesDates.NumRec > 0 Then
                For i = nBeg To nEnd
                    If oDP.Date(i) >= dpBaseFuturesDates.Date(0) Then Exit For
                    anSig(i) = 0
                    nBeg = i + 1
                Next
            End If
        End If

        '//Entry execution:
        If mbUseEntries Then
            ' Time-boundary data is fetched only for minute bars; for other periodicities these
            ' arguments reach IsValidEntry unset.
            If oDP.Periodicity = enuPeriodicity.enuPeriodMinutes Then
                Call GetEntryExecutionTimeBoundaryData(oDP, dmyaDate, dmyTradePeriod, dmyBharArr, dmyIntraBarSearchDeep)
            End If

            ' Range executions need volatility data; without it the method reports zero orders
            ' before any bar is scanned.
            If mtEntryExecution.mnExecution = enumEntryExecution.enuMarketRange Or (mtEntryExecution.mnExecution = enumEntryExecution.enuLimitRange) Then
                If Not GetEntryExecutionData(oDP, afLastVolat, afDMYVolatility, nDMYIBSBar) Then Return 0

            End If

        End If

        ' Count of cached exits, handed to each exit calculation below.
        nCachedExits = GetCachedExits(oDP, nEnd)

        nState = enuSignalState.None

        ' Steps that set i to i - 1 or nToBar - 1 make the For's Next land on the same or a chosen
        ' bar, so the new state runs on that bar. For example, a long signal at bar 10 sets i to
        ' 9, and Next brings the loop back to 10 as PendingLong.
        For i = nBeg To nEnd
            Select Case nState
                Case enuSignalState.None

                    ' Resets the re-entry bookkeeping so ApplyReEntryRules starts fresh for the
                    ' next trade.
                    nPrevSigType = 0
                    nPrevSigBar = -1
                    ' The nLastTradedBar check keeps a bar that already opened a trade from
                    ' opening another when the loop steps back onto it after an exit.
                    If (anSig(i) And 1) <> 0 And nLastTradedBar <> i Then
                        If IsValidEntry(True, i, oDP, dmyaDate, dmyTradePeriod, dmyBharArr, dmyIntraBarSearchDeep) Then
                            nFromBar = i
                            nState = enuSignalState.PendingLong
                            nLastTradedBar = i
                            i = i - 1
                            ' Order object for the pending entry; nOrdersCounter advances only
                            ' once the entry fills.
                            aoOrders(nOrdersCounter) = New COrderStrategy
                        Else
                            ' Rejected entry: only the long bit is cleared, and any other flags on
                            ' the bar are left as they are.
                            anSig(i) = anSig(i) - 1
                        End If
                    ElseIf (anSig(i) And 2) <> 0 And nLastTradedBar <> i Then
                        If IsValidEntry(False, i, oDP, dmyaDate, dmyTradePeriod, dmyBharArr, dmyIntraBarSearchDeep) Then
                            nFromBar = i
                            nState = enuSignalState.PendingShort
                            nLastTradedBar = i
                            i = i - 1
                            aoOrders(nOrdersCounter) = New COrderStrategy
                        Else
                            anSig(i) = anSig(i) - 2
                        End If
                    Else        '//No valid signals
                        ' Outside every trade's span, meaning before the first order or past the
                        ' last order's exit bar, leftover flags are wiped. Bars inside that span
                        ' keep the flags written while the trade ran.
                        If nOrdersCounter <= 0 OrElse i > aoOrders(nOrdersCounter - 1).nExitRec Then
                            anSig(i) = 0
                        End If
                    End If

                Case enuSignalState.PendingLong

                    ' Tries to fill the long entry at bar i. On False the state is kept, so the
                    ' next bar is tried until an entry fills.
                    If CalcEntryOrder(True, oDP, afLastVolat, afDMYVolatility, nDMYIBSBar, anLongAdvisor, anSig, _
                                            i, i, nEnd, nEnd, nFromBar, nFromBar, bMechanicalExits, dmyEntExecType, _
                                            False, i, dmybControlTBO, 0, aoOrders(nOrdersCounter)) Then

                        'Do not trade if entry is the same bar as the last exit's bar, can occur when exit is calculated and has passed barrier
                        If oDP.Period.Calculated AndAlso nOrdersCounter > 0 _
                            AndAlso DateTime.Compare(aoOrders(nOrdersCounter).dEntryDate, aoOrders(nOrdersCounter - 1).dExitDate) <= 0 Then
                            ' The prepared order is not counted, so the next entry puts a new
                            ' order in its slot.
                            nState = enuSignalState.None
                        Else
                            ' The exit search for this trade starts at the entry bar.
                            nCalcExitsFromBar = i
                            nOrdersCounter = nOrdersCounter + 1

                            ' dmybControlTBO is the flag passed to CalcEntryOrder. When it is set
                            ' the trade is held and its exit is searched for; otherwise entry and
                            ' exit share the bar.
                            If dmybControlTBO Then
                                nState = enuSignalState.InLong
                                ' A market-on-close entry fills at the end of bar i, so the loop
                                ' steps back and the InLong exit search starts from that same bar.
                                If aoOrders(nOrdersCounter - 1).nEntryExecution = modSignals.SIG_ORDER_MARKETONCLOSE Then
                                    i = i - 1
                                    '//apply the exit part one more time
                                End If
                            Else      '//this is a zero holding strategy. Exit in the next bar
                                ' The exit is recorded at the entry bar and flagged pending in
                                ' anSig; the state returns to None and the next bar is scanned.
                                aoOrders(nOrdersCounter - 1).nExitRec = i
                                aoOrders(nOrdersCounter - 1).nSigExitRec = i

                                aoOrders(nOrdersCounter - 1).dSigExitDate = oDP.Date(i)
                                anSig(i) = anSig(i) Or modSignals.SIG_PENDING_EXIT
                                nState = enuSignalState.None
                            End If
                        End If
                    End If

                Case enuSignalState.InLong

                    ' Fills tPerfStats for the span from the entry bar to nEnd, using the order's
                    ' entry value.
                    Call Cache_CalculateExit(nCachedExits, tPerfStats, oDP, True, nCalcExitsFromBar, nEnd, aoOrders(nOrdersCounter - 1).fEntryValue, anLongAdvisor, anShortAdvisor)

                    ' Returns the exit bar in nToBar and may switch nState to InShort when the
                    ' exit is a reversal.
                    Call TradeCalculate(True, bUseRepeatingSignals, bAllTrades, dmyExitExecType, oDP, nEnd, nCalcExitsFromBar, nToBar, tPerfStats, _
                            dmyFillPrice, dmyFillLabel, dmyTCCost, dmyTCLabel, anSig, anExitSig, nState, dmyasBid, dmyanBidSize, dmyablnBidAsk)

                    ' The next iteration is then the exit bar itself.
                    i = nToBar - 1

                    ' Records whether a short entry must follow the exit; ReEntryLong falls back
                    ' to this state when no re-entry is taken.
                    nSigState = IIf(nState = enuSignalState.InShort, enuSignalState.PendingShort, enuSignalState.None)

                    nState = enuSignalState.PendingExitLong

                Case enuSignalState.PendingExitLong

                    ' Tries to fill the exit at bar i. The stop-market argument is true when the
                    ' exit bar's signal carries every SIG_ORDER_STOPMARKET bit. On False the state
                    ' stays and the next bar is tried.
                    If CalcExitOrder(True, dmyExitExecType, oDP, anSig, i, nEnd, nToBar, ((anSig(nToBar) And modSignals.SIG_ORDER_STOPMARKET) = modSignals.SIG_ORDER_STOPMARKET), _
                                            dmyFillPrice, dmyFillLabel, dmyTCCost, dmyTCLabel, dmyasBid, dmyanBidSize, dmyablnBidAsk, nNextBar, aoOrders(nOrdersCounter - 1)) Then

                        ' Resumes at the bar CalcExitOrder reports as next.
                        i = nNextBar - 1

                        'Drop the order if its entry comes after its exit, can occur when exit is calculated and has passed barrier
                        If oDP.Period.Calculated AndAlso nOrdersCounter > 0 _
                            AndAlso DateTime.Compare(aoOrders(nOrdersCounter - 1).dEntryDate, aoOrders(nOrdersCounter - 1).dExitDate) > 0 Then
                            ' The order is uncounted, and the next entry writes a new order into
                            ' its slot.
                            nOrdersCounter = nOrdersCounter - 1
                        End If

                        nState = enuSignalState.ReEntryLong

                        ' With bOneOrderOnly the scan ends after the first completed exit.
                        If bOneOrderOnly Then Exit For
                    End If

                Case enuSignalState.ReEntryLong
                    ' nPrevSigBar takes the trade's signal bar the first time. After that it is
                    ' carried across re-entries until the None state resets it to -1.
                    If nPrevSigBar < 0 Then
                        nPrevSigBar = nFromBar
                    End If

                    ' On True a re-entry is taken, and dmyEntOrderInteractive picks its side: True
                    ' for long, False for short.
                    If ApplyReEntryRules(anTBO, nNumBarsPerYear, afClose, oDP.ProfitData, True, _
                                                anSig, i, nEnd, _
                                                nPrevSigBar, nFromBar, nPrevSigType, dmyEntOrderInteractive) Then
                        If dmyEntOrderInteractive Then
                            nState = enuSignalState.PendingLong
                        Else
                            nState = enuSignalState.PendingShort     'A ReEntry is new Fromdate
                        End If
                    Else
                        ' No re-entry: with a pending reversal, the new entry is tried from the
                        ' exit bar nToBar. Otherwise the current bar is scanned again in the None
                        ' state.
                        If nSigState <> enuSignalState.None Then
                            nFromBar = nToBar
                            i = nToBar - 1
                        Else            '//Scan for new signals
                            i = i - 1
                        End If
                        nState = nSigState
                    End If

                    ' Each pending state needs a fresh order in the slot at nOrdersCounter.
                    If nState = enuSignalState.PendingShort OrElse nState = enuSignalState.PendingLong Then
                        aoOrders(nOrdersCounter) = New COrderStrategy
                    End If

                ' Mirror of PendingLong for a short entry, checked against the short advisor
                ' array.
                Case enuSignalState.PendingShort    'a sell short order occured at from index
                    If CalcEntryOrder(False, oDP, afLastVolat, afDMYVolatility, nDMYIBSBar, anShortAdvisor, anSig, _
                                            i, i, nEnd, nEnd, nFromBar, nFromBar, bMechanicalExits, dmyEntExecType, _
                                            False, i, dmybControlTBO, 0, aoOrders(nOrdersCounter)) Then
                        'Do not trade if entry is the same bar as the last exit's bar, can occur when exit is calculated and has passed barrier
                        If oDP.Period.Calculated AndAlso nOrdersCounter > 0 _
                            AndAlso DateTime.Compare(aoOrders(nOrdersCounter).dEntryDate, aoOrders(nOrdersCounter - 1).dExitDate) <= 0 Then
                            nState = enuSignalState.None
                        Else
                            nCalcExitsFromBar = i
                            nOrdersCounter = nOrdersCounter + 1

                            If dmybControlTBO Then
                                nState = enuSignalState.InShort
                                If aoOrders(nOrdersCounter - 1).nEntryExecution = modSignals.SIG_ORDER_MARKETONCLOSE Then
                                    i = i - 1
                                End If
                            Else      '//this is a zero holding strategy. Exit in the next bar
                                aoOrders(nOrdersCounter - 1).nExitRec = i
                                aoOrders(nOrdersCounter - 1).nSigExitRec = i

                                aoOrders(nOrdersCounter - 1).dSigExitDate = oDP.Date(i)
                                anSig(i) = anSig(i) Or modSignals.SIG_PENDING_EXIT
                                nState = enuSignalState.None
                            End If
                        End If
                    End If

                Case enuSignalState.InShort

                    ' Mirror of InLong; a reversal switches nState to InLong, which nSigState then
                    ' records as PendingLong.
                    Call Cache_CalculateExit(nCachedExits, tPerfStats, oDP, False, nCalcExitsFromBar, nEnd, aoOrders(nOrdersCounter - 1).fEntryValue, anLongAdvisor, anShortAdvisor)

                    Call TradeCalculate(False, bUseRepeatingSignals, bAllTrades, dmyExitExecType, oDP, nEnd, nCalcExitsFromBar, nToBar, tPerfStats, _
                            dmyFillPrice, dmyFillLabel, dmyTCCost, dmyTCLabel, anSig, anExitSig, nState, dmyasBid, dmyanBidSize, dmyablnBidAsk)

                    i = nToBar - 1

                    nSigState = IIf(nState = enuSignalState.InLong, enuSignalState.PendingLong, enuSignalState.None)

                    nState = enuSignalState.PendingExitShort

                Case enuSignalState.PendingExitShort

                    ' Mirror of PendingExitLong for covering a short.
                    If CalcExitOrder(False, dmyExitExecType, oDP, anSig, i, nEnd, nToBar, ((anSig(nToBar) And modSignals.SIG_ORDER_STOPMARKET) = modSignals.SIG_ORDER_STOPMARKET), _
                                            dmyFillPrice, dmyFillLabel, dmyTCCost, dmyTCLabel, dmyasBid, dmyanBidSize, dmyablnBidAsk, nNextBar, aoOrders(nOrdersCounter - 1)) Then

                        i = nNextBar - 1

                        'Drop the order if its entry comes after its exit, can occur when exit is calculated and has passed barrier
                        If oDP.Period.Calculated AndAlso nOrdersCounter > 0 _
                            AndAlso DateTime.Compare(aoOrders(nOrdersCounter - 1).dEntryDate, aoOrders(nOrdersCounter - 1).dExitDate) > 0 Then
                            nOrdersCounter = nOrdersCounter - 1
                        End If

                        nState = enuSignalState.ReEntryShort

                        If bOneOrderOnly Then Exit For
                    End If

                ' Mirror of ReEntryLong; the side of a re-entry is still chosen by
                ' dmyEntOrderInteractive.
                Case enuSignalState.ReEntryShort
                    If nPrevSigBar < 0 Then
                        nPrevSigBar = nFromBar
                    End If

                    If ApplyReEntryRules(anTBO, nNumBarsPerYear, afClose, oDP.ProfitData, False, _
                                                anSig, i, nEnd, _
                                                nPrevSigBar, nFromBar, nPrevSigType, dmyEntOrderInteractive) Then
                        If dmyEntOrderInteractive Then
                            nState = enuSignalState.PendingLong
                        Else
                            nState = enuSignalState.PendingShort     'A ReEntry is new Fromdate
                        End If
                    Else
                        If nSigState <> enuSignalState.None Then
                            nFromBar = nToBar
                            i = nToBar - 1
                        Else            '//Scan for new signals
                            i = i - 1
                        End If
                        nState = nSigState
                    End If

                    If nState = enuSignalState.PendingShort OrElse nState = enuSignalState.PendingLong Then
                        aoOrders(nOrdersCounter) = New COrderStrategy
                    End If
            End Select

            ' Grows the array before the next iteration can write aoOrders(nOrdersCounter). With 3
            ' slots, a count of 3 resizes it to indices 0 to 6.
            If nOrdersCounter >= aoOrders.Length Then
                ReDim Preserve aoOrders(nOrdersCounter * 2)
            End If
        Next i

        '//Finished selecting trades from bars.
        '//Convert trades array into number of contracts that will be held
        '//during each bar. In BB there is no possibility that 2 trades to be open at the same time
        '//Theres no oportunity that a trade was open after the last bar. So it must be closed.
        '//if it is only sell short, Cover;
        '//if it is only buy, Sell;
        '//if it Is sell short first And then buy. It Is a sell.
        '//if it Is buy first And then sell short. It is a Cover.
        If nCalcExitsFromBar <= nEnd And nOrdersCounter > 0 Then
            ' Closes whatever is still open at the last bar. A held trade runs its exit search
            ' once more and is then exited by CalcExitOrder at nToBar, while a pending exit goes
            ' to CalcExitOrder at nToBar directly.
            Select Case nState
                Case enuSignalState.InLong      'Sell at the last day
                    ' Acts only when the order has no exit execution recorded yet.
                    If aoOrders(nOrdersCounter - 1).nExitExecution = 0 Then
                        ' A reversing entry is not searched; its exit is set to the last bar and
                        ' flagged pending in anSig.
                        If aoOrders(nOrdersCounter - 1).nEntryExecution <> modSignals.SIG_ORDER_REVERSING Then
                            Call CalculateExit(nCachedExits, tPerfStats, oDP, True, nCalcExitsFromBar, nEnd, aoOrders(nOrdersCounter - 1).fEntryValue, anLongAdvisor, anShortAdvisor)

                            Call TradeCalculate(True, bUseRepeatingSignals, bAllTrades, dmyExitExecType, oDP, nEnd, nCalcExitsFromBar, nToBar, tPerfStats, _
                                dmyFillPrice, dmyFillLabel, dmyTCCost, dmyTCLabel, anSig, anExitSig, nState, dmyasBid, dmyanBidSize, dmyablnBidAsk)

                            ' Passes True where the loop passes the stop-market test of the exit
                            ' bar's signal.
                            Call CalcExitOrder(True, dmyExitExecType, oDP, anSig, nToBar, nEnd, nToBar, True, _
                                                dmyFillPrice, dmyFillLabel, dmyTCCost, dmyTCLabel, dmyasBid, dmyanBidSize, dmyablnBidAsk, nNextBar, aoOrders(nOrdersCounter - 1))
                        Else      '//this is a zero holding strategy. Exit in the next bar
                            aoOrders(nOrdersCounter - 1).nExitRec = nEnd
                            aoOrders(nOrdersCounter - 1).nSigExitRec = nEnd
                            aoOrders(nOrdersCounter - 1).dSigExitDate = oDP.Date(nEnd)
                            anSig(nEnd) = anSig(nEnd) Or modSignals.SIG_PENDING_EXIT
                        End If
                    End If
                Case enuSignalState.InShort  'CoverShort at the last dia
                    If aoOrders(nOrdersCounter - 1).nExitExecution = 0 Then
                        If aoOrders(nOrdersCounter - 1).nEntryExecution <> modSignals.SIG_ORDER_REVERSING Then
                            Call Cache_CalculateExit(nCachedExits, tPerfStats, oDP, False, nCalcExitsFromBar, nEnd, aoOrders(nOrdersCounter - 1).fEntryValue, anLongAdvisor, anShortAdvisor)

                            Call TradeCalculate(False, bUseRepeatingSignals, bAllTrades, dmyExitExecType, oDP, nEnd, nCalcExitsFromBar, nToBar, tPerfStats, _
                                dmyFillPrice, dmyFillLabel, dmyTCCost, dmyTCLabel, anSig, anExitSig, nState, dmyasBid, dmyanBidSize, dmyablnBidAsk)

                            Call CalcExitOrder(False, dmyExitExecType, oDP, anSig, nToBar, nEnd, nToBar, True, _
                                                                dmyFillPrice, dmyFillLabel, dmyTCCost, dmyTCLabel, dmyasBid, dmyanBidSize, dmyablnBidAsk, nNextBar, aoOrders(nOrdersCounter - 1))

                        Else      '//this is a zero holding strategy. Exit in the next bar
                            aoOrders(nOrdersCounter - 1).nExitRec = nEnd
                            aoOrders(nOrdersCounter - 1).nSigExitRec = nEnd

                            aoOrders(nOrdersCounter - 1).dSigExitDate = oDP.Date(nEnd)
                            anSig(nEnd) = anSig(nEnd) Or modSignals.SIG_PENDING_EXIT
                        End If


                    End If
                Case enuSignalState.PendingExitLong      ' An order did not occur. Sell at the last dia
                    Call CalcExitOrder(True, dmyExitExecType, oDP, anSig, nToBar, nEnd, nToBar, True, _
                                            dmyFillPrice, dmyFillLabel, dmyTCCost, dmyTCLabel, dmyasBid, dmyanBidSize, dmyablnBidAsk, nNextBar, aoOrders(nOrdersCounter - 1))
                Case enuSignalState.PendingExitShort     ' An order did not occur. Buy at the last dia
                    Call CalcExitOrder(False, dmyExitExecType, oDP, anSig, nToBar, nEnd, nToBar, True, _
                                            dmyFillPrice, dmyFillLabel, dmyTCCost, dmyTCLabel, dmyasBid, dmyanBidSize, dmyablnBidAsk, nNextBar, aoOrders(nOrdersCounter - 1))
            End Select
        End If


        ' Trims the array to the orders counted; with zero orders this leaves an empty array.
        If nOrdersCounter <> nNumSig Then
            ReDim Preserve aoOrders(nOrdersCounter - 1)
        End If


        If nOrdersCounter > 0 Then
            ' Builds the final orders from the counted trades, with the commissions, anTBO and the
            ' signal flags written above.
            CreateOrders(oDP, tCommissions, anTBO, nNumBarsPerYear, anSig, nOrdersCounter, aoOrders)
            ' Each trade-plan order is marked by its entry bar's signal: a nonzero result when
            ' masked with 14336 leaves event 0, anything else marks it rejected.
            If bCheckPendingSignals Then
                For i = 0 To nOrdersCounter - 1
                    For j As Integer = 0 To aoOrders(i).aoOrderTradePlan.Length - 1
                        If (anSig(aoOrders(i).nSigEntryRec) And 14336) <> 0 Then
                            aoOrders(i).aoOrderTradePlan(j).nOrderEvent = 0
                        Else
                            aoOrders(i).aoOrderTradePlan(j).nOrderEvent = IOrder.enuOrderEvent.enuOrderRejected
                        End If
                    Next
                Next
            End If
        End If

        ApplyStops = nOrdersCounter

        Exit Function

ERROR_LABEL:
        ' Any error above is rethrown as a plain Exception naming the class, the method and the
        ' error's description.
        Throw New Exception(mstrErrorTrace & " - " & w & ": " & Err.Description)
    End Function
    ''' <summary>
    ''' Lighter pass that marks trades in anSig only and builds no orders; returns True if at least
    ''' one entry was made. anLongScore and anShortScore go to the exit calculation the way the
    ''' advisor arrays do in the first overload.
    ''' </summary>
    Friend Function ApplyStops(ByVal oDP As CNSDPBase _
                    , ByRef anSig() As Integer _
                    , ByVal anLongScore() As Short _
                    , ByVal anShortScore() As Short _
                    , ByVal nNumSig As Integer _
                    , ByVal nBeg As Integer _
                    , ByVal nEnd As Integer _
                    , ByVal bUseRepeatingSignals As Boolean _
                    , ByVal bAllTrades As Boolean) As Boolean

        Const w As String = "ApplyStops"

        On Error GoTo ERROR_LABEL

        Dim dmyEntExecType As CBlockStops.enumEntryExecution = mtEntryExecution.mnExecution, dmyExitExecType As enumExitExecution = mtExitExecution.mnExecution, dccMarketType As enuSymbolType = oDP.SymbolType


        ' Holds the cached-exit count from GetCachedExits and is passed where the first overload
        ' passes nCachedExits.
        Dim nCalcExitsFromBar As Integer = GetCachedExits(oDP, nEnd)
        ' 0 is the between-trades state handled by Case 0.
        Dim nState As enuSignalState = 0

        Dim tPerfStats As tPSTD


        Dim iBar As Integer, nFromBar As Integer, nToBar As Integer, bRet As Boolean
        For iBar = nBeg To nEnd
            Select Case nState
                Case 0 ''//In between trades
                    ' Exact comparison: a bar holding both bits (value 3) or any other flag is
                    ' zeroed rather than entered.
                    If anSig(iBar) = 1 Then      ''//Enter Long
                        nFromBar = iBar
                        nState = enuSignalState.InLong
                        ' Records the entry in the bar's signal while keeping the original value
                        ' 1.
                        anSig(iBar) = 1 Or modSignals.SIG_ORDER_ENTER_LONG
                        bRet = True
                    ElseIf anSig(iBar) = 2 Then
                        nFromBar = iBar
                        nState = enuSignalState.InShort
                        anSig(iBar) = 2 Or modSignals.SIG_ORDER_ENTER_SHORT
                        bRet = True
                    Else        'sig = 0
                        anSig(iBar) = 0
                    End If
                Case enuSignalState.InLong

                    ' The entry value is the close of the entry bar.
                    Call Cache_CalculateExit(nCalcExitsFromBar, tPerfStats, oDP, True, nFromBar, nEnd, oDP.Close(nFromBar), anLongScore, anShortScore)

                    ' Fill, commission and bid arguments are 0 or Nothing, since no orders are
                    ' built here.
                    Call TradeCalculate(True, bUseRepeatingSignals, bAllTrades, dmyExitExecType, oDP, nEnd, nFromBar, nToBar, tPerfStats,
                            0, Nothing, 0, Nothing, anSig, Nothing, nState, Nothing, Nothing, Nothing)
                    ' After the For's Next the scan resumes at nToBar + 1, so the exit bar is not
                    ' scanned again for a new entry.
                    iBar = nToBar
                    ' The exit bar is marked as a market-on-open long exit; on a reversal it also
                    ' gets a short entry mark.
                    anSig(nToBar) = anSig(nToBar) Or modSignals.SIG_ORDER_MARKETONOPEN Or modSignals.SIG_ORDER_EXIT_LONG
                    If nState = enuSignalState.InShort Then
                        anSig(nToBar) = anSig(nToBar) Or modSignals.SIG_ORDER_ENTER_SHORT
                    End If
                Case enuSignalState.InShort
                    Call Cache_CalculateExit(nCalcExitsFromBar, tPerfStats, oDP, False, nFromBar, nEnd, oDP.Close(nFromBar), anLongScore, anShortScore)

                    Call TradeCalculate(False, bUseRepeatingSignals, bAllTrades, dmyExitExecType, oDP, nEnd, nFromBar, nToBar, tPerfStats,
                            0, Nothing, 0, Nothing, anSig, Nothing, nState, Nothing, Nothing, Nothing)
                    iBar = nToBar
                    anSig(nToBar) = anSig(nToBar) Or modSignals.SIG_ORDER_MARKETONOPEN Or modSignals.SIG_ORDER_EXIT_SHORT
                    If nState = enuSignalState.InLong Then
                        anSig(nToBar) = anSig(nToBar) Or modSignals.SIG_ORDER_ENTER_LONG
                    End If
            End Select

        Next

        '//Following code Is required because, if the code is in a repeating-signals block, when signal is repeated, trailing part executed.

        If nState = enuSignalState.InLong And nFromBar <= nEnd Then
            ' Runs the exit calculation once more over the still-open trade, from its entry bar to
            ' nEnd.
            Call Cache_CalculateExit(nCalcExitsFromBar, tPerfStats, oDP, True, nFromBar, nEnd, oDP.Close(nFromBar), anLongScore, anShortScore)
        ElseIf nState = enuSignalState.InShort And nFromBar <= nEnd Then
            Call Cache_CalculateExit(nCalcExitsFromBar, tPerfStats, oDP, False, nFromBar, nEnd, oDP.Close(nFromBar), anLongScore, anShortScore)
        End If

        ' True once any bar has opened a trade.
        ApplyStops = bRet

        Exit Function

ERROR_LABEL:
        ' Unlike the first overload, the message names the class in place of the method.
        Throw New Exception(mstrErrorTrace & " - CBlockStops" & ": " & Err.Description)
    End Function

End Class
