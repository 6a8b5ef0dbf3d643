' Runs the analysis side of the strategy manager. It analyzes each selected strategy over a price
' series, wraps each strategy's orders in its own signal set, and can thin those orders with a
' rolling expectancy test read from an INI file. It then combines all the strategies into one
' voted signal set. The query methods report stops, current order details and vote-line clicks
' from whatever signal set they are given. A non-empty strategy id sends the request on to that
' strategy through GetStrategyByUniqueId, while an empty id is handled at manager level. Every
' public entry point uses the same exception filter, which records native exception details in
' sSource and then logs them.
Option Strict Off
Option Explicit On

Imports EldeLin
Imports OSUtility
Imports System.IO
Imports System.Runtime.InteropServices
Partial Public Class CStrategyManager
    Inherits CStrategyBlockBase
    Implements IStrategyManager


    ''' <summary>
    ''' Reports stops for the current position through oStopInfo. With an empty id the manager works
    ''' out its own active stops. Otherwise the call goes to the named strategy with an empty id, so
    ''' that strategy takes its own manager-level branch. Nothing happens when there are no signals,
    ''' no orders for the data's timeframe, or no strategy with that id.
    ''' </summary>
    Public Overrides Sub GetCurrentStops(ByVal sUniqueId As String, ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CVotingSignalsBase, ByVal oResult As EldeLin.CVotingResultBase, ByRef tSettings As EldeLin.TypeAnalyzeSettings, ByVal oStopInfo As EldeLin.CStopInfoBase)
        Dim sSource As String = String.Empty

        Try
            ' OrElse short-circuits, so NumOrders is called only on a real signal set, and only
            ' for the periodicity and compression of oDP.
            If oSignals Is Nothing OrElse oSignals.NumOrders(oDP.Periodicity, oDP.Compression) = 0 Then
                Exit Sub
            End If

            Dim oStrategy As EldeLin.CStrategyBlockBase

            If Len(sUniqueId) = 0 Then
                Call GetActiveStops(sUniqueId, oDP, oSignals, oResult, tSettings, oStopInfo)
            Else
                oStrategy = GetStrategyByUniqueId(sUniqueId)
                If oStrategy Is Nothing Then Exit Sub

                Call oStrategy.GetCurrentStops("", oDP, oSignals, oResult, tSettings, oStopInfo)
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)
            ' The When filter runs before the stack unwinds, so FilterNativeException can read the
            ' exception pointers and put the native details into sSource. Any exception the filter
            ' rejects passes on to the caller without being logged here.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Sub


    ''' <summary>
    ''' Finds the order that matters at the current bar and returns its signal date, entry date,
    ''' advisor, closest stop label and level, and chart template through the ByRef arguments. It
    ''' returns True once the scan finishes, even when no order matched.
    ''' </summary>
    Public Overrides Function CurrentOrderDetails(ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CVotingSignalsBase, ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short, ByRef dSignalDate As Date, ByRef dEntryDate As Date, ByRef nAdvisor As Integer, ByRef sClosestStop As String, ByRef fClosestStopLevel As Single, ByRef sChartTemplate As String) As Boolean
        Dim sSource As String = String.Empty

        Try
            Dim asSources() As String
            Dim nNumberOfOrders As Integer
            Dim aoOrders() As COrderStrategy

            ' These exits jump past the Catch to the end label without assigning a result, so the
            ' function returns its default False and leaves every ByRef output unchanged.
            If oDP Is Nothing Then GoTo ExitFunctionWithoutValue
            If oDP.NumRec <= 0 Then GoTo ExitFunctionWithoutValue
            If oSignals Is Nothing Then GoTo ExitFunctionWithoutValue
            ' The outputs are reset to a fixed sentinel date and an empty stop. nAdvisor and
            ' sChartTemplate are not reset, so they keep the caller's values unless an order sets
            ' them.
            dSignalDate = #1/1/1970#
            dEntryDate = #1/1/1970#
            sClosestStop = ""
            fClosestStopLevel = 0

            oSignals.VotedSignalsSource(nPeriodicity, nCompression, asSources)

            ' GetOrders fills aoOrders for this timeframe and returns how many there are. With
            ' zero orders the function returns False with the outputs already reset.
            nNumberOfOrders = oSignals.GetOrders(nPeriodicity, nCompression, aoOrders)

            If nNumberOfOrders <= 0 Then
                CurrentOrderDetails = False
                GoTo ExitFunctionWithoutValue
            End If

            Dim aoOrdersClone() As COrderStrategy

            ' The scan below reads only from this copy of the order array.
            ReDim aoOrdersClone(aoOrders.GetLength(0) - 1)
            aoOrders.CopyTo(aoOrdersClone, 0)

            Dim br0, p As Integer
            Dim nLastRec As Integer
            ' In real or lab mode the current bar is the record at the current clock time, and the
            ' method returns False if no record matches that time. In other modes the final record
            ' is the current bar.
            Dim bLiveMode As Boolean = goGlobals.Mode = enuMode.REAL_MODE OrElse goGlobals.Mode = enuMode.LAB_MODE
            If bLiveMode Then
                nLastRec = oDP.FindRecordByDate(goGlobals.OT_Now)
                If nLastRec < 0 Then
                    CurrentOrderDetails = False
                    Exit Function
                End If
            Else
                nLastRec = oDP.NumRec - 1
            End If
            ' Orders are scanned in array order, and the first one that fits one of the three
            ' cases below ends the scan.
            For p = 0 To aoOrdersClone.Length - 1
                ' Orders whose signal record is 0 or lies past the data are skipped. dSignalDate
                ' is overwritten by every order that passes this test, so if no case matches it
                ' holds the signal date of the last order tested.
                If aoOrdersClone(p).nSigEntryRec > 0 And oDP.NumRec > aoOrdersClone(p).nSigEntryRec Then
                    dSignalDate = CDate(oDP.Date(aoOrdersClone(p).nSigEntryRec))

                    ' Case one: the signal fires on the current bar and there is no entry value
                    ' yet. The stop is reported as twice the ATR at the signal bar, labelled below
                    ' the open for longs and above it for shorts. For example, an ATR of 1.5 gives
                    ' a level of 3.0, which is an offset amount and not a price.
                    If aoOrdersClone(p).nSigEntryRec = nLastRec And aoOrdersClone(p).fEntryValue = 0 Then
                        'signal from end of previous day with first stop on open
                        If aoOrdersClone(p).bLong Then
                            sClosestStop = CStr("Offset Below Open")
                            fClosestStopLevel = CSng(oDP.ATR(aoOrdersClone(p).nSigEntryRec) * 2)
                        Else
                            sClosestStop = CStr("Offset Above Open")
                            fClosestStopLevel = CSng(oDP.ATR(aoOrdersClone(p).nSigEntryRec) * 2)
                        End If
                        sChartTemplate = StrategyTemplate(oSignals, aoOrdersClone(p))
                        nAdvisor = aoOrdersClone(p).nADV
                        Exit For
                    ElseIf aoOrdersClone(p).nExitRec = nLastRec Then
                        dEntryDate = CDate(oDP.Date(aoOrdersClone(p).nEntryRec))
                        nAdvisor = aoOrdersClone(p).nADV
                        sChartTemplate = StrategyTemplate(oSignals, aoOrdersClone(p))
                        ' When every bit of &H1F0 is set in nExitExecution, the stop is chosen
                        ' from the order's stop arrays. Any other value takes the trade-plan
                        ' branch.
                        If (aoOrdersClone(p).nExitExecution And &H1F0) = &H1F0 Then
                            'multiple or single stops
                            If aoOrdersClone(p).asStops Is Nothing Then
                                Exit For
                            End If
                            If aoOrdersClone(p).asStops.Length > 0 Then
                                'there is at least one stop
                                Dim bFirstStop As Boolean
                                Dim fBestStop As Single
                                ' Of the stops that are active and have a positive level, the
                                ' tightest is kept: the highest level for a long and the lowest
                                ' for a short. For example, a long with active levels 95, 98 and
                                ' 97 reports 98, and a short with the same levels reports 95. If
                                ' no stop qualifies, the label stays empty and the level stays 0.
                                For br0 = 0 To aoOrdersClone(p).asStops.Length - 1
                                    If aoOrdersClone(p).abStopActive(br0) And aoOrdersClone(p).afStopLevels(br0) > 0 Then
                                        If bFirstStop = False Then
                                            fBestStop = aoOrdersClone(p).afStopLevels(br0)
                                            sClosestStop = aoOrdersClone(p).asStops(br0)
                                            fClosestStopLevel = aoOrdersClone(p).afStopLevels(br0)
                                            bFirstStop = True
                                        ElseIf (aoOrdersClone(p).bLong And aoOrdersClone(p).afStopLevels(br0) > fBestStop) Or (Not aoOrdersClone(p).bLong And aoOrdersClone(p).afStopLevels(br0) < fBestStop) Then
                                            fBestStop = aoOrdersClone(p).afStopLevels(br0)
                                            sClosestStop = aoOrdersClone(p).asStops(br0)
                                            fClosestStopLevel = aoOrdersClone(p).afStopLevels(br0)
                                        End If
                                    End If
                                Next
                            End If
                        Else
                            ' For a multileg trade plan, the condition of the plan's last leg is
                            ' the stop label; otherwise the label is "Unknown". In both cases the
                            ' level is the order's exit value.
                            If (aoOrdersClone(p).aoOrderTradePlan IsNot Nothing) AndAlso aoOrdersClone(p).aoOrderTradePlan.Length > 0 Then
                                'Multileg trade plan
                                sClosestStop = aoOrdersClone(p).aoOrderTradePlan(aoOrdersClone(p).aoOrderTradePlan.Length - 1).sCondition
                            Else
                                sClosestStop = "Unknown"
                            End If
                            fClosestStopLevel = aoOrdersClone(p).fExitValue
                        End If
                        Exit For
                    ElseIf bLiveMode Then
                        If aoOrdersClone(p).nExitRec > nLastRec AndAlso aoOrdersClone(p).nSigEntryRec <= nLastRec Then
                            If (aoOrdersClone.Length > p + 1) AndAlso aoOrdersClone(p + 1).nSigEntryRec > nLastRec Then
                                sChartTemplate = StrategyTemplate(oSignals, aoOrdersClone(p))
                                Exit For
                            End If
                        End If
                    End If
                End If
            Next


            CurrentOrderDetails = True

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
ExitFunctionWithoutValue:
    End Function

    ''' <summary>
    ''' Handles a mouse click on a vote line. A click on the manager's own line runs the advisor or
    ''' goes to one strategy, and a click on a block inside a strategy goes to that strategy with
    ''' the block's signals. Nothing happens without signals or when the strategy id matches
    ''' nothing.
    ''' </summary>
    Public Overrides Sub ClickVote(ByVal nButton As Short, ByVal nShift As Short, ByVal sStrategyID As String, ByVal sBlockID As String, ByVal oDP As EldeLin.CNSDPBase, ByVal oResult As EldeLin.CVotingResultBase, ByVal oSignals As EldeLin.CVotingSignalsBase, ByRef tSettings As EldeLin.TypeAnalyzeSettings, ByVal oSymbol As EldeLin.INSSymbol, ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short, ByVal lRec As Integer, ByVal sStrategyPath As String)
        Dim sSource As String = String.Empty

        Try
            Dim oStrategy As EldeLin.CStrategyBlockBase

            If oSignals Is Nothing Then Exit Sub

            If sBlockID = "" Then
                ' A left click without shift (nButton 1, nShift 0) on the combined line runs the
                ' advisor at the clicked record lRec.
                If nButton = 1 And nShift = 0 Then
                    Call DoAdvisor(oDP, oSignals, oSymbol, nPeriodicity, nCompression, lRec, True)
                ElseIf nButton = 1 And nShift = 1 Or nButton = 2 Then
                    If sStrategyID = "" Then
                        MsgBox("The vote probe for multiple strategies is not yet implemented. Please click on the individual strategies vote line.", MsgBoxStyle.Information)
                    Else
                        ' The signals are narrowed to the clicked strategy's child set before the
                        ' strategy gets the click with the same ids, so it can settle the click
                        ' itself.
                        oStrategy = GetStrategyByUniqueId(sStrategyID)
                        oSignals = oSignals.GetSignals(sStrategyID)
                        If oStrategy Is Nothing Then Exit Sub

                        Call oStrategy.ClickVote(nButton, nShift, sStrategyID, sBlockID, oDP, oResult, oSignals, tSettings, oSymbol, nPeriodicity, nCompression, lRec, sStrategyPath)
                    End If
                End If
            Else
                ' For a block click the strategy is still found by sStrategyID, but the signals
                ' passed down are the ones stored under sBlockID.
                oStrategy = GetStrategyByUniqueId(sStrategyID)
                oSignals = oSignals.GetSignals(sBlockID)
                If oStrategy Is Nothing Then Exit Sub

                Call oStrategy.ClickVote(nButton, nShift, sStrategyID, sBlockID, oDP, oResult, oSignals, tSettings, oSymbol, nPeriodicity, nCompression, lRec, sStrategyPath)
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Sub

    ''' <summary>
    ''' Accepts track clicks but takes no action for any button, shift state or track type.
    ''' </summary>
    Public Overrides Sub ClickTrack(ByVal nButton As Short, ByVal nShift As Short, ByVal sUniqueID As String, ByVal oDP As EldeLin.CNSDPBase, ByVal oResult As EldeLin.CVotingResultBase, ByVal oSignals As EldeLin.CVotingSignalsBase, ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short, ByRef tSettings As EldeLin.TypeAnalyzeSettings, ByVal sName As String, ByVal nType As EldeLin.enuTrackType)
        Dim sSource As String = String.Empty
    End Sub

    ''' <summary>
    ''' Passes the call to the overload below with no DSS signal set. The score arrays are neither
    ''' read nor filled here.
    ''' </summary>
    Public Overrides Sub Analyze(ByVal oDP As EldeLin.CNSDPBase, ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal bOptimize As Boolean, ByRef tSettings As EldeLin.TypeAnalyzeSettings, ByVal oSymbol As EldeLin.INSSymbol, ByVal oResult As EldeLin.CVotingResultBase, ByRef oSignals As EldeLin.CVotingSignalsBase, ByRef anScoreLong() As Short, ByRef anScoreShort() As Short)
        Dim sSource As String = String.Empty

        Try
            Analyze(oDP, nPeriodicity, nCompression, lStartRec, lNumRec, bOptimize, tSettings, oSymbol, oResult, oSignals, Nothing)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the full analysis. It picks which strategies to run, analyzes each one into its own
    ''' signal set, works out per-strategy statistics and expectancy filtering, and then builds the
    ''' combined voted signal set that replaces oSignals. tSettings is restored before each
    ''' strategy, so changes one strategy makes do not reach the next, except the bOptimized flag,
    ''' which is collected across them.
    ''' </summary>
    Public Overloads Sub Analyze(ByVal oDP As EldeLin.CNSDPBase, ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal bOptimize As Boolean, ByRef tSettings As EldeLin.TypeAnalyzeSettings, ByVal oSymbol As EldeLin.INSSymbol, ByVal oResult As EldeLin.CVotingResultBase, ByRef oSignals As EldeLin.CVotingSignalsBase, ByRef oSignalsDSS As EldeLin.CVotingSignalsBase) Implements IStrategyManager.Analyze
        Dim sSource As String = String.Empty
        Dim oStrategy As CStrategyMain
        Dim oPeriod As CPeriod
        Dim tSavedSettings As EldeLin.TypeAnalyzeSettings
        Dim bOptimized As Boolean
        Dim oStrategySignals As EldeLin.CVotingSignalsBase
        Dim bTrainingPass As Boolean
        Dim i, nStatsRec, nOptStartRec, nOptNumRec, nFTStartRec, nFTNumRec, j As Integer
        Dim atStrategies() As TypeStrategyRun
        Dim atStrategiesDSS() As TypeStrategyRun
        Dim nNumStrategies As Integer
        Dim bAnalyze As Boolean
        Dim anScoreLong() As Short
        Dim anScoreShort() As Short
        Dim bBoostPriority As Boolean
        Dim nOldThreadPriority As System.Threading.ThreadPriority
        Dim nOldPriorityClass As System.Diagnostics.ProcessPriorityClass

        Try
            oPeriod = New CPeriod(nPeriodicity, nCompression)
            Try
                ' When priority boosting is on, the process and thread priorities are raised for
                ' the run and put back in the Finally block below, even if the analysis fails or
                ' returns early.
                bBoostPriority = mbBoostPriority
                If bBoostPriority Then
                    nOldPriorityClass = Process.GetCurrentProcess().PriorityClass
                    nOldThreadPriority = System.Threading.Thread.CurrentThread.Priority
                    Process.GetCurrentProcess().PriorityClass = ProcessPriorityClass.High
                    System.Threading.Thread.CurrentThread.Priority = System.Threading.ThreadPriority.Highest
                End If

                ' True for the training pass and for the analyze pass. In those passes no
                ' statistics, no per-strategy wrappers and no combined oSignals are produced
                ' below.
                bTrainingPass = tSettings.nPass = enuNeuralNetworkPass.enuTrain Or tSettings.nPass = enuNeuralNetworkPass.enuTrain Or tSettings.nPass = enuNeuralNetworkPass.enuAnalyze Or tSettings.nPass = enuNeuralNetworkPass.enuTrain

                ' Both arrays are sized for every loaded strategy, but only the first
                ' nNumStrategies entries are filled, packed in collection order.
                ReDim atStrategies(mcolStrategies.Count - 1)
                ReDim atStrategiesDSS(mcolStrategies.Count - 1)

                For i = 0 To mcolStrategies.Count - 1
                    oStrategy = CType(mcolStrategies.GetByIndex(i), CStrategyMain)
                    ' enuNone runs strategies only in a training or analyze pass, enuAll runs all
                    ' of them, and enuSpecified runs those whose UniqueID matches an entry of
                    ' asStrategies, ignoring case. Any other value keeps the previous strategy's
                    ' decision, which is False for the first strategy.
                    Select Case tSettings.nAnalyzedStrategies
                        Case enuAnalyzedStrategies.enuNone
                            bAnalyze = bTrainingPass
                        Case enuAnalyzedStrategies.enuAll
                            bAnalyze = True
                        Case enuAnalyzedStrategies.enuSpecified
                            bAnalyze = False
                            For j = 0 To tSettings.asStrategies.Length - 1
                                If StrComp(tSettings.asStrategies(j), oStrategy.UniqueID, CompareMethod.Text) = 0 Then
                                    bAnalyze = True
                                    Exit For
                                End If
                            Next
                    End Select
                    If bAnalyze Then
                        ' A selected strategy runs only if it is enabled for this timeframe or for
                        ' all timeframes. A training or analyze pass skips this timeframe test.
                        If oStrategy.TimeframeEnabled(oPeriod.Periodicity, oPeriod.Compression) OrElse oStrategy.AllTimeframes OrElse bTrainingPass OrElse tSettings.nPass = enuNeuralNetworkPass.enuAnalyze Then
                            atStrategies(nNumStrategies).moStrategy = oStrategy
                            atStrategiesDSS(nNumStrategies).moStrategy = oStrategy
                            nNumStrategies += 1
                        End If
                    End If
                Next

                If Not bTrainingPass Then
                    ' The FT range is stored as dates only when both its first and last records
                    ' lie inside the data. Otherwise both dates get the same sentinel value.
                    CStrategyBlockUtils.GetOptimizationIntervals(oDP, tSettings, nOptStartRec, nOptNumRec, nFTStartRec, nFTNumRec)
                    If nFTStartRec >= 0 And nFTStartRec < oDP.NumRec And nFTStartRec + nFTNumRec - 1 >= 0 And nFTStartRec + nFTNumRec - 1 < oDP.NumRec Then
                        tSettings.dFTStartDate = oDP.Date(nFTStartRec)
                        tSettings.dFTEndDate = oDP.Date(nFTStartRec + nFTNumRec - 1)
                    Else
                        tSettings.dFTStartDate = #1/1/1900#
                        tSettings.dFTEndDate = #1/1/1900#
                    End If
                    ' Statistics are taken at the last bar, or at the record for dStatsDate when
                    ' bStatsAtLastBar is off.
                    If tSettings.bStatsAtLastBar Then
                        nStatsRec = oDP.NumRec - 1
                    Else
                        nStatsRec = oDP.FindRecordByDate(tSettings.dStatsDate)
                    End If
                End If

                ' Each strategy starts from these settings, so one strategy's changes to tSettings
                ' do not reach the next.
                tSavedSettings = tSettings
                For i = 0 To nNumStrategies - 1
                    goProcess.DoEvents(False)
                    tSettings = tSavedSettings
                    ' The existing signal set is reused only in an RT profile with dynamic and
                    ' floating backtest both on. The strategy's first child set, when it has one,
                    ' is what gets passed on.
                    If oSignals IsNot Nothing AndAlso goWorld.IsRTProfile AndAlso tSettings.bDynamicBacktest AndAlso tSettings.bFloatingBacktest AndAlso atStrategies(i).moStrategy.UniqueID <> "" Then
                        oStrategySignals = oSignals.GetSignals(atStrategies(i).moStrategy.UniqueID)
                        If oStrategySignals IsNot Nothing AndAlso oStrategySignals.NumChildSignals > 0 Then
                            oStrategySignals = oStrategySignals.ChildSignals(0)
                        End If
                    End If
                    ' The next lines read oStrategySignals, so it must be set when this Analyze
                    ' returns. Outside the reuse branch it is Nothing when this line starts.
                    atStrategies(i).moStrategy.Analyze(oDP, nPeriodicity, nCompression, lStartRec, lNumRec, bOptimize, tSettings, oSymbol, oResult, oStrategySignals, anScoreLong, anScoreShort)
                    If Not bTrainingPass Then
                        ' The raw strategy signals get their statistics and are then copied into a
                        ' fresh one-child wrapper. That copy is what the expectancy filter may
                        ' change.
                        atStrategies(i).moSignals = New CVotingSignals(atStrategies(i).moStrategy.UniqueID, oStrategySignals.HasVote, oStrategySignals.HasTracks, oStrategySignals.HasFilters, 1)
                        oStrategySignals.CalcVotedStatistics(oDP, CType(oDP, COTDPBase).TradePeriodPC.NumBarsPerYear, oSymbol, oDP.ProfitData, nPeriodicity, nCompression, nStatsRec, nOptStartRec, nOptNumRec, nFTStartRec, nFTNumRec, False, tSettings)
                        oStrategySignals.CopyTo(atStrategies(i).moSignals, True, True, True)
                        ' Statistics on the copy are worked out again only when the expectancy
                        ' filter actually ran and rewrote its orders.
                        If FilterOrdersByExpectancy(CType(atStrategies(i).moStrategy, CStrategyMain).StrategyPath, atStrategies(i).moSignals, oDP.NumRec, nPeriodicity, nCompression, CType(oDP, COTDPBase).TradePeriodPC.NumBarsPerYear) Then
                            atStrategies(i).moSignals.CalcVotedStatistics(oDP, CType(oDP, COTDPBase).TradePeriodPC.NumBarsPerYear, oSymbol, oDP.ProfitData, nPeriodicity, nCompression, nStatsRec, nOptStartRec, nOptNumRec, nFTStartRec, nFTNumRec, False, tSettings)
                        End If
                        If mbMarketState Then
                            atStrategies(i).moSignals.CalcVotedStatistics(oDP, CType(oDP, COTDPBase).TradePeriodPC.NumBarsPerYear, oSymbol, oDP.ProfitData, nPeriodicity, nCompression, nStatsRec, nOptStartRec, nOptNumRec, nFTStartRec, nFTNumRec, False, tSettings)
                        End If
                        ' The unfiltered set becomes child 0 of the copy. The local is cleared so
                        ' that the next strategy starts with Nothing unless the reuse branch sets
                        ' it.
                        atStrategies(i).moSignals.ChildSignals(0) = oStrategySignals
                        oStrategySignals = Nothing
                        bOptimized = bOptimized Or tSettings.bOptimized
                    End If
                Next

                ' In a training or analyze pass no wrappers are created, so whenever at least one
                ' strategy ran the method returns here. The Finally block still restores the
                ' priorities.
                For i = 0 To nNumStrategies - 1
                    If atStrategies(i).moSignals Is Nothing Then
                        Exit Sub
                    End If
                Next

                If Not bTrainingPass Then
                    ' Builds the combined signal set, with one child slot per strategy that ran,
                    ' and tags it with the symbol details of oDP.
                    oSignals = New CVotingSignals("", True, False, False, nNumStrategies)
                    With oSignals
                        .SetSymbol(oDP.Symbol)
                        .SetCountry(oDP.Country)
                        .SetExchange(oDP.Exchange)
                        .SetSymbolType(oDP.SymbolType)
                    End With
                    oSignals.SetVoteLine(nPeriodicity, nCompression, oDP.NumRec, 0, Nothing, Nothing, Nothing, Nothing, Nothing)
                    ' With no strategies selected, statistics are still worked out on the empty
                    ' combined line so that the caller gets a valid result.
                    If nNumStrategies = 0 Then
                        oSignals.CalcVotedStatistics(oDP, CType(oDP, COTDPBase).TradePeriodPC.NumBarsPerYear, oSymbol, oDP.ProfitData, nPeriodicity, nCompression, nStatsRec, nOptStartRec, nOptNumRec, nFTStartRec, nFTNumRec, True, tSettings)
                        Exit Sub
                    End If
                    ' VoteStrategiesClassic merges the per-strategy wrappers into the combined
                    ' vote line. The final statistics are then worked out on that merged line.
                    VoteStrategiesClassic(atStrategies, nNumStrategies, oDP, nPeriodicity, nCompression, lStartRec, lNumRec, bOptimize, tSettings, oSymbol, oResult, oSignals)
                    oSignals.CalcVotedStatistics(oDP, CType(oDP, COTDPBase).TradePeriodPC.NumBarsPerYear, oSymbol, oDP.ProfitData, nPeriodicity, nCompression, nStatsRec, nOptStartRec, nOptNumRec, nFTStartRec, nFTNumRec, True, tSettings)
                    ' Reports True if any strategy set bOptimized during its own run.
                    tSettings.bOptimized = bOptimized
                End If
            Finally
                If bBoostPriority Then
                    Process.GetCurrentProcess().PriorityClass = nOldPriorityClass
                    System.Threading.Thread.CurrentThread.Priority = nOldThreadPriority
                End If
            End Try

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Sub

    ''' <summary>
    ''' Drops orders whose previous nLookback orders fail the expectancy limits and clears their
    ''' marks from the vote line. It then writes the kept orders and the edited vote line back into
    ''' oSignals. It returns True when it rewrote them, and False when no INI file is found or
    ''' Lookback is not positive, leaving oSignals unchanged.
    ''' </summary>
    Private Function FilterOrdersByExpectancy(ByVal sStrategyPath As String, ByVal oSignals As EldeLin.CVotingSignalsBase, ByVal nNumRec As Integer, ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short, ByVal nNumBarsPerYear As Integer) As Boolean
        Dim nNumberOfOrders As Integer
        Dim aoOrders() As COrderStrategy
        Dim nLookback As Integer
        Dim fCompareAvgPPT, fCompareMinPPT, fCompareMinAPR, fCompareMinHR As Single
        Dim sStrategyFilename As String = System.IO.Path.GetFileNameWithoutExtension(sStrategyPath)
        ' Looks first for an INI file with the strategy's name in the strategy's folder, then for
        ' the shared Expectancy.ini under the user's Strategies folder.
        Dim sExpectancyFilename As String = System.IO.Path.GetDirectoryName(sStrategyPath) & "\" & sStrategyFilename & ".ini"
        If Not File.Exists(sExpectancyFilename) Then
            'Use the default file
            sExpectancyFilename = UserAppPath & "\Strategies\Expectancy.ini"
            If Not File.Exists(sExpectancyFilename) Then
                FilterOrdersByExpectancy = False
                Exit Function
            End If
        End If
        ' A missing Lookback key defaults to 0, which turns the filter off.
        nLookback = Integer.Parse(CIni.LoadStringFromIni(sExpectancyFilename, "Expectancy", "Lookback", "0"))
        If nLookback <= 0 Then
            FilterOrdersByExpectancy = False
            Exit Function
        End If
        ' Missing limit keys default to NaN, and each check below is skipped when its limit is
        ' NaN. MinHR is a percentage, so 60 becomes 0.6 to compare with the hit fraction.
        fCompareAvgPPT = Single.Parse(CIni.LoadStringFromIni(sExpectancyFilename, "Expectancy", "AvgPPT", Single.NaN.ToString()))
        fCompareMinPPT = Single.Parse(CIni.LoadStringFromIni(sExpectancyFilename, "Expectancy", "MinPPT", Single.NaN.ToString()))
        fCompareMinAPR = Single.Parse(CIni.LoadStringFromIni(sExpectancyFilename, "Expectancy", "MinAPR", Single.NaN.ToString()))
        fCompareMinHR = Single.Parse(CIni.LoadStringFromIni(sExpectancyFilename, "Expectancy", "MinHR", Single.NaN.ToString()))
        If Not Single.IsNaN(fCompareMinHR) Then fCompareMinHR = fCompareMinHR / 100
        ' MaxBars defaults to -1, and the span check runs only when it is positive.
        Dim nMaxBars As Integer = Integer.Parse(CIni.LoadStringFromIni(sExpectancyFilename, "Expectancy", "MaxBars", "-1"))
        nNumberOfOrders = oSignals.GetOrders(nPeriodicity, nCompression, aoOrders)

        Dim banVotes() As Integer
        Dim aoPatternInfo() As TypePatternSystemInfo
        Dim abVoteActions() As Short
        Dim abSaleActions() As Short

        ' Reads the whole vote line with its vote and sale actions, so these can be edited and
        ' written back as one range.
        Dim nNumberOfSignals As Integer = oSignals.VotedSignalsRange(nPeriodicity, nCompression, 0, nNumRec, banVotes, aoPatternInfo, abVoteActions, abSaleActions)

        Dim aoOrdersNew(nNumberOfOrders - 1) As COrderStrategy
        Dim nNumberOfOrdersNew As Integer = 0

        ' The first nLookback orders have no full history to judge, so they are always dropped.
        ' Each vote is masked with the constants at its entry and exit records, every bar between
        ' the signal and the exit is zeroed, and the actions at its signal and entry records are
        ' cleared.
        For p As Integer = 0 To System.Math.Min(nLookback, nNumberOfOrders) - 1
            'Clear vote line
            banVotes(aoOrders(p).nEntryRec) = banVotes(aoOrders(p).nEntryRec) And &HF01F0
            banVotes(aoOrders(p).nSigEntryRec) = banVotes(aoOrders(p).nSigEntryRec) And &HF01F0
            banVotes(aoOrders(p).nExitRec) = banVotes(aoOrders(p).nExitRec) And &HF0607
            banVotes(aoOrders(p).nSigExitRec) = banVotes(aoOrders(p).nSigExitRec) And &HF0607
            For r As Integer = aoOrders(p).nSigEntryRec + 1 To aoOrders(p).nExitRec - 1
                banVotes(r) = 0
            Next
            abVoteActions(aoOrders(p).nSigEntryRec) = 0
            abVoteActions(aoOrders(p).nEntryRec) = 0
            abSaleActions(aoOrders(p).nSigEntryRec) = 0
            abSaleActions(aoOrders(p).nEntryRec) = 0
        Next
        ' Each later order is judged by the nLookback orders just before it in the original array,
        ' including ones already dropped. For example, with Lookback 3, previous profits 2, -1 and
        ' 4 over 10, 5 and 5 bars, and 252 bars per year: AvgPPT is 5/3 = 1.67, the hit rate is
        ' 2/3 = 0.67, and APR is 5/20*252 = 63.
        For p As Integer = nLookback To nNumberOfOrders - 1
            Dim fTotalProfit As Single = 0
            Dim fAvgPPT As Single
            Dim nTotalBars As Integer = 0
            Dim fHitRate As Single = 0
            Dim fAvgPPC As Single
            Dim bSkipBadOrder As Boolean = False
            For q As Integer = p - nLookback To p - 1
                ' Any earlier order below MinPPT rejects the order at once. So does an order whose
                ' entry lies more than MaxBars records before the current entry, counted
                ' inclusively: entries at records 380 and 500 span 121 bars, which fails a MaxBars
                ' of 100.
                If Not Single.IsNaN(fCompareMinPPT) AndAlso aoOrders(q).fProfitPctNet < fCompareMinPPT Then
                    ' Skip due to loser
                    bSkipBadOrder = True
                    Exit For
                ElseIf nMaxBars > 0 AndAlso aoOrders(p).nEntryRec - aoOrders(q).nEntryRec + 1 > nMaxBars Then
                    ' Skip due to num bars
                    bSkipBadOrder = True
                    Exit For
                Else
                    ' Bar counts are inclusive, so an order that enters and exits on the same
                    ' record counts as one bar.
                    nTotalBars += aoOrders(q).nExitRec - aoOrders(q).nEntryRec + 1
                    fTotalProfit += aoOrders(q).fProfitPctNet
                    If aoOrders(q).fProfitPctNet > 0 Then fHitRate += 1
                End If
            Next
            If Not bSkipBadOrder Then
                ' Both averages divide by nLookback, since the full window was summed whenever
                ' this branch runs.
                fAvgPPT = fTotalProfit / nLookback
                fAvgPPC = fHitRate / nLookback
                Dim fAPR As Single = fTotalProfit / nTotalBars * nNumBarsPerYear
                ' The limits are tested in order: APR, then average profit per trade, then hit
                ' rate. The first one that fails rejects the order.
                If Not Single.IsNaN(fCompareMinAPR) AndAlso fAPR < fCompareMinAPR Then
                    ' Skip due to low APR
                    bSkipBadOrder = True
                ElseIf Not Single.IsNaN(fCompareAvgPPT) AndAlso fAvgPPT < fCompareAvgPPT Then
                    ' Skip due to APPT
                    bSkipBadOrder = True
                ElseIf Not Single.IsNaN(fCompareMinHR) AndAlso fAvgPPC < fCompareMinHR Then
                    ' Skip due to low hit rate
                    bSkipBadOrder = True
                End If
            End If
            ' A kept order is appended to the new list. A rejected order gets the same vote-line
            ' and action clearing as the orders that were too early to judge.
            If bSkipBadOrder = False Then
                aoOrdersNew(nNumberOfOrdersNew) = aoOrders(p)
                nNumberOfOrdersNew += 1
            Else
                'Clear vote line
                banVotes(aoOrders(p).nEntryRec) = banVotes(aoOrders(p).nEntryRec) And &HF01F0
                banVotes(aoOrders(p).nSigEntryRec) = banVotes(aoOrders(p).nSigEntryRec) And &HF01F0
                banVotes(aoOrders(p).nExitRec) = banVotes(aoOrders(p).nExitRec) And &HF0607
                banVotes(aoOrders(p).nSigExitRec) = banVotes(aoOrders(p).nSigExitRec) And &HF0607
                For r As Integer = aoOrders(p).nSigEntryRec + 1 To aoOrders(p).nExitRec - 1
                    banVotes(r) = 0
                Next
                abVoteActions(aoOrders(p).nSigEntryRec) = 0
                abVoteActions(aoOrders(p).nEntryRec) = 0
                abSaleActions(aoOrders(p).nSigEntryRec) = 0
                abSaleActions(aoOrders(p).nEntryRec) = 0
            End If
        Next

        ' Shrinks the new list to the number of kept orders. With none kept, it becomes an empty
        ' array.
        If aoOrdersNew.Length <> nNumberOfOrdersNew Then
            ReDim Preserve aoOrdersNew(nNumberOfOrdersNew - 1)
        End If

        ' The kept orders replace the old order list, and the edited vote line is written back
        ' over the range that was read.
        oSignals.SetOrders(nPeriodicity, nCompression, nNumberOfOrdersNew, aoOrdersNew)
        oSignals.SetVoteLineRange(nPeriodicity, nCompression, 0, nNumberOfSignals, banVotes, Nothing, abVoteActions, abSaleActions)

        FilterOrdersByExpectancy = True
    End Function

    ''' <summary>
    ''' Builds the path of a strategy's .ots file in the user's Strategies folder.
    ''' </summary>
    Private Function FormPath(ByVal sStrategyName As String) As String
        FormPath = UserAppPath & "\Strategies\" & sStrategyName & ".ots"
    End Function

    ''' <summary>
    ''' Collects the manager's parameters into a SortedList through GetParameterList and wraps them
    ''' in a new CSFData. If an exception is caught and logged, the function returns Nothing.
    ''' </summary>
    Public Function GetSFParameterList() As EldeLin.CSFData Implements IStrategyManager.GetSFParameterList
        Dim sSource As String = String.Empty

        Try
            Dim colParameters As SortedList = New SortedList
            Dim oSFParameters As EldeLin.CSFData = New CSFData

            GetParameterList(colParameters)
            oSFParameters.SetParameterData(colParameters)
            GetSFParameterList = oSFParameters

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Function

    ''' <summary>
    ''' The reverse of GetSFParameterList: it unpacks the parameter list from oSFParameters and
    ''' applies it with SetParameters, passing False for its second argument.
    ''' </summary>
    Public Sub SetSFParameters(ByVal oSFParameters As EldeLin.CSFData) Implements IStrategyManager.SetSFParameters
        Dim sSource As String = String.Empty

        Try
            Dim colParameters As SortedList = oSFParameters.GetParameterData()
            SetParameters(colParameters, False)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Sub

End Class
