' Wraps indVolatilityRatio, a volatility ratio of high, low and close, as a level indicator with
' one blue line. It takes one integer Periods parameter, which defaults to 14 and is shown and
' optimized from 2 to 200 in steps of 1. Plot draws the full series with an automatic scale, and
' GetEntryFilterData returns the same series for both sides. ValidParameters rejects any Periods
' value below 2.
Imports EldeLin

Public NotInheritable Class CVolatilityRatio : Inherits EldeLin.CIndicatorBase

    Public Sub New()
        MyBase.New()
        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypeLevel)
        Call InitializeDescription("Volatility Ratio", "VR", "Volatility ratio from high, low and close")
        Call InitializeDisplaySettings(1, New String() {"VR"}, New Color() {Color.Blue})
        Call InitializeParameters(1, New String() {"Periods"}, New enuParamType() {enuParamType.enuParamTypeInteger}, New Single() {14})
        Call InitializeParameterDisplaySettings(New Single() {2}, New Single() {200})
        Call InitializeOptimization(New Single() {2}, New Single() {200}, New Single() {1}, New Boolean() {True})
    End Sub

    Public Overrides Sub Plot(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotExBase, ByVal oSignals As EldeLin.CVoteLineBase)
        Const PROCNAME As String = "Plot"

        Dim sNativeStack As String = String.Empty

        Try

            Dim afVolRatio() As Single

            With oDP

                ' When the calculation returns False, the chart gets no line and no scale. With
                ' NumRec = 300, a successful result is drawn over indices 0 to 299.
                If oIndicators.indVolatilityRatio(0, .NumRec, .ArrHigh, .ArrLow, .ArrClose, Me.mafParamValue(0), afVolRatio) = True Then
                    oPlot.PlotFullIndicator(0, .NumRec - 1, afVolRatio, manLineColor(0), manLineStyle(0), manLineWidth(0), afVolRatio, afVolRatio)
                    oPlot.PlotFullScaleAuto(afVolRatio, afVolRatio)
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

            ' Periods = 1 returns False with the message, and Periods = 2 returns True. The
            ' minimum is the same as the lower end of the display and optimization ranges.
            If Me.mafParamValue(0) < 2 Then
                sErrorDescription = "Periods cannot be less than two (2)."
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
                GetEntryFilterData = oIndicators.indVolatilityRatio(0, .NumRec, .ArrHigh, .ArrLow, .ArrClose, Me.mafParamValue(0), afLongIndicator)
                ' bSeperateArrays is set before the success check, so it is False even when the
                ' calculation fails. afShortIndicator is aliased to afLongIndicator only on
                ' success.
                bSeperateArrays = False
                If GetEntryFilterData = True Then
                    afShortIndicator = afLongIndicator
                End If
            End With

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
            ' Logged exceptions are not rethrown, so the caller learns of them only through the
            ' Boolean result.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try

    End Function
End Class
