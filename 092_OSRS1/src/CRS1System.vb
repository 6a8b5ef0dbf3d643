' Defines a trend system with no parameters or plot lines. CreatePlot covers every bar and
' CreateSignals covers the requested range, and both pass a fixed 30 periods to RunSignals.
' RunSignals computes a trend intensity index of the closes with settings 60 and 30. It then scans
' each bar whose value and previous value are both defined, adding an exit signal at high,
' non-falling readings and a short signal at low, non-rising readings. WarmupPeriod reports the
' same 91-bar offset that RunSignals skips when the range starts at bar 0.
Imports EldeLin

Public Class CRS1System
    Inherits CSystemBase

    Public Sub New()

        Call MyBase.New()


        ' The system is registered in the trend class.
        Call InitializeSystem(enuSystemClass.enuSystemClassTrend)


        '--- PC user-defined code here
        Dim asSystemHelp As String = "The sample system generates signals, if the price is above/below the moving average, after consecutive up/down bars."


        Call InitializeDescription("RS1 System", "RS1", asSystemHelp)


        'display settings
        Dim asPlot() As String = New String() {}
        Dim anPlotColor() As System.Drawing.Color = New System.Drawing.Color() {}
        Dim anPlotStyle() As enuLineStyle = New enuLineStyle() {}
        Dim anPlotWidth() As Int16 = New Int16() {}

        ' Zero plot lines and empty arrays, since the system draws no indicator of its own.
        Call InitializeDisplaySettings(0, asPlot, anPlotColor, anPlotStyle, anPlotWidth)


        'parameter settings
        Dim asParamNames() As String = New String() {}
        Dim anParamTypes() As enuParamType = New enuParamType() {}
        Dim afParam() As Single = New Single() {}


        ' No user parameters, so the period and thresholds in RunSignals are fixed in code.
        Call InitializeParameters(0, asParamNames, anParamTypes, afParam)


        Dim afParamDef() As Single = New Single() {}
        Dim afParamInc() As Single = New Single() {}

        Call InitializeParameterDisplaySettings(afParamDef, afParamInc)


        Dim afParamM() As Single = New Single() {}
        Dim afParamX() As Single = New Single() {}
        Dim afParamS() As Single = New Single() {}
        Dim abParamI() As Boolean = New Boolean() {} '- determines whether the parameter is integer

        Call InitializeOptimization(afParamM, afParamX, afParamS, abParamI)
    End Sub


    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
        ' Covers every record, from 0 to NumRec - 1, with plotting enabled.
        Call RunSignals(0, oDP.NumRec - 1, 30, oDP, oSignals, oIndicators, oPlot, True, manLineColor, manLineStyle, manLineWidth)
    End Sub


    Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
        ' Covers only the requested range, with no plot object.
        Call RunSignals(nStartRec, nEndRec, 30, oDP, oSignals, oIndicators, Nothing, False, manLineColor, manLineStyle, manLineWidth)
    End Sub

    ''' <summary>
    ''' Returns 91 whatever afMaxParam holds.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer
        Return 60 + 30 + 1

    End Function

    Private Shared Sub RunSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal nPeriods As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean, ByVal anColor() As Integer, ByVal anStyle() As enuLineStyle, ByVal anWidth() As Short)
        Dim afIndicator() As Single = Nothing
        ' The count is inclusive, so records 0 to 99 give 100.
        Dim nArraySize As Integer = nEndRec - nStartRec + 1
        Dim i As Integer
        Dim nValidBegin As Integer

        ' If the index calculation fails, the method returns without adding any signal.
        If Not oIndicators.indTrendIntensityIndex(nStartRec, nArraySize, oDP.ArrClose, 60, 30, afIndicator) Then
            Return
        End If
        ' The index has its first value 60 + nPeriods bars after nStartRec; the first checked bar
        ' is the one after it, so both bars compared hold values (with nStartRec 0 and 30 periods, 91).
        nValidBegin = nStartRec + 60 + nPeriods + 1
        ' Math.Max keeps i - 1 from going below 0.
        For i = Math.Max(nValidBegin, 1) To nEndRec
            'long signals
            If afIndicator(i) > 80 And afIndicator(i) >= afIndicator(i - 1) Then
                Call oSignals.AddSignal(enuSignals.enuSignalsExit, i)
                'short signals
            ElseIf afIndicator(i) < 20 And afIndicator(i) <= afIndicator(i - 1) Then
                Call oSignals.AddSignal(enuSignals.enuSignalsShort, i)
            End If
        Next i

    End Sub

End Class
