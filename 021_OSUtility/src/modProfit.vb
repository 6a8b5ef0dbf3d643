' Computes the profit of individual trades and aggregate statistics over many trades. TypeProfit
' turns one trade's entry and exit prices into gross and net money amounts, percentages of
' position size and annualized figures. TypeProfitStats walks a signal array or an order list,
' runs each closed trade through TypeProfit and Accumulate, then derives APR, hit rate, average
' per trade and a significance rating. The module-level functions supply the commission deducted
' from gross profit. The TypeProfitStats.Calculate overloads add to existing totals, so Clear must
' be called first; the order-based overload reads percentages stored on orders by CalculateOrders.
Option Explicit On

Imports System.Runtime.InteropServices

Imports EldeLin
Imports EldeLin.modOTError

Public Module modProfit

#Region " Structure: TypeProfit "

    ''' <summary>
    ''' Sequential layout keeps the fields in declared order in memory.
    ''' </summary>
    <Guid("0D8AA190-0E42-43FC-987A-CCBC7DD52583"), StructLayout(LayoutKind.Sequential)> _
    Public Structure TypeProfit

        ''' <summary>
        ''' Money amounts in price units times PriceFactor; fNet is fGross minus the commissions
        ''' passed to Calculate.
        ''' </summary>
        Public fGross As Double
        Public fNet As Double
        ''' <summary>
        ''' Percent of the position size chosen in Calculate, rounded to two decimals.
        ''' </summary>
        Public fPctGross As Single
        Public fPctNet As Single
        ''' <summary>
        ''' The matching percentages scaled to one year of bars, rounded to two decimals.
        ''' </summary>
        Public fAPRGross As Single
        Public fAPRNet As Single

#Region " Public Subroutines "

        ''' <summary>
        ''' Zeroes every result so a reused structure carries nothing from an earlier trade.
        ''' </summary>
        Public Sub Clear()

            Dim strStack As String = String.Empty

            Try
                Me.fGross = 0
                Me.fNet = 0
                Me.fPctGross = 0
                Me.fPctNet = 0
                Me.fAPRNet = 0
                Me.fAPRGross = 0

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStack, False)
            End Try

        End Sub

        ''' <summary>
        ''' Every early exit zeroes all six results, so a rejected trade reads as zero profit rather
        ''' than keeping older values. The exception filter runs first; only exceptions it accepts
        ''' are logged, with strStack appended to the trace.
        ''' </summary>
        Public Sub Calculate(ByVal nBarsInTrade As Integer, _
                                ByVal nNumBarsPerYear As Integer, _
                                ByVal oProfitData As IProfitData, _
                                ByVal fCommissions As Double, _
                                ByVal nSigSign As modSignals.enuSigSign, _
                                ByVal nBarEntry As Integer, _
                                ByVal fPriceEntry As Single, _
                                ByVal nBarExit As Integer, _
                                ByVal fPriceExit As Single)

            Dim strStack As String = String.Empty

            Try
                Dim fPositionSz As Double

                ' A negative entry bar skips this call. It runs before the position size is chosen
                ' below, which can read Margin.
                If (nBarEntry >= 0) Then
                    If oProfitData.SetMargin(nBarEntry, fPriceEntry) = False Then
                        Me.fGross = 0
                        Me.fNet = 0
                        Me.fAPRNet = 0
                        Me.fAPRGross = 0
                        Me.fPctGross = 0
                        Me.fPctNet = 0
                        Exit Sub
                    End If
                End If

                ' A negative exit bar skips this call; the else-branch of the forex case below
                ' reads ExchangeRate.
                If (nBarExit >= 0) Then
                    If oProfitData.SetExchangeRate(nBarExit, fPriceExit) = False Then
                        Me.fGross = 0
                        Me.fNet = 0
                        Me.fAPRNet = 0
                        Me.fAPRGross = 0
                        Me.fPctGross = 0
                        Me.fPctNet = 0
                        Exit Sub
                    End If
                End If

                ' Options use entry price times PriceFactor, margin symbols use the margin,
                ' anything else uses the entry price. Example: an option entered at 2.5 with
                ' PriceFactor 100 has a position size of 250.
                If oProfitData.SymbolType = enuSymbolType.enuSymbolTypeOption Then
                    fPositionSz = fPriceEntry * oProfitData.PriceFactor
                ElseIf (oProfitData.UseMargin() = True) Then
                    fPositionSz = oProfitData.Margin
                Else
                    fPositionSz = fPriceEntry
                End If

                ' Guards the divisions by fPositionSz below and discards trades with no direction.
                If (fPositionSz = 0) Or (nSigSign = modSignals.enuSigSign.enuNone) Then
                    Me.fGross = 0
                    Me.fNet = 0
                    Me.fAPRNet = 0
                    Me.fAPRGross = 0
                    Me.fPctGross = 0
                    Me.fPctNet = 0
                    Exit Sub
                End If

                ' Forex profit is pip value times pips moved. The pip count is signed by the trade
                ' direction, so favorable moves count positive for either side.
                If oProfitData.SymbolType = enuSymbolType.enuSymbolTypeForex Then
                    Dim fFXRate As Double
                    Dim lFXChange As Double
                    ' Example: Pip 0.0001 and PriceFactor 100000 give a pip value of 10; a move of
                    ' 0.0050 is 50 pips, so gross is 500 times the direction sign.
                    If (oProfitData.CurrencyIndicator = enuGlobalCurrencyIndicator.enuGlobalCurrencyCounter) Then
                        fFXRate = oProfitData.Pip * oProfitData.PriceFactor
                        lFXChange = ((fPriceExit - fPriceEntry) * CInt(nSigSign)) / oProfitData.Pip
                        Me.fGross = fFXRate * lFXChange
                    ElseIf (oProfitData.CurrencyIndicator = enuGlobalCurrencyIndicator.enuGlobalCurrencyBase) Then
                        'In the case of a BASE/OTHER FX rate, invert pip value to get OTHER/BASE pip value
                        fFXRate = oProfitData.Pip * oProfitData.PriceFactor / fPriceExit
                        ' The pip value above is divided by the exit price, so with an exit of
                        ' 1.25 the pip value of 10 becomes 8.
                        lFXChange = ((fPriceExit - fPriceEntry) * CInt(nSigSign)) / oProfitData.Pip
                        Me.fGross = fFXRate * lFXChange
                    Else
                        'not BASE/OTHER
                        fFXRate = oProfitData.Pip * oProfitData.PriceFactor / oProfitData.ExchangeRate
                        ' For other pairs the pip value is divided by oProfitData.ExchangeRate.
                        lFXChange = ((fPriceExit - fPriceEntry) * CInt(nSigSign)) / oProfitData.Pip
                        Me.fGross = fFXRate * lFXChange
                    End If
                Else
                    ' Example: entry 100, exit 105, PriceFactor 10 gives 50 times the direction
                    ' sign.
                    Me.fGross = (fPriceExit - fPriceEntry) * CInt(nSigSign) * oProfitData.PriceFactor
                End If

                ' Example: gross 50 on a position size of 100 gives 50.00.
                Me.fPctGross = CSng(Math.Round((Me.fGross / fPositionSz) * 100, 2))

                'CALCULATE NET PROFITABILITY
                Me.fNet = Me.fGross - fCommissions
                ' Example: commissions of 2 turn gross 50 into net 48, which is 48.00 percent of
                ' 100.
                Me.fPctNet = CSng(Math.Round((Me.fNet / fPositionSz) * 100, 2))

                'BAR COUNT
                If nBarsInTrade > 0 Then
                    ' Scales the percentage by bars per year over bars held. Example: 48 percent
                    ' over 20 bars with 252 bars per year gives 604.8.
                    Me.fAPRNet = CSng(Math.Round(Me.fPctNet * nNumBarsPerYear / nBarsInTrade, 2))
                    Me.fAPRGross = CSng(Math.Round(Me.fPctGross * nNumBarsPerYear / nBarsInTrade, 2))
                ElseIf nBarsInTrade = 0 Then
                    ' A trade opened and closed on the same bar is annualized as if held one bar.
                    Me.fAPRNet = CSng(Math.Round(Me.fPctNet * nNumBarsPerYear / 1, 2))
                    Me.fAPRGross = CSng(Math.Round(Me.fPctGross * nNumBarsPerYear / 1, 2))
                Else
                    ' A negative bar count leaves both annualized figures at zero while the
                    ' percentages stand.
                    Me.fAPRNet = 0
                    Me.fAPRGross = 0
                End If

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStack, False)
            End Try

        End Sub

        ''' <summary>
        ''' Bars held come from the difference of alTBO at the exit and entry indices. Both indices
        ''' must lie inside alTBO, unlike the first overload, which accepts negative bars.
        ''' </summary>
        Public Sub Calculate(ByVal alTBO() As Integer, _
                                ByVal nNumBarsPerYear As Integer, _
                                ByVal oProfitData As IProfitData, _
                                ByVal fCommissions As Double, _
                                ByVal nSigSign As modSignals.enuSigSign, _
                                ByVal nBarEntry As Integer, _
                                ByVal fPriceEntry As Single, _
                                ByVal nBarExit As Integer, _
                                ByVal fPriceExit As Single)

            Dim strStack As String = String.Empty

            Try
                ' The difference is passed as nBarsInTrade, so equal alTBO values take the one-bar
                ' case of the first overload.
                Me.Calculate(alTBO(nBarExit) - alTBO(nBarEntry), nNumBarsPerYear, oProfitData, fCommissions, nSigSign, nBarEntry, fPriceEntry, nBarExit, fPriceExit)

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStack, False)
            End Try

        End Sub

        ''' <summary>
        ''' Fills an order's profit fields, deducting commissions computed from its entry and exit
        ''' values.
        ''' </summary>
        Public Sub Calculate(ByVal alTBO() As Integer, _
                                ByVal nNumBarsPerYear As Integer, _
                                ByVal oProfitData As IProfitData, _
                                ByVal tCommissions As TypeTradeCommissions, _
                                ByRef oOrder As COrderStrategy)

            Dim strStack As String = String.Empty

            Try
                Dim fCommissions As Double

                ' Either value at zero resets only the order's figures; this structure's own
                ' fields keep whatever they held.
                If (oOrder.fEntryValue = 0) Or (oOrder.fExitValue = 0) Then
                    oOrder.fProfitPctGross = 0
                    oOrder.fProfitPctNet = 0
                    oOrder.fAPR = 0
                    Exit Sub
                End If

                ' Loads the order's own margin and exit exchange rate into oProfitData before the
                ' commissions and profit read it.
                oProfitData.SetCalculatedFields(oOrder.fMargin, oOrder.fExitExchangeRate)
                ' Both values are passed as Single and converted back to Double inside
                ' CalculateCommissions.
                fCommissions = modProfit.CalculateCommissions(tCommissions, oProfitData, oOrder.fEntryValue, oOrder.fExitValue)

                Me.Calculate(alTBO, nNumBarsPerYear, oProfitData, fCommissions, oOrder)

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStack, False)
            End Try

        End Sub

        ''' <summary>
        ''' Maps bLong to a direction, runs the alTBO overload on the order's entry and exit
        ''' records, then copies the results back.
        ''' </summary>
        Public Sub Calculate(ByVal alTBO() As Integer, _
                                ByVal nNumBarsPerYear As Integer, _
                                ByVal oProfitData As IProfitData, _
                                ByVal fCommissions As Double, _
                                ByRef oOrder As COrderStrategy)

            Dim strStack As String = String.Empty

            Try
                Dim nSigSign As modSignals.enuSigSign

                'Calculate profitabilty given that order is open
                nSigSign = IIf(oOrder.bLong = False, modSignals.enuSigSign.enuShort, modSignals.enuSigSign.enuLong)
                ' An order with bLong False is treated as short; there is no flat case here, so
                ' the enuNone guard of the first overload never triggers from this path.
                Me.Calculate(alTBO, nNumBarsPerYear, oProfitData, fCommissions, nSigSign, oOrder.nEntryRec, oOrder.fEntryValue, oOrder.nExitRec, oOrder.fExitValue)

                oOrder.fProfitPctGross = Me.fPctGross
                oOrder.fProfitPctNet = Me.fPctNet
                ' The order's single APR field receives the net figure, not the gross one.
                oOrder.fAPR = Me.fAPRNet

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStack, False)
            End Try

        End Sub

#End Region

    End Structure

#End Region

#Region " Structure: TypeProfitStats "

    ''' <summary>
    ''' Sums per-trade results. Counts are per direction, while totals are sums of per-trade
    ''' percentages, not money.
    ''' </summary>
    <Guid("2E9682F4-4921-4541-9A1A-D4C8BE6A94DF"), StructLayout(LayoutKind.Sequential)> _
    Public Structure TypeProfitStats

        ''' <summary>
        ''' A trade counts as profitable when its net APR is above zero; the APR sums add each
        ''' trade's net APR.
        ''' </summary>
        Public nNumLongs As Integer
        Public nNumProfLongs As Integer
        Public fLongAPRNet As Single
        Public nNumShorts As Integer
        Public nNumProfShorts As Integer
        Public fShortAPRNet As Single

        ''' <summary>
        ''' fTotalNet sums net percentages; CalculateDerivedStats divides it by trade count and by
        ''' nDaysInTrade.
        ''' </summary>
        Public fTotalAPRNet As Single
        Public fTotalNet As Single

        ''' <summary>
        ''' Sum of record differences between exit and entry, as passed to Accumulate.
        ''' </summary>
        Public nDaysInTrade As Integer
        Public fAPR As Single
        Public fAvgPerTrade As Single
        Public fSignificanceRating As Single
        ''' <summary>
        ''' Whole-number percentage of profitable trades.
        ''' </summary>
        Public nHitRate As Integer

#Region " Module Exposed Functions "

        Public Sub Clear()

            Dim strStack As String = String.Empty

            Try
                Me.nNumLongs = 0
                Me.nNumProfLongs = 0
                Me.fLongAPRNet = 0
                Me.nNumShorts = 0
                Me.nNumProfShorts = 0
                Me.fShortAPRNet = 0

                Me.fTotalAPRNet = 0
                Me.fTotalNet = 0

                Me.nDaysInTrade = 0
                Me.fAPR = 0

                Me.fAvgPerTrade = 0
                Me.fSignificanceRating = 0
                Me.nHitRate = 0

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStack, False)
            End Try

        End Sub

        ''' <summary>
        ''' Writes profit figures onto each of the first nNumOrders orders that has an exit record,
        ''' both executions and both prices non-zero. The single local t is reused, which works
        ''' because every accepted order passes through the overload's full calculation.
        ''' </summary>
        Public Shared Sub CalculateOrders(ByVal alTBO() As Integer, _
                                            ByVal nNumBarsPerYear As Integer, _
                                            ByVal oProfitData As IProfitData, _
                                            ByVal tCommisions As TypeTradeCommissions, _
                                            ByVal aoOrders() As COrderStrategy, _
                                            ByVal nNumOrders As Integer)

            Dim strStack As String = String.Empty
            Dim i As Integer
            Dim t As TypeProfit

            Try
                For i = 0 To nNumOrders - 1
                    If aoOrders(i).nExitRec <> 0 Then
                        ' And here evaluates all four tests, so every order in range is read even
                        ' after one test fails.
                        If aoOrders(i).nEntryExecution <> 0 And aoOrders(i).nExitExecution <> 0 And Not aoOrders(i).fEntryValue = 0 And Not aoOrders(i).fExitValue = 0 Then
                            t.Calculate(alTBO, nNumBarsPerYear, oProfitData, tCommisions, aoOrders(i))
                        End If
                    End If
                Next i

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStack, False)
            End Try

        End Sub

        'Use anSig() and afClose() RAW data, rather than derived data.  This is because the trade stats screen
        'can adjust for open orders, and the RAW xxx() data does not take this into consideration.
        'anSig() is the UNTOUCHED signal array.
        'afClose() is the UNTOUCHED close array.
        Public Sub Calculate(ByVal anSig() As Integer, _
                                ByVal anRec() As Integer, _
                                ByVal nNumSignals As Integer, _
                                ByVal afClose() As Single, _
                                ByVal alTBO() As Integer, _
                                ByVal nNumBarsPerYear As Integer, _
                                ByVal oProfitData As IProfitData, _
                                ByVal nRecStart As Integer, _
                                ByVal nNumRec As Integer)

            ' The trade state machine: nInTrade and nEntry hold the open trade's direction and
            ' entry record between iterations. Totals are added onto existing values, not reset.
            Dim strStack As String = String.Empty
            Dim i As Integer
            Dim nInTrade As modSignals.enuSigSign
            Dim nSigSign As modSignals.enuSigSign
            Dim nEntry As Integer
            Dim nExit As Integer
            Dim tProfit As TypeProfit

            Try
                ' An empty or negative window resets everything, so callers see zeroed statistics.
                If nNumRec <= 0 Then
                    Me.Clear()
                    Exit Sub
                End If

                For i = 0 To nNumSignals - 1

                    ' The loop stops at the first signal past the window, which relies on anRec
                    ' being in ascending order.
                    If anRec(i) >= nRecStart + nNumRec Then
                        Exit For
                    End If

                    If anRec(i) >= nRecStart Then

                        ' Zero signals and signals with bit &H200000 set are skipped entirely.
                        If (anSig(i) <> 0) And ((anSig(i) And &H200000) = 0) Then
                            ' Bits in &HC0000 close a trade only when one is open; a closing
                            ' signal while flat does nothing.
                            If ((anSig(i) And &HC0000) <> 0) And (nInTrade <> modSignals.enuSigSign.enuNone) Then
                                'TRADE EXIT

                                'close Long/Short Position
                                nExit = anRec(i)
                                ' Entries and exits are priced at afClose of the record numbers,
                                ' and commissions are zero, so net equals gross.
                                tProfit.Calculate(alTBO, nNumBarsPerYear, oProfitData, 0, nInTrade, nEntry, afClose(nEntry), nExit, afClose(nExit))

                                'Process PROFIT for this ... 
                                Me.Accumulate(nInTrade, nExit - nEntry, tProfit)
                                nInTrade = modSignals.enuSigSign.enuNone
                            End If

                            ' The same signal can close one trade and open the next, since the
                            ' entry test follows the exit test. An entry while a trade is open
                            ' replaces its direction and entry record.
                            If (anSig(i) And &H100000) = 0 Then
                                'TRADE ENTRY

                                nSigSign = modSignals.OrderSign(anSig(i))

                                If nSigSign <> modSignals.enuSigSign.enuNone Then

                                    'open Long/Short Position
                                    nInTrade = nSigSign
                                    nEntry = anRec(i)
                                End If
                            End If
                        End If
                    End If
                Next i

                If nInTrade <> modSignals.enuSigSign.enuNone Then
                    ' A trade still open at the end is closed on the window's last record, at that
                    ' record's close. An entry on that very record is dropped, because nExit must
                    ' exceed nEntry.
                    nExit = nRecStart + nNumRec - 1
                    If nExit > nEntry Then
                        tProfit.Calculate(alTBO, nNumBarsPerYear, oProfitData, 0, nInTrade, nEntry, afClose(nEntry), nExit, afClose(nExit))

                        'Process PROFIT for this ...
                        Me.Accumulate(nInTrade, nExit - nEntry, tProfit)
                    End If
                End If
                ' Derived figures are recomputed from the running totals, so they include anything
                ' accumulated before this call.
                Me.CalculateDerivedStats(nNumBarsPerYear)

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStack, False)
            End Try

        End Sub

        ''' <summary>
        ''' Same state machine as the overload above, except anSig is indexed by record directly, so
        ''' i serves as both signal index and record number.
        ''' </summary>
        Public Sub Calculate(ByVal anSig() As Integer, _
                                ByVal afClose() As Single, _
                                ByVal alTBO() As Integer, _
                                ByVal nNumBarsPerYear As Integer, _
                                ByVal oProfitData As IProfitData, _
                                ByVal nRecStart As Integer, _
                                ByVal nNumRec As Integer)

            Dim strStack As String = String.Empty
            Dim i As Integer
            Dim nInTrade As modSignals.enuSigSign
            Dim nSigSign As modSignals.enuSigSign
            Dim nEntry As Integer
            Dim nExit As Integer
            Dim tProfit As TypeProfit

            Try
                If nNumRec <= 0 Then
                    Me.Clear()
                    Exit Sub
                End If

                ' Scanning starts at nRecStart and stops at the window end or the array end,
                ' whichever comes first.
                For i = nRecStart To anSig.Length - 1

                    If i >= nRecStart + nNumRec Then
                        Exit For
                    End If

                    If (anSig(i) <> 0) And ((anSig(i) And &H200000) = 0) Then

                        If ((anSig(i) And &HC0000) <> 0) And (nInTrade <> modSignals.enuSigSign.enuNone) Then
                            'TRADE EXIT

                            'close Long/Short Position
                            nExit = i
                            tProfit.Calculate(alTBO, nNumBarsPerYear, oProfitData, 0, nInTrade, nEntry, afClose(nEntry), nExit, afClose(nExit))

                            'Process PROFIT for this ... 
                            Me.Accumulate(nInTrade, nExit - nEntry, tProfit)
                            nInTrade = modSignals.enuSigSign.enuNone
                        End If

                        If (anSig(i) And &H100000) = 0 Then
                            'TRADE ENTRY

                            nSigSign = modSignals.OrderSign(anSig(i))

                            If nSigSign <> modSignals.enuSigSign.enuNone Then

                                'open Long/Short Position
                                nInTrade = nSigSign
                                nEntry = i
                            End If
                        End If
                    End If
                Next i
                If nInTrade <> modSignals.enuSigSign.enuNone Then
                    nExit = nRecStart + nNumRec - 1
                    If nExit > nEntry Then
                        tProfit.Calculate(alTBO, nNumBarsPerYear, oProfitData, 0, nInTrade, nEntry, afClose(nEntry), nExit, afClose(nExit))

                        'Process PROFIT for this ...
                        Me.Accumulate(nInTrade, nExit - nEntry, tProfit)
                    End If
                End If
                Me.CalculateDerivedStats(nNumBarsPerYear)

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStack, False)
            End Try

        End Sub

        ''' <summary>
        ''' Aggregates orders whose figures were already stored on them, for example by
        ''' CalculateOrders, without recomputing profit. Returns True when at least one order was
        ''' counted; on an empty window or a caught exception it returns False.
        ''' </summary>
        Public Function Calculate(ByVal alTBO() As Integer, _
                                ByVal afClose() As Single, _
                                ByVal nNumBarsPerYear As Integer, _
                                ByVal oProfitData As IProfitData, _
                                ByVal aoOrders() As COrderStrategy, _
                                ByVal nNumOrders As Integer, _
                                ByVal nStartRec As Integer, _
                                ByVal nNumRec As Integer) As Boolean

            Dim tProfit As TypeProfit
            Dim bAtleastOneOrderSignalProcessed As Boolean
            Dim strStack As String = String.Empty

            Try
                If nNumRec <= 0 Then
                    Me.Clear()
                    Calculate = False
                    Exit Function
                End If

                Dim i As Integer
                Dim nSigSign As modSignals.enuSigSign
                Dim nExit As Integer

                For i = 0 To nNumOrders - 1

                    ' Stops at the first order entering on or after the window's last record,
                    ' which relies on orders sorted by entry record; an order entering on the last
                    ' record is not counted.
                    If aoOrders(i).nEntryRec >= nStartRec + nNumRec - 1 Then
                        Exit For
                    End If

                    If aoOrders(i).nEntryRec >= nStartRec Then

                        ' Only orders with both executions are counted; prices are not checked
                        ' here.
                        If aoOrders(i).nEntryExecution <> 0 And aoOrders(i).nExitExecution <> 0 Then

                            'OPEN THE en ENTRY ... 

                            If aoOrders(i).bLong = True Then
                                nSigSign = modSignals.enuSigSign.enuLong
                            Else
                                nSigSign = modSignals.enuSigSign.enuShort
                            End If

                            'Process PROFIT for this ... 
                            tProfit.fPctGross = aoOrders(i).fProfitPctGross
                            ' Accumulate reads only fPctNet and fAPRNet, so the other fields of
                            ' tProfit may hold values from an earlier order.
                            tProfit.fPctNet = aoOrders(i).fProfitPctNet
                            tProfit.fAPRNet = aoOrders(i).fAPR

                            nExit = aoOrders(i).nExitRec
                            Call Me.Accumulate(nSigSign, nExit - aoOrders(i).nEntryRec, tProfit)

                            ' The order still counts toward the result even if Accumulate discards
                            ' it for a negative duration.
                            bAtleastOneOrderSignalProcessed = True

                        End If

                    End If
                Next i
                Me.CalculateDerivedStats(nNumBarsPerYear)

                ' Without this assignment the function would return the default False.
                Calculate = bAtleastOneOrderSignalProcessed

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStack, False)
            End Try

        End Function

#End Region

#Region " Private Functions / Subroutines "

        ''' <summary>
        ''' Adds one trade to the totals. Nothing is counted when the direction is enuNone or the
        ''' duration is negative; any direction other than long counts as short.
        ''' </summary>
        Private Sub Accumulate(ByVal nSigSign As modSignals.enuSigSign, _
                                    ByVal nNumDaysInTrade As Integer, _
                                    ByVal tProfit As TypeProfit)

            Dim fPctNet As Single
            Dim fAPRNet As Single

            fPctNet = tProfit.fPctNet

            'We have decided that APR should be APR Net
            fAPRNet = tProfit.fAPRNet

            If nSigSign <> modSignals.enuSigSign.enuNone Then
                ' Zero-length trades are counted, contributing their percentages but no duration.
                If nNumDaysInTrade >= 0 Then
                    Me.fTotalAPRNet += fAPRNet
                    Me.fTotalNet += fPctNet
                    Me.nDaysInTrade += nNumDaysInTrade
                    If nSigSign = modSignals.enuSigSign.enuLong Then
                        Me.nNumLongs += 1
                        ' Profitable means net APR above zero. For trades with a positive bar
                        ' count this matches net profit above zero, since APR is net percent times
                        ' a positive factor.
                        Me.nNumProfLongs += CType(IIf(fAPRNet > 0, 1, 0), Short)
                        Me.fLongAPRNet += fAPRNet
                    Else
                        Me.nNumShorts += 1
                        Me.nNumProfShorts += CType(IIf(fAPRNet > 0, 1, 0), Short)
                        Me.fShortAPRNet += fAPRNet
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Rebuilds the derived statistics from the running totals; safe to call repeatedly because
        ''' it only assigns.
        ''' </summary>
        Private Sub CalculateDerivedStats(ByVal nNumBarsPerYear As Integer)

            If Me.nDaysInTrade > 0 Then
                ' Example: a total of 30 net percent over 60 records with 252 bars per year gives
                ' 126.
                Me.fAPR = CSng(Math.Round(Me.fTotalNet * nNumBarsPerYear / Me.nDaysInTrade, 2))
            Else
                Me.fAPR = 0
            End If

            If (Me.nNumLongs + Me.nNumShorts) > 0 Then
                ' Both helpers are reached only with a positive trade count, so neither divides by
                ' zero from here.
                Me.nHitRate = HitRate(Me.nNumLongs + Me.nNumShorts, Me.nNumProfLongs + Me.nNumProfShorts)
                ' Average net percent per trade: 30 over 4 trades gives 7.5.
                Me.fAvgPerTrade = CSng(Math.Round(Me.fTotalNet / (Me.nNumLongs + Me.nNumShorts), 2))
                Me.fSignificanceRating = CSng(SignificanceRating(Me.nNumLongs + Me.nNumShorts, Me.nNumProfLongs + Me.nNumProfShorts))
            Else
                Me.nHitRate = 0
                Me.fAvgPerTrade = 0
                Me.fSignificanceRating = 0
            End If
        End Sub

        ''' <summary>
        ''' Example: 2 profitable of 3 gives 66.67, rounded to 67. Math.Round rounds exact halves to
        ''' the even neighbor, so 1 of 8 (12.5) gives 12.
        ''' </summary>
        Private Shared Function HitRate(ByVal nTotalTrades As Integer, ByVal nProfitTrades As Integer) As Integer

            If nTotalTrades = 0 Then
                HitRate = 0
            Else
                ' VB's / is floating-point division here, so the ratio is not truncated before
                ' scaling.
                HitRate = CInt(Math.Round(nProfitTrades / nTotalTrades * 100))
            End If

        End Function

        ''' <summary>
        ''' Binomial tail under even odds: the chance of at least the majority count in nTotalTrades
        ''' fair coin flips, turned into a percentage and bounded by the win ratio. A zero total
        ''' gives a 0/0 ratio, so callers here pass only positive counts.
        ''' </summary>
        Public Shared Function SignificanceRating(ByVal nTotalTrades As Integer, ByVal nProfitTrades As Integer) As Double

            Dim strStack As String = String.Empty

            Try
                Dim i As Integer
                Dim j As Integer
                Dim nMaxTrades As Integer
                Dim fRating As Double
                Dim fTotalCombos As Double = 1
                Dim fNumerator As Double = 1

                ' nMaxTrades is the larger of wins and losses; on a tie it equals the wins.
                If nProfitTrades < nTotalTrades - nProfitTrades Then
                    nMaxTrades = nTotalTrades - nProfitTrades
                Else
                    nMaxTrades = nProfitTrades
                End If

                Dim fProbability As Double
                Dim fCombinations As Double
                Dim fFactorial As Double
                Dim fProfitRatio As Double

                ' The first term's numerator is the product of the integers from nTotalTrades down
                ' to nMaxTrades + 1, where nMaxTrades is the larger of the winning and losing
                ' counts.
                For i = nTotalTrades To nMaxTrades + 1 Step -1
                    fNumerator *= i
                Next i

                ' Taking Factorial as returning k!, the product above divided by this is the
                ' binomial coefficient C(n, m) for n trades and m = nMaxTrades.
                fFactorial = modMathUtils.Factorial(nTotalTrades - nMaxTrades)
                fCombinations = fNumerator / fFactorial
                fTotalCombos = 2 ^ nTotalTrades
                fProbability = fCombinations / fTotalCombos

                ' Each step turns C(n, j-1) into C(n, j), so the sum becomes the probability of m
                ' or more successes. Example: n 4, m 3 gives 4/16 + 1/16 = 0.3125.
                For j = nMaxTrades + 1 To nTotalTrades
                    fCombinations *= (nTotalTrades - (j - 1)) / j
                    fProbability += fCombinations / fTotalCombos
                Next j

                fProfitRatio = nProfitTrades / nTotalTrades
                ' When losses are the majority, the result is raised to at least the win ratio.
                ' Otherwise the complement is taken and capped at the win ratio.
                If nProfitTrades < nMaxTrades Then
                    If fProbability < fProfitRatio Then
                        fProbability = fProfitRatio
                    End If
                Else
                    ' Continuing the example with 3 wins of 4: 1 - 0.3125 = 0.6875, below the
                    ' ratio 0.75, so the rating is 68.75.
                    fProbability = 1 - fProbability
                    If fProbability > fProfitRatio Then
                        fProbability = fProfitRatio
                    End If
                End If

                fProbability = 100 * fProbability
                fRating = Math.Round(fProbability, 2)
                ' A rating that rounds to zero is reported as 50.
                If fRating = 0 Then
                    fRating = 50
                End If

                SignificanceRating = fRating

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStack, False)
            End Try

        End Function

