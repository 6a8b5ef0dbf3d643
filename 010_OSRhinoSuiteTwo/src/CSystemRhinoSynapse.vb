' Sets up the Rhino Synapse trading system with the Synapse and Filter lines, four parameters and
' a warm-up equal to Period. The parameters are the indicator's Period, Predict and Bandwidth plus
' a Trigger value. CreateSignals and CreatePlot both hand the whole record range to RunSignals;
' only the plot object and the plotting flag differ between them.
Option Explicit On
Imports EldeLin

Partial Public Class CSystemRhinoSynapse
    Inherits [CSystemBase]


    '*******************************************************************************
    Public Sub New()
        Dim sDescription As String = "Rhino Synapse"

        ' Parallel display arrays indexed alike: 0 Synapse, 1 Filter.
        Dim sPlotArray(1) As String
        Dim aePlotColor(1) As Color
        Dim aePlotTextureStyle(1) As enuLineStyle
        Dim anPlotWidth(1) As Short
        sPlotArray(0) = "Synapse"
        sPlotArray(1) = "Filter"

        aePlotColor(0) = System.Drawing.Color.Blue
        aePlotColor(1) = System.Drawing.Color.Red
        aePlotTextureStyle(0) = enuLineStyle.enuLineStyleSolid
        aePlotTextureStyle(1) = enuLineStyle.enuLineStyleSolid
        anPlotWidth(0) = 1
        anPlotWidth(1) = 1

        ' Parameter arrays indexed 0 Period, 1 Predict, 2 Bandwidth, 3 Trigger. The first three
        ' match CRhinoSynapse's defaults and ranges. Trigger is a float from 0 to 1 with a default
        ' of 0.2.
        Dim sParmArray(3) As String
        Dim aeParmType(3) As enuParamType
        Dim afParmDefault(3) As Single
        Dim afParmMin(3) As Single
        Dim afParmMax(3) As Single
        Dim afParmOptMin(3) As Single
        Dim afParmOptMax(3) As Single
        Dim afParmNumOptSteps(3) As Single
        sParmArray(0) = "Period"
        sParmArray(1) = "Predict"
        sParmArray(2) = "Bandwidth"
        sParmArray(3) = "Trigger"
        aeParmType(0) = enuParamType.enuParamTypePeriod
        aeParmType(1) = enuParamType.enuParamTypePeriod
        aeParmType(2) = enuParamType.enuParamTypeFloat
        aeParmType(3) = enuParamType.enuParamTypeFloat
        afParmDefault(0) = 20
        afParmDefault(1) = 10
        afParmDefault(2) = 0.25
        afParmDefault(3) = 0.2
        afParmMin(0) = 2
        afParmMin(1) = 2
        afParmMin(2) = 0.1
        afParmMin(3) = 0
        afParmMax(0) = 100
        afParmMax(1) = 100
        afParmMax(2) = 1
        afParmMax(3) = 1
        afParmOptMin(0) = 2
        afParmOptMin(1) = 2
        afParmOptMin(2) = 0.1
        afParmOptMin(3) = 0
        afParmOptMax(0) = 100
        afParmOptMax(1) = 100
        afParmOptMax(2) = 1
        afParmOptMax(3) = 1
        afParmNumOptSteps(0) = 5
        afParmNumOptSteps(1) = 5
        afParmNumOptSteps(2) = 0.1
        afParmNumOptSteps(3) = 0.1
        ' All False, because Boolean arrays start False, so no parameter is marked fixed.
        Dim abFixedParm(3) As Boolean

        Call InitializeSystem(enuSystemClass.enuSystemClassOscillator)
        Call InitializeDescription("Rhino Synapse", "RhinoSynapse", sDescription)
        Call InitializeDisplaySettings(sPlotArray.Length, sPlotArray, aePlotColor, aePlotTextureStyle, anPlotWidth)
        Call InitializeParameters(sParmArray.Length, sParmArray, aeParmType, afParmDefault)
        Call InitializeParameterDisplaySettings(afParmMin, afParmMax)
        Call InitializeOptimization(afParmOptMin, afParmOptMax, afParmNumOptSteps, abFixedParm)
    End Sub

    '*******************************************************************************
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        Dim nWarmupPeriod As Integer

        ' Based on Period alone, so the default of 20 gives 20 bars. Predict, Bandwidth and
        ' Trigger do not change it.
        nWarmupPeriod = CInt(ParameterValue(0))
        Return (nWarmupPeriod)
    End Function

    '*******************************************************************************
    Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, _
                                ByVal oDP As CNSDPBase, _
                                ByVal oSignals As CSignalsBase, _
                                ByVal oIndicators As CIndicatorLibBase)
        ' Always covers all records from 0 to NumRec - 1, regardless of nStartRec and nEndRec, without
        ' plotting.
        RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, Nothing, False)
    End Sub

    '*******************************************************************************
    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, _
                                ByVal oSignals As CSignalsBase, _
                                ByVal oIndicators As CIndicatorLibBase, _
                                ByVal oPlot As CSystemPlotBase)
        ' Uses the same full range as CreateSignals, but passes the plot object and turns plotting
        ' on.
        RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)
    End Sub

End Class
