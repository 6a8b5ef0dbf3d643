' Detects rising and falling pivot patterns and writes a signed value at the bar where a
' qualifying pivot is confirmed. bPivotBars does the work: it computes Wilder's volatility, seeds
' CPivots, then steps CPivots bar by bar. It tests the latest pivots against the Anchor, Lookback
' and Minimum Hump parameters. GetEntryFilterData runs it without drawing and returns one array as
' both filters. Plot runs it with drawing on, adding price lines at matches, then plots the signal
' series.
Imports System.Drawing
Imports EldeLin


Public Class CHigherLow
    Inherits CIndicatorBase

    Public Sub New()
        MyBase.New()
        Dim sDesc As String = "Detects Higher Low and Lower High Patterns"
        ' Arrays are parallel by parameter index: 0 Sensitivity, 1 ATR Periods, 2 Anchor, 3
        ' Lookback, 4 Minimum Hump.
        Dim manOptimizeStartValue() As single = {0, 1, 0, 1, 0}
        Dim manOptimizeStepValue() As single = {0, 1, 0, 1, 0}
        Dim manOptimizeStopValue() As single = {5, 500, 1, 500, 10}
        Dim manParamMaxValue() As single = {5, 500, 1, 500, 10}
        Dim manParamMinValue() As single = {1, 1, 1, 1, 1}
        Dim manOptimizeFlag() As Boolean = {False, False, False, False, False}
        Dim manParamBackTestOnly() As Boolean = {False, False, False, False, False}

        MakeProperietary()
        SeparateArrays = False

        'Initialize the indicatore
        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypePriceBased)
        Call InitializeDescription("Higher Low Indicator", "HLLH", sDesc)

        'Set the Display Arrays in the base
        Dim manLineName() As String = {"Pivots", "Signals"}
        Dim manLineColor() As System.Drawing.Color = {Color.Blue, Color.Blue}
        Dim manLineStyle() As enuLineStyle = {enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid}
        Dim manLineWidth() As Short = {3, 3}
        Call InitializeDisplaySettings(2, manLineName, manLineColor, manLineStyle, manLineWidth)


        'Initialize the Parameters
        Dim manParamName() As String = {"Sensitivity", "ATR Periods", "Anchor", "Lookback", "Minimum Hump"}
        Dim manParamType() As enuParamType = {enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeBoolean, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat}
        Dim manParamDefaultValue() As single = {1, 14, 0, 100, 1}
        Call InitializeParameters(5, manParamName, manParamType, manParamDefaultValue)

        'Initialize the Parameter Display Step Value Arrays.
        Call InitializeParameterDisplaySettings(manOptimizeStartValue, manOptimizeStopValue, manParamBackTestOnly)

        'Initialize the Parameter Optimization Step Value Arrays.
        Call InitializeOptimization(manParamMinValue, manParamMaxValue, manOptimizeStepValue, manOptimizeFlag)

    End Sub

    ''' <summary>
    ''' No parameter combination is rejected here, and sErrorDescription is never set.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        Return True

    End Function

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, _
ByVal oIndicators As CIndicatorLibBase, _
ByVal oPlot As CSystemPlotExBase, _
ByVal oSignals As CVoteLineBase)

        Dim manDirection() As Single
        Dim manLevelIndicator() As Single
        Dim manLongDist() As Single
        Dim manShortDist() As Single
        Dim manShortIndicator() As Single = New Single(oDP.NumRec - 1) {}
        Dim manLongIndicator() As Single = New Single(oDP.NumRec - 1) {}


        ReDim manDirection(oDP.NumRec - 1)
        ReDim manLongDist(oDP.NumRec - 1)
        ReDim manShortDist(oDP.NumRec - 1)
        ReDim manLevelIndicator(oDP.NumRec - 1)

        ' Get the parameter values necessary for your indicator that are to be used in the system
        Dim bAnchor As Boolean = Me.ParameterValue(2) <> 0
        Dim fHump As Single = Me.ParameterValue(4)
        Dim nLookback As Integer = CInt(Me.ParameterValue(3))

        ' manShortIndicator sits in the argument position that bPivotBars fills with signal
        ' values, so it is the series plotted below; on failure nothing is drawn.
        If Not bPivotBars(oDP, oIndicators, manShortIndicator, manLongIndicator, manDirection, manShortDist, manLongDist, oPlot, True, bAnchor, fHump, nLookback) Then
            Exit Sub

        End If

        manLevelIndicator = manShortIndicator
        ' The signal array serves as its own upper and lower bound and is drawn with the second
        ' display line's settings; PlotFullScaleAuto then scales from that same array.
        Call oPlot.PlotFullIndicator(0, oDP.NumRec - 1, manLevelIndicator, ArrLineColor(1), ArrLineStyle(1), ArrLineWidth(1), manLevelIndicator, manLevelIndicator)
        Call oPlot.PlotFullScaleAuto(manLevelIndicator, manLevelIndicator)


    End Sub
    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, _
                                             ByVal oIndicators As CIndicatorLibBase, _
                                             ByRef afLongIndicator() As Single, _
                                             ByRef afShortIndicator() As Single, _
                                             ByRef bSeperateArrays As Boolean) As Boolean

        Dim manDirection() As Single = New Single(oDP.NumRec - 1) {}
        Dim manLongDist() As Single = New Single(oDP.NumRec - 1) {}
        Dim manShortDist() As Single = New Single(oDP.NumRec - 1) {}
        Dim manATR() As Single = New Single(oDP.NumRec - 1) {}
        Dim manLevel() As Single = New Single(oDP.NumRec - 1) {}
        Dim bAnchor As Boolean = Me.ParameterValue(2) <> 0
        Dim fHump As Single = Me.ParameterValue(4)
        Dim nLookback As Integer = CInt(Me.ParameterValue(3))

        ReDim afLongIndicator(oDP.ArrClose.Length - 1)
        ReDim afShortIndicator(oDP.ArrClose.Length - 1)

        ' Nothing is passed for the plotter together with bPlot False, so no PlotPriceLine call is
        ' reached. On failure, Exit Function leaves the result at its default of False.
        If Not bPivotBars(oDP, oIndicators, afLongIndicator, manLongDist, manDirection, manATR, manLevel, Nothing, False, bAnchor, fHump, nLookback) Then
            Exit Function

        End If

        ' Both filters share one array: positive values come from the rising-pivot branch and
        ' negative values from the falling one.
        afShortIndicator = afLongIndicator
        bSeperateArrays = False
        Return True

    End Function

    ''' <summary>
    ''' Writes signal values only into afLongIndicator, and only at bars where a new pivot is
    ''' reported; other bars keep their prior contents, which is 0 in the fresh arrays the callers
    ''' pass. It returns False when there are too few bars or the volatility call fails.
    ''' </summary>
    Private Function bPivotBars(ByRef oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef afDirection() As Single, _
                                ByRef afLongDist() As Single, ByRef afShortDist() As Single, ByRef oPlot As CSystemPlotExBase, ByVal bPlot As Boolean, ByVal bAnchor As Boolean, ByVal fHump As Single, ByVal nLookback As Integer) As Boolean

        Dim n As Integer
        Dim manATR() As Single
        Dim manClose() As Single
        Dim manHigh() As Single
        Dim manLow() As Single
        Dim manDirection() As Integer
        Dim manBarNumber() As Integer
        Dim manPivot() As Single
        Dim mfPercent As Single
        Dim manDistance() As Single
        Dim nPivotDirection As Integer
        Dim fPivotPrice As Single
        Dim nPivotBar As Integer
        Dim bNewPivot As Boolean

        'Get the Parameter values.
        mfPercent = ParameterValue(0)

        bPivotBars = False

        ' CPivots keeps its recent pivots in these four-slot arrays; the tests below treat slot 0
        ' as the newest and slots 1 and 2 as the ones before it.
        ReDim manBarNumber(3)
        ReDim manDirection(3)
        ReDim manPivot(3)
        ReDim manDistance(3)
        ReDim manATR(oDP.NumRec - 1)


        Dim nLowOffset As Integer = 3

        ' The scan starts at twice ATR Periods plus one. With the default of 14 that is bar 29, so
        ' at least 30 bars are needed, otherwise the method returns False.
        Dim nHighOffset As Integer = (2 * CInt(ParameterValue(1))) + 1

        ' Make sure there are enough number of bars.
        If nHighOffset > oDP.NumRec - 1 Then
            Exit Function
        End If

        manHigh = oDP.ArrHigh
        manLow = oDP.ArrLow
        manClose = oDP.ArrClose

        ' manATR feeds the Minimum Hump test, which is scaled by the volatility at the current
        ' bar.
        If Not oIndicators.indWildersVolatility(0, oDP.NumRec, manHigh, manLow, manClose, CInt(ParameterValue(1)), manATR) Then
            Exit Function

        End If

        Call CPivots.bInitializePivots(manHigh, manLow, manClose, nPivotDirection, fPivotPrice, nPivotBar, manBarNumber, manPivot, manDirection, manDistance, bNewPivot, nLowOffset, nHighOffset)


        'Calculate the piveots
        For n = nHighOffset To oDP.NumRec - 1
            Call CPivots.bCalculatePivots(manHigh(n), manLow(n), manClose(n), manClose, n, nPivotDirection, fPivotPrice, nPivotBar, manBarNumber, manPivot, manDirection, manDistance, mfPercent, bNewPivot, manATR)
            If bNewPivot Then
                ' In the rising case the newest pivot must exceed the previous one, and with
                ' Anchor on that previous pivot must also be below the one before it. Its bar must
                ' fall within Lookback bars of n, and manDistance(0) must be more than Minimum
                ' Hump times ATR above manPivot(0). Example: pivots 105, 100 and 102 fail with
                ' Anchor on; with Anchor off and n at 250, Lookback 100 needs the previous bar
                ' after 150, and 108 minus 105 clears 1 times an ATR of 2, so the signal is 5.
                If (nPivotDirection = 1 And manPivot(0) > manPivot(1) And (Not bAnchor Or manPivot(1) < manPivot(2)) And manBarNumber(1) > n - nLookback And manDistance(0) - manPivot(0) > (fHump * manATR(n))) Then
                    afLongIndicator(n) = manPivot(0) - manPivot(1)
                    bNewPivot = False
                    If bPlot Then
                        ' The last call runs to bar n at its close. The code pairs manDirection
                        ' with manDistance in the same argument positions where it pairs
                        ' manBarNumber with manPivot.
                        Call oPlot.PlotPriceLine(manDirection(1), manDistance(1), manBarNumber(1), manPivot(1), manLineColor(0), enuLineStyle.enuLineStyleSolid, 1)
                        Call oPlot.PlotPriceLine(manDirection(0), manDistance(0), manBarNumber(0), manPivot(0), manLineColor(0), enuLineStyle.enuLineStyleSolid, 1)
                        Call oPlot.PlotPriceLine(manBarNumber(1), manPivot(1), manDirection(0), manDistance(0), manLineColor(0), enuLineStyle.enuLineStyleSolid, 1)
                        Call oPlot.PlotPriceLine(manBarNumber(0), manPivot(0), n, manClose(n), manLineColor(0), enuLineStyle.enuLineStyleSolid, 1)

                    End If
                ElseIf (nPivotDirection = -1 And manDistance(0) < manDistance(1) And (Not bAnchor Or manDistance(1) > manDistance(2)) And manDirection(1) > n - nLookback And manDistance(0) - manPivot(0) > (fHump * manATR(n))) Then
                    ' The condition makes this difference negative; for example, 95 against 98
                    ' stores -3.
                    afLongIndicator(n) = manDistance(0) - manDistance(1)
                    bNewPivot = False
                    If bPlot Then
                        Call oPlot.PlotPriceLine(manBarNumber(1), manPivot(1), manDirection(1), manDistance(1), manLineColor(0), enuLineStyle.enuLineStyleSolid, 1)
                        Call oPlot.PlotPriceLine(manBarNumber(0), manPivot(0), manDirection(0), manDistance(0), manLineColor(0), enuLineStyle.enuLineStyleSolid, 1)
                        Call oPlot.PlotPriceLine(manDirection(1), manDistance(1), manBarNumber(0), manPivot(0), manLineColor(0), enuLineStyle.enuLineStyleSolid, 1)
                        Call oPlot.PlotPriceLine(manDirection(0), manDistance(0), n, manClose(n), manLineColor(0), enuLineStyle.enuLineStyleSolid, 1)

                    End If


                Else
                    afLongIndicator(n) = 0
                End If

            End If

        Next n


        Return True

    End Function
End Class
