' Sets up the Rhino Bands trading system with three plotted lines (upper band, lower band and
' trigger), three parameters, and a warm-up equal to the Slow Period. Signal creation and plotting
' share one routine, RunSignals. Both entry points call it over the full record range and differ
' only in the plot object they pass and whether plotting is on.
Option Explicit On
Imports EldeLin

Partial Public Class CSystemRhinoBands
    Inherits [CSystemBase]

    '*******************************************************************************
    Public Sub New()
        Dim sDescription As String = "Rhino Bands"

        ' Parallel display arrays indexed alike: 0 Upper Band, 1 Lower Band, 2 Trigger.
        Dim sPlotArray(2) As String
        Dim aePlotColor(2) As Color
        Dim aePlotTextureStyle(2) As enuLineStyle
        Dim anPlotWidth(2) As Short
        sPlotArray(0) = "Upper Band"
        sPlotArray(1) = "Lower Band"
        sPlotArray(2) = "Trigger"

        aePlotColor(0) = System.Drawing.Color.Green
        aePlotColor(1) = System.Drawing.Color.Red
        aePlotColor(2) = System.Drawing.Color.Blue
        aePlotTextureStyle(0) = enuLineStyle.enuLineStyleSolid
        aePlotTextureStyle(1) = enuLineStyle.enuLineStyleSolid
        aePlotTextureStyle(2) = enuLineStyle.enuLineStyleSolid
        anPlotWidth(0) = 1
        anPlotWidth(1) = 1
        anPlotWidth(2) = 1

        Dim sParmArray(2) As String
        Dim aeParmType(2) As enuParamType
        Dim afParmDefault(2) As Single
        Dim afParmMin(2) As Single
        Dim afParmMax(2) As Single
        Dim afParmOptMin(2) As Single
        Dim afParmOptMax(2) As Single
        Dim afParmNumOptSteps(2) As Single

        ' Parameter arrays indexed 0 Slow Period, 1 Fast Period, 2 Strength. Strength is an
        ' integer limited to 1 through 19. abFixedParm stays all False, because Boolean arrays
        ' start False.
        sParmArray(0) = "Slow Period"
        sParmArray(1) = "Fast Period"
        sParmArray(2) = "Strength"
        aeParmType(0) = enuParamType.enuParamTypePeriod
        aeParmType(1) = enuParamType.enuParamTypePeriod
        aeParmType(2) = enuParamType.enuParamTypeInteger
        afParmDefault(0) = 20
        afParmDefault(1) = 10
        afParmDefault(2) = 7
        afParmMin(0) = 3
        afParmMin(1) = 2
        afParmMin(2) = 1
        afParmMax(0) = 200
        afParmMax(1) = 100
        afParmMax(2) = 19
        afParmOptMin(0) = 3
        afParmOptMin(1) = 2
        afParmOptMin(2) = 1
        afParmOptMax(0) = 200
        afParmOptMax(1) = 100
        afParmOptMax(2) = 19
        afParmNumOptSteps(0) = 5
        afParmNumOptSteps(1) = 5
        afParmNumOptSteps(2) = 1

        Dim abFixedParm(2) As Boolean

        Call InitializeSystem(enuSystemClass.enuSystemClassMovingAverage)
        Call InitializeDescription("Rhino Bands", "RhinoBands", sDescription)
        Call InitializeDisplaySettings(sPlotArray.Length, sPlotArray, aePlotColor, aePlotTextureStyle, anPlotWidth)
        Call InitializeParameters(sParmArray.Length, sParmArray, aeParmType, afParmDefault)
        Call InitializeParameterDisplaySettings(afParmMin, afParmMax)
        Call InitializeOptimization(afParmOptMin, afParmOptMax, afParmNumOptSteps, abFixedParm)
    End Sub

    '*******************************************************************************
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        Dim nWarmupPeriod As Integer

        ' Based on the current Slow Period alone, not on afMaxParm; the default Slow Period of 20
        ' gives 20 bars.
        nWarmupPeriod = CInt(ParameterValue(0))
        Return (nWarmupPeriod)
    End Function

    '*******************************************************************************
    Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, _
                                ByVal oDP As CNSDPBase, _
                                ByVal oSignals As CSignalsBase, _
                                ByVal oIndicators As CIndicatorLibBase)
        ' Always runs over every record from 0 to NumRec - 1, whatever start and end records are
        ' passed, with no plot object and plotting off.
        RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, Nothing, False)
    End Sub

    '*******************************************************************************
    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, _
                                ByVal oSignals As CSignalsBase, _
                                ByVal oIndicators As CIndicatorLibBase, _
                                ByVal oPlot As CSystemPlotBase)
        ' Uses the same full range as CreateSignals but passes the plot object and turns plotting
        ' on, so every plot request runs the whole routine again.
        RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)
    End Sub

End Class
