' Plots closing prices moved back by a configurable lag, so bar n shows the close from bar n+Lag.
' GetEntryFilterData builds the shifted series straight from oDP.ArrClose without the indicator
' library, and Plot draws only the part of it that holds data. ValidParameters allows any lag of 0
' or more.
Imports System.Drawing
Imports EldeLin

Public Class CLaggingSpan
    Inherits CIndicatorBase

    Public Sub New()
        Dim sDescription As String = "Ichi Lagging Span"
        Dim asPlotDataSeries() As String = {"Lagging Span"}
        Dim anPlotType() As enuLineStyle = {enuLineStyle.enuLineStyleSolid}
        Dim anPlotWidth() As Short = {1}
        Dim acSeriesColor() As Color = {Color.Black}

        Dim asInpName() As String = {"Lag"}
        Dim afInpDefault() As Single = {26}
        Dim anInpType() As enuParamType = {enuParamType.enuParamTypeInteger}

        ' Used for Optimization
        Dim afMinimum() As Single = {0}
        Dim afMaximum() As Single = {100}
        Dim afOptStart() As Single = {0}
        Dim afOptStop() As Single = {100}
        Dim afStep() As Single = {1}
        Dim abSelected() As Boolean = {False}

        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypePriceBased)

        Call InitializeDescription("Ichi Lagging Span", "ILS", sDescription)

        Call InitializeDisplaySettings(1, asPlotDataSeries, acSeriesColor, anPlotType, anPlotWidth)

        Call InitializeParameters(1, asInpName, anInpType, afInpDefault)

        Call InitializeParameterDisplaySettings(afMinimum, afMaximum)

        Call InitializeOptimization(afOptStart, afOptStop, afStep, abSelected)
    End Sub
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        If ParameterValue(0) < 0 Then
            sErrorDescription = "Invalid Lag."
            Return False
        End If
        Return True
    End Function
    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, _
                              ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
        ' nShift must equal the lag used by GetEntryFilterData, because the drawn range ends at
        ' NumRec-1-nShift, which is where the filled values stop.
        Dim nShift As Integer = CInt(ParameterValue(0))

        Dim afYKH(oDP.NumRec - 1) As Single, afYKL(oDP.NumRec - 1) As Single
        Dim bDummy As Boolean

        ' Plot result
        If Not GetEntryFilterData(oDP, oIndicators, afYKH, afYKL, bDummy) Then Exit Sub

        ' Only plot a length that is supported
        oPlot.PlotPriceIndicator(0, oDP.NumRec - 1 - nShift, afYKH, manLineColor(0), manLineStyle(0), manLineWidth(0))
    End Sub
    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, _
                                                 ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, _
                                                 ByRef bSeperateArrays As Boolean) As Boolean
        Dim nCount As Integer
        Dim nShift As Integer = CInt(ParameterValue(0))

        ' ReDim zeroes both outputs, so the last nShift entries, which no close maps to, remain 0.
        ReDim afLongIndicator(oDP.NumRec - 1), afShortIndicator(oDP.NumRec - 1)

        Dim afClose() As Single = oDP.ArrClose

        ' With NumRec 100 and a lag of 26, the loop runs from 0 to 73 and index 73 takes close 99;
        ' a lag of 0 copies every close unchanged.
        For nCount = 0 To oDP.NumRec - 1 - nShift
            afLongIndicator(nCount) = afClose(nCount + nShift)
        Next nCount

        ' The long and short outputs hold equal values in distinct arrays, and setting
        ' bSeperateArrays to False reports this to callers.
        afShortIndicator = afLongIndicator.Clone

        bSeperateArrays = False

        Return True
    End Function
End Class
