' Turns the library's volatility breakout calculation over open, high, low and close into a level
' indicator. It has two integer parameters, ATR Periods (default 14) and Median Periods (default
' 20), each ranged and optimized from 2 to 200 in steps of 1. Plot draws the series and then
' builds a five-mark custom scale from the series' own minimum and maximum, plus fixed marks at
' 0.5, 0 and -0.5. GetEntryFilterData repeats the same call and shares one array between long and
' short. ValidParameters checks both periods in order and reports the first one below 2.
Imports EldeLin

Public NotInheritable Class CVolatilityBreakout : Inherits EldeLin.CIndicatorBase

    Public Sub New()
        MyBase.New()
        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypeLevel)
        Call InitializeDescription("Volatility Breakout", "VTY_BREAK", "Volatility breakout from ATR and median periods")
        Call InitializeDisplaySettings(1, New String() {"VB"}, New Color() {Color.Blue})
        Call InitializeParameters(2, New String() {"ATR Periods", "Median Periods"}, New enuParamType() {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger}, New Single() {14, 20})
        Call InitializeParameterDisplaySettings(New Single() {2, 2}, New Single() {200, 200})
        Call InitializeOptimization(New Single() {2, 2}, New Single() {200, 200}, New Single() {1, 1}, New Boolean() {True, True})
    End Sub

    Public Overrides Sub Plot(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotExBase, ByVal oSignals As EldeLin.CVoteLineBase)
        Const PROCNAME As String = "Plot"

        Dim sNativeStack As String = String.Empty

        Try

            Dim afScaleValues() As Single = Nothing
            Dim sScaleText() As String = Nothing
            Dim fMin As Single, fMax As Single
            Dim afAvgDiff() As Single

            ' ReDim to an upper bound of 4 gives five slots, which matches the count of 5 passed
            ' to PlotFullScaleCustom.
            ReDim afScaleValues(4)
            ReDim sScaleText(4)

            With oDP

                If oIndicators.indVolatilityBreakout(0, .NumRec, .ArrOpen, .ArrHigh, .ArrLow, .ArrClose, mafParamValue(0), mafParamValue(1), afAvgDiff) = True Then
                    Call oPlot.PlotFullIndicator(0, .NumRec - 1, afAvgDiff, manLineColor(0), manLineStyle(0), manLineWidth(0), afAvgDiff, afAvgDiff)
                    ' indMin and indMax scan the same 0 to NumRec range that was plotted, so the
                    ' outer scale marks sit at the series' extremes.
                    fMin = oIndicators.indMin(0, .NumRec, afAvgDiff)
                    fMax = oIndicators.indMax(0, .NumRec, afAvgDiff)
                    ' The marks run from maximum to minimum. For a series spanning -1.2 to 0.9,
                    ' the array becomes 0.9, 0.5, 0, -0.5, -1.2.
                    afScaleValues(0) = fMax
                    afScaleValues(1) = 0.5
                    afScaleValues(2) = 0
                    afScaleValues(3) = -0.5
                    afScaleValues(4) = fMin
                    ' Only the three fixed marks get text; slots 0 and 4 stay Nothing, so the
                    ' extremes carry no label. CStr formats by the current culture, so 0.5 is
                    ' shown with the local decimal separator.
                    sScaleText(1) = CStr(0.5)
                    sScaleText(2) = CStr(0)
                    sScaleText(3) = CStr(-0.5)
                    Call oPlot.PlotFullScaleCustom(5, afScaleValues, sScaleText, afAvgDiff, afAvgDiff, False, oPlot.Palette(EldeLin.enuPCDPalette.enuPalScale))
                End If

            End With

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try

    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        Const PROCNAME As String = "ValidParameters"

        Dim sNativeStack As String = String.Empty

        Try

            ' The ATR check runs first, so when both values are below 2 only the ATR message is
            ' returned.
            If mafParamValue(0) < 2 Then
                sErrorDescription = "ATR Periods cannot be less than two (2)."
                Exit Function
            End If

            If mafParamValue(1) < 2 Then
                sErrorDescription = "Median Periods cannot be less than two (2)."
                Exit Function
            End If

            Return True

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try

    End Function

    Public Overrides Function GetEntryFilterData(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        Const PROCNAME As String = "GetEntryFilterData"

        Dim sNativeStack As String = String.Empty

        Try

            With oDP
                ' Passes mafParamValue directly, as Plot does, so the plot and the filter use
                ' identical periods.
                GetEntryFilterData = oIndicators.indVolatilityBreakout(0, .NumRec, .ArrOpen, .ArrHigh, .ArrLow, .ArrClose, mafParamValue(0), mafParamValue(1), afLongIndicator)
                If GetEntryFilterData = True Then
                    afShortIndicator = afLongIndicator
                End If
                bSeperateArrays = False
            End With

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try

    End Function
End Class
