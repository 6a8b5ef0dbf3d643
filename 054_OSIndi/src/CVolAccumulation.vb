' Wraps the library's volume accumulation, built from the open, high, low, close and volume
' arrays, as an indicator. The constructor registers an accumulation-type indicator with one blue
' line and one integer Periods parameter, which defaults to 14 and is ranged and optimized from 2
' to 200 in steps of 1. Plot and GetEntryFilterData issue the identical indVolAccumulation call,
' including the fixed 0 before the output array, so the plotted line and the filter data match.
' ValidParameters guards the lower bound of Periods.
Imports EldeLin

Public NotInheritable Class CVolAccumulation : Inherits EldeLin.CIndicatorBase

    Public Sub New()
        MyBase.New()
        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypeAccumulation)
        Call InitializeDescription("Volume Accumulation", "VACC", "Volume accumulation")
        Call InitializeDisplaySettings(1, New String() {"VACC"}, New Color() {Color.Blue})
        Call InitializeParameters(1, New String() {"Periods"}, New enuParamType() {enuParamType.enuParamTypeInteger}, New Single() {14})
        Call InitializeParameterDisplaySettings(New Single() {2}, New Single() {200})
        Call InitializeOptimization(New Single() {2}, New Single() {200}, New Single() {1}, New Boolean() {True})
    End Sub

    ''' <summary>Positions of the parameters in mafParamValue.</summary>
    Public Enum enuParameters
        ''' <summary>
        ''' eLength names slot 0, the Periods parameter registered in the constructor. The methods
        ''' below index with the literal 0 instead, so any reordering of parameters has to be
        ''' applied in both places.
        ''' </summary>
        eLength = 0
    End Enum

    Public Overrides Sub Plot(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotExBase, ByVal oSignals As EldeLin.CVoteLineBase)
        Const PROCNAME As String = "Plot"

        Dim sNativeStack As String = String.Empty

        Try

            Dim afVolAccum() As Single

            With oDP

                ' The plotted range 0 to NumRec - 1 matches the NumRec records passed to the
                ' calculation. On a False result, the chart is left untouched.
                If oIndicators.indVolAccumulation(0, .NumRec, .ArrOpen, .ArrHigh, .ArrLow, .ArrClose, .ArrVolume, Me.ParameterValue(0), 0, afVolAccum) = True Then
                    oPlot.PlotFullIndicator(0, .NumRec - 1, afVolAccum, manLineColor(0), manLineStyle(0), manLineWidth(0), afVolAccum, afVolAccum)
                    oPlot.PlotFullScaleAuto(afVolAccum, afVolAccum)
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

            ' A fractional value such as 1.5 also fails, because the Single is compared directly
            ' with 2 without any rounding.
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
                GetEntryFilterData = oIndicators.indVolAccumulation(0, .NumRec, .ArrOpen, .ArrHigh, .ArrLow, .ArrClose, .ArrVolume, Me.ParameterValue(0), 0, afLongIndicator)
                ' afShortIndicator is set only on success, and it then refers to the same array as
                ' afLongIndicator rather than a copy of it.
                If GetEntryFilterData = True Then afShortIndicator = afLongIndicator
                bSeperateArrays = False
            End With

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
            ' After a caught exception, the function falls out of the Catch block and returns
            ' whatever was last assigned to GetEntryFilterData. That value is False if the library
            ' call itself threw.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try

    End Function
End Class
