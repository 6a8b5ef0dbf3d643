' Builds the entry and exit order legs, commissions and profit figures for finished trades, and
' works out where and why each trade exits. ApplyPureStops runs every stop in the stops list and
' keeps the earliest exit bar. CalculateExit limits the resulting loss and profit levels to the
' exit bar's open and stores them in a tPSTD record. TradeCalculate reads a tPSTD record of that
' shape and may move the exit earlier through generated, reversing or all-trades checks, in that
' order. It then rewrites the signal array between entry and exit, and moves the entry bar forward
' to the exit bar. CreateOrders later turns orders into one-symbol or two-symbol trade plans, and
' GetStopDetails reads a stop name from a table.
Option Strict Off
Option Explicit On

Imports System
Imports EldeLin
Imports OSUtility.CEnumerations
Imports EldeLin.CEnumerations

Imports OSUtility.modGlobals
Imports OSUtility.modProfit
Imports OSUtility.modSignals
Imports EldeLin.CBaseSerializationHelper

Partial Public Class CBlockStops
    Inherits EldeLin.CStrategyBlockBase
    Implements IDisposable
    Implements Runtime.Serialization.ISerializable

    ''' <summary>
    ''' Requires aoOrders to hold at least nNumOrders orders, and anTBO and anSig to cover their
    ''' entry, exit and signal bars. The trade plans of each order are rebuilt from scratch, and its
    ''' percent gross, percent net and APR fields are overwritten.
    ''' </summary>
    Private Function CreateOrders(ByVal oDP As CNSDPBase, _
                           ByVal tCommissions As TypeTradeCommissions, _
                           ByVal anTBO() As Integer, _
                           ByVal nNumBarsPerYear As Integer, _
                           ByVal anSig() As Integer, _
                           ByVal nNumOrders As Integer, _
                           ByRef aoOrders() As EldeLin.COrderStrategy) As Boolean

        ' Full order parameters
        Dim oData As New MiviVio.COrderData
        Dim oTradePlanData As New CBlockTradePlans
        Dim bReturnErrID As Boolean
        Dim nOrder As Integer
        Dim oOrder As EldeLin.COrderStrategy

        Dim fTotalCommissions As Double
        Dim nBarsInTrade As Integer

        Dim tPairProfitGross As New TypeProfit
        Dim tPairProfitNet As New TypeProfit

        Dim fAvgCommissions(nNumOrders - 1) As Single
        Dim fAvgCharges(nNumOrders - 1) As Single

        Dim oPairTradePlanData As New CBlockTradePlans

        For nOrder = 0 To nNumOrders - 1

            oOrder = aoOrders(nOrder)

            ' ReDim without Preserve drops any plans the order already had. An upper bound of 3
            ' gives four legs for a pair: entry and exit of each symbol. An upper bound of 1 gives
            ' entry and exit of one symbol.
            If oDP.IsPairTrader = True Then
                ReDim oOrder.aoOrderTradePlan(3)
            Else
                ReDim oOrder.aoOrderTradePlan(1)
            End If


            ' Slots 0 and 1 are created in both modes, and slots 2 and 3 only in the pair branch.
            ' In the one-symbol branch, slot 1 becomes the exit leg rather than the second
            ' symbol's entry.
            oOrder.aoOrderTradePlan(0) = New EldeLin.COrderTradePlan
            oOrder.aoOrderTradePlan(1) = New EldeLin.COrderTradePlan

            If oDP.IsPairTrader = True Then

                oOrder.aoOrderTradePlan(2) = New EldeLin.COrderTradePlan
                oOrder.aoOrderTradePlan(3) = New EldeLin.COrderTradePlan

                ' The entry bar and entry price are passed as both ends of the span. The Margin,
                ' PriceFactor and ExchangeRate read back afterwards are copied into this symbol's
                ' entry and exit legs below.
                oDP.PairDP1.ProfitData.Calculate(oOrder.nEntryRec, oOrder.fEntryPairPrice1, oOrder.nEntryRec, oOrder.fEntryPairPrice1)
                oDP.PairDP1.ProfitData.SetCalculatedFields(oDP.PairDP1.ProfitData.Margin, oDP.PairDP1.ProfitData.ExchangeRate)

                oDP.PairDP2.ProfitData.Calculate(oOrder.nEntryRec, oOrder.fEntryPairPrice2, oOrder.nEntryRec, oOrder.fEntryPairPrice2)
                oDP.PairDP2.ProfitData.SetCalculatedFields(oDP.PairDP2.ProfitData.Margin, oDP.PairDP2.ProfitData.ExchangeRate)

                With oOrder.aoOrderTradePlan(0)
                    .sSymbol = oDP.PairDP1.Symbol
                    .sCountry = oDP.PairDP1.Country
                    .sExchange = oDP.PairDP1.Exchange
                    .nSymbolType = oDP.PairDP1.SymbolType
                    ' With Option Strict Off, the Object returned by IIf is converted to the
                    ' quantity field: +1 for a long order and -1 for a short one.
                    .fQuantity = IIf(oOrder.bLong, 1, -1)
                    .nTBO = oDP.TBO(oOrder.nEntryRec)
                    .dDate = oOrder.dEntryDate
                    .fPrice = oOrder.fEntryPairPrice1
                    .dMargin = oDP.PairDP1.ProfitData.Margin
                    .dPriceFactor = oDP.PairDP1.ProfitData.PriceFactor
                    .fExchangeRate = oDP.PairDP1.ProfitData.ExchangeRate
                    .nStep = 0
                    .nLegID = 0
                    .sCondition = SigOrderTypeName(oOrder.nEntryExecution)
                    .fCommissions = CalcTradePlanCommissions(tCommissions, oDP.PairDP1.ProfitData, .fPrice, .fQuantity, True)

                End With

                With oOrder.aoOrderTradePlan(1)
                    .sSymbol = oDP.PairDP2.Symbol
                    .sCountry = oDP.PairDP2.Country
                    .sExchange = oDP.PairDP2.Exchange
                    .nSymbolType = oDP.PairDP2.SymbolType
                    ' The second symbol trades against the first, sized by the absolute pair
                    ' weight at the signal entry bar. For example, a long order with weight -0.756
                    ' gives -1 * 0.756 = -0.756.
                    .fQuantity = IIf(oOrder.bLong = False, 1, -1) * Math.Abs(oDP.PairWeight2(CType(oOrder.nSigEntryRec, Integer)))
                    ' Rounds the quantity to two decimals, so -0.756 becomes -0.76. The commission
                    ' below is therefore charged on the rounded size.
                    .fQuantity = CType(.fQuantity, Double) : .fQuantity = System.Math.Round(.fQuantity, 2) : .fQuantity = CType(.fQuantity, Single)
                    .nTBO = oDP.TBO(oOrder.nEntryRec)
                    .dDate = oOrder.dEntryDate
                    .fPrice = oOrder.fEntryPairPrice2
                    .dMargin = oDP.PairDP2.ProfitData.Margin
                    .dPriceFactor = oDP.PairDP2.ProfitData.PriceFactor
                    .fExchangeRate = oDP.PairDP2.ProfitData.ExchangeRate
                    .nStep = 0
                    .nLegID = 1
                    .sCondition = SigOrderTypeName(oOrder.nEntryExecution)
                    ' The last argument is True for entry legs and False for the matching exit
                    ' legs at steps 1.
                    .fCommissions = CalcTradePlanCommissions(tCommissions, oDP.PairDP2.ProfitData, .fPrice, .fQuantity, True)
                End With

                With oOrder.aoOrderTradePlan(2)
                    .sSymbol = oDP.PairDP1.Symbol
                    .sCountry = oDP.PairDP1.Country
                    .sExchange = oDP.PairDP1.Exchange
                    .nSymbolType = oDP.PairDP1.SymbolType
                    ' The exit leg reverses the entry quantity, so the two legs of each symbol net
                    ' to zero.
                    .fQuantity = -1 * oOrder.aoOrderTradePlan(0).fQuantity
                    .nTBO = oDP.TBO(oOrder.nExitRec)
                    .dDate = oOrder.dExitDate
                    .fPrice = oOrder.fExitPairPrice1
                    .dMargin = oDP.PairDP1.ProfitData.Margin
                    .dPriceFactor = oDP.PairDP1.ProfitData.PriceFactor
                    .fExchangeRate = oDP.PairDP1.ProfitData.ExchangeRate
                    .nStep = 1
                    .nLegID = 0
                    ' Each mask test needs all of its bits set in nExitExecution. If either test
                    ' passes, the exit is labelled "In Trade". Otherwise the label comes from the
                    ' signal recorded at the signal exit bar. The same test is repeated for the
                    ' second symbol and for the one-symbol exit leg.
                    If (oOrder.nExitExecution And 251658240) = 251658240 Or (oOrder.nExitExecution And 496) = 496 Then
                        .sCondition = "In Trade"
                    Else
                        .sCondition = SigExitName(anSig(oOrder.nSigExitRec))
                    End If
                    .fCommissions = CalcTradePlanCommissions(tCommissions, oDP.PairDP1.ProfitData, .fPrice, .fQuantity, False)
                End With

                With oOrder.aoOrderTradePlan(3)
                    .sSymbol = oDP.PairDP2.Symbol
                    .sCountry = oDP.PairDP2.Country
                    .sExchange = oDP.PairDP2.Exchange
                    .nSymbolType = oDP.PairDP2.SymbolType
                    .fQuantity = -1 * oOrder.aoOrderTradePlan(1).fQuantity
                    .nTBO = oDP.TBO(oOrder.nExitRec)
                    .dDate = oOrder.dExitDate
                    .fPrice = oOrder.fExitPairPrice2
                    .dMargin = oDP.PairDP2.ProfitData.Margin
                    .dPriceFactor = oDP.PairDP2.ProfitData.PriceFactor
                    .fExchangeRate = oDP.PairDP2.ProfitData.ExchangeRate
                    .nStep = 1
                    .nLegID = 1
                    If (oOrder.nExitExecution And 251658240) = 251658240 Or (oOrder.nExitExecution And 496) = 496 Then
                        .sCondition = "In Trade"
                    Else
                        .sCondition = SigExitName(anSig(oOrder.nSigExitRec))
                    End If
                    .fCommissions = CalcTradePlanCommissions(tCommissions, oDP.PairDP2.ProfitData, .fPrice, .fQuantity, False)
                End With

                ' Despite the names, tPairProfitGross holds leg 0's profit and tPairProfitNet
                ' holds leg 1's. Each gets its own leg's entry plus exit commissions and its own
                ' leg's direction (leg 1 against leg 0), and their gross and net fields are summed
                ' below.
                tPairProfitGross.Calculate(anTBO, nNumBarsPerYear, oDP.PairDP1.ProfitData, oOrder.aoOrderTradePlan(0).fCommissions + oOrder.aoOrderTradePlan(2).fCommissions, IIf(oOrder.bLong, 1, -1), oOrder.nEntryRec, oOrder.aoOrderTradePlan(0).fPrice, oOrder.nExitRec, oOrder.aoOrderTradePlan(2).fPrice)
                tPairProfitNet.Calculate(anTBO, nNumBarsPerYear, oDP.PairDP2.ProfitData, oOrder.aoOrderTradePlan(1).fCommissions + oOrder.aoOrderTradePlan(3).fCommissions, IIf(oOrder.bLong, -1, 1), oOrder.nEntryRec, oOrder.aoOrderTradePlan(1).fPrice, oOrder.nExitRec, oOrder.aoOrderTradePlan(3).fPrice)


                ' Both variables are Double. Each holds the capital base of one leg at entry, and
                ' the two are summed below to turn pair profit into a percent.
                Dim dEntryValueRatioPair1, dEntryValueRatioPair2 As Double

                ' Symbol type 10 uses price times PriceFactor, a margin symbol uses its margin,
                ' and any other symbol uses the raw entry price. For example, price 50 with factor
                ' 100 gives 5000, and a 2000 margin leg added to it gives a 7000 base.
                If oDP.PairDP1.ProfitData.SymbolType = 10 Then
                    dEntryValueRatioPair1 = oOrder.aoOrderTradePlan(0).fPrice * oDP.PairDP1.ProfitData.PriceFactor
                ElseIf oDP.PairDP1.ProfitData.UseMargin Then
                    dEntryValueRatioPair1 = oDP.PairDP1.ProfitData.Margin
                Else
                    dEntryValueRatioPair1 = oOrder.aoOrderTradePlan(0).fPrice
                End If

                If oDP.PairDP2.ProfitData.SymbolType = 10 Then
                    dEntryValueRatioPair2 = oOrder.aoOrderTradePlan(1).fPrice * oDP.PairDP2.ProfitData.PriceFactor
                ElseIf oDP.PairDP2.ProfitData.UseMargin Then
                    dEntryValueRatioPair2 = oDP.PairDP2.ProfitData.Margin
                Else
                    dEntryValueRatioPair2 = oOrder.aoOrderTradePlan(1).fPrice
                End If

                ' Adds both legs' gross profits and divides by the combined entry base. With leg
                ' profits 140 and -35 on a 7000 base, (105 / 7000) * 100 = 1.5.
                oOrder.fProfitPctGross = Math.Round((tPairProfitGross.fGross + tPairProfitNet.fGross) / (dEntryValueRatioPair1 + dEntryValueRatioPair2) * 100, 2)
                oOrder.fProfitPctNet = Math.Round((tPairProfitGross.fNet + tPairProfitNet.fNet) / (dEntryValueRatioPair1 + dEntryValueRatioPair2) * 100, 2)

                ' Bars held are counted on the TBO scale, not as record indexes. The APR scales
                ' the net percent per bar to a year: 1.5% over 20 bars with 250 bars per year
                ' gives 18.75.
                nBarsInTrade = anTBO(oOrder.nExitRec) - anTBO(oOrder.nEntryRec)
                oOrder.fAPR = oOrder.fProfitPctNet / nBarsInTrade * nNumBarsPerYear

            Else
                With oOrder.aoOrderTradePlan(0)
                    .sSymbol = oDP.Symbol
                    .sCountry = oDP.Country
                    .sExchange = oDP.Exchange
                    .nSymbolType = oDP.SymbolType
                    .fQuantity = IIf(oOrder.bLong, 1, -1)
                    .nTBO = oDP.TBO(oOrder.nEntryRec)
                    .dDate = oOrder.dEntryDate
                    .fPrice = oOrder.fEntryValue
                    ' This call must come before .dMargin is read on the next lines. It loads the
                    ' order's stored margin and entry exchange rate into ProfitData, which then
                    ' supplies the margin for both legs and the profit calculation.
                    oDP.ProfitData.SetCalculatedFields(oOrder.fMargin, oOrder.fEntryExchangeRate)
                    .fExchangeRate = oOrder.fEntryExchangeRate
                    .dMargin = oDP.ProfitData.Margin
                    .nStep = 0
                    .sCondition = SigOrderTypeName(oOrder.nEntryExecution)
                    .fCommissions = CalcTradePlanCommissions(tCommissions, oDP.ProfitData, oOrder.fEntryValue, .fQuantity, True)
                End With

                With oOrder.aoOrderTradePlan(1)
                    .sSymbol = oDP.Symbol
                    .sCountry = oDP.Country
                    .sExchange = oDP.Exchange
                    .nSymbolType = oDP.SymbolType
                    .fQuantity = -1 * oOrder.aoOrderTradePlan(0).fQuantity
                    .nTBO = oDP.TBO(oOrder.nExitRec)
                    .dDate = oOrder.dExitDate
                    .fPrice = oOrder.fExitValue
                    .fExchangeRate = oOrder.fExitExchangeRate
                    .nSymbolType = oDP.SymbolType
                    .dMargin = oDP.ProfitData.Margin
                    .nStep = 1
                    If (oOrder.nExitExecution And 251658240) = 251658240 Or (oOrder.nExitExecution And 496) = 496 Then
                        .sCondition = "In Trade"
                    Else
                        .sCondition = SigExitName(anSig(oOrder.nSigExitRec))
                    End If
                    .fCommissions = CalcTradePlanCommissions(tCommissions, oDP.ProfitData, oOrder.fExitValue, .fQuantity, False)
                End With

                ' In the one-symbol case, the entry and exit commissions are combined into one
                ' charge for the single profit calculation.
                fTotalCommissions = oOrder.aoOrderTradePlan(0).fCommissions + oOrder.aoOrderTradePlan(1).fCommissions

                tPairProfitGross.Calculate(anTBO, nNumBarsPerYear, oDP.ProfitData, fTotalCommissions, IIf(oOrder.bLong, 1, -1), oOrder.nEntryRec, oOrder.fEntryValue, oOrder.nExitRec, oOrder.fExitValue)
                ' Unlike the pair branch, the percents and APR are taken straight from TypeProfit
                ' and are not computed here.
                oOrder.fProfitPctGross = tPairProfitGross.fPctGross
                oOrder.fProfitPctNet = tPairProfitGross.fPctNet
                oOrder.fAPR = tPairProfitGross.fAPRNet

            End If

        Next nOrder

        Return bReturnErrID

    End Function


    ''' <summary>
    ''' Outputs are first copied from tExits. Three optional checks can then move nExitRec earlier.
    ''' Each searches only up to the current exit bar, so a later check can keep or shorten the exit
    ''' but never extend it. On return, anSig carries the trade's marks and nState holds the
    ''' position after the exit bar.
    ''' </summary>
    Private Sub TradeCalculate(ByVal bLong As Boolean, ByVal bUseRepeatingSignals As Boolean, ByVal bAllTrades As Boolean, ByVal nExitExecution As enumExitExecution, ByVal oDP As CNSDPBase, ByVal nEnd As Integer, ByRef nEntryRec As Integer, ByRef nExitRec As Integer, ByRef tExits As tPSTD, ByRef fLossLevel As Single, ByRef sLossStop As String, ByRef fProfitLevel As Single, ByRef sProfitStop As String, ByRef anSig As Integer(), ByVal anExitSig() As Integer, ByRef nState As enuSignalState, ByRef asStops() As String, ByRef afStopLevels() As Single, ByRef abStopActive() As Boolean)

        Dim nBar As Integer
        Dim nSigExit As Integer

        nSigExit = tExits.sigExit
        nExitRec = tExits.nBarExit
        fLossLevel = tExits.fLossLevel
        sLossStop = tExits.sLossStop
        fProfitLevel = tExits.fProfitLevel
        sProfitStop = tExits.sProfitStop
        asStops = tExits.asStops
        afStopLevels = tExits.afStopLevels
        abStopActive = tExits.abStopActive

        Dim fPrcExit As Single

        ' Exit signals are searched in anExitSig rather than anSig. On a hit, both levels are set
        ' to the close of the found bar.
        If anExitSig IsNot Nothing Then
            If GeneratedStop(bLong, oDP, anExitSig, nEntryRec, nExitRec, nSigExit, fPrcExit) Then
                fLossLevel = fPrcExit
                fProfitLevel = fPrcExit
                sLossStop = "Generated Exit"
                sProfitStop = "Generated Exit"
            End If
        End If

        If mbReversingSignals Then
            ' ReversingSignalStop returns a price of 0, so both levels become 0 when it fires.
            If ReversingSignalStop(bLong, oDP, anSig, nEntryRec, nExitRec, nSigExit, fPrcExit) Then
                fLossLevel = fPrcExit
                fProfitLevel = fPrcExit
                sLossStop = "Reversing Signals"
                sProfitStop = "Reversing Signals"
            End If
        End If

        If bAllTrades Then
            ' AllTradesStop also returns a price of 0.
            If AllTradesStop(bLong, oDP, anSig, nEntryRec, nExitRec, nSigExit, fPrcExit) Then
                fLossLevel = fPrcExit
                fProfitLevel = fPrcExit
                sLossStop = "All Trades"
                sProfitStop = "All Trades"
            End If
        End If

        ' Only bars strictly between entry and exit are rewritten. With repeating signals,
        ' same-direction entries become reinforcing signals, and that test wins if bAllTrades is
        ' also set. With bAllTrades alone, they stay plain entries. Anything else, including
        ' opposite entries, is cleared to none.
        For nBar = nEntryRec + 1 To nExitRec - 1

            If bLong Then
                If (bUseRepeatingSignals And anSig(nBar) = EldeLin.enuSignals.enuSignalsLong) Then
                    anSig(nBar) = EldeLin.enuSignals.enuSignalsReinforcingLong
                ElseIf (bAllTrades And anSig(nBar) = EldeLin.enuSignals.enuSignalsLong) Then
                    anSig(nBar) = EldeLin.enuSignals.enuSignalsLong
                Else
                    anSig(nBar) = EldeLin.enuSignals.enuSignalsNone
                End If
            Else
                If (bUseRepeatingSignals And anSig(nBar) = EldeLin.enuSignals.enuSignalsShort) Then
                    anSig(nBar) = EldeLin.enuSignals.enuSignalsReinforcingShort
                ElseIf (bAllTrades And anSig(nBar) = EldeLin.enuSignals.enuSignalsShort) Then
                    anSig(nBar) = EldeLin.enuSignals.enuSignalsShort
                Else
                    anSig(nBar) = EldeLin.enuSignals.enuSignalsNone
                End If
            End If

        Next nBar

        ' The exit bar is marked by exit type. Bit 16 is added in every reversing branch. When the
        ' exit does not execute as stop-market or market-on-open, an opposite entry on that bar
        ' can open the reverse position straight away, if the entry settings allow that side.
        If nSigExit = enuStops.enuStopReversing Then

            If nExitExecution <> enumExitExecution.enuStopMarket And nExitExecution <> enumExitExecution.enuMarketOnOpen Then


                ' The comparison uses the bar's whole value, so an opposite signal carrying other
                ' flag bits does not trigger the reversal.
                If (bLong And anSig(nExitRec) = enuSignals.enuSignalsShort And (mtEntryExecution.mnEnterTrades = enumEnterTrades.enuBoth Or mtEntryExecution.mnEnterTrades = enumEnterTrades.enuShorts)) Then
                    anSig(nExitRec) = anSig(nExitRec) Or 16 Or EldeLin.enuSignals.enuSignalsShort
                    nState = enuSignalState.InShort
                ElseIf (Not bLong And anSig(nExitRec) = enuSignals.enuSignalsLong And (mtEntryExecution.mnEnterTrades = enumEnterTrades.enuBoth Or mtEntryExecution.mnEnterTrades = enumEnterTrades.enuLongs)) Then
                    anSig(nExitRec) = anSig(nExitRec) Or 16 Or EldeLin.enuSignals.enuSignalsLong
                    nState = enuSignalState.InLong
                Else
                    anSig(nExitRec) = anSig(nExitRec) Or 16
                    nState = enuSignalState.None
                End If

            Else

                anSig(nExitRec) = anSig(nExitRec) Or 16
                nState = enuSignalState.None

            End If


        ElseIf nSigExit = enuStops.enuStopUserDefined Then

            ' The user-defined exit comes from AllTradesStop. Bits 320 are added, and a
            ' same-direction signal on the exit bar re-enters the same side if entries on that
            ' side are allowed.
            If nExitExecution <> enumExitExecution.enuStopMarket And nExitExecution <> enumExitExecution.enuMarketOnOpen Then

                If ((bLong And anSig(nExitRec) = enuSignals.enuSignalsLong) And (mtEntryExecution.mnEnterTrades = enumEnterTrades.enuBoth Or mtEntryExecution.mnEnterTrades = enumEnterTrades.enuLongs)) Then
                    anSig(nExitRec) = anSig(nExitRec) Or 320 Or enuSignals.enuSignalsLong
                    nState = enuSignalState.InLong
                ElseIf (Not bLong And anSig(nExitRec) = enuSignals.enuSignalsShort And (mtEntryExecution.mnEnterTrades = enumEnterTrades.enuBoth Or mtEntryExecution.mnEnterTrades = enumEnterTrades.enuShorts)) Then
                    anSig(nExitRec) = anSig(nExitRec) Or 320 Or enuSignals.enuSignalsShort
                    nState = enuSignalState.InShort
                Else
                    anSig(nExitRec) = anSig(nExitRec) Or 320
                    nState = enuSignalState.None
                End If

            Else

                anSig(nExitRec) = anSig(nExitRec) Or 320
                nState = enuSignalState.None

            End If

        ElseIf nSigExit = 496 Then

            ' 496 is the code ApplyPureStops starts with and keeps when no stop replaces it. That
            ' code reaches here through the sigExit field that CalculateExit writes.
            Dim nSigExitingPosition As Integer

            nSigExitingPosition = 0
            ' The exit flag is added only if the bar lacks it, so nSigExitingPosition is either 0
            ' or enuSignalsExit.
            If (anSig(nExitRec) And enuSignals.enuSignalsExit) = 0 Then
                nSigExitingPosition = enuSignals.enuSignalsExit
            End If

            If bLong Then
                ' A bar holding exactly a long entry also gets the reinforcing-long bits.
                If anSig(nExitRec) = enuSignals.enuSignalsLong Then
                    anSig(nExitRec) = anSig(nExitRec) Or enuSignals.enuSignalsReinforcingLong Or 496 _
                                                                                  Or nSigExitingPosition
                Else
                    If (anSig(nExitRec) And enuSignals.enuSignalsExit) = 0 Then
                        anSig(nExitRec) = anSig(nExitRec) Or 496 Or nSigExitingPosition
                    Else
                        anSig(nExitRec) = anSig(nExitRec) Or 496
                    End If
                End If
                anSig(nExitRec) = anSig(nExitRec) And (Not enuSignals.enuSignalsShort)
            Else
                If anSig(nExitRec) = enuSignals.enuSignalsShort Then
                    anSig(nExitRec) = anSig(nExitRec) Or enuSignals.enuSignalsReinforcingShort Or 496 _
                                                                                   Or nSigExitingPosition
                Else
                    anSig(nExitRec) = anSig(nExitRec) Or 496 Or nSigExitingPosition
                End If
                anSig(nExitRec) = anSig(nExitRec) And (Not enuSignals.enuSignalsLong)
            End If

        Else
            ' Any other stop code is ORed into the exit bar as it is, and the position becomes
            ' flat.
            anSig(nExitRec) = anSig(nExitRec) Or nSigExit
            nState = enuSignalState.None
        End If

        ' The next scan starts at this exit bar, so an entry marked on it above can open the
        ' following trade.
        nEntryRec = nExitRec

    End Sub

    ''' <summary>
    ''' Searches from the entry bar itself through nExitBar and stops at the first bar whose low
    ''' three bits equal the opposite direction's signal. It sets that bar as the exit, with the
    ''' reversing code and a price of 0. It returns False and leaves the ByRef arguments unchanged
    ''' when no bar matches.
    ''' </summary>
    Private Function ReversingSignalStop(ByVal bLong As Boolean, ByVal oDP As CNSDPBase, ByRef anSig() As Integer, ByVal nEntryRec As Integer, ByRef nExitBar As Integer, ByRef nSigExit As Integer, ByRef fPrcExit As Single) As Boolean

        Dim nBar As Integer
        Dim nOppositeSig As Integer

        If bLong Then
            nOppositeSig = enuSignals.enuSignalsShort
        Else
            nOppositeSig = enuSignals.enuSignalsLong
        End If

        For nBar = nEntryRec To nExitBar

            ' Masking with 7 ignores higher flag bits. For example, 18 And 7 = 2, so a value of 18
            ' matches a code of 2.
            If (anSig(nBar) And 7) = nOppositeSig Then
                nSigExit = enuStops.enuStopReversing
                nExitBar = nBar
                fPrcExit = 0
                Return True
            End If

        Next nBar

        Return False

    End Function

    ''' <summary>
    ''' Starts one bar after entry and looks for a new signal in the same direction. The first match
    ''' becomes the exit, with the user-defined code and a price of 0.
    ''' </summary>
    Private Function AllTradesStop(ByVal bLong As Boolean, ByVal oDP As CNSDPBase, ByRef anSig() As Integer, ByVal nEntryRec As Integer, ByRef nExitBar As Integer, ByRef nSigExit As Integer, ByRef fPrcExit As Single) As Boolean

        Dim nBar As Integer
        Dim nSignal As Integer

        If bLong Then
            nSignal = enuSignals.enuSignalsLong
        Else
            nSignal = enuSignals.enuSignalsShort
        End If

        For nBar = nEntryRec + 1 To nExitBar

            If (anSig(nBar) And 7) = nSignal Then
                nSigExit = enuStops.enuStopUserDefined
                nExitBar = nBar
                fPrcExit = 0
                Return True
            End If

        Next nBar

        Return False

    End Function

    ''' <summary>
    ''' Starts one bar after entry. Any reinforcing or pending bit in the trade's direction sets a
    ''' system-defined exit at that bar's close.
    ''' </summary>
    Private Function GeneratedStop(ByVal bLong As Boolean, ByVal oDP As CNSDPBase, ByRef anSig() As Integer, ByVal nEntryRec As Integer, ByRef nExitBar As Integer, ByRef nSigExit As Integer, ByRef fPrcExit As Single) As Boolean

        Dim nBar As Integer
        Dim nMask As Integer

        If bLong Then
            nMask = enuSignals.enuSignalsReinforcingLong Or enuSignals.enuSignalsPendingLong
        Else
            nMask = enuSignals.enuSignalsReinforcingShort Or enuSignals.enuSignalsPendingShort
        End If

        For nBar = nEntryRec + 1 To nExitBar

            ' Under Option Strict Off, any nonzero result of the And counts as True, so a single
            ' matching bit is enough.
            If (anSig(nBar) And nMask) Then
                nSigExit = enuStops.enuStopSystemDefined
                nExitBar = nBar
                fPrcExit = oDP.Close(nExitBar)
                Return True
            End If

        Next nBar

        Return False

    End Function


    ''' <summary>
    ''' The entry price is taken as the close of the entry bar, not fEntryValue. The signal entry
    ''' and exit bars are set equal to the trade bars, and nRec is reset to 0.
    ''' </summary>
    Private Sub CalculateExit(ByVal nCache As Integer, ByRef tPSTD As tPSTD, ByVal oDP As CNSDPBase, ByVal bLong As Boolean, ByVal nEntryRec As Integer, ByVal nEndRec As Integer, ByVal fEntryValue As Single, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short)
        Dim nExitRec As Integer
        Dim nSigExit As enuStops
        Dim fLossLevel As Single
        Dim sLossStop As String
        Dim fProfitLevel As Single
        Dim sProfitStop As String

        Dim asStops() As String
        Dim afStopLevels() As Single
        Dim abStopActive() As Boolean

        ApplyPureStops(mcolStops, oDP, bLong, nEntryRec, nEndRec, anLongAdvisor, anShortAdvisor, nSigExit, nExitRec, _
                fLossLevel, sLossStop, fProfitLevel, sProfitStop, fEntryValue, _
                asStops, afStopLevels, abStopActive)


        If bLong Then
            tPSTD.fPrcEntry = oDP.Close(nEntryRec)
            ' A level of 0 or less means no level was set. After a 496 exit, the exit bar's close
            ' is used; for any other code the level stays 0.
            If fLossLevel <= 0 Then
                If nSigExit = 496 Then
                    tPSTD.fLossLevel = oDP.Close(nExitRec)
                Else
                    tPSTD.fLossLevel = 0
                End If
            ElseIf fLossLevel > oDP.Open(nExitRec) Then
                tPSTD.fLossLevel = oDP.Open(nExitRec)
            Else
                tPSTD.fLossLevel = fLossLevel
            End If
            tPSTD.sLossStop = sLossStop
            If fProfitLevel <= 0 Then
                If nSigExit = 496 Then
                    tPSTD.fProfitLevel = oDP.Close(nExitRec)
                Else
                    tPSTD.fProfitLevel = 0
                End If
            ElseIf fProfitLevel < oDP.Open(nExitRec) Then
                tPSTD.fProfitLevel = oDP.Open(nExitRec)
            Else
                tPSTD.fProfitLevel = fProfitLevel
            End If
            tPSTD.sProfitStop = sProfitStop
            tPSTD.nBarEntry = nEntryRec
            tPSTD.nBarExit = nExitRec
            tPSTD.nBarSigEntry = nEntryRec
            tPSTD.nBarSigExit = nExitRec
            tPSTD.sigExit = nSigExit
            tPSTD.nRec = 0
            tPSTD.asStops = asStops
            tPSTD.afStopLevels = afStopLevels
            tPSTD.abStopActive = abStopActive
        Else
            tPSTD.fPrcEntry = oDP.Close(nEntryRec)
            If fLossLevel <= 0 Then
                If nSigExit = 496 Then
                    tPSTD.fLossLevel = oDP.Close(nExitRec)
                Else
                    tPSTD.fLossLevel = 0
                End If
            ElseIf fLossLevel < oDP.Open(nExitRec) Then
                tPSTD.fLossLevel = oDP.Open(nExitRec)
            Else
                tPSTD.fLossLevel = fLossLevel
            End If
            tPSTD.sLossStop = sLossStop
            If fProfitLevel <= 0 Then
                If nSigExit = 496 Then
                    tPSTD.fProfitLevel = oDP.Close(nExitRec)
                Else
                    tPSTD.fProfitLevel = 0
                End If
            ElseIf fProfitLevel > oDP.Open(nExitRec) Then
                tPSTD.fProfitLevel = oDP.Open(nExitRec)
            Else
                tPSTD.fProfitLevel = fProfitLevel
            End If
            tPSTD.sProfitStop = sProfitStop
            tPSTD.nBarEntry = nEntryRec
            tPSTD.nBarExit = nExitRec
            tPSTD.nBarSigEntry = nEntryRec
            tPSTD.nBarSigExit = nExitRec
            tPSTD.sigExit = nSigExit
            tPSTD.nRec = 0

            tPSTD.asStops = asStops
            tPSTD.afStopLevels = afStopLevels
            tPSTD.abStopActive = abStopActive
        End If

    End Sub

    ''' <summary>
    ''' Arrays are sized to the stop count and indexed in the sorted list's order. With no stops
    ''' they are empty, and the exit stays at nEndRec with code 496 and zero levels.
    ''' </summary>
    Private Sub ApplyPureStops(ByVal oColStops As SortedList, ByVal oDP As CNSDPBase, ByVal bLong As Boolean, ByVal nEntryRec As Integer, ByVal nEndRec As Integer, _
                            ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, _
                            ByRef nSigExit As enuStops, ByRef nExitRec As Integer, ByRef fLossLevel As Single, ByRef sLossStop As String, _
                            ByRef fProfitLevel As Single, ByRef sProfitStop As String, ByVal fEntryValue As Single, _
                            ByRef asStops() As String, ByRef afStopLevels() As Single, ByRef abStopActive() As Boolean)


        Dim moTStopInfo As CBlockStops.TypeStopInfo
        Dim moTStop As EldeLin.CStopBase
        Dim moExitInfo As EldeLin.INSStops.TypeExitInfo
        Dim nBar As Integer
        Dim nIndex As Integer

        fLossLevel = 0
        fProfitLevel = 0
        sLossStop = ""
        sProfitStop = ""
        nExitRec = nEndRec


        nBar = nExitRec
        moExitInfo.nExitBar = nExitRec
        nSigExit = 496
        ' The market-on-close flag is worked out once from the exit execution setting and passed
        ' to every stop.
        Dim bMarketOnClose As Boolean = (mtExitExecution.mnExecution = enumExitExecution.enuMarketOnCloseThruStop)


        ReDim asStops(oColStops.Count - 1)
        ReDim afStopLevels(oColStops.Count - 1)
        ReDim abStopActive(oColStops.Count - 1)
        For nIndex = 0 To oColStops.Count - 1

            moTStopInfo = oColStops.GetByIndex(nIndex)
            ' The level and signal fields are cleared before each stop runs, so values from the
            ' previous stop don't leak into this one.
            moExitInfo.bActive = False
            moExitInfo.fNextLossLevel = 0
            moExitInfo.fNextProfitLevel = 0
            moExitInfo.fCurrentLossLevel = 0
            moExitInfo.fCurrentProfitLevel = 0
            moExitInfo.nSigExit = 0
            moTStop = moTStopInfo.oStop
            moTStop.CalculateExit(bLong, oDP, goIndiLib, nEntryRec, fEntryValue, bMarketOnClose, anLongAdvisor, anShortAdvisor, moExitInfo)
            asStops(nIndex) = moTStop.Name
            ' The level reported for the stop is the larger of its next loss and next profit
            ' levels.
            afStopLevels(nIndex) = Math.Max(moExitInfo.fNextLossLevel, moExitInfo.fNextProfitLevel)
            abStopActive(nIndex) = moExitInfo.bActive
            ' Under Option Strict Off, a nonzero code counts as True, so any stop that set a
            ' signal is considered here.
            If moExitInfo.nSigExit Then
                ' A strictly earlier bar replaces the previous winner outright. A stop at bar 35
                ' beats one at bar 40. The level is treated as a loss level when the loss is
                ' positive or the profit is not, and the other side is cleared.
                If moExitInfo.nExitBar < nBar Then
                    nBar = moExitInfo.nExitBar
                    nSigExit = moExitInfo.nSigExit
                    If moExitInfo.fCurrentLossLevel > 0 Or moExitInfo.fCurrentProfitLevel <= 0 Then
                        fLossLevel = moExitInfo.fCurrentLossLevel
                        sLossStop = moTStopInfo.oStop.Name
                        fProfitLevel = 0
                        sProfitStop = ""
                    Else
                        fProfitLevel = moExitInfo.fCurrentProfitLevel
                        sProfitStop = moTStopInfo.oStop.Name
                        fLossLevel = 0
                        sLossStop = ""
                    End If
                ElseIf moExitInfo.nExitBar = nBar Then
                    If nSigExit = 496 Then
                        nSigExit = moExitInfo.nSigExit
                        If moExitInfo.fCurrentLossLevel > 0 Or moExitInfo.fCurrentProfitLevel <= 0 Then
                            fLossLevel = moExitInfo.fCurrentLossLevel
                            sLossStop = moTStopInfo.oStop.Name
                        Else
                            fProfitLevel = moExitInfo.fCurrentProfitLevel
                            sProfitStop = moTStopInfo.oStop.Name
                        End If
                    ElseIf moExitInfo.fCurrentLossLevel = 0 And moExitInfo.fCurrentProfitLevel = 0 Then
                    Else
                        ' Otherwise the tighter level wins. For a long trade, a higher loss level
                        ' and a lower profit level win; for a short trade, the reverse. Two long
                        ' losses of 95 and 97 on the same bar leave 97.
                        If moExitInfo.fCurrentLossLevel > 0 Or moExitInfo.fCurrentProfitLevel <= 0 Then
                            If bLong Then
                                If fLossLevel = 0 Or moExitInfo.fCurrentLossLevel > fLossLevel Then
                                    fLossLevel = moExitInfo.fCurrentLossLevel
                                    nSigExit = moExitInfo.nSigExit
                                    sLossStop = moTStopInfo.oStop.Name
                                End If
                            Else
                                If fLossLevel = 0 Or moExitInfo.fCurrentLossLevel < fLossLevel Then
                                    fLossLevel = moExitInfo.fCurrentLossLevel
                                    nSigExit = moExitInfo.nSigExit
                                    sLossStop = moTStopInfo.oStop.Name
                                End If
                            End If
                        Else
                            If bLong Then
                                If fProfitLevel = 0 Or moExitInfo.fCurrentProfitLevel < fProfitLevel Then
                                    fProfitLevel = moExitInfo.fCurrentProfitLevel
                                    nSigExit = moExitInfo.nSigExit
                                    sProfitStop = moTStopInfo.oStop.Name
                                End If
                            Else
                                If fProfitLevel = 0 Or moExitInfo.fCurrentProfitLevel > fProfitLevel Then
                                    fProfitLevel = moExitInfo.fCurrentProfitLevel
                                    nSigExit = moExitInfo.nSigExit
                                    sProfitStop = moTStopInfo.oStop.Name
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Next nIndex
        ' Returns the earliest exit bar found, or nEndRec when no stop moved it.
        nExitRec = nBar
    End Sub
    ''' <summary>
    ''' Returns the Stop value of the last enabled row, or "" when no row is enabled.
    ''' </summary>
    Private Function GetStopDetails(ByVal dtStopsTable As DataTable) As String

        Dim drRow As DataRow
        Dim sFilename As String = ""

        For Each drRow In dtStopsTable.Rows
            ' Deleted rows are skipped because their current values cannot be read.
            If drRow.RowState <> DataRowState.Deleted Then
                If CBool(drRow("Enabled")) = True Then
                    sFilename = CStr(drRow("Stop"))
                End If
            End If
        Next drRow

        Return sFilename
    End Function
End Class
