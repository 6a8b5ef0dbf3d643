' These routines belong to the strategy manager and turn the signals of several member strategies
' into one consensus vote line with its orders. VoteStrategiesClassic collects each member's voted
' signals, scores and orders, runs the ranking block and then the voting block on the shared
' oSignals container, and re-runs one member's exits on each consensus vote through
' ApplyStrategyStops. It keeps orders that do not overlap the previous kept order and writes the
' new vote line, orders and sources back into oSignals. VoteStrategiesExpress runs the same
' ranking and voting, applies the manager's own stops block to a copy of the result, copies it
' back and labels each output signal with its first source strategy. FindOrder and CopyOrder are
' helpers that locate an order by its signal record and append an order's signal records to
' destination arrays.
Option Strict Off
Option Explicit On

Imports System.Math
Imports EldeLin
Imports OSUtility
Imports OSDataStoreAPI
Imports System.Collections.Generic
Imports System.Runtime.InteropServices

Partial Public Class CStrategyManager
    Inherits CStrategyBlockBase
    Implements IStrategyManager

    ''' <summary>
    ''' Returns False if no member has voted signals, if voting produces no consensus, or if the
    ''' range holds no consensus signals. Otherwise it stores the new vote line, orders and vote
    ''' sources in oSignals for nPeriodicity and nCompression and returns True.
    ''' </summary>
    Private Function VoteStrategiesClassic(ByVal aoStrategyRun() As TypeStrategyRun, _
                                           ByVal nNumRun As Integer, _
                                           ByVal oDP As CNSDPBase, _
                                           ByVal nPeriodicity As enuPeriodicity, _
                                           ByVal nCompression As Short, _
                                           ByVal nStartRec As Integer, _
                                           ByVal nNumRec As Integer, _
                                           ByVal bOptimize As Boolean, _
                                           ByRef tSettings As TypeAnalyzeSettings, _
                                           ByVal oSymbol As INSSymbol, _
                                           ByVal oResult As CVotingResultBase, _
                                           ByRef oSignals As CVotingSignalsBase) As Boolean

        Dim n As Integer
        Dim i As Integer
        Dim j As Integer
        Dim nCol As Integer
        Dim nRes As Integer
        Dim nCurRec As Integer
        Dim TradeStat As TSTATS
        Dim aoStrategy() As CStrategyMain
        Dim oStrategy As CStrategyMain
        Dim oOutputStrategy As CStrategyMain
        Dim oClassicOTVotingBlock As CBlockClassicOTVoting

        ' These jagged arrays are indexed by compact vote slot (nNumVotes at fill time), not by
        ' run index n. Only members with signals get a slot, and oTestCalc maps a member's
        ' UniqueID to its slot.
        Dim anVotedSignals()() As Integer
        Dim anVotedSignalsSigSource()() As TypePatternSystemInfo
        Dim anVotedLongScore()() As Short
        Dim anVotedShortScore()() As Short
        Dim aoVotedOrders()() As COrderStrategy

        Dim nNumVotes As Integer
        Dim nNumStrategies As Integer
        Dim anOrigVote() As Integer
        Dim anOrigSig() As Integer
        Dim anSig() As Integer
        Dim anSigSource() As EldeLin.TypePatternSystemInfo
        Dim anScore() As Short
        Dim anScoreAlt() As Short
        Dim anSource_ As String()
        Dim anSigNew() As Integer
        Dim anSig2() As Integer
        Dim aoLastNewOrderExitRec() As Integer
        Dim anSigSourceNew() As EldeLin.TypePatternSystemInfo
        Dim anLongScoreNew() As Short
        Dim anShortScoreNew() As Short
        Dim aoOrders() As COrderStrategy
        Dim sSourceNew() As String
        Dim nNumNewOrders As Integer
        Dim nNumOrders As Integer
        Dim nNewRec As Integer
        Dim nExitRec As Integer
        Dim nRec As Integer
        Dim sNewSource As String
        Dim nStrategySource As Integer
        Dim nLastExitRec As Integer
        Dim anSource() As String
        Dim oNewSigSource As TypePatternSystemInfo
        Dim oCalculationResults As CCalculationsBase
        Dim oOrder As COrderStrategy
        Dim oTestCalc As System.Collections.Hashtable
        Dim nNewEntryRec As Integer
        Dim nOldExitRec As Integer
        Dim bAcceptSignal As Boolean
        Dim bPassedExits As Boolean
        Dim bOrderPassedExits As Boolean
        Dim nEndRec As Integer
        Dim nOldSignals As Integer
        Dim nNewSignals As Integer
        Dim nPartialExitRec As Integer
        Dim nPartialEntryRec As Integer
        Dim sNewSignalSource As String
        Dim nCurSource As Integer
        Dim nDupOldSig As Integer
        Dim sCurSource As String
        Dim nNewTolerance As Integer
        Dim nOtherEntryRec As Integer
        Dim nOtherExitRec As Integer
        Dim bNoDrawDown As Boolean
        Dim bCalc As Boolean
        Dim CurOrder As COrderStrategy
        Dim fDummyValue(0) As Single

        ' nNumRun is only an upper bound, and slots at or beyond the final nNumVotes stay Nothing.
        ReDim anVotedSignals(nNumRun - 1)
        ReDim anVotedSignalsSigSource(nNumRun - 1)
        ReDim anVotedLongScore(nNumRun - 1)
        ReDim anVotedShortScore(nNumRun - 1)
        ReDim aoVotedOrders(nNumRun - 1)
        ' nEndRec is the last record, inclusive: nStartRec 100 with nNumRec 50 gives 149. The
        ' arrays sized to nEndRec are filled in two ways: the score arrays by absolute record
        ' number, and the signal, record and source arrays by new-entry count.
        nEndRec = nStartRec + nNumRec - 1
        ReDim anSigNew(nEndRec)
        ReDim aoLastNewOrderExitRec(nEndRec)
        ReDim anSigSourceNew(nEndRec)
        ReDim anLongScoreNew(nEndRec)
        ReDim anShortScoreNew(nEndRec)
        ReDim aoOrders(nEndRec)
        ReDim sSourceNew(nEndRec)
        ReDim aoStrategy(nNumRun - 1)
        ' Hashtable.Add throws on a duplicate key, so members that have signals must have distinct
        ' UniqueIDs.
        oTestCalc = New Hashtable(nNumRun)

        'If we have no valid signals then don't even bother: return.

        For n = 0 To nNumRun - 1
            ' Pass the source vote lines to the result vote lines
            oSignals.ChildSignals(n) = aoStrategyRun(n).moSignals

            ' Add the votes and scores of each source strategy to the array of strategies that voted in this time period
            If aoStrategyRun(n).moSignals.NumVotedSignals(nPeriodicity, nCompression) > 0 Then
                ' For this DP, pass all the non-zero signals
                aoStrategyRun(n).moSignals.VotedSignalsRange(nPeriodicity, nCompression, nStartRec, nNumRec, anVotedSignals(nNumVotes), anVotedSignalsSigSource(nNumVotes), anVotedLongScore(nNumVotes), anVotedShortScore(nNumVotes))
                ' Orders, strategy and ID mapping all go into the same slot nNumVotes as the
                ' signal arrays, so one slot index reaches all of a member's data.
                aoStrategyRun(n).moSignals.GetOrders(nPeriodicity, nCompression, aoVotedOrders(nNumVotes))
                aoStrategy(nNumVotes) = CType(aoStrategyRun(n).moStrategy, CStrategyMain)
                oTestCalc.Add(aoStrategyRun(n).moSignals.UniqueID, nNumVotes)
                nNumVotes = nNumVotes + 1
            End If
        Next
        ' Returning here means neither ranking nor voting runs when no member produced signals.
        If nNumVotes = 0 Then VoteStrategiesClassic = False : Exit Function

        ' Rank each system on this DP - store those performance statistics
        moRanking.Analyze(oDP, nPeriodicity, nCompression, nStartRec, nNumRec, bOptimize, tSettings, oSymbol, oResult, oSignals, Nothing, Nothing)

        ' Vote the DP's signals to form the DP's final consensus signals.
        moVote.IgnoreReinforcedSignals = Not mbUseReinforcingSignals
        ' IgnoreReinforcedSignals must be set before Analyze so the vote uses the manager's
        ' setting.
        moVote.Analyze(oDP, nPeriodicity, nCompression, nStartRec, nNumRec, bOptimize, tSettings, oSymbol, oResult, oSignals, Nothing, Nothing)
        ' anOrigVote receives the record number of each consensus vote. Those numbers index the
        ' record-based arrays below, such as anSig2 and the members' score arrays.
        If oSignals.VotedSignals(nPeriodicity, nCompression, Nothing, anOrigVote, anSigSource, Nothing, Nothing) = 0 Then VoteStrategiesClassic = False : Exit Function

        ' Get the source signals that resulted in this final vote.
        nRes = oSignals.VotedSignalsRange(nPeriodicity, nCompression, nStartRec, nNumRec, anSig2, Nothing, Nothing, Nothing)
        ' anSig2 holds the consensus signal line for the range. nRes, its signal count, is passed
        ' on to each re-run of member exits.
        If nRes = 0 Then VoteStrategiesClassic = False : Exit Function
        ' nNumVotes is reused from here on as the count of consensus votes. Each anSource_ entry
        ' is a "|"-separated list whose element 1 is the first contributing strategy ID.
        nNumVotes = oSignals.VotedSignalsSource(nPeriodicity, nCompression, anSource_)

        Dim nTolerance As Integer = moVote.Tolerance

        Dim bMechanicalExits As Boolean = MechanicalExits

        ' Find the strategy from which each vote originated
        For n = 0 To nNumVotes - 1
            ' If this signal has not already been applied by one of the member systems, 
            ' back up and re-apply the original member system
            anSource = anSource_(n).Split("|")

            ' With a leading "|", Split yields an empty first element, so the strategies are
            ' counted from the text after it. For example, "|A|B|C" gives nNumStrategies 3, while
            ' anSource still has 4 elements.
            If anSource_(n).StartsWith("|") Then
                nNumStrategies = CType(anSource_(n).Substring(1), String).Split("|").Length
            Else
                nNumStrategies = anSource.Length
            End If

            bAcceptSignal = False
            oOrder = Nothing
            ' A source with no "|" has a single element and is skipped entirely.
            If anSource.Length > 1 Then
                sNewSource = ""
                ' If this signal has not been applied with full tolerance, reapply it.
                If mbAIStrategy AndAlso Not aoStrategy Is Nothing AndAlso nNumStrategies > 1 Then
                    Dim nMaxScore As Short = -1
                    For j = 0 To nNumRun - 1
                        If Not aoStrategy(j) Is Nothing Then
                            If anSource.Contains(aoStrategy(j).UniqueID) Then
                                Dim nScore As Short
                                ' The short score is used when the signal on the voted record
                                ' equals 2; the long score is used otherwise.
                                If anSig2(anOrigVote(n)) = 2 Then
                                    nScore = anVotedShortScore(j)(anOrigVote(n))
                                Else
                                    nScore = anVotedLongScore(j)(anOrigVote(n))
                                End If
                                Dim oSigSource As TypePatternSystemInfo = anVotedSignalsSigSource(j)(anOrigVote(n))
                                If nScore > nMaxScore Then
                                    sNewSource = aoStrategy(j).UniqueID
                                    nMaxScore = nScore
                                    oNewSigSource = oSigSource
                                End If
                            End If
                        End If
                    Next
                    If sNewSource.Length > 0 Then
                        nStrategySource = CInt(oTestCalc(sNewSource))
                        ' The extra count is the number of listed IDs beyond the first: "|A|B|C"
                        ' gives 4 - 2 = 2, so the label becomes "A (+2)".
                        If anSource.Length - 2 > 0 Then sNewSource = sNewSource & " (+" & CStr(anSource.Length - 2) & ")"
                        ' Re-runs the chosen member's exits from the vote record to nEndRec. With
                        ' a vote at 140 and nEndRec 149 that covers 149 - 140 + 1 = 10 records.
                        ' The resulting order and its exit record come back by reference.
                        bAcceptSignal = ApplyStrategyStops(aoStrategy(nStrategySource), oDP, anSig2, nRes, anOrigVote(n), nEndRec - anOrigVote(n) + 1, anVotedLongScore(nStrategySource), anVotedShortScore(nStrategySource), False, tSettings, oSymbol, oResult, nLastExitRec, oOrder)
                    End If
                Else
                    ' If this signal has not been applied with full tolerance, reapply it.
                    sNewSource = anSource(1)
                    nStrategySource = CInt(oTestCalc(sNewSource))
                    oNewSigSource = anVotedSignalsSigSource(nStrategySource)(anOrigVote(n))
                    If anSource.Length - 2 > 0 Then sNewSource = sNewSource & " (+" & CStr(anSource.Length - 2) & ")"
                    bAcceptSignal = ApplyStrategyStops(aoStrategy(nStrategySource), oDP, anSig2, nRes, anOrigVote(n), nEndRec - anOrigVote(n) + 1, anVotedLongScore(nStrategySource), anVotedShortScore(nStrategySource), False, tSettings, oSymbol, oResult, nLastExitRec, oOrder)
                End If
                If bAcceptSignal Then
                    bOrderPassedExits = True
                    ' The volatility-based overlap check runs only when exits neither reverse on
                    ' opposing signals nor are mechanical. It compares the larger of rows 0 and 1
                    ' of the short-term volatility calculation at the new order's signal entry
                    ' with the same value at the previous kept order's exit.
                    If Not mbExitOnReversingSignals AndAlso Not bMechanicalExits Then
                        oCalculationResults = CType(oDP, EldeLin.COTDPBase).GetDPCalculation(enuDPCalculationType.enuDPCalculationTypeVolatility, enuTerm.enuTermShort, fDummyValue)
                        nNewEntryRec = Math.Max(oCalculationResults.IntegerData(0, oOrder.nSigEntryRec), oCalculationResults.IntegerData(1, oOrder.nSigEntryRec))
                        If nNumOrders > 0 Then
                            CurOrder = aoOrders(nNumOrders - 1)
                            nOldExitRec = Math.Max(oCalculationResults.IntegerData(0, CurOrder.nExitRec), oCalculationResults.IntegerData(1, CurOrder.nExitRec))
                        Else
                            ' -1 marks that no order has been kept yet, so the check on the next
                            ' line is skipped and the order passes.
                            nOldExitRec = -1
                        End If
                        ' Both values must be positive for the comparison to apply. The new order
                        ' passes only if its value is strictly greater than the previous order's.
                        If nOldExitRec > 0 AndAlso nNewEntryRec > 0 Then bOrderPassedExits = nNewEntryRec > nOldExitRec
                    End If

                    ' Date checks need a calculated period. An order with no trade plan fails if
                    ' its entry date is after its own exit date, or if it is not after the
                    ' previous kept order's exit date. A default Date entry skips these checks.
                    If bOrderPassedExits And oDP.Period.Calculated Then
                        If oOrder.aoOrderTradePlan Is Nothing Then
                            If oOrder.dEntryDate <> Nothing Then
                                If oOrder.dEntryDate > oOrder.dExitDate Then
                                    bOrderPassedExits = False
                                ElseIf nNumOrders > 0 Then
                                    If oOrder.dEntryDate <= aoOrders(nNumOrders - 1).dExitDate Then
                                        bOrderPassedExits = False
                                    End If
                                End If

                            End If
                        ElseIf oOrder.aoOrderTradePlan.Length > 1 Then
                            If oOrder.aoOrderTradePlan(0).dDate > oOrder.aoOrderTradePlan(oOrder.aoOrderTradePlan.Length - 1).dDate Then
                                bOrderPassedExits = False
                            ElseIf nNumOrders > 0 Then
                                If aoOrders(nNumOrders - 1).aoOrderTradePlan Is Nothing Then
                                    If oOrder.aoOrderTradePlan(0).dDate <= aoOrders(nNumOrders - 1).dExitDate Then
                                        bOrderPassedExits = False
                                    End If
                                ElseIf oOrder.aoOrderTradePlan(0).dDate <= aoOrders(nNumOrders - 1).aoOrderTradePlan(aoOrders(nNumOrders - 1).aoOrderTradePlan.Length - 1).dDate Then
                                    bOrderPassedExits = False
                                End If
                            End If
                        End If
                    End If
                    ' On rejection, anSig2 is copied once, at the first rejection. The last stored
                    ' new entry is masked with the constant, and the order's record span in anSig2
                    ' is restored from that copy. The loop then moves on to the next vote.
                    If Not bOrderPassedExits Then
                        If anOrigSig Is Nothing Then
                            ReDim anOrigSig(anSig2.Length - 1)
                            anSig2.CopyTo(anOrigSig, 0)
                        End If
                        If nNumNewOrders > 0 Then
                            anSigNew(nNumNewOrders - 1) = anSigNew(nNumNewOrders - 1) And 252643312
                        End If
                        For i = oOrder.nSigEntryRec To oOrder.nExitRec
                            anSig2(i) = anOrigSig(i)
                        Next
                    Else
                        ' An order whose signal entry lies beyond nEndRec is neither stored nor
                        ' scored, but the vote-skipping below still uses its exit record.
                        If oOrder.nSigEntryRec <= nEndRec Then
                            If oOrder.bLong Then
                                anLongScoreNew(oOrder.nSigEntryRec) = oOrder.nADV
                            Else
                                anShortScoreNew(oOrder.nSigEntryRec) = oOrder.nADV
                            End If

                            ' Each non-zero signal in the order's span becomes a new vote-line
                            ' entry. A signal on the same record as the last stored entry is
                            ' OR-merged into that entry, and its source is overwritten.
                            For i = oOrder.nSigEntryRec To oOrder.nExitRec
                                If anSig2(i) <> 0 Then
                                    ' If the New entry is on the same rec then lump them together
                                    If nNumNewOrders > 0 AndAlso i = aoLastNewOrderExitRec(nNumNewOrders - 1) Then
                                        anSigNew(nNumNewOrders - 1) = anSigNew(nNumNewOrders - 1) Or anSig2(i)
                                        sSourceNew(nNumNewOrders - 1) = sNewSource
                                        anSigSourceNew(nNumNewOrders - 1) = oNewSigSource
                                    Else
                                        anSigNew(nNumNewOrders) = anSig2(i)
                                        aoLastNewOrderExitRec(nNumNewOrders) = i
                                        sSourceNew(nNumNewOrders) = sNewSource
                                        anSigSourceNew(nNumNewOrders) = oNewSigSource
                                        nNumNewOrders = nNumNewOrders + 1
                                    End If
                                End If
                            Next

                            ' Add the trade order to our list
                            aoOrders(nNumOrders) = oOrder
                            ' The order's sSource is the raw first-listed ID, not the selected AI
                            ' source and not the "(+n)" label.
                            aoOrders(nNumOrders).sSource = anSource(1)
                            nNumOrders = nNumOrders + 1

                            ' oOutputStrategy ends up as the strategy of the last kept order,
                            ' which later supplies the advisor cutoff.
                            nLastExitRec = oOrder.nExitRec
                            ' MAKE SURE WE HANG ON TO THE SOURCE STRATEGY FOR EACH ORDER!!!
                            oOutputStrategy = aoStrategy(nStrategySource)
                        End If
                        ' Skips consensus votes that fall before the kept order's exit. Setting n
                        ' to j - 1 makes Next resume at vote j, and if no later vote reaches the
                        ' exit record, the vote loop ends.
                        For j = n + 1 To nNumVotes - 1
                            If anOrigVote(j) >= oOrder.nExitRec Then
                                n = j - 1

                                Exit For
                            End If
                        Next
                        ' After a For that finishes without Exit For, j equals nNumVotes, so this
                        ' test tells the two outcomes apart.
                        If j <= nNumVotes - 1 Then Continue For
                        Exit For
                    End If
                Else
                    ' A multi-source vote whose member re-run produced no order masks the last
                    ' stored new entry with the constant.
                    If nNumNewOrders > 0 Then
                        anSigNew(nNumNewOrders - 1) = anSigNew(nNumNewOrders - 1) And 252643312
                    End If
                End If
            End If
        Next

        ' Make sure that the voting block of the advisor is cutting all non-signals
        If Not oOutputStrategy Is Nothing Then
            oClassicOTVotingBlock = oOutputStrategy.GetClassicOTVotingBlock
            If Not oClassicOTVotingBlock Is Nothing Then
                ' The statistics are read and written with oDP's own periodicity and compression,
                ' not with the parameters.
                oSignals.VotedStatistics(oDP.Periodicity, oDP.Compression, TradeStat)
                TradeStat.nAdvCutoff = CShort(oClassicOTVotingBlock.AdvisorCutOff)
                oSignals.SetVotedStatistics(oDP.Periodicity, oDP.Compression, TradeStat)
            End If
        End If
        If mbAIStrategy = False Then
            ' Outside AI mode the kept orders, the new-entry count and both score arrays go to a
            ' shared CBlockStops routine before the vote line is stored.
            CBlockStops.CalculateOrdersAdvisorV2(aoOrders, nNumOrders, nNumNewOrders, anLongScoreNew, anShortScoreNew)
        End If
        ' Pass the new vote lines data to the signal container
        oSignals.SetVoteLine(nPeriodicity, nCompression, oDP.NumRec, nNumNewOrders, anSigNew, aoLastNewOrderExitRec, anSigSourceNew, anLongScoreNew, anShortScoreNew)
        oSignals.SetOrders(nPeriodicity, nCompression, nNumOrders, aoOrders)
        oSignals.SetVoteLineSource(nPeriodicity, nCompression, nNumNewOrders, sSourceNew)
        VoteStrategiesClassic = True

    End Function

    ''' <summary>
    ''' Uses the first block the strategy has, in this order: stops, trade plans, fulcrum. Returns
    ''' False when none exists or when the block produces no order. Otherwise it returns the last
    ''' order produced and its exit record by reference.
    ''' </summary>
    Private Function ApplyStrategyStops(ByVal oStrategy As CStrategyMain, _
                                            ByVal oDP As CNSDPBase, _
                                            ByVal anSig() As Integer, _
                                            ByVal nNumSig As Integer, _
                                            ByVal nStartRec As Integer, _
                                            ByVal nNumRec As Integer, _
                                            ByVal anLongScore() As Short, _
                                            ByVal anShortScore() As Short, _
                                            ByVal bOptimize As Boolean, _
                                            ByRef tSettings As TypeAnalyzeSettings, _
                                            ByVal oSymbol As INSSymbol, _
                                            ByVal oResult As CVotingResultBase, _
                                            ByRef nLastExitRec As Integer, _
                                            ByRef oOrder As COrderStrategy) As Boolean

        Dim nNumOrders As Integer
        Dim bReversingSignals As Boolean
        Dim bCacheExits As Boolean
        Dim oBlock As CBlockTradePlans
        Dim oFulcrum As CBlockFulcrum
        Dim bOneOrderOnly As Boolean
        Dim oStops As CBlockStops
        Dim oOTDP As COTDPBase = CType(oDP, EldeLin.COTDPBase)
        ' aoOrders is declared with two elements and handed to the block, which returns the number
        ' of orders it filled.
        Dim aoOrders(1) As COrderStrategy

        oStops = oStrategy.GetStopsBlock
        If oStops Is Nothing Then
            oBlock = oStrategy.GetTradePlansBlock
            If oBlock Is Nothing Then
                oFulcrum = oStrategy.GetFulcrumBlock
                If oFulcrum Is Nothing Then Return False
            End If
        End If

        Try
            If Not oStops Is Nothing Then
                bReversingSignals = oStops.ReversingSignals
                bCacheExits = oStops.CacheExits
                ' While the stops run, exit caching is off and reversing signals follow the
                ' manager's setting. The Finally block restores both settings and resets the
                ' cache, even if ApplyStops throws.
                oStops.CacheExits = False

                oStops.ReversingSignals = mbExitOnReversingSignals
                nNumOrders = oStops.ApplyStops(oDP, oOTDP.ArrTBO, oDP.ArrClose, oOTDP.TradePeriodPC.NumBarsPerYear, tSettings.tCommissions, anLongScore, anShortScore, anSig, Nothing, nNumSig, aoOrders, nStartRec, nStartRec + nNumRec - 1, mbUseReinforcingSignals, False, oStops.MechanicalExits, True, True)
            ElseIf Not oBlock Is Nothing Then
                bOneOrderOnly = oBlock.OneOrderOnly
                ' Trade plan and fulcrum blocks are forced to produce a single order, and their
                ' previous setting is restored in Finally.
                oBlock.OneOrderOnly = True
                nNumOrders = oBlock.ApplyPlan(oDP, oOTDP, oOTDP.ArrTBO, oDP.ArrClose, oOTDP.TradePeriodPC.NumBarsPerYear, tSettings.tCommissions, anLongScore, anShortScore, anSig, Nothing, nNumSig, aoOrders, nStartRec, nStartRec + nNumRec - 1, oBlock.MechanicalExits)
            Else
                bOneOrderOnly = oFulcrum.OneOrderOnly
                oFulcrum.OneOrderOnly = True
                nNumOrders = oFulcrum.ApplyPlan(oDP, oOTDP, oOTDP.ArrTBO, oDP.ArrClose, oOTDP.TradePeriodPC.NumBarsPerYear, tSettings.tCommissions, anLongScore, anShortScore, anSig, Nothing, nNumSig, aoOrders, nStartRec, nStartRec + nNumRec - 1, oFulcrum.MechanicalExits)
            End If
        Finally
            If Not oStops Is Nothing Then
                oStops.ReversingSignals = bReversingSignals
                oStops.CacheExits = bCacheExits
                oStops.ResetCache()
            ElseIf Not oBlock Is Nothing Then
                oBlock.OneOrderOnly = bOneOrderOnly
            Else
                oFulcrum.OneOrderOnly = bOneOrderOnly
            End If
        End Try
        If nNumOrders = 0 Then Return False
        oOrder = aoOrders(nNumOrders - 1)
        nLastExitRec = oOrder.nExitRec
        Return True
    End Function


    ''' <summary>
    ''' Unlike the classic routine, this builds no orders of its own. It lets the manager's stops
    ''' block process a consensus copy and afterwards only assigns source labels.
    ''' </summary>
    Private Function VoteStrategiesExpress(ByVal aoStrategyRun() As TypeStrategyRun, ByVal nNumRun As Integer, ByVal oDP As CNSDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal bOptimize As Boolean, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As INSSymbol, ByVal oResult As CVotingResultBase, ByRef oSignals As CVotingSignalsBase) As Boolean

        Dim n As Integer
        Dim nRes As Integer
        Dim nInd As Integer
        Dim nTolerance As Integer
        Dim anOrigSignals() As Integer
        Dim anVotedSignals() As Integer
        Dim anOrigVote() As Integer
        Dim nNumVotes As Integer
        Dim sSourceStrategy() As String
        Dim nNumSignals As Integer
        Dim anSignals() As Integer
        Dim anVotedLongScore() As Short
        Dim anVotedShortScore() As Short
        Dim sSourceNew() As String
        Dim oConsensusSignals As CVotingSignalsBase
        Dim asSource() As String
        Dim bAddSignals As Boolean

        ' If we have no valid signals then don't even bother: return.
        For n = 0 To nNumRun - 1
            ' Pass the source vote lines to the result vote lines
            oSignals.ChildSignals(n) = aoStrategyRun(n).moSignals

            If aoStrategyRun(n).moSignals.NumVotedSignals(nPeriodicity, nCompression) > 0 Then
                bAddSignals = True
            End If
        Next
        ' No member with voted signals means no ranking, voting or stops are run.
        If bAddSignals = False Then VoteStrategiesExpress = False : Exit Function

        ' Rank each system on this DP - store those performance statistics
        moRanking.Analyze(oDP, nPeriodicity, nCompression, nStartRec, nNumRec, bOptimize, tSettings, oSymbol, oResult, oSignals, Nothing, Nothing)

        ' Vote the DP's signals to form the DP's final consensus signals.
        moVote.Analyze(oDP, nPeriodicity, nCompression, nStartRec, nNumRec, bOptimize, tSettings, oSymbol, oResult, oSignals, Nothing, Nothing)
        If oSignals.VotedSignals(nPeriodicity, nCompression, anOrigSignals, anOrigVote, Nothing, Nothing, Nothing) = 0 Then VoteStrategiesExpress = False : Exit Function
        nNumVotes = oSignals.VotedSignalsSource(nPeriodicity, nCompression, sSourceStrategy)

        ' Create a destination signals table that will capture the voting signals from the strategies in the ranking group
        oConsensusSignals = New CVotingSignals(msUniqueID, True, False, False, oSignals.NumChildSignals + 1)
        oSignals.CopyTo(oConsensusSignals, False, False, False)
        oConsensusSignals.ChildSignals(0) = oSignals
        For n = 0 To oSignals.NumChildSignals - 1
            oConsensusSignals.ChildSignals(n + 1) = oSignals.ChildSignals(n)
        Next

        'Create a new results object for strategy level.
        oResult = moResultsMgr.GetResult(msUniqueID, oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType)
        ' Apply stops to the consensus votes created by the ranking group
        moStops.Analyze(oDP, nPeriodicity, nCompression, nStartRec, nNumRec, bOptimize, tSettings, oSymbol, oResult, oConsensusSignals, Nothing, Nothing)
        oResult.Dispose()
        ' Copy the final output signals back to the strategy level storage object.
        oConsensusSignals.CopyTo(oSignals, True, True, True)

        ' After the stops pass, anSignals holds the final signal values and anVotedSignals their
        ' records. BinarySearch below relies on those records being in ascending order.
        nNumSignals = oSignals.VotedSignals(nPeriodicity, nCompression, anSignals, anVotedSignals, Nothing, Nothing, Nothing)
        If nNumSignals = 0 Then VoteStrategiesExpress = False : Exit Function
        ReDim sSourceNew(nNumSignals - 1)

        For n = 0 To nNumSignals - 1
            sSourceNew(n) = ""
            ' Signals for which MakeFullSignal returns True get the constant's bits OR-ed in.
            If MakeFullSignal(anSignals(n)) Then
                anSignals(n) = anSignals(n) Or 50331648
            End If
        Next

        ' Find the strategy from which each vote originated
        For n = 0 To nNumVotes - 1
            asSource = sSourceStrategy(n).Split("|")
            If asSource.Length > 1 Then
                If asSource.Length - 2 > 0 Then asSource(1) = asSource(1) & " (+" & CStr(asSource.Length - 2) & ")"
                ' Each original vote is matched to a final signal by record number. A vote whose
                ' record has no final signal gets a negative result and is ignored, so that final
                ' signal's label stays empty.
                nInd = System.Array.BinarySearch(Of Integer)(anVotedSignals, anOrigVote(n))
                If nInd >= 0 Then sSourceNew(nInd) = asSource(1)
            End If
        Next

        ' Fill the voting line source array using the source lines array.
        oSignals.SetVoteLineSource(nPeriodicity, nCompression, nNumSignals, sSourceNew)
        VoteStrategiesExpress = True

    End Function

    ''' <summary>
    ''' Searches from nSigRec back to nSigRec - nTolerance, clamped at 0, and returns the first
    ''' order whose nSigEntryRec equals the record being checked. On each record lower order indices
    ''' win. Orders whose source is the trade plan block match only at nSigRec itself. Example:
    ''' nSigRec 50 with tolerance 3 checks records 50, 49, 48 and 47. Returns -1 when the array is
    ''' Nothing or no order matches.
    ''' </summary>
    Private Function FindOrder(ByVal nSigRec As Integer, ByVal nTolerance As Integer, ByVal aoOrders() As COrderStrategy) As Integer
        Dim n, i, nStartRec As Integer
        Dim nNumOrders As Integer

        If aoOrders Is Nothing Then Return -1
        nNumOrders = aoOrders.Length

        nStartRec = Math.Max(0, nSigRec - nTolerance)
        ' Starting with the newest possible signal, see if an individual strategy had this order
        For i = nSigRec To nStartRec Step -1
            For n = 0 To nNumOrders - 1
                ' If the orders are the same, return this order.
                If (StrComp(aoOrders(n).sSource, CBlockTradePlans.BlockName, CompareMethod.Text) <> 0 Or StrComp(aoOrders(n).sSource, CBlockTradePlans.BlockName, CompareMethod.Text) = 0 And i = nSigRec) And aoOrders(n).nSigEntryRec = i Then
                    Return n
                End If
            Next
        Next
        Return -1

    End Function

    ''' <summary>
    ''' Appends one order's signal records to destination arrays that are kept in ascending record
    ''' order. A record not after the last written record is merged into the last entry instead of
    ''' starting a new one. Scores are copied by absolute record index, and nRec returns the last
    ''' record touched.
    ''' </summary>
    Private Sub CopyOrder(ByVal sStrategy As String, ByVal oOrder As COrderStrategy, ByVal anSrcSig() As Integer, ByVal anLongSrcScore() As Short, ByVal anShortSrcScore() As Short, ByRef nRec As Integer, ByRef anDstSig() As Integer, ByRef anDstRec() As Integer, ByRef anLongDstScore() As Short, ByRef anShortDstScore() As Short, ByRef anDstStrategy() As String, ByRef nNumDstRec As Integer)
        Dim nPrevRec As Integer
        Dim i As Integer

        ' nPrevRec -1 for empty destinations makes the first record always open a new entry.
        If nNumDstRec > 0 Then nPrevRec = anDstRec(nNumDstRec - 1) Else nPrevRec = -1

        With oOrder
            ' Add the signals for this order
            If .nSigEntryRec <= nPrevRec Then
            Else
                nNumDstRec = nNumDstRec + 1
                nPrevRec = .nSigEntryRec
            End If
            ' Clears bit value 1 for a long order or 2 for a short one in the current entry, then
            ' ORs in the low three bits of the source signal at the signal entry record.
            If .bLong Then
                anDstSig(nNumDstRec - 1) = anDstSig(nNumDstRec - 1) And Not 1
            Else
                anDstSig(nNumDstRec - 1) = anDstSig(nNumDstRec - 1) And Not 2
            End If
            anDstSig(nNumDstRec - 1) = anDstSig(nNumDstRec - 1) Or (anSrcSig(.nSigEntryRec) And 7)
            anLongDstScore(.nSigEntryRec) = anLongSrcScore(.nSigEntryRec)
            anShortDstScore(.nSigEntryRec) = anShortSrcScore(.nSigEntryRec)
            anDstRec(nNumDstRec - 1) = .nSigEntryRec
            anDstStrategy(nNumDstRec - 1) = sStrategy
            nRec = .nSigEntryRec
            ' Add the entry signals
            If .nEntryRec > .nSigEntryRec Then
                If .nEntryRec <= nPrevRec Then
                Else
                    nNumDstRec = nNumDstRec + 1
                    nPrevRec = .nEntryRec
                End If
                anLongDstScore(.nEntryRec) = anLongSrcScore(.nEntryRec)
                anShortDstScore(.nEntryRec) = anShortSrcScore(.nEntryRec)
                anDstRec(nNumDstRec - 1) = .nEntryRec
                anDstStrategy(nNumDstRec - 1) = sStrategy
                nRec = .nEntryRec
            End If
            anDstSig(nNumDstRec - 1) = anDstSig(nNumDstRec - 1) Or (anSrcSig(.nEntryRec) And 252917760)

            ' Add the advisor signals for this order
            For i = .nEntryRec + 1 To .nSigExitRec
                If anSrcSig(i) And 1536 Then
                    If i <= nPrevRec Then
                    Else
                        nNumDstRec = nNumDstRec + 1
                        nPrevRec = i
                    End If
                    anDstSig(nNumDstRec - 1) = anSrcSig(i) And 1536
                    anLongDstScore(i) = anLongSrcScore(i)
                    anShortDstScore(i) = anShortSrcScore(i)
                    anDstRec(nNumDstRec - 1) = i
                    anDstStrategy(nNumDstRec - 1) = sStrategy
                    nRec = i
                End If
            Next
            ' Add the exit signals
            If .nExitExecution <> 0 Then
                If .nSigExitRec <= nPrevRec Then
                Else
                    nNumDstRec = nNumDstRec + 1
                    nPrevRec = .nSigExitRec
                End If
                anDstSig(nNumDstRec - 1) = anDstSig(nNumDstRec - 1) Or (anSrcSig(.nSigExitRec) And 2032)
                anDstRec(nNumDstRec - 1) = .nSigExitRec
                anDstStrategy(nNumDstRec - 1) = sStrategy
                nRec = .nSigExitRec
                If .nExitRec > .nSigExitRec Then
                    If .nExitRec <= nPrevRec Then
                    Else
                        nNumDstRec = nNumDstRec + 1
                        nPrevRec = .nExitRec
                    End If
                    anDstRec(nNumDstRec - 1) = .nExitRec
                    anDstStrategy(nNumDstRec - 1) = sStrategy
                    nRec = .nExitRec
                End If
                anDstSig(nNumDstRec - 1) = anDstSig(nNumDstRec - 1) Or (anSrcSig(.nExitRec) And 252444672)
            End If
        End With

    End Sub

End Class
