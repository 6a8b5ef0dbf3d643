' Plots and supplies the Volume Flow Oscillator from two series that
' modVolumeSystemSignals.GetStrength computes from the bar data, with Periods and Smoothing passed
' as its lengths. Plot draws both series plus a zero line. GetEntryFilterData hands back only the
' first, unsmoothed series for signal use. Warmup and parameter checks are left to the base class.
Imports System.Drawing

Public Class CVolumeFlowOscillator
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
        sName = "Volume Flow Oscillator"
        asPlotNames = New String() {sName, _
                                    "Smoothed", _
                                    "Bands"}
        sDefaultLineColor = New Color() {Color.Blue, Color.Aqua, Color.Chocolate}
        eDefaultLineStyle = New EldeLin.enuLineStyle() {EldeLin.enuLineStyle.enuLineStyleSolid, EldeLin.enuLineStyle.enuLineStyleSolid, EldeLin.enuLineStyle.enuLineStyleDash}
        nDefaultLineWidth = New Short() {1, 1, 1}

        asParamNames = New String() {"Periods", _
                                     "Smoothing"}
        eParamTypes = New EldeLin.enuParamType() {EldeLin.enuParamType.enuParamTypeInteger, EldeLin.enuParamType.enuParamTypeInteger}
        afDefaultParamValue = New Single() {20, 10}
        ' Smoothing may be 0 while Periods must be at least 2; both values go straight to
        ' GetStrength.
        afMinParamValue = New Single() {2, 0}
        afMaxParamValue = New Single() {100, 100}
        afMinOptValue = New Single() {2, 0}
        afMaxOptValue = New Single() {100, 100}
        afStepParamValue = New Single() {1, 1}
        abOptimizeParam = New Boolean() {False, False}

        bCheckedParameterList = New Boolean() {False, False}

        InitializeIndicator(EldeLin.enuIndicatorType.enuIndicatorTypeOscillator)
        InitializeDescription(sName, "VFO", sName)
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
        Dim afVFO(oDP.NumRec - 1), afSmooth(oDP.NumRec - 1) As Single
        If Not modVolumeSystemSignals.GetStrength(oDP, oIndicators, ParameterValue(0), ParameterValue(1), afVFO, afSmooth) Then
            Exit Sub
        End If

        ' Both draws take afSmooth as their bound arrays, and PlotFullScaleAuto gets it too, so
        ' the smoothed series is the only scale data passed even where the other series is drawn.
        oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afSmooth, ArrLineColor(0), ArrLineStyle(0), ArrLineWidth(0), afSmooth, afSmooth)
        oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afVFO, ArrLineColor(1), ArrLineStyle(1), ArrLineWidth(1), afSmooth, afSmooth)
        ' Horizontal reference line at zero across every bar, in the third plot's color and width.
        ' Its style is fixed to solid here rather than read from the third plot's dashed setting.
        oPlot.PlotFullLine(0, 0, oDP.NumRec - 1, 0, ArrLineColor(2), EldeLin.enuLineStyle.enuLineStyleSolid, ArrLineWidth(2), afSmooth, afSmooth)
        oPlot.PlotFullScaleAuto(afSmooth, afSmooth)
    End Sub

    Public Overrides Function GetEntryFilterData(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        Dim afVFO(oDP.NumRec - 1), afSmooth(oDP.NumRec - 1) As Single
        ' A False from GetStrength is passed on and leaves the ByRef outputs unassigned.
        If Not modVolumeSystemSignals.GetStrength(oDP, oIndicators, ParameterValue(0), ParameterValue(1), afVFO, afSmooth) Then
            Return False
        End If
        ' Both outputs are set to the same array object, not copies, so a caller that changes one
        ' changes the other; afSmooth is computed but not returned.
        afLongIndicator = afVFO
        afShortIndicator = afVFO
        bSeperateArrays = False
        Return True
    End Function
End Class
