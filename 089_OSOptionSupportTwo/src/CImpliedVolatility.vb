' Builds a one-line study from the option data attached to the price series. For each bar it looks
' up the underlier's implied volatility on that bar's date. Plot asks GetEntryFilterData for the
' series and draws it across all bars using the single line style set in the constructor. Any
' change to how the values are computed belongs in GetEntryFilterData alone.
Imports System.Drawing
Imports EldeLin.CSystemPlotExBase
Imports EldeLin
Imports EldeLin.CNSDPBase
Imports EldeLin.CIndicatorLibBase
Imports EldeLin.CVoteLineBase

Public Class CImpliedVolatility
    Inherits CIndicatorBase

    Public Sub New()

        Dim sDescription As String

        sDescription = "Implied Volatility indicator"

        ' Matches GetEntryFilterData, which sets its own flag to False on success and fills one
        ' shared array.
        SeparateArrays = False

        InitializeIndicator(enuIndicatorType.enuIndicatorTypeZeroBased)

        InitializeDescription("Implied Volatility", "ImpVol", sDescription)

        InitializeDisplaySettings(1, New String() {"Implied Volatility"}, _
                                             New Color() {Color.DarkBlue}, _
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

        ' Draws bars 0 through NumRec - 1, the same span GetEntryFilterData filled; when that call
        ' returned False, nothing is drawn.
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

        ' Holds the last index, not the count: 250 bars give 249, and an empty series gives -1,
        ' which the next check rejects.
        iNumRec = oDP.NumRec - 1

        If iNumRec < 0 Then
            Return False
        End If

        ReDim afLongIndicator(iNumRec)

        For iCnt = 0 To iNumRec

            afLongIndicator(iCnt) = oDP.OptionData.ImpliedVolatilityUnderlier(oDP.Date(iCnt))

        Next iCnt

        ' Both outputs now refer to the same array, so a change made through one shows in the
        ' other.
        afShortIndicator = afLongIndicator
        bSeperateArrays = False

        Return True

    End Function

End Class
