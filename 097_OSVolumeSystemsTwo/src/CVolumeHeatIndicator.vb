' Colors a volume histogram bar by bar from the first series returned by
' modVolumeSystemSignals.GetStrength. Plot and GetEntryFilterData both divide that series by
' Bandwidth and clamp the result to -1 through 1, from index Periods onward. Plot turns the
' clamped value into a color through GetColor, while GetEntryFilterData returns the clamped values
' themselves. Contrast sets the grey level GetColor uses at zero strength.
Imports System.Drawing

Public Class CVolumeHeatIndicator
    Inherits EldeLin.CIndicatorBase

    Public Sub New()

        'DECLARE SETTINGS ARRAYS
        Dim abOptimizeParam(), bCheckedParameterList() As Boolean
        Dim afMaxParamValue(), afMinParamValue(), afStepParamValue(), afMaxOptValue(), afMinOptValue(), afDefaultParamValue() As Single
        Dim sDefaultLineColor() As Color
        Dim eDefaultLineStyle() As EldeLin.enuLineStyle
        Dim nDefaultLineWidth() As Short
        Dim eParamTypes() As EldeLin.enuParamType
        Dim asPlotNames(), asParamNames() As String

        Dim sName As String
        sName = "Volume Heat Indicator"
        asPlotNames = New String() {sName}
        sDefaultLineColor = New Color() {Color.Black}
        eDefaultLineStyle = New EldeLin.enuLineStyle() {EldeLin.enuLineStyle.enuLineStyleSolid}
        nDefaultLineWidth = New Short() {1}

        asParamNames = New String() {"Periods", "Smoothing", "Bandwidth", "Contrast"}
        eParamTypes = New EldeLin.enuParamType() {EldeLin.enuParamType.enuParamTypeInteger, EldeLin.enuParamType.enuParamTypeInteger, EldeLin.enuParamType.enuParamTypeFloat, EldeLin.enuParamType.enuParamTypeInteger}
        afDefaultParamValue = New Single() {20, 10, 2, 64}
        ' The 0.1 minimum keeps the Bandwidth divisor above zero within the configured range, and
        ' Contrast stays in 0 to 255 so GetColor's channels do too.
        afMinParamValue = New Single() {2, 0, 0.1, 0}
        afMaxParamValue = New Single() {100, 100, 5, 255}
        afMinOptValue = New Single() {2, 0, 0.1, 0}
        afMaxOptValue = New Single() {100, 100, 5, 255}
        afStepParamValue = New Single() {1, 1, 0.1, 1}
        abOptimizeParam = New Boolean() {False, False, False, False}

        bCheckedParameterList = New Boolean() {False, False, False, False}

        InitializeIndicator(EldeLin.enuIndicatorType.enuIndicatorTypeVolumeBased)
        InitializeDescription(sName, "VHI", sName)
        InitializeDisplaySettings(asPlotNames.Length, asPlotNames, sDefaultLineColor, eDefaultLineStyle, nDefaultLineWidth)
        InitializeParameters(asParamNames.Length, asParamNames, eParamTypes, afDefaultParamValue)
        InitializeParameterDisplaySettings(afMinParamValue, afMaxParamValue, bCheckedParameterList)
        InitializeOptimization(afMinOptValue, afMaxOptValue, afStepParamValue, abOptimizeParam)
    End Sub

    Public Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer
        Return MyBase.WarmupPeriod(afMaxParam)
    End Function

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        Return MyBase.ValidParameters(sErrorDescription)
    End Function

    Public Overrides Sub Plot(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotExBase, ByVal oSignals As EldeLin.CVoteLineBase)
        Dim anColors(oDP.NumRec - 1), nIndex As Integer
        Dim fTemp As Single
        Dim afPrice(oDP.NumRec - 1), afVFO(oDP.NumRec - 1) As Single
        ' afPrice receives GetStrength's first series, the one CVolumeFlowOscillator returns for
        ' signals; the smoothed second series is filled but unused here.
        If Not modVolumeSystemSignals.GetStrength(oDP, oIndicators, ParameterValue(0), ParameterValue(1), afPrice, afVFO) Then
            Exit Sub
        End If

        ' Bars before index Periods keep color 0. With Bandwidth 2, a value of 3.0 becomes 1.5 and
        ' is clamped to 1, while -0.8 becomes -0.4.
        For nIndex = ParameterValue(0) To oDP.NumRec - 1
            fTemp = afPrice(nIndex) / ParameterValue(2)
            If fTemp > 1 Then
                fTemp = 1
            End If
            If fTemp < -1 Then
                fTemp = -1
            End If
            anColors(nIndex) = GetColor(fTemp)
        Next

        ' Bar heights are the volumes with per-bar colors; volume is also the only data passed for
        ' bounds and scaling.
        oPlot.PlotFullHistogramWithColors(0, oDP.NumRec - 1, 0, oDP.ArrVolume, anColors, ArrLineStyle(0), ArrLineWidth(0), oDP.ArrVolume, oDP.ArrVolume)
        oPlot.PlotFullScaleAuto(oDP.ArrVolume, oDP.ArrVolume)
    End Sub

    Public Overrides Function GetEntryFilterData(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        Dim nIndex As Integer
        Dim afPrice(oDP.NumRec - 1), afVFO(oDP.NumRec - 1) As Single
        If Not modVolumeSystemSignals.GetStrength(oDP, oIndicators, ParameterValue(0), ParameterValue(1), afPrice, afVFO) Then
            Return False
        End If

        ' Same scaling and clamping as Plot. Values before index Periods are returned exactly as
        ' GetStrength wrote them.
        For nIndex = ParameterValue(0) To oDP.NumRec - 1
            afPrice(nIndex) = afPrice(nIndex) / ParameterValue(2)
            If afPrice(nIndex) > 1 Then
                afPrice(nIndex) = 1
            End If
            If afPrice(nIndex) < -1 Then
                afPrice(nIndex) = -1
            End If
        Next

        afLongIndicator = afPrice
        afShortIndicator = afPrice
        bSeperateArrays = False
        Return True
    End Function

    ''' <summary>
    ''' Maps a strength from -1 to 1 to an opaque color, with c as Contrast. At 0 the color is grey
    ''' (c,c,c); positive values move toward pure green (0,255,0) and negative values toward pure
    ''' blue (0,0,255). With c = 64 and strength 0.5, red and blue are 32 and green is 0.5*191+64,
    ''' about 160.
    ''' </summary>
    Public Function GetColor(ByVal fStrength As Single) As Integer
        Dim colors As Color
        If fStrength > 0 Then
            colors = Color.FromArgb(255, ParameterValue(3) * (1 - fStrength), fStrength * (255 - ParameterValue(3)) + ParameterValue(3), ParameterValue(3) * (1 - fStrength))
        Else
            ' With strength -0.5 and c = 64, red and green are 32 and blue is (64-255)*-0.5+64,
            ' about 160. A strength outside -1 to 1 can push a channel below 0 or above 255, which
            ' Color.FromArgb rejects, so both callers clamp first.
            colors = Color.FromArgb(255, ParameterValue(3) * (fStrength + 1), ParameterValue(3) * (fStrength + 1), (ParameterValue(3) - 255) * fStrength + ParameterValue(3))
        End If
        Return colors.ToArgb
    End Function

End Class
