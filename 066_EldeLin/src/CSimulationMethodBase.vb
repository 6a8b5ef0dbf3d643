' Defines the abstract base for simulation methods. Subclasses must supply CalculateInvestment,
' PositionUnit and Clone, and may override a set of hooks whose defaults do nothing or pass
' everything. Those defaults are: no position callbacks, zero commissions, constraints always met,
' and optimization by highest current equity. Shared helpers turn a CEquityStatistics object into
' display rows: GetStatName gives the label and GetStatValue the formatted value for each
' enuSimulationStat member, and DisplayStatistics lays them out in sections in an owner-drawn list
' box. Per-instance state is limited to the optimize flag and the market overlay symbol and
' allocation, each exposed through a matching property.
Imports VB = Microsoft.VisualBasic
Imports VT_ActiveX_Controls

''' <summary>
''' MustInherit, so it cannot be created directly; the shared members below can be called without
''' any instance.
''' </summary>
Public MustInherit Class CSimulationMethodBase
    Inherits CPlottableBase

    ''' <summary>
    ''' Backing field for Optimize; being Protected, subclasses can also read or set it without
    ''' going through the property.
    ''' </summary>
    Protected mbOptimize As Boolean

    ''' <summary>
    ''' Only the first member is given a value, so the members run 0, 1, 2 ... in declaration order.
    ''' GetStatName and GetStatValue both switch on these values, so a new member needs a case in
    ''' each; otherwise it falls to their Case Else text.
    ''' </summary>
    Public Enum enuSimulationStat
        enuMethodID = 0
        enuMethodPassed
        enuMethodName

        enuStartingEquity
        enuFinalEquity
        enuEquityHigh
        enuEquityLow

        enuNetProfit
        enuROI
        enuProfitFactor
        enuReturnDrawDownRatio
        enuSharpeRatioModified

        enuMaxSize
        enuMaxSizeDollar
        enuMinSize
        enuMinSizeDollar
        enuAvgSize
        enuAvgSizeDollar

        enuNumberOfTrades
        enuHR
        enuWinLossRatio
        enuLargestWin
        enuLargestWinPercent
        enuAvgWinPercent
        enuAvgWinDollar
        enuMaxConsecutiveWins
        enuLargestLoss
        enuLargestLossPercent
        enuAvgLossDollar
        enuAvgLossPercent
        enuMaxConsecutiveLosses
        enuAvgProfitDollar
        enuAvgProfitPercent

        enuMaxDrawDownDollar
        enuMaxDrawDownPercent
        enuMaxDrawDownDate
        enuLargestLossOnEquity
        enuAvgInvestedPercent
        enuProfitStandardDeviation
        enuAvgMonthlyDrawdownPercent
        enuAvgQuarterlyDrawdownPercent
        enuAvgYearlyDrawdownPercent
        enuAvgYearlyROI
        enuCalmarRatio

        ''' <summary>
        ''' Follows the 44 real statistics, so its value is 44 and it can serve as a count or as an
        ''' exclusive upper bound when looping over them.
        ''' </summary>
        enuLastEnum
    End Enum

    ''' <summary>
    ''' Backing fields for MarketOverlaySymbol and MarketOverlayAllocation. They start as Nothing
    ''' and 0 until a caller sets them.
    ''' </summary>
    Protected msMarketOverlaySymbol As String
    Protected mfMarketOverlayAllocation As Single

    ''' <summary>
    ''' Each concrete method must implement this and return a Double; the base class declares it but
    ''' never calls it.
    ''' </summary>
    Public MustOverride Function CalculateInvestment(ByVal oDP As _
        CNSDPBase, _
        ByVal oParameters As CEquityParameters, _
        ByVal oEquityRunDetails As CEquityRunDetails, _
        ByVal aoEquityOrder As CEquityOrder(), _
        ByVal dMargin As Double, _
        ByVal aoAllEquityOrder As CEquityOrder()) As Double

    ''' <summary>
    ''' Every subclass must report its position unit through this read-only property.
    ''' </summary>
    Public MustOverride ReadOnly Property PositionUnit() As enuPositionUnit

    ''' <summary>
    ''' Subclasses return a new instance of themselves; bWithDefaultParams is passed through for the
    ''' subclass to interpret.
    ''' </summary>
    Public MustOverride Function Clone(ByVal bWithDefaultParams As Boolean _
        ) As CSimulationMethodBase

    ''' <summary>
    ''' Fills the list box top to bottom in a fixed section order: method name, Equity, Equity
    ''' Analysis, Position Size, Trades, Simulation Parameters. This order is independent of the
    ''' enum order. Some members are never shown here, such as the monthly and quarterly drawdown
    ''' averages, and the method name appears only as a heading. If the control is Nothing, nothing
    ''' happens at all.
    ''' </summary>
    Public Shared Sub DisplayStatistics( _
        ByVal ctlStatistics As IOTListBoxOwnerDrawn, _
        ByVal oStats As CEquityStatistics)

        If ctlStatistics Is Nothing = False Then
            ' Clearing first keeps rows from an earlier call from piling up under the new ones.
            ctlStatistics.Clear()
            ctlStatistics.BeginUpdate()
            ' With no statistics there is nothing to format, so a single bold message replaces all
            ' sections.
            If oStats Is Nothing = True Then
                ctlStatistics.Add(IOTListBoxOwnerDrawn.enuOwnerDrawn.enuEmptyHalf)
                ctlStatistics.Add(TL("No stats to display!"), "", _
                    FontStyle.Bold, Color.DarkBlue)
                ' EndUpdate must run before the early exit so that it pairs with the BeginUpdate
                ' above.
                ctlStatistics.EndUpdate()
                Exit Sub
            End If
            ' Each section repeats the same pattern: a spacer, a bold dark-blue title row with an
            ' empty value, then a separator line.
            ctlStatistics.Add( _
                IOTListBoxOwnerDrawn.enuOwnerDrawn.enuEmptyHalf)
            ctlStatistics.Add(oStats.sMethodName, "", _
                FontStyle.Bold, Color.DarkBlue)
            ctlStatistics.Add( _
                IOTListBoxOwnerDrawn.enuOwnerDrawn.enuLine)
            ctlStatistics.Add( _
                IOTListBoxOwnerDrawn.enuOwnerDrawn.enuEmpty)
            'equity:
            ctlStatistics.Add(TL("Equity"), "", _
                FontStyle.Bold, Color.DarkBlue)
            ctlStatistics.Add( _
                IOTListBoxOwnerDrawn.enuOwnerDrawn.enuLine)
            ' Label and value come from the same enum member through GetStatName and GetStatValue,
            ' so each row's name and its number cannot drift apart.
            ctlStatistics.Add(GetStatName(enuSimulationStat.enuStartingEquity), GetStatValue(oStats, enuSimulationStat.enuStartingEquity))
            ctlStatistics.Add(GetStatName(enuSimulationStat.enuEquityHigh), GetStatValue(oStats, enuSimulationStat.enuEquityHigh))
            ctlStatistics.Add(GetStatName(enuSimulationStat.enuEquityLow), GetStatValue(oStats, enuSimulationStat.enuEquityLow))
            ctlStatistics.Add(GetStatName(enuSimulationStat.enuFinalEquity), GetStatValue(oStats, enuSimulationStat.enuFinalEquity))
            ctlStatistics.Add( _
                IOTListBoxOwnerDrawn.enuOwnerDrawn.enuEmpty)
            ctlStatistics.Add(TL("Equity Analysis"), "", _
                FontStyle.Bold, Color.DarkBlue)
            ctlStatistics.Add( _
                IOTListBoxOwnerDrawn.enuOwnerDrawn.enuLine)
            ctlStatistics.Add(GetStatName(enuSimulationStat.enuNetProfit), GetStatValue(oStats, enuSimulationStat.enuNetProfit))
            ctlStatistics.Add(GetStatName(enuSimulationStat.enuROI), GetStatValue(oStats, enuSimulationStat.enuROI))
            ctlStatistics.Add(GetStatName(enuSimulationStat.enuMaxDrawDownDollar), GetStatValue(oStats, enuSimulationStat.enuMaxDrawDownDollar))
            ctlStatistics.Add(GetStatName(enuSimulationStat.enuMaxDrawDownPercent), GetStatValue(oStats, enuSimulationStat.enuMaxDrawDownPercent))
            ctlStatistics.Add(GetStatName(enuSimulationStat.enuMaxDrawDownDate), GetStatValue(oStats, enuSimulationStat.enuMaxDrawDownDate))
            ctlStatistics.Add(GetStatName(enuSimulationStat.enuLargestLossOnEquity), GetStatValue(oStats, enuSimulationStat.enuLargestLossOnEquity))
            ctlStatistics.Add(GetStatName(enuSimulationStat.enuProfitFactor), GetStatValue(oStats, enuSimulationStat.enuProfitFactor))
            ctlStatistics.Add(GetStatName(enuSimulationStat.enuReturnDrawDownRatio), GetStatValue(oStats, enuSimulationStat.enuReturnDrawDownRatio))
            ctlStatistics.Add(GetStatName(enuSimulationStat.enuSharpeRatioModified), GetStatValue(oStats, enuSimulationStat.enuSharpeRatioModified))
            ctlStatistics.Add(GetStatName(enuSimulationStat.enuAvgYearlyROI), GetStatValue(oStats, enuSimulationStat.enuAvgYearlyROI))
            ctlStatistics.Add(GetStatName(enuSimulationStat.enuAvgYearlyDrawdownPercent), GetStatValue(oStats, enuSimulationStat.enuAvgYearlyDrawdownPercent))
            ctlStatistics.Add(GetStatName(enuSimulationStat.enuCalmarRatio), GetStatValue(oStats, enuSimulationStat.enuCalmarRatio))

            ' Position size rows show share counts and their currency amounts; both kinds are
            ' formatted with no decimals.
            ctlStatistics.Add(IOTListBoxOwnerDrawn.enuOwnerDrawn.enuEmpty)
            ctlStatistics.Add(TL("Position Size"), "", _
                FontStyle.Bold, Color.DarkBlue)
            ctlStatistics.Add(IOTListBoxOwnerDrawn.enuOwnerDrawn.enuLine)
            ctlStatistics.Add(GetStatName(enuSimulationStat.enuMaxSize), GetStatValue(oStats, enuSimulationStat.enuMaxSize))
            ctlStatistics.Add(GetStatName(enuSimulationStat.enuMaxSizeDollar), GetStatValue(oStats, enuSimulationStat.enuMaxSizeDollar))
            ctlStatistics.Add(GetStatName(enuSimulationStat.enuMinSize), GetStatValue(oStats, enuSimulationStat.enuMinSize))
            ctlStatistics.Add(GetStatName(enuSimulationStat.enuMinSizeDollar), GetStatValue(oStats, enuSimulationStat.enuMinSizeDollar))
            ctlStatistics.Add(GetStatName(enuSimulationStat.enuAvgSize), GetStatValue(oStats, enuSimulationStat.enuAvgSize))
            ctlStatistics.Add(GetStatName(enuSimulationStat.enuAvgSizeDollar), GetStatValue(oStats, enuSimulationStat.enuAvgSizeDollar))
            ctlStatistics.Add(IOTListBoxOwnerDrawn.enuOwnerDrawn.enuEmpty)
            ctlStatistics.Add(TL("Trades"), "", _
                FontStyle.Bold, Color.DarkBlue)
            ctlStatistics.Add(IOTListBoxOwnerDrawn.enuOwnerDrawn.enuLine)
            ' Trade statistics use half-height spacers to split into groups: overall counts, wins,
            ' losses, average profit, and invested share with deviation.
            ctlStatistics.Add(GetStatName(enuSimulationStat.enuNumberOfTrades), GetStatValue(oStats, enuSimulationStat.enuNumberOfTrades))
            ctlStatistics.Add(GetStatName(enuSimulationStat.enuHR), GetStatValue(oStats, enuSimulationStat.enuHR))
            ctlStatistics.Add(GetStatName(enuSimulationStat.enuWinLossRatio), GetStatValue(oStats, enuSimulationStat.enuWinLossRatio))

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
            ctlStatistics.Add(TL("Simulation Parameters"), "", _
                FontStyle.Bold, Color.DarkBlue)
            ctlStatistics.Add( _
                IOTListBoxOwnerDrawn.enuOwnerDrawn.enuLine)
            ' Parameter rows are read from parallel arrays in tOptimizedParams, indexed 0 to
            ' nNumParams - 1. A count of zero adds the section header but no rows.
            Dim i As Integer
            For i = 0 To oStats.tOptimizedParams.nNumParams - 1
                ' abStringType decides which array holds the value. Text values are shown as
                ' stored, and numbers are formatted "0.#", so 2.46 shows as "2.5".
                If oStats.tOptimizedParams.abStringType(i) Then
                    ctlStatistics.Add( _
                        oStats.tOptimizedParams.asNames(i), _
                        oStats.tOptimizedParams.asValues(i))
                Else
                    ctlStatistics.Add( _
                        oStats.tOptimizedParams.asNames(i), _
                        VB.Format(oStats.tOptimizedParams.afValues(i), "0.#"))
                End If
            Next i
            ' Closes the BeginUpdate from the start of the normal path.
            ctlStatistics.EndUpdate()
        End If
    End Sub

    ''' <summary>
    ''' Returns the row label for a statistic. MethodID, Passed and enuLastEnum return fixed text
    ''' without going through TL. Any value outside the enum returns its number in a marker string,
    ''' so 99 gives "enuSimulationStat.? (99)".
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
            Case enuSimulationStat.enuLargestLossOnEquity : Return TL("Largest Loss On Equity")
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
            Case enuSimulationStat.enuMaxDrawDownDate : Return TL("Max Drawdown % Date")
            Case enuSimulationStat.enuAvgMonthlyDrawdownPercent : Return TL("Avg Monthly Drawdown %")
            Case enuSimulationStat.enuAvgQuarterlyDrawdownPercent : Return TL("Avg Quarterly Drawdown %")
            Case enuSimulationStat.enuAvgYearlyDrawdownPercent : Return TL("Avg Ann MDD")
            Case enuSimulationStat.enuAvgYearlyROI : Return TL("Avg Ann ROI")
            Case enuSimulationStat.enuCalmarRatio : Return TL("Calmar Ratio")

            Case enuSimulationStat.enuAvgInvestedPercent : Return TL("Average Invested %")
            Case enuSimulationStat.enuProfitStandardDeviation : Return TL("Profit Standard Deviation")

            Case enuSimulationStat.enuLastEnum : Return "enuLastEnum"
            Case Else : Return "enuSimulationStat.? (" & CStr(nStat) & ")"
        End Select
    End Function


    ''' <summary>
    ''' Formats one statistic from oStats as display text. Currency amounts get the current
    ''' culture's currency symbol in front of a "0" format, so 10234.6 becomes "$10235" under a
    ''' dollar culture and -500 becomes "$-500". "Percent" and "0.0%" both multiply by 100, so
    ''' stored values are fractions: 0.1234 gives "12.34%" and "12.3%". Every case that reads a
    ''' field needs a non-Nothing oStats; DisplayStatistics checks for this before calling.
    ''' </summary>
    Public Shared Function GetStatValue(ByVal oStats As CEquityStatistics, ByVal nStat As enuSimulationStat) As String

        ' Read on every call, even for statistics that do not use it, so a culture change takes
        ' effect on the next call.
        Dim sCurrency As String = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencySymbol
        Select Case nStat
            ' No field supplies these two statistics, so a fixed placeholder is returned without
            ' touching oStats.
            Case enuSimulationStat.enuMethodID : Return "(unknown)"
            Case enuSimulationStat.enuMethodPassed : Return "(unknown)"
            Case enuSimulationStat.enuMethodName : Return oStats.sMethodName
            Case enuSimulationStat.enuStartingEquity : Return sCurrency & VB.Format(oStats.dblStartingEquity, "0")
            Case enuSimulationStat.enuEquityHigh : Return sCurrency & VB.Format(oStats.dblEquityHigh, "0")
            Case enuSimulationStat.enuEquityLow : Return sCurrency & VB.Format(oStats.dblEquityLow, "0")
            Case enuSimulationStat.enuFinalEquity : Return sCurrency & VB.Format(oStats.dblEndingEquity, "0")
            Case enuSimulationStat.enuNetProfit : Return sCurrency & VB.Format(oStats.dblNetProfit, "0")
            Case enuSimulationStat.enuROI : Return VB.Format(oStats.fROI, "Percent")
            Case enuSimulationStat.enuProfitFactor : Return VB.Format(oStats.fProfitFactor, "0.00")
            Case enuSimulationStat.enuReturnDrawDownRatio : Return VB.Format(oStats.fReturnDrawDownRatio, "0.00")
            Case enuSimulationStat.enuSharpeRatioModified : Return VB.Format(oStats.fSharpeRatioModified, "0.00")
            Case enuSimulationStat.enuLargestLossOnEquity : Return VB.Format(oStats.fLargestLossOnEquity, "Percent")
            Case enuSimulationStat.enuMinSize : Return VB.Format(oStats.dblMinSizeShares, "0")
            Case enuSimulationStat.enuMaxSize : Return VB.Format(oStats.dblMaxSizeShares, "0")
            Case enuSimulationStat.enuAvgSize : Return VB.Format(oStats.dblAvgSizeShares, "0")
            Case enuSimulationStat.enuMinSizeDollar : Return sCurrency & VB.Format(oStats.dblMinSizeDollar, "0")
            Case enuSimulationStat.enuMaxSizeDollar : Return sCurrency & VB.Format(oStats.dblMaxSizeDollar, "0")
            Case enuSimulationStat.enuAvgSizeDollar : Return sCurrency & VB.Format(oStats.dblAvgSizeDollar, "0")

            ' Whole counts go through ToString with no currency symbol or fixed decimals.
            Case enuSimulationStat.enuNumberOfTrades : Return oStats.nNumberOfTrades.ToString
            Case enuSimulationStat.enuHR : Return VB.Format(oStats.dblHR, "0.0%")
            Case enuSimulationStat.enuWinLossRatio : Return VB.Format(oStats.fWinLossRatio, "0.0")

            Case enuSimulationStat.enuLargestWin : Return sCurrency & VB.Format(oStats.dblLargestWin, "0")
            Case enuSimulationStat.enuLargestWinPercent : Return VB.Format(oStats.fLargestWinPercent, "0.0%")
            Case enuSimulationStat.enuAvgWinPercent : Return VB.Format(oStats.dblAvgWinPercent, "0.0%")
            Case enuSimulationStat.enuAvgWinDollar : Return sCurrency & VB.Format(oStats.dblAvgWinDollar, "0")
            Case enuSimulationStat.enuMaxConsecutiveWins : Return oStats.nMaxConsecutiveWins.ToString

            Case enuSimulationStat.enuLargestLoss : Return sCurrency & VB.Format(oStats.dblLargestLoss, "0")
            Case enuSimulationStat.enuLargestLossPercent : Return VB.Format(oStats.fLargestLossPercent, "0.0%")
            Case enuSimulationStat.enuAvgLossDollar : Return sCurrency & VB.Format(oStats.dblAveLossDollar, "0")
            Case enuSimulationStat.enuAvgLossPercent : Return VB.Format(oStats.dblAvgLossPercent, "0.0%")
            Case enuSimulationStat.enuMaxConsecutiveLosses : Return oStats.nMaxConsecutiveLosses.ToString

            Case enuSimulationStat.enuAvgProfitDollar : Return sCurrency & VB.Format(oStats.dblAvgGainDollar, "0")
            ' The named "Percent" format gives two decimals, one more than the "0.0%" used for
            ' most other percentage rows.
            Case enuSimulationStat.enuAvgProfitPercent : Return VB.Format(oStats.fAvgGainPercent, "Percent")

            Case enuSimulationStat.enuProfitStandardDeviation : Return VB.Format(oStats.fGainStandardDeviation, "Percent")

            Case enuSimulationStat.enuMaxDrawDownDollar : Return sCurrency & VB.Format(oStats.dblMaxDrawDownDollar, "0")
            Case enuSimulationStat.enuMaxDrawDownPercent : Return VB.Format(oStats.fMaxDrawDownPercent, "0.0%")
            ' The general date format shows the date with its time, or only the date when the time
            ' part is midnight.
            Case enuSimulationStat.enuMaxDrawDownDate : Return VB.FormatDateTime(oStats.dMaxDrawDownDate, vbGeneralDate)
            Case enuSimulationStat.enuAvgYearlyDrawdownPercent : Return VB.Format(oStats.fAvgYearlyDrawdownPercent, "0.0%")
            Case enuSimulationStat.enuAvgQuarterlyDrawdownPercent : Return VB.Format(oStats.fAvgQuarterlyDrawdownPercent, "0.0%")
            Case enuSimulationStat.enuAvgMonthlyDrawdownPercent : Return VB.Format(oStats.fAvgMonthlyDrawdownPercent, "0.0%")


            Case enuSimulationStat.enuAvgInvestedPercent : Return VB.Format(oStats.fAvgInvestedPercent, "0.0%")

            ' Average yearly ROI is shown to one decimal as a percentage, like the drawdown
            ' averages beside it.
            Case enuSimulationStat.enuAvgYearlyROI : Return VB.Format(oStats.fAvgYealryROI, "0.0%")
            Case enuSimulationStat.enuCalmarRatio : Return VB.Format(oStats.fCalmarRatio, "0.00")

            Case enuSimulationStat.enuLastEnum : Return "enuLastEnum"
            Case Else : Return "enuSimulationStat.? (" & CStr(nStat) & ")"
        End Select
    End Function


    ''' <summary>
    ''' Computes the current value of a holding. For stocks it is shares times current price; entry
    ''' price, price factor and margin are ignored, so 100 shares at 25 give 2500. For any other
    ''' symbol type it is margin per unit plus the open gain or loss scaled by the price factor. For
    ''' example, 2 units with margin 5000, entry 100, current 103 and factor 50 give 2*5000 + 3*50*2
    ''' = 10300.
    ''' </summary>
    Protected Shared Function CalcInvestmentValue(ByVal nSymbolType As enuSymbolType, _
        ByVal dShares As Double, ByVal dEntryPrice As Double, ByVal dCurrentPrice As Double, _
        ByVal dPriceFactor As Double, ByVal dMargin As Double) As Double

        If nSymbolType = enuSymbolType.enuSymbolTypeStock Then
            Return dShares * dCurrentPrice
        Else
            Return dShares * dMargin + (dCurrentPrice - dEntryPrice) * dPriceFactor * dShares
        End If
    End Function

    ''' <summary>
    ''' Hook with an empty body; subclasses that keep per-position state can override it to clear
    ''' that state.
    ''' </summary>
    Public Overridable Sub PositionReset()
    End Sub

    ''' <summary>
    ''' A new trade has entered
    ''' </summary>
    Public Overridable Sub PositionEntered(ByVal oParameters As CEquityParameters, ByVal oDP As CNSDPBase, ByRef oEntryDetails As CEntryDetails, ByRef oEquityOrder As CEquityOrder)
    End Sub

    ''' <summary>
    ''' Empty hook called per closed position. The order is ByRef, so an override may replace the
    ''' caller's object; the entry details here are ByVal, unlike in PositionEntered.
    ''' </summary>
    Public Overridable Sub PositionClosed(ByVal oParameters As CEquityParameters, ByVal oDP As CNSDPBase, ByVal oEntryDetails As CEntryDetails, ByRef oEquityOrder As CEquityOrder)
    End Sub

    ''' <summary>
    ''' The base version ignores oDP and oCalc and shows only the shared statistics; overrides can
    ''' use the extra arguments to add their own rows.
    ''' </summary>
    Public Overridable Sub DisplayStatistics(ByVal ctlStatistics As IOTListBoxOwnerDrawn, ByVal oDP As COTDPBase, ByVal oCalc As CCalculationsBase, ByVal oStats As CEquityStatistics)
        CSimulationMethodBase.DisplayStatistics(ctlStatistics, oStats)
    End Sub

    ''' <summary>
    ''' With this default, every run counts as passing unless a subclass adds its own limits.
    ''' </summary>
    Public Overridable Function ConstraintsMet(ByVal oEquityBase As CEquityRunDetails, ByVal oStats As CEquityStatistics) As Boolean
        Return True
        'Pass optimizations by default
    End Function

    Public Overridable Function Optimized(ByVal oEquityBase As CEquityRunDetails, ByVal oStats As CEquityStatistics, _
        ByVal oBestEquity As CEquityRunDetails, ByVal oBestStats As CEquityStatistics) As Boolean
        ' A strict comparison, so a tie keeps the earlier best: 105000 against a best of 105000
        ' returns False. Both equity objects must be non-Nothing, and the statistics arguments are
        ' not used here.
        Return (oEquityBase.dCurrentEquity > oBestEquity.dCurrentEquity)
        'Optimize based on greatest equity by default
    End Function


    Public Overridable Function CalculateCommissions(ByVal oProfitData As IProfitData, ByVal oCommissions As ICommissions, ByVal oEntryDetails As CEntryDetails, ByVal dQuantity As Double, ByVal dPrice As Double, ByVal bEntry As Boolean, ByVal oDP As CNSDPBase) As Double
        ' All arguments are ignored, so simulations under the base class have no commission cost.
        Return 0
    End Function

    ''' <summary>
    ''' Empty by default; ByRef lets an override swap the caller's run details for another object.
    ''' </summary>
    Public Overridable Sub AdjustEquity(ByRef oEquityBase As CEquityRunDetails)
        'Do nothing
    End Sub

    ''' <summary>
    ''' For advanced settings
    ''' </summary>
    Public Overridable ReadOnly Property HasAdvancedSettings() As Boolean
        Get
            ' Pairs with EditAdvancedSettings, which is also empty in the base class.
            Return False
        End Get
    End Property

    Public Overridable ReadOnly Property MarketOverlay() As Boolean
        Get
            ' Returns False even when an overlay symbol or allocation has been stored; the two
            ' properties below keep their values regardless.
            Return False
        End Get
    End Property

    Public Overridable Property MarketOverlaySymbol() As String
        Get
            ' Overridable, so a subclass can derive the symbol instead of returning the stored
            ' field.
            Return msMarketOverlaySymbol
        End Get
        Set(ByVal value As String)
            msMarketOverlaySymbol = value
        End Set
    End Property

    Public Overridable Property MarketOverlayAllocation() As Single
        Get
            ' The allocation is held as a Single with no range check on set.
            Return mfMarketOverlayAllocation
        End Get
        Set(ByVal value As Single)
            mfMarketOverlayAllocation = value
        End Set
    End Property

    ''' <summary>
    ''' No dialog exists in the base class, so calling this does nothing unless overridden.
    ''' </summary>
    Public Overridable Sub EditAdvancedSettings()
        'Provide a means for displaying a dialog box to edit advanced settings
    End Sub

    ''' <summary>
    ''' If true, provide "Optimize" option for simulations. 
    ''' </summary>
    Public Property Optimize() As Boolean
        Get
            ' Not overridable, unlike its neighbours; subclasses can still change the flag through
            ' mbOptimize.
            Return mbOptimize
        End Get
        Set(ByVal value As Boolean)
            mbOptimize = value
        End Set
    End Property


    Public Overridable ReadOnly Property GetPositionIncrement() As Single
        Get
            ' Zero by default; subclasses that adjust positions in steps return their own
            ' increment.
            Return 0.0
        End Get
    End Property


    Public Overridable ReadOnly Property GetIncrementThreshold() As Single
        Get
            ' Zero by default, like the increment above.
            Return 0.0
        End Get
    End Property

    Public Overridable ReadOnly Property ShowSettingsButton As Boolean
        Get
            ' False by default, so the base class asks for no settings button.
            Return False
        End Get
    End Property
End Class