#End Region

    End Structure

#End Region

#Region " Module Exposed Functions / Subroutines "

    ''' <summary>
    ''' Non-forex symbols add commission and slippage according to the calculation method; any other
    ''' method leaves both at zero. Forex symbols delegate to CalculateForexCommissions.
    ''' </summary>
    Public Function CalculateCommissions(ByVal tCommissions As TypeTradeCommissions, ByVal oProfitData As IProfitData, ByVal fEntryValue As Single, ByVal fExitValue As Single) As Double

        Dim fCommission As Double
        Dim fSlippage As Double
        Dim strStack As String = String.Empty

        Try
            If oProfitData.SymbolType <> enuSymbolType.enuSymbolTypeForex Then

                Select Case tCommissions.nCalculationMethod
                ' Net method: fixed amounts, added once per trade regardless of price.
                Case enuCalculationMethod.enuCalculationMethodNet
                    fCommission = tCommissions.fEntryCommission + tCommissions.fExitCommission
                    fSlippage = tCommissions.fSlippage
                ' Example: 1 percent entry, 1 percent exit, 0.5 percent slippage, entry 100, exit
                ' 110 gives 1 + 1.1 + 0.5 = 2.6.
                Case enuCalculationMethod.enuCalculationMethodPercent
                    fCommission = tCommissions.fEntryCommission / 100 * fEntryValue + tCommissions.fExitCommission / 100 * fExitValue
                    fSlippage = tCommissions.fSlippage / 100 * fEntryValue 'slippage - assume entry 1 slippage and assume exit will be similar.
                End Select

                CalculateCommissions = fCommission + fSlippage
            Else
                CalculateCommissions = CalculateForexCommissions(oProfitData, fEntryValue)
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStack, False)
        End Try

    End Function

    ''' <summary>
    ''' Commission for one side of a planned trade: a per-unit amount multiplied by the absolute
    ''' quantity, so short quantities cost the same as long ones. Slippage is charged on the entry
    ''' side only.
    ''' </summary>
    Public Function CalcTradePlanCommissions(ByVal tCommissions As TypeTradeCommissions, _
                                                ByVal oProfitData As IProfitData, _
                                                ByVal fPrice As Single, _
                                                ByVal fQuantity As Single, _
                                                ByVal bEntry As Boolean) As Single

        Dim strStack As String = String.Empty
        Dim fCommissionTmp As Single
        Dim fSlippage As Single

        Try
            Dim fCommission As Double

            If oProfitData.SymbolType <> enuSymbolType.enuSymbolTypeForex Then

                Select Case tCommissions.nCalculationMethod
                Case enuCalculationMethod.enuCalculationMethodNet
                    ' On the exit side fSlippage stays at its initial zero.
                    If bEntry Then
                        fCommissionTmp = tCommissions.fEntryCommission
                        fSlippage = tCommissions.fSlippage
                    Else
                        fCommissionTmp = tCommissions.fExitCommission
                    End If
                Case enuCalculationMethod.enuCalculationMethodPercent
                    If bEntry Then
                        fCommissionTmp = CSng(tCommissions.fEntryCommission / 100 * fPrice)
                        fSlippage = CSng(tCommissions.fSlippage / 100 * fPrice)
                    Else
                        fCommissionTmp = CSng(tCommissions.fExitCommission / 100 * fPrice)
                    End If
                End Select

                fCommission = fCommissionTmp + fSlippage

            ElseIf bEntry Then
                ' Forex charges only on entry; exits cost nothing on this path.
                fCommission = CalculateForexCommissions(oProfitData, fPrice)
            Else
                fCommission = 0
            End If

            ' Example: percent method, 1 percent commission, 0.5 percent slippage, price 50,
            ' quantity -200 on entry gives (0.5 + 0.25) × 200 = 150.
            CalcTradePlanCommissions = CSng(fCommission) * Math.Abs(fQuantity)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStack, False)
        End Try

    End Function


    Public Function CalculateForexCommissions(ByVal oProfitData As IProfitData, _
                                                ByVal fEntryValue As Single) As Double

        Dim strStack As String = String.Empty

        Exit Function

    End Function


#End Region

End Module
