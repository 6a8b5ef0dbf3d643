' Produces a price-based line equal, per bar, to the average of the highest high and the lowest
' low across a configurable lookback (9 bars by default), and draws it on the price chart. The
' constructor hands the series and its single integer parameter to the base class, and
' ValidParameters refuses lookbacks under 2. Plot fetches values through GetEntryFilterData before
' drawing. CIchiCloud builds an instance, assigns its own Conversion Periods to ParameterValue(0),
' and calls GetEntryFilterData without going through ValidParameters.
Imports System.Drawing
Imports EldeLin

Public Class CConversionLine
    Inherits CIndicatorBase

    Public Sub New()
        Dim sDescription As String = "Ichi Conversion Line"
        Dim asPlotDataSeries() As String = {"Conversion Line"}
        Dim anPlotType() As enuLineStyle = {enuLineStyle.enuLineStyleSolid}
        Dim anPlotWidth() As Short = {1}
        Dim acSeriesColor() As Color = {Color.Blue}

        Dim asInpName() As String = {"Periods"}
        Dim afInpDefault() As Single = {9}
        Dim anInpType() As enuParamType = {enuParamType.enuParamTypeInteger}

        ' Used for Optimization
        Dim afMinimum() As Single = {2}
        ' The afMinimum value of 2 is the same floor that ValidParameters checks.
        Dim afMaximum() As Single = {100}
        Dim afOptStart() As Single = {2}
        Dim afOptStop() As Single = {100}
        Dim afStep() As Single = {1}
        Dim abSelected() As Boolean = {False}

        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypePriceBased)

        Call InitializeDescription("Ichi Conversion Line", "ICL", sDescription)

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
        Dim afYKH(oDP.NumRec - 1) As Single, afYKL(oDP.NumRec - 1) As Single
        Dim bDummy As Boolean

        ' Plot result
        If Not GetEntryFilterData(oDP, oIndicators, afYKH, afYKL, bDummy) Then Exit Sub

        ' Drawing starts at index 0 with no shift, so each value sits on the bar whose window
        ' produced it.
        oPlot.PlotPriceIndicator(0, oDP.NumRec - 1, afYKH, manLineColor(0), manLineStyle(0), manLineWidth(0))
    End Sub
    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, _
                                                 ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, _
                                                 ByRef bSeperateArrays As Boolean) As Boolean
        Dim nCount As Integer
        Dim nPeriods As Integer = CInt(ParameterValue(0))
        Dim afYMax(oDP.NumRec - 1) As Single, afYMin(oDP.NumRec - 1) As Single

        ' ReDim replaces the caller's arrays because they are passed ByRef, so callers may pass
        ' arrays of any size.
        ReDim afLongIndicator(oDP.NumRec - 1), afShortIndicator(oDP.NumRec - 1)

        ' If either library call fails, the method returns False and the outputs stay as the
        ' zeroed arrays from the ReDim above.
        If Not oIndicators.indHighestHigh(0, oDP.NumRec, oDP.ArrHigh, nPeriods, afYMax) Then
            Return False
        End If

        If Not oIndicators.indLowestLow(0, oDP.NumRec, oDP.ArrLow, nPeriods, afYMin) Then
            Return False
        End If

        For nCount = 0 To oDP.NumRec - 1
            afLongIndicator(nCount) = (afYMax(nCount) + afYMin(nCount)) / 2
        Next nCount

        ' The short output is a separate copy, so a write to one array leaves the other unchanged;
        ' bSeperateArrays then reports that both hold the same values.
        afShortIndicator = afLongIndicator.Clone

        bSeperateArrays = False

        Return True
    End Function
End Class
