' Stores a system's signals as a sparse list of signal codes paired with record numbers
' (TypeTrack), and stores a long and a short Boolean flag for every record (TypeFilter). Both can
' be moved from one data series to another with a different periodicity, compression or symbol
' through CStrategyBlockUtils.ConvertRecord, with extra rules when the target bars are larger than
' the source bars. Tracks also compute profit statistics through TypeProfitStats.Calculate and
' work out the per-bar signal state. They can be sorted through CompareTo and written to and read
' from a binary stream, with record numbers remapped by date on load. The lookup properties and
' the conversion rely on anRec being in ascending order and on nNumSignals matching the used
' length of anSig and anRec.
Imports System.IO
Imports EldeLin
Imports OSUtility
Imports OSGraphs
Imports OSIndicators
Imports OSStops
Imports OSDataStoreAPI
Imports OSConsensusMatrixSolver
Imports OSGeneticAlgorithmSolver
Imports OSNeuralNetworkSolver
Imports OSEditor
Imports MiviVio
Imports WelmeLor
Imports OSLanguage
Imports VB = Microsoft.VisualBasic

Partial Public Class CVotingSignals
   Inherits EldeLin.CVotingSignalsBase
   Implements IComparable

   Partial Friend Structure TypeTrack
      Implements IComparable

      ' ****************************************************************************
      '  Data
      ' ****************************************************************************

      Public Sub Update(ByVal bPassed As Boolean, _
                        ByVal bForced As Boolean, _
                        ByVal nNumSignals As Integer, _
                        ByVal anSig() As Integer, _
                        ByVal anRec() As Integer, _
                        ByVal atPatternInfo() As EldeLin.TypePatternSystemInfo, _
                        ByVal nColor As Integer)
         ' Copies the first nNumSignals entries of the caller's arrays into newly sized arrays, so
         ' later changes to the caller's arrays do not reach the track.
         Me.bPassed = bPassed
         Me.bForced = bForced
         Me.nColor = nColor
         Me.nNumSignals = nNumSignals
         ' With nNumSignals = 0 the upper bound is -1, which gives empty arrays rather than an
         ' error.
         ReDim Me.anSig(nNumSignals - 1), _
               Me.anRec(nNumSignals - 1), _
               Me.atPatternInfo(nNumSignals - 1)

         If nNumSignals > 0 Then
            Array.Copy(anSig, Me.anSig, nNumSignals)
            Array.Copy(anRec, Me.anRec, nNumSignals)
            ' Pattern info is optional. When it is Nothing the pattern array keeps its default
            ' entries, and when it is shorter than the count only its length is copied.
            If atPatternInfo IsNot Nothing Then
               Array.Copy(atPatternInfo, Me.atPatternInfo, Math.Min(nNumSignals, atPatternInfo.Length))
            End If
         End If
      End Sub

      ''' <summary>
      ''' Compacts a dense per-record signal array into the sparse form by keeping only the nonzero
      ''' codes. For example, codes 0,3,0,0,5 over records 10..14 leave Me.anSig = {3,5} and
      ''' nNumSignals = 2.
      ''' </summary>
      Public Sub Update(ByVal bPassed As Boolean, _
                        ByVal bForced As Boolean, _
                        ByVal nStartRec As Integer, _
                        ByVal nNumRec As Integer, _
                        ByVal anSig() As Integer, _
                        ByVal atPatternInfo() As EldeLin.TypePatternSystemInfo, _
                        ByVal nColor As Integer)
         Dim nSig As Integer
         Dim nRec As Integer

         Me.bPassed = bPassed
         Me.bForced = bForced
         Me.nColor = nColor
         ReDim Me.anSig(nNumRec - 1), _
               Me.anRec(nNumRec - 1), _
               Me.atPatternInfo(nNumRec - 1)
         nNumSignals = 0
         For nRec = nStartRec To nStartRec + nNumRec - 1
            ' GetValue plus CInt reads each element of the untyped source array as an Integer
            ' code.
            nSig = CInt(anSig.GetValue(nRec))
            If nSig Then
               Me.anSig(nNumSignals) = nSig
               anRec(nNumSignals) = nRec
               If atPatternInfo IsNot Nothing Then _
                  Me.atPatternInfo(nNumSignals) = atPatternInfo(nRec)
               nNumSignals += 1
            End If
         Next
         ' Shrinks the arrays to the kept count. When no record had a signal, the bound is -1 and
         ' the arrays become empty.
         ReDim Preserve Me.anSig(nNumSignals - 1), _
                        anRec(nNumSignals - 1), _
                        Me.atPatternInfo(nNumSignals - 1)
      End Sub

      Public Function GetSignalsRange(ByVal nStartRec As Integer, _
                                      ByVal nNumRec As Integer, _
                                      ByRef anSig() As Integer, _
                                      ByRef atPatternInfo() As EldeLin.TypePatternSystemInfo) As Integer
         Dim bFound As Boolean
         ' The arrays are sized nStartRec + nNumRec so they can be indexed by absolute record
         ' number. Entries before nStartRec, and records without a signal, stay zero.
         Dim anSignals(nStartRec + nNumRec - 1) As Integer
         Dim atCurPatternInfo(nStartRec + nNumRec - 1) As EldeLin.TypePatternSystemInfo

         For nIdx As Integer = 0 To nNumSignals - 1
            If (anRec(nIdx) >= nStartRec And anRec(nIdx) < nStartRec + nNumRec) Then
               anSignals(anRec(nIdx)) = Me.anSig(nIdx)
               atCurPatternInfo(anRec(nIdx)) = Me.atPatternInfo(nIdx)
               bFound = True
            End If
         Next

         ' When no signal falls in the range, the ByRef arrays are left untouched and 0 is
         ' returned. Otherwise the result is one past the last record. For example, nStartRec 20
         ' and nNumRec 5 with a signal on record 22 gives arrays of length 25 and a result of 25.
         If bFound = False Then
            Return 0
         Else
            anSig = anSignals
            atPatternInfo = atCurPatternInfo
            Return nStartRec + nNumRec
         End If
      End Function

      Public Sub Convert(ByVal oDPFrom As EldeLin.COTDPBase, _
                         ByVal oDPTo As EldeLin.COTDPBase, _
                         ByVal bPreventCheating As Boolean, _
                         ByVal bSignalsOnly As Boolean, _
                         ByVal nToleranceBefore As Integer, _
                         ByVal nToleranceAfter As Integer)
         Dim anTmpSignals() As Integer
         Dim anTmpRecords() As Integer
         ' This local counts the output signals, while Me.nNumSignals stays the input count for
         ' the whole loop. Me.nNumSignals is only rewritten at the end.
         Dim nNumSignals As Integer
         Dim nLastRecord As Integer
         Dim nLastPosRec As Integer
         Dim nLastSig As Integer
         Dim nNumPosSigs As Integer
         Dim nTmpSig As Integer
         Dim bHasExitSignals As Boolean
         Dim bMaintainSignals As Boolean
         Dim nCurSig As OSUtility.modSignals.enuSigSign
         Dim dtCurOTD As Date
         Dim dtPrevOTD As Date
         Dim nCurRecDP2 As Integer

         nDataPeriodicity = oDPFrom.Periodicity
         nDataCompression = oDPFrom.Compression

         ' With no signals, the arrays and the count are left as they are. The data periodicity
         ' and compression above are still taken from the source.
         If Me.nNumSignals = 0 Then Exit Sub

         ' The output buffers are sized to the target record count. Slots are filled in order, and
         ' nNumSignals counts the slots that are in use.
         ReDim anTmpSignals(oDPTo.NumRec - 1), _
               anTmpRecords(oDPTo.NumRec - 1)

         ' -1 lets the first converted record, which is always 0 or more, pass the ordering test
         ' further down.
         nLastRecord = -1
         nLastPosRec = -1
         ' Check whether there are any exit signals
         If Not bSignalsOnly Then
            For nSignal As Integer = 0 To Me.nNumSignals - 1
               ' A single code that hits mask 786432 is enough to switch the non-signals-only path
               ' to the position-tracking branch.
               If (Me.anSig(nSignal) And 786432) <> 0 Then
                  bHasExitSignals = True
                  Exit For
               End If
            Next
         End If
         ' Check whether converting to diff DP or we just do amplitude modulation
         bMaintainSignals = oDPFrom.Periodicity = oDPTo.Periodicity AndAlso _
                            oDPFrom.Compression = oDPTo.Compression AndAlso _
                            String.Compare(oDPFrom.Symbol, oDPTo.Symbol, True) = 0
         ' Check whether end of the bar on DP2 is greater than end of the bar on DP1
         Dim bOverlappingBars As Boolean = oDPTo.Periodicity > oDPFrom.Periodicity OrElse _
                                           (oDPTo.Periodicity = oDPFrom.Periodicity AndAlso _
                                            oDPTo.Compression > oDPFrom.Compression)
         ' Now convert signals
         For nSignal As Integer = 0 To Me.nNumSignals - 1
            ' A negative result means the source record has no target record, and the signal is
            ' dropped.
            nCurRecDP2 = CStrategyBlockUtils.ConvertRecord(oDPFrom, _
                                                           oDPTo, _
                                                           Me.anRec(nSignal), _
                                                           bMaintainSignals, _
                                                           bPreventCheating)
            If nCurRecDP2 >= 0 Then
               If bOverlappingBars Then
                  ' Finds the source record just before the next target trade date, that is, the
                  ' last source bar inside this target bar. Older signals are dropped unless they
                  ' fall within nToleranceBefore of it. For example, with that record at 44 and a
                  ' tolerance of 0, a signal on 42 is skipped; with a tolerance of 2 it is kept,
                  ' because 42 < 42 is false.
                  dtCurOTD = oDPTo.TradePeriodPC.NextTradeDate(oDPTo.Date(nCurRecDP2))
                  dtPrevOTD = oDPFrom.TradePeriodPC.PrevTradeDate(dtCurOTD)
                  Dim nOTDRecDP1 As Integer = oDPFrom.FindRecordByDate(dtPrevOTD)
                  If nOTDRecDP1 <> Me.anRec(nSignal) AndAlso _
                     Me.anRec(nSignal) < nOTDRecDP1 - nToleranceBefore Then Continue For
               End If
               ' Without overlapping bars only a strictly later target record is accepted, so the
               ' first source signal for a target bar wins. With overlapping bars an equal record
               ' is also accepted, and SetSignal then replaces the previous entry, so the latest
               ' source signal wins.
               If nCurRecDP2 > nLastRecord OrElse bOverlappingBars AndAlso nCurRecDP2 >= nLastRecord Then
                  If bSignalsOnly Then
                     ' In signals-only mode each code is reduced to 1 for a positive sign or 2 for
                     ' a negative one, and codes with a zero sign are dropped.
                     nCurSig = OSUtility.modSignals.SigSign(Me.anSig(nSignal))
                     If nCurSig <> 0 Then SetSignal(anTmpSignals, _
                                                    anTmpRecords, _
                                                    OSUtility.modUtility.TIIf(nCurSig = 1, 1, 2), _
                                                    nCurRecDP2, _
                                                    nNumSignals, _
                                                    1, _
                                                    bOverlappingBars)
                  Else
                     If Not bHasExitSignals OrElse bMaintainSignals Then
                        ' No exit signals or amplitude modulation mode - just copy the signal
                        SetSignal(anTmpSignals, _
                                  anTmpRecords, _
                                  Me.anSig(nSignal), _
                                  nCurRecDP2, _
                                  nNumSignals, _
                                  1, _
                                  bOverlappingBars)
                     Else
                        ' We have exists - logic to eliminate all the signals between position and the exit
                        If nLastSig Then
                           ' While a position is held, a code that hits 1835008 closes it. The
                           ' held position code is written at slot nNumSignals with its own
                           ' record, and the count advances by nNumPosSigs + 1 so the saved codes
                           ' in the following slots are kept. The current code is then appended
                           ' only when it lands on a later target record.
                           If (Me.anSig(nSignal) And 1835008) Then
                              ' A new trading position was opened
                              ' First insert the last position's exit
                              SetSignal(anTmpSignals, anTmpRecords, nLastSig, nLastPosRec, nNumSignals, nNumPosSigs + 1, bOverlappingBars)
                              ' Now check whether there was something in between
                              If nCurRecDP2 > nLastPosRec Then SetSignal(anTmpSignals, anTmpRecords, Me.anSig(nSignal), nCurRecDP2, nNumSignals, 1, bOverlappingBars)
                              ' Clearing the held code here lets the test below start tracking the
                              ' current code straight away when it hits mask 196608.
                              nLastSig = 0
                              nNumPosSigs = 0
                           ElseIf (Me.anSig(nSignal) And 1543) <> 0 And _
                                   SigSign(nLastSig) = SigSign(Me.anSig(nSignal)) Then
                              ' Possibly a duplicate commit/exit signal? Save the signal
                              nNumPosSigs += 1
                              ' Saved codes are written past the current count at nNumSignals + 1,
                              ' + 2 and so on, which keeps slot nNumSignals free for the held
                              ' position code. For example, with a count of 4 and two saved codes,
                              ' these go to slots 5 and 6; on close the position code goes to slot
                              ' 4 and the count becomes 7. Codes that pass neither test while a
                              ' position is held are not written.
                              nTmpSig = nNumSignals + nNumPosSigs
                              anTmpSignals(nTmpSig) = Me.anSig(nSignal)
                              anTmpRecords(nTmpSig) = nCurRecDP2
                           End If
                        End If
                        ' Tracking starts only when nothing is held, so a second opening code
                        ' while a position is held goes through the branch above instead.
                        If nLastSig = 0 And (Me.anSig(nSignal) And 196608) <> 0 Then
                           nLastPosRec = nCurRecDP2
                           nLastSig = Me.anSig(nSignal)
                           nNumPosSigs = 0
                        End If
                     End If
                  End If
                  ' nLastRecord advances for every accepted source signal, including those that
                  ' the tracking branch did not write.
                  nLastRecord = nCurRecDP2
               End If
            End If
         Next
         ' The held position is flushed with the same slot arithmetic as a close inside the loop.
         If (Not bMaintainSignals AndAlso bHasExitSignals) And nLastSig <> 0 Then
            ' Last trading position did not have an exit signal - put it at the end of the data
            SetSignal(anTmpSignals, _
                      anTmpRecords, _
                      nLastSig, _
                      nLastPosRec, _
                      nNumSignals, _
                      nNumPosSigs + 1, _
                      bOverlappingBars)
            ' Write the reverse if it's there
            If nLastPosRec < oDPTo.NumRec - 1 And _
               Me.anRec(Me.nNumSignals - 1) = oDPFrom.NumRec - 1 Then
               ' An extra code at the last target record is added only when the held position ends
               ' before that record and the final source signal sits on the last source record.
               ' Bit 65536 of the held code chooses between the two fixed codes.
               If nLastSig And 65536 Then
                  nTmpSig = 251920880
               Else
                  nTmpSig = 252183024
               End If
               SetSignal(anTmpSignals, _
                         anTmpRecords, _
                         nTmpSig, _
                         oDPTo.NumRec - 1, _
                         nNumSignals, _
                         1, _
                         bOverlappingBars)
            End If
         End If
         ' When the count equals NumRec, the buffers already match. A count
         ' of 0 leaves empty arrays.
         If nNumSignals <> anTmpSignals.Length Then
            ' Shrinks the buffers to the used count. A count of 0 gives a bound of -1 and empty
            ' arrays.
            ReDim Preserve anTmpSignals(nNumSignals - 1), _
                           anTmpRecords(nNumSignals - 1)
         End If
         ' The count and both arrays are replaced together, so the track stays consistent for the
         ' lookup properties.
         Me.nNumSignals = nNumSignals
         Me.anSig = anTmpSignals
         Me.anRec = anTmpRecords
      End Sub

      Public Sub CalcProfitStats(ByVal oDP As EldeLin.COTDPBase, _
                                 ByVal nNumBarsPerYear As Integer, _
                                 ByVal oSymbol As EldeLin.INSSymbol, _
                                 ByVal oProfitData As EldeLin.IProfitData, _
                                 nStartRec As Integer, nNumRec As Integer)
         Dim tProfitStats As OSUtility.modProfit.TypeProfitStats
         Dim tResStats As EldeLin.TypeSysStats

         ' Everything except resParm is reset before the early exit, so an empty track or an empty
         ' range reports zero statistics.
         tResStats.resParm = Me.tStats.resParm
         Me.tStats = tResStats

         If ((Me.nNumSignals = 0) Or nNumRec = 0) Then Exit Sub

         ' The actual calculation runs in TypeProfitStats.Calculate over the whole track, limited
         ' to nStartRec..nStartRec + nNumRec - 1 inside that call.
         CalcProfitInRange(oDP, nNumBarsPerYear, oSymbol, oProfitData, _
                           nStartRec, _
                           nNumRec, _
                           tProfitStats)
         With Me.tStats
            .nl = tProfitStats.nNumLongs
            .pl = tProfitStats.nNumProfLongs
            .lpp = tProfitStats.fLongAPRNet
            .ns = tProfitStats.nNumShorts
            .ps = tProfitStats.nNumProfShorts
            .spp = tProfitStats.fShortAPRNet
            .fNet = tProfitStats.fTotalNet
            .nDaysInMarket = tProfitStats.nDaysInTrade
            .fAPR = tProfitStats.fAPR
            ' CShort throws an OverflowException if the hit rate falls outside the Short range.
            .nHitRate = CShort(tProfitStats.nHitRate)
            .nSigRate = tProfitStats.fSignificanceRating
            .fAvgPerTrade = tProfitStats.fAvgPerTrade
         End With
      End Sub

      Public Sub CalcSignalStats(ByVal nDPRec As Integer, _
                                 ByVal nSigRec As Integer, _
                                 ByVal bAllStrategies As Boolean, _
                                 ByVal bIgnoreExits As Boolean, _
                                 ByVal oOrder As EldeLin.COrderStrategy, _
                                 ByRef tStats As EldeLin.TSTATS)
         Dim nRec As Integer
         Dim nSignal As Integer
         Dim nNewSig As Integer
         Dim nSigRecNewSig As Integer
         Dim nExitProtFlags As Integer

         ' nSigRec is an index into the track arrays, not a record number, and must lie in
         ' 0..nNumSignals - 1. Comparing the signal's record with nDPRec decides whether the code
         ' sits on the shown bar, before it, or after it; a later record leaves the result at 0.
         nSignal = Me.anSig(nSigRec)
         nSigRecNewSig = Me.anRec(nSigRec)
         tStats.sig = 0
         tStats.sigOP = 0
         tStats.sigUnMasked = nSignal

         ' When exits are ignored, the flags in mask 496 count as absent, so the opening branches
         ' of the sig half below can apply.
         If bIgnoreExits Then
            nExitProtFlags = 0
         Else
            nExitProtFlags = nSignal And 496
         End If
         ' Calculate tStats.sigOP first
         If (nSignal And 69633) Then
            ' It's a long signal opening position
            If (nSignal And 196608) <> 0 AndAlso (nSignal And 786432) = 0 AndAlso (nSignal And 14336) = 0 Then
               ' It's a buy on close or buy on open signal
               If nSigRecNewSig = nDPRec Then
                  ' The code is on this very bar, so the result is the new-signal value. An
                  ' earlier code means the position is still running.
                  tStats.sigOP = 1
               Else
                  If (nSigRecNewSig < nDPRec) Then
                     tStats.sigOP = SIG_TRADING_LONG
                  End If
               End If
            Else
               If (nSigRecNewSig = nDPRec) Then
                  If (nSignal And 983040) = 50331648 Then
                     tStats.sigOP = 1
                  Else
                     tStats.sigOP = 4096
                  End If
               End If
            End If
         ElseIf (nSignal And 139266) Then
            ' It's a short signal opening position
            If (nSignal And 196608) <> 0 AndAlso (nSignal And 786432) = 0 AndAlso (nSignal And 14336) = 0 Then
               ' It's a sell on close or sell on open signal
               If nSigRecNewSig = nDPRec Then
                  tStats.sigOP = 2
               Else
                  If (nSigRecNewSig < nDPRec) Then
                     tStats.sigOP = SIG_TRADING_SHORT
                  End If
               End If
            ElseIf nSigRecNewSig = nDPRec Then
               If (nSignal And 983040) = 50331648 Then
                  tStats.sigOP = 2
               Else
                  tStats.sigOP = 8192
               End If
            End If
         End If
         ' 496 sets five bits, and this branch needs all of them. It sets sigOP only when no
         ' opening value was set and no 14336 bits are present, trying 512, then 1024, then the
         ' nearest earlier opening code.
         If nExitProtFlags = 496 Then
            If tStats.sigOP = 0 And (nSignal And 14336) = 0 Then
               If nSignal And 512 Then
                  tStats.sigOP = tStats.sigOP Or 512
               ElseIf nSignal And 1024 Then
                  tStats.sigOP = tStats.sigOP Or 1024
               ElseIf nSigRec > 0 Then
                  ' Scans backwards for the first earlier code that matches the long mask 69633 or
                  ' the short mask 139266.
                  For nRec = nSigRec - 1 To 0 Step -1
                     nNewSig = Me.anSig(nRec)
                     If nNewSig And 69633 Then
                        tStats.sigOP = tStats.sigOP Or SIG_TRADING_LONG
                        Exit For
                     ElseIf nNewSig And 139266 Then
                        tStats.sigOP = tStats.sigOP Or SIG_TRADING_SHORT
                        Exit For
                     End If
                  Next
               End If
            End If
         ElseIf (nSignal And 786432) <> 0 AndAlso _
                nSigRecNewSig = nDPRec AndAlso _
                (oOrder.nExitExecution And 496) = 0 AndAlso _
                (oOrder.nExitExecution And 251658240) = 0 Then
            ' It's an exit signal on the current bar - find the most recent exit flags
            For nRec = nSigRec To 0 Step -1
               ' Applies to an exit on the current bar whose order has no 496 or 251658240
               ' execution bits. The scan starts at this signal itself and takes the 496 flags of
               ' the nearest code that carries any.
               If Me.anSig(nRec) And 496 Then
                  tStats.sigOP = tStats.sigOP Or (Me.anSig(nRec) And 496)
                  Exit For
               End If
            Next
         ElseIf nExitProtFlags <> 0 AndAlso _
                nSigRecNewSig = nDPRec Then
            tStats.sigOP = tStats.sigOP Or nExitProtFlags
         ElseIf (nSignal And 1536) Then
            ' nSignal is narrowed to its 1536 bits here. Every later test, including the whole sig
            ' half and the 1048576 check at the end, then sees only those bits.
            nSignal = nSignal And 1536
            If nSigRecNewSig = nDPRec Then
               tStats.sigOP = tStats.sigOP Or nSignal
            ElseIf (nSigRecNewSig < nDPRec) Then
               ' IIf evaluates both arms and returns Object, hence the CInt. For example, a
               ' narrowed 512 on a record before nDPRec gives SIG_TRADING_LONG.
               tStats.sigOP = tStats.sigOP Or CInt(IIf(nSignal = 512, SIG_TRADING_LONG, SIG_TRADING_SHORT))
            End If
         End If
         ' Calculate tStats.sig (whether there is an active trade and for how long
         If (nSignal And 69633) <> 0 AndAlso nExitProtFlags = 0 Then
            ' It's a long signal opening position
            If (nSignal And 196608) <> 0 AndAlso (nSignal And 786432) = 0 AndAlso (nSignal And 14336) = 0 Then
               ' It's a buy on close or buy on open signal
               If nSigRecNewSig = nDPRec Then
                  ' The sig half follows the same rules as sigOP but also records SigType (1 for
                  ' long, -1 for short). Its opening branches run only when nExitProtFlags is 0.
                  tStats.sig = 1
               Else
                  If (nSigRecNewSig < nDPRec) Then
                     tStats.sig = SIG_TRADING_LONG
                  End If
               End If
               ' SigType is set here even when the code lies after nDPRec, while sig stays 0.
               tStats.SigType = 1
            Else
               If nSigRecNewSig = nDPRec Then
                  If (nSignal And 983040) = 50331648 Then
                     tStats.sig = 1
                  Else
                     tStats.sig = 4096
                  End If
                  tStats.SigType = 1
               End If
            End If
         ElseIf (nSignal And 139266) <> 0 AndAlso nExitProtFlags = 0 Then
            ' It's a short signal opening position
            If (nSignal And 196608) <> 0 AndAlso (nSignal And 786432) = 0 AndAlso (nSignal And 14336) = 0 Then
               ' It's a sell on close or sell on open signal
               If nSigRecNewSig = nDPRec Then
                  tStats.sig = 2
               Else
                  If (nSigRecNewSig < nDPRec) Then
                     tStats.sig = SIG_TRADING_SHORT
                  End If
               End If
               tStats.SigType = -1
            Else
               If nSigRecNewSig = nDPRec Then
                  If (nSignal And 983040) = 50331648 Then
                     tStats.sig = 2
                  Else
                     tStats.sig = 8192
                  End If
                  tStats.SigType = -1
               End If
            End If
         ElseIf nExitProtFlags = 496 Then
            ' With all 496 flags set, the order of checks is 512, 1024, the plain opening bits
            ' 65536 and 131072, and then the nearest earlier opening code.
            If (nSignal And 512) Then
               tStats.sig = 512
               tStats.SigType = 1
            ElseIf (nSignal And 1024) Then
               tStats.sig = 1024
               tStats.SigType = -1
            ElseIf (nSignal And 65536) = 65536 Then
               tStats.sig = 1
               tStats.SigType = 1
            ElseIf (nSignal And 131072) = 131072 Then
               tStats.sig = 2
               tStats.SigType = -1
            ElseIf (nSigRec > 0) Then
               For nRec = nSigRec - 1 To 0 Step -1
                  nNewSig = Me.anSig(nRec)
                  If nNewSig And 69633 Then
                     tStats.sig = SIG_TRADING_LONG
                     tStats.SigType = 1
                     Exit For
                  ElseIf nNewSig And 139266 Then
                     tStats.sig = SIG_TRADING_SHORT
                     tStats.SigType = -1
                     Exit For
                  End If
               Next
            End If
         ElseIf nExitProtFlags <> 0 And nSigRecNewSig = nDPRec Then
            ' Limit the latest active trade to the current bar
            tStats.sig = nSignal And 496
         ElseIf (nSignal And 786432) <> 0 And nSigRecNewSig = nDPRec Then
            ' Find most recent signal prior to exit and show it instead
            For nRec = nSigRec To 0 Step -1
               ' Like the sigOP exit case, the scan starts at nSigRec itself and keeps only the
               ' 496 flags of the nearest code that has any.
               If Me.anSig(nRec) And 496 Then
                  tStats.sig = Me.anSig(nRec) And 496
                  Exit For
               End If
            Next
         ElseIf (nSignal And 1536) Then
            nSignal = nSignal And 1536
            If nSigRecNewSig = nDPRec Then
               tStats.sig = nSignal
            ElseIf (nSigRecNewSig < nDPRec) Then
               tStats.sig = CInt(IIf(nSignal = 512, SIG_TRADING_LONG, SIG_TRADING_SHORT))
            End If
            ' The narrowed value is either 512 or 1024, so the direction follows from whether it
            ' equals 512.
            tStats.SigType = CShort(IIf(nSignal = 512, 1, -1))
         End If
         ' DaysInSig counts bars from the nearest code at or before nSigRec with a nonzero
         ' PureSigSign. For example, a code on record 10 with nDPRec 14 gives 4. If no such code
         ' exists, DaysInSig keeps the value the caller passed in.
         If tStats.SigType Then
            For nRec = nSigRec To 0 Step -1
               If PureSigSign(Me.anSig(nRec)) Then
                  tStats.DaysInSig = CShort(nDPRec - Me.anRec(nRec))
                  Exit For
               End If
            Next
            If (tStats.DaysInSig = 0) And _
               (nSignal And 1048576) <> 0 And _
               (nSignal And 50331648) = 0 And _
               Not bAllStrategies Then
               ' The signal is a new commitment and it's not a multi-strategy element
               ' Force it to be plotted as a new signal because the signals on the same bar
               '  always come before the actual trades in time
               Select Case tStats.SigType
                  Case 1
                     tStats.sig = 4096
                  Case -1
                     tStats.sig = 8192
               End Select
            End If
         End If
      End Sub

      Public Sub CalcProfitInRange(ByVal oDP As EldeLin.COTDPBase, _
                                   ByVal nNumBarsPerYear As Integer, _
                                   ByVal oSymbol As EldeLin.INSSymbol, _
                                   ByVal oProfitData As EldeLin.IProfitData, _
                                   ByVal nStartRec As Integer, ByVal nNumRec As Integer, _
                                   ByRef tProfitStats As OSUtility.modProfit.TypeProfitStats)
         With tProfitStats
            ' Passes the whole sparse track together with the close and ArrTBO arrays of the
            ' series. The record range is applied inside Calculate.
            .Calculate(Me.anSig, Me.anRec, Me.nNumSignals, _
                       oDP.ArrClose, _
                       oDP.ArrTBO, _
                       nNumBarsPerYear, oProfitData, nStartRec, nNumRec)
         End With
      End Sub


      '-----------------------------------------------------------------------------------
      ' Name: Signal
      '
      ' Comments -  returns signal at requested record
      '             if requested signal not found, returns 0
      '-----------------------------------------------------------------------------------
      Default Public ReadOnly Property Signal(ByVal nRec As Integer) As OSUtility.modSignals.enuSigSign
         Get
            ' A linear scan that stops at the first record past nRec, because records ascend. A
            ' missing record yields 0, meaning no signal.
            Dim nIndex As Integer
            For nIndex = 0 To nNumSignals - 1
               If anRec(nIndex) = nRec Then
                  Return OSUtility.modSignals.SigSign(anSig(nIndex))
               ElseIf anRec(nIndex) > nRec Then
                  Exit For
               End If
            Next
            Return 0
         End Get
      End Property

      Public ReadOnly Property RawSignal(ByVal nRec As Integer) As Integer
         Get
            ' Same scan as Signal, but it returns the full code instead of only its sign.
            Dim nIndex As Integer
            For nIndex = 0 To nNumSignals - 1
               If anRec(nIndex) = nRec Then
                  Return anSig(nIndex)
               ElseIf anRec(nIndex) > nRec Then
                  Exit For
               End If
            Next
            Return 0
         End Get
      End Property

      Public ReadOnly Property Index(ByVal nRec As Integer) As Integer
         Get
            ' Returns the position in the track arrays, and also returns 0 when no entry matches.
            Dim nIndex As Integer
            For nIndex = 0 To nNumSignals - 1
               If anRec(nIndex) = nRec Then
                  Return nIndex
               ElseIf anRec(nIndex) > nRec Then
                  Exit For
               End If
            Next
            Return 0
         End Get
      End Property

      Private Sub SetSignal(ByVal anSig() As Integer, _
                            ByVal anRec() As Integer, _
                            ByVal nSig As Integer, _
                            ByVal nRec As Integer, _
                            ByRef nNumSig As Integer, _
                            ByVal nIncrementBy As Integer, _
                            ByVal bReplace As Boolean)
         ' The arrays are passed ByVal, but an array variable is a reference, so the writes land
         ' in the caller's buffers; only the count is ByRef.
         If nNumSig > 0 Then
            ' With bReplace, a new code on the same record as the last entry overwrites it and the
            ' count is unchanged. Without it, only an exact repeat of the last code and record is
            ' skipped.
            If bReplace Then
               If anRec(nNumSig - 1) = nRec Then
                  anSig(nNumSig - 1) = nSig
                  Exit Sub
               End If
            ElseIf anSig(nNumSig - 1) = nSig And anRec(nNumSig - 1) = nRec Then
               Exit Sub
            End If
         End If
         anSig(nNumSig) = nSig
         anRec(nNumSig) = nRec
         ' An nIncrementBy greater than 1 moves the count past slots that Convert already filled
         ' with saved codes.
         nNumSig += nIncrementBy
      End Sub

      Public Function CompareTo(ByVal oObj As Object) As Integer Implements IComparable.CompareTo
         Dim tObj As TypeTrack
         Dim nComp As Integer
         Dim nSig As Integer

         ' Nothing sorts before any track, and any other type throws an ArgumentException.
         If oObj Is Nothing Then Return 1
         If Not TypeOf oObj Is TypeTrack Then
            Throw New ArgumentException("Invalid object type (!=TypeTrack).", oObj.ToString)
         End If
         tObj = CType(oObj, TypeTrack)

         ' The keys are compared in order: name (culture-sensitive, case-sensitive), passed flag,
         ' periodicity, compression, colour, count, then codes and records pairwise. bForced and
         ' pattern info are not compared. A nonzero nComp acts as True.
         nComp = String.Compare(sSystem, tObj.sSystem)
         If nComp Then Return nComp

         nComp = bPassed.CompareTo(tObj.bPassed)
         If nComp Then Return nComp

         nComp = nPeriodicity.CompareTo(tObj.nPeriodicity)
         If nComp Then Return nComp

         nComp = nCompression.CompareTo(tObj.nCompression)
         If nComp Then Return nComp

         nComp = nColor.CompareTo(tObj.nColor)
         If nComp Then Return nComp

         nComp = nNumSignals.CompareTo(tObj.nNumSignals)
         If nComp Then Return nComp

         ' Equal counts were checked just above, so indexing tObj's arrays stays within their
         ' bounds.
         For nSig = 0 To nNumSignals - 1
            nComp = anSig(nSig).CompareTo(tObj.anSig(nSig))
            If nComp Then Return nComp
            nComp = anRec(nSig).CompareTo(tObj.anRec(nSig))
            If nComp Then Return nComp
         Next

         Return 0
      End Function

      Public Sub ToBinary(ByVal oBin As BinaryWriter)
         Dim nSig As Integer

         ' The field order and widths here must match the reads in FromBinary. Codes and records
         ' are written as interleaved pairs, and pattern info and dynamic statistics are not
         ' written.
         CResultsMgr.StringToBinary(sSystem, oBin)
         oBin.Write(bForced)
         oBin.Write(bPassed)
         oBin.Write(CShort(nPeriodicity))
         oBin.Write(nCompression)
         oBin.Write(nColor)
         oBin.Write(nNumSignals)
         For nSig = 0 To nNumSignals - 1
            oBin.Write(anSig(nSig))
            oBin.Write(anRec(nSig))
         Next
      End Sub

      Public Sub FromBinary(ByVal oBin As BinaryReader, _
                            ByVal adOriginalDates() As Date, ByVal adActualDates() As Date)
         Dim nIndex As Integer
         Dim nDPRec As Integer
         Dim nRec As Integer
         Dim nSig As Integer

         sSystem = CResultsMgr.StringFromBinary(oBin)
         bForced = oBin.ReadBoolean
         bPassed = oBin.ReadBoolean
         ' The loaded periodicity and compression also become the data periodicity and
         ' compression, because the stored track describes its own series.
         nPeriodicity = oBin.ReadInt16
         Me.nDataPeriodicity = Me.nPeriodicity
         nCompression = oBin.ReadInt16
         Me.nDataCompression = Me.nCompression
         nColor = oBin.ReadInt32
         nNumSignals = oBin.ReadInt32
         ReDim anSig(nNumSignals - 1), anRec(nNumSignals - 1)
         nRec = 0
         For nIndex = 0 To nNumSignals - 1
            nSig = oBin.ReadInt32
            ' Stored record numbers refer to adOriginalDates and are remapped to adActualDates.
            ' Signals that map to a negative record are dropped and the rest are compacted. For
            ' example, 5 stored signals with 1 unmapped leave 4 and nNumSignals = 4.
            nDPRec = CVotingSignals.TypeSignals.ConvertDPRecord(oBin.ReadInt32, adOriginalDates, adActualDates)
            If nDPRec >= 0 Then
               anRec(nRec) = nDPRec
               anSig(nRec) = nSig
               nRec += 1
            End If
         Next
         If nNumSignals <> nRec Then
            ' If every signal was dropped, nRec is 0 and the bound -1 leaves empty arrays.
            ReDim Preserve anRec(nRec - 1), _
                           anSig(nRec - 1)
            nNumSignals = nRec
         End If
         ' Dynamic statistics always start empty after a load.
         colDynamicStats = New Dictionary(Of Date, EldeLin.TypeSysStats)()
      End Sub

   End Structure

   Partial Friend Structure TypeFilter
      Implements IComparable

      Public Sub New(ByVal sName As String, _
                     ByVal sShortName As String, _
                     ByVal nNumRec As Integer, _
                     ByVal abLongs As System.Array, _
                     ByVal abShorts As System.Array)
         Me.sName = sName
         Me.sShortName = sShortName
         Me.nNumRec = nNumRec
         ' Both constructors copy the caller's arrays. CopyTo throws when a source is longer than
         ' nNumRec, and a shorter source leaves the remaining flags False.
         ReDim Me.abLongs(nNumRec - 1), Me.abShorts(nNumRec - 1)
         ' In this overload the untyped arrays must hold Boolean-compatible elements for CopyTo
         ' into Boolean arrays to succeed.
         abLongs.CopyTo(Me.abLongs, 0)
         abShorts.CopyTo(Me.abShorts, 0)
      End Sub

      Public Sub New(ByVal sName As String, _
                     ByVal sShortName As String, _
                     ByVal nNumRec As Integer, _
                     ByVal abLongs() As Boolean, _
                     ByVal abShorts() As Boolean)
         Me.sName = sName
         Me.sShortName = sShortName
         Me.nNumRec = nNumRec
         ReDim Me.abLongs(nNumRec - 1), Me.abShorts(nNumRec - 1)
         abLongs.CopyTo(Me.abLongs, 0)
         abShorts.CopyTo(Me.abShorts, 0)
      End Sub

      Public Sub New(ByVal oBinReader As BinaryReader, _
                     ByVal adOriginalDates() As Date, ByVal adActualDates() As Date)
         ' All fields, including the record remapping by date, come from FromBinary.
         Me.FromBinary(oBinReader, adOriginalDates, adActualDates)
      End Sub

      Public Sub Convert(ByVal oDPFrom As EldeLin.COTDPBase, ByVal oDPTo As EldeLin.COTDPBase, ByVal bPreventCheating As Boolean, ByVal bNextBar As Boolean)
         Dim abNewLongs() As Boolean
         Dim abNewShorts() As Boolean

         ' A filter with zero records is left unchanged, including its count.
         If Me.nNumRec Then
            Convert(oDPFrom, oDPTo, Me.nNumRec, Me.abLongs, Me.abShorts, abNewLongs, abNewShorts, bPreventCheating, bNextBar)
            Me.abShorts = abNewShorts
            Me.abLongs = abNewLongs
            ' After conversion, the filter is indexed by target record.
            Me.nNumRec = oDPTo.NumRec
         End If
      End Sub

      Friend Shared Sub Convert(ByVal oDPFrom As EldeLin.COTDPBase, ByVal oDPTo As EldeLin.COTDPBase, _
                         ByVal nNumRec As Integer, ByVal abLongs() As Boolean, ByVal abShorts() As Boolean, _
                         ByRef abLongDst() As Boolean, ByRef abShortDst() As Boolean, ByVal bPreventCheating As Boolean, _
                         ByVal bNextBar As Boolean)

         Dim nRec As Integer
         Dim nRecDP As Integer
         Dim nLastRecord As Integer
         Dim nNewRec As Integer
         Dim nNewRecDP2 As Integer
         Dim bMaintainSignals As Boolean

         ' The destination is always sized to the target record count and starts all False, even
         ' when there are no source records.
         ReDim abLongDst(oDPTo.NumRec - 1), abShortDst(oDPTo.NumRec - 1)

         If nNumRec = 0 Then Exit Sub

         ' Check whether converting to diff DP or we just do amplitude modulation
         bMaintainSignals = oDPFrom.Periodicity = oDPTo.Periodicity AndAlso _
                            oDPFrom.Compression = oDPTo.Compression AndAlso _
                            String.Compare(oDPFrom.Symbol, oDPTo.Symbol, True) = 0
         ' Check whether end of the bar on DP2 is greater than end of the bar on DP1
         Dim bOverlappingBars As Boolean = oDPTo.Periodicity > oDPFrom.Periodicity OrElse _
                                           (oDPTo.Periodicity = oDPFrom.Periodicity AndAlso _
                                            oDPTo.Compression > oDPFrom.Compression)

         nLastRecord = -1
         If bPreventCheating Then
            ' The code is confusing and there might be a space to make
            '  it faster, but this is the safest way to convert filters
            '-  so if myFilter[oDPTo.NumRecs] = true, then on every intraday 
            '-  record of myFilter[oDPFrom.NumRecs], myFilter = true
            '-  which is not true for signals and trades - signals on first interval
            '-  are executed on the second, but trades are valid throughout the entire day
            For nRec = 0 To nNumRec - 2
               ' Each source bar fills the target records from its own mapped record through the
               ' next bar's mapped record. The loop therefore stops one short of the last source
               ' record.
               nNewRec = CStrategyBlockUtils.ConvertRecord(oDPFrom, _
                                                           oDPTo, _
                                                           nRec, _
                                                           bMaintainSignals, _
                                                           True)
               ' bNextBar shifts the start one target record later, except when the mapping is
               ' record 0.
               If bNextBar AndAlso nNewRec > 0 Then nNewRec += 1
               nNewRecDP2 = CStrategyBlockUtils.ConvertRecord(oDPFrom, _
                                                              oDPTo, _
                                                              nRec + 1, _
                                                              bMaintainSignals, _
                                                              True)
               ' For the final pair, an unmapped next record stretches the fill to the last target
               ' record.
               If nNewRecDP2 < 0 AndAlso nRec = nNumRec - 2 Then nNewRecDP2 = oDPTo.NumRec - 1
               If nNewRec >= 0 AndAlso nNewRecDP2 >= 0 Then
                  ' Both ends are inclusive, so each boundary record is overwritten by the next
                  ' source bar. For example, with record 3 mapped to 7 and record 4 mapped to 9,
                  ' record 3 sets 7..9, and record 4's pass starts again at 9.
                  For nRecDP = nNewRec To nNewRecDP2
                     abLongDst(nRecDP) = abLongs(nRec)
                     abShortDst(nRecDP) = abShorts(nRec)
                  Next
               End If
            Next
         Else
            For nRec = 0 To nNumRec - 1
               nNewRec = CStrategyBlockUtils.ConvertRecord(oDPFrom, _
                                                           oDPTo, _
                                                           nRec, _
                                                           bMaintainSignals, _
                                                           True)
               If nNewRec >= 0 Then
                  ' The first mapped source bar only anchors nLastRecord and writes nothing.
                  If nLastRecord >= 0 Then
                     If bNextBar Then nNewRec += 1
                     ' If we need to convert filters to larger periodicities,
                     '  make sure that the filter always spans full larger intervals
                     If bOverlappingBars AndAlso nNewRec < oDPTo.NumRec Then
                        ' For larger target bars, only the source bar just before the next target
                        ' trade date supplies values. Skipped bars do not move nLastRecord, so the
                        ' accepted bar fills the whole gap.
                        Dim dtNewOTD As Date = oDPTo.TradePeriodPC.NextTradeDate(oDPTo.Date(nNewRec))
                        If CompareDates(oDPFrom.TradePeriodPC.PrevTradeDate(dtNewOTD), oDPFrom.Date(nRec)) <> 0 Then Continue For
                     End If
                     ' Fills from the record after the last filled one through nNewRec with this
                     ' source bar's flags. For example, a nLastRecord of 4 and a nNewRec of 7 set
                     ' records 5, 6 and 7.
                     For nRecDP = nLastRecord + 1 To nNewRec
                        abLongDst(nRecDP) = abLongs(nRec)
                        abShortDst(nRecDP) = abShorts(nRec)
                     Next
                  End If
                  nLastRecord = nNewRec
               End If
            Next
            ' When the series changes, target records after the last mapped one take the last
            ' source bar's flags. For the same series they stay False.
            If Not bMaintainSignals Then
               ' Periodicity change on filters synchronizes them to the 
               ' end time of the bar
               For nRecDP = nLastRecord + 1 To oDPTo.NumRec - 1
                  abLongDst(nRecDP) = abLongs(nNumRec - 1)
                  abShortDst(nRecDP) = abShorts(nNumRec - 1)
               Next
            End If
         End If
      End Sub

   End Structure ' TypeFilter

End Class
