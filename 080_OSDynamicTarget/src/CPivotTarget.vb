''' <summary>
''' Draws upper and lower price target lines from pivot analysis, using five parameters:
''' Sensitivity, ATR Period, Cycles, All Cycles and Target %. GetEntryFilterData makes two
''' CalculatePivotTarget calls that differ only in their boolean argument. False fills the long
''' array, shown as the upper target, and True fills the short array, shown as the lower one. Plot
''' reuses that method to draw both lines on the price chart.
''' </summary>
Public Class CPivotTarget
    Inherits EldeLin.CIndicatorBase

    Public Sub New()

        ' Long and short filters get distinct arrays here, matching bSeperateArrays = True in
        ' GetEntryFilterData.
        MyBase.SeparateArrays = True

        MyBase.InitializeIndicator(EldeLin.enuIndicatorType.enuIndicatorTypePriceBased)

        MyBase.InitializeDescription("Pivot Target Indicator", "PT", "Pivot Target Indicator")

        Dim sDisplayNames() As String = {"Upper Target", "Lower Target"}
        Dim aclrLineColor() As Drawing.Color = {Drawing.Color.Green, Drawing.Color.Red}
        Dim aeLineStyle() As EldeLin.enuLineStyle = {EldeLin.enuLineStyle.enuLineStyleSolid, EldeLin.enuLineStyle.enuLineStyleSolid}
        Dim anLineWidth() As Short = {1, 1}
        MyBase.InitializeDisplaySettings(sDisplayNames.Length, sDisplayNames, aclrLineColor, aeLineStyle, anLineWidth)

        Dim sParamNames() As String = {"Sensitivity", "ATR Period", "Cycles", "All Cycles", "Target %"}
        Dim aeParamType() As EldeLin.enuParamType = {EldeLin.enuParamType.enuParamTypeFloat, EldeLin.enuParamType.enuParamTypeInteger, EldeLin.enuParamType.enuParamTypeInteger, EldeLin.enuParamType.enuParamTypeBoolean, EldeLin.enuParamType.enuParamTypeFloat}
        ' Defaults are 1.0 sensitivity, 14 ATR bars, 5 cycles, All Cycles 1 and a 75 percent
        ' target.
        Dim afParamValue() As Single = {1.0!, 14, 5, 1, 75.0!}
        MyBase.InitializeParameters(sParamNames.Length, sParamNames, aeParamType, afParamValue)

        Dim afParamIncrement() As Single = {0.0!, 2.0!, 1.0!, 0.0!, 0.0!}
        Dim afParamMinimum() As Single = {5.0!, 100.0!, 10.0!, 1.0!, 200.0!}
        Dim afParamMaximum() As Single = {0.25!, 1.0!, 1.0!, 1.0!, 10.0!}
        Dim abParamOptimize() As Boolean = {False, False, False, False, False}
        Dim afParamStep() As Single = {0.0!, 2.0!, 1.0!, 0.0!, 0.0!}
        Dim afParamMin() As Single = {5.0!, 100.0!, 10.0!, 1.0!, 200.0!}
        MyBase.InitializeParameterDisplaySettings(afParamStep, afParamMin)
        MyBase.InitializeOptimization(afParamIncrement, afParamMinimum, afParamMaximum, abParamOptimize)


    End Sub


    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        ' Index 3, the All Cycles boolean, is not checked, so it may be zero; the other four must
        ' be strictly positive.
        If MyBase.ParameterValue(0) > 0 And MyBase.ParameterValue(1) > 0 And MyBase.ParameterValue(2) > 0 And MyBase.ParameterValue(4) > 0 Then
            Return True
        Else
            sErrorDescription = "Parameter must be greater than zero."
            Return False
        End If
    End Function

    Public Overrides Sub Plot(ByVal oDP As EldeLin.CNSDPBase, oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotExBase, ByVal oSignals As EldeLin.CVoteLineBase)
        Dim afUpperIndicator() As Single
        Dim afLowerIndicator() As Single
        Dim bSeperateArrays As Boolean

        ' Both lines are drawn only if both target calculations succeed.
        If (GetEntryFilterData(oDP, oIndicators, afUpperIndicator, afLowerIndicator, bSeperateArrays) = True) Then
            oPlot.PlotPriceIndicator(0, oDP.NumRec - 1, afUpperIndicator, manLineColor(0), LineStyle(0), LineWidth(0))
            oPlot.PlotPriceIndicator(0, oDP.NumRec - 1, afLowerIndicator, manLineColor(1), LineStyle(1), LineWidth(1))
        End If
    End Sub

    Public Overrides Function GetEntryFilterData(ByVal oDP As EldeLin.CNSDPBase, oIndicators As EldeLin.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

        Dim bReturn As Boolean

        bReturn = CalculatePivotTarget(MyBase.ParameterValue(0), MyBase.ParameterValue(1), MyBase.ParameterValue(2), MyBase.ParameterValue(3), MyBase.ParameterValue(4), oDP, False, afLongIndicator, Nothing)
        ' The plain And still runs the second calculation when the first fails, and the result is
        ' True only when both succeed.
        bReturn = bReturn And CalculatePivotTarget(MyBase.ParameterValue(0), MyBase.ParameterValue(1), MyBase.ParameterValue(2), MyBase.ParameterValue(3), MyBase.ParameterValue(4), oDP, True, afShortIndicator, Nothing)

        bSeperateArrays = True
        Return bReturn

    End Function

End Class
