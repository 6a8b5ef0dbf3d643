' Computes a volume-weighted MACD: the volume-weighted average of closes over Short Periods minus
' the one over Long Periods. Both averages come from one CVolWeightedMA instance, run twice with a
' different Periods value each time. GetEntryFilterData builds that difference, and Plot reuses
' it, splitting each bar at zero before drawing. ValidParameters requires both periods to be at
' least one and the short period to be strictly below the long one.
Imports System.Drawing

Public Class CVolWeightedMACD
    Inherits EldeLin.CIndicatorBase

    Public Sub New()

        'DECLARE SETTINGS ARRAYS
        Dim abOptimizeParam() As Boolean
        Dim afMaxParamValue(), afMinParamValue(), afStepParamValue(), afMaxOptValue(), afMinOptValue(), afDefaultParamValue() As Single
        Dim sDefaultLineColor() As Color
        Dim eDefaultLineStyle() As EldeLin.enuLineStyle
        Dim nDefaultLineWidth() As Short
        Dim eParamTypes() As EldeLin.enuParamType
        Dim asPlotNames(), asParamNames() As String

        Dim sName As String = "Volume Weighted MACD"
        asPlotNames = New String() {sName}
        sDefaultLineColor = New Color() {Color.Orange}
        eDefaultLineStyle = New EldeLin.enuLineStyle() {EldeLin.enuLineStyle.enuLineStyleSolid}
        nDefaultLineWidth = New Short() {1}

        asParamNames = New String() {"Short Periods", "Long Periods"}
        eParamTypes = New EldeLin.enuParamType() {EldeLin.enuParamType.enuParamTypeInteger, EldeLin.enuParamType.enuParamTypeInteger}
        afDefaultParamValue = New Single() {14, 21}
        afMinParamValue = New Single() {1, 2}
        afMaxParamValue = New Single() {250, 250}
        afMinOptValue = New Single() {1, 2}
        afMaxOptValue = New Single() {250, 250}
        afStepParamValue = New Single() {10, 10}
        abOptimizeParam = New Boolean() {False, False}

        SeparateArrays = False

        InitializeIndicator(EldeLin.enuIndicatorType.enuIndicatorTypeZeroBased)
        InitializeDescription(sName, "VWMACD", sName)

        InitializeDisplaySettings(asPlotNames.Length, asPlotNames, sDefaultLineColor, eDefaultLineStyle, nDefaultLineWidth)
        InitializeParameters(asParamNames.Length, asParamNames, eParamTypes, afDefaultParamValue)
        InitializeParameterDisplaySettings(afMinParamValue, afMaxParamValue)
        InitializeOptimization(afMinOptValue, afMaxOptValue, afStepParamValue, abOptimizeParam)
    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        If ParameterValue(0) < 1 Then
            sErrorDescription = "Short Periods must be a positive number."
            Return False
        ElseIf ParameterValue(1) < 1 Then
            sErrorDescription = "Long Periods must be a positive number."
            Return False
        ElseIf ParameterValue(0) >= ParameterValue(1) Then
            sErrorDescription = "Long Periods must be greater than Short Periods."
            Return False
        End If
        Return True
    End Function

    Public Overrides Sub Plot(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotExBase, ByVal oSignals As EldeLin.CVoteLineBase)
        Dim bSeperateArrays As Boolean
        Dim afVWMACD(oDP.NumRec - 1) As Single
        Dim afVWMACDShort(oDP.NumRec - 1) As Single
        Dim afVWMACDNeg(oDP.NumRec - 1), afVWMACDPos(oDP.NumRec - 1) As Single

        ' The arrays sized above are replaced, because GetEntryFilterData redims its ByRef
        ' outputs. Only afVWMACD is drawn, since the short copy holds the same values.
        If Not GetEntryFilterData(oDP, oIndicators, afVWMACD, afVWMACDShort, bSeperateArrays) Then
            Exit Sub
        End If
        ' Split each value at zero: 0.7 gives Pos 0.7 and Neg 0, and -0.4 gives Pos 0 and Neg
        ' -0.4, so every Pos is at least zero and every Neg at most zero.
        For nIndex As Integer = 0 To oDP.NumRec - 1
            afVWMACDPos(nIndex) = Math.Max(0, afVWMACD(nIndex))
            afVWMACDNeg(nIndex) = Math.Min(0, afVWMACD(nIndex))
        Next

        oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afVWMACD, ArrLineColor(0), ArrLineStyle(0), ArrLineWidth(0), afVWMACDNeg, afVWMACDPos)
        oPlot.PlotFullScaleAuto(afVWMACDNeg, afVWMACDPos)
    End Sub

    Public Overrides Function GetEntryFilterData(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        Dim afMA(oDP.NumRec - 1), afSigMA(oDP.NumRec - 1) As Single
        Dim bCalculated As Boolean
        Dim oIndicator As EldeLin.CIndicatorBase = New CVolWeightedMA

        'GET DATA
        oIndicator.ParameterValue(0) = ParameterValue(0)
        ' afMA is passed as both outputs; CVolWeightedMA redims one of them and assigns it to the
        ' other, so afMA ends up holding the average. bCalculated is never read. A False result,
        ' for example when Periods exceeds the record count, ends the whole calculation.
        If Not oIndicator.GetEntryFilterData(oDP, oIndicators, afMA, afMA, bCalculated) Then
            Return False
        End If
        oIndicator.ParameterValue(0) = ParameterValue(1)
        If Not oIndicator.GetEntryFilterData(oDP, oIndicators, afSigMA, afSigMA, bCalculated) Then
            Return False
        End If

        'CALC DIFFERENCE BETWEEN TWO MOVING AVERAGES
        ReDim afLongIndicator(oDP.NumRec - 1)
        ReDim afShortIndicator(oDP.NumRec - 1)

        ' Before a window fills, indVWMA writes the average of all bars so far, so early
        ' differences compare expanding averages. With the defaults, a bar where the 14-period
        ' average is 101.2 and the 21-period one is 100.5 gives 0.7.
        For nIndex As Integer = 0 To oDP.NumRec - 1
            afLongIndicator(nIndex) = afMA(nIndex) - afSigMA(nIndex)
            afShortIndicator(nIndex) = afLongIndicator(nIndex)
        Next
        bSeperateArrays = False
        Return True
    End Function

End Class
