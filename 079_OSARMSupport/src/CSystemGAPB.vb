' Signals breakouts after price gaps whose size lies between the Min and Max Gap Size multiples of
' the ATR. Short signals are checked first, and a long is considered only when no short fires on
' that bar. CreateSignals scans the requested range without drawing, and CreatePlot scans all
' records and draws the result. WarmupPeriod returns the largest ATR period being tried.
Option Strict On
Option Explicit On

Imports EldeLin

Public Class CSystemGAPB
    Inherits CSystemBase

    Sub New()
        MyBase.New()

        'Descriptions
        Const sDESCRIPTION As String = "This system fires on breakouts from gaps of Min to Max Gap Size times the ATR."

        InitializeSystem(enuSystemClass.enuSystemClassPattern)
        InitializeDescription("Gap Breakout (ARM3R5)", _
             "GAP-A", sDESCRIPTION)

        'Parameters.
        Dim asParamName() As String = {"Min Gap Size", "Max Gap Size", "ATR Periods"}
        Dim anParamType() As enuParamType = {enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeInteger}
        Dim afParamDefaultValue() As Single = {1.5, 8, 8}
        Dim afManParamStepValue() As Single = {0.1, 0.5, 1}
        Dim afManParamMaxValue() As Single = {8, 15, 50}

        InitializeParameters( _
            3, asParamName, anParamType, afParamDefaultValue)
        InitializeParameterDisplaySettings(afManParamStepValue, afManParamMaxValue)

        Dim afOptimizeStartValue() As Single = {0.1, 0.5, 1}
        Dim afOptimizeStopValue() As Single = {8, 15, 50}
        Dim afOptimizeStepValue() As Single = {0.1, 0.5, 1}
        Dim abOptimizeCurrValue() As Boolean = {False, False, False}
        InitializeOptimization( _
            afOptimizeStartValue, afOptimizeStopValue, afOptimizeStepValue, abOptimizeCurrValue)
    End Sub

    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        Return CInt(afMaxParm(2))
    End Function

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
                ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)

        RunSignals( _
              lStartRec, lEndRec, oSignals, oDP, oIndicators, Nothing, False, _
              ParameterValue(0), ParameterValue(1), CInt(ParameterValue(2)))
    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, _
                ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
        RunSignals(0, oDP.NumRec - 1, oSignals, oDP, oIndicators, oPlot, True, ParameterValue(0), ParameterValue(1), CInt(ParameterValue(2)))
    End Sub

    Private Shared Sub RunSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, _
        ByVal oSignals As CSignalsBase, _
        ByVal oDP As CNSDPBase, _
        ByVal oIndicators As CIndicatorLibBase, _
        ByVal oPlot As IOTSystemPlot, ByVal bPlot As Boolean, ByVal fMinGap As Single, ByVal fMaxGap As Single, ByVal nPeriod As Integer)

        ' A reversed range adds nothing.
        If nEndRec < nStartRec Then Exit Sub

        Dim afClose() As Single = oDP.ArrClose
        Dim afOpen() As Single = oDP.ArrOpen
        Dim afHigh() As Single = oDP.ArrHigh
        Dim afLow() As Single = oDP.ArrLow

        ' The scan starts no earlier than record 3 because the third case looks back to lRec - 3.
        For lRec As Integer = Math.Max(3, nStartRec) To nEndRec
            ' And binds tighter than Or, so a short fires on any of three cases. In the first,
            ' this bar gaps down and closes below its open. In the second, the previous bar gapped
            ' down and this close is below that bar's low. In the third, the bar two back gapped
            ' down and this close is below its low. All cases use the ATR at lRec. Each (gap >=
            ' Min) < (gap >= Max) pair is True only when the first is True and the second False,
            ' because VB orders False above True. For example, with ATR 2, Min 1.5 and Max 8, a
            ' prior low of 100 and an open of 96 qualify.
            If afOpen(lRec) <= afLow(lRec - 1) - fMinGap * oDP.ATREx(lRec, nPeriod) And afClose(lRec) < afOpen(lRec) And _
                (afOpen(lRec) <= afLow(lRec - 1) - fMinGap * oDP.ATREx(lRec, nPeriod)) < (afOpen(lRec) <= afLow(lRec - 1) - fMaxGap * oDP.ATREx(lRec, nPeriod)) Or _
                afClose(lRec) < afLow(lRec - 1) And afOpen(lRec - 1) <= afLow(lRec - 2) - fMinGap * oDP.ATREx(lRec, nPeriod) And _
                (afOpen(lRec - 1) <= afLow(lRec - 2) - fMinGap * oDP.ATREx(lRec, nPeriod)) < (afOpen(lRec - 1) <= afLow(lRec - 2) - fMaxGap * oDP.ATREx(lRec, nPeriod)) Or _
                afClose(lRec) < afLow(lRec - 2) And afOpen(lRec - 2) <= afLow(lRec - 3) - fMinGap * oDP.ATREx(lRec, nPeriod) And _
                (afOpen(lRec - 2) <= afLow(lRec - 3) - fMinGap * oDP.ATREx(lRec, nPeriod)) < (afOpen(lRec - 2) <= afLow(lRec - 3) - fMaxGap * oDP.ATREx(lRec, nPeriod)) Then
                oSignals.AddSignal(enuSignals.enuSignalsShort, lRec)
            ElseIf afOpen(lRec) >= afHigh(lRec - 1) + fMinGap * oDP.ATREx(lRec, nPeriod) And afClose(lRec) > afOpen(lRec) And _
                (afOpen(lRec) >= afHigh(lRec - 1) + fMinGap * oDP.ATREx(lRec, nPeriod)) < (afOpen(lRec) >= afHigh(lRec - 1) + fMaxGap * oDP.ATREx(lRec, nPeriod)) Or _
                afClose(lRec) > afHigh(lRec - 1) And afOpen(lRec - 1) >= afHigh(lRec - 2) + fMinGap * oDP.ATREx(lRec, nPeriod) And _
                (afOpen(lRec - 1) >= afHigh(lRec - 2) + fMinGap * oDP.ATREx(lRec, nPeriod)) < (afOpen(lRec - 1) >= afHigh(lRec - 2) + fMaxGap * oDP.ATREx(lRec, nPeriod)) Or _
                afClose(lRec) > afHigh(lRec - 2) And afOpen(lRec - 2) >= afHigh(lRec - 3) + fMinGap * oDP.ATREx(lRec, nPeriod) And _
                (afOpen(lRec - 2) >= afHigh(lRec - 3) + fMinGap * oDP.ATREx(lRec, nPeriod)) < (afOpen(lRec - 2) >= afHigh(lRec - 3) + fMaxGap * oDP.ATREx(lRec, nPeriod)) Then
                ' The long side mirrors this with gaps up above the prior high in the same band,
                ' and a close above the open, above the previous bar's high, or above the high of
                ' the bar two back.
                oSignals.AddSignal(enuSignals.enuSignalsLong, lRec)
            End If
        Next lRec

        If bPlot Then oPlot.PlotFullSignals(CType(oSignals, CSignalsExBase))
    End Sub
End Class
