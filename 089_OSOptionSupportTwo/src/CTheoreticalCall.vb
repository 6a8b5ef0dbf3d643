' Produces a theoretical option price series. At every bar it asks the option data to price an
' option using the bar's close and an expiration a set number of days after the bar's date. The
' single parameter, Days to Expiration, sets that horizon. ValidParameters requires it to be
' positive, GetEntryFilterData builds the series, and Plot draws it as one line over all bars.
Imports System.Drawing
Imports EldeLin.CSystemPlotExBase
Imports EldeLin
Imports EldeLin.CNSDPBase
Imports EldeLin.CIndicatorLibBase
Imports EldeLin.CVoteLineBase

Public Class CTheoreticalCall
    Inherits CIndicatorBase

    Public Sub New()

        Dim sDescription As String

        sDescription = "Theoretical Call indicator"

        SeparateArrays = False

        InitializeIndicator(enuIndicatorType.enuIndicatorTypeZeroBased)

        InitializeDescription("Theoretical Call", "CallTh", sDescription)

        'set-up the default display settings for the indicator
        'and the Studies Window (separate arrays, line color,
        'line style and line width)
        InitializeDisplaySettings(1, New String() {"Theoretical Call"}, _
                             New Color() {Color.Silver}, _
                             New enuLineStyle() {enuLineStyle.enuLineStyleSolid}, _
                             New Short() {1})

        'Parameters array ParamArray sParamNames as String
        'sometimes followed by ParamArray ParamTypes as enuParamType
        'and then ParamArray ParamDefaults as Single
        InitializeParameters(1, New String() {"Days to Expiration"}, _
                             New enuParamType() {enuParamType.enuParamTypePeriod}, _
                             New Single() {10.0F})

        ' The display range for Days to Expiration is 1 to 50, around the default of 10.
        InitializeParameterDisplaySettings(New Single() {1.0F}, _
                                    New Single() {50.0F}, _
                                    New Boolean() {False})

        ' Optimization starts at 5 rather than the display minimum of 1 and steps by 5 up to 50.
        InitializeOptimization(New Single() {5.0F}, _
                               New Single() {50.0F}, _
                               New Single() {5.0F}, _
                               New Boolean() {False})

    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        ' Zero or negative day counts are rejected with the message below.
        If ParameterValue(0) > 0 Then
            Return True
        Else
            sErrorDescription = "Parameter value must be positive."
            Return False
        End If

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

    Public Overrides Function GetEntryFilterData(oDP As CNSDPBase, oIndicators As CIndicatorLibBase, _
                          ByRef afLongIndicator() As Single, _
                          ByRef afShortIndicator() As Single, _
                          ByRef bSeperateArrays As Boolean) As Boolean

        Dim iMax As Integer
        Dim pIndex As Integer

        If oDP.OptionData Is Nothing Then
            Return False
        End If

        ' Holds the last index: 30 bars give 29, and no bars give -1, which ends the study with no
        ' data.
        iMax = oDP.NumRec - 1

        If iMax < 0 Then
            Return False
        End If

        ReDim afLongIndicator(iMax)

        For pIndex = 0 To iMax

            ' True is the only argument that differs from CTheoreticalPut. Expiration is the bar
            ' date plus the rounded day count: with 10 days and a bar dated the 1st of a month,
            ' the option expires on the 11th. The bar's close fills both the third and fifth
            ' arguments.
            afLongIndicator(pIndex) = oDP.OptionData.OptionPrice(oDP.Date(pIndex), True, oDP.Close(pIndex), oDP.Date(pIndex).AddDays(CInt(ParameterValue(0))), oDP.Close(pIndex))

        Next pIndex

        ' Both outputs share this array.
        afShortIndicator = afLongIndicator
        bSeperateArrays = False

        Return True

    End Function

End Class
