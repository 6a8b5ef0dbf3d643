' Computes the standard deviation of closing prices over a chosen period, either drawing it as a
' full indicator with automatic scaling or returning it as entry-filter data. The constructor
' registers it as a level-type indicator with one blue line and one integer "Periods" parameter
' (default 20, range 2 to 200). ValidParameters enforces the same lower bound. Plot and
' GetEntryFilterData both compute the series through the indicator library, with the period
' rounded by CInt. Exceptions admitted by the native-exception filter are logged and leave the
' result False.
Option Strict Off
Option Explicit On

Imports System.Math
Imports OSUtility

Public NotInheritable Class CStandardDev
    Inherits EldeLin.CIndicatorBase

    Public Sub New()
        MyBase.New()
        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypeLevel)
        Call InitializeDescription("Standard Deviation", "STD", "Standard deviation of closing prices")
        Call InitializeDisplaySettings(1, New String() {"STD"}, New Color() {Color.Blue})
        Call InitializeParameters(1, New String() {"Periods"}, New enuParamType() {enuParamType.enuParamTypeInteger}, New Single() {20})
        ' The lower bound of 2, here and in the optimization range, matches the check in
        ' ValidParameters.
        Call InitializeParameterDisplaySettings(New Single() {2}, New Single() {200})
        Call InitializeOptimization(New Single() {2}, New Single() {200}, New Single() {1}, New Boolean() {True})
    End Sub

    Public Overrides Sub Plot(ByVal oDP As EldeLin.CNSDPBase, _
                              ByVal oIndicators As EldeLin.CIndicatorLibBase, _
                              ByVal oPlot As EldeLin.CSystemPlotExBase, _
                              ByVal oSignals As EldeLin.CVoteLineBase)
        Dim sProcName As String = String.Empty
        Dim afIndicator() As Single

        Try
            With oDP
                If oIndicators.indStdDev(0, .NumRec, .ArrClose, CInt(mafParamValue(0)), afIndicator) Then
                    ' The indicator array is also passed for the two trailing array arguments, and
                    ' the same array drives the automatic scale on the next line.
                    oPlot.PlotFullIndicator(0, .NumRec - 1, afIndicator, manLineColor(0), manLineStyle(0), manLineWidth(0), afIndicator, afIndicator)
                    oPlot.PlotFullScaleAuto(afIndicator, afIndicator)
                End If
            End With

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcName)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Sub


    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        Dim sProcName As String = String.Empty

        Try
            ' A period of 1.9 fails this check even though CInt would round it to 2. Exiting here
            ' leaves the result False.
            If mafParamValue(0) < 2 Then
                ' Length of moving average
                sErrorDescription = "Periods cannot be less than two (2)."
                Exit Function
            End If

            ValidParameters = True

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcName)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Function


    Public Overrides Function GetEntryFilterData(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        Dim sProcName As String = String.Empty

        Try
            With oDP
                GetEntryFilterData = oIndicators.indStdDev(0, .NumRec, .ArrClose, CInt(mafParamValue(0)), afLongIndicator)
                ' The short array is assigned only on success, so on failure the caller's
                ' afShortIndicator keeps whatever it already held. Both sides then share one
                ' array, because arrays are reference types.
                If GetEntryFilterData Then afShortIndicator = afLongIndicator
                bSeperateArrays = False
            End With

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcName)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Function

End Class
