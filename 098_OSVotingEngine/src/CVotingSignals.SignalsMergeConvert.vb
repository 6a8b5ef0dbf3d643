' Keeps a strategy's signals and orders consistent while they are edited, spliced from another
' signal set, remapped to another data series and summarised into statistics. Record numbers are
' bar indices, and tVoteLine.anRec is kept sorted so BinarySearch can find a signal's position.
' That one position indexes anSig and, when they are filled, asSources and aoAIInfo, so every
' removal shifts all of them together. Orders in aoOrders are searched from the newest back and
' are expected in ascending entry order. CalcStatistics resets tStats and fills it through
' CalcSignalStats and CalcProfitStats, and FindOrder by record ties each signal to the order that
' supplies its fulcrum, ADV and source.
Imports EldeLin
Imports OSUtility
Imports OSUtility.Util
Imports OSUtility.modProfit
Imports OSUtility.modUtilityMain
Imports OSUtility.CStrategyBlockUtils

Partial Public Class CVotingSignals
    Inherits EldeLin.CVotingSignalsBase
    Implements System.IComparable

    Partial Private Class TypeSignals
        Implements System.IComparable
        'Filtering and analysis related signal properties
        'Statistics

        Friend Sub RemoveOrder(ByVal oOrder As COrderStrategy)
            Dim nOrderRec As Integer, iSignalRec As Integer

            ' FindOrder matches on all four entry and exit record fields, not on the object, so an
            ' equal copy is found too. A result of -1 skips the whole removal.
            nOrderRec = FindOrder(oOrder)
            If nOrderRec >= 0 AndAlso nOrderRec < nNumOrders Then
                ' Later orders are shifted down one slot to close the gap. Nothing needs shifting
                ' when the removed order is the last one.
                If nOrderRec < nNumOrders - 1 Then
                    Array.Copy(aoOrders, nOrderRec + 1, aoOrders, nOrderRec, nNumOrders - nOrderRec - 1)
                End If

                'Delete all of the signals associated with the order
                With oOrder
                    ' Only the signals strictly between the entry record and the signal exit
                    ' record are removed, so those two records stay in the vote line. RemoveSignal
                    ' looks each record up by value, so a record with no signal is ignored.
                    For iSignalRec = .nEntryRec + 1 To .nSigExitRec - 1
                        RemoveSignal(iSignalRec)
                    Next iSignalRec
                End With

                'Delete the order
                nNumOrders -= 1
                ' Shrinking the upper bound drops the duplicated last slot left by the shift. At a
                ' count of zero the bound is -1, which gives an empty array rather than Nothing.
                ReDim Preserve aoOrders(nNumOrders - 1)
            End If
        End Sub

        ''' <summary>
        ''' Deletes the vote-line entry whose record equals nSigRec and keeps the parallel arrays
        ''' aligned. Example: anRec {3,7,12} and removing 7 finds position 1, moves 12 into slot 1
        ''' and shrinks the array to {3,12}. A record that is not present makes BinarySearch return
        ''' a negative value, so the call does nothing.
        ''' </summary>
        Friend Sub RemoveSignal(ByVal nSigRec As Integer)
            Dim nPos As Integer

            nPos = Array.BinarySearch(tVoteLine.anRec, nSigRec)
            ' A match at or past nNumSignals is rejected, so only live entries are removed.
            If nPos >= 0 AndAlso nPos < tVoteLine.nNumSignals Then
                If nPos < tVoteLine.nNumSignals - 1 Then
                    Array.Copy(tVoteLine.anRec, nPos + 1, tVoteLine.anRec, nPos, tVoteLine.nNumSignals - nPos - 1)
                    Array.Copy(tVoteLine.anSig, nPos + 1, tVoteLine.anSig, nPos, tVoteLine.nNumSignals - nPos - 1)
                    ' Sources and AI info are shifted only when they exist, so a signal set
                    ' without them keeps its empty arrays.
                    If nNumSources > 0 Then Array.Copy(asSources, nPos + 1, asSources, nPos, tVoteLine.nNumSignals - nPos - 1)
                    If nNumAIInfo > 0 Then Array.Copy(aoAIInfo, nPos + 1, aoAIInfo, nPos, tVoteLine.nNumSignals - nPos - 1)
                End If

                tVoteLine.nNumSignals -= 1
                ReDim Preserve tVoteLine.anRec(tVoteLine.nNumSignals - 1)
                ReDim Preserve tVoteLine.anSig(tVoteLine.nNumSignals - 1)
                If nNumSources > 0 Then
                    ' The source count is reset to the new signal count, so a partly filled source
                    ' list ends up sized like the vote line.
                    nNumSources = tVoteLine.nNumSignals
                    ReDim Preserve asSources(nNumSources - 1)
                End If
                If nNumAIInfo > 0 Then
                    nNumAIInfo = tVoteLine.nNumSignals
                    ReDim Preserve aoAIInfo(nNumAIInfo - 1)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Copies the source's long and short scores for nStartRec through nEndRec, both inclusive,
        ''' into the same indices here and leaves other records alone. Example: start 10 and end 14
        ''' copy 5 values starting at index 10. An empty range does nothing, but a source with no
        ''' long scores clears both score arrays here completely.
        ''' </summary>
        Private Sub MergeScoresV1(ByVal tSourceSignals As TypeSignals, ByVal nStartRec As Integer, ByVal nEndRec As Integer)
            Dim nNumRec As Integer

            nNumRec = nEndRec - nStartRec + 1
            If nNumRec > 0 Then
                If tSourceSignals.anLongScore Is Nothing OrElse tSourceSignals.anLongScore.Length = 0 Then
                    ReDim anLongScore(-1)
                    ReDim anShortScore(-1)
                    Exit Sub
                End If

                ' The array is reallocated, and so zeroed, only when its length differs from the
                ' source's, so both sides share record indexing and values outside the range
                ' survive when the lengths already match.
                If anLongScore Is Nothing OrElse anLongScore.Length <> tSourceSignals.anLongScore.Length Then
                    ReDim anLongScore(tSourceSignals.anLongScore.Length - 1)
                End If
                If anShortScore Is Nothing OrElse anShortScore.Length <> tSourceSignals.anLongScore.Length Then
                    ReDim anShortScore(tSourceSignals.anShortScore.Length - 1)
                End If
                Array.Copy(tSourceSignals.anLongScore, nStartRec, anLongScore, nStartRec, nNumRec)
                Array.Copy(tSourceSignals.anShortScore, nStartRec, anShortScore, nStartRec, nNumRec)
            End If
        End Sub

        ''' <summary>
        ''' Same range copy as the scores, applied to the per-record source names.
        ''' </summary>
        Private Sub MergeSourcesV1(ByVal tSourceSignals As TypeSignals, ByVal nStartRec As Integer, ByVal nEndRec As Integer)
            Dim nNumRec As Integer

            nNumRec = nEndRec - nStartRec + 1
            If nNumRec > 0 Then
                ' A source with no names wipes every name here, not just the range.
                If tSourceSignals.asSources Is Nothing OrElse tSourceSignals.asSources.Length = 0 Then
                    ReDim asSources(-1)
                    Exit Sub
                End If

                If asSources Is Nothing OrElse asSources.Length <> tSourceSignals.asSources.Length Then
                    ReDim asSources(tSourceSignals.asSources.Length - 1)
                End If
                Array.Copy(tSourceSignals.asSources, nStartRec, asSources, nStartRec, nNumRec)
            End If
        End Sub

        ''' <summary>
        ''' Same range copy, applied to the AI probe objects. A source without any probes clears
        ''' them all here.
        ''' </summary>
        Private Sub MergeAIInfo(ByVal tSourceSignals As TypeSignals, ByVal nStartRec As Integer, ByVal nEndRec As Integer)
            Dim nNumRec As Integer

            nNumRec = nEndRec - nStartRec + 1
            If nNumRec > 0 Then
                If tSourceSignals.aoAIInfo Is Nothing OrElse tSourceSignals.aoAIInfo.Length = 0 Then
                    ReDim aoAIInfo(-1)
                    Exit Sub
                End If

                If aoAIInfo Is Nothing OrElse aoAIInfo.Length <> tSourceSignals.aoAIInfo.Length Then
                    ReDim aoAIInfo(tSourceSignals.aoAIInfo.Length - 1)
                End If
                Array.Copy(tSourceSignals.aoAIInfo, nStartRec, aoAIInfo, nStartRec, nNumRec)
            End If
        End Sub

        ''' <summary>
        ''' Keeps this set's orders that enter before nStartRec and replaces everything from the cut
        ''' onward with the source's orders from a chosen point to its end.
        ''' </summary>
        Private Sub MergeOrders(ByVal tSourceSignals As TypeSignals, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal bOverwriteEntireSection As Boolean)
            Dim nFirstSourceOrder As Integer, nFirstOrder As Integer
            Dim nEndOfOrdersInSection As Integer, nNumOrdersFromSource As Integer
            Dim aoSrcOrder() As COrderStrategy
            Dim iOrder As Integer

            'Find the first order that occurs at or after the cut-off
            nFirstSourceOrder = -1
            nFirstOrder = -1
            ' The first order entering at or after nStartRec marks where the kept prefix ends. If
            ' no order qualifies, every existing order is kept.
            For iOrder = 0 To nNumOrders - 1
                If aoOrders(iOrder).nSigEntryRec >= nStartRec Then
                    nFirstOrder = iOrder
                    Exit For
                End If
            Next iOrder
            If nFirstOrder < 0 Then
                nEndOfOrdersInSection = nNumOrders
            Else
                nEndOfOrdersInSection = nFirstOrder
            End If

            'Find the first signal that will get used from the source order list
            For iOrder = 0 To tSourceSignals.nNumOrders - 1
                If tSourceSignals.aoOrders(iOrder).nSigEntryRec >= nStartRec Then
                    ' A source order is taken only if it enters at or after the last kept order's
                    ' exit record, so spliced orders cannot overlap kept ones. Example: the last
                    ' kept order exits at 50 and source orders enter at 45 and 60, so the splice
                    ' starts with the one at 60.
                    If nEndOfOrdersInSection <= 0 OrElse tSourceSignals.aoOrders(iOrder).nSigEntryRec >= aoOrders(nEndOfOrdersInSection - 1).nExitRec Then
                        nFirstSourceOrder = iOrder
                        Exit For
                    End If
                End If
            Next iOrder
            If nFirstSourceOrder < 0 Then
                'No orders from the source signals will be used
                If nFirstOrder >= 0 Then
                    'Have the original signals end right before the section to overwrite
                    nNumOrders = nFirstOrder
                    ReDim Preserve aoOrders(nNumOrders - 1)
                End If
                Exit Sub
            Else
                If nFirstOrder < 0 Then
                    'We are adding to the end of the original signals
                    If nNumOrders > 0 AndAlso aoOrders(nNumOrders - 1).nExitExecution = 496 Then
                        'Don't add signals that are after original signals end, because the end of data stop will cut them out anyway
                        Exit Sub
                    Else
                        ' When appending, the source orders go immediately after the existing
                        ' ones.
                        nFirstOrder = nNumOrders
                    End If
                End If
            End If
            ' Every source order from nFirstSourceOrder to the end of the source list is taken.
            nNumOrdersFromSource = tSourceSignals.nNumOrders - nFirstSourceOrder

            ' The source array is cloned before this set's array is resized and filled.
            aoSrcOrder = CType(tSourceSignals.aoOrders.Clone, COrderStrategy())

            'Resize the original order if needed
            If nFirstOrder + nNumOrdersFromSource <> nNumOrders Then
                ' ReDim Preserve keeps slots 0 to nFirstOrder-1, and the copy then fills the rest.
                ' Example: nFirstOrder 3 with 4 source orders gives 7 orders, with slots 3 to 6
                ' from the source.
                nNumOrders = nFirstOrder + nNumOrdersFromSource
                ReDim Preserve aoOrders(nNumOrders - 1)
            End If

            'Replace the original orders with source orders
            If nNumOrdersFromSource > 0 Then Array.Copy(aoSrcOrder, nFirstSourceOrder, aoOrders, nFirstOrder, nNumOrdersFromSource)
        End Sub

        ''' <summary>
        ''' Linear search that needs an exact, case-sensitive system name plus equal periodicity and
        ''' compression. The first match wins, and -1 means none.
        ''' </summary>
        Public Function FindTrack(ByVal sName As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
            Dim iTrack As Integer

            For iTrack = 0 To nNumTracks - 1
                If atTracks(iTrack).sSystem = sName And atTracks(iTrack).nPeriodicity = nPeriodicity And atTracks(iTrack).nCompression = nCompression Then
                    Return iTrack
                End If
            Next iTrack
            Return -1
        End Function

        Public Function FindFilter(ByVal sName As String) As Integer
            Dim iFilter As Integer

            For iFilter = 0 To nNumFilters - 1
                ' The name comparison ignores case. The first match wins, and -1 means none.
                If String.Compare(atFilters(iFilter).sName, sName, True) = 0 Then
                    Return iFilter
                End If
            Next iFilter
            Return -1
        End Function

        ''' <summary>
        ''' Rebuilds the score arrays and order list in oDPTo's record numbering. The new arrays are
        ''' sized to oDPTo.NumRec, so every converted record must stay below that count.
        ''' </summary>
        Public Sub Convert(ByVal oDPFrom As COTDPBase, ByVal oDPTo As COTDPBase, ByVal oSymbolTo As INSSymbol, ByVal tCommissions As TypeTradeCommissions)
            Dim iSigRec As Integer, iSigRecNew As Integer
            Dim iRecFrom As Integer, iRecTo As Integer, iSigRunNew As Integer
            Dim anSigNew() As Short, aoOrdersNew() As COrderStrategy, tProfit As TypeProfit, oProfitData As CProfitData = Nothing
            Dim bTargetOrderEndsAtLastBar As Boolean
            Dim bExactMatch As Boolean

            ReDim anSigNew(oDPTo.NumRec - 1)
            ReDim aoOrdersNew(oDPTo.NumRec - 1)

            'If the <From> DP is a different periodicity or compression or symbol
            'then signals will not match exactly
            bExactMatch = oDPFrom.Periodicity = oDPTo.Periodicity AndAlso oDPFrom.Compression = oDPTo.Compression AndAlso String.Compare(oDPFrom.Symbol, oDPTo.Symbol, True) = 0

            'Convert the long scores
            If anLongScore IsNot Nothing Then
                ' For each nonzero score, ConvertRecord gives a target record, and all target
                ' records after the previous mapped one up to it get that score, so the gaps are
                ' filled. Example: scores at source 4 and 9 mapping to 10 and 22 fill targets 0 to
                ' 10 with the first score and 11 to 22 with the second.
                iRecFrom = -1
                For iRecTo = 0 To anLongScore.Length - 1
                    If anLongScore(iRecTo) <> 0 Then
                        iSigRecNew = ConvertRecord(oDPFrom, oDPTo, iRecTo, bExactMatch, True)
                        If iSigRecNew >= 0 Then
                            For iSigRec = iRecFrom + 1 To iSigRecNew
                                anSigNew(iSigRec) = anLongScore(iRecTo)
                            Next iSigRec
                        End If
                        iRecFrom = iSigRecNew
                    End If
                Next iRecTo
            End If
            ' Target records never reached keep a score of 0. A fresh array is then allocated so
            ' the short pass does not inherit long values.
            anLongScore = anSigNew
            ReDim anSigNew(oDPTo.NumRec - 1)

            'Convert the short scores
            If anShortScore IsNot Nothing Then
                iRecFrom = -1
                For iRecTo = 0 To anShortScore.Length - 1
                    If anShortScore(iRecTo) <> 0 Then
                        iSigRecNew = ConvertRecord(oDPFrom, oDPTo, iRecTo, bExactMatch, True)
                        If iSigRecNew >= 0 Then
                            For iSigRec = iRecFrom + 1 To iSigRecNew
                                anSigNew(iSigRec) = anShortScore(iRecTo)
                            Next iSigRec
                        End If
                        iRecFrom = iSigRecNew
                    End If
                Next iRecTo
            End If
            anShortScore = anSigNew

            'Convert the orders
            For iSigRec = 0 To nNumOrders - 1
                ' ConvertOrder writes into slot iSigRunNew, and the slot advances only on success
                ' or in the open-position fallback. A failed order is therefore overwritten by the
                ' next one.
                Select Case ConvertOrder(oDPFrom, oDPTo, bExactMatch, aoOrders(iSigRec), aoOrdersNew(iSigRunNew))
                    Case True
                        'Order was converted successfully
                        iSigRunNew += 1
                    Case Else
                        ' The fallback applies only to an order that enters on the last source bar
                        ' and whose exit record is still 0.
                        If aoOrders(iSigRec).nEntryRec = oDPFrom.NumRec - 1 And aoOrders(iSigRec).nExitRec = 0 Then
                            'Order was not converted and its an open position.
                            'In this case just add an open position on the last day.

                            'Calculate profit on last bar
                            If Not bTargetOrderEndsAtLastBar Then
                                ' Profit data for the target symbol is fetched once, on the first
                                ' fallback, and reused for any later one.
                                oProfitData = CProfitData.GetProfitData(oSymbolTo, oDPTo)
                                bTargetOrderEndsAtLastBar = True
                            End If
                            With aoOrdersNew(iSigRunNew)
                                ' The entry record comes from whatever ConvertOrder left in the
                                ' slot. The exit is forced to the target's last bar and priced at
                                ' its close, each value paired with its exchange rate.
                                .fEntryValue = oDPTo.Open(.nEntryRec)
                                oProfitData.SetExchangeRate(.nEntryRec, .fEntryValue)
                                .fEntryExchangeRate = oProfitData.ExchangeRate
                                .fMargin = oProfitData.Margin
                                .nSigExitRec = oDPTo.NumRec - 1
                                .dSigExitDate = oDPTo.Date(.nSigExitRec)
                                .nExitRec = oDPTo.NumRec - 1
                                .nExitExecution = 251658240
                                .fExitValue = oDPTo.Close(oDPTo.NumRec - 1)
                                oProfitData.SetExchangeRate(.nExitRec, .fExitValue)
                                .fExitExchangeRate = oProfitData.ExchangeRate
                            End With
                            ' Profit is recalculated for the forced-closed order on the target
                            ' series.
                            tProfit.Calculate(oDPTo.ArrTBO, oDPTo.TradePeriodPC.NumBarsPerYear, oProfitData, tCommissions, aoOrdersNew(iSigRunNew))
                            iSigRunNew += 1
                        End If
                End Select
            Next

            ' The array is trimmed to the orders actually produced, and zero orders leave an empty
            ' array.
            ReDim Preserve aoOrdersNew(iSigRunNew - 1)
            aoOrders = aoOrdersNew
            nNumOrders = iSigRunNew
        End Sub

        ''' <summary>
        ''' Maps an order's signal entry, entry, signal exit and exit records through ConvertRecord,
        ''' and each mapped record must exist in the vote line. It returns False at the first record
        ''' that fails. oOrderDst starts as oOrderSrc and fields are overwritten as they succeed, so
        ''' after a False it can hold a partly converted order.
        ''' </summary>
        Public Function ConvertOrder(ByVal oDPFrom As COTDPBase, ByVal oDPTo As COTDPBase, ByVal bExactMatch As Boolean, ByVal oOrderSrc As COrderStrategy, ByRef oOrderDst As COrderStrategy) As Boolean
            Dim nSigRecFrom As Integer, nSigRecTo As Integer, nSignalPos As Integer

            oOrderDst = oOrderSrc

            nSigRecTo = ConvertRecord(oDPFrom, oDPTo, oOrderSrc.nSigEntryRec, bExactMatch, False)
            If nSigRecTo < 0 Then
                Return False
            End If
            nSignalPos = Array.BinarySearch(Of Int32)(tVoteLine.anRec, nSigRecTo)
            If nSignalPos < 0 Then
                Return False
            End If
            ' When neither series has a calculated Period, the signal word at the mapped record
            ' must also have a bit of one of these masks set, or the order is rejected.
            If Not oDPFrom.Period.Calculated And Not oDPTo.Period.Calculated AndAlso (tVoteLine.anSig(nSignalPos) And 7) = 0 AndAlso (tVoteLine.anSig(nSignalPos) And 14336) = 0 Then Return False
            oOrderDst.nSigEntryRec = nSigRecTo
            oOrderDst.dSigEntryDate = oDPTo.Date(nSigRecTo)

            nSigRecFrom = oOrderSrc.nEntryRec
            If nSigRecFrom <> oOrderSrc.nSigEntryRec Then
                'Only convert the entry rec if it is different from the signal entry rec.  This way no matter what changes
                'are made to the the convertion of signal entry recs, these 2 recs will always have the same target mapping record.

                nSigRecTo = ConvertRecord(oDPFrom, oDPTo, oOrderSrc.nEntryRec, bExactMatch, False)
                If nSigRecTo < 0 Then
                    Return False
                End If
                nSignalPos = Array.BinarySearch(Of Int32)(tVoteLine.anRec, nSigRecTo)
                If nSignalPos < 0 Then
                    Return False
                End If
                ' This uses the same Period check as the signal entry, with its own mask for entry
                ' records.
                If Not oDPFrom.Period.Calculated And Not oDPTo.Period.Calculated AndAlso (tVoteLine.anSig(nSignalPos) And 196608) = 0 Then Return False
            End If
            ' If the two source records are equal, nSigRecTo still holds the signal entry mapping,
            ' so both fields get the same target.
            oOrderDst.nEntryRec = nSigRecTo

            nSigRecFrom = oOrderSrc.nSigExitRec
            nSigRecTo = ConvertRecord(oDPFrom, oDPTo, oOrderSrc.nSigExitRec, bExactMatch, False)
            If nSigRecTo < 0 Then
                Return False
            End If
            nSignalPos = Array.BinarySearch(Of Int32)(tVoteLine.anRec, nSigRecTo)
            If nSignalPos < 0 Then
                Return False
            End If
            ' The mask check for signal exit records, applied under the same Period condition.
            If Not oDPFrom.Period.Calculated And Not oDPTo.Period.Calculated AndAlso (tVoteLine.anSig(nSignalPos) And 496) = 0 AndAlso (tVoteLine.anSig(nSignalPos) And 14336) = 0 Then Return False
            oOrderDst.nSigExitRec = nSigRecTo
            oOrderDst.dSigExitDate = oDPTo.Date(nSigRecTo)

            If oOrderSrc.nExitRec <> oOrderSrc.nSigExitRec Then
                'Only convert the exit rec if it is different from the signal entry rec.  This way no matter what changes
                'are made to the the convertion of signal exit recs, these 2 recs will always have the same target mapping record.

                nSigRecTo = ConvertRecord(oDPFrom, oDPTo, oOrderSrc.nExitRec, bExactMatch, False)
                If nSigRecTo < 0 Then
                    Return False
                End If
                nSignalPos = Array.BinarySearch(Of Int32)(tVoteLine.anRec, nSigRecTo)
                If nSignalPos < 0 Then
                    Return False
                End If
                ' The mask test for exit records. When the source exit equals the signal exit,
                ' this step is skipped and the signal exit mapping is reused.
                If Not oDPFrom.Period.Calculated And Not oDPTo.Period.Calculated AndAlso (tVoteLine.anSig(nSignalPos) And 786432) = 0 Then Return False
            End If
            oOrderDst.nExitRec = nSigRecTo

            Return True
        End Function

        Public Function GetSignalsRange(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef anSig() As Integer, ByRef atPatternInfo() As TypePatternSystemInfo, ByRef anLongScore() As Short, ByRef anShortScore() As Short) As Integer
            'Returns the record number that matches the record that follows nStartRec + nNumRec range.
            'i.e. the next record that follows the range passed in

            If tVoteLine.GetSignalsRange(nStartRec, nNumRec, anSig, atPatternInfo) = 0 Then
                atPatternInfo = Nothing
                anLongScore = Nothing
                anShortScore = Nothing
                Return 0
            Else
                ' The whole score arrays are copied, not just the requested range, so callers
                ' index them by absolute record. A missing score array leaves the caller's
                ' argument as it was passed.
                If Me.anLongScore IsNot Nothing Then
                    ReDim anLongScore(Me.anLongScore.Length - 1)
                    Me.anLongScore.CopyTo(anLongScore, 0)
                End If
                If Me.anShortScore IsNot Nothing Then
                    ReDim anShortScore(Me.anShortScore.Length - 1)
                    Me.anShortScore.CopyTo(anShortScore, 0)
                End If
                Return nStartRec + nNumRec
            End If
        End Function

        ''' <summary>
        ''' Clamps the count to the signal count, allocates asSources at the vote line's size and
        ''' copies the first names. Example: 5 signals with 3 names gives nNumSources 3, and slots 3
        ''' and 4 stay Nothing.
        ''' </summary>
        Public Sub SetSignalsSource(ByVal asSource() As String, ByVal nNumSignalsSource As Integer)
            If nNumSignalsSource > tVoteLine.nNumSignals Then nNumSignalsSource = tVoteLine.nNumSignals
            ReDim asSources(tVoteLine.nNumSignals - 1)
            nNumSources = nNumSignalsSource
            Array.Copy(asSource, asSources, nNumSignalsSource)
        End Sub

        ''' <summary>
        ''' Same clamping and allocation as SetSignalsSource, applied to the AI probes.
        ''' </summary>
        Public Sub SetAIInfo(ByVal aoAIInfo() As CAIProbe, ByVal nNumAIInfo As Integer)
            If nNumAIInfo > tVoteLine.nNumSignals Then nNumAIInfo = tVoteLine.nNumSignals
            Me.aoAIInfo = New CAIProbe(tVoteLine.nNumSignals - 1) {}
            Me.nNumAIInfo = nNumAIInfo
            Array.Copy(aoAIInfo, Me.aoAIInfo, nNumAIInfo)
        End Sub

        Public Sub CalcStatistics(ByVal oDP As COTDPBase, ByVal nNumBarsPerYear As Integer, ByVal oSymbol As INSSymbol, ByVal oProfitData As IProfitData, ByVal nRec As Integer, ByVal nBegBT As Integer, ByVal nLenBT As Integer, ByVal nBegFT As Integer, ByVal nLenFT As Integer, ByVal bAllStrategies As Boolean, ByVal tAnalyzeSettings As TypeAnalyzeSettings)
            Dim tStats As TSTATS

            'Clear out the return results
            tStats.nAdvCutoff = Me.tStats.nAdvCutoff
            Me.tStats = tStats
            Me.tStats.StatsRec = nRec
            Me.tStats.BTBegin = nBegBT
            Me.tStats.BTLength = nLenBT
            Me.tStats.FTBegin = nBegFT
            Me.tStats.FTLength = nLenFT
            Me.tStats.sig = 8
            Me.tStats.sStrategy = ""
            Me.tStats.dBTBeginDate = Date.MinValue
            Me.tStats.dBTEndDate = Date.MinValue

            'Calc the date values
            If oDP IsNot Nothing Then
                ' Backtest dates clamp out-of-range bounds to the first or last bar. Example:
                ' nBegBT -5 and nLenBT 20 with 100 bars give a begin date from bar 0 and an end
                ' date from bar 14.
                If nLenBT > 0 AndAlso oDP.NumRec > 0 Then
                    If nBegBT >= 0 And nBegBT < oDP.NumRec Then
                        Me.tStats.dBTBeginDate = oDP.Date(nBegBT)
                    ElseIf nBegBT < 0 Then
                        Me.tStats.dBTBeginDate = oDP.Date(0)
                    ElseIf nBegBT >= oDP.NumRec Then
                        Me.tStats.dBTBeginDate = oDP.Date(oDP.NumRec - 1)
                    End If
                    If nBegBT + nLenBT - 1 >= 0 AndAlso nBegBT + nLenBT - 1 < oDP.NumRec Then
                        Me.tStats.dBTEndDate = oDP.Date(nBegBT + nLenBT - 1)
                    ElseIf nBegBT + nLenBT - 1 < 0 Then
                        Me.tStats.dBTEndDate = oDP.Date(0)
                    ElseIf nBegBT + nLenBT - 1 >= oDP.NumRec Then
                        Me.tStats.dBTEndDate = oDP.Date(oDP.NumRec - 1)
                    End If
                End If

                'Make sure that the record is in range
                If nRec < 0 Or nRec >= oDP.NumRec Then Exit Sub

                'Calc the ATR of the current record
                Me.tStats.fATR = oDP.ATR(nRec)
            End If

            'Don't do anything unless there is at least one signal
            If tVoteLine.nNumSignals = 0 Then Exit Sub
            'Don't do anything unless the record desired is after the first vote.
            'First vote can be on the record just prior to the first record with prices.
            Dim i As Integer = tVoteLine.nNumSignals - 1
            ' Scans back from the newest signal to the last one at or before nRec. If none exists,
            ' nRec comes before every signal and no signal or profit statistics are computed.
            Do While i >= 0
                If (tVoteLine.anRec(i) <= nRec) Then Exit Do
                i -= 1
            Loop
            If i < 0 Then Exit Sub

            'Calculate the signal values
            CalcSignalStats(oDP, nRec, bAllStrategies, Me.tStats)

            'Calculate profit statistics
            CalcProfitStats(oDP, nNumBarsPerYear, oSymbol, oProfitData, nBegBT, nLenBT, nBegFT, nLenFT, tAnalyzeSettings)
        End Sub

        ''' <summary>
        ''' Fills tStats for record nRec from the vote line and from the order that owns the nearest
        ''' earlier signal.
        ''' </summary>
        Public Sub CalcSignalStats(ByVal oDP As COTDPBase, ByVal nRec As Integer, ByVal bAllStrategies As Boolean, ByRef tStats As TSTATS)
            Dim nStrategyRec As Integer, nNumDaysAgo As Integer
            Dim bIsSignal As Boolean

            'Clear out the common stats that do not have their values set for this method
            'These values should only be calculated and returned by the CalcStatistics method.
            tStats.sig = 8
            tStats.sStrategy = ""

            ' A negative nRec stands for the latest signal's record.
            If nRec < 0 AndAlso tVoteLine.nNumSignals > 0 Then
                nRec = tVoteLine.anRec(tVoteLine.nNumSignals - 1)
            End If
            ' The fulcrum direction is reported only when nRec lies in an order's fulcrum window
            ' and before its signal entry, or when the order has no entry yet.
            If Not bAllStrategies Then
                If aoOrders IsNot Nothing AndAlso tVoteLine.anRec.Length > 0 Then
                    If tVoteLine.anRec(0) > 0 Then
                        nStrategyRec = FindOrder(nRec)
                        If nStrategyRec >= 0 Then
                            If nRec >= aoOrders(nStrategyRec).nFulcrumRec AndAlso nRec <= aoOrders(nStrategyRec).nFulcrumEndRec Then
                                If aoOrders(nStrategyRec).nSigEntryRec = 0 OrElse nRec < aoOrders(nStrategyRec).nSigEntryRec Then
                                    tStats.Fulcrum = aoOrders(nStrategyRec).nFulcrumDirection
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            'Don't do anything unless there is at least one signal
            If tVoteLine.nNumSignals = 0 Then Exit Sub
            'Don't do anything unless the record desired is after the first vote.
            'First vote can be on the record just prior to the first record with prices.
            If oDP Is Nothing OrElse Not (nRec < 0 Or nRec >= oDP.NumRec) Then
                ' Without a data series, nRec is not bounds-checked. i ends at the position of the
                ' last signal at or before nRec.
                Dim i As Integer = tVoteLine.nNumSignals - 1
                Do While i >= 0
                    If (tVoteLine.anRec(i) <= nRec) Then Exit Do
                    i -= 1
                Loop
                If i < 0 Then Exit Sub

                'Find the order that uses the signal in this record
                nStrategyRec = FindOrder(tVoteLine.anRec(i))

                'If we are stepping through for a currently open order in manual mode, then check if this is the last signal on this order
                If goGlobals.Mode = 3 Or goGlobals.Mode = 2 Then
                    ' For a non-mechanical order, bIsSignal holds when it is the last order or
                    ' when the next order enters at or after nRec.
                    If nStrategyRec >= 0 Then
                        If Not aoOrders(nStrategyRec).bMechanical Then
                            If nStrategyRec = nNumOrders - 1 Then
                                bIsSignal = True
                            Else
                                bIsSignal = (aoOrders(nStrategyRec + 1).nSigEntryRec >= nRec)
                            End If
                            If bIsSignal AndAlso oDP IsNot Nothing Then
                                ' The pivot point is asked for with 0 for a long order and 1 for a
                                ' short one. A result at or beyond the signal exit clears
                                ' bIsSignal.
                                If oDP.GetPivotPointForDate(oDP.Date(nRec), IIf(aoOrders(nStrategyRec).bLong, 0, 1)) >= aoOrders(nStrategyRec).nSigExitRec Then
                                    bIsSignal = False
                                End If
                            End If
                            If bIsSignal Then
                                ' Walks i back to the most recent signal whose word has a bit of
                                ' the mask set. Passing below the order's signal entry sets i to
                                ' -1 and leaves the method, otherwise i points at that signal for
                                ' the calculation below.
                                For i = i To 0 Step -1
                                    If tVoteLine.anRec(i) < aoOrders(nStrategyRec).nSigEntryRec Then
                                        i = -1
                                        Exit For
                                    End If
                                    If (tVoteLine.anSig(i) And 247303) <> 0 Then Exit For
                                Next i
                                If i < 0 Then Exit Sub
                            End If
                        End If
                    End If
                End If

                If nStrategyRec >= 0 Then
                    ' And binds tighter than OrElse, so this reads as bMechanical OrElse (a stops
                    ' array exists with more than one entry).
                    tStats.bMechanical = aoOrders(nStrategyRec).bMechanical OrElse aoOrders(nStrategyRec).asStops IsNot Nothing AndAlso aoOrders(nStrategyRec).asStops.Length > 1
                    'Calculate the signal values
                    tVoteLine.CalcSignalStats(nRec, i, bAllStrategies, bIsSignal, aoOrders(nStrategyRec), tStats)
                Else
                    'Calculate the signal values
                    tVoteLine.CalcSignalStats(nRec, i, bAllStrategies, bIsSignal, New COrderStrategy(), tStats)
                End If

                'Set signal date
                If oDP IsNot Nothing Then tStats.dSignalDate = oDP.Date(nRec)

                'Set the ADV value
                'Do not return the ADV value when analyzing the vote line as a whole.  This causes vote line statistics
                'to be filteres when the values statistics are filtered.  Values stats are done on a finite time slide 
                'from a "current" date whereas vote line stats ARE NEVER filtered.
                Dim nAdvCutoff As Short = tStats.nAdvCutoff
                ' The incoming cutoff is restored only when an order owns the signal. Otherwise
                ' both ADV fields stay 0 and the strategy name stays empty.
                tStats.adv = 0
                tStats.nAdvCutoff = 0
                If nStrategyRec >= 0 Then
                    tStats.adv = aoOrders(nStrategyRec).nADV
                    ' A per-signal source name wins over the order's own source, but only when
                    ' position i lies within the filled source count.
                    If nNumSources > 0 AndAlso i < nNumSources Then
                        tStats.sStrategy = asSources(i)
                    Else
                        tStats.sStrategy = aoOrders(nStrategyRec).sSource
                    End If
                    tStats.nAdvCutoff = nAdvCutoff
                End If
            End If
        End Sub

        ''' <summary>
        ''' Searches from the newest order and returns the first whose signal-entry-to-exit span
        ''' contains nRec, or whose fulcrum window does when nFulcrumRec is positive. Where orders
        ''' overlap, the later one wins.
        ''' </summary>
        Private Function FindOrder(ByVal nRec As Integer) As Integer
            For i As Integer = nNumOrders - 1 To 0 Step -1
                If nRec >= aoOrders(i).nSigEntryRec AndAlso nRec <= aoOrders(i).nExitRec Then Return i
                If aoOrders(i).nFulcrumRec > 0 AndAlso nRec >= aoOrders(i).nFulcrumRec AndAlso nRec <= aoOrders(i).nFulcrumEndRec Then Return i
            Next i
            Return -1
        End Function

        ''' <summary>
        ''' Orders count as the same when all four record fields agree, even if they are different
        ''' objects.
        ''' </summary>
        Private Function FindOrder(ByVal oOrder As COrderStrategy) As Integer
            For i As Integer = nNumOrders - 1 To 0 Step -1
                If aoOrders(i).nSigEntryRec = oOrder.nSigEntryRec AndAlso aoOrders(i).nEntryRec = oOrder.nEntryRec AndAlso aoOrders(i).nSigExitRec = oOrder.nSigExitRec AndAlso aoOrders(i).nExitRec = oOrder.nExitRec Then Return i
            Next i
            Return -1
        End Function
    End Class

End Class
