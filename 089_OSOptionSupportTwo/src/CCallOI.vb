' Plots a single silver line taken from the data provider's option open-interest sum. The
' constructor registers one plot and no parameters, so ValidParameters has nothing to check and
' accepts. Plot asks GetEntryFilterData for the series, draws it across every bar from 0 to NumRec
' - 1, then auto-scales the axis on the same array. When there is no option data or there are no
' bars, GetEntryFilterData returns False and Plot draws nothing.
Imports System.Drawing
Imports EldeLin


Public Class CCallOI
    Inherits CIndicatorBase

    Public Sub New()
        MyBase.New()

        Dim sDescription As String
        Dim asPlotName() As String
        Dim astrColors() As Color
        Dim styles() As enuLineStyle
        Dim widths() As Short


        sDescription = "Call Open Interest indicator"

        ReDim asPlotName(0)
        asPlotName(0) = "Call Open Interest"

        ReDim astrColors(0)
        astrColors(0) = Color.Silver

        ReDim styles(0)
        styles(0) = enuLineStyle.enuLineStyleSolid

        ReDim widths(0)
        widths(0) = 1

        MyBase.SeparateArrays = False

        MyBase.InitializeIndicator(enuIndicatorType.enuIndicatorTypeVolumeBased)

        MyBase.InitializeDescription("Call Open Interest", "CallOI", sDescription)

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

        oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afLong, Me.ArrLineColor(0), _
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

        ' Open interest is summed against the bar dates from ArrDate, with True as the first
        ' argument, and the returned array becomes the series as it is.
        afLongIndicator = oDP.OptionData.OpenInterestSum(True, oDP.ArrDate())

        ' The long and short outputs point at one array, so a caller changing one sees the change
        ' in the other; bSeperateArrays False reports a single series.
        afShortIndicator = afLongIndicator
        bSeperateArrays = False

        Return True

    End Function


End Class
