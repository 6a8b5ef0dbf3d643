Option Explicit On

Partial Public Class CSystemRhinoSynapse

    '*******************************************************************************
    ' Filter is the cycle of the price change, so it crosses zero where price turns, and Synapse,
    ' its projection, crosses zero ahead of it. A buy is signalled where Synapse rises through
    ' Trigger times its largest |value| of the last Period bars, a sell where it falls through
    ' minus that level. Trigger 0 takes every zero cross.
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
        Dim fSwing, fLevel As Single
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
                fSwing = Math.Max(fSwing, Math.Abs(afSynapse(i)))
            Next i
            fLevel = ParameterValue(3) * fSwing
            If afSynapse(n) > fLevel AndAlso afSynapse(n - 1) <= fLevel Then
                oSignals.AddSignal(enuSignals.enuSignalsLong, n)
            ElseIf afSynapse(n) < -fLevel AndAlso afSynapse(n - 1) >= -fLevel Then
                oSignals.AddSignal(enuSignals.enuSignalsShort, n)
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
