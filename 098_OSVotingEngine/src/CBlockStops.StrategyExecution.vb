' Filters entries, prices exits and manages re-entries for the CBlockStops strategy block.
' IsValidEntry gates a proposed entry by the allowed trade direction and by an optional intraday
' window on minute bars. CalcExitOrder fills a COrderStrategy with the exit price, date and
' records for the configured execution mode, then rewrites the bar flags in the signal array.
' PrepareReEntryExecution either loads re-entry parameters or searches for them through
' OptimizeReEntry, whose ReEntryOptimizator callback writes each trial set into
' mtReEntryExecution.afOptParam. ApplyReEntryRules later reads that same afOptParam array to
' decide whether, and in which direction, to re-enter after an exit.
Imports EldeLin
Imports OSUtility
Imports OSUtility.modProfit
Imports OSUtility.COptimizator

Partial Public Class CBlockStops
    Inherits EldeLin.CStrategyBlockBase


#Region " Declarations "

#End Region
#Region " Trading Strategy Rules "

#End Region
#Region " Strategy Execution "

#Region " Strategy Execution : Entry Orders "

    ''' <summary>
    ''' Returns True when entries are not in use. Otherwise the direction must be allowed, and on
    ''' minute bars the bar time must fall inside the window set by nMinsAfterOpen and
    ''' nMinsBeforeClose. Example: session open 09:30 with 15 minutes after open gives 09:45, and
    ''' close 16:00 with 10 minutes before close gives 15:50, so a bar at 09:40 is rejected and one
    ''' at 15:50 is accepted. The ByRef parameters are only read.
    ''' </summary>
    Private Function IsValidEntry(ByVal bLong As Boolean, _
                                  ByVal nEntryRec As Integer, _
                                  ByVal oDP As EldeLin.CNSDPBase, _
                                  ByRef adDate() As Date, _
                                  ByRef oTP As INSTradePeriodPC, _
                                  ByRef nMinsAfterOpen As Integer, _
                                  ByRef nMinsBeforeClose As Integer) As Boolean

        ' A bound that is never set stays at the extreme date value, so it cannot exclude any bar.
        Dim dEarliestEntry As Date = Date.MinValue
        Dim dLatestEntry As Date = Date.MaxValue

        If Not mbUseEntries Then
            Return True
        End If
        ' enuBoth admits either side, enuLongs admits only long entries and enuShorts admits only
        ' short entries. Any other setting rejects every entry.
        If Not ((bLong AndAlso (mtEntryExecution.mnEnterTrades = CBlockStops.enumEnterTrades.enuBoth Or Me.mtEntryExecution.mnEnterTrades = CBlockStops.enumEnterTrades.enuLongs)) Or _
                (Not bLong AndAlso (mtEntryExecution.mnEnterTrades = CBlockStops.enumEnterTrades.enuBoth Or Me.mtEntryExecution.mnEnterTrades = CBlockStops.enumEnterTrades.enuShorts))) Then
            Return False
        End If
        ' Only minute bars have a session-relative window, so daily or other periodicities pass
        ' once the direction check succeeds.
        If oDP.Periodicity <> enuPeriodicity.enuPeriodMinutes Then
            Return True
        End If
        ' A zero offset switches off its own bound. When both offsets are zero, no time check is
        ' done.
        If nMinsAfterOpen <> 0 Or nMinsBeforeClose <> 0 Then
            If nMinsAfterOpen <> 0 Then
                dEarliestEntry = oTP.MakeOpenDate(adDate(nEntryRec))
                dEarliestEntry = dEarliestEntry.AddMinutes(CDbl(nMinsAfterOpen))
            End If
            If nMinsBeforeClose <> 0 Then
                dLatestEntry = oTP.MakeCloseDate(adDate(nEntryRec))
                ' A negative minute count moves the latest allowed time back from the session
                ' close of the bar's own date.
                dLatestEntry = dLatestEntry.AddMinutes(-nMinsBeforeClose)
            End If
            ' Both bounds are inclusive, so a bar exactly at the earliest or latest time is
            ' accepted.
            Return (adDate(nEntryRec) >= dEarliestEntry) And (adDate(nEntryRec) <= dLatestEntry)
        Else
            Return True
        End If

    End Function

#End Region
#Region " Strategy Execution : Exit Orders "

    ''' <summary>
    ''' Returns True when the exit fires and stores its price, date and pair prices in oOrder. With
    ''' anSig Nothing, the function only prices the exit, and it is called that way recursively.
    ''' With anSig given, it also clears the flags of intervening bars, marks the exit bar, and
    ''' records the exit masks and exchange rate on the order. For calculated periods, prices come
    ''' from a base-timeframe series oDPC indexed by nX* records, while nExitRec stays in oDP's
    ''' record space.
    ''' </summary>
    Private Function CalcExitOrder(ByVal bLong As Boolean, _
                                   ByVal nExecution As enumExitExecution, _
                                   ByVal oDP As CNSDPBase, _
                                   ByVal anSig() As Integer, _
                                   ByVal nRec As Integer, _
                                   ByVal nEnd As Integer, _
                                   ByVal nSigRec As Integer, _
                                   ByVal bEndOfData As Boolean, _
                                   ByRef fLossLevel As Single, _
                                   ByRef sLossStop As String, _
                                   ByRef fProfitLevel As Single, _
                                   ByRef sProfitStop As String, _
                                   ByVal asStops() As String, _
                                   ByVal afStopLevels() As Single, _
                                   ByVal abStopActive() As Boolean, _
                                   ByRef nExitRec As Integer, _
                                   ByRef oOrder As COrderStrategy) As Boolean

        ' Both masks are used as fixed bit patterns. nKeepBarMask includes every bit of
        ' nExitSignalMask, so the bits tested at nEnd survive the clearing of intervening bars.
        Const nExitSignalMask As Integer = &H1F0
        Const nKeepBarMask As Integer = &HF01F0
        Dim nNSEnd As Integer, nNSSigRec As Integer
        Dim nXRec As Integer, nXEnd As Integer, nXSigRec As Integer, nBase As Integer
        Dim dDate As Date, dSigDate As Date
        Dim fExitLevel As Single
        Dim oDPC As CNSDPBase
        Dim bExit As Boolean
        Dim nExec As enumExitExecution
        Dim nActualExitRec As Integer

        ' For a calculated period, each record of oDP must be mapped by date onto the confirmation
        ' series before prices can be read.
        If oDP.Period.Calculated Then
            'Per Calculated
            Dim oDPB As COTDPBase = CType(oDP, COTDPBase)
            ' The exit is evaluated only when nRec equals the record returned for its date and
            ' that record is not nEnd. Otherwise the function returns False, unless this is the
            ' end of data.
            nNSEnd = CStrategyBlockUtils.MoveRecordToLastOfSameDate(oDPB, nRec)
            If nRec < nNSEnd OrElse nNSEnd = nEnd Then
                If Not bEndOfData Then
                    Return False
                End If
            End If
            ' The confirmation series is requested at the period's base periodicity and
            ' compression. Without it, no exit can be priced.
            oDPC = oDP.GetDP(enuDPConfirmation.enuDPConfirmationTimeFrame, oDP.Period.BasePeriodicity, oDP.Period.BaseCompression)
            If oDPC Is Nothing Then Return False
            nNSSigRec = CStrategyBlockUtils.MoveRecordToLastOfSameDate(oDPB, nSigRec)
            If nNSSigRec < 0 Then Return False

            ' The signal record is first moved to its date's returned record, then located in oDPC
            ' by that record's close date.
            dSigDate = oDP.CloseDate(nNSSigRec)

            nXSigRec = oDPC.FindRecordByDate(dSigDate)
            If nXSigRec < 0 Then Return False
            If nXSigRec > oDPC.NumRec - 1 Then Return False

            ' The current and final records are mapped the same way, by close date. Any lookup
            ' that fails (a negative result) aborts without an exit.
            dDate = oDP.CloseDate(nRec)
            nXRec = oDPC.FindRecordByDate(dDate)

            dDate = oDP.CloseDate(nEnd)
            nXEnd = oDPC.FindRecordByDate(dDate)

            If nXRec < 0 Then Return False
            If nXSigRec < 0 Then Return False
            If nXEnd < 0 Then Return False

            ' In calculated periods a top-level call always runs the market-on-open branch, which
            ' re-calls this function with anSig Nothing so the requested mode is priced. Example:
            ' the mode is enuMarketOnClose, so nExec becomes enuMarketOnOpen. The recursion then
            ' prices the close of nXSigRec and returns nSigRec as the exit record.
            If anSig Is Nothing Then
                nExec = nExecution
            Else
                nExec = enumExitExecution.enuMarketOnOpen
            End If
        Else
            'Per Regular
            oDPC = oDP
            nXRec = nRec
            nXEnd = nEnd
            nXSigRec = nSigRec
            nExec = nExecution
        End If

        ' At end of data nothing is priced here, because the end-of-data block below sets the exit
        ' price and record.
        If bEndOfData = False Then
            With oDPC
                Select Case nExec
                    Case enumExitExecution.enuMarketOnClose
                        ' Market-on-close and reversal exits are identical here: they fill at the
                        ' signal bar's close and the exit record is the signal record itself.
                        oOrder.fExitValue = .[Close](nXSigRec)
                        oOrder.dExitDate = .[Date](nXSigRec)
                        oOrder.fExitPairPrice1 = .PairPrice1(enuPrice.enuClose, .[Date](nXSigRec))
                        oOrder.fExitPairPrice2 = .PairPrice2(enuPrice.enuClose, .[Date](nXSigRec))
                        nBase = CInt(modSignals.SIG_ORDER_MARKETONCLOSE)
                        nExitRec = nSigRec
                        bExit = True
                    Case enumExitExecution.enuMarketReversal
                        oOrder.fExitValue = .[Close](nXSigRec)
                        oOrder.dExitDate = .[Date](nXSigRec)
                        oOrder.fExitPairPrice1 = .PairPrice1(enuPrice.enuClose, .[Date](nXSigRec))
                        oOrder.fExitPairPrice2 = .PairPrice2(enuPrice.enuClose, .[Date](nXSigRec))
                        nBase = CInt(modSignals.SIG_ORDER_MARKETONCLOSE)
                        nExitRec = nSigRec
                        bExit = True
                    ' A next bar must exist, because the exit is recorded on nRec + 1 while it is
                    ' priced at the signal bar's close. In calculated periods the base record
                    ' after the signal must also exist, or no exit is made.
                    Case enumExitExecution.enuMarketOnCloseThruStop
                        If nRec + 1 <= nEnd Then
                            nExitRec = nRec + 1
                            nBase = CInt(modSignals.SIG_ORDER_MARKETONCLOSE)
                            If oDP.Period.Calculated Then
                                nActualExitRec = nXSigRec + 1
                                If nActualExitRec < 0 OrElse nActualExitRec >= oDPC.NumRec Then
                                    Return False
                                End If
                            Else
                                nActualExitRec = nExitRec
                            End If
                            oOrder.fExitValue = .[Close](nXSigRec)
                            oOrder.dExitDate = .[Date](nXSigRec)
                            oOrder.fExitPairPrice1 = .PairPrice1(enuPrice.enuClose, .[Date](nXSigRec))
                            oOrder.fExitPairPrice2 = .PairPrice2(enuPrice.enuClose, .[Date](nXSigRec))
                            bExit = True
                        End If
                    ' Exits at the open of the bar after nRec, so there must be a record before or
                    ' at nEnd for it.
                    Case enumExitExecution.enuMarketOnOpen
                        If nRec + 1 <= nEnd Then
                            nExitRec = nRec + 1
                            nBase = CInt(modSignals.SIG_ORDER_MARKETONOPEN)
                            If oDP.Period.Calculated Then
                                ' Only a true market-on-open request uses the open of the base
                                ' record following the signal. Every other requested mode is
                                ' routed through the recursive pricing call.
                                If nExecution = enumExitExecution.enuMarketOnOpen Then
                                    nActualExitRec = nXSigRec + 1
                                    If nActualExitRec < 0 OrElse nActualExitRec >= oDPC.NumRec Then
                                        Return False
                                    End If
                                    oOrder.fExitValue = .[Open](nActualExitRec)
                                    oOrder.dExitDate = .[Date](nActualExitRec)
                                    oOrder.fExitPairPrice1 = .PairPrice1(enuPrice.enuOpen, .[Date](nActualExitRec))
                                    oOrder.fExitPairPrice2 = .PairPrice2(enuPrice.enuOpen, .[Date](nActualExitRec))
                                Else
                                    ' The recursion writes its exit record into nActualExitRec and
                                    ' fills oOrder's prices. A False result means the requested
                                    ' mode could not be priced, so no exit is made.
                                    If CalcExitOrder(bLong, nExecution, oDP, Nothing, nRec, nEnd, nSigRec, bEndOfData, fLossLevel, sLossStop, fProfitLevel, sProfitStop, asStops, afStopLevels, abStopActive, nActualExitRec, oOrder) = False Then
                                        Return False
                                    End If
                                    ' Close-based modes exit on the signal record, so that record
                                    ' replaces nRec + 1. The other modes keep nRec + 1.
                                    If nExecution = enumExitExecution.enuMarketReversal OrElse nExecution = enumExitExecution.enuMarketOnClose Then
                                        nExitRec = nActualExitRec
                                    End If
                                End If
                            Else
                                nActualExitRec = nExitRec
                                oOrder.fExitValue = .[Open](nActualExitRec)
                                oOrder.dExitDate = .[Date](nActualExitRec)
                                oOrder.fExitPairPrice1 = .PairPrice1(enuPrice.enuOpen, .[Date](nActualExitRec))
                                oOrder.fExitPairPrice2 = .PairPrice2(enuPrice.enuOpen, .[Date](nActualExitRec))
                            End If
                            bExit = True
                        End If
                    ' The loss stop is checked first. The profit side is tried only if the loss
                    ' side did not exit, so when both could fill on the same bar, the loss stop
                    ' wins.
                    Case enumExitExecution.enuStopMarket
                        If sLossStop.Length <> 0 Or sProfitStop.Length <> 0 Then
                            If sLossStop.Length > 0 Then
                                If fLossLevel > 0 Then
                                    ' The order side is the opposite of the position, and the fill
                                    ' is tested against oDP's own open, high and low at nRec. In
                                    ' regular periods the exit fills at fExitLevel on nRec. In
                                    ' calculated periods it fills at the open of the next base
                                    ' record.
                                    bExit = CheckStopMarketOrder(Not bLong, fLossLevel, oDP.[Open](nRec), oDP.High(nRec), oDP.Low(nRec), fExitLevel)
                                    If bExit Then
                                        nBase = CInt(modSignals.SIG_ORDER_STOPMARKET)
                                        If oDP.Period.Calculated Then
                                            nActualExitRec = nXRec + 1
                                            If nActualExitRec < 0 Then
                                                Return False
                                            End If
                                            If nActualExitRec >= oDPC.NumRec Then
                                                Return False
                                            End If
                                            oOrder.fExitValue = .[Open](nActualExitRec)
                                            oOrder.dExitDate = .[Date](nActualExitRec)
                                        Else
                                            nExitRec = nRec
                                            oOrder.fExitValue = fExitLevel
                                            oOrder.dExitDate = .[Date](nExitRec)
                                        End If
                                    End If
                                Else
                                    'Worst than next bar open
                                    If nRec + 1 <= nEnd Then
                                        nExitRec = nRec + 1
                                        nBase = CInt(modSignals.SIG_ORDER_MARKETONOPEN)
                                        If oDP.Period.Calculated Then
                                            nActualExitRec = nXRec + 1
                                            If nActualExitRec < 0 OrElse nActualExitRec >= oDPC.NumRec Then
                                                Return False
                                            End If
                                        Else
                                            nActualExitRec = nExitRec
                                        End If
                                        oOrder.fExitValue = .[Open](nActualExitRec)
                                        oOrder.dExitDate = .[Date](nActualExitRec)
                                        oOrder.fExitPairPrice1 = .PairPrice1(enuPrice.enuOpen, .[Date](nActualExitRec))
                                        oOrder.fExitPairPrice2 = .PairPrice2(enuPrice.enuOpen, .[Date](nActualExitRec))
                                        bExit = True
                                    End If
                                End If
                            End If
                            ' Uses And rather than AndAlso, so both conditions are evaluated. The
                            ' profit side runs only when a profit stop is named and no loss exit
                            ' happened.
                            If sProfitStop.Length > 0 And bExit = False Then
                                If fProfitLevel > 0 Then
                                    ' The profit level is tested as a limit order on the exit
                                    ' side, and a fill is tagged with the same stop-market base
                                    ' code as the loss stop.
                                    bExit = CheckLimitOrder(Not bLong, fProfitLevel, oDP.[Open](nRec), oDP.High(nRec), oDP.Low(nRec), fExitLevel)
                                    If bExit Then
                                        nBase = CInt(modSignals.SIG_ORDER_STOPMARKET)
                                        If oDP.Period.Calculated Then
                                            nActualExitRec = nXRec + 1
                                            If nActualExitRec < 0 Then
                                                Return False
                                            End If
                                            If nActualExitRec >= oDPC.NumRec Then
                                                Return False
                                            End If
                                            oOrder.fExitValue = .[Open](nActualExitRec)
                                            oOrder.dExitDate = .[Date](nActualExitRec)
                                        Else
                                            nExitRec = nRec
                                            oOrder.fExitValue = fExitLevel
                                            oOrder.dExitDate = .[Date](nExitRec)
                                        End If
                                    End If
                                Else
                                    'Worst than next bar open
                                    If nRec + 1 <= nEnd Then
                                        nExitRec = nRec + 1
                                        nBase = CInt(modSignals.SIG_ORDER_MARKETONOPEN)
                                        If oDP.Period.Calculated Then
                                            nActualExitRec = nXRec + 1
                                            If nActualExitRec < 0 OrElse nActualExitRec >= oDPC.NumRec Then
                                                Return False
                                            End If
                                        Else
                                            nActualExitRec = nExitRec
                                        End If
                                        oOrder.fExitValue = .[Open](nActualExitRec)
                                        oOrder.dExitDate = .[Date](nActualExitRec)
                                        oOrder.fExitPairPrice1 = .PairPrice1(enuPrice.enuOpen, .[Date](nActualExitRec))
                                        oOrder.fExitPairPrice2 = .PairPrice2(enuPrice.enuOpen, .[Date](nActualExitRec))
                                        bExit = True
                                    End If
                                End If
                            End If

                        End If
                    ' Any other execution mode produces no exit and leaves the order unchanged.
                    Case Else
                        Return False
                End Select
            End With
        End If
        ' In the recursive pricing call the signal array is absent, so the result is returned
        ' without touching any flags.
        If anSig Is Nothing Then
            Return bExit
        Else
            ' When the trade stays open at the last record, or data ends, a non-empty set of stop
            ' names, levels and active flags is attached to the order.
            If Not bExit OrElse bEndOfData Then
                If nRec >= nEnd Then
                    If asStops IsNot Nothing Then
                        If asStops.Length > 0 Then
                            oOrder.asStops = asStops
                            oOrder.afStopLevels = afStopLevels
                            oOrder.abStopActive = abStopActive
                        End If
                    End If
                End If
            End If

            ' End of data always closes the trade at the close of the last mapped record. This
            ' overrides any price set above and moves the exit record to nEnd.
            If bEndOfData Then
                nExitRec = nEnd
                nBase = CInt(modSignals.SIG_ORDER_ENDOFDATA)
                oOrder.fExitValue = oDPC.Close(nXEnd)
                oOrder.dExitDate = oDPC.[Date](nXEnd)
                oOrder.fExitPairPrice1 = oDPC.PairPrice1(enuPrice.enuClose, oDPC.[Date](nXEnd))
                oOrder.fExitPairPrice2 = oDPC.PairPrice2(enuPrice.enuClose, oDPC.[Date](nXEnd))
            End If

            ' Only when every bit of nExitSignalMask is set at nEnd are those bits added to the
            ' execution code and the entry flag swapped for the matching exit flag.
            If (anSig(nEnd) And nExitSignalMask) = nExitSignalMask Then
                nBase = nBase Or nExitSignalMask
                If anSig(nEnd) And modSignals.SIG_LONG Then
                    anSig(nEnd) = anSig(nEnd) And Not CInt(modSignals.SIG_LONG)
                    anSig(nEnd) = anSig(nEnd) Or modSignals.SIG_XLONG 'This prevents the re-entry of the current trade!
                ElseIf anSig(nEnd) And modSignals.SIG_SHORT Then
                    anSig(nEnd) = anSig(nEnd) And Not CInt(modSignals.SIG_SHORT)
                    anSig(nEnd) = anSig(nEnd) Or modSignals.SIG_XSHORT 'This prevents the re-entry of the current trade!
                End If
            ElseIf bExit = False And bEndOfData Then
                If anSig(nEnd) And modSignals.SIG_LONG Then
                    anSig(nEnd) = anSig(nEnd) And Not CInt(modSignals.SIG_LONG)
                ElseIf anSig(nEnd) And modSignals.SIG_SHORT Then
                    anSig(nEnd) = anSig(nEnd) And Not CInt(modSignals.SIG_SHORT)
                End If
            End If


            If bExit OrElse bEndOfData Then
                ' When the order's entry is not on the signal record, bars nSigRec through
                ' nExitRec - 1 lose every bit outside nKeepBarMask. Example: signal 10, exit 12
                ' clears the other bits on bars 10 and 11.
                If oOrder.nSigEntryRec <> nSigRec Then
                    For i As Integer = nSigRec To nExitRec - 1
                        anSig(i) = anSig(i) And nKeepBarMask
                    Next
                End If
                oOrder.nSigExitRec = nSigRec
                oOrder.dSigExitDate = oDP.Date(nSigRec)
                ' Read after the clearing loop, so when that loop ran and the signal precedes the
                ' exit record, this mask is the already-cleared value.
                oOrder.nSigExitMask = anSig(nSigRec)
                oOrder.nExitRec = nExitRec
                oOrder.nExitExecution = nBase
                If bLong Then
                    ' The exit bar gets the side-specific exit flag plus the execution code, and
                    ' the combined mask is then copied onto the order.
                    anSig(nExitRec) = anSig(nExitRec) Or (CInt(modSignals.SIG_ORDER_EXIT_LONG) Or nBase)
                Else
                    anSig(nExitRec) = anSig(nExitRec) Or (CInt(modSignals.SIG_ORDER_EXIT_SHORT) Or nBase)
                End If
                oOrder.nExitMask = anSig(nExitRec)
                ' The exchange rate is set at the exit record with the exit price and then read
                ' back as a Single.
                oDPC.ProfitData.SetExchangeRate(nExitRec, oOrder.fExitValue)
                oOrder.fExitExchangeRate = CSng(oDPC.ProfitData.ExchangeRate)
            End If
            Return bExit
        End If

    End Function


#End Region
#Region " Strategy Execution : Re-Entry Orders "

    ''' <summary>
    ''' Returns False at once when re-entry is switched off. Otherwise it returns the incoming
    ''' bOptimize, which is raised to True if the optimizer reports success. When optimization is
    ''' enabled, a stored result is reused unless optimizing is forced or loading fails. In either
    ''' of those cases the back-test window is searched and the result saved. Without optimization,
    ''' or with an empty back-test window, the defaults are copied into afOptParam, which is the
    ''' array ApplyReEntryRules reads.
    ''' </summary>
    Private Function PrepareReEntryExecution(ByVal oDP As CNSDPBase, _
                                             ByVal oSymbol As INSSymbol, _
                                             ByVal oResult As CVotingResultBase, _
                                             ByVal tSettings As TypeAnalyzeSettings, _
                                             ByVal oProfitData As IProfitData, _
                                             ByVal bOptimize As Boolean, _
                                             ByVal nPass As enuNeuralNetworkPass, _
                                             ByVal anSig() As Integer, _
                                             ByVal anLongScore() As Short, _
                                             ByVal anShortScore() As Short, _
                                             ByVal nNumSig As Integer, _
                                             ByVal nBegBT As Integer, _
                                             ByVal nLenBT As Integer, _
                                             ByVal nBegFT As Integer, _
                                             ByVal nLenFT As Integer, _
                                             ByVal oSignals As CVotingSignalsBase) As Boolean

        Dim sPeriod As String

        Select Case Me.mtReEntryExecution.mnExecution
            Case enumReEntryExecution.enuNone
                Return False
            Case Else
        End Select

        If mtReEntryExecution.bOptimize Then
            sPeriod = oDP.Period.DescriptionTL
            ' Or is not short-circuited, so LoadResult is called even when bOptimize is already
            ' True, although the search still runs in that case.
            If bOptimize Or CStrategyBlockUtils.LoadResult(oResult, oDP.Periodicity, oDP.Compression, tSettings.dBTEndDate, "ReEntry", Me.mtReEntryExecution.msName, tSettings, mtReEntryExecution.afOptParam) = False Then
                If nLenBT > 0 Then
                    ' nPass is tested as a Boolean, so any non-zero pass shows the
                    ' sample-collection message instead of the optimizing message.
                    If nPass Then
                        goProcess.ProcessMajor = CStr(String.Format("{0}: Collecting Samples...", oDP.Symbol))
                    Else
                        goProcess.ProcessMajor = CStr(String.Format("{0} {1}: Optimizing re-entry execution {2} {3}...", oDP.Symbol, msStrategyDisplayName, msUniqueID, sPeriod))
                    End If
                    ' Or keeps the flag True once it is set, whatever this search reports.
                    bOptimize = bOptimize Or OptimizeReEntry(oDP, oSymbol, anSig, anLongScore, anShortScore, nBegBT, nLenBT)
                    CStrategyBlockUtils.SaveResult(oResult, oDP.Periodicity, oDP.Compression, tSettings.dBTEndDate, "ReEntry", Me.mtReEntryExecution.msName, tSettings, mtReEntryExecution.afOptParam)
                Else
                    mtReEntryExecution.afDefParam.CopyTo(mtReEntryExecution.afOptParam, 0)
                End If
            End If
        Else
            mtReEntryExecution.afDefParam.CopyTo(mtReEntryExecution.afOptParam, 0)
        End If

        PrepareReEntryExecution = bOptimize

    End Function

    ''' <summary>
    ''' Runs an exhaustive grid search over the re-entry parameters on records nStartRec up to
    ''' nStartRec + nNumRec, using the series returned by Copy at that end record. It uses each
    ''' parameter's min, max, increment and abOptimize flag, with ReEntryOptimizator installing each
    ''' trial set. The chosen values land in afParam and are then copied into afOptParam. Defaults
    ''' and results are traced when TraceInfo is on.
    ''' </summary>
    Private Function OptimizeReEntry(ByVal oDP As CNSDPBase, _
                                     ByVal oSymbol As EldeLin.INSSymbol, _
                                     ByVal anSig() As Integer, _
                                     ByVal anLongScore As Short(), _
                                     ByVal anShortScore As Short(), _
                                     ByVal nStartRec As Integer, _
                                     ByVal nNumRec As Integer) As Boolean

        Dim i As Integer
        Dim oListArgs As New SortedList
        Dim nEndRec As Integer
        Dim oDPC As COTDPBase
        Dim bOptimized As Boolean

        Try
            bOptimized = False
            nEndRec = nStartRec + nNumRec

            oDPC = CType(oDP, CDP).Copy(nEndRec)

            With Me.mtReEntryExecution
                ' Sized from mnNumParam, so a block with no parameters passes an empty array to
                ' the optimizer.
                Dim afParam(.mnNumParam - 1) As Single
                If gtsOptimize.TraceInfo Then
                    System.Diagnostics.Trace.WriteLine(oSymbol.Symbol & " - " & msUniqueID & "(" & CStr(oDP.Periodicity) & ", " & CStr(oDP.Compression) & "): " & .msName & ". Default parameters:")
                    For i = 0 To .mnNumParam - 1
                        System.Diagnostics.Trace.WriteLine("Param-" & CStr(i) & " = " & CStr(.afDefParam(i)))
                    Next i
                End If

                bOptimized = COptimizator.OptimizeMultiParamsExhaustive(Me, True, oDPC, oSymbol, anSig, anLongScore, anShortScore, nEndRec, True, nStartRec, nNumRec, _
                                                 .mnOptimizeBy, .abOptimize, .afMinParam, .afMaxParam, .afIncParam, _
                                                 .afDefParam, afParam, .mnNumParam, AddressOf ReEntryOptimizator, oListArgs)
                ' Overwrites the last trial values that the callback left in afOptParam with the
                ' optimizer's chosen set.
                afParam.CopyTo(.afOptParam, 0)
                If gtsOptimize.TraceInfo Then
                    System.Diagnostics.Trace.WriteLine(.msName & " : Optimized parameters (" & bOptimized.ToString & "):")
                    For i = 0 To .mnNumParam - 1
                        System.Diagnostics.Trace.WriteLine("Param-" & CStr(i) & " = " & CStr(.afOptParam(i)))
                    Next
                End If
            End With


            Return bOptimized
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Callback for the grid search. It copies a trial parameter set into afOptParam, so that rule
    ''' evaluation during the search sees it. It ignores every other argument, leaves the signals
    ''' unchanged and always reports success.
    ''' </summary>
    Private Function ReEntryOptimizator(ByRef anSig() As Integer, _
                                        ByRef nNumSig As Integer, _
                                        ByVal oDP As CNSDPBase, _
                                        ByVal nStartRec As Integer, _
                                        ByVal nNumRec As Integer, _
                                        ByVal oListArgs As SortedList, _
                                        ByVal afParams() As Single) As Boolean

        Dim i As Integer

        With Me.mtReEntryExecution
            For i = 0 To .mnNumParam - 1
                .afOptParam(i) = afParams(i)
            Next i
        End With
        Return True

    End Function


    ''' <summary>
    ''' Returns True and writes re-entry flags at nRec when a re-entry is allowed. afOptParam(0)
    ''' caps the number of re-entries, afOptParam(2) caps the bars since the first entry, and
    ''' afOptParam(1) caps the net loss since that entry. Example: with parameters {2, 500, 20} and
    ''' the first entry on bar 0, a third re-entry, any bar 20 or later, or a net result of -600 (a
    ''' 600 loss) each cause a refusal.
    ''' </summary>
    Private Function ApplyReEntryRules(ByVal alTBO() As Integer, _
                           ByVal nNumBarsPerYear As Integer, _
                           ByVal afClose() As Single, _
                           ByVal oProfitData As EldeLin.IProfitData, _
                           ByVal bLong As Boolean, _
                           ByRef anSig() As Integer, _
                           ByVal nRec As Integer, _
                           ByVal nEnd As Integer, _
                           ByVal nFirstEntryRec As Integer, _
                           ByRef nReEntryRec As Integer, _
                           ByRef nNumReEntry As Integer, _
                           ByRef bReEntryLong As Boolean) As Boolean

        With Me.mtReEntryExecution
            ' A record past the end of the range is never re-entered.
            If nRec > nEnd Then
                Return False
            End If
            If .mnExecution = enumReEntryExecution.enuNone Then
                Return False
            ElseIf nNumReEntry >= .afOptParam(0) Then
                Return False
            ElseIf nRec - nFirstEntryRec >= .afOptParam(2) Then
                ' The end-of-data flag is compared over all of its bits, so only a bar carrying
                ' the complete flag is refused.
                Return False
            ElseIf (anSig(nRec) And CInt(modSignals.SIG_ORDER_ENDOFDATA)) = CInt(modSignals.SIG_ORDER_ENDOFDATA) Then
                'Do not allow re-entries on last bar
                Return False
            End If
            ' Profit is measured only when at least one bar has passed since the first entry. It
            ' covers first entry through nRec inclusive, which is nRec - nFirstEntryRec + 1 bars.
            If nRec > nFirstEntryRec Then
                Dim tPS As TypeProfitStats
                tPS.Calculate(anSig, afClose, alTBO, nNumBarsPerYear, oProfitData, nFirstEntryRec, nRec - nFirstEntryRec + 1)
                If -tPS.fTotalNet > .afOptParam(1) Then
                    Return False
                End If
            End If

            ' The count and the re-entry record are updated before the flags are written, and the
            ' caller sees both through ByRef.
            nNumReEntry += 1
            nReEntryRec = nRec
            Select Case .mnExecution
                ' Re-entering keeps the trade's side: the opposite direction bit is cleared, and
                ' the same direction plus the re-entry flag are set.
                Case enumReEntryExecution.enuReEnter
                    If bLong Then
                        anSig(nReEntryRec) = (anSig(nReEntryRec) And Not CInt(modSignals.SIG_SHORT)) Or modSignals.SIG_LONG Or modSignals.SIG_ORDER_REENTRY
                    Else
                        anSig(nReEntryRec) = (anSig(nReEntryRec) And Not CInt(modSignals.SIG_LONG)) Or modSignals.SIG_SHORT Or modSignals.SIG_ORDER_REENTRY
                    End If
                    bReEntryLong = bLong
                ' Reversing clears the trade's own direction and the re-entry flag, then sets the
                ' opposite direction with the reversing flag. bReEntryLong reports the new side.
                Case enumReEntryExecution.enuReverse
                    If bLong Then
                        anSig(nReEntryRec) = (anSig(nReEntryRec) And Not CInt(modSignals.SIG_LONG) And Not CInt(modSignals.SIG_ORDER_REENTRY)) Or modSignals.SIG_SHORT Or modSignals.SIG_ORDER_REVERSING
                    Else
                        anSig(nReEntryRec) = (anSig(nReEntryRec) And Not CInt(modSignals.SIG_SHORT) And Not CInt(modSignals.SIG_ORDER_REENTRY)) Or modSignals.SIG_LONG Or modSignals.SIG_ORDER_REVERSING
                    End If
                    bReEntryLong = Not bLong
                Case Else
                    Return False
            End Select
            Return True

        End With

    End Function


#End Region

#End Region
End Class
