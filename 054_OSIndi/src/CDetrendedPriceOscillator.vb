' Wraps the indicator library's detrended price oscillator of closing prices as a single-line
' indicator that can be drawn and also used as an entry filter. The constructor registers the
' name, one blue line and one integer period parameter. That parameter defaults to 20 and is shown
' and optimized over 1 to 200 in steps of 1. ValidParameters guards the period, while Plot and
' GetEntryFilterData each compute the series afresh with the same arguments, reading the period
' from mafParamValue(0). In every method, an exception that passes FilterNativeException is logged
' and not rethrown, so the caller gets the default result.
Imports EldeLin

''' <summary>
''' Single-line detrended price oscillator of closes, with the period taken from parameter 0.
''' </summary>
Public NotInheritable Class CDetrendedPriceOscillator
    Inherits CIndicatorBase

    Public Sub New()
        MyBase.New()
        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypeZeroBased)
        Call InitializeDescription("Detrended Price Oscillator", "DPO", "Detrended price oscillator of closing prices")
        Call InitializeDisplaySettings(1, New String() {"DPO"}, New Color() {Color.Blue})
        ' The parameter arrays are parallel, one entry per parameter: the name, the integer type
        ' and a default of 20 periods.
        Call InitializeParameters(1, New String() {"Periods"}, New enuParamType() {enuParamType.enuParamTypeInteger}, New Single() {20})
        Call InitializeParameterDisplaySettings(New Single() {1}, New Single() {200})
        ' Optimization runs from 1 to 200 in steps of 1, which matches the display range set on
        ' the line above.
        Call InitializeOptimization(New Single() {1}, New Single() {200}, New Single() {1}, New Boolean() {True})
    End Sub

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
        Dim sNativeStackInfo As String = String.Empty

        Dim afOsc() As Single

        Try
            With oDP
                ' The oscillator array serves as its own min and max, so the scale follows the
                ' line's values.
                If oIndicators.indDetrendedPriceOscillator(0, .NumRec, .ArrClose, mafParamValue(0), afOsc) = True Then
                    oPlot.PlotFullIndicator(0, .NumRec - 1, afOsc, manLineColor(0), manLineStyle(0), manLineWidth(0), afOsc, afOsc)
                    oPlot.PlotFullScaleAuto(afOsc, afOsc)
                End If
            End With

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStackInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStackInfo, False)
        End Try

    End Sub

    ''' <summary>
    ''' Accepts any period of 1 or more: a period of 0 sets the message and returns False, while 1
    ''' or the default 20 returns True. The value is read straight from mafParamValue rather than
    ''' through ParameterValue.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        Dim sNativeStackInfo As String = String.Empty

        Try
            ' A rejected period returns the default False along with the message.
            If mafParamValue(0) < 1 Then
                sErrorDescription = "Periods cannot be less than one (1)."
                Exit Function
            End If

            ValidParameters = True

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStackInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStackInfo, False)
        End Try

    End Function

    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        Dim sNativeStackInfo As String = String.Empty

        Try
            With oDP
                ' Long and short share one array object, so a change to either shows in both.
                ' bSeperateArrays is set False even on failure.
                GetEntryFilterData = oIndicators.indDetrendedPriceOscillator(0, .NumRec, .ArrClose, mafParamValue(0), afLongIndicator)

                If GetEntryFilterData = True Then
                    ' The short output is replaced only on success. After a failed computation it
                    ' keeps whatever array the caller passed in, while the long output holds
                    ' whatever the library call left in it.
                    afShortIndicator = afLongIndicator
                End If

                bSeperateArrays = False
            End With

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStackInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStackInfo, False)
        End Try

    End Function

End Class
