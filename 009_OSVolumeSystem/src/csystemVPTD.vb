''' <summary>
''' Builds a divergence system on the Volume/Price Trend. Both public entry points route through
''' RunSignals. RunSignals computes VPT over the range and finds zig-zag turning points on the VPT
''' series using the percentage parameter. It then passes VPT, closing prices, the turn points and
''' the minimum-period parameter to the inherited GenericDivergence. GenericDivergence writes the
''' signals and, when bPlot is set, also receives the plot object and line settings. Scaling and
''' signal drawing afterwards use the VPT series alone.
''' </summary>
Public Class CSystemVPTD
    Inherits EldeLin.CSystemBase


    Public Sub New()

        Dim psngDescription As String = "The Volume/Price Trend indicator is a momentum " + _
                            "indicator, with price change weighted by volume. The " + _
                            "VPT-D system fires in the direction of the indicator " + _
                            "when diverges from price direction."
        Dim palngIndLineColor() As System.Drawing.Color = _
                New System.Drawing.Color() {Drawing.Color.Green, _
                                            Drawing.Color.Cyan, _
                                            Drawing.Color.DarkGray}
        Dim panSigLineStyle() As EldeLin.enuLineStyle = _
                New EldeLin.enuLineStyle() {EldeLin.enuLineStyle.enuLineStyleSolid, _
                                           EldeLin.enuLineStyle.enuLineStyleSolid, _
                                           EldeLin.enuLineStyle.enuLineStyleSolid}
        ' These three line names match the count of 3 passed to InitializeDisplaySettings and the
        ' three colors and styles.
        Dim pastrLineNames() As String = New String() {"VPT", _
                                                       "Divergence", _
                                                       "Pivot Points"}
        Dim pastrParamNames() As String = New String() {"Indicator Period", _
                                                        "Zig Zag Percentage", _
                                                        "Zig Zag Periods (min.)"}
        Dim paenuParamType() As EldeLin.enuParamType = _
                New EldeLin.enuParamType() {EldeLin.enuParamType.enuParamTypeInteger, _
                                           EldeLin.enuParamType.enuParamTypeFloat, _
                                           EldeLin.enuParamType.enuParamTypeInteger}
        ' The defaults are 51, 25 and 5. Only the zig-zag percentage has optimization disabled.
        Dim pasngParamValue() As Single = New Single() {51, 25, 5}
        Dim pasngMinValue() As Single = New Single() {31, 15, 5}
        Dim pasngMaxValue() As Single = New Single() {61, 35, 15}
        Dim pasngStepValue() As Single = New Single() {10, 5, 5}
        Dim pblnEnabled() As Boolean = New Boolean() {True, False, True}


        MyBase.InitializeSystem(EldeLin.enuSystemClass.enuSystemClassDivergence)
        MyBase.InitializeDescription("Volume Price Trend - Divergence", "VPT-D", psngDescription)
        MyBase.InitializeDisplaySettings(3, pastrLineNames, palngIndLineColor, panSigLineStyle, Nothing)
        MyBase.InitializeParameters(3, pastrParamNames, paenuParamType, pasngParamValue)
        MyBase.InitializeOptimization(pasngMinValue, pasngMaxValue, pasngStepValue, pblnEnabled)

    End Sub

    ''' <summary>
    ''' Only the VPT period counts toward warmup, e.g. 51 for the default; the zig-zag and
    ''' divergence parameters add nothing.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer

        Return CInt(afMaxParm(0))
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

        ' Plotting reruns the whole computation over every record.
        RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)
    End Sub

    Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
                           ByVal oDP As EldeLin.CNSDPBase, _
                           ByVal oSignals As EldeLin.IOTSignals, _
                           ByVal oIndicators As EldeLin.CIndicatorLibBase, _
                           ByVal oPlot As EldeLin.IOTSystemPlot, _
                           ByVal bPlot As Boolean)
        Dim asngVPT() As Single
        Dim alngTurnPts() As Integer
        Dim alngTurnType() As Integer
        Dim bInvalidInput As Int32

        ' Rejects a reversed range and one ending before record 0. bInvalidInput is an Int32 used
        ' as a flag: any nonzero value converts to True in the If below.
        If lStartRec <= lEndRec AndAlso lEndRec >= 0 Then
            bInvalidInput = 0
        Else
            bInvalidInput = 1
        End If

        If bInvalidInput Then
            Exit Sub
        End If

        ' The length is the inclusive record count, so records 10 to 109 give 100.
        If oIndicators.indVolumePriceTrend(lStartRec, lEndRec - lStartRec + 1, oDP.ArrClose, oDP.ArrVolume, _
                                           CInt(mafParamValue(0)), asngVPT) = False Then
            Exit Sub
        End If

        ' The same VPT array fills both input series of the zig-zag. mafParamValue(1) goes in as a
        ' Single without CInt, since that parameter is a float.
        If oIndicators.indZigZagOld(lStartRec, lEndRec - lStartRec + 1, asngVPT, asngVPT, _
                                 mafParamValue(1), alngTurnPts, alngTurnType) = False Then
            Exit Sub
        End If

        ' Divergence is judged between VPT and closing prices using the turn points just found.
        ' The two zeros and CInt(mafParamValue(2)) fill the numeric arguments, and VPT again fills
        ' both later series arguments.
        Call GenericDivergence(lStartRec, lEndRec, asngVPT, oDP.ArrClose, oDP.ArrTBO, _
                               0, 0, CInt(mafParamValue(2)), _
                               alngTurnPts, alngTurnType, bPlot, asngVPT, asngVPT, _
                               oSignals, oPlot, _
                               manLineColor, manLineStyle, manLineWidth)

        If bPlot = True Then
            oPlot.PlotFullScaleAuto(asngVPT, asngVPT)
            oPlot.PlotFullSignals(oSignals, asngVPT, asngVPT)
        End If

    End Sub

End Class
