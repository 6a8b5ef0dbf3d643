' Defines abstract bases that bind derived classes to the seasonality, signal and
' simulation-method interfaces, plus a serializable holder for two sorted lists. CSignalsExBase
' routes its private IOTSignalsEx members onto the overridable members inherited from
' CSignalsBase, so a derived class writes each signal operation once and both interfaces reach it.
' CSimulationMethodBase supplies empty hooks and default answers for position tracking,
' constraints, commissions and optimization, plus shared helpers that render a CEquityStatistics
' as labelled, culture-formatted rows. DisplayStatistics calls GetStatName and GetStatValue for
' each row, and both of those must stay in step with enuSimulationStat.
Imports System.Runtime.InteropServices

''' <summary>
''' Leaves all three IOTSeasonalityData members abstract, so a subclass inherits only the interface
''' binding and must supply the commodity, record count and data array itself.
''' </summary>
Public MustInherit Class CSeasonalityBase
    Implements IOTSeasonalityData

    Public MustOverride ReadOnly Property Commodity() As String Implements IOTSeasonalityData.Commodity
    Public MustOverride ReadOnly Property NumRecs() As Integer Implements IOTSeasonalityData.NumRecs
    Public MustOverride ReadOnly Property Data() As Single() Implements IOTSeasonalityData.Data
End Class

Public MustInherit Class CSignalsBase
    Implements IOTSignals

    ''' <summary>
    ''' The Guid attribute pins the enum's interop identifier, so it stays the same between builds
    ''' instead of being generated.
    ''' </summary>
    <Guid("7A6D9710-1F80-440A-98DE-AC0FCF3EF960")> _
    Public Enum enumAcceptableSignals
        enuLongs
        enuShorts
        enuBoth
    End Enum
    ''' <summary>
    ''' Each of the four overloads maps to its own IOTSignals overload, so a derived class must
    ''' implement all four even if it ignores fValue or aoPositions.
    ''' </summary>
    Public MustOverride Sub AddSignal(ByVal nSignal As enuSignals, ByVal nRec As Integer) Implements IOTSignals.AddSignal
    Public MustOverride Sub AddSignal(ByVal nSignal As enuSignals, ByVal nRec As Integer, ByVal aoPositions() As CPositionInfo) Implements IOTSignals.AddSignal
    Public MustOverride Sub AddSignal(ByVal nSignal As enuSignals, ByVal fValue As Single, ByVal nRec As Integer) Implements IOTSignals.AddSignal
    Public MustOverride Sub AddSignal(ByVal nSignal As enuSignals, ByVal fValue As Single, ByVal nRec As Integer, ByVal aoPositions() As CPositionInfo) Implements IOTSignals.AddSignal
    Public MustOverride Sub AddSignalToPlot(ByVal nSignal As enuSignals, ByVal nRec As Integer, ByVal fPlotAtValue As Single, ByVal nZone As enuPCDChartZone) Implements IOTSignals.AddSignalToPlot
    ''' <summary>
    ''' Returns its trade through the ByRef arguments; the Boolean result tells the caller whether
    ''' those outputs were filled in.
    ''' </summary>
    Public MustOverride Function GetNextTradeEx(ByVal nStartRec As Integer, ByRef nEntryRec As Integer, ByRef nExitRec As Integer, ByRef nNextEntryRec As Integer, ByRef nLastExitRec As Integer, ByRef fEntryValue As Single, ByRef bLong As Boolean) As Boolean Implements IOTSignals.GetNextTradeEx

    ''' <summary>
    ''' aoPositions is not touched here, so the caller gets back the same array it passed unless a
    ''' derived class overrides this and fills it.
    ''' </summary>
    Public Overridable Function GetNextTrade(ByVal nStartRec As Integer, ByRef nEntryRec As Integer, ByRef nExitRec As Integer, ByRef nNextEntryRec As Integer, ByRef nLastExitRec As Integer, ByRef fEntryValue As Single, ByRef bLong As Boolean, ByRef aoPositions() As CPositionInfo) As Boolean
        Return GetNextTradeEx(nStartRec, nEntryRec, nExitRec, nNextEntryRec, nLastExitRec, fEntryValue, bLong)
    End Function

    ''' <summary>
    ''' Leaves the signal-direction setting (longs, shorts or both) and Reset to the derived class.
    ''' </summary>
    Public MustOverride Property AcceptableSignals() As enumAcceptableSignals Implements IOTSignals.AcceptableSignals
    Public MustOverride Sub Reset() Implements IOTSignals.Reset
End Class

''' <summary>
''' IOTSignalsEx repeats members that IOTSignals also declares, so this class implements the repeats
''' privately and forwards them to the inherited overridable members, keeping one implementation for
''' both interfaces.
''' </summary>
Public MustInherit Class CSignalsExBase
    Inherits CSignalsBase
    Implements IOTSignalsEx
    ''' <summary>
    ''' The five array properties describe the stored signals; a derived class should keep their
    ''' lengths consistent with NumberOfSignals, because callers can index one array by a position
    ''' read from another.
    ''' </summary>
    Public MustOverride ReadOnly Property NumberOfSignals() As Integer Implements IOTSignalsEx.NumberOfSignals
    Public MustOverride ReadOnly Property ArrPlotAtValues() As Single() Implements IOTSignalsEx.ArrPlotAtValues
    Public MustOverride ReadOnly Property ArrRecordNumbers() As Integer() Implements IOTSignalsEx.ArrRecordNumbers
    Public MustOverride ReadOnly Property ArrSignals() As enuSignals() Implements IOTSignalsEx.ArrSignals
    Public MustOverride ReadOnly Property ArrZone() As enuPCDChartZone() Implements IOTSignalsEx.ArrZone

    ''' <summary>
    ''' Private, so it is reachable only through an IOTSignalsEx reference; the call dispatches
    ''' virtually to the derived class's two-argument AddSignal override.
    ''' </summary>
    Private Sub IOTSignalsEx_AddSignal(ByVal nSignal As enuSignals, ByVal nRec As Integer) Implements IOTSignalsEx.AddSignal
        AddSignal(nSignal, nRec)
    End Sub

    ''' <summary>
    ''' Same forwarding pattern as above, for plotted signals.
    ''' </summary>
    Private Sub IOTSignalsEx_AddSignalToPlot(ByVal nSignal As enuSignals, ByVal nRec As Integer, ByVal fPlotAtValue As Single, ByVal nZone As enuPCDChartZone) Implements IOTSignalsEx.AddSignalToPlot
        AddSignalToPlot(nSignal, nRec, fPlotAtValue, nZone)
    End Sub

    ''' <summary>
    ''' Implements IOTSignalsEx.GetNextTradeEx by passing all seven arguments straight through, so
    ''' both interfaces see the same trade sequence.
    ''' </summary>
    Private Function GetNextTrade(ByVal nStartRec As Integer, ByRef nEntryRec As Integer, ByRef nExitRec As Integer, ByRef nNextEntryRec As Integer, ByRef nLastExitRec As Integer, ByRef fEntryValue As Single, ByRef bLong As Boolean) As Boolean Implements IOTSignalsEx.GetNextTradeEx
        Return GetNextTradeEx(nStartRec, nEntryRec, nExitRec, nNextEntryRec, nLastExitRec, fEntryValue, bLong)
    End Function

    ''' <summary>
    ''' LastSignal exists only on IOTSignalsEx, so it has no inherited member to forward to and
    ''' stays abstract.
    ''' </summary>
    Public MustOverride ReadOnly Property LastSignal() As enuSignals Implements IOTSignalsEx.LastSignal

    ''' <summary>
    ''' Forwards to the inherited abstract Reset, so a reset through either interface runs the same
    ''' derived code.
    ''' </summary>
    Private Sub IOTSignalsEx_Reset() Implements IOTSignalsEx.Reset
        Reset()
    End Sub
