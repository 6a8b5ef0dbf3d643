' Signals a Turtle-style channel exit: a long trade stops out when the chosen price (close or low)
' reaches the lowest low of the last Periods bars, and a short when close or high reaches the
' highest high. The constructor registers one plotted line and one Periods parameter with the base
' class. CalculateExit and Plot both fill highest-high and lowest-low arrays over the whole series
' with the same Periods value. Both read each bar's level from the previous bar's channel value.
' CalculateExit scans one trade bar by bar, while Plot draws that lagged level for every trade the
' signals object returns.
Imports EldeLin
Public Class CTurtleStop
    Inherits CStopBase

    Public Sub New()
        MyBase.InitializeStop( _
                            False, _
                            True, _
                            enuPriceUnit.enuPriceUnitNone, _
                            enuTerm.enuTermNone, _
                            False, _
                            True, _
                            False, _
                            INSStops.enuEntryCalcOptions.enuEntry, _
                            False)

        MyBase.InitializeDescription( _
            "Turtle Stop", _
            "TT-Stop", _
            "Signals an exit when price moves below the recent high/low level ")

        ' One output line, "Stop Level", drawn in solid red with width 1; each array has one entry
        ' per line.
        MyBase.InitializeDisplaySettings( _
            1, _
            New String() {"Stop Level"}, _
            New System.Drawing.Color() {System.Drawing.Color.Red}, _
            New enuLineStyle() {enuLineStyle.enuLineStyleSolid}, _
            New Short() {1})

        ' Declares the single Periods parameter with a default of 10; ParameterValue(0) reads it
        ' everywhere below.
        MyBase.InitializeParameters( _
            1, _
            New String() {"Periods"}, _
            New enuParamType() {enuParamType.enuParamTypePeriod}, _
            New Single() {10})

        MyBase.InitializeParameterDisplaySettings( _
            New Single() {1}, _
            New Single() {100.0}, _
            New Boolean() {False})

        ' Each array holds one entry for the single Periods parameter, so the counts must match
        ' InitializeParameters.
        MyBase.InitializeOptimization( _
            New Single() {2}, _
            New Single() {25}, _
            New Single() {1}, _
            New Boolean() {False})

    End Sub

