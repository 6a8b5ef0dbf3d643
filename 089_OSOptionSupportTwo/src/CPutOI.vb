' Exposes summed open interest from the option data as a one-line study. GetEntryFilterData passes
' the series dates to OpenInterestSum and hands back its array unchanged. Plot draws that array
' over every bar and auto-scales to it.
Imports System.Drawing
Imports EldeLin.CSystemPlotExBase
Imports EldeLin
Imports EldeLin.CNSDPBase
Imports EldeLin.CIndicatorLibBase
Imports EldeLin.CVoteLineBase

Public Class CPutOI
    Inherits CIndicatorBase

    Public Sub New()

        Dim sDescription As String

        sDescription = "Put Open Interest indicator"

        SeparateArrays = False

        ' Registered as volume based, as CPutVolume is, while the price and ratio studies here are
        ' zero based.
        InitializeIndicator(enuIndicatorType.enuIndicatorTypeVolumeBased)

        InitializeDescription("Put Open Interest", "PutOI", sDescription)

        InitializeDisplaySettings(1, New String() {"Put Open Interest"}, _
                                             New Color() {Color.SandyBrown}, _
                                             New enuLineStyle() {enuLineStyle.enuLineStyleSolid}, _
                                             New Short() {1})

    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        'validate parameters
        'and return false if invalid
        'return true otherwise

        Return True

    End Function

    Public Overrides Sub Plot(oDP As CNSDPBase, _
                              oIndicators As CIndicatorLibBase, _
                              oPlot As CSystemPlotExBase, _
                              oSignals As CVoteLineBase)

        Dim afLongIndicator(-1) As Single
        Dim afShortIndicator(-1) As Single
        Dim bSeparateArrays As Boolean

        If GetEntryFilterData(oDP, oIndicators, _
                              afLongIndicator, _
                              afShortIndicator, _
                              bSeparateArrays) = False Then
            Exit Sub
        End If

        ' Plots indexes 0 to NumRec - 1 of the returned array, so it relies on OpenInterestSum
        ' giving one value per date in ArrDate.
        oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afLongIndicator, ArrLineColor(0), ArrLineStyle(0), ArrLineWidth(0), afLongIndicator, afLongIndicator)

        oPlot.PlotFullScaleAuto(afLongIndicator, afLongIndicator)

    End Sub

    Public Overrides Function GetEntryFilterData( _
                                oDP As CNSDPBase, _
                                oIndicators As CIndicatorLibBase, _
                                ByRef afLongIndicator As Single(), _
                                ByRef afShortIndicator As Single(), _
                                ByRef bSeperateArrays As Boolean) As Boolean

        If oDP.OptionData Is Nothing Then
            Return False
        End If

        ' With no bars there are no dates to sum over, so the study reports no data and Plot draws
        ' nothing.
        If oDP.NumRec <= 0 Then
            Return False
        End If

        ' The array is taken as returned, with no resizing, so its length comes from
        ' OpenInterestSum rather than from NumRec.
        afLongIndicator = oDP.OptionData.OpenInterestSum(False, oDP.ArrDate)
        ' Both outputs point to that same array.
        afShortIndicator = afLongIndicator
        bSeperateArrays = False

        Return True

    End Function

End Class