End Class

Public MustInherit Class CSimulationMethodBase
    Inherits CPlottableBase

    ''' <summary>
    ''' Values are explicit and run 0 to 40 without gaps, and enuLastEnum equals the count of stats
    ''' before it. A new stat belongs before enuLastEnum and needs a Case in both GetStatName and
    ''' GetStatValue; otherwise it falls to Case Else, which asserts.
    ''' </summary>
    Public Enum enuSimulationStat
        enuMethodID = 0
        enuMethodPassed = 1 'used to see if the strategy meet the constraints for the sim
        enuMethodName = 2
        enuStartingEquity = 3
        enuFinalEquity = 4
        enuEquityHigh = 5
        enuEquityLow = 6
        enuNetProfit = 7
        enuROI = 8
        enuProfitFactor = 9
        enuReturnDrawDownRatio = 10
        enuSharpeRatioModified = 11
        enuMaxSize = 12
        enuMaxSizeDollar = 13
        enuMinSize = 14
        enuMinSizeDollar = 15
        enuAvgSize = 16
        enuAvgSizeDollar = 17
        enuNumberOfTrades = 18
        enuHR = 19
        enuWinLossRatio = 20
        enuLargestWin = 21
        enuLargestWinPercent = 22
        enuAvgWinPercent = 23
        enuAvgWinDollar = 24
        enuMaxConsecutiveWins = 25
        enuLargestLoss = 26
        enuLargestLossPercent = 27
        enuAvgLossDollar = 28
        enuAvgLossPercent = 29
        enuMaxConsecutiveLosses = 30
        enuAvgProfitDollar = 31
        enuAvgProfitPercent = 32
        enuMaxDrawDownDollar = 33
        enuMaxDrawDownPercent = 34
        enuLargestLossOnEquity = 35
        enuAvgInvestedPercent = 36
        enuProfitStandardDeviation = 37
        enuAvgMonthlyDrawdownPercent = 38
        enuAvgQuarterlyDrawdownPercent = 39
        enuAvgYearlyDrawdownPercent = 40
        enuLastEnum = 41
    End Enum

    ''' <summary>
    ''' For stocks the value is shares times current price, and dEntryPrice, dPriceFactor and
    ''' dMargin are ignored, so 100 shares at 25 give 2500. Any other symbol type is valued as
    ''' margin held plus open profit: 2 contracts, margin 5000, entry 100, current 103, price factor
    ''' 50 give 2*5000 + (103-100)*50*2 = 10300.
    ''' </summary>
    Protected Shared Function CalcInvestmentValue(ByVal nSymbolType As enuSymbolType, ByVal dShares As Double, ByVal dEntryPrice As Double, _
                                           ByVal dCurrentPrice As Double, ByVal dPriceFactor As Double, ByVal dMargin As Double) As Double

        If nSymbolType = enuSymbolType.enuSymbolTypeStock Then
            Return dShares * dCurrentPrice
        Else  ' Calculate the commodity style profit on open contracts

            Return dShares * dMargin + (dCurrentPrice - dEntryPrice) * dPriceFactor * dShares

        End If

    End Function

    Public MustOverride ReadOnly Property PositionUnit() As enuPositionUnit

    ''' <summary>
    ''' The only required member besides PositionUnit; each derived method decides how much to
    ''' invest for an order from the data, parameters, run details and order lists it receives.
    ''' </summary>
    Public MustOverride Function CalculateInvestment(ByVal oDP As CNSDPBase, ByVal oParameters As CEquityParameters, ByVal oEquityRunDetails As CEquityRunDetails, ByVal aoEquityOrder() As CEquityOrder, ByVal dMargin As Double, ByVal aoAllEquityOrder() As CEquityOrder) As Double

    ''' <summary>
    ''' The base bodies of these three hooks are empty, so an override has nothing to gain by
    ''' calling MyBase.
    ''' </summary>
    Public Overridable Sub PositionReset()
        ' Purpose:  To allow the derived classes to keep a running total of a position size.
        ' Called after each run of equity to reset member variables in the derived classes.

    End Sub

    ''' <summary>
    ''' oEntryDetails and oEquityOrder are passed ByRef, so an override may replace either object
    ''' and the caller sees the replacement.
    ''' </summary>
    Public Overridable Sub PositionEntered(ByVal oParameters As CEquityParameters, ByVal oDP As CNSDPBase, ByRef oEntryDetails As CEntryDetails, ByRef oEquityOrder As CEquityOrder)
        ' Purpose:  To allow the derived classes to keep a running total of a position size.
        ' Called when a position is entered.

    End Sub

    ''' <summary>
    ''' Unlike PositionEntered, oEntryDetails is ByVal here, so only the equity order can be swapped
    ''' out by an override.
    ''' </summary>
    Public Overridable Sub PositionClosed(ByVal oParameters As CEquityParameters, ByVal oDP As CNSDPBase, ByVal oEntryDetails As CEntryDetails, ByRef oEquityOrder As CEquityOrder)
        ' Purpose:  To allow the derived classes to keep a running total of a position quantity
        ' by adjusting quantity through EquityOrder for each scale out.

    End Sub

    ''' <summary>
    ''' The base instance version ignores oDP and oCalc and delegates to the shared overload; a
    ''' derived method can override it to add rows that depend on the data or calculations.
    ''' </summary>
    Public Overridable Sub DisplayStatistics(ByVal ctlStatistics As IOTListBoxOwnerDrawn, ByVal oDP As COTDPBase, ByVal oCalc As CCalculationsBase, ByVal oStats As CEquityStatistics)
        DisplayStatistics(ctlStatistics, oStats)
    End Sub

    ''' <summary>
    ''' Builds the statistics list from scratch: clear, then add rows between BeginUpdate and
    ''' EndUpdate. Every return path after BeginUpdate reaches EndUpdate, and any new early exit
    ''' must keep that pairing.
    ''' </summary>
    Shared Sub DisplayStatistics(ByVal ctlStatistics As IOTListBoxOwnerDrawn, ByVal oStats As CEquityStatistics)
        Dim nCntr As Integer

        ' With no control there is nothing to draw, so the method returns before touching oStats.
        If ctlStatistics Is Nothing Then Return
        ctlStatistics.Clear()
        ctlStatistics.BeginUpdate()

        ' A missing statistics object gets a single bold placeholder row instead of the sections,
        ' which all dereference oStats.
        If oStats Is Nothing Then
            ctlStatistics.Add(IOTListBoxOwnerDrawn.enuOwnerDrawn.enuEmptyHalf)
            ctlStatistics.Add(TL("No stats to display!"), "", FontStyle.Bold, Color.DarkBlue)
            ctlStatistics.EndUpdate()
            Exit Sub
        End If

        ' Layout is a bold header row, a line, and then titled sections, each a bold heading, a
        ' separator line and its label/value rows.
        ctlStatistics.Add(IOTListBoxOwnerDrawn.enuOwnerDrawn.enuEmptyHalf)
        ctlStatistics.Add(oStats.sMethodName, "", FontStyle.Bold, Color.DarkBlue)

        ctlStatistics.Add(IOTListBoxOwnerDrawn.enuOwnerDrawn.enuLine)
        ctlStatistics.Add(IOTListBoxOwnerDrawn.enuOwnerDrawn.enuEmpty)

        ctlStatistics.Add(TL("Equity"), "", FontStyle.Bold, Color.DarkBlue)
        ctlStatistics.Add(IOTListBoxOwnerDrawn.enuOwnerDrawn.enuLine)
        ' Display order is set by these calls, not by the enum. MethodID, MethodPassed, MethodName
        ' as a row, the three average drawdown percentages and enuLastEnum are not listed here.
        ctlStatistics.Add(GetStatName(enuSimulationStat.enuStartingEquity), GetStatValue(oStats, enuSimulationStat.enuStartingEquity))
        ctlStatistics.Add(GetStatName(enuSimulationStat.enuEquityHigh), GetStatValue(oStats, enuSimulationStat.enuEquityHigh))
        ctlStatistics.Add(GetStatName(enuSimulationStat.enuEquityLow), GetStatValue(oStats, enuSimulationStat.enuEquityLow))
        ctlStatistics.Add(GetStatName(enuSimulationStat.enuFinalEquity), GetStatValue(oStats, enuSimulationStat.enuFinalEquity))

        ctlStatistics.Add(IOTListBoxOwnerDrawn.enuOwnerDrawn.enuEmpty)
        ctlStatistics.Add(TL("Equity Analysis"), "", FontStyle.Bold, Color.DarkBlue)
        ctlStatistics.Add(IOTListBoxOwnerDrawn.enuOwnerDrawn.enuLine)
        ctlStatistics.Add(GetStatName(enuSimulationStat.enuNetProfit), GetStatValue(oStats, enuSimulationStat.enuNetProfit))
        ctlStatistics.Add(GetStatName(enuSimulationStat.enuROI), GetStatValue(oStats, enuSimulationStat.enuROI))
        ctlStatistics.Add(GetStatName(enuSimulationStat.enuMaxDrawDownDollar), GetStatValue(oStats, enuSimulationStat.enuMaxDrawDownDollar))
        ctlStatistics.Add(GetStatName(enuSimulationStat.enuMaxDrawDownPercent), GetStatValue(oStats, enuSimulationStat.enuMaxDrawDownPercent))
        ctlStatistics.Add(GetStatName(enuSimulationStat.enuLargestLossOnEquity), GetStatValue(oStats, enuSimulationStat.enuLargestLossOnEquity))
        ctlStatistics.Add(GetStatName(enuSimulationStat.enuProfitFactor), GetStatValue(oStats, enuSimulationStat.enuProfitFactor))
        ctlStatistics.Add(GetStatName(enuSimulationStat.enuReturnDrawDownRatio), GetStatValue(oStats, enuSimulationStat.enuReturnDrawDownRatio))
        ctlStatistics.Add(GetStatName(enuSimulationStat.enuSharpeRatioModified), GetStatValue(oStats, enuSimulationStat.enuSharpeRatioModified))

        ctlStatistics.Add(IOTListBoxOwnerDrawn.enuOwnerDrawn.enuEmpty)
        ctlStatistics.Add(TL("Position Size"), "", FontStyle.Bold, Color.DarkBlue)
        ctlStatistics.Add(IOTListBoxOwnerDrawn.enuOwnerDrawn.enuLine)
        ctlStatistics.Add(GetStatName(enuSimulationStat.enuMaxSize), GetStatValue(oStats, enuSimulationStat.enuMaxSize))
        ctlStatistics.Add(GetStatName(enuSimulationStat.enuMaxSizeDollar), GetStatValue(oStats, enuSimulationStat.enuMaxSizeDollar))
        ctlStatistics.Add(GetStatName(enuSimulationStat.enuMinSize), GetStatValue(oStats, enuSimulationStat.enuMinSize))
        ctlStatistics.Add(GetStatName(enuSimulationStat.enuMinSizeDollar), GetStatValue(oStats, enuSimulationStat.enuMinSizeDollar))
        ctlStatistics.Add(GetStatName(enuSimulationStat.enuAvgSize), GetStatValue(oStats, enuSimulationStat.enuAvgSize))
        ctlStatistics.Add(GetStatName(enuSimulationStat.enuAvgSizeDollar), GetStatValue(oStats, enuSimulationStat.enuAvgSizeDollar))

        ctlStatistics.Add(IOTListBoxOwnerDrawn.enuOwnerDrawn.enuEmpty)
        ctlStatistics.Add(TL("Trades"), "", FontStyle.Bold, Color.DarkBlue)
        ctlStatistics.Add(IOTListBoxOwnerDrawn.enuOwnerDrawn.enuLine)
        ctlStatistics.Add(GetStatName(enuSimulationStat.enuNumberOfTrades), GetStatValue(oStats, enuSimulationStat.enuNumberOfTrades))
        ctlStatistics.Add(GetStatName(enuSimulationStat.enuHR), GetStatValue(oStats, enuSimulationStat.enuHR))
        ctlStatistics.Add(GetStatName(enuSimulationStat.enuWinLossRatio), GetStatValue(oStats, enuSimulationStat.enuWinLossRatio))
        ' enuEmptyHalf rows split the trade statistics into subgroups: counts, wins, losses,
        ' averages and investment.
        ctlStatistics.Add(IOTListBoxOwnerDrawn.enuOwnerDrawn.enuEmptyHalf)
        ctlStatistics.Add(GetStatName(enuSimulationStat.enuLargestWin), GetStatValue(oStats, enuSimulationStat.enuLargestWin))
        ctlStatistics.Add(GetStatName(enuSimulationStat.enuLargestWinPercent), GetStatValue(oStats, enuSimulationStat.enuLargestWinPercent))
        ctlStatistics.Add(GetStatName(enuSimulationStat.enuAvgWinDollar), GetStatValue(oStats, enuSimulationStat.enuAvgWinDollar))
        ctlStatistics.Add(GetStatName(enuSimulationStat.enuAvgWinPercent), GetStatValue(oStats, enuSimulationStat.enuAvgWinPercent))
        ctlStatistics.Add(GetStatName(enuSimulationStat.enuMaxConsecutiveWins), GetStatValue(oStats, enuSimulationStat.enuMaxConsecutiveWins))
        ctlStatistics.Add(IOTListBoxOwnerDrawn.enuOwnerDrawn.enuEmptyHalf)
        ctlStatistics.Add(GetStatName(enuSimulationStat.enuLargestLoss), GetStatValue(oStats, enuSimulationStat.enuLargestLoss))
        ctlStatistics.Add(GetStatName(enuSimulationStat.enuLargestLossPercent), GetStatValue(oStats, enuSimulationStat.enuLargestLossPercent))
        ctlStatistics.Add(GetStatName(enuSimulationStat.enuAvgLossDollar), GetStatValue(oStats, enuSimulationStat.enuAvgLossDollar))
        ctlStatistics.Add(GetStatName(enuSimulationStat.enuAvgLossPercent), GetStatValue(oStats, enuSimulationStat.enuAvgLossPercent))
        ctlStatistics.Add(GetStatName(enuSimulationStat.enuMaxConsecutiveLosses), GetStatValue(oStats, enuSimulationStat.enuMaxConsecutiveLosses))
        ctlStatistics.Add(IOTListBoxOwnerDrawn.enuOwnerDrawn.enuEmptyHalf)
        ctlStatistics.Add(GetStatName(enuSimulationStat.enuAvgProfitDollar), GetStatValue(oStats, enuSimulationStat.enuAvgProfitDollar))
        ctlStatistics.Add(GetStatName(enuSimulationStat.enuAvgProfitPercent), GetStatValue(oStats, enuSimulationStat.enuAvgProfitPercent))
        ctlStatistics.Add(IOTListBoxOwnerDrawn.enuOwnerDrawn.enuEmptyHalf)
        ctlStatistics.Add(GetStatName(enuSimulationStat.enuAvgInvestedPercent), GetStatValue(oStats, enuSimulationStat.enuAvgInvestedPercent))
        ctlStatistics.Add(GetStatName(enuSimulationStat.enuProfitStandardDeviation), GetStatValue(oStats, enuSimulationStat.enuProfitStandardDeviation))

        ctlStatistics.Add(IOTListBoxOwnerDrawn.enuOwnerDrawn.enuEmpty)
        ctlStatistics.Add(TL("Simulation Parameters"), "", FontStyle.Bold, Color.DarkBlue)
        ctlStatistics.Add(IOTListBoxOwnerDrawn.enuOwnerDrawn.enuLine)

        ' Display the Optimized Parameters
        If oStats.tOptimizedParams.afValues IsNot Nothing Then
            ' The loop is bounded by asNames but guarded only on afValues, so afValues must be
            ' non-null with at least as many entries as asNames whenever it is set.
            For nCntr = 0 To oStats.tOptimizedParams.asNames.Length - 1
                ' The "0.#" format keeps at most one decimal, so 12.36 shows as 12.4 and 5 shows
                ' as 5.
                ctlStatistics.Add(oStats.tOptimizedParams.asNames(nCntr), Format(oStats.tOptimizedParams.afValues(nCntr), "0.#"))
            Next
        End If

        ctlStatistics.EndUpdate()

    End Sub

    ''' <summary>
    ''' Returns True by default, so every run meets the constraints unless a derived method
    ''' overrides this.
    ''' </summary>
    Public Overridable Function ConstraintsMet(ByVal oEquityBase As CEquityRunDetails, ByVal oStats As CEquityStatistics) As Boolean
        Return True ' TRUE if we meet the constraints of the method. 
    End Function

    ''' <summary>
    ''' Default rule: a run is better only if its current equity is strictly higher, so with equal
    ''' equity the earlier best run is kept; both stats arguments are ignored and oBestEquity must
    ''' not be Nothing.
    ''' </summary>
    Public Overridable Function Optimized(ByVal oEquityBase As CEquityRunDetails, ByVal oStats As CEquityStatistics, ByVal oBestEquity As CEquityRunDetails, ByVal oBestStats As CEquityStatistics) As Boolean
        Return (oEquityBase.dCurrentEquity > oBestEquity.dCurrentEquity)
    End Function

    ''' <summary>
    ''' The base contributes zero commission for every entry and exit; derived methods override to
    ''' charge per quantity, price or side.
    ''' </summary>
    Public Overridable Function CalculateCommissions(ByVal oProfitData As IProfitData, ByVal oCommissions As ICommissions, ByVal oEntryDetails As CEntryDetails, ByVal dQuantity As Double, ByVal dPrice As Double, ByVal bEntry As Boolean, ByVal oDP As CNSDPBase) As Double
        Return 0 ' Allows the simulation methods to return commision totals.
    End Function

    ''' <summary>
    ''' The equity details are passed ByRef, so an override may replace the object itself as well as
    ''' change its fields.
    ''' </summary>
    Public Overridable Sub AdjustEquity(ByRef oEquityBase As CEquityRunDetails)
        ' Allows the simulation methods to adjust the equity amount for 
        ' things like Free Trial Offers etc.
    End Sub

    ''' <summary>
    ''' HasAdvancedSettings and EditAdvancedSettings go together: a method that returns True here
    ''' should also override EditAdvancedSettings, since the base edit does nothing.
    ''' </summary>
    Public Overridable ReadOnly Property HasAdvancedSettings() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overridable Sub EditAdvancedSettings()
    End Sub

    ''' <summary>
    ''' Protected so derived methods can read the flag directly; the Optimize property is only a
    ''' plain wrapper around it.
    ''' </summary>
    Protected mbOptimize As Boolean

    Public Property Optimize() As Boolean
        Get
            Return mbOptimize
        End Get
        Set(ByVal Value As Boolean)
            mbOptimize = Value
        End Set
    End Property

    ''' <summary>
    ''' Both position-scaling properties default to zero, which a derived method replaces with its
    ''' own increment and threshold.
    ''' </summary>
    Public Overridable ReadOnly Property GetPositionIncrement() As Single
        Get
            Return 0
        End Get
    End Property

    Public Overridable ReadOnly Property GetIncrementThreshold() As Single
        Get
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' Returns the row label for a stat. MethodID and Passed give fixed untranslated strings and
    ''' the rest pass through TL. In a build without debug asserts, enuLastEnum returns
    ''' "enuLastEnum" and an unknown value such as 99 returns "enuSimulationStat.? (99)" instead of
    ''' failing.
    ''' </summary>
    Public Shared Function GetStatName(ByVal nStat As enuSimulationStat) As String
        Select Case nStat
            Case enuSimulationStat.enuMethodID : Return "MethodID"
            Case enuSimulationStat.enuMethodPassed : Return "Passed"
            Case enuSimulationStat.enuMethodName : Return TL("Method Name")
            Case enuSimulationStat.enuStartingEquity : Return TL("Starting Equity")
            Case enuSimulationStat.enuEquityHigh : Return TL("High Equity")
            Case enuSimulationStat.enuEquityLow : Return TL("Low Equity")
            Case enuSimulationStat.enuFinalEquity : Return TL("Final Equity")
            Case enuSimulationStat.enuNetProfit : Return TL("Net Profit")
            Case enuSimulationStat.enuROI : Return TL("ROI")
            Case enuSimulationStat.enuProfitFactor : Return TL("Profit Factor")
            Case enuSimulationStat.enuReturnDrawDownRatio : Return TL("Return-Drawdown Ratio")
            Case enuSimulationStat.enuSharpeRatioModified : Return TL("Modified Sharpe Ratio")
            Case enuSimulationStat.enuAvgSize : Return TL("Avg Size")
            Case enuSimulationStat.enuAvgSizeDollar : Return TL("Avg Size $")
            Case enuSimulationStat.enuMaxSize : Return TL("Max Size")
            Case enuSimulationStat.enuMaxSizeDollar : Return TL("Max Size $")
            Case enuSimulationStat.enuMinSize : Return TL("Min Size")
            Case enuSimulationStat.enuMinSizeDollar : Return TL("Min Size $")
            Case enuSimulationStat.enuNumberOfTrades : Return TL("Number of Trades")
            Case enuSimulationStat.enuHR : Return TL("Percent Profitable")
            Case enuSimulationStat.enuWinLossRatio : Return TL("Win-Loss ratio")
            Case enuSimulationStat.enuLargestWin : Return TL("Largest Win")
            Case enuSimulationStat.enuLargestWinPercent : Return TL("Largest Win %")
            Case enuSimulationStat.enuAvgWinDollar : Return TL("Average Win")
            Case enuSimulationStat.enuAvgWinPercent : Return TL("Average Win %")
            Case enuSimulationStat.enuMaxConsecutiveWins : Return TL("Max Consecutive Wins")
            Case enuSimulationStat.enuLargestLoss : Return TL("Largest Loss")
            Case enuSimulationStat.enuLargestLossPercent : Return TL("Largest Loss %")
            Case enuSimulationStat.enuAvgLossDollar : Return TL("Average Loss")
            Case enuSimulationStat.enuAvgLossPercent : Return TL("Average Loss %")
            Case enuSimulationStat.enuMaxConsecutiveLosses : Return TL("Max Consecutive Losses")
            Case enuSimulationStat.enuAvgProfitDollar : Return TL("Average Profit")
            Case enuSimulationStat.enuAvgProfitPercent : Return TL("Average Profit %")
            Case enuSimulationStat.enuMaxDrawDownDollar : Return TL("Max Drawdown")
            Case enuSimulationStat.enuMaxDrawDownPercent : Return TL("Max Drawdown %")
            Case enuSimulationStat.enuAvgMonthlyDrawdownPercent : Return TL("Avg Monthly Drawdown %")
            Case enuSimulationStat.enuAvgQuarterlyDrawdownPercent : Return TL("Avg Quarterly Drawdown %")
            Case enuSimulationStat.enuAvgYearlyDrawdownPercent : Return TL("Avg Yearly Drawdown %")
            Case enuSimulationStat.enuLargestLossOnEquity : Return TL("Largest Loss On Equity")
            Case enuSimulationStat.enuAvgInvestedPercent : Return TL("Average Invested %")
            Case enuSimulationStat.enuProfitStandardDeviation : Return TL("Profit Standard Deviation")
            Case enuSimulationStat.enuLastEnum
                Debug.Assert(False, "GetStatName should not be called for enuLastEnum!")
                Return "enuLastEnum"
            Case Else
                Debug.Assert(False, "GetStatName: Select case not implemented (" & nStat & ")")
                Return "enuSimulationStat.? (" & nStat & ")"
        End Select

    End Function

    ''' <summary>
    ''' Returns the display text for a stat; oStats is not null-checked here, so callers must test
    ''' it first, as DisplayStatistics does. Money values get the current culture's currency symbol
    ''' in front of a whole-number format, so -250.4 becomes the symbol followed by -250. "Percent"
    ''' multiplies by 100 with two decimals (0.1234 shows as 12.34%), while "0.0%" keeps one decimal
    ''' (12.3%).
    ''' </summary>
    Public Shared Function GetStatValue(ByVal oStats As CEquityStatistics, ByVal nStat As enuSimulationStat) As String
        Dim sDollarSign As String = Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencySymbol

        Select Case nStat
            ' MethodID and MethodPassed have no display text; they assert and fall back to
            ' "(unknown)".
            Case enuSimulationStat.enuMethodID
                Debug.Assert(False, "GetStatValue should not be called with MethodID!")
                Return "(unknown)"
            Case enuSimulationStat.enuMethodPassed
                Debug.Assert(False, "GetStatValue should not be called with MethodPassed!")
                Return "(unknown)"
            Case enuSimulationStat.enuMethodName : Return oStats.sMethodName
            Case enuSimulationStat.enuStartingEquity : Return sDollarSign & Format(oStats.dblStartingEquity, "0")
            Case enuSimulationStat.enuEquityHigh : Return sDollarSign & Format(oStats.dblEquityHigh, "0")
            Case enuSimulationStat.enuEquityLow : Return sDollarSign & Format(oStats.dblEquityLow, "0")
            Case enuSimulationStat.enuFinalEquity : Return sDollarSign & Format(oStats.dblEndingEquity, "0")
            Case enuSimulationStat.enuNetProfit : Return sDollarSign & Format(oStats.dblNetProfit, "0")
            Case enuSimulationStat.enuROI : Return Format(oStats.fROI, "Percent")
            Case enuSimulationStat.enuProfitFactor : Return Format(oStats.fProfitFactor, "0.00")
            Case enuSimulationStat.enuReturnDrawDownRatio : Return Format(oStats.fReturnDrawDownRatio, "0.00")
            Case enuSimulationStat.enuSharpeRatioModified : Return Format(oStats.fSharpeRatioModified, "0.00")
            Case enuSimulationStat.enuLargestLossOnEquity : Return Format(oStats.fLargestLossOnEquity, "Percent")
            Case enuSimulationStat.enuMinSize : Return Format(oStats.dblMinSizeShares, "0")
            Case enuSimulationStat.enuMaxSize : Return Format(oStats.dblMaxSizeShares, "0")
            Case enuSimulationStat.enuAvgSize : Return Format(oStats.dblAvgSizeShares, "0")
            Case enuSimulationStat.enuMinSizeDollar : Return sDollarSign & Format(oStats.dblMinSizeDollar, "0")
            Case enuSimulationStat.enuMaxSizeDollar : Return sDollarSign & Format(oStats.dblMaxSizeDollar, "0")
            Case enuSimulationStat.enuAvgSizeDollar : Return sDollarSign & Format(oStats.dblAvgSizeDollar, "0")
            ' Counts are integers and use ToString, so they follow the current culture's number
            ' format with no rounding.
            Case enuSimulationStat.enuNumberOfTrades : Return oStats.nNumberOfTrades.ToString
            Case enuSimulationStat.enuHR : Return Format(oStats.dblHR, "0.0%")
            Case enuSimulationStat.enuWinLossRatio : Return Format(oStats.fWinLossRatio, "0.0")
            Case enuSimulationStat.enuLargestWin : Return sDollarSign & Format(oStats.dblLargestWin, "0")
            Case enuSimulationStat.enuLargestWinPercent : Return Format(oStats.fLargestWinPercent, "0.0%")
            Case enuSimulationStat.enuAvgWinPercent : Return Format(oStats.dblAvgWinPercent, "0.0%")
            Case enuSimulationStat.enuAvgWinDollar : Return sDollarSign & Format(oStats.dblAvgWinDollar, "0")
            Case enuSimulationStat.enuMaxConsecutiveWins : Return oStats.nMaxConsecutiveWins.ToString
            Case enuSimulationStat.enuLargestLoss : Return sDollarSign & Format(oStats.dblLargestLoss, "0")
            Case enuSimulationStat.enuLargestLossPercent : Return Format(oStats.fLargestLossPercent, "0.0%")
            Case enuSimulationStat.enuAvgLossDollar : Return sDollarSign & Format(oStats.dblAveLossDollar, "0")
            Case enuSimulationStat.enuAvgLossPercent : Return Format(oStats.dblAvgLossPercent, "0.0%")
            Case enuSimulationStat.enuMaxConsecutiveLosses : Return oStats.nMaxConsecutiveLosses.ToString
            Case enuSimulationStat.enuAvgProfitDollar : Return sDollarSign & Format(oStats.dblAvgGainDollar, "0")
            Case enuSimulationStat.enuAvgProfitPercent : Return Format(oStats.fAvgGainPercent, "Percent")
            Case enuSimulationStat.enuProfitStandardDeviation : Return Format(oStats.fGainStandardDeviation, "Percent")
            Case enuSimulationStat.enuMaxDrawDownDollar : Return sDollarSign & Format(oStats.dblMaxDrawDownDollar, "0")
            Case enuSimulationStat.enuMaxDrawDownPercent : Return Format(oStats.fMaxDrawDownPercent, "0.0%")
            Case enuSimulationStat.enuAvgYearlyDrawdownPercent : Return Format(oStats.fAvgYearlyDrawdownPercent, "0.0%")
            Case enuSimulationStat.enuAvgQuarterlyDrawdownPercent : Return Format(oStats.fAvgQuarterlyDrawdownPercent, "0.0%")
            Case enuSimulationStat.enuAvgMonthlyDrawdownPercent : Return Format(oStats.fAvgMonthlyDrawdownPercent, "0.0%")
            Case enuSimulationStat.enuAvgInvestedPercent : Return Format(oStats.fAvgInvestedPercent, "0.0%")

            ' Same fallback behaviour as GetStatName for the sentinel and for unknown values.
            Case enuSimulationStat.enuLastEnum
                Debug.Assert(False, "GetStatValue should not be called for enuLastEnum!")
                Return "enuLastEnum"

            Case Else
                Debug.Assert(False, "GetStatValue: Select case not implemented (" & nStat & ")")
                Return "enuSimulationStat.? (" & nStat & ")"
        End Select

    End Function