#Region "Public Methods and Properties"

    ''' <summary>
    ''' tExitInfo.nExitBar comes in as the last bar to scan. If the stop is hit earlier, it is
    ''' overwritten with that bar and nSigExit is set. Otherwise only the two loss levels change,
    ''' and they end at the values for lExitBar.
    ''' </summary>
    Public Overrides Sub CalculateExit( _
        ByVal bLong As Boolean, _
        ByVal oDP As CNSDPBase, _
        ByVal oIndicators As CIndicatorLibBase, _
        ByVal lEntryRec As Integer, _
        ByVal fEntryPrice As Single, _
        ByVal bCloseThruStop As Boolean, _
        ByVal anLongAdvisor() As Int16, _
        ByVal anShortAdvisor() As Int16, _
        ByRef tExitInfo As INSStops.TypeExitInfo)

        ' Define a variable for each of the outputs
        ' specified by the Designer and initialize it
        ' to zero.

        Dim afHighestHigh(oDP.NumRec - 1) As Single
        Dim afLowestLow(oDP.NumRec - 1) As Single

        Dim lRec As Integer
        Dim lExitBar As Integer
        Dim lBarsFromEntry As Integer

        ' Check to see that there are a sufficient number of bars to
        ' perform the calculations.  We can't get an indicator period 
        ' on the first bar where we have no prior close

        If oDP.NumRec <= CInt(ParameterValue(0)) Then
            ' If not, just discontinue any further calculations. Program
            ' flow will return to the system object, which will skip
            ' to the next analysis date without signaling an exit.
            Exit Sub
        End If

        lExitBar = tExitInfo.nExitBar
        lBarsFromEntry = lExitBar - lEntryRec

        ' The first level is read at lEntryRec - 1, so an entry on bar 0 would index -1.
        If lEntryRec <= 0 Then Exit Sub

        ' If either channel calculation reports failure, the method returns without touching
        ' tExitInfo, so no exit is signalled.
        If Not oIndicators.indHighestHigh(0, oDP.NumRec, oDP.ArrHigh, CInt(ParameterValue(0)), afHighestHigh) Then Exit Sub
        If Not oIndicators.indLowestLow(0, oDP.NumRec, oDP.ArrLow, CInt(ParameterValue(0)), afLowestLow) Then Exit Sub

        Dim arrComparison() As Single

        ' With bCloseThruStop only a close through the level counts; otherwise the bar's low is
        ' enough for a long.
        If bLong Then

            If bCloseThruStop Then
                arrComparison = oDP.ArrClose
            Else
                arrComparison = oDP.ArrLow
            End If

            ' Seeding both levels from the bar before entry makes the first iteration's current
            ' level equal that bar's lowest low.
            tExitInfo.fCurrentLossLevel = afLowestLow(lEntryRec - 1)
            tExitInfo.fNextLossLevel = afLowestLow(lEntryRec - 1)

            For lRec = lEntryRec To lExitBar

                ' Each bar tests against the previous bar's channel. With lEntryRec = 50, bar 50
                ' compares to afLowestLow(49), bar 51 to afLowestLow(50), and so on, each rounded
                ' to TickSize.
                tExitInfo.fCurrentLossLevel = RoundLevel( _
                    tExitInfo.fNextLossLevel, oDP.TickSize)
                tExitInfo.fNextLossLevel = RoundLevel(afLowestLow(lRec), oDP.TickSize)

                ' Touching the level exactly counts as a hit, and Exit For keeps the first hit
                ' bar.
                If arrComparison(lRec) <= tExitInfo.fCurrentLossLevel Then
                    tExitInfo.nExitBar = lRec
                    tExitInfo.nSigExit = enuStops.enuStopLossPivot
                    Exit For
                End If
            Next

        Else

            If bCloseThruStop Then
                arrComparison = oDP.ArrClose
            Else
                arrComparison = oDP.ArrHigh
            End If

            ' Mirrors the long side with the highest high; a short stops when the comparison price
            ' is at or above the level.
            tExitInfo.fCurrentLossLevel = afHighestHigh(lEntryRec - 1)
            tExitInfo.fNextLossLevel = afHighestHigh(lEntryRec - 1)

            For lRec = lEntryRec To lExitBar

                tExitInfo.fCurrentLossLevel = RoundLevel( _
                    tExitInfo.fNextLossLevel, oDP.TickSize)
                tExitInfo.fNextLossLevel = RoundLevel(afHighestHigh(lRec), oDP.TickSize)

                If arrComparison(lRec) >= tExitInfo.fCurrentLossLevel Then
                    tExitInfo.nExitBar = lRec
                    tExitInfo.nSigExit = enuStops.enuStopLossPivot
                    Exit For
                End If
            Next

        End If

    End Sub

    ''' <summary>
    ''' Gets trades from oSignals starting at record 0, precomputes the lagged exit level for every
    ''' bar on both sides, then plots the matching side's array from each trade's entry bar to its
    ''' exit record.
    ''' </summary>
    Public Overrides Sub Plot( _
        ByVal oDP As CNSDPBase, _
        ByVal oSignals As CSignalsBase, _
        ByVal oIndicators As CIndicatorLibBase, _
        ByVal oPlot As CSystemPlotBase, _
        ByVal anLongAdvisor() As Short, _
        ByVal anShortAdvisor() As Short)


        Dim afHighestHigh(oDP.NumRec - 1) As Single
        Dim afLowestLow(oDP.NumRec - 1) As Single
        Dim afLongExit(oDP.NumRec - 1) As Single
        Dim afShortExit(oDP.NumRec - 1) As Single

        ' Check to see that there are a sufficient number of bars to
        ' perform the calculations.  We can't get an indicator period 
        ' on the first bar where we have no prior close

        If oDP.NumRec <= CInt(ParameterValue(0)) Then
            ' If not, just discontinue any further calculations. Program
            ' flow will return to the system object, which will skip
            ' to the next analysis date without signaling an exit.
            Exit Sub
        End If

        Dim bValid As Boolean
        Dim bLong As Boolean
        Dim lEntryRec As Integer
        Dim lExitRec As Integer
        Dim lEntryBar As Integer
        Dim lSigType As Integer
        Dim fEntryPrice As Single

        bValid = oSignals.GetNextTradeEx(0, lEntryBar, lExitRec, lEntryRec, _
                            lSigType, fEntryPrice, bLong)

        ' Nothing is plotted unless the first trade found has an entry bar above zero.
        If lEntryBar <= 0 Then Exit Sub

        If Not oIndicators.indHighestHigh(0, oDP.NumRec, oDP.ArrHigh, CInt(ParameterValue(0)), afHighestHigh) Then Exit Sub
        If Not oIndicators.indLowestLow(0, oDP.NumRec, oDP.ArrLow, CInt(ParameterValue(0)), afLowestLow) Then Exit Sub

        Dim lRec As Integer

        ' Index 0 stays zero because it has no prior bar. The one-bar shift matches the level
        ' CalculateExit tests on each bar.
        For lRec = 1 To oDP.NumRec - 1
            afLongExit(lRec) = RoundLevel(afLowestLow(lRec - 1), oDP.TickSize)
            afShortExit(lRec) = RoundLevel(afHighestHigh(lRec - 1), oDP.TickSize)
        Next


        ' Each later search starts at the previous trade's exit record, and the loop ends when
        ' GetNextTradeEx returns False.
        Do While bValid

            If bLong Then
                oPlot.PlotPriceIndicator( _
                    lEntryBar, _
                    lExitRec, _
                    afLongExit, _
                    manLineColor(0), _
                    LineStyle(0), _
                    LineWidth(0))

            Else
                oPlot.PlotPriceIndicator( _
                lEntryBar, _
                lExitRec, _
                afShortExit, _
                manLineColor(0), _
                manLineStyle(0), _
                manLineWidth(0))
            End If

            bValid = oSignals.GetNextTradeEx(lExitRec, _
                    lEntryBar, lExitRec, lEntryRec, _
                    lSigType, fEntryPrice, bLong)

        Loop


    End Sub

#End Region

#Region "Public Properties"


    ''' <summary>
    ''' Builds the text from the current Periods value; Format turns a Single such as 10 into "10".
    ''' </summary>
    Public Overrides ReadOnly Property Summary() As String
        Get
            Dim period As Single
            Dim sSummary As String

            period = ParameterValue(0)

            sSummary = "Turtle stop with a Lookback of " & Format(period) & " points."

            Return sSummary

        End Get
    End Property

#End Region


End Class
