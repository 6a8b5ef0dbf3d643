''' <summary>
''' Builds a crossover trading system on the Volume/Price Trend. The constructor registers the
''' system's three integer parameters and their optimization grid with the base class. CreateSignals
''' and CreatePlot both route into the private RunSignals. RunSignals computes VPT, smooths it with
''' two simple moving averages of different lengths, and passes both averages to the inherited
''' CrossoverSignals from the end of the warmup onward. Parameters are read from the inherited
''' mafParamValue in the order given to InitializeParameters: VPT period, first average, second
''' average.
''' </summary>
Public Class CSystemVPTC
    Inherits EldeLin.CSystemBase

    ''' <summary>
    ''' The arrays below are positional: index 0 of every array describes the VPT period, index 1
    ''' the first average and index 2 the second, so they must keep the same length and order.
    ''' </summary>
    Public Sub New()

        Dim psngDescription As String = "The Volume/Price Trend indicator is a momentum " + _
                            "indicator, with price change weighted by volume. The " + _
                            "VPT-C system uses two moving averages and fires in the direction " + _
                            "of the shorter moving average when it penetrates the longer " + _
                            "moving average."
        ' There are two colors and two styles because two lines are plotted; RunSignals uses them
        ' as entries 0 and 1.
        Dim palngIndLineColor() As System.Drawing.Color = _
                New System.Drawing.Color() {Drawing.Color.Green, _
                                            Drawing.Color.DarkGray}
        Dim panSigLineStyle() As EldeLin.enuLineStyle = _
                New EldeLin.enuLineStyle() {EldeLin.enuLineStyle.enuLineStyleSolid, EldeLin.enuLineStyle.enuLineStyleDot}
        Dim pastrParamNames() As String = New String() {"Indicator Period", _
                                                        "Mov Avg #1 Periods", _
                                                        "Mov Avg #2 Periods"}
        Dim paenuParamType() As EldeLin.enuParamType = _
                New EldeLin.enuParamType() {EldeLin.enuParamType.enuParamTypeInteger, _
                                           EldeLin.enuParamType.enuParamTypeInteger, _
                                           EldeLin.enuParamType.enuParamTypeInteger}
        ' The defaults are 51, 9 and 35. Within the optimization grid (6 to 15 and 20 to 55) the
        ' first average is always shorter than the second.
        Dim pasngParamValue() As Single = New Single() {51, 9, 35}
        Dim pasngMinValue() As Single = New Single() {31, 6, 20}
        Dim pasngMaxValue() As Single = New Single() {61, 15, 55}
        Dim pasngStepValue() As Single = New Single() {10, 3, 5}
        Dim pblnEnabled() As Boolean = New Boolean() {True, True, True}


        MyBase.InitializeSystem(EldeLin.enuSystemClass.enuSystemClassMovingAverage)
        MyBase.InitializeDescription("Volume Price Trend - Crossover", "VPT-C", psngDescription)
        MyBase.InitializeDisplaySettings(2, Nothing, palngIndLineColor, panSigLineStyle, Nothing)
        MyBase.InitializeParameters(3, pastrParamNames, paenuParamType, pasngParamValue)
        MyBase.InitializeOptimization(pasngMinValue, pasngMaxValue, pasngStepValue, pblnEnabled)
    End Sub


    ''' <summary>
    ''' Warmup is the longer average plus the VPT period; for 51, 9 and 35 this gives max(9, 35) +
    ''' 51 = 86.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer

        Return (Math.Max(CInt(afMaxParm(1)), CInt(afMaxParm(2))) + CInt(afMaxParm(0)))

    End Function

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
                                       ByVal oDP As EldeLin.CNSDPBase, _
                                       ByVal oSignals As EldeLin.CSignalsBase, _
                                       ByVal oIndicators As EldeLin.CIndicatorLibBase)

        RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)

    End Sub

    ''' <summary>
    ''' Plotting recomputes signals over every record, 0 to NumRec - 1.
    ''' </summary>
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
        Dim asngFastEMA() As Single
        Dim asngSlowEMA() As Single
        Dim asngVPT() As Single
        Dim asngMax() As Single
        Dim asngMin() As Single
        Dim lWarmup As Integer
        Dim lLen As Integer

        If lEndRec < lStartRec Then
            Exit Sub
        End If

        ' The first average must be strictly shorter than the second; equal or reversed lengths
        ' produce no signals.
        If mafParamValue(1) >= mafParamValue(2) Then
            Exit Sub
        End If

        ' This is an offset from lStartRec to where both averages are usable. With the defaults it
        ' is max(9, 35) + 51 - 1 = 85.
        lWarmup = Math.Max(CInt(mafParamValue(1)), CInt(mafParamValue(2))) + _
            CInt(mafParamValue(0)) - 1


        ' A range too short for the warmup computes nothing. For example, lStartRec 0 and lEndRec
        ' 80 stops here, because 85 > 80.
        If lStartRec + lWarmup > lEndRec Then
            Exit Sub
        End If

        lLen = lEndRec - lStartRec + 1

        If oIndicators.indVolumePriceTrend(lStartRec, lLen, oDP.ArrClose, oDP.ArrVolume, _
                                           CInt(mafParamValue(0)), asngVPT) = False Then
            Exit Sub
        End If
        ' Both averages skip the first VPT-period records. With lStartRec 0, 200 records and the
        ' defaults, they start at index 51 and cover 149 records.
        If oIndicators.indSimpleMovAvg(lStartRec + CInt(mafParamValue(0)), _
                                       lLen - CInt(mafParamValue(0)), asngVPT, _
                                       CInt(mafParamValue(1)), _
                               asngFastEMA) = False Then
            Exit Sub
        End If
        If oIndicators.indSimpleMovAvg(lStartRec + CInt(mafParamValue(0)), _
                                       lLen - CInt(mafParamValue(0)), asngVPT, _
                                       CInt(mafParamValue(2)), _
                               asngSlowEMA) = False Then
            Exit Sub
        End If

        ' Crossovers are compared only from lStartRec + lWarmup onward.
        Call CrossoverSignals(lStartRec + lWarmup, lEndRec, asngFastEMA, asngSlowEMA, _
                              oSignals)

        If bPlot = True Then
            ' The min/max envelope of both averages gives one shared scale, which every plot call
            ' below uses.
            asngMin = oIndicators.indMinArray(lStartRec, lLen, asngFastEMA, asngSlowEMA)
            asngMax = oIndicators.indMaxArray(lStartRec, lLen, asngFastEMA, asngSlowEMA)
            oPlot.PlotFullScaleAuto(asngMin, asngMax)
            oPlot.PlotFullIndicator(lStartRec + lWarmup, lEndRec, asngFastEMA, manLineColor(0), _
                                    manLineStyle(0), manLineWidth(0), _
                                    asngMin, asngMax)
            oPlot.PlotFullIndicator(lStartRec + lWarmup, lEndRec, asngSlowEMA, manLineColor(1), _
                                    manLineStyle(1), manLineWidth(1), _
                                    asngMin, asngMax)
            oPlot.PlotFullSignals(oSignals, asngMin, asngMax)
        End If

    End Sub

End Class
