' Wraps the library's money flow calculation, fed with closing prices and volume over a set number
' of periods, as a chart indicator and an entry filter. Plot and GetEntryFilterData each read the
' Periods parameter, pass the whole data range to indCalculateMoneyFlow and use the array it
' fills. Plot draws that array on its own auto-scaled pane. The filter hands the same array back
' for both the long and the short side.
Option Strict On
Option Explicit On

Imports System.Drawing
Imports EldeLin

Public Class CIndMoneyFlow
    Inherits CIndicatorBase

    Public Sub New()
        MyBase.New()
        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypeAccumulation)
        Call InitializeDescription("Money Flow", "MF", "Money flow of closing prices and volume")
        Call InitializeDisplaySettings(1, New String() {"MF"}, New Color() {Color.Blue})
        ' One integer parameter, Periods, defaults to 14; its display and optimization bounds are
        ' 1 to 200 in steps of 1.
        Call InitializeParameters(1, New String() {"Periods"}, New enuParamType() {enuParamType.enuParamTypeInteger}, New Single() {14})
        Call InitializeParameterDisplaySettings(New Single() {1}, New Single() {200})
        Call InitializeOptimization(New Single() {1}, New Single() {200}, New Single() {1}, New Boolean() {True})
    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        Dim sNativeInfo As String = String.Empty

        Try
            ' Periods is the only parameter, and zero or a negative value fails with a message. If
            ' the filter accepts an exception, it is logged and the function returns its default
            ' False; otherwise the exception propagates to the caller.
            If CInt(Me.ParameterValue(0)) > 0 Then
                ValidParameters = True
            Else
                sErrorDescription = "Periods must be greater than 0."
                ValidParameters = False
            End If


        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try
    End Function


    Public Overrides Sub Plot(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotExBase, ByVal oSignals As EldeLin.CVoteLineBase)
        Dim sNativeInfo As String = String.Empty

        Try
            Dim MoneyFlow() As Single = Nothing

            Dim Periods As Integer = CInt(ParameterValue(0))

            ' Plotting happens only when the calculation reports success, so a failed calculation
            ' leaves the pane empty instead of drawing an unfilled array.
            If oIndicators.indCalculateMoneyFlow(0, oDP.NumRec, oDP.ArrClose, oDP.ArrVolume, Periods, MoneyFlow) Then

                ' The indicator array serves as both the low and the high bound, so the pane scale
                ' fits the money flow values themselves.
                oPlot.PlotFullScaleAuto(MoneyFlow, MoneyFlow)

                oPlot.PlotFullIndicator(0, oDP.NumRec - 1, MoneyFlow, _
                                 ColorTranslator.ToWin32(LineColor(0)), LineStyle(0), LineWidth(0), MoneyFlow, MoneyFlow)
            End If

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try

    End Sub


    Public Overrides Function GetEntryFilterData(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        Dim sNativeInfo As String = String.Empty

        Try
            Dim MoneyFlow() As Single = Nothing

            Dim Periods As Integer = CInt(ParameterValue(0))

            ' The library fills afLongIndicator directly and its success flag becomes the result;
            ' if an exception is logged instead, the result stays False.
            GetEntryFilterData = oIndicators.indCalculateMoneyFlow(0, oDP.NumRec, oDP.ArrClose, oDP.ArrVolume, Periods, afLongIndicator)

            ' Money flow has a single line, so the short side receives the same array reference as
            ' the long side.
            afShortIndicator = afLongIndicator

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try
    End Function

End Class
