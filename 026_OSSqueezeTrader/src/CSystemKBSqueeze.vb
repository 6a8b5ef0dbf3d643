' Builds the KB squeeze trading system on top of CKBSqueeze. RunSignals copies all seven
' parameters and six series styles into a fresh indicator, calls KBSqueeze for the bands and the
' recentred momentum, and scans the bars for a change of band state. A long or short entry is
' added on the bar where that state switches on, chosen by the sign of the momentum. CreatePlot
' runs the scan over all bars and lets the indicator draw, while CreateSignals runs it over the
' requested range without drawing.
Imports System.Drawing
Imports EldeLin

Public Class CSystemKBSqueeze
    Inherits CSystemBase

    Public Sub New()
        Dim sSource As String = "KB Squeeze System"

        Dim serChartNames() As String = {"Squeeze On", "Squeeze Off", "MomPosRising", "MomPosDeclining", "MomNegRising", "MomNegDeclining"}
        Dim serColors() As Color = {Color.Red, Color.Green, Color.Turquoise, Color.Blue, Color.Yellow, Color.Red}
        Dim serLineStyles() As enuLineStyle = {enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid}
        Dim serLineWidths() As Short = {1, 1, 1, 1, 1, 1}

        Dim sParamNames() As String = {"BB Periods", "BB Width", "KC Periods", "KC ATR Periods", "KC Width", "Momentum Periods", "Momentum SMA"}
        Dim nParamTypes() As enuParamType = {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger}
        Dim serParmDefaults() As Single = {20.0, 2.0, 20.0, 10.0, 2.0, 20.0, 1.0}
        Dim serMinParms() As Single = {2.0, 0.0, 2.0, 2.0, 0.0, 2.0, 1.0}
        Dim serMaxParms() As Single = {100.0, 10.0, 100.0, 100.0, 10.0, 100.0, 100.0}
        Dim serParmSteps() As Single = {2.0, 0.0, 2.0, 2.0, 0.0, 2.0, 1.0}
        Dim serOptimizeStarts() As Single = {100.0, 10.0, 100.0, 100.0, 10.0, 100.0, 100.0}
        Dim serOptimizeEnds() As Single = {10.0, 1.0, 10.0, 10.0, 1.0, 10.0, 10.0}
        Dim anOptimizeParmSteps() As Boolean = {False, False, False, False, False, False, False}

        Call MyBase.InitializeSystem(enuSystemClass.enuSystemClassTrend)
        Call MyBase.InitializeDescription("KBSqueeze", "SQZ-KB", sSource)
        Call MyBase.InitializeDisplaySettings(serChartNames.Length, serChartNames, serColors, serLineStyles, serLineWidths)
        Call MyBase.InitializeParameters(sParamNames.Length, sParamNames, nParamTypes, serParmDefaults)
        Call MyBase.InitializeParameterDisplaySettings(serMinParms, serMaxParms)
        Call MyBase.InitializeOptimization(serParmSteps, serOptimizeStarts, serOptimizeEnds, anOptimizeParmSteps)

    End Sub

    ''' <summary>
    ''' Returns the largest single period parameter rather than a sum, so with the defaults it is
    ''' 20.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        Return Math.Max(ParameterValue(0), Math.Max(Math.Max(ParameterValue(2), ParameterValue(3)), Math.Max(ParameterValue(5), ParameterValue(6))))
    End Function

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
        Call RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)
    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
        Call RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)
    End Sub

    Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean)
        Dim oKBSqueeze As New CKBSqueeze
        Dim afClose() As Single, i As Integer, bSqueeze As Boolean, bPrevSqueeze As Boolean
        Dim afBolUp() As Single, afBolDown() As Single, afKCUp() As Single, afKCDown() As Single, afMomentum() As Single

        With oKBSqueeze
            .ParameterValue(0) = ParameterValue(0)
            .ParameterValue(1) = ParameterValue(1)
            .ParameterValue(2) = ParameterValue(2)
            .ParameterValue(3) = ParameterValue(3)
            .ParameterValue(4) = ParameterValue(4)
            .ParameterValue(5) = ParameterValue(5)
            .ParameterValue(6) = ParameterValue(6)
            ' The loop bound 5 covers the six display series registered in both constructors,
            ' whose order matches the colour indices that KBSqueeze reads.
            For i = 0 To 5
                .ArrLineStyle(i) = ArrLineStyle(i)
                .ArrLineColor(i) = ArrLineColor(i)
                .ArrLineWidth(i) = ArrLineWidth(i)
            Next i
        End With
        ' afMomentum receives the indicator's recentred series, so the sign test below compares
        ' against 0 rather than 100.
        If oKBSqueeze.KBSqueeze(oDP, oIndicators, afBolUp, afBolDown, afKCUp, afKCDown, afMomentum, oPlot, bPlot) = False Then Exit Sub

        afClose = oDP.ArrClose

        For i = Math.Max(WarmupPeriod(Nothing), lStartRec) To lEndRec
            ' bSqueeze is the exact negation of the test CKBSqueeze uses for colour index 0. It is
            ' therefore True on the bars whose dot gets index 1, where the Bollinger Band is at or
            ' outside the Keltner Channel on both sides.
            bSqueeze = (afBolUp(i) >= afKCUp(i) And afBolDown(i) <= afKCDown(i))
            ' Only the bar where bSqueeze turns True adds a signal. bPrevSqueeze starts False, so
            ' a first scanned bar that is already in that state fires too. A momentum of exactly 0
            ' gives a short.
            If bSqueeze AndAlso Not bPrevSqueeze Then
                If afMomentum(i) > 0.0 Then
                    Call oSignals.AddSignalToPlot(enuSignals.enuSignalsLong, i, afClose(i), enuPCDChartZone.enuChartZonePricePlot)
                Else
                    Call oSignals.AddSignalToPlot(enuSignals.enuSignalsShort, i, afClose(i), enuPCDChartZone.enuChartZonePricePlot)
                End If
            End If
            bPrevSqueeze = bSqueeze
        Next i

    End Sub

End Class
