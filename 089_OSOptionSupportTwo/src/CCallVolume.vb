' Plots the data provider's option volume sum as a silver histogram, with one series and no
' parameters. Plot gets the series from GetEntryFilterData, draws it over every bar from 0 to
' NumRec - 1, then auto-scales on the same array. When option data is missing or there are no
' bars, GetEntryFilterData returns False and nothing is drawn.
Imports System.Drawing
Imports EldeLin

Public Class CCallVolume
    Inherits CIndicatorBase

    Public Sub New()
        MyBase.New()

        Dim sDescription As String
        Dim asPlotName() As String
        Dim astrColors() As Color
        Dim styles() As enuLineStyle
        Dim widths() As Short

        sDescription = "Call Volume indicator"

        ReDim asPlotName(0)
        asPlotName(0) = "Call Volume"

        ReDim astrColors(0)
        astrColors(0) = Color.Silver

        ReDim styles(0)
        styles(0) = enuLineStyle.enuLineStyleSolid

        ReDim widths(0)
        widths(0) = 1

        MyBase.SeparateArrays = False

        MyBase.InitializeIndicator(enuIndicatorType.enuIndicatorTypeVolumeBased)

        MyBase.InitializeDescription("Call Volume", "CallV", sDescription)


        MyBase.InitializeDisplaySettings(1, asPlotName, astrColors, _
            styles, widths)

    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean


        Return True

    End Function

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
        Dim afLong() As Single
        Dim afShort() As Single
        Dim bSeperate As Boolean

        If Not Me.GetEntryFilterData(oDP, oIndicators, afLong, afShort, bSeperate) Then
            Exit Sub
        End If

        ' Unlike the open-interest and call value indicators, this series is drawn as bars rather
        ' than a line, with 0 passed as the third argument.
        oPlot.PlotFullHistogram(0, oDP.NumRec - 1, 0, afLong, Me.ArrLineColor(0), _
            Me.ArrLineStyle(0), Me.ArrLineWidth(0), afLong, afLong)

        oPlot.PlotFullScaleAuto(afLong, afLong)

    End Sub

    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, _
            ByVal oIndicators As CIndicatorLibBase, _
            ByRef afLongIndicator() As Single, _
            ByRef afShortIndicator() As Single, _
            ByRef bSeperateArrays As Boolean) As Boolean

        If oDP.OptionData Is Nothing Then Return False
        If oDP.NumRec <= 0 Then Return False

        ' Volume is summed against the bar dates from ArrDate, with True as the first argument,
        ' and the result is used as the series directly.
        afLongIndicator = oDP.OptionData.VolumeSum(True, oDP.ArrDate())

        ' Both outputs refer to one array, and bSeperateArrays False marks it as a single series.
        afShortIndicator = afLongIndicator
        bSeperateArrays = False

        Return True

    End Function


End Class
