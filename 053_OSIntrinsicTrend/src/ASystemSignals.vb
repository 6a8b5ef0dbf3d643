' Two trend systems add long and short signals when the close moves back across a centre line or
' band after a pivot has aged. Each constructor registers display, parameter and optimization
' settings with CSystemBase. CreatePlot and CreateSignals both call the private RunSignals:
' CreatePlot covers every record with drawing on, and CreateSignals covers a caller-given range
' without drawing. RunSignals gets the centre line, any bands, pivot direction and pivot bar for
' each record from CIntrinsicTrendBase.CalculateIndicator. It then walks the records once, adding
' signals and, when plotting, filling per-bar colour arrays and drawing segments that break where
' pivot direction flips.
Option Strict Off
Option Explicit On 
Imports System
Imports System.Drawing
Imports EldeLin

''' <summary>
''' Band version: longs bounce off the lower band and shorts off the upper band, and the second
''' parameter goes to the indicator as bandwidth.
''' </summary>
Public Class CIntrinsicTrendSysBandBounce
    Inherits CSystemBase

    Public Sub New()
        Const cstrDescription As String = " "
        ' These display arrays are parallel by slot, and the count of 3 passed to
        ' InitializeDisplaySettings must match their length.
        Dim astrDisplayOptions() As String = {"Centerline", "Bands", "Inactive"}
        Dim acolColors() As Color = {Color.Blue, Color.DarkRed, Color.Gray}
        ' Literal 0 converts to enuLineStyle here only because Option Strict is Off.
        Dim alsLineStyle() As enuLineStyle = {0, 0, 0}
        Dim anLineWidth() As Short = {1, 1, 1}
        Dim astrParameterNames() As String = {"Major Pivot Sense", "Bandwidth", "Warmup"}
        ' Parameter arrays are parallel by index: slot 0 goes to CalculateIndicator as its first
        ' numeric argument, slot 1 as its second, and slot 2 becomes nPivotSense in RunSignals, so
        ' reordering entries here changes behaviour there.
        Dim aptParameterTypes() As enuParamType = {0, 0, enuParamType.enuParamTypeInteger}
        Dim afDefaultParameterValues() As Single = {5.0#, 2.0#, 50.0#}

        Dim afMinParam() As Single = {0.0#, 0.0#, 0.0#}
        Dim afMaxParam() As Single = {10.0#, 5.0#, 100.0#}
        Dim afParamStep() As Single = {0.0#, 0.0#, 0.0#}
        ' Optimization start values repeat afMaxParam, and every step in afParamStep is zero.
        Dim afDelayStartVal() As Single = {10.0#, 5.0#, 100}
        Dim afDelayStepVal() As Single = {1.0#, 1.0#, 1.0#}
        Dim abParamChecked() As Boolean = {False, False, False}

        MyBase.InitializeSystem(enuSystemClass.enuSystemClassTrend)
        MyBase.InitializeDescription("Intrinsic Trend Band Bounce", "IT-BB", cstrDescription)
        MyBase.InitializeDisplaySettings(3, astrDisplayOptions, acolColors, alsLineStyle, anLineWidth)
        MyBase.InitializeParameters(3, astrParameterNames, aptParameterTypes, afDefaultParameterValues)
        MyBase.InitializeParameterDisplaySettings(afMinParam, afMaxParam)
        MyBase.InitializeOptimization(afParamStep, afDelayStartVal, afDelayStepVal, abParamChecked)
    End Sub
    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
        'Create signals and plot.
        RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)

    End Sub

    Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
        'Create signals only, no plot.

        RunSignals(nStartRec, nEndRec, oDP, oSignals, oIndicators, Nothing, False)
    End Sub
    ''' <summary>
    ''' Uses only the first maximum, so a caller passing {10, 5, 100} gets 10; CType rounds rather
    ''' than truncates, so 10.6 would give 11.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer
        Return CType(afMaxParam(0), Integer)
    End Function
    ''' <summary>
    ''' Every array is indexed by record number, and each pass also reads record lTemp - 1, so the
    ''' indicator and price arrays must span at least nEndRec + 1 records.
    ''' </summary>
    Private Sub RunSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean)
        Dim afCentralPrice() As Single = Nothing, afBandTop() As Single = Nothing, afBandBottom() As Single = Nothing, afATR() As Single = Nothing
        Dim anPivotBar() As Integer = Nothing
        Dim abMajorPivotUp() As Boolean = Nothing
        Dim afCloseArray() As Single, afLowArray() As Single, afHighArray() As Single

        ' The colour arrays cover every record even for a partial range, so the plot calls can
        ' index them by record number.
        Dim anLineColorTop(oDP.NumRec - 1) As Integer, anLineColorBottom(oDP.NumRec - 1) As Integer
        Dim nPivotSense As Integer, lStartPlot As Integer

        ' The output arrays are filled ByRef by this call, and a False result ends the run with no
        ' signals and no drawing.
        If CIntrinsicTrendBase.CalculateIndicator(oDP, oIndicators, ParameterValue(0), ParameterValue(1), afCentralPrice, afBandTop, afBandBottom, abMajorPivotUp, anPivotBar, afATR) = False Then Exit Sub

        ' The pivot-age threshold comes from the third parameter slot (default 50), not from the
        ' slot passed to the indicator.
        nPivotSense = CInt(ParameterValue(2))
        afHighArray = oDP.ArrHigh() : afLowArray = oDP.ArrLow() : afCloseArray = oDP.ArrClose()

        'Create signals and plot.
        lStartPlot = 0
        ' Starting at 1 keeps lTemp - 1 in range, so a request that begins at record 0 actually
        ' begins at 1.
        For lTemp As Integer = Math.Max(1, nStartRec) To nEndRec

            ' A long needs a pivot more than nPivotSense bars old, a close at or above the lower
            ' band, and either a previous close below the previous lower band or a low dipping
            ' under the band. Example: pivot bar 40, nPivotSense 5 and lTemp 46 give an age of 6 >
            ' 5, and a close of 101 against a band of 100 with a low of 99.8 adds a long at 46.
            If abMajorPivotUp(lTemp) Then
                'Current period is a Long period.
                If (lTemp - anPivotBar(lTemp)) > nPivotSense Then
                    'Current period is a Long mid-channel period.
                    If lTemp < afBandBottom.Length Then
                        If afCloseArray(lTemp) >= afBandBottom(lTemp) Then
                            If (afCloseArray(lTemp - 1) < afBandBottom(lTemp - 1) OrElse (lTemp < afBandBottom.Length AndAlso afLowArray(lTemp) < afBandBottom(lTemp))) Then
                                oSignals.AddSignal(enuSignals.enuSignalsLong, lTemp)
                            End If

                        End If
                    End If
                End If
            Else
                'Current period is a Short period.
                If (lTemp - anPivotBar(lTemp) > nPivotSense) Then
                    'Current period is a Short mid-channel period.
                    If lTemp < afBandTop.Length Then
                        ' This mirrors the long test against the upper band: the close is at or
                        ' below it, after either a previous close above it or a high poking
                        ' through it.
                        If (afCloseArray(lTemp) <= afBandTop(lTemp)) Then
                            If (afCloseArray(lTemp - 1) > afBandTop(lTemp - 1) OrElse (lTemp < afBandTop.Length AndAlso afHighArray(lTemp) > afBandTop(lTemp))) Then
                                oSignals.AddSignal(enuSignals.enuSignalsShort, lTemp)
                            End If

                        End If
                    End If
                End If
            End If

            ' Aged pivots colour the centre line with slot 0 and the bands with slot 1, and
            ' younger pivots use slot 2 for both. The centre line takes anLineColorTop and both
            ' bands take anLineColorBottom.
            If bPlot Then
                If (lTemp - anPivotBar(lTemp)) > nPivotSense Then
                    'Current period is a solid Long or Short period.
                    anLineColorTop(lTemp) = manLineColor(0)
                    anLineColorBottom(lTemp) = manLineColor(1)
                Else
                    'Current period is a dotted or short period.
                    anLineColorTop(lTemp) = manLineColor(2)
                    anLineColorBottom(lTemp) = manLineColor(2)
                End If
                ' With no symbol set, lines are drawn in segments that end at each direction
                ' change; with a symbol set, drawing waits until after the loop.
                If msSymbol Is Nothing OrElse msSymbol.Length = 0 Then
                    'Price onto itself.

                    If abMajorPivotUp(lTemp) <> abMajorPivotUp(lTemp - 1) Then
                        'Market is flipping.   Plot the current line segment.
                        oPlot.PlotPriceIndicatorWithColors(lStartPlot, lTemp - 1, afCentralPrice, anLineColorTop, manLineStyle(0), manLineWidth(0))
                        oPlot.PlotPriceIndicatorWithColors(lStartPlot, lTemp - 1, afBandTop, anLineColorBottom, manLineStyle(1), manLineWidth(1))
                        oPlot.PlotPriceIndicatorWithColors(lStartPlot, lTemp - 1, afBandBottom, anLineColorBottom, manLineStyle(1), manLineWidth(1))

                        ' The next segment opens at the flip bar, so a flip at bar 120 closes the
                        ' segment lStartPlot..119 and opens one at 120.
                        lStartPlot = lTemp
                    Else
                        ' This closes the last open segment; CreatePlot passes nEndRec = NumRec -
                        ' 1, so it is reached on the final record.
                        If lTemp = nEndRec Then
                            'Market is not flipping and this is the end of plotting.   Print the line segment.
                            oPlot.PlotPriceIndicatorWithColors(lStartPlot, lTemp, afCentralPrice, anLineColorTop, manLineStyle(0), manLineWidth(0))
                            oPlot.PlotPriceIndicatorWithColors(lStartPlot, lTemp, afBandTop, anLineColorBottom, manLineStyle(1), manLineWidth(1))
                            oPlot.PlotPriceIndicatorWithColors(lStartPlot, lTemp, afBandBottom, anLineColorBottom, manLineStyle(1), manLineWidth(1))
                        End If
                    End If
                End If
            End If
        Next lTemp

        ' In the symbol case lStartPlot never advances from 0, so each line is drawn in one call
        ' across all records.
        If bPlot AndAlso msSymbol IsNot Nothing AndAlso msSymbol.Length > 0 Then
            oPlot.PlotPriceIndicatorWithColors(lStartPlot, oDP.NumRec - 1, afCentralPrice, anLineColorTop, manLineStyle(0), manLineWidth(0))
            oPlot.PlotPriceIndicatorWithColors(lStartPlot, oDP.NumRec - 1, afBandTop, anLineColorBottom, manLineStyle(1), manLineWidth(1))
            oPlot.PlotPriceIndicatorWithColors(lStartPlot, oDP.NumRec - 1, afBandBottom, anLineColorBottom, manLineStyle(1), manLineWidth(1))
        End If

    End Sub
End Class

''' <summary>
''' Single-line version: signals bounce off the centre line itself, with no bands and two
''' parameters.
''' </summary>
Public Class CIntrinsicTrendSysTrendLineBounce
    Inherits CSystemBase

    Public Sub New()


        Const cstrDescription As String = " "
        Dim astrDisplayOptions() As String = {"Long Line", "Short Line", "Inactive"}
        Dim acolColors() As Color = {Color.Green, Color.Red, Color.Gray}
        Dim alsLineStyle() As enuLineStyle = {0, 0, 0}
        Dim anLineWidth() As Short = {1, 1, 1}
        Dim astrParameterNames() As String = {"Major Pivot Sense", "Warmup"}
        ' Slot 0 goes to the indicator and slot 1 becomes nPivotSense in RunSignals.
        Dim aptParameterTypes() As enuParamType = {0, enuParamType.enuParamTypeInteger}
        Dim afDefaultParameterValues() As Single = {5.0#, 50.0#}

        Dim afMinParam() As Single = {0.0#, 0.0#}
        Dim afMaxParam() As Single = {10.0#, 100.0#}
        Dim afParamStep() As Single = {0.0#, 0.0#}
        Dim afDelayStartVal() As Single = {10.0#, 100}
        Dim afDelayStepVal() As Single = {1.0#, 1.0#}
        Dim abParamChecked() As Boolean = {False, False}

        MyBase.InitializeSystem(enuSystemClass.enuSystemClassTrend)
        MyBase.InitializeDescription("Intrinsic Trend Line Bounce", "IT-B", cstrDescription)
        MyBase.InitializeDisplaySettings(3, astrDisplayOptions, acolColors, alsLineStyle, anLineWidth)
        MyBase.InitializeParameters(2, astrParameterNames, aptParameterTypes, afDefaultParameterValues)
        MyBase.InitializeParameterDisplaySettings(afMinParam, afMaxParam)
        MyBase.InitializeOptimization(afParamStep, afDelayStartVal, afDelayStepVal, abParamChecked)
    End Sub
    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
        'Create signals and plot.
        RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)

    End Sub

    Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
        'Create signals only, no plot.

        RunSignals(nStartRec, nEndRec, oDP, oSignals, oIndicators, Nothing, False)
    End Sub
    ''' <summary>
    ''' This also returns the first maximum, for example 10 when given {10, 100}.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer
        Return CType(afMaxParam(0), Integer)
    End Function
    Private Sub RunSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean)
        Dim afTrendLine() As Single = Nothing, afATR() As Single = Nothing
        Dim anPivotBar() As Integer = Nothing
        Dim abMajorPivotUp() As Boolean = Nothing
        Dim afCloseArray() As Single, afLowArray() As Single, afHighArray() As Single

        Dim anLineColor(oDP.NumRec - 1) As Integer
        Dim nPivotSense As Integer, lStartPlot As Integer

        ' A bandwidth of 0.0 and Nothing for both band outputs request only the centre line, which
        ' afTrendLine receives.
        If CIntrinsicTrendBase.CalculateIndicator(oDP, oIndicators, ParameterValue(0), 0.0, afTrendLine, Nothing, Nothing, abMajorPivotUp, anPivotBar, afATR) = False Then Exit Sub

        nPivotSense = CInt(ParameterValue(1))
        afHighArray = oDP.ArrHigh() : afLowArray = oDP.ArrLow() : afCloseArray = oDP.ArrClose()

        'Create signals and plot.
        lStartPlot = 0
        ' Starting at 1 keeps the lTemp - 1 reads in range.
        For lTemp As Integer = Math.Max(1, nStartRec) To nEndRec

            If abMajorPivotUp(lTemp) Then
                'Current period is a Long period.
                If (lTemp - anPivotBar(lTemp)) > nPivotSense Then
                    'Current period is a Long mid-channel period.
                    If lTemp < afTrendLine.Length Then
                        ' These are the same entry tests as in the band system, with the trend
                        ' line standing in for both bands.
                        If afCloseArray(lTemp) >= afTrendLine(lTemp) Then
                            If (afCloseArray(lTemp - 1) < afTrendLine(lTemp - 1) OrElse (lTemp < afTrendLine.Length AndAlso afLowArray(lTemp) < afTrendLine(lTemp))) Then
                                oSignals.AddSignal(enuSignals.enuSignalsLong, lTemp)
                            End If

                        End If
                    End If
                End If
            Else
                'Current period is a Short period.
                If (lTemp - anPivotBar(lTemp) > nPivotSense) Then
                    'Current period is a Short mid-channel period.
                    If lTemp < afTrendLine.Length Then
                        If (afCloseArray(lTemp) <= afTrendLine(lTemp)) Then
                            If (afCloseArray(lTemp - 1) > afTrendLine(lTemp - 1) OrElse (lTemp < afTrendLine.Length AndAlso afHighArray(lTemp) > afTrendLine(lTemp))) Then
                                oSignals.AddSignal(enuSignals.enuSignalsShort, lTemp)
                            End If

                        End If
                    End If
                End If
            End If
            If bPlot = True Then
                ' IIf evaluates both colours and returns Object, and assigning that to Integer
                ' depends on Option Strict Off; up bars get slot 0 and all other bars get slot 1.
                anLineColor(lTemp) = IIf(abMajorPivotUp(lTemp), manLineColor(0), manLineColor(1))
                If msSymbol Is Nothing OrElse msSymbol.Length = 0 Then
                    'We are plotting the indicator
                    If abMajorPivotUp(lTemp) <> abMajorPivotUp(lTemp - 1) Then
                        oPlot.PlotPriceIndicatorWithColors(lStartPlot, lTemp - 1, afTrendLine, anLineColor, manLineStyle(0), manLineWidth(0))

                        lStartPlot = lTemp
                    ElseIf (lTemp = oDP.NumRec - 1) Then
                        ' This segment ends at NumRec - 1 rather than nEndRec, and in the plotting
                        ' path these are the same record.
                        oPlot.PlotPriceIndicatorWithColors(lStartPlot, lTemp, afTrendLine, anLineColor, manLineStyle(0), manLineWidth(0))
                    End If
                End If
            End If
        Next lTemp

        ' lStartPlot is still 0 here, so the whole line is drawn in one call.
        If bPlot AndAlso msSymbol IsNot Nothing AndAlso msSymbol.Length > 0 Then
            oPlot.PlotPriceIndicatorWithColors(lStartPlot, oDP.NumRec - 1, afTrendLine, anLineColor, manLineStyle(0), manLineWidth(0))
        End If

    End Sub
End Class
