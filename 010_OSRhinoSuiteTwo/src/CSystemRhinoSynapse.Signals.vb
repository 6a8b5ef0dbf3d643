Option Explicit On

Partial Public Class CSystemRhinoSynapse

    '*******************************************************************************
    ' The Synapse line leads the Filter cycle. A buy is signalled where Synapse crosses above
    ' Filter while Filter sits in the low part of its swing, below -Trigger times the largest
    ' |Filter| of the last Period bars; a sell where it crosses below while Filter is above
    ' Trigger times that swing. Trigger 0 takes every cross.
    Private Sub RunSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, _
                           ByVal oDP As CNSDPBase, _
                           ByVal oSignals As CSignalsBase, _
                           ByVal oIndicators As CIndicatorLibBase, _
                           ByVal oPlot As CSystemPlotBase, _
                           ByVal bPlot As Boolean)
        Dim oSynapse As New CRhinoSynapse()
        Dim afSynapse() As Single = Nothing
        Dim afFilter() As Single = Nothing
        Dim afMin() As Single
        Dim afMax() As Single
        Dim fSwing As Single
        Dim n, i As Integer
        Dim nPeriod As Integer = CInt(ParameterValue(0))
        ' The indicator's lines start after Period and after Predict * 3 bars; one more bar is
        ' needed for the cross.
        Dim nFirst As Integer = Math.Max(nStartRec, Math.Max(Math.Max(2, nPeriod), CInt(ParameterValue(1)) * 3 + 1) + 1)

        If nFirst > nEndRec Then Exit Sub
        For i = 0 To 2
            oSynapse.ParameterValue(i) = ParameterValue(i)
        Next i
        If Not oSynapse.CalcIndicatorValue(oDP, oIndicators, False, Nothing, afSynapse, afFilter) Then Exit Sub

        For n = nFirst To nEndRec
            fSwing = 0
            For i = Math.Max(0, n - nPeriod + 1) To n
                fSwing = Math.Max(fSwing, Math.Abs(afFilter(i)))
            Next i
            If afSynapse(n) > afFilter(n) AndAlso afSynapse(n - 1) <= afFilter(n - 1) Then
                If afFilter(n) <= -ParameterValue(3) * fSwing Then oSignals.AddSignal(enuSignals.enuSignalsLong, n)
            ElseIf afSynapse(n) < afFilter(n) AndAlso afSynapse(n - 1) >= afFilter(n - 1) Then
                If afFilter(n) >= ParameterValue(3) * fSwing Then oSignals.AddSignal(enuSignals.enuSignalsShort, n)
            End If
        Next n

        If bPlot Then
            ReDim afMin(nEndRec)
            ReDim afMax(nEndRec)
            For n = 0 To nEndRec
                afMin(n) = Math.Min(afSynapse(n), afFilter(n))
                afMax(n) = Math.Max(afSynapse(n), afFilter(n))
            Next n
            Call oPlot.PlotFullIndicator(nFirst, nEndRec, afSynapse, manLineColor(0), manLineStyle(0), manLineWidth(0), afMin, afMax)
            Call oPlot.PlotFullIndicator(nFirst, nEndRec, afFilter, manLineColor(1), manLineStyle(1), manLineWidth(1), afMin, afMax)
            Call oPlot.PlotFullScaleAuto(afMin, afMax)
        End If
    End Sub

End Class
