' Shows summed option volume from the option data as a histogram. It uses the same
' VolumeSum(False, ...) call that supplies the dividend in CPutCallRatio. GetEntryFilterData
' returns that array as is. Plot draws it bar by bar and auto-scales to it.
Imports System.Drawing
Imports EldeLin.CSystemPlotExBase
Imports EldeLin
Imports EldeLin.CNSDPBase
Imports EldeLin.CIndicatorLibBase
Imports EldeLin.CVoteLineBase

Public Class CPutVolume
    Inherits CIndicatorBase

    Public Sub New()

        Dim sDescription As String

        sDescription = "Put Volume indicator"

        SeparateArrays = False

        InitializeIndicator(enuIndicatorType.enuIndicatorTypeVolumeBased)

        InitializeDescription("Put Volume", "PutV", sDescription)

        InitializeDisplaySettings(1, New String() {"Put Volume"}, _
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

        ' Draws a histogram instead of a line, with an extra argument of 0 after the bar range.
        ' The span 0 to NumRec - 1 assumes VolumeSum returned at least NumRec values.
        oPlot.PlotFullHistogram(0, oDP.NumRec - 1, 0, afLongIndicator, ArrLineColor(0), ArrLineStyle(0), ArrLineWidth(0), afLongIndicator, afLongIndicator)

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

        ' No bars means no dates to sum over, so the study reports no data.
        If oDP.NumRec <= 0 Then
            Return False
        End If

        afLongIndicator = oDP.OptionData.VolumeSum(False, oDP.ArrDate)
        ' Both outputs share the array returned by VolumeSum.
        afShortIndicator = afLongIndicator
        bSeperateArrays = False

        Return True

    End Function

End Class
