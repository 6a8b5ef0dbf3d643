' Builds trade advice text for a voting strategy and serves the strategy manager's timeframe
' table, working from the orders and voted signal arrays that a voting-signals object returns for
' one periodicity and compression. DoAdvisor scans those orders for one entering and one exiting
' at a requested record. It turns each into two text columns, labels and values, optionally shows
' them in a modal advisor form, and returns the flags of the order open at that record.
' AdjustOrder shifts an order's entry and its signal bits forward to the current record and
' reports whether the order now overlaps its own exit. PlotOrders and GetActiveStops send each
' order back to the strategy named by its source id, while the Period members read the shared
' mcolPeriods collection.
Imports System.Runtime.InteropServices
Imports EldeLin
Imports OSUtility
Imports MiviVio
Imports OSVotingEngineResource.modResource
Imports OSUtility.OSEnums

Partial Public Class CStrategyManager
    Inherits EldeLin.CStrategyBlockBase
    Implements OSUtility.IStrategyManager

#Region "Internal Member Variables"

#End Region

    ''' <summary>
    ''' Moves an order's signal entry, and if needed its entry, forward to nCrtRec, shifting the
    ''' matching bits in anSig and repricing the entry at that bar's close. Orders entered at or
    ''' before nLastExitRec are left alone and return False. True (bDelete) is returned when the
    ''' signal entry is already at or past nCrtRec, or when the exit now falls at or after the moved
    ''' start.
    ''' </summary>
    Private Function AdjustOrder(ByRef oOrder As EldeLin.COrderStrategy, _
                                ByVal oDP As EldeLin.CNSDPBase, ByVal anSig() As Integer, _
                                ByVal nCrtRec As Integer, ByVal oProfitData As EldeLin.IProfitData, _
                                ByVal tCommissions As EldeLin.TypeTradeCommissions, _
                                ByVal nLastExitRec As Integer) As Boolean

        Dim bDelete As Boolean
        Dim tProfit As OSUtility.modProfit.TypeProfit

        If oOrder.nEntryRec > nLastExitRec Then
            ' A signal entry at or after the current record cannot be moved forward, so the order
            ' is flagged instead.
            If oOrder.nSigEntryRec >= nCrtRec Then
                bDelete = True
            Else
                Dim nEntrySig, nStrategyLastRec As Integer
                Dim oIOTDP As EldeLin.IOTDP

                ' Saves the current record's own bits before they are overwritten, so they can be
                ' ORed back when the entry already sits on this record.
                nEntrySig = anSig(nCrtRec)
                ' Moves the signal-entry bits to the current record and clears the old slot;
                ' example: nSigEntryRec 11 and nCrtRec 14 give anSig(14) = old anSig(11) and
                ' anSig(11) = 0.
                anSig(nCrtRec) = anSig(oOrder.nSigEntryRec)
                anSig(oOrder.nSigEntryRec) = 0

                ' Updated before the entry comparison below, so the later Min sees the new signal
                ' record.
                oOrder.nSigEntryRec = nCrtRec
                oOrder.dSigEntryDate = oDP.Date(nCrtRec)

                If oOrder.nEntryRec < nCrtRec Then
                    ' Entry bits are merged into the current record rather than copied over it,
                    ' keeping the signal-entry bits just moved there.
                    anSig(nCrtRec) = anSig(nCrtRec) Or anSig(oOrder.nEntryRec)
                    anSig(oOrder.nEntryRec) = 0
                    oOrder.nEntryRec = nCrtRec
                    ' The moved entry is repriced at the current bar's close, so exchange rate,
                    ' margin and profit are refreshed after it.
                    oOrder.fEntryValue = oDP.Close(oOrder.nEntryRec)
                    ' Passing the same record and value as both entry and exit makes the profit
                    ' object evaluate this one bar, from which the exchange rate and margin are
                    ' then read.
                    oProfitData.Calculate(oOrder.nEntryRec, oOrder.fEntryValue, oOrder.nEntryRec, oOrder.fEntryValue)
                    oOrder.fEntryExchangeRate = oProfitData.ExchangeRate
                    oOrder.fMargin = oProfitData.Margin

                    ' Implicit conversion of the data package to its IOTDP interface, used for
                    ' trade-bar offsets and bars per year below.
                    oIOTDP = oDP
                    ' Profit is recomputed only when both entry and exit values are non-zero.
                    If oOrder.fEntryValue <> 0 And oOrder.fExitValue <> 0 Then
                        tProfit.Calculate(oIOTDP.ArrTBO, oIOTDP.TradePeriodPC.NumBarsPerYear, oProfitData, tCommissions, oOrder)
                    End If
                    If Not oOrder.aoOrderTradePlan Is Nothing Then
                        Dim k As Integer

                        For k = 0 To oOrder.aoOrderTradePlan.Length - 1
                            ' Any trade-plan leg placed before the current bar's offset is pulled
                            ' forward to this bar, with its date and close, so no leg precedes the
                            ' moved entry.
                            If oOrder.aoOrderTradePlan(k).nTBO < oIOTDP.TBO(nCrtRec) Then
                                oOrder.aoOrderTradePlan(k).nTBO = oIOTDP.TBO(nCrtRec)
                                oOrder.aoOrderTradePlan(k).dDate = oIOTDP.Date(nCrtRec)
                                oOrder.aoOrderTradePlan(k).fPrice = oIOTDP.Close(nCrtRec)
                            End If
                        Next
                    End If
                ElseIf oOrder.nEntryRec = nCrtRec Then
                    ' The entry already sat on this record, so the bits saved before the move are
                    ' restored alongside the moved signal-entry bits.
                    anSig(nCrtRec) = anSig(nCrtRec) Or nEntrySig
                End If

                ' After the moves both records usually equal nCrtRec; an entry still later than
                ' nCrtRec keeps its own record and the Min picks nCrtRec.
                nStrategyLastRec = System.Math.Min(oOrder.nEntryRec, oOrder.nSigEntryRec)

                ' Example: entry and signal entry 14, nExitRec 12, nSigExitRec 15 give Max 15 >=
                ' 14, so the order is flagged.
                bDelete = System.Math.Max(oOrder.nExitRec, _
                    oOrder.nSigExitRec) >= nStrategyLastRec
            End If
        End If

        AdjustOrder = bDelete

    End Function

    ' --------------------------------------------------------------------------------------------
    ' Name: DoAdvisor
    '
    ' Arguments:
    '   oDP -- data package
    '   oSignals -- system signals
    '   oSymbol -- symbol object (used in optimization to do intelligent optimization that is 
    '       based on type of the security  
    '   nPeriodicity
    '   nCompression
    '   lRec -- The last record number of the signal generated
    '   bShowForm -- True to display an "Advisor" message box, False otherwise
    ' 
    ' Description:
    '   Compile a message for an Advisor on Date/Time that an entry or exit occured.  When a strategy has both and
    '       entry and exit signal on a given day, two advisor messages will appear on the same advisor form, 'one for each
    '
    ' --------------------------------------------------------------------------------------------
    Public Shared Function DoAdvisor(ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.INSVotingSignals, ByVal oSymbol As EldeLin.INSSymbol, ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short, ByVal lRec As Integer, ByVal bShowForm As Boolean) As Integer

        ' Filled by VotedSignals; going by their use below, lStoplss holds the record each voted
        ' signal fires on and lSystemSigs its signal bits, at matching indexes.
        Dim lStoplss() As Integer
        Dim lSystemSigs() As Integer
        Dim nOrderCompleted() As Short

        Dim aoOrders() As EldeLin.COrderStrategy, oOrderNew As EldeLin.COrderStrategy, oOrderExist As EldeLin.COrderStrategy

        Dim eNewSign As OSUtility.modSignals.enuSigSign
        ' Filled by VotedSignalsSource with a source name per voted signal, read by the same index
        ' as lStoplss.
        Dim sNewAdvice() As String
        Dim sStopId As Long
        ' Set when the new entry is unfilled; it then suppresses the entry price lines and the
        ' whole existing-order section.
        Dim bCurrentlyTrading As Boolean
        Dim oStats As EldeLin.TSTATS

        ' Filled by FilterNativeException when an exception is filtered, then appended to the
        ' logged stack.
        Dim sNativeInfo As String = String.Empty

        Try
            Dim I, J, K As Integer
            Dim sNewStrategyMessage As String = Nothing, aoOrdersCopy() As EldeLin.COrderStrategy, oTemp As EldeLin.COrderStrategy, sExistingStrategyMessage As String = Nothing
            Dim nNewIntraModuleFlags As Short
            Dim bIsForex, bIsOrderTypeMarket, bChangeToEntry As Boolean
            Dim sDateFormat As String = "ddd MMM d, yyyy"
            Dim nSignalSources As Integer
            Dim sNewSystemName As String = ""
            Dim sExistingSystemName As String = ""
            Dim nOrderCount, nOrderSigCount As Integer
            Dim sCurrency As String
            Dim sNewAdviceText As String = Nothing
            Dim sExistingAdvice As String = Nothing
            Dim sNewStrategyMessage3 As String = Nothing
            Dim sNewStrategyMessage4 As String = Nothing

            ' A zero source count means no named sources, so the voting object's UniqueId is used
            ' as the strategy name.
            nSignalSources = oSignals.VotedSignalsSource(nPeriodicity, nCompression, sNewAdvice)
            nNewIntraModuleFlags = 0
            ' With no orders nothing can be advised; the function returns 0 and shows no form.
            nOrderCount = oSignals.GetOrders(nPeriodicity, nCompression, aoOrders)
            If nOrderCount <= 0 Then
                Return 0
            Else
                nOrderSigCount = oSignals.VotedSignals(nPeriodicity, nCompression, lSystemSigs, lStoplss, Nothing, nOrderCompleted, nOrderCompleted)

                'Copy the original array because the caller of this function may need it!
                ReDim aoOrdersCopy(aoOrders.GetLength(0) - 1)
                aoOrders.CopyTo(aoOrdersCopy, 0)
            End If

            ' Only forex symbols prefix money values with the current culture's currency symbol;
            ' other symbols show bare numbers.
            If oSignals.SymbolType = EldeLin.enuSymbolType.enuSymbolTypeForex Or oSignals.SymbolType = EldeLin.enuSymbolType.enuSymbolTypeForex Then
                sCurrency = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencySymbol
            Else
                sCurrency = ""
            End If


            ' The loop never exits early, so when several orders match, the last matching one in
            ' the array wins for each role.
            For I = 0 To nOrderCount - 1
                oTemp = aoOrdersCopy(I)

                ' Takes the flags of an order open at lRec: signaled at or before it and not yet
                ' exited, where nExitRec 0 counts as still open.
                If oTemp.nSigEntryRec <= lRec And (lRec <= oTemp.nExitRec Or oTemp.nExitRec = 0) Then
                    nNewIntraModuleFlags = oTemp.nADV
                End If

                ' An order entering, or signaling entry, at lRec becomes the new-advice order.
                If oTemp.nSigEntryRec = lRec Or oTemp.nEntryRec = lRec Then
                    oOrderNew = oTemp
                    If nSignalSources = 0 Then
                        sNewSystemName = oSignals.UniqueId
                    Else
                        ' Uses the source name of the first voted signal that fires at lRec.
                        For J = 0 To nOrderSigCount - 1
                            If CInt(lStoplss.GetValue(J)) = lRec Then
                                sNewSystemName = sNewAdvice.GetValue(J)
                                Exit For
                            End If
                        Next
                    End If
                End If

                'find the exit stop info
                If oTemp.nSigExitRec = lRec Or (oTemp.nExitRec = lRec) Then
                    ' Exit advice needs at least one trade-plan leg and the tested exit-mask bit
                    ' clear.
                    If Not oTemp.aoOrderTradePlan Is Nothing AndAlso _
                        oTemp.aoOrderTradePlan.Length > 0 AndAlso _
                        (oTemp.nExitMask And 4194304) = 0 Then

                        For J = 0 To nOrderSigCount - 1
                            If CInt(lStoplss.GetValue(J)) = lRec Then
                                If nSignalSources = 0 Then
                                    sExistingSystemName = oSignals.UniqueId
                                Else
                                    sExistingSystemName = sNewAdvice.GetValue(J)
                                End If

                                oOrderExist = oTemp
                                ' Reset for each exiting match so a stop found for an earlier
                                ' order does not carry over.
                                sStopId = 0

                                'Find the stop id that we want the advice string for.
                                K = J
                                ' Walks back from the matching signal, taking the first one with
                                ' any bit of the 496 mask set; each pass tests index K then steps
                                ' down, and the walk ends once K is no longer above zero or a stop
                                ' is found.
                                Do
                                    If (CLng(lSystemSigs.GetValue(K)) And 496) <> 0 Then
                                        sStopId = CLng(lSystemSigs.GetValue(K))
                                    End If
                                    K = K - 1
                                Loop While K > 0 And sStopId = 0
                                Exit For
                            End If
                        Next
                    End If
                End If
            Next

            'set the date format
            If CPeriod.IsIntradayPeriodicity(oDP.Period.BasePeriodicity) = True Then sDateFormat = sDateFormat & " h:mm tt"
            'intra module advice 
            If sNewSystemName <> "" Then
                ' Recomputed for the new order; the existing-order section resets them again for
                ' its own order.
                bIsForex = False
                bChangeToEntry = False
                ' Despite its name, this only tests that the order has trade-plan legs; every leg
                ' read in this section depends on it.
                bIsOrderTypeMarket = Not oOrderNew.aoOrderTradePlan Is Nothing AndAlso oOrderNew.aoOrderTradePlan.Length > 0
                If bIsOrderTypeMarket Then
                    For J = 0 To oOrderNew.aoOrderTradePlan.Length - 1
                        ' True when any leg trades on a forex symbol; the loop stops at the first
                        ' one.
                        bIsForex = Not oOrderNew.aoOrderTradePlan(J).oTradeOnSymbolX Is Nothing AndAlso oOrderNew.aoOrderTradePlan(J).oTradeOnSymbolX.nSymbolType = EldeLin.enuSymbolType.enuSymbolTypeForex
                        If bIsForex Then
                            Exit For
                        End If
                    Next
                    ' Entry counts as at market when executed at market or when the first leg's
                    ' condition contains the market-open order text, compared without case; such
                    ' entries show the signal entry date.
                    bChangeToEntry = oOrderNew.nEntryExecution = EldeLin.enuOrderExecution.ExecutedAtMarket OrElse _
                                   InStr(oOrderNew.aoOrderTradePlan(0).sCondition, COrderUtils.OrderTypeToString(EldeLin.IOrder.enuOrderType.enuMarketOpen), CompareMethod.Text) > 0
                End If

                If oOrderNew.bLong Then
                    eNewSign = OSUtility.modSignals.enuSigSign.enuLong
                    ' Labels and values are built as two strings kept in step, one line in each
                    ' per field, starting with side and symbol.
                    sNewStrategyMessage = "LONG SIGNAL: " & vbCrLf
                    sNewAdviceText = oDP.Symbol & vbCrLf
                Else
                    eNewSign = OSUtility.modSignals.enuSigSign.enuShort
                    sNewStrategyMessage = "SHORT SIGNAL: " & vbCrLf
                    sNewAdviceText = oDP.Symbol & vbCrLf
                End If

                sNewStrategyMessage = sNewStrategyMessage & "Strategy:" & vbCrLf
                sNewAdviceText = sNewAdviceText & sNewSystemName & vbCrLf

                'show sig entry date if it is different from entry date
                If oOrderNew.nSigEntryRec <> oOrderNew.nEntryRec Then
                    sNewStrategyMessage = sNewStrategyMessage & "Signaled Entry Date:" & vbCrLf
                    sNewAdviceText = sNewAdviceText & Format(oDP.Date(oOrderNew.nSigEntryRec), sDateFormat) & vbCrLf
                End If

                ' Entry date and price lines are added only when the exit record is not before the
                ' entry record.
                If oOrderNew.nExitRec >= oOrderNew.nEntryRec Then
                    If bIsOrderTypeMarket Then
                        sNewStrategyMessage = sNewStrategyMessage & "Entry Date:" & vbCrLf
                    Else
                        sNewStrategyMessage = sNewStrategyMessage & "Signal Date:" & vbCrLf
                    End If
                    If bChangeToEntry Then
                        sNewAdviceText = sNewAdviceText & Format(oDP.Date(oOrderNew.nSigEntryRec), sDateFormat) & vbCrLf
                    Else
                        If Not oOrderNew.aoOrderTradePlan Is Nothing AndAlso oOrderNew.aoOrderTradePlan.Length > 0 Then
                            ' An unset first-leg date, which is the Date default, or a failed bid
                            ' or ask limit bit marks the entry unfilled; the existing-order
                            ' section repeats the same test.
                            If oOrderNew.aoOrderTradePlan(0).dDate = #12:00:00 AM# OrElse _
                                (oOrderNew.nEntryExecution And EldeLin.enuOrderExecutionBits.EXEC_LimitFailedBid) = EldeLin.enuOrderExecutionBits.EXEC_LimitFailedBid OrElse _
                                (oOrderNew.nEntryExecution And EldeLin.enuOrderExecutionBits.EXEC_LimitFailedAsk) = EldeLin.enuOrderExecutionBits.EXEC_LimitFailedAsk Then
                                sNewAdviceText = sNewAdviceText & "Not Filled" & vbCrLf
                                bCurrentlyTrading = True
                            Else
                                sNewAdviceText = sNewAdviceText & Format(oOrderNew.aoOrderTradePlan(0).dDate, sDateFormat) & vbCrLf
                            End If
                        Else
                            ' Without a trade plan, an entry record of zero or less means
                            ' unfilled.
                            If oOrderNew.nEntryRec <= 0 Then
                                sNewAdviceText = sNewAdviceText & "Not Filled" & vbCrLf
                                bCurrentlyTrading = True
                            Else
                                sNewAdviceText = sNewAdviceText & Format(oDP.Date(oOrderNew.nEntryRec), sDateFormat) & vbCrLf
                            End If
                        End If
                    End If

                    If Not bCurrentlyTrading Then
                        ' Forex shows the order's entry value rather than a leg price.
                        If bIsOrderTypeMarket AndAlso bIsForex = True Then
                            sNewStrategyMessage = sNewStrategyMessage & "Entry Value:" & vbCrLf
                            sNewAdviceText = sNewAdviceText & sCurrency & oOrderNew.fEntryValue & vbCrLf
                        ElseIf bIsOrderTypeMarket Then
                            sNewStrategyMessage = sNewStrategyMessage & "Entry Price:" & vbCrLf
                            sNewAdviceText = sNewAdviceText & sCurrency
                            If Not oOrderNew.aoOrderTradePlan Is Nothing AndAlso oOrderNew.aoOrderTradePlan.Length > 0 Then
                                ' Pair trading combines the first two legs into one spread value
                                ' using the pair weights at the signal entry record, so it reads a
                                ' second leg.
                                If oDP.IsPairTrader = True Then
                                    sNewAdviceText = sNewAdviceText & CUtility.CalculateSpreadValue( _
                                        oOrderNew.aoOrderTradePlan(0).fPrice, oOrderNew.aoOrderTradePlan(0 + 1).fPrice, _
                                        CType(oDP.PairWeight1(oOrderNew.nSigEntryRec), Single), CType(oDP.PairWeight2(oOrderNew.nSigEntryRec), Single), _
                                        oDP.SpreadOperation, CSng(oOrderNew.aoOrderTradePlan(0).dPriceFactor), CSng(oOrderNew.aoOrderTradePlan(0 + 1).dPriceFactor), _
                                        oDP.IsPairTrader).ToString
                                Else
                                    sNewAdviceText = sNewAdviceText & oOrderNew.aoOrderTradePlan(0).fPrice.ToString
                                End If
                            Else
                                ' No legs means no price, shown as 0.
                                sNewAdviceText = sNewAdviceText & "0"
                            End If
                            sNewAdviceText = sNewAdviceText & vbCrLf
                        End If
                    End If
                End If
            End If

            'existing - used to be oldadvice() Portion
            oSignals.VotedStatistics(nPeriodicity, nCompression, oStats)

            ' The existing-order section is skipped entirely when the new entry was not filled;
            ' oStats, filled just above by VotedStatistics, later decides through bMechanical
            ' whether the exit portion is written.
            If Not bCurrentlyTrading Then
                If sExistingSystemName <> "" AndAlso _
                    Not oOrderExist.aoOrderTradePlan Is Nothing AndAlso oOrderExist.aoOrderTradePlan.Length > 0 Then

                    ' Legs are always present here, because the condition above requires them.
                    bIsForex = False
                    bChangeToEntry = False
                    For J = 0 To oOrderExist.aoOrderTradePlan.Length - 1
                        bIsForex = Not oOrderExist.aoOrderTradePlan(J).oTradeOnSymbolX Is Nothing AndAlso oOrderExist.aoOrderTradePlan(J).oTradeOnSymbolX.nSymbolType = EldeLin.enuSymbolType.enuSymbolTypeForex
                        If bIsForex Then
                            Exit For
                        End If
                    Next
                    bChangeToEntry = oOrderExist.nEntryExecution = EldeLin.enuOrderExecution.ExecutedAtMarket OrElse _
                                    InStr(oOrderExist.aoOrderTradePlan(0).sCondition, COrderUtils.OrderTypeToString(EldeLin.IOrder.enuOrderType.enuMarketOpen), CompareMethod.Text) > 0

                    If oOrderExist.bLong Then
                        sExistingStrategyMessage = "LONG SIGNAL: " & vbCrLf
                        sExistingAdvice = oDP.Symbol & vbCrLf
                    Else
                        sExistingStrategyMessage = "SHORT SIGNAL: " & vbCrLf
                        sExistingAdvice = oDP.Symbol & vbCrLf
                    End If

                    sExistingStrategyMessage = sExistingStrategyMessage & "Strategy:" & vbCrLf
                    sExistingAdvice = sExistingAdvice & sExistingSystemName & vbCrLf

                    If oOrderExist.nSigEntryRec <> oOrderExist.nEntryRec Then
                        sExistingStrategyMessage = sExistingStrategyMessage & "Signal Date:" & vbCrLf
                        sExistingAdvice = sExistingAdvice & Format(oDP.Date(oOrderExist.nSigEntryRec), sDateFormat) & vbCrLf
                    End If

                    ' Always labeled as entry date here, while the new-order section chooses
                    ' between entry and signal wording.
                    sExistingStrategyMessage = sExistingStrategyMessage & "Entry Date:" & vbCrLf

                    ' Resets the flag for the existing order's own fill test.
                    bCurrentlyTrading = False

                    If bChangeToEntry Then
                        sExistingAdvice = sExistingAdvice & Format(oDP.Date(oOrderExist.nSigEntryRec), sDateFormat) & vbCrLf
                    Else
                        If Not oOrderExist.aoOrderTradePlan Is Nothing AndAlso oOrderExist.aoOrderTradePlan.Length > 0 Then
                            If oOrderExist.aoOrderTradePlan(0).dDate = #12:00:00 AM# OrElse _
                                (oOrderExist.nEntryExecution And EldeLin.enuOrderExecutionBits.EXEC_LimitFailedBid) = EldeLin.enuOrderExecutionBits.EXEC_LimitFailedBid OrElse _
                                (oOrderExist.nEntryExecution And EldeLin.enuOrderExecutionBits.EXEC_LimitFailedAsk) = EldeLin.enuOrderExecutionBits.EXEC_LimitFailedAsk Then
                                sExistingAdvice = sExistingAdvice & "Not Filled" & vbCrLf
                                bCurrentlyTrading = True
                            Else
                                sExistingAdvice = sExistingAdvice & Format(oOrderExist.aoOrderTradePlan(0).dDate, sDateFormat) & vbCrLf
                            End If
                        Else
                            If oOrderExist.nEntryRec <= 0 Then
                                sExistingAdvice = sExistingAdvice & "Not Filled" & vbCrLf
                                bCurrentlyTrading = True
                            Else
                                sExistingAdvice = sExistingAdvice & Format(oDP.Date(oOrderExist.nEntryRec), sDateFormat) & vbCrLf
                            End If
                        End If
                    End If

                    ' Unlike the new-order section, forex alone decides between entry value and
                    ' entry price.
                    If Not bCurrentlyTrading Then
                        If bIsForex Then
                            sExistingStrategyMessage = sExistingStrategyMessage & "Entry Value:" & vbCrLf
                            sExistingAdvice = sExistingAdvice & sCurrency & oOrderExist.fEntryValue & vbCrLf
                        Else
                            sExistingStrategyMessage = sExistingStrategyMessage & "Entry Price:" & vbCrLf
                            sExistingAdvice = sExistingAdvice & sCurrency
                            If Not oOrderExist.aoOrderTradePlan Is Nothing AndAlso oOrderExist.aoOrderTradePlan.Length > 0 Then
                                If oDP.IsPairTrader = True Then
                                    sExistingAdvice = sExistingAdvice & CUtility.CalculateSpreadValue( _
                                        oOrderExist.aoOrderTradePlan(0).fPrice, oOrderExist.aoOrderTradePlan(0 + 1).fPrice, _
                                        CType(oDP.PairWeight1(oOrderExist.nSigEntryRec), Single), CType(oDP.PairWeight2(oOrderExist.nSigEntryRec), Single), _
                                        oDP.SpreadOperation, CSng(oOrderExist.aoOrderTradePlan(0).dPriceFactor), CSng(oOrderExist.aoOrderTradePlan(0 + 1).dPriceFactor), _
                                        oDP.IsPairTrader).ToString
                                Else
                                    sExistingAdvice = sExistingAdvice & oOrderExist.aoOrderTradePlan(0).fPrice.ToString
                                End If
                            Else
                                sExistingAdvice = sExistingAdvice & "0"
                            End If
                            sExistingAdvice = sExistingAdvice & vbCrLf
                        End If
                    End If

                    'exit portion
                    If oStats.bMechanical Then
                        ' All bits of the 496 mask set means the position is still open, so a
                        ' status line replaces exit date, exit price and stop name.
                        If (sStopId And 496) = 496 Then
                            sExistingStrategyMessage = sExistingStrategyMessage & "Status:" & vbCrLf
                            sExistingAdvice = sExistingAdvice & "Currently trading." & vbCrLf
                        Else
                            sExistingStrategyMessage = sExistingStrategyMessage & "Exit Date:" & vbCrLf
                            If Not oOrderExist.aoOrderTradePlan Is Nothing AndAlso oOrderExist.aoOrderTradePlan.Length > 0 Then
                                ' The exit date comes from the last leg; without legs it falls
                                ' back to the exit record's date.
                                sExistingAdvice = sExistingAdvice & Format(oOrderExist.aoOrderTradePlan(oOrderExist.aoOrderTradePlan.Length - 1).dDate, sDateFormat) & vbCrLf
                            Else
                                sExistingAdvice = sExistingAdvice & Format(oDP.Date(oOrderExist.nExitRec), sDateFormat) & vbCrLf
                            End If
                            If bIsForex Then
                                sExistingStrategyMessage = sExistingStrategyMessage & "Exit Value:" & vbCrLf
                                sExistingAdvice = sExistingAdvice & sCurrency & oOrderExist.fExitValue & vbCrLf
                            Else
                                sExistingStrategyMessage = sExistingStrategyMessage & "Exit Price:" & vbCrLf
                                sExistingAdvice = sExistingAdvice & sCurrency
                                If Not oOrderExist.aoOrderTradePlan Is Nothing AndAlso oOrderExist.aoOrderTradePlan.Length > 0 Then
                                    If oDP.IsPairTrader = True Then
                                        ' The exit spread uses the last two legs, mirroring the
                                        ' first two used for entry.
                                        sExistingAdvice = sExistingAdvice & CUtility.CalculateSpreadValue( _
                                            oOrderExist.aoOrderTradePlan(oOrderExist.aoOrderTradePlan.Length - 2).fPrice, oOrderExist.aoOrderTradePlan(oOrderExist.aoOrderTradePlan.Length - 1).fPrice, _
                                            CType(oDP.PairWeight1(oOrderExist.nSigEntryRec), Single), CType(oDP.PairWeight2(oOrderExist.nSigEntryRec), Single), _
                                            oDP.SpreadOperation, CSng(oOrderExist.aoOrderTradePlan(oOrderExist.aoOrderTradePlan.Length - 2).dPriceFactor), CSng(oOrderExist.aoOrderTradePlan(oOrderExist.aoOrderTradePlan.Length - 1).dPriceFactor), _
                                            oDP.IsPairTrader).ToString
                                    Else
                                        sExistingAdvice = sExistingAdvice & oOrderExist.aoOrderTradePlan(oOrderExist.aoOrderTradePlan.Length - 1).fPrice.ToString
                                    End If
                                Else
                                    sExistingAdvice = sExistingAdvice & "0"
                                End If
                                sExistingAdvice = sExistingAdvice & vbCrLf
                            End If

                            sExistingStrategyMessage = sExistingStrategyMessage & "Stop Name:" & vbCrLf
                            ' The stop name comes from the bits found in the backward walk, where
                            ' sStopId stays 0 if none was found.
                            sExistingAdvice = sExistingAdvice & Trim(modSignals.SigExitName(sStopId)) & " Stop" & vbCrLf
                        End If

                        ' The prefix attaches to whichever label comes next: "Current Margin:" for
                        ' forex, otherwise "Current Gain:" or "Current Loss:".
                        If (sStopId And 496) = 496 Then
                            sExistingStrategyMessage = sExistingStrategyMessage & "Current "
                        End If

                        If bIsForex Then
                            sExistingStrategyMessage = sExistingStrategyMessage & "Margin:" & vbCrLf
                            ' Margin is computed from the trade plan and symbol, country and
                            ' exchange, and shown as a Single.
                            sExistingAdvice = sExistingAdvice & sCurrency & CType(CTradeStats.Margin(oOrderExist.aoOrderTradePlan, 1, oDP.Symbol, oDP.Country, oDP.Exchange), Single) & vbCrLf
                        End If

                        Dim sProfitPercentValue As Single
                        ' This first percent excludes commission and slippage; its sign picks the
                        ' label and its absolute value is shown, so -0.0345 gives "Loss:" and
                        ' "3.45% (".
                        sProfitPercentValue = COrders.CalculateProfitPercentUnWeighted(oOrderExist, oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType, oDP.ProfitData.PriceFactor, CType(oOrderExist.fMargin, Double), False)

                        sExistingStrategyMessage = sExistingStrategyMessage & CStr(IIf(sProfitPercentValue >= 0, "Gain:", "Loss:")) & vbCrLf
                        sExistingAdvice = sExistingAdvice & Format(Math.Abs(sProfitPercentValue), "0.00%") & " ("

                        ' The True argument includes commission and slippage, and this value keeps
                        ' its sign inside the parentheses.
                        sProfitPercentValue = COrders.CalculateProfitPercentUnWeighted(oOrderExist, oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType, oDP.ProfitData.PriceFactor, CType(oOrderExist.fMargin, Double), True)

                        sExistingAdvice = sExistingAdvice & Format(sProfitPercentValue, "0.00%") & " with commission and slippage)" & vbCrLf

                        ' Weighted figures are added only when LargestInvestment returns different
                        ' values for its True and False modes.
                        If COrders.LargestInvestment(oOrderExist.aoOrderTradePlan, True) <> COrders.LargestInvestment(oOrderExist.aoOrderTradePlan, False) Then
                            sProfitPercentValue = COrders.CalculateProfitPercent(oOrderExist, oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType, oDP.ProfitData.PriceFactor, CType(oOrderExist.fMargin, Double), False)
                            sExistingStrategyMessage = sExistingStrategyMessage & CStr(IIf(sProfitPercentValue >= 0, "Gain (weighted):", "Loss (weighted):"))
                            sExistingAdvice = sExistingAdvice & Format(Math.Abs(sProfitPercentValue), "0.00%") & " ("

                            sProfitPercentValue = COrders.CalculateProfitPercent(oOrderExist, oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType, oDP.ProfitData.PriceFactor, CType(oOrderExist.fMargin, Double), True)
                            sExistingAdvice = sExistingAdvice & Format(sProfitPercentValue, "0.00%") & " with commission and slippage)"
                        End If

                    End If
                    'end of exit portion
                End If
            End If

            ' Advice strings are always built, but the form appears only when bShowForm is set and
            ' at least one side produced a strategy name.
            If (sNewSystemName <> "" Or sExistingSystemName <> "") And bShowForm Then
                Dim oForm As frmVotingAdvisor

                If sNewSystemName <> "" And sExistingSystemName <> "" Then
                    ' Both sides share one form, separated by blank lines.
                    sNewStrategyMessage3 = sNewStrategyMessage & vbCrLf & vbCrLf & vbCrLf & sExistingStrategyMessage
                    sNewStrategyMessage4 = sNewAdviceText & vbCrLf & vbCrLf & vbCrLf & sExistingAdvice
                ElseIf sNewSystemName <> "" And sExistingSystemName = "" Then
                    sNewStrategyMessage3 = sNewStrategyMessage
                    sNewStrategyMessage4 = sNewAdviceText
                ElseIf sNewSystemName = "" And sExistingSystemName <> "" Then
                    sNewStrategyMessage3 = sExistingStrategyMessage
                    sNewStrategyMessage4 = sExistingAdvice
                End If

                Dim sCaption As String
                sCaption = "Advisor for " & Format(oDP.Date(lRec), sDateFormat)

                ' oOrderNew or oOrderExist stays Nothing when its side did not match.
                oForm = New frmVotingAdvisor(sCaption, sNewStrategyMessage3 _
                                             , sNewStrategyMessage4,
                                             eNewSign, nNewIntraModuleFlags, oOrderNew, oOrderExist, oDP, sCurrency)

                ' ShowDialog blocks until the form closes, after which it is disposed.
                CType(oForm, System.Windows.Forms.Form).ShowDialog()
                CType(oForm, System.Windows.Forms.Form).Dispose()
            End If

            ' Flags of the last order open at lRec, or 0 when none was.
            DoAdvisor = nNewIntraModuleFlags

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            ' Only exceptions accepted by FilterNativeException are caught; they are logged and
            ' the function returns 0, as it was never assigned.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Hands each order to the strategy named by its sSource, which plots only the records that
    ''' order spans; orders whose source matches no strategy are skipped. Each call uses the order's
    ''' own range rather than nStartRec and nNumRec.
    ''' </summary>
    Private Sub PlotOrders(ByVal sUniqueID As String, ByVal sName As String, ByVal oDP As EldeLin.CNSDPBase, _
                            ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short, _
                            ByVal nStartRec As Integer, ByVal nNumRec As Integer, _
                            ByVal oSymbol As EldeLin.INSSymbol, ByVal oResult As EldeLin.CVotingResultBase, _
                            ByVal oSignals As EldeLin.CVotingSignalsBase, ByVal oPlot As EldeLin.CSystemPlotExBase, _
                            ByVal oDisplaySettings As EldeLin.INSDisplaySettings, ByRef tSettings As EldeLin.TypeAnalyzeSettings)

        Dim oStrategy As EldeLin.CStrategyBlockBase
        Dim aoOrders() As EldeLin.COrderStrategy

        Dim nOrderCount As Integer

        nOrderCount = CType(oSignals, EldeLin.CVoteLineBase).GetOrders(nPeriodicity, nCompression, aoOrders)
        If nOrderCount <> 0 Then
            For I As Integer = 0 To nOrderCount - 1
                oStrategy = GetStrategyByUniqueId(aoOrders(I).sSource)
                If Not oStrategy Is Nothing Then
                    ' The count runs from signal entry to exit inclusive; example: records 20 to
                    ' 25 give 6.
                    oStrategy.Plot(sUniqueID, sName, oDP, nPeriodicity, nCompression, _
                                    aoOrders(I).nSigEntryRec, aoOrders(I).nExitRec - aoOrders(I).nSigEntryRec + 1, _
                                    oSymbol, oResult, oSignals, oPlot, oDisplaySettings, tSettings)
                End If
            Next
        End If
    End Sub


    ''' <summary>
    ''' Looks for current stops only through the last order in the array, delegating to the strategy
    ''' that produced it, which fills oStopInfo.
    ''' </summary>
    Private Sub GetActiveStops(ByVal sUniqueID As String, ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CVotingSignalsBase, ByVal oResult As EldeLin.CVotingResultBase, ByRef tSettings As EldeLin.TypeAnalyzeSettings, ByVal oStopInfo As EldeLin.CStopInfoBase)
        Dim oStrategy As EldeLin.CStrategyBlockBase
        Dim aoOrders() As EldeLin.COrderStrategy

        Dim oStrategySignals As EldeLin.CVotingSignalsBase
        Dim nOrderCount As Integer

        ' Orders are taken for the data package's own periodicity and compression.
        nOrderCount = CType(oSignals, EldeLin.CVoteLineBase).GetOrders(oDP.Periodicity, oDP.Compression, aoOrders)

        If nOrderCount <> 0 Then
            'Just check the last order for any active stops
            With aoOrders(aoOrders.Length - 1)

                'only current record will have a stop (mechanical tstats get confused otherwise)
                If .nExitRec = oDP.NumRec - 1 Then
                    ' The source strategy is queried with its own child signals, looked up from
                    ' the voting signals by its UniqueID.
                    oStrategy = GetStrategyByUniqueId(.sSource)
                    If Not oStrategy Is Nothing Then
                        oStrategySignals = oSignals.GetSignals(oStrategy.UniqueID)
                        oStrategy.GetCurrentStops(sUniqueID, oDP, oStrategySignals, oResult, tSettings, oStopInfo)
                    End If
                End If
            End With

        End If
    End Sub

    ''' <summary>
    ''' Picks the chart template: the order's source strategy when the voting signals have children
    ''' and that strategy is loaded, else the strategy keyed by the voting signals' own UniqueID,
    ''' else an empty string.
    ''' </summary>
    Private Function StrategyTemplate(ByVal oSignals As EldeLin.CVotingSignalsBase, ByVal oOrder As EldeLin.COrderStrategy) As String
        If oSignals.NumChildSignals > 0 AndAlso StrategyLoaded(oOrder.sSource) Then
            StrategyTemplate = Strategy(oOrder.sSource).ChartTemplate
        ElseIf oSignals.UniqueID.Length > 0 Then
            StrategyTemplate = Strategy(oSignals.UniqueID).ChartTemplate
        Else
            StrategyTemplate = ""
        End If
    End Function

#Region "CStrategyManager Collection Properties"

    ''' <summary>
    ''' Reads the shared mcolPeriods by position; if an exception is caught and logged, the property
    ''' returns Nothing.
    ''' </summary>
    Public ReadOnly Property Period(ByVal nIndex As Integer) As OSUtility.CPeriod Implements OSUtility.IStrategyManager.Period
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Period = mcolPeriods.GetByIndex(nIndex)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property Period(ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short) As OSUtility.CPeriod Implements OSUtility.IStrategyManager.Period
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Dim sKey As OSUtility.CPeriod

                ' A fresh CPeriod is used as the key, so the lookup depends on how mcolPeriods
                ' compares CPeriod keys, not on object identity.
                sKey = New OSUtility.CPeriod(nPeriodicity, nCompression)
                If mcolPeriods.ContainsKey(sKey) Then
                    Period = mcolPeriods.Item(sKey)
                Else
                    ' A missing timeframe gives Nothing rather than an error.
                    Period = Nothing
                End If
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Function IsTimeframeEnabled(ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short) As Boolean Implements OSUtility.IStrategyManager.IsTimeframeEnabled
        Dim sNativeInfo As String = String.Empty
        Try
            ' A timeframe counts as enabled exactly when mcolPeriods holds it.
            IsTimeframeEnabled = mcolPeriods.ContainsKey(New OSUtility.CPeriod(nPeriodicity, nCompression))
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    Public Sub PCArrays(ByRef anPeriods() As EldeLin.enuPeriodicity, ByRef anCompressions() As Short) Implements OSUtility.IStrategyManager.PCArrays
        Dim sNativeInfo As String = String.Empty
        Dim oPeriod As OSUtility.CPeriod
        Dim nCount As Integer
        Try
            ' Both arrays grow by one per period, so they stay the same length and index n
            ' describes the same period; with no periods the caller's arrays are left as passed.
            For Each oPeriod In mcolPeriods.Values
                ReDim Preserve anPeriods(nCount), anCompressions(nCount)
                anPeriods(nCount) = oPeriod.Periodicity
                anCompressions(nCount) = oPeriod.Compression
                nCount = nCount + 1
            Next
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

#End Region
End Class
