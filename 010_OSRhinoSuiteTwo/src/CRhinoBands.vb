Option Strict Off
Option Explicit On

''' <summary>
''' Rhino Bands on the price chart. Upper Band and Lower Band are weighted averages of the highs and
''' of the lows over Slow Period; Trigger is the weighted average of the close over Fast Period.
''' The long array is where the close sits in the bands (0 on the lower band, 100 on the upper);
''' the short array is how far the trigger stands beyond a band: positive above the upper band,
''' negative below the lower band, 0 inside.
''' </summary>
Public Class CRhinoBands
    Inherits [CIndicatorBase]

    '*******************************************************************************
    Public Sub New()
        Dim sName As String = "Rhino Bands"

        Dim sIndArray(2) As String
        Dim anIndColor(2) As Color
        Dim aeIndLineStyle(2) As enuLineStyle
        Dim asmLineWidth(2) As Short
        sIndArray(0) = "Upper Band"
        sIndArray(1) = "Lower Band"
        sIndArray(2) = "Trigger"
        anIndColor(0) = Color.Green
        anIndColor(1) = Color.Red
        anIndColor(2) = Color.Blue
        aeIndLineStyle(0) = enuLineStyle.enuLineStyleSolid
        aeIndLineStyle(1) = enuLineStyle.enuLineStyleSolid
        aeIndLineStyle(2) = enuLineStyle.enuLineStyleSolid
        asmLineWidth(0) = 1
        asmLineWidth(1) = 1
        asmLineWidth(2) = 1

        ' The same parameters, order and ranges as the Rhino Bands stop, which copies its values
        ' here by position.
        Dim sParmArray() As String = {"Slow Period", "Fast Period"}
        Dim aeParmType() As enuParamType = {enuParamType.enuParamTypePeriod, enuParamType.enuParamTypePeriod}
        Dim afParmDefault() As Single = {20, 10}
        Dim afParmMin() As Single = {3, 2}
        Dim afParmMax() As Single = {200, 100}
        Dim afParmNumOptSteps() As Single = {5, 5}
        Dim abFixedParm(1) As Boolean

        SeparateArrays = True

        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypePriceEnvelope)
        Call InitializeDescription("Rhino Bands", "RhinoBands", sName)
        Call InitializeDisplaySettings(sIndArray.Length, sIndArray, anIndColor, aeIndLineStyle, asmLineWidth)
        Call InitializeParameters(sParmArray.Length, sParmArray, aeParmType, afParmDefault)
        Call InitializeParameterDisplaySettings(afParmMin, afParmMax, abFixedParm)
        Call InitializeOptimization(afParmMin, afParmMax, afParmNumOptSteps, abFixedParm)
    End Sub

    '*******************************************************************************
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        If ParameterValue(0) < 1 OrElse ParameterValue(1) < 1 Then
            sErrorDescription = "Periods must be positive numbers"
            Return False
        End If
        Return True
    End Function

    '*******************************************************************************
    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, oIndicators As CIndicatorLibBase, oPlot As CSystemPlotExBase, oSignals As CVoteLineBase)
        Dim afUpper() As Single = Nothing
        Dim afLower() As Single = Nothing
        Dim afTrigger() As Single = Nothing
        Dim nFirst As Integer = Math.Max(CInt(ParameterValue(0)), CInt(ParameterValue(1))) - 1

        If Not CalcBands(oDP, oIndicators, CInt(ParameterValue(0)), CInt(ParameterValue(1)), afUpper, afLower, afTrigger) Then Exit Sub
        Call oPlot.PlotPriceIndicator(nFirst, oDP.NumRec - 1, afUpper, manLineColor(0), manLineStyle(0), manLineWidth(0))
        Call oPlot.PlotPriceIndicator(nFirst, oDP.NumRec - 1, afLower, manLineColor(1), manLineStyle(1), manLineWidth(1))
        Call oPlot.PlotPriceIndicator(nFirst, oDP.NumRec - 1, afTrigger, manLineColor(2), manLineStyle(2), manLineWidth(2))
    End Sub

    '*******************************************************************************
    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, _
                                oIndicators As CIndicatorLibBase, _
                                ByRef afLongIndicator() As Single, _
                                ByRef afShortIndicator() As Single, _
                                ByRef bSeperateArrays As Boolean) As Boolean
        Dim afUpper() As Single = Nothing
        Dim afLower() As Single = Nothing
        Dim afTrigger() As Single = Nothing
        Dim afClose() As Single = oDP.ArrClose
        Dim n As Integer

        If Not CalcBands(oDP, oIndicators, CInt(ParameterValue(0)), CInt(ParameterValue(1)), afUpper, afLower, afTrigger) Then Return False

        ReDim afLongIndicator(oDP.NumRec - 1)
        ReDim afShortIndicator(oDP.NumRec - 1)
        ' Bars before both averages exist stay 0.
        For n = Math.Max(CInt(ParameterValue(0)), CInt(ParameterValue(1))) - 1 To oDP.NumRec - 1
            If afUpper(n) > afLower(n) Then afLongIndicator(n) = (afClose(n) - afLower(n)) / (afUpper(n) - afLower(n)) * 100
            If afTrigger(n) > afUpper(n) Then
                afShortIndicator(n) = afTrigger(n) - afUpper(n)
            ElseIf afTrigger(n) < afLower(n) Then
                afShortIndicator(n) = afTrigger(n) - afLower(n)
            End If
        Next n
        bSeperateArrays = True
        Return True
    End Function

    '*******************************************************************************
    ' The three lines over all records; each is 0 before its average has a full period.
    Friend Shared Function CalcBands(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, _
                                     ByVal nSlowPeriod As Integer, ByVal nFastPeriod As Integer, _
                                     ByRef afUpper() As Single, ByRef afLower() As Single, _
                                     ByRef afTrigger() As Single) As Boolean
        If oDP.NumRec < Math.Max(nSlowPeriod, nFastPeriod) Then Return False
        ReDim afUpper(oDP.NumRec - 1)
        ReDim afLower(oDP.NumRec - 1)
        ReDim afTrigger(oDP.NumRec - 1)
        If oIndicators.indWeightedMovAvg(0, oDP.NumRec, oDP.ArrHigh, nSlowPeriod, afUpper) = False Then Return False
        If oIndicators.indWeightedMovAvg(0, oDP.NumRec, oDP.ArrLow, nSlowPeriod, afLower) = False Then Return False
        If oIndicators.indWeightedMovAvg(0, oDP.NumRec, oDP.ArrClose, nFastPeriod, afTrigger) = False Then Return False
        Return True
    End Function

End Class
