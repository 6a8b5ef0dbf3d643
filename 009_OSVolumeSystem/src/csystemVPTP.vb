''' <summary>
''' Builds a peak system on the Volume/Price Trend, bounded by a band derived from average volume.
''' RunSignals computes VPT, then zig-zag turning points on VPT at a fixed 25 percent, then a
''' 20-record simple moving average of volume. The bound at each record is the absolute value of
''' that average times the boundary fraction, mirrored below zero. The inherited
''' PeakSignalsUsingZigZag receives VPT, both bounds and the turn points from lStart onward. When
''' plotting, VPT and both bounds are drawn before the peak call and the signals after it.
''' </summary>
Public Class CSystemVPTP
    Inherits EldeLin.CSystemBase


    ''' <summary>
    ''' This fixed volume-average length feeds both WarmupPeriod and the lStart calculation in
    ''' RunSignals, so changing it moves both together.
    ''' </summary>
    Const VOLMOVAVGPERIODS As Int16 = 20
    Const ZZMINPERIODS As Int16 = 5
    Const ZZPERCENTAGE As Int16 = 25

    Public Sub New()

        Dim psngDescription As String = "The Volume/Price Trend indicator is a momentum " + _
                            "indicator, with price change weighted by volume. The VPT-P " + _
                            "system is a peak system, firing short when the indicator exceeds " + _
                            "the bounded area and forms a peak above the zero line. It fires " + _
                            "long when the indicator exceeds the bounded area and forms a " + _
                            "peak below the zero line. "
        Dim palngIndLineColor() As System.Drawing.Color = _
                New System.Drawing.Color() {Drawing.Color.Green, _
                                            Drawing.Color.Green, _
                                            Drawing.Color.Green, _
                                            Drawing.Color.DarkGray, _
                                            Drawing.Color.Cyan}
        Dim panSigLineStyle() As EldeLin.enuLineStyle = _
                New EldeLin.enuLineStyle() {EldeLin.enuLineStyle.enuLineStyleSolid, _
                                           EldeLin.enuLineStyle.enuLineStyleSolid, _
                                           EldeLin.enuLineStyle.enuLineStyleSolid, _
                                           EldeLin.enuLineStyle.enuLineStyleSolid, _
                                           EldeLin.enuLineStyle.enuLineStyleSolid}
        ' Only entries 0 to 2 are drawn directly in RunSignals; all five settings go to
        ' PeakSignalsUsingZigZag.
        Dim pastrLineNames() As String = New String() {"VPT", _
                                                       "Boundary Up", _
                                                       "Boundary Down", _
                                                       "Pivot Points", "Divergence"}
        Dim pastrParamNames() As String = New String() {"Indicator Period", _
                                                        "Boundary (Volume MA %)"}
        Dim paenuParamType() As EldeLin.enuParamType = _
                New EldeLin.enuParamType() {EldeLin.enuParamType.enuParamTypeInteger, _
                                           EldeLin.enuParamType.enuParamTypeFloat}
        ' There are two parameters, VPT period and boundary percent, with defaults 51 and 20.
        Dim pasngParamValue() As Single = New Single() {51, 20}
        Dim pasngMinValue() As Single = New Single() {31, 20}
        Dim pasngMaxValue() As Single = New Single() {61, 30}
        Dim pasngStepValue() As Single = New Single() {10, 5}
        Dim pblnEnabled() As Boolean = New Boolean() {True, True}


        MyBase.InitializeSystem(EldeLin.enuSystemClass.enuSystemClassOscillator)
        MyBase.InitializeDescription("Volume Price Trend - Peaks", "VPT-P", psngDescription)
        MyBase.InitializeDisplaySettings(5, pastrLineNames, palngIndLineColor, panSigLineStyle, Nothing)
        MyBase.InitializeParameters(2, pastrParamNames, paenuParamType, pasngParamValue)
        MyBase.InitializeOptimization(pasngMinValue, pasngMaxValue, pasngStepValue, pblnEnabled)


    End Sub

    ''' <summary>
    ''' The warmup is the VPT period plus the 20-record volume average plus 3, e.g. 51 + 20 + 3 =
    ''' 74.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer

        Return (CInt(afMaxParm(0))) + VOLMOVAVGPERIODS + 3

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
        Dim asngMax() As Single
        Dim asngMin() As Single
        Dim alngTurnPts() As Integer
        Dim alngTurnType() As Integer
        Dim lVPTPeriods As Integer
        Dim sngBoundPct As Single
        Dim lLen As Integer
        Dim lStart As Integer
        Dim i As Integer
        Dim sngVolPriceTrend() As Single
        lVPTPeriods = CInt(mafParamValue(0))
        ' Converts the percent to a fraction, so the default 20 becomes 0.2.
        sngBoundPct = mafParamValue(1) / 100

        lLen = lEndRec - lStartRec + 1

        ' An empty or reversed range leaves oSignals untouched.
        If lLen <= 0 Then
            Exit Sub
        End If

        ' This is an absolute record index. With lStartRec 0 and the defaults it is 0 + 51 + 20 =
        ' 71; bounds, plotting and peaks all start here.
        lStart = lStartRec + lVPTPeriods + VOLMOVAVGPERIODS

        If lStart > lEndRec Then
            Exit Sub
        End If

        If oIndicators.indVolumePriceTrend(lStartRec, lLen, oDP.arrClose, oDP.ArrVolume, _
                                           lVPTPeriods, asngVPT) = False Then
            Exit Sub
        End If

        ' Turning points come from VPT alone, passed as both series, with a literal 25 percent.
        If oIndicators.indZigZagOld(lStartRec, lLen, asngVPT, asngVPT, _
                              25, alngTurnPts, alngTurnType) = False Then
            Exit Sub
        End If

        ' The volume average begins at lStartRec + lVPTPeriods - 1 (50 with the defaults) and runs
        ' to lEndRec. Despite its name, sngVolPriceTrend holds this volume average.
        If oIndicators.indSimpleMovAvg(lStartRec + lVPTPeriods - 1, _
                                       lLen - lVPTPeriods + 1, _
                                       oDP.arrVolume, _
                                       VOLMOVAVGPERIODS, _
                                       sngVolPriceTrend) = False Then
            Exit Sub
        End If

        ' ReDim to lEndRec gives indices 0 through lEndRec, matching record indices; entries
        ' before lStart stay 0.
        ReDim asngBoundUp(lEndRec)
        ReDim asngBoundDown(lEndRec)
        For i = lStart To lEndRec
            ' For example, an average of 5000 at 0.2 gives an upper bound of 1000 and a lower
            ' bound of -1000.
            asngBoundUp(i) = Math.Abs(sngVolPriceTrend(i)) * sngBoundPct
            asngBoundDown(i) = -asngBoundUp(i)
        Next i

        If bPlot Then
            ' The envelope pairs VPT with the lower bound for the minimum and with the upper bound
            ' for the maximum, so both boundary lines fit the scale.
            asngMin = oIndicators.indMinArray(lStart, lEndRec - lStart + 1, asngVPT, asngBoundDown)
            asngMax = oIndicators.indMaxArray(lStart, lEndRec - lStart + 1, asngVPT, asngBoundUp)

            oPlot.PlotFullIndicator(lStart, lEndRec, asngVPT, manLineColor(0), _
                                    manLineStyle(0), manLineWidth(0), asngMin, asngMax)

            oPlot.PlotFullIndicator(lStart, lEndRec, asngBoundUp, manLineColor(1), _
                                    manLineStyle(1), manLineWidth(1), asngMin, asngMax)
            oPlot.PlotFullIndicator(lStart, lEndRec, asngBoundDown, manLineColor(2), _
                                    manLineStyle(2), manLineWidth(2), asngMin, asngMax)

        End If

        ' Peaks are sought from lStart with the bounds just built. The literals 5 and 3 fill the
        ' positions shown, and the asngMin/asngMax envelope and all line settings are passed along
        ' with bPlot and oPlot.
        PeakSignalsUsingZigZag(lStart, lEndRec, asngVPT, oDP.ArrTBO, asngBoundUp, _
                                asngBoundDown, 5, alngTurnPts, alngTurnType, _
                                oSignals, bPlot, oPlot, asngMin, asngMax, _
                                manLineColor, manLineStyle, manLineWidth, 3)

        If bPlot Then
            ' Runs after the peak call, so the signals it just wrote are drawn; scaling uses VPT
            ' alone.
            oPlot.PlotFullScaleAuto(asngVPT, asngVPT)
            oPlot.PlotFullSignals(oSignals, asngVPT, asngVPT)
        End If


    End Sub

End Class
