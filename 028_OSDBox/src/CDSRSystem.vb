' Implements a Darvas box breakout system. The constructor registers text, three plot lines and
' four optimizable parameters with the base class. Signal creation and plotting both go through
' RunSignals. RunSignals gets per-bar box tops and bottoms from indDarvas and adds long or short
' signals when price crosses a box edge. When plotting, it also draws the box and optional warning
' lines.
#Region "Imports"
Imports System.Drawing
Imports System.Math
Imports EldeLin

#End Region

Public Class CDSRSystem
    Inherits CSystemBase

    ' Constructor - Sets up all the system description data.
    Public Sub New()
        MyBase.New()
        Dim strDarvasDesc As String = "The Darvas breakout system generates signals when the price " + _
                                       "closes above the top of the box or below the bottom of the box. " + _
                                       "The high first method is used to calculate the box."

        Const cNumPlots As Integer = 3
        Dim astrPlotNames() As String = {"Darvas", "Warning Line Top", "Warning Line Bottom"}
        Dim acolPlotColors() As System.Drawing.Color = {Color.DarkGoldenrod, Color.Green, Color.Red}
        Dim alinePlotStyle() As enuLineStyle = {enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleDash, enuLineStyle.enuLineStyleDash}

        Const cNumParams As Integer = 4
        Dim astrParamNames() As String = {"Close Above", "Close Below", "Top Based Box Confirms", "Warning Line Percent"}
        Dim atypParamTypes() As enuParamType = {enuParamType.enuParamTypeBoolean, enuParamType.enuParamTypeBoolean, _
                                                enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger}
        ' Defaults turn both close-based breakout tests on, require three confirmations and
        ' disable warning lines, since 0 fails the 0 < x < 100 test in RunSignals; the warning
        ' percent is also inactive for optimization.
        Dim afDarvasParmValue() As Single = {1, 1, 3, 0}
        Dim afDarvasMin() As Single = {0, 0, 3, 0}
        Dim afDarvasMax() As Single = {1, 1, 10, 100}
        Dim afDarvasStep() As Single = {1, 1, 1, 1}
        Dim abDarvasActive() As Boolean = {True, True, True, False}


        Call InitializeSystem(enuSystemClass.enuSystemClassTrend)
        Call InitializeDescription("Darvas Support/Resistance Breakout System", "DSR-B", strDarvasDesc)
        Call InitializeDisplaySettings(cNumPlots, astrPlotNames, acolPlotColors, alinePlotStyle, Nothing)
        Call InitializeParameters(cNumParams, astrParamNames, atypParamTypes, afDarvasParmValue)
        Call InitializeOptimization(afDarvasMin, afDarvasMax, afDarvasStep, abDarvasActive)
    End Sub

    Public Overrides ReadOnly Property AdvisorText() As String
        Get
            AdvisorText = "Darvas Breakout (Classic)"
        End Get
    End Property
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        WarmupPeriod = 1
    End Function
    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
        Call RunSignals(lStartRec, lEndRec, oDP, oSignals, Nothing, False)
    End Sub
    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
        ' Plotting always spans the whole data set from record 0.
        Call RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oPlot, True)
    End Sub
    Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As IOTSignals, _
                           ByVal oPlot As IOTSystemPlot, ByVal bPlot As Boolean)
        Dim bCloseAbove As Boolean, bCloseBelow As Boolean
        ' Boolean parameters are stored as Single, so any nonzero value selects close-based tests;
        ' 0 selects high/low tests.
        bCloseAbove = (mafParamValue(0) <> 0)
        bCloseBelow = (mafParamValue(1) <> 0)

        ' An end index of 0 or 1, a negative start or an inverted range produces neither signals
        ' nor plot.
        If lEndRec <= 1 Then
            Exit Sub
        ElseIf lStartRec < 0 Then
            Exit Sub
        ElseIf lEndRec < lStartRec Then
            Exit Sub
        End If

        Dim lRecCount As Integer
        lRecCount = lEndRec - lStartRec + 1

        Dim afDarvasTops() As Single, afDarvasBottoms() As Single, alTopIndexes() As Integer, abCompleteBox() As Boolean
        ' indDarvas returns False when it fills nothing; its arrays are indexed by absolute record
        ' number up to lEndRec.
        If Not indDarvas(oDP, lStartRec, lRecCount, bCloseAbove, bCloseBelow, CShort(mafParamValue(2)), _
                                        afDarvasTops, afDarvasBottoms, alTopIndexes, abCompleteBox) Then
            Exit Sub
        End If

        ' Each test below compares a bar with its predecessor, so starting one bar later keeps
        ' lIndex - 1 inside the filled range.
        lStartRec += 1  ' Since it works only with complete boxes

        ' Store locally for speed
        Dim afHigh() As Single, afLow() As Single, afClose() As Single
        afHigh = oDP.ArrHigh
        afLow = oDP.ArrLow
        afClose = oDP.ArrClose

        Dim lIndex As Integer
        For lIndex = lStartRec To lEndRec
            ' A signal needs a crossing, not just a position above the top. Example: top 50 on
            ' both bars and closes 49.5 then 50.2 fire a long; the next close at 50.4 does not,
            ' because the previous close was already above. Long is tested first, so it wins on a
            ' bar that crosses both edges.
            If (bCloseAbove AndAlso (afClose(lIndex - 1) <= afDarvasTops(lIndex - 1)) AndAlso (afClose(lIndex) > afDarvasTops(lIndex))) OrElse _
               (Not bCloseAbove AndAlso (afHigh(lIndex - 1) <= afDarvasTops(lIndex - 1)) AndAlso (afHigh(lIndex) > afDarvasTops(lIndex))) Then
                Call oSignals.AddSignal(enuSignals.enuSignalsLong, lIndex)
            ElseIf (bCloseBelow AndAlso (afClose(lIndex - 1) >= afDarvasBottoms(lIndex - 1)) AndAlso (afClose(lIndex) < afDarvasBottoms(lIndex))) OrElse _
                   (Not bCloseBelow AndAlso (afLow(lIndex - 1) >= afDarvasBottoms(lIndex - 1)) AndAlso (afLow(lIndex) < afDarvasBottoms(lIndex))) Then
                Call oSignals.AddSignal(enuSignals.enuSignalsShort, lIndex)
            End If
        Next

        If bPlot Then
            ' Update StartRec to plot from
            For lIndex = lStartRec To lEndRec
                ' Box edges stay 0 until indDarvas finds its first box, so plotting starts at the
                ' first bar where both are positive.
                If afDarvasTops(lIndex) > 0 And afDarvasBottoms(lIndex) > 0 Then
                    lStartRec = lIndex
                    Exit For
                End If
            Next

            ' Top and bottom share the first plot line's color, style and width.
            oPlot.PlotPriceIndicator(lStartRec, lEndRec, afDarvasTops, manLineColor(0), manLineStyle(0), manLineWidth(0))
            oPlot.PlotPriceIndicator(lStartRec, lEndRec, afDarvasBottoms, manLineColor(0), manLineStyle(0), manLineWidth(0))

            If mafParamValue(3) > 0 And mafParamValue(3) < 100 Then
                Dim afWarningTop() As Single, afWarningBottom() As Single

                ReDim afWarningTop(afDarvasTops.GetUpperBound(0)), afWarningBottom(afDarvasBottoms.GetUpperBound(0))
                For lIndex = lStartRec To lEndRec
                    ' Warning lines move inward by the percentage of box height; top 110, bottom
                    ' 100 at 20% gives 108 and 102.
                    afWarningTop(lIndex) = afDarvasTops(lIndex) - (afDarvasTops(lIndex) - afDarvasBottoms(lIndex)) * (mafParamValue(3) / 100)
                    afWarningBottom(lIndex) = afDarvasBottoms(lIndex) + (afDarvasTops(lIndex) - afDarvasBottoms(lIndex)) * (mafParamValue(3) / 100)
                Next

                oPlot.PlotPriceIndicator(lStartRec, lEndRec, afWarningTop, manLineColor(1), manLineStyle(1), manLineWidth(1))
                oPlot.PlotPriceIndicator(lStartRec, lEndRec, afWarningBottom, manLineColor(2), manLineStyle(2), manLineWidth(2))
            End If ' plot warning line
        End If ' Plot boxes
    End Sub
End Class
