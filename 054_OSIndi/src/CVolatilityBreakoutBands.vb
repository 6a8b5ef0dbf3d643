' Draws long and short breakout bands on the price chart. Both bands come from one
' indVolatilityBreakoutRange call on high, low and close, using an ATR period and a Range value.
' The constructor registers a price-envelope indicator with a green Long line and a red Short
' line. ATR Periods is an integer (default 14, range 2 to 200, step 1). Range is a float (default
' 2, range 0 to 10, step 0.5) whose optimization flag is False. Unlike the single-line indicators,
' GetEntryFilterData hands the two bands back as separate arrays.
Imports EldeLin

Public NotInheritable Class CVolatilityBreakoutBands : Inherits EldeLin.CIndicatorBase

    Public Sub New()
        MyBase.New()
        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypePriceEnvelope)
        Call InitializeDescription("Volatility Breakout Bands", "VTYB", "Long and short breakout bands an ATR range from price")
        Call InitializeDisplaySettings(2, New String() {"Long", "Short"}, New Color() {Color.Green, Color.Red})
        Call InitializeParameters(2, New String() {"ATR Periods", "Range"}, New enuParamType() {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat}, New Single() {14, 2})
        Call InitializeParameterDisplaySettings(New Single() {2, 0}, New Single() {200, 10})
        Call InitializeOptimization(New Single() {2, 0}, New Single() {200, 10}, New Single() {1, 0.5F}, New Boolean() {True, False})
    End Sub

    Public Overrides Sub Plot(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotExBase, ByVal oSignals As EldeLin.CVoteLineBase)
        Const PROCNAME As String = "Plot"

        Dim sNativeStack As String = String.Empty

        Try

            Dim afLongBreak() As Single, afShortBreak() As Single
            ' Drawing starts at ATR Periods + 1, so the leading records are skipped; with the
            ' default of 14, drawing starts at index 15. CInt rounds the Single to the nearest
            ' whole number.
            Dim nStartLine As Integer = CInt(Me.mafParamValue(0)) + 1

            With oDP

                ' The final Nothing is passed in both this call and GetEntryFilterData, so the two
                ' compute the bands the same way.
                If oIndicators.indVolatilityBreakoutRange(0, .NumRec, .ArrHigh, .ArrLow, .ArrClose, Me.mafParamValue(0), Me.mafParamValue(1), afLongBreak, afShortBreak, Nothing) = True Then
                    ' PlotPriceIndicator takes the width as a Short, which is why the stored
                    ' widths go through CShort.
                    Call oPlot.PlotPriceIndicator(nStartLine, .NumRec - 1, afLongBreak, manLineColor(0), manLineStyle(0), CShort(manLineWidth(0)))
                    Call oPlot.PlotPriceIndicator(nStartLine, .NumRec - 1, afShortBreak, manLineColor(1), manLineStyle(1), CShort(manLineWidth(1)))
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

            ' Because of the ElseIf, Range is tested only after ATR Periods passes. Range = 0 is
            ' accepted; only negative values fail.
            If mafParamValue(0) < 2 Then
                sErrorDescription = "ATR Periods cannot be less than two (2)."
                Exit Function

            ElseIf mafParamValue(1) < 0 Then
                sErrorDescription = "Range cannot be less than zero (0)."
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
                GetEntryFilterData = oIndicators.indVolatilityBreakoutRange(0, .NumRec, .ArrHigh, .ArrLow, .ArrClose, Me.mafParamValue(0), Me.mafParamValue(1), afLongIndicator, afShortIndicator, Nothing)
                ' True marks the two outputs as distinct bands, unlike the indicators that alias
                ' one array into both outputs.
                bSeperateArrays = True
            End With

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try

    End Function
End Class
