' Exposes the library's vertical horizontal filter of closing prices as an indicator. The
' constructor registers an oscillator with one blue line and one integer Periods parameter, which
' defaults to 28 and is displayed and optimized from 2 to 200 in steps of 1. Plot and
' GetEntryFilterData make the same indVerticalHorizontalFilter call over records 0 to NumRec, so
' the chart and the entry filter see one series. Neither of those two methods checks Periods; that
' bound is enforced in ValidParameters.
Imports EldeLin

Public NotInheritable Class CVerticalHorizontalFilter : Inherits EldeLin.CIndicatorBase

    Public Sub New()
        MyBase.New()
        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypeOscillator)
        Call InitializeDescription("Vertical Horizontal Filter", "VHF", "Vertical horizontal filter of closing prices")
        Call InitializeDisplaySettings(1, New String() {"VHF"}, New Color() {Color.Blue})
        Call InitializeParameters(1, New String() {"Periods"}, New enuParamType() {enuParamType.enuParamTypeInteger}, New Single() {28})
        Call InitializeParameterDisplaySettings(New Single() {2}, New Single() {200})
        Call InitializeOptimization(New Single() {2}, New Single() {200}, New Single() {1}, New Boolean() {True})
    End Sub

    Public Overrides Sub Plot(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotExBase, ByVal oSignals As EldeLin.CVoteLineBase)
        Const PROCNAME As String = "Plot"

        Dim sNativeStack As String = String.Empty

        Try

            Dim afVHF() As Single

            With oDP

                ' Nothing is drawn when the library call returns False. With NumRec = 500, the
                ' line covers indices 0 to 499 and is scaled automatically from its own values.
                If oIndicators.indVerticalHorizontalFilter(0, .NumRec, .ArrClose, Me.ParameterValue(0), afVHF) = True Then
                    oPlot.PlotFullIndicator(0, .NumRec - 1, afVHF, manLineColor(0), manLineStyle(0), manLineWidth(0), afVHF, afVHF)
                    oPlot.PlotFullScaleAuto(afVHF, afVHF)
                End If

            End With

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
            ' The When filter runs FilterNativeException before the stack unwinds, so only the
            ' exceptions it accepts are logged and swallowed here, and all others reach the
            ' caller. Whatever sNativeStack then holds is appended after the managed stack trace.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try

    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        Const PROCNAME As String = "ValidParameters"

        Dim sNativeStack As String = String.Empty

        Try

            ' Periods = 1 sets the message and leaves by Exit Function, which returns the default
            ' False; a value of 2 or more returns True. The 200 ceiling exists only in the display
            ' and optimization settings.
            If Me.ParameterValue(0) < 2 Then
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
                GetEntryFilterData = oIndicators.indVerticalHorizontalFilter(0, .NumRec, .ArrClose, Me.ParameterValue(0), afLongIndicator)
                ' Arrays are references, so on success both outputs name the same array, and
                ' bSeperateArrays = False marks the result as one shared series. On failure,
                ' afShortIndicator keeps whatever the caller passed in.
                If GetEntryFilterData = True Then afShortIndicator = afLongIndicator
                bSeperateArrays = False
            End With

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try

    End Function
End Class
