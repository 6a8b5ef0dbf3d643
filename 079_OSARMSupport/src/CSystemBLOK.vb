' Generates long or short signals on bars whose body is both a large share of the bar's range and
' larger than the recent average body. CreateSignals runs the shared RunSignals over the requested
' range without drawing, and CreatePlot runs it over every record and then draws the signals.
' Parameter 0 is the minimum body-to-range ratio and parameter 1 the averaging period, which
' WarmupPeriod also returns.
Option Strict On
Option Explicit On

Imports EldeLin

Public Class CSystemBLOK
    Inherits CSystemBase

    Sub New()
        MyBase.New()

        'Descriptions
        Const sDESCRIPTION As String = "This system fires on block bars."

        InitializeSystem(enuSystemClass.enuSystemClassPattern)
        InitializeDescription("Block System", _
            "BLOK", sDESCRIPTION)

        'Parameters.
        Dim asParamName() As String = {"Body Size", "Bars back"}
        Dim anParamType() As enuParamType = {enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeInteger}
        Dim afParamDefaultValue() As Single = {0.75, 5}
        Dim afManParamStepValue() As Single = {0, 1}
        Dim afManParamMaxValue() As Single = {10, 50}

        InitializeParameters( _
            2, asParamName, anParamType, afParamDefaultValue)
        InitializeParameterDisplaySettings(afManParamStepValue, afManParamMaxValue)

        Dim afOptimizeStartValue() As Single = {0, 1}
        Dim afOptimizeStopValue() As Single = {10, 50}
        Dim afOptimizeStepValue() As Single = {0.1, 1}
        Dim abOptimizeCurrValue() As Boolean = {False, False}
        InitializeOptimization( _
            afOptimizeStartValue, afOptimizeStopValue, afOptimizeStepValue, abOptimizeCurrValue)
    End Sub

    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        Return CInt(afMaxParm(1))
    End Function

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
                ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)

        RunSignals( _
              lStartRec, lEndRec, oSignals, oDP, oIndicators, Nothing, False, ParameterValue(0), CInt(ParameterValue(1)))
    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, _
                ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
        RunSignals(0, oDP.NumRec - 1, oSignals, oDP, oIndicators, oPlot, True, ParameterValue(0), CInt(ParameterValue(1)))
    End Sub

    Private Shared Sub RunSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, _
        ByVal oSignals As CSignalsBase, _
        ByVal oDP As CNSDPBase, _
        ByVal oIndicators As CIndicatorLibBase, _
        ByVal oPlot As IOTSystemPlot, ByVal bPlot As Boolean, ByVal fBodySize As Single, ByVal nPeriod As Integer)

        ' A negative start or a reversed range adds no signals.
        If nEndRec < nStartRec Or nStartRec < 0 Then Exit Sub

        Dim afClose() As Single = oDP.ArrClose
        Dim afOpen() As Single = oDP.ArrOpen
        Dim afHigh() As Single = oDP.ArrHigh
        Dim afLow() As Single = oDP.ArrLow
        ' Both work arrays span every record so they can be indexed by record number; bars outside
        ' the range stay 0.
        Dim afBody(oDP.NumRec - 1) As Single
        Dim afAvgBody(oDP.NumRec - 1) As Single

        For lRec As Integer = nStartRec To nEndRec
            afBody(lRec) = Math.Abs(afClose(lRec) - afOpen(lRec))
            ' The average is recomputed on every bar after that bar's body is stored, so only
            ' bodies up to lRec are filled when afAvgBody(lRec) is read. A False return skips
            ' signals for that bar.
            If oIndicators.indSimpleMovAvg(nStartRec, oDP.NumRec, afBody, nPeriod, afAvgBody) Then

                ' For example, open 10, close 11, high 11.2 and low 9.9 with Body Size 0.75: the
                ' body of 1 is at least 0.75*1.3 = 0.975, so a long fires if the average body is
                ' under 1. The short test mirrors this for down bars.
                If afClose(lRec) - afOpen(lRec) >= fBodySize * (afHigh(lRec) - afLow(lRec)) And _
                    afClose(lRec) - afOpen(lRec) > afAvgBody(lRec) Then
                    oSignals.AddSignal(enuSignals.enuSignalsLong, lRec)
                ElseIf afOpen(lRec) - afClose(lRec) >= fBodySize * (afHigh(lRec) - afLow(lRec)) And _
                    afOpen(lRec) - afClose(lRec) > afAvgBody(lRec) Then
                    oSignals.AddSignal(enuSignals.enuSignalsShort, lRec)
                End If
            End If
        Next lRec

        If bPlot Then oPlot.PlotFullSignals(CType(oSignals, CSignalsExBase))
    End Sub
End Class
