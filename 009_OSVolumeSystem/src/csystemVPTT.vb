''' <summary>
''' Builds a trend system that compares the Volume/Price Trend against a band proportional to
''' average volume. RunSignals computes VPT and a simple moving average of volume whose length is a
''' parameter. The bounds are that average times the boundary fraction, positive and negative. The
''' inherited TrendSignalsWithBounds then receives the upper bound and VPT from the warmup record
''' on. Both public entry points route through RunSignals; plotting adds the three lines on a scale
''' shared by VPT and the bounds.
''' </summary>
Public Class CSystemVPTT
    Inherits EldeLin.CSystemBase

    Public Sub New()

        Dim psngDescription As String = "The Volume/Price Trend indicator is a momentum " + _
                            "indicator, with price change weighted by volume. The VPT-T " + _
                            "system fires long when the indicator exceeds the bounded area " + _
                            "and is above the zero line, and it fires " + _
                            "short when the indicator exceeds the bounded area and is below " + _
                            "the zero line."
        Dim palngIndLineColor() As System.Drawing.Color = _
                New System.Drawing.Color() {Drawing.Color.Green, _
                                            Drawing.Color.Green, _
                                            Drawing.Color.Green}
        Dim panSigLineStyle() As EldeLin.enuLineStyle = _
                New EldeLin.enuLineStyle() {EldeLin.enuLineStyle.enuLineStyleSolid, _
                                           EldeLin.enuLineStyle.enuLineStyleDot, _
                                           EldeLin.enuLineStyle.enuLineStyleDot}
        Dim pastrParamNames() As String = New String() {"Indicator Period", _
                                                        "Volume Mov Avg periods", _
                                                        "Boundary (Volume MA %)"}
        Dim paenuParamType() As EldeLin.enuParamType = _
                New EldeLin.enuParamType() {EldeLin.enuParamType.enuParamTypeInteger, _
                                           EldeLin.enuParamType.enuParamTypeInteger, _
                                           EldeLin.enuParamType.enuParamTypeFloat}
        ' The defaults are 51, 40 and 5 for VPT period, volume average length and boundary
        ' percent.
        Dim pasngParamValue() As Single = New Single() {51, 40, 5}
        Dim pasngMinValue() As Single = New Single() {31, 20, 5}
        Dim pasngMaxValue() As Single = New Single() {61, 60, 10}
        Dim pasngStepValue() As Single = New Single() {10, 10, 5}
        Dim pblnEnabled() As Boolean = New Boolean() {True, True, True}


        MyBase.InitializeSystem(EldeLin.enuSystemClass.enuSystemClassTrend)
        MyBase.InitializeDescription("Volume Price Trend", "VPT-T", psngDescription)
        MyBase.InitializeDisplaySettings(3, Nothing, palngIndLineColor, panSigLineStyle, Nothing)
        MyBase.InitializeParameters(3, pastrParamNames, paenuParamType, pasngParamValue)
        MyBase.InitializeOptimization(pasngMinValue, pasngMaxValue, pasngStepValue, pblnEnabled)
    End Sub

    ''' <summary>
    ''' The warmup is the VPT period plus the volume average length, e.g. 51 + 40 = 91. RunSignals
    ''' begins one record earlier, at lStartRec + 90.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer

        Return CInt(afMaxParm(0)) + CInt(afMaxParm(1))

    End Function

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
                                       ByVal oDP As EldeLin.CNSDPBase, _
                                       ByVal oSignals As EldeLin.CSignalsBase, _
                                       ByVal oIndicators As EldeLin.CIndicatorLibBase)

        RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)

    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As EldeLin.CNSDPBase, _
                                    ByVal oSignals As EldeLin.CSignalsBase, _
                                    ByVal oIndicators As EldeLin.CIndicatorLibBase, _
                                    ByVal oPlot As EldeLin.CSystemPlotBase)

        RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)

    End Sub

    Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
                           ByVal oDP As EldeLin.CNSDPBase, _
                           ByVal oSignals As EldeLin.IOTSignals, _
                           ByVal oIndicators As EldeLin.CIndicatorLibBase, _
                           ByVal oPlot As EldeLin.IOTSystemPlot, _
                           ByVal bPlot As Boolean)
        Dim asngBoundUp() As Single
        Dim asngBoundDown() As Single
        Dim asngVPT() As Single
        Dim asngVolMovAvg() As Single
        Dim asngMax() As Single
        Dim asngMin() As Single
        Dim lVPTPeriods As Integer
        Dim sngBoundPct As Single
        Dim lVolMovAvgPeriods As Integer
        Dim lWarmup As Integer
        Dim lLen As Integer
        Dim i As Integer

        lVPTPeriods = CInt(mafParamValue(0))
        lVolMovAvgPeriods = CInt(mafParamValue(1))
        ' Converts the percent to a fraction, so 5 becomes 0.05.
        sngBoundPct = mafParamValue(2) / 100

        If lEndRec < lStartRec Then
            Exit Sub
        End If

        ' This is an absolute index, not an offset: with lStartRec 0 and the defaults it is 0 + 51
        ' + 40 - 1 = 90. If it exceeds lEndRec, the bound loop runs zero times.
        lWarmup = lStartRec + lVPTPeriods + lVolMovAvgPeriods - 1
        lLen = lEndRec - lStartRec + 1

        If oIndicators.indVolumePriceTrend(lStartRec, lEndRec - lStartRec + 1, oDP.arrClose, _
                                           oDP.arrVolume, lVPTPeriods, asngVPT) = False Then
            Exit Sub
        End If

        ' The volume average starts lVPTPeriods records into the range. With lStartRec 0 and
        ' lEndRec 199 it starts at 51 and covers 199 - 0 - 51 + 1 = 149 records.
        If oIndicators.indSimpleMovAvg(lStartRec + lVPTPeriods, _
                                       lEndRec - lStartRec - lVPTPeriods + 1, _
                                       oDP.arrVolume, _
                                       lVolMovAvgPeriods, _
                                       asngVolMovAvg) = False Then
            Exit Sub
        End If

        ' ReDim to lEndRec gives indices 0 through lEndRec, matching record indices; bounds before
        ' lWarmup stay 0.
        ReDim asngBoundUp(lEndRec)
        ReDim asngBoundDown(lEndRec)
        For i = lWarmup To lEndRec
            ' For example, an average volume of 200000 at 0.05 gives bounds of +10000 and -10000.
            asngBoundUp(i) = asngVolMovAvg(i) * sngBoundPct
            asngBoundDown(i) = -asngVolMovAvg(i) * sngBoundPct
        Next i

        ' Only the upper bound goes in, together with VPT, starting at lWarmup.
        TrendSignalsWithBounds(lWarmup, lEndRec, asngBoundUp, asngVPT, oSignals)

        If bPlot = True Then
            ' The scale spans VPT and both bounds from lStartRec, although the lines are drawn
            ' only from lWarmup.
            asngMin = oIndicators.indMinArray(lStartRec, lLen, asngVPT, asngBoundDown)
            asngMax = oIndicators.indMaxArray(lStartRec, lLen, asngVPT, asngBoundUp)

            oPlot.PlotFullScaleAuto(asngMin, asngMax)
            oPlot.PlotFullIndicator(lWarmup, lEndRec, asngVPT, manLineColor(0), _
                                    manLineStyle(0), manLineWidth(0), asngMin, asngMax)
            oPlot.PlotFullIndicator(lWarmup, lEndRec, asngBoundUp, manLineColor(1), _
                                    manLineStyle(1), manLineWidth(1), asngMin, asngMax)
            oPlot.PlotFullIndicator(lWarmup, lEndRec, asngBoundDown, manLineColor(2), _
                                    manLineStyle(2), manLineWidth(2), asngMin, asngMax)

            oPlot.PlotFullSignals(oSignals, asngMin, asngMax)
        End If

    End Sub

End Class
