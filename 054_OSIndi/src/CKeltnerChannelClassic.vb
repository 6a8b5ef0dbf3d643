#Region " Imports "
'Please don't add any compiler warnings/messages at the project level.
'Users shouldn't see the warning level when running a backtest or optimzation
Option Strict On

#End Region

''' <summary>
''' Classic Keltner channel drawn as a price overlay. indKeltnerChannelClassic turns highs, lows and
''' closes into an upper and a lower line. Plot draws both lines over the price bars, and
''' GetEntryFilterData returns them as separate long and short arrays.
''' </summary>
Public NotInheritable Class CKeltnerChannelClassic
    Inherits EldeLin.CIndicatorBase

    ''' <summary>
    ''' Parameters are Periods (default 20), ATR Periods (10) and a floating-point Width (2). Width
    ''' is bounded 0.5 to 5 and is the only one not optimized.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypePriceEnvelope)
        Call InitializeDescription("Keltner Channel Classic", "KLTC", "Keltner channel from a moving average and an ATR width")
        Call InitializeDisplaySettings(2, New String() {"Upper", "Lower"}, New Color() {Color.Red, Color.Green})
        Call InitializeParameters(3, New String() {"Periods", "ATR Periods", "Width"}, New enuParamType() {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat}, New Single() {20, 10, 2})
        Call InitializeParameterDisplaySettings(New Single() {1, 1, 0.5F}, New Single() {200, 200, 5})
        Call InitializeOptimization(New Single() {1, 1, 0.5F}, New Single() {200, 200, 5}, New Single() {1, 1, 0.25F}, New Boolean() {True, True, False})
    End Sub

#Region " properties and methods "
    Public Overrides Sub Plot(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotExBase, ByVal oSignals As EldeLin.CVoteLineBase)
        Dim sNativeInfo As String = String.Empty

        Try
            Dim afUpperLine(), afLowerLine() As Single
            With oDP
                ' The stored values are read on every call: the two period counts are converted to
                ' integers and Width is passed unchanged. Both lines are drawn only when the
                ' library reports success, each with its own display slot, 0 for upper and 1 for
                ' lower.
                If oIndicators.indKeltnerChannelClassic(0, .NumRec, .ArrHigh, .ArrLow, .ArrClose, _
                                CInt(mafParamValue(0)), CInt(mafParamValue(1)), mafParamValue(2), _
                                afUpperLine, afLowerLine) _
                Then
                    'Plot upper line
                    oPlot.PlotPriceIndicator(0, .NumRec - 1, afUpperLine, _
                            manLineColor(0), manLineStyle(0), manLineWidth(0))
                    'Plot lower line
                    oPlot.PlotPriceIndicator(0, .NumRec - 1, afLowerLine, _
                            manLineColor(1), manLineStyle(1), manLineWidth(1))
                End If
            End With

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try
    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        Dim sNativeInfo As String = String.Empty

        Try
            ' Only Periods is checked. A value below 1 sets the message and leaves the Try, so the
            ' function returns its default False.
            If mafParamValue(0) < 1 Then
                sErrorDescription = "Periods cannot be less than one (1)."
                Exit Try
            End If

            Return True

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try
    End Function

    Public Overrides Function GetEntryFilterData(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        Dim sNativeInfo As String = String.Empty

        Try
            With oDP
                ' The upper line fills afLongIndicator and the lower line fills afShortIndicator,
                ' so each side of the filter gets its own band.
                GetEntryFilterData = oIndicators.indKeltnerChannelClassic(0, .NumRec, .ArrHigh, .ArrLow, .ArrClose, _
                        CInt(mafParamValue(0)), CInt(mafParamValue(1)), mafParamValue(2), _
                        afLongIndicator, afShortIndicator)
                ' Set even when the calculation fails, telling the caller the two arrays are
                ' distinct instead of sharing one.
                bSeperateArrays = True
            End With

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try
    End Function

#End Region

End Class