End Class

''' <summary>
''' ComClass supplies fixed class and interface identifiers for COM clients, and
''' ClassInterfaceType.None stops a second automatic interface from being generated. Serializable
''' means serializing an instance also serializes every key and value held in the two lists, so
''' those must be serializable too.
''' </summary>
<ComClass("437FC113-0B2F-4F22-8943-AF411C981691", "B25D7775-2924-44D2-9E6C-8475DE01AE5E"), _
 ClassInterface(ClassInterfaceType.None), _
 Serializable()> Public Class CSFData
    ''' <summary>
    ''' Both lists start as Nothing until their setters run, so a getter called first returns
    ''' Nothing.
    ''' </summary>
    Private mcolParam As SortedList
    Private mcolReportData As SortedList

    ''' <summary>
    ''' The getters return the stored list object itself, so changes a caller makes to it show up in
    ''' this instance, and the setters keep the caller's reference.
    ''' </summary>
    Public Function GetParameterData() As SortedList
        Return mcolParam
    End Function
    Public Sub SetParameterData(ByVal colParam As SortedList)
        mcolParam = colParam
    End Sub

    Public Function GetReportData() As SortedList
        Return mcolReportData
    End Function
    ''' <summary>
    ''' The parameter is named colParam, but it sets the report list, not the parameter list.
    ''' </summary>
    Public Sub SetReportData(ByVal colParam As SortedList)
        mcolReportData = colParam
    End Sub
End Class
