' Draws a CCI oscillator as a per-bar colored histogram, with a CCI line, a second CCI line
' (shorter period by default) and a colored zero line, and offers the same trend coloring as an
' entry filter. The constructor registers four integer parameters and eight plot styles, and Plot
' and SelretiaTrend depend on the order of both. Plot builds a linear-regression average and two
' CCI series, then asks SelretiaTrend for one trend code per bar and uses each code as a style
' color index. GetEntryFilterData calls the same routine and turns its codes into 1, 0 or -1 per
' bar.
Imports System.Drawing
Imports EldeLin
Public Class CSelretiaCCI : Inherits CIndicatorBase
    Public Sub New()
        ' The order of these four entries fixes the ParameterValue indexes read in Plot and
        ' SelretiaTrend: 0 CCI, 1 Trend, 2 LSMA, 3 TCCI.
        Dim sCCIParams() As String = {"CCI Periods", "Trend Periods", "LSMA Periods", "TCCI Periods"}
        Dim bsCCIParams() As Boolean = {False, False, False, False}
        Dim afCCIDefaults() As Single = {14, 5, 25, 6}
        Dim afCCIIncrements() As Single = {2, 2, 2, 2}
        Dim afCCIUpper() As Single = {100, 50, 100, 100}
        Dim afCCILower() As Single = {2, 2, 2, 2}
        Dim afCCIStepDefault() As Single = {100, 100, 100, 100}
        Dim afCCIStepMin() As Single = {10, 10, 10, 10}
        Dim aenuCCIParam() As enuParamType = {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger}
        InitializeIndicator(enuIndicatorType.enuIndicatorTypeOscillator)
        InitializeDescription("Selretia CCI", "SelretiaCCI", "Selretia CCI Charting Indicator")
        ' Plot style indexes double as trend codes. SelretiaTrend returns 2, 3, 4 or 5, which
        ' are looked up as CCI Histogram, Time Bar, CCI Up and CCI Down, so reordering this
        ' list changes the histogram colors.
        Dim sPlotStyles() As String = {"Zero-Line Up", "Zero-Line Down", "CCI Histogram", "Time Bar", "CCI Up", "CCI Down", "CCI Line", "Turbo CCI"}
        Dim aclrPlotColors() As Color = {Color.Green, Color.Red, Color.Gray, Color.Yellow, Color.Green, Color.Red, Color.Black, Color.Yellow}
        Dim anlineStyles() As enuLineStyle = {enuLineStyle.enuLineStyleDash, enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid}
        Dim anLineWidths() As Short = {2, 0, 3, 0, 0, 0, 2, 1}
        InitializeDisplaySettings(sPlotStyles.Length, sPlotStyles, aclrPlotColors, anlineStyles, anLineWidths)
        InitializeParameters(sCCIParams.Length, sCCIParams, aenuCCIParam, afCCIDefaults)
        InitializeParameterDisplaySettings(afCCIIncrements, afCCIUpper)
        InitializeOptimization(afCCILower, afCCIStepDefault, afCCIStepMin, bsCCIParams)
    End Sub
    ''' <summary>
    ''' Accepts every parameter combination: it returns True and leaves sErrorDescription unchanged,
    ''' so no extra checks run here.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        'Boolean variables used to check any input parameters 
        Dim OK As Boolean

        OK = True

        Return OK
    End Function

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
        Dim afCCI() As Single
        Dim afCCI2() As Single
        Dim afTurboCCI() As Single

        Dim afHistTop() As Single
        Dim afHistBottom() As Single

        Dim afClose() As Single
        Dim afHigh() As Single
        Dim afLow() As Single
        Dim afLSMA() As Single
        Dim asLabels() As String
        Dim afScaleValues() As Single

        Dim lLSMAPeriods As Integer
        Dim lCCIDays As Integer
        Dim lTurboCCIDays As Integer
        Dim lTrendPeriods As Integer
        Dim lCount As Integer

        Dim anHistColors() As Integer
        Dim anColorScheme() As Integer
        Dim anZeroLineColors() As Integer
        Dim afHistStart() As Single

        Dim lR As Integer
        ReDim afHistTop(oDP.NumRec - 1)
        ReDim afHistBottom(oDP.NumRec - 1)
        lR = 0
        ReDim anHistColors(oDP.NumRec - 1)
        ReDim anColorScheme(oDP.NumRec - 1)
        afClose = oDP.ArrClose
        afHigh = oDP.ArrHigh
        afLow = oDP.ArrLow
        ReDim anZeroLineColors(oDP.NumRec - 1)
        ReDim afHistStart(oDP.NumRec - 1)

        lCCIDays = ParameterValue(0)
        lTrendPeriods = ParameterValue(1)
        lLSMAPeriods = ParameterValue(2)
        lTurboCCIDays = ParameterValue(3)
        ' The LSMA period is passed as both length arguments of the regression call; if no array
        ' comes back, nothing is drawn.
        oIndicators.indLinearRegressionMovingAverage(0, oDP.NumRec, afClose, lLSMAPeriods, lLSMAPeriods, afLSMA)
        If afLSMA Is Nothing Then Exit Sub
        oIndicators.indCCI(0, oDP.NumRec, afHigh, afLow, afClose, lCCIDays, afCCI)
        oIndicators.indCCI(0, oDP.NumRec, afHigh, afLow, afClose, lTurboCCIDays, afTurboCCI)
        ' SelretiaTrend recomputes CCI with the same CCI period, so its codes line up bar for
        ' bar with afCCI.
        SelretiaTrend(oDP, oIndicators, anColorScheme)
        For lCount = 0 To oDP.NumRec - 1
            ' These per-bar bounds of -250 and 250 go to every plot call and to the scale, so all
            ' four series share one vertical range.
            afHistTop(lCount) = -250
            afHistBottom(lCount) = 250
            afHistStart(lCount) = 0
            ' SelretiaTrend never writes bar 0, so its code stays 0 and bar 0 takes the Zero-Line
            ' Up color.
            anHistColors(lCount) = manLineColor(anColorScheme(lCount))
            ' A bar still coded up (4) while CCI is below zero, or coded down (5) while CCI is
            ' above zero, falls back to the gray histogram color; CCI -30 with code 4 is drawn in
            ' style 2's color.
            If (afCCI(lCount) < 0 And anColorScheme(lCount) = 4) Or (afCCI(lCount) > 0 And anColorScheme(lCount) = 5) Then anHistColors(lCount) = manLineColor(2)
            ' The zero line takes the Zero-Line Down color when the regression average is at or
            ' above the close, otherwise Zero-Line Up.
            If afLSMA(lCount) >= oDP.Close(lCount) Then anZeroLineColors(lCount) = manLineColor(1) Else anZeroLineColors(lCount) = manLineColor(0)
        Next
        oPlot.PlotFullHistogramWithColors(0, oDP.NumRec - 1, 0, afCCI, anHistColors, LineStyle(2), LineWidth(2), afHistTop, afHistBottom) 'Note: the OSHistogram now supports an array for the Histo Heights
        oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afCCI, manLineColor(6), LineStyle(6), LineWidth(6), afHistTop, afHistBottom)
        oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afTurboCCI, manLineColor(7), LineStyle(7), LineWidth(7), afHistTop, afHistBottom)
        oPlot.PlotFullIndicatorWithColors(0, oDP.NumRec - 1, afHistStart, anZeroLineColors, LineStyle(0), LineWidth(0), afHistTop, afHistBottom)

        'format the scale:
        ReDim afScaleValues(4)
        ReDim asLabels(4)
        afScaleValues(0) = 0 : asLabels(0) = "0"
        afScaleValues(1) = 100 : asLabels(1) = "100"
        afScaleValues(2) = -100 : asLabels(2) = "-100"
        afScaleValues(3) = 200 : asLabels(3) = "200"
        afScaleValues(4) = -200 : asLabels(4) = "-200"
        oPlot.PlotFullScaleCustom(5, afScaleValues, asLabels, afHistTop, afHistBottom, False, oPlot.Palette(enuPCDPalette.enuPalGridlines))
    End Sub

    ''' <summary>
    ''' Turns trend codes into one filter series: up (4) gives 1, down (5) gives -1, and neutral (2)
    ''' or time bar (3) gives 0.
    ''' </summary>
    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        Dim anTrendColors(oDP.NumRec - 1) As Integer
        ' The return value is that of the CCI call inside SelretiaTrend.
        GetEntryFilterData = SelretiaTrend(oDP, oIndicators, anTrendColors)
        ' Bars whose code matches no case, such as bar 0 with code 0, keep the 0 that ReDim gives
        ' them.
        ReDim afLongIndicator(oDP.NumRec - 1), afShortIndicator(oDP.NumRec - 1)
        Dim lR As Integer
        For lR = 0 To oDP.NumRec - 1
            Select Case anTrendColors(lR)
                Case 2, 3
                    afLongIndicator(lR) = 0
                Case 4
                    afLongIndicator(lR) = 1
                Case 5
                    afLongIndicator(lR) = -1
            End Select
        Next lR
        ' This assignment makes both ByRef outputs refer to one array, so long and short callers
        ' read identical values; bSeperateArrays is left as passed.
        afShortIndicator = afLongIndicator
    End Function

    ''' <summary>
    ''' Writes a code for each bar from 1 on, based on how long CCI has stayed on one side of zero.
    ''' The caller must supply an array of at least NumRec elements.
    ''' </summary>
    Private Function SelretiaTrend(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef CCIHistColor() As Integer) As Boolean
        Dim Trend As Integer
        Trend = 0
        Dim afClose() As Single = oDP.ArrClose
        Dim afHigh() As Single = oDP.ArrHigh
        Dim afLow() As Single = oDP.ArrLow

        Dim lCCIDays As Integer = ParameterValue(0)
        Dim lTrendPeriods As Integer = ParameterValue(1)

        Dim afCCI() As Single
        SelretiaTrend = oIndicators.indCCI(0, oDP.NumRec, afHigh, afLow, afClose, lCCIDays, afCCI)

        For i As Integer = 0 To oDP.NumRec - 1
            If i > 0 Then
                'trend:
                If afCCI(i - 1) <= 0 And afCCI(i) > 0 Then
                    Trend = 1
                ElseIf afCCI(i) > 0 Then
                    Trend += 1
                ElseIf afCCI(i - 1) >= 0 And afCCI(i) < 0 Then
                    Trend = -1
                ElseIf afCCI(i) < 0 Then
                    Trend -= 1
                End If
                'histo color:
                If (Trend = lTrendPeriods And CCIHistColor(i - 1) <> 4) Or (Trend = -lTrendPeriods And CCIHistColor(i - 1) <> 5) Then
                    CCIHistColor(i) = 3
                ElseIf Trend > lTrendPeriods Then
                    CCIHistColor(i) = 4
                ElseIf Trend < -lTrendPeriods Then
                    CCIHistColor(i) = 5
                ElseIf CCIHistColor(i - 1) <> 3 Then
                    CCIHistColor(i) = CCIHistColor(i - 1)
                Else
                    CCIHistColor(i) = 2
                End If
            End If
        Next
    End Function
End Class
