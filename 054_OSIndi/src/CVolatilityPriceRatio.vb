' Plots the library's volatility to price ratio, computed by indVolatilityPriceRatio from high,
' low and close with a volatility period and a smoothing period. The constructor registers a level
' indicator with one blue line and two integer parameters, both optimized in steps of 1.
' Volatility Periods defaults to 14 with a range of 2 to 200, and Smoothing Periods defaults to 10
' with a range of 2 to 100. Plot auto-scales the single line, GetEntryFilterData returns the same
' series for long and short, and ValidParameters requires both periods to be at least 2.
Imports EldeLin

Public NotInheritable Class CVolatilityPriceRatio : Inherits EldeLin.CIndicatorBase

    Public Sub New()
        MyBase.New()
        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypeLevel)
        Call InitializeDescription("Volatility Price Ratio", "VPR", "Volatility to price ratio")
        Call InitializeDisplaySettings(1, New String() {"VPR"}, New Color() {Color.Blue})
        Call InitializeParameters(2, New String() {"Volatility Periods", "Smoothing Periods"}, New enuParamType() {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger}, New Single() {14, 10})
        Call InitializeParameterDisplaySettings(New Single() {2, 2}, New Single() {200, 100})
        Call InitializeOptimization(New Single() {2, 2}, New Single() {200, 100}, New Single() {1, 1}, New Boolean() {True, True})
    End Sub

    Public Overrides Sub Plot(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotExBase, ByVal oSignals As EldeLin.CVoteLineBase)
        Const PROCNAME As String = "Plot"

        Dim sNativeStack As String = String.Empty

        Try

            Dim afVPR() As Single

            With oDP
                ' Both parameters are passed in the same order here and in GetEntryFilterData, so
                ' the plotted series and the filter series agree. Nothing is drawn on a False
                ' result.
                If oIndicators.indVolatilityPriceRatio(0, .NumRec, .ArrHigh, .ArrLow, .ArrClose, Me.mafParamValue(0), Me.mafParamValue(1), afVPR) = True Then
                    oPlot.PlotFullIndicator(0, .NumRec - 1, afVPR, manLineColor(0), manLineStyle(0), manLineWidth(0), afVPR, afVPR)
                    oPlot.PlotFullScaleAuto(afVPR, afVPR)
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

            ' Each check exits on its own, so a bad Volatility Periods is reported before
            ' Smoothing Periods is looked at. The upper limit of 100 for smoothing is set only in
            ' the display and optimization ranges and is not checked here.
            If Me.mafParamValue(0) < 2 Then
                sErrorDescription = "Volatility Periods cannot be less than two (2)."
                Exit Function
            End If

            If Me.mafParamValue(1) < 2 Then
                sErrorDescription = "Smoothing Periods cannot be less than two (2)."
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
                ' On success, afShortIndicator takes the same array reference as afLongIndicator,
                ' and bSeperateArrays = False marks the result as one shared series.
                GetEntryFilterData = oIndicators.indVolatilityPriceRatio(0, .NumRec, .ArrHigh, .ArrLow, .ArrClose, Me.mafParamValue(0), Me.mafParamValue(1), afLongIndicator)
                If GetEntryFilterData = True Then
                    afShortIndicator = afLongIndicator
                End If
                bSeperateArrays = False
            End With

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
            ' An exception the filter accepts leaves the function returning whatever
            ' GetEntryFilterData held at that point, which is False when the library call itself
            ' threw.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try

    End Function
End Class
