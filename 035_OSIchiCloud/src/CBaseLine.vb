' Computes and plots a price-based line that, at each bar, is the midpoint between the highest
' high and the lowest low over a configurable number of bars (26 by default). The constructor
' registers one plot series and one integer parameter with the base class, and ValidParameters
' rejects periods below 2. Plot calls GetEntryFilterData and draws the long array. CIchiCloud
' creates this class and calls GetEntryFilterData directly after setting ParameterValue(0): once
' with its base periods and again with its Span B periods.
Imports System.Drawing
Imports EldeLin

Public Class CBaseLine
    Inherits CIndicatorBase

    Public Sub New()
        Dim sDescription As String = "Ichi Base Line"
        Dim asPlotDataSeries() As String = {"Base Line"}
        Dim anPlotType() As enuLineStyle = {enuLineStyle.enuLineStyleSolid}
        Dim anPlotWidth() As Short = {1}
        Dim acSeriesColor() As Color = {Color.DarkRed}

        ' The parameter arrays are index-aligned: element 0 of the name, default, type, range and
        ' optimization arrays all describe the Periods parameter.
        Dim asInpName() As String = {"Periods"}
        Dim afInpDefault() As Single = {26}
        Dim anInpType() As enuParamType = {enuParamType.enuParamTypeInteger}

        ' Used for Optimization
        Dim afMinimum() As Single = {2}
        Dim afMaximum() As Single = {100}
        Dim afOptStart() As Single = {2}
        Dim afOptStop() As Single = {100}
        Dim afStep() As Single = {1}
        Dim abSelected() As Boolean = {False}

        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypePriceBased)

        Call InitializeDescription("Ichi Base Line", "IBL", sDescription)

        Call InitializeDisplaySettings(1, asPlotDataSeries, acSeriesColor, anPlotType, anPlotWidth)

        Call InitializeParameters(1, asInpName, anInpType, afInpDefault)

        Call InitializeParameterDisplaySettings(afMinimum, afMaximum)

        Call InitializeOptimization(afOptStart, afOptStop, afStep, abSelected)
    End Sub
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        If ParameterValue(0) < 2 Then
            sErrorDescription = "Invalid Periods."
            Return False
        End If
        Return True
    End Function
    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, _
                              ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
        ' afYKL is filled as well, but it is not drawn here, because GetEntryFilterData makes it
        ' an identical copy of afYKH.
        Dim afYKH(oDP.NumRec - 1) As Single, afYKL(oDP.NumRec - 1) As Single
        Dim bDummy As Boolean

        ' Plot result
        If Not GetEntryFilterData(oDP, oIndicators, afYKH, afYKL, bDummy) Then Exit Sub

        oPlot.PlotPriceIndicator(0, oDP.NumRec - 1, afYKH, manLineColor(0), manLineStyle(0), manLineWidth(0))
    End Sub
    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, _
                                                 ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, _
                                                 ByRef bSeperateArrays As Boolean) As Boolean
        Dim nCount As Integer
        ' CInt rounds a fractional parameter to the nearest integer and sends halves to the even
        ' value, so 2.5 becomes 2.
        Dim nPeriods As Integer = CInt(ParameterValue(0))
        Dim afYMax(oDP.NumRec - 1) As Single, afYMin(oDP.NumRec - 1) As Single

        ReDim afLongIndicator(oDP.NumRec - 1), afShortIndicator(oDP.NumRec - 1)

        If Not oIndicators.indHighestHigh(0, oDP.NumRec, oDP.ArrHigh, nPeriods, afYMax) Then
            Return False
        End If

        If Not oIndicators.indLowestLow(0, oDP.NumRec, oDP.ArrLow, nPeriods, afYMin) Then
            Return False
        End If

        For nCount = 0 To oDP.NumRec - 1
            ' For example, a highest high of 110 and a lowest low of 100 at a bar give 105.
            afLongIndicator(nCount) = (afYMax(nCount) + afYMin(nCount)) / 2
        Next nCount

        afShortIndicator = afLongIndicator.Clone

        bSeperateArrays = False

        Return True
    End Function
End Class
