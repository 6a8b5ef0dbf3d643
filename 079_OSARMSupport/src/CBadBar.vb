' Flags price bars whose reach from the previous bar is unusually large compared with average true
' range, producing a 0/1 series. The constructor registers two parameters with the base class, a
' float multiplier and an integer ATR period count, along with one display line.
' GetEntryFilterData computes the series and hands one array back as both the long and short
' filter. Plot calls it, takes the series' high and low, and draws it between those fixed bounds.
Imports System.Drawing
Imports EldeLin


Public Class CBadBar
    Inherits CIndicatorBase

    Public Sub New()
        MyBase.New()
        Dim sDesc As String = "Bad bar indicator"
        ' Each limit and optimization array holds one entry per parameter, index 0 for Multiplier
        ' and index 1 for ATR Periods, in the same order as the names passed to
        ' InitializeParameters.
        Dim manOptimizeStartValue() As single = {2, 2}
        Dim manOptimizeStepValue() As single = {1, 1}
        Dim manOptimizeStopValue() As single = {20, 36}
        Dim manParamMaxValue() As single = {100, 250}
        Dim manParamMinValue() As single = {1, 4}
        Dim manOptimizeFlag() As Boolean = {False, False}
        Dim manParamBackTestOnly() As Boolean = {False, False}

        MakeProperietary()
        SeparateArrays = False

        'Initialize the indicatore
        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypePriceBased)
        Call InitializeDescription("Bad Bar", "BadBar", sDesc)

        'Set the Display Arrays in the base
        Dim manLineName() As String = {"Indicator"}
        Dim manLineColor() As System.Drawing.Color = {Color.Blue}
        Dim manLineStyle() As enuLineStyle = {enuLineStyle.enuLineStyleSolid}
        Dim manLineWidth() As Short = {1}
        Call InitializeDisplaySettings(1, manLineName, manLineColor, manLineStyle, manLineWidth)


        'Initialize the Parameters
        Dim manParamName() As String = {"Multiplier", "ATR Periods"}
        Dim manParamType() As enuParamType = {enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeInteger}
        Dim manParamDefaultValue() As single = {10, 14}
        Call InitializeParameters(2, manParamName, manParamType, manParamDefaultValue)

        'Initialize the Parameter Display Step Value Arrays.
        Call InitializeParameterDisplaySettings(manOptimizeStartValue, manOptimizeStopValue, manParamBackTestOnly)

        'Initialize the Parameter Optimization Step Value Arrays.
        Call InitializeOptimization(manParamMinValue, manParamMaxValue, manOptimizeStepValue, manOptimizeFlag)

    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        ' Both parameters must be at least one; the message is written only when this check fails.
        If Me.ParameterValue(0) >= 1 And Me.ParameterValue(1) >= 1 Then
            Return True
        Else
            sErrorDescription = "Parameter value cannot be less than one."
            Return False
        End If

    End Function

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, _
ByVal oIndicators As CIndicatorLibBase, _
ByVal oPlot As CSystemPlotExBase, _
ByVal oSignals As CVoteLineBase)

        Dim afLongEntryFilter(oDP.NumRec - 1) As Single
        Dim afShortEntryFilter(oDP.NumRec - 1) As Single
        Dim afMax(oDP.NumRec - 1) As Single
        Dim afMin(oDP.NumRec - 1) As Single
        Dim bTemp As Boolean

        ' GetEntryFilterData replaces afLongEntryFilter through ByRef with its own NumRec-element
        ' array; a False result leaves the plot undrawn.
        If Not GetEntryFilterData(oDP, _
                            oIndicators, _
                            afLongEntryFilter, _
                            afShortEntryFilter, _
                            bTemp) Then
            Exit Sub
        End If

        ' Starting both extremes at zero keeps zero inside the range: for a 0/1 series the bounds
        ' come out as 0 and 1 when any bad bar exists, and as 0 and 0 when none does.
        Dim fHigh As Single = 0
        Dim fLow As Single = 0

        'Get the highest and lowest
        Dim i As Integer
        For i = 0 To oDP.NumRec - 1

            fHigh = Math.Max(afLongEntryFilter(i), fHigh)
            fLow = Math.Min(afLongEntryFilter(i), fLow)

        Next i

        'Put the highest and lowest uniformly across all bars
        For i = 0 To oDP.NumRec - 1

            afMax(i) = fHigh
            afMin(i) = fLow

        Next i


        ' afMax and afMin hold the same values at every bar, so the series is drawn against one
        ' fixed vertical scale.
        Call oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afLongEntryFilter, ArrLineColor(0), ArrLineStyle(0), ArrLineWidth(0), afMax, afMin)

    End Sub
    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, _
                                             ByVal oIndicators As CIndicatorLibBase, _
                                             ByRef afLongIndicator() As Single, _
                                             ByRef afShortIndicator() As Single, _
                                             ByRef bSeperateArrays As Boolean) As Boolean

        Dim nNumRec As Integer = oDP.NumRec - 1

        Dim afHigh() As Single = oDP.ArrHigh
        Dim afLow() As Single = oDP.ArrLow

        ' Get the parameter values necessary for your indicator that are to be used in the system
        Dim intATRPeriods As Integer = CInt(ParameterValue(1))
        Dim fMultiplier As Single = ParameterValue(0)

        Dim afIndicator(nNumRec) As Single

        ' Starting at the larger of ATR Periods and 1 keeps i - 1 a valid index; earlier bars keep
        ' the default 0, and if NumRec does not exceed the period count the loop never runs and
        ' every value is 0.
        For i As Integer = Math.Max(intATRPeriods, 1) To nNumRec

            ' A bar scores 1 when either cross-bar span exceeds Multiplier times the ATR ending at
            ' the prior bar; the spans are this high minus the prior low, and the prior high minus
            ' this low. Example: Multiplier 10 with ATR 2.0 gives a threshold of 20, and a high of
            ' 105 against a prior low of 84 spans 21, so the bar is flagged.
            If ((afHigh(i) - afLow(i - 1)) > (fMultiplier * oDP.ATREx(i - 1, intATRPeriods))) Or ((afHigh(i - 1) - afLow(i)) > (fMultiplier * oDP.ATREx(i - 1, intATRPeriods))) Then
                afIndicator(i) = 1
            Else
                afIndicator(i) = 0
            End If


        Next i

        afLongIndicator = afIndicator

        ' Duplicate the Long and the Short
        afShortIndicator = afLongIndicator
        bSeperateArrays = False

        ' Here is where you tell the base that you were successful in calculating the value
        Return True

    End Function

End Class
