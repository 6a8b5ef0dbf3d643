' Builds two forward-shifted cloud boundaries from price ranges and plots them on the price chart.
' GetEntryFilterData creates a CConversionLine and a CBaseLine and copies this indicator's first
' two parameters into them. It averages their outputs into the long array, then re-runs the same
' CBaseLine with the Span B periods to fill the short array, with both arrays moved forward by
' Lead Shift bars. Plot calls GetEntryFilterData and draws both arrays over the shifted index
' range. ValidParameters enforces the lower bounds 1, 2, 2 and 0 on the four parameters.
Imports System.Drawing
Imports EldeLin

Public Class CIchiCloud
    Inherits CIndicatorBase

    Public Sub New()
        Dim sDescription As String = "Ichi Cloud"
        Dim asPlotDataSeries() As String = {"Leading Span A", "Leading Span B", "Light Cloud", "Dark Cloud"}
        Dim anPlotType() As enuLineStyle = {enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid, _
                                            enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid}
        Dim anPlotWidth() As Short = {1, 1, 1, 1}
        Dim acSeriesColor() As Color = {Color.Green, Color.Red, Color.LightGreen, Color.PaleVioletRed}

        ' Parameter positions are fixed (0 Conversion Periods, 1 Base Periods, 2 Span B Periods, 3
        ' Lead Shift), and the other methods read the parameters by these indices.
        Dim asInpName() As String = {"Conversion Periods", "Base Periods", "Span B Periods", "Lead Shift"}
        Dim afInpDefault() As Single = {9, 26, 52, 26}
        Dim anInpType() As enuParamType = {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger}

        ' Used for Optimization
        Dim afMinimum() As Single = {1, 2, 2, 0}
        Dim afMaximum() As Single = {100, 100, 100, 100}
        Dim afOptStart() As Single = {1, 2, 2, 0}
        Dim afOptStop() As Single = {100, 100, 100, 100}
        Dim afStep() As Single = {1, 1, 1, 1}
        Dim abSelected() As Boolean = {False, False, False, False}

        Call MakeCloud()

        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypePriceBased)

        Call InitializeDescription("Ichi Cloud", "IC", sDescription)

        Call InitializeDisplaySettings(asPlotDataSeries.Length, asPlotDataSeries, acSeriesColor, _
                                       anPlotType, anPlotWidth)

        Call InitializeParameters(4, asInpName, anInpType, afInpDefault)

        Call InitializeParameterDisplaySettings(afMinimum, afMaximum)

        Call InitializeOptimization(afOptStart, afOptStop, afStep, abSelected)
    End Sub
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        If ParameterValue(0) < 1 Then
            sErrorDescription = "Invalid Conversion Periods."
            Return False
        End If

        If ParameterValue(1) < 2 Then
            sErrorDescription = "Invalid Base Periods."
            Return False
        End If

        If ParameterValue(2) < 2 Then
            sErrorDescription = "Invalid Span B Periods."
            Return False
        End If

        If ParameterValue(3) < 0 Then
            sErrorDescription = "Invalid Lead Shift."
            Return False
        End If

        Return True
    End Function
    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, _
                              ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
        Dim bDummy As Boolean
        Dim nShift As Integer = CInt(ParameterValue(3))

        ' Used to Check for valid indicator
        Dim afYKH(oDP.NumRec - 1) As Single, afYKL(oDP.NumRec - 1) As Single

        ' Plot result
        If Not GetEntryFilterData(oDP, oIndicators, afYKH, afYKL, bDummy) Then Exit Sub

        ' Both spans are drawn from nShift to NumRec-1+nShift to match the lengthened arrays, so
        ' with NumRec 100 and a shift of 26 the lines cover indices 26 through 125.
        oPlot.PlotPriceIndicator(nShift, oDP.NumRec - 1 + nShift, afYKH, manLineColor(0), manLineStyle(0), manLineWidth(0))
        oPlot.PlotPriceIndicator(nShift, oDP.NumRec - 1 + nShift, afYKL, manLineColor(1), manLineStyle(1), manLineWidth(1))
    End Sub
    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, _
                                                 ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, _
                                                 ByRef bSeperateArrays As Boolean) As Boolean
        Dim nCount As Integer
        Dim nShift As Integer = CInt(ParameterValue(3))

        Dim clConversionLine As New CConversionLine
        Dim clBaseLine As New CBaseLine

        clConversionLine.ParameterValue(0) = CInt(ParameterValue(0))
        clBaseLine.ParameterValue(0) = CInt(ParameterValue(1))

        Dim afConversion(oDP.NumRec - 1) As Single
        Dim afBase(oDP.NumRec - 1) As Single

        ' The outputs get nShift extra slots so values can be pushed past the last bar; slots 0
        ' through nShift-1 are never written and stay zero.
        ReDim afLongIndicator(oDP.NumRec - 1 + nShift), afShortIndicator(oDP.NumRec - 1 + nShift)

        ' The same local array is passed as both outputs, so after the child's ReDim and clone,
        ' afConversion holds its line.
        If Not clConversionLine.GetEntryFilterData(oDP, oIndicators, afConversion, afConversion, bSeperateArrays) Then Return False
        If Not clBaseLine.GetEntryFilterData(oDP, oIndicators, afBase, afBase, bSeperateArrays) Then Return False

        For nCount = nShift To oDP.NumRec - 1 + nShift
            ' Span A at index n+nShift averages the two lines at bar n; for example, a conversion
            ' value of 104 and a base value of 100 give 102.
            afLongIndicator(nCount) = (afConversion(nCount - nShift) + afBase(nCount - nShift)) / 2
        Next nCount

        ' Reusing clBaseLine with the Span B periods overwrites afBase, so this step must come
        ' after the Span A loop has read it.
        clBaseLine.ParameterValue(0) = CInt(ParameterValue(2))

        If Not clBaseLine.GetEntryFilterData(oDP, oIndicators, afBase, afBase, bSeperateArrays) Then Return False

        For nCount = nShift To oDP.NumRec - 1 + nShift
            afShortIndicator(nCount) = afBase(nCount - nShift)
        Next nCount

        bSeperateArrays = True

        Return True
    End Function
End Class
