' Detects wick bars and marks each as a long or short signal. Two float parameters, Wick
' Multiplier and Body Percentage, are passed from CreateSignals and CreatePlot into the shared
' RunSignals, which judges every bar in the range from its own open, high, low and close. A bar
' whose lower wick is at least the body times the multiplier, and whose close sits within Body
' Percentage of the range below the high, becomes a long. The mirror shape at the top becomes a
' short. Plotting draws only the collected signals.
Imports EldeLin

Public Class CSystemWIKS
    Inherits CSystemBase

    Public Sub New()
        Dim sDescr As String
        Dim asParamNames() As String
        Dim aenuParamTypes() As enuParamType
        Dim afMaxParmVals() As Single
        Dim afSysParamValue() As Single
        Dim afSysParamStep() As Single
        Dim afSysParamPrecision() As Single
        Dim afSysParamIncrement() As Single
        Dim abDecreasing() As Boolean

        sDescr = "This system fires on wick bars."

        ReDim asParamNames(1)
        asParamNames(0) = "Wick Multiplier"
        asParamNames(1) = "Body Percentage"

        ReDim aenuParamTypes(1)
        aenuParamTypes(0) = enuParamType.enuParamTypeFloat
        aenuParamTypes(1) = enuParamType.enuParamTypeFloat

        ReDim afMaxParmVals(1)
        afMaxParmVals(0) = 2.5
        afMaxParmVals(1) = 0.25

        ReDim afSysParamValue(1)
        afSysParamValue(0) = 0.5
        afSysParamValue(1) = 0.1

        ReDim afSysParamStep(1)
        afSysParamStep(0) = 20
        afSysParamStep(1) = 1.0

        ReDim afSysParamPrecision(1)
        afSysParamPrecision(0) = 0.5
        afSysParamPrecision(1) = 0.1

        ReDim afSysParamStep(1)
        afSysParamStep(0) = 20
        afSysParamStep(1) = 1.0

        ReDim afSysParamIncrement(1)
        afSysParamIncrement(0) = 0.1
        afSysParamIncrement(1) = 0.1

        ReDim abDecreasing(1)
        abDecreasing(0) = False
        abDecreasing(1) = False

        InitializeSystem(enuSystemClass.enuSystemClassPattern)

        InitializeDescription("Wick System", "WIKS", sDescr)

        ' The literal count of 2 must match the length of the parameter arrays above; no display
        ' settings are registered, and the plot shows signals only.
        InitializeParameters(2, asParamNames, aenuParamTypes, afMaxParmVals)

        InitializeParameterDisplaySettings(afSysParamValue, afSysParamStep)

        InitializeOptimization(afSysParamPrecision, afSysParamStep, afSysParamIncrement, abDecreasing)
    End Sub

    Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        ' No warmup is needed because each bar is judged only on its own prices, with no
        ' look-back.
        Return 0
    End Function

    Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
        RunSignals(lStartRec, lEndRec, oSignals, oDP, oIndicators, Nothing, False, _
                   ParameterValue(0), ParameterValue(1))
    End Sub

    Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
        RunSignals(0, (oDP.NumRec - 1), oSignals, oDP, oIndicators, oPlot, True, _
                   ParameterValue(0), ParameterValue(1))
    End Sub

    ''' <summary>
    ''' Being Shared, this routine cannot read ParameterValue, so callers pass the multiplier as
    ''' fWick and the percentage as fBody.
    ''' </summary>
    Private Shared Sub RunSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oSignals As CSignalsBase, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As IOTSystemPlot, ByVal bPlot As Boolean, ByVal fWick As Single, ByVal fBody As Single)
        Dim afClose() As Single
        Dim afHigh() As Single
        Dim afLow() As Single
        Dim afOpen() As Single
        Dim lRec As Integer

        ' Negative or reversed ranges return with no signals.
        If nStartRec < 0 Or nEndRec < 0 Then Exit Sub
        If nEndRec < nStartRec Then Exit Sub

        ' The arrays come straight from the data provider and are indexed by record number, so
        ' nEndRec must lie within them.
        afClose = oDP.ArrClose
        afOpen = oDP.ArrOpen
        afHigh = oDP.ArrHigh
        afLow = oDP.ArrLow

        ' Each bar is tested for a long shape first; the short test mirrors it with the upper wick
        ' and the close-to-low distance, and runs only when the long test fails, so a bar matching
        ' both yields a long.
        For lRec = nStartRec To nEndRec
            ' Example up bar: open 10, close 11, low 9, high 11.1, fWick 0.5 and fBody 0.1 give a
            ' wick of 1 >= 0.5, and high minus close is 0.1 <= range 2.1 * 0.1 = 0.21, so the bar
            ' is a long. A down bar measures its wick as close minus low. When open equals close,
            ' the close must be below the high and the full range is compared with high minus
            ' close times fWick.
            If (afClose(lRec) > afOpen(lRec) And (afOpen(lRec) - afLow(lRec)) >= ((afClose(lRec) - afOpen(lRec)) * fWick) And (afHigh(lRec) - afClose(lRec)) <= ((afHigh(lRec) - afLow(lRec)) * fBody)) Or _
               (afClose(lRec) < afOpen(lRec) And (afClose(lRec) - afLow(lRec)) >= ((afOpen(lRec) - afClose(lRec)) * fWick) And (afHigh(lRec) - afClose(lRec)) <= ((afHigh(lRec) - afLow(lRec)) * fBody)) Or _
               (afClose(lRec) = afOpen(lRec) And afClose(lRec) <> afHigh(lRec) And (afHigh(lRec) - afLow(lRec)) >= ((afHigh(lRec) - afClose(lRec)) * fWick) And (afHigh(lRec) - afClose(lRec)) <= ((afHigh(lRec) - afLow(lRec)) * fBody)) Then
                'fire buy signal
                oSignals.AddSignal(enuSignals.enuSignalsLong, lRec)
            ElseIf (afClose(lRec) < afOpen(lRec) And (afHigh(lRec) - afOpen(lRec)) >= ((afOpen(lRec) - afClose(lRec)) * fWick) And (afClose(lRec) - afLow(lRec)) <= ((afHigh(lRec) - afLow(lRec)) * fBody)) Or _
                   (afClose(lRec) > afOpen(lRec) And (afHigh(lRec) - afClose(lRec)) >= ((afClose(lRec) - afOpen(lRec)) * fWick) And (afClose(lRec) - afLow(lRec)) <= ((afHigh(lRec) - afLow(lRec)) * fBody)) Or _
                   (afClose(lRec) = afOpen(lRec) And afClose(lRec) <> afLow(lRec) And (afHigh(lRec) - afClose(lRec)) >= ((afClose(lRec) - afLow(lRec)) * fWick) And (afClose(lRec) - afLow(lRec)) <= ((afHigh(lRec) - afLow(lRec)) * fBody)) Then
                'fire sell signal
                oSignals.AddSignal(enuSignals.enuSignalsShort, lRec)
            End If
        Next

        If bPlot Then
            ' Nothing is passed for both scale arrays, so only the signals collected above are
            ' drawn.
            oPlot.PlotFullSignals(oSignals, Nothing, Nothing)
        End If
    End Sub

End Class
