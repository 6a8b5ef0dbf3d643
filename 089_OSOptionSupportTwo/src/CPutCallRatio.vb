' Computes a per-bar ratio of two summed option volumes taken from the option data attached to the
' price series. GetEntryFilterData fetches both volume arrays aligned to the series dates and
' divides them bar by bar. Plot then draws the result as one line over every bar.
Imports System.Drawing
Imports EldeLin.CSystemPlotExBase
Imports EldeLin
Imports EldeLin.CNSDPBase
Imports EldeLin.CIndicatorLibBase
Imports EldeLin.CVoteLineBase

Public Class CPutCallRatio
    Inherits CIndicatorBase

    Public Sub New()

        Dim sDescription As String

        sDescription = "Put Call Ratio indicator"

        SeparateArrays = False

        InitializeIndicator(enuIndicatorType.enuIndicatorTypeZeroBased)

        InitializeDescription("Put Call Ratio", "PutCallRatio", sDescription)

        InitializeDisplaySettings(1, New String() {"Put Call Ratio"}, _
                                             New Color() {Color.MediumSlateBlue}, _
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

        oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afLongIndicator, ArrLineColor(0), ArrLineStyle(0), ArrLineWidth(0), afLongIndicator, afLongIndicator)

        oPlot.PlotFullScaleAuto(afLongIndicator, afLongIndicator)

    End Sub

    Public Overrides Function GetEntryFilterData( _
                                oDP As CNSDPBase, _
                                oIndicators As CIndicatorLibBase, _
                                ByRef afLongIndicator As Single(), _
                                ByRef afShortIndicator As Single(), _
                                ByRef bSeperateArrays As Boolean) As Boolean

        Dim iNumRec As Integer
        Dim iCnt As Integer

        If oDP.OptionData Is Nothing Then
            Return False
        End If

        ' Here the value is the bar count, so the check below uses <= 0 rather than the < 0 used
        ' where the last index is stored.
        iNumRec = oDP.NumRec

        If iNumRec <= 0 Then
            Return False
        End If

        Dim afPutVolume As Single()
        Dim afCallVolume As Single()

        ' Both arrays are read by bar position in the loop below, so each must hold at least
        ' NumRec entries.
        afCallVolume = oDP.OptionData.VolumeSum(True, oDP.ArrDate)
        afPutVolume = oDP.OptionData.VolumeSum(False, oDP.ArrDate)

        ReDim afLongIndicator(oDP.NumRec - 1)

        For iCnt = 0 To oDP.NumRec - 1

            ' Bars with zero divisor volume are skipped and keep the 0 that ReDim put there. For
            ' example, 300 over 200 gives 1.5, while 300 over 0 plots as 0.
            If afCallVolume(iCnt) <> 0 Then

                afLongIndicator(iCnt) = afPutVolume(iCnt) / afCallVolume(iCnt)

            End If

        Next iCnt

        ' Long and short outputs share the one array.
        afShortIndicator = afLongIndicator
        bSeperateArrays = False

        Return True

    End Function

End Class
