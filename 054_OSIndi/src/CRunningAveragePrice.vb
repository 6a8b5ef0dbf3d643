Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Runtime.InteropServices

Imports EldeLin

''' <summary>
''' Plots a running average of closing prices, computed by the indicator library.
''' </summary>
Public NotInheritable Class CRunningAveragePrice
    Inherits CIndicatorBase

    Public Sub New()
        MyBase.New()
        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypeLevel)
        Call InitializeDescription("Running Average Price", "RAP", "Running average of closing prices")
        Call InitializeDisplaySettings(1, New String() {"RAP"}, New Color() {Color.Blue})
        Call InitializeParameters(0, New String() {}, New enuParamType() {}, New Single() {})
    End Sub
    '
    ' ValidParameters: Return true if we have a valid setup, false otherwise
    '
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        Const sPROC As String = "CRunningAveragePrice.ValidParameters"

        Dim sNativeErrInfo As String = String.Empty

        Try
            Return True
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeErrInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
        Finally
        End Try
    End Function

    '
    ' Plot: Given a DP, indicator collection, and plot object, what should be done to display this indicator
    '           on the passed plot?
    '
    Public Overrides Sub Plot(oDP As CNSDPBase, oIndicators As CIndicatorLibBase, oPlot As CSystemPlotExBase, oSignals As CVoteLineBase)
        Const sPROC As String = "CRunningAveragePrice.Plot"
        
        Dim sNativeErrInfo As String = String.Empty
        
        Try
            ' The computed array is not kept after plotting.
            Call PlotIndicator(oDP, Nothing, oIndicators, oPlot, True)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeErrInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
        Finally
        End Try
    End Sub

    '
    ' GetEntryFilterData: Given a DP, indicator collection, and array to put long/short buy indicators in, fill
    '           the arrays up and return true if used as a buy indicator. Return false if this indicator cannot
    '           be used as a buy indicator, or there was an error.
    '
    Public Overrides Function GetEntryFilterData(oDP As CNSDPBase, oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        Const sPROC As String = "CRunningAveragePrice.GetEntryFilterData"
        
        Dim sNativeErrInfo As String = String.Empty
        
        Try
            bSeperateArrays = False
            
            If (Me.PlotIndicator(oDP, afLongIndicator, oIndicators, Nothing, False) = False) Then Return False
            
            ' Both names refer to the same array.
            afShortIndicator = afLongIndicator
            
            Return True
                        
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeErrInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
        Finally
        End Try
        
    End Function

    '
    ' Private function to plot indicator line
    '
    Private Function PlotIndicator(oDP As CNSDPBase, ByRef afIndicator() As Single, oIndicators As CIndicatorLibBase, oPlot As CSystemPlotBase, bShouldPlot As Boolean) As Boolean
        Const sPROC As String = "CRunningAveragePrice.PlotIndicator"

        ' On False, nothing is drawn and the caller gets False.
        If (oIndicators.indRunningAveragePrice(0, oDP.NumRec, oDP.ArrClose(), afIndicator) = False) Then Return False
        '
        ' Draw the picture
        '
        If (bShouldPlot And True) Then
            Call oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afIndicator, manLineColor(0), manLineStyle(0), manLineWidth(0), afIndicator, afIndicator)
            Call oPlot.PlotFullScaleAuto(afIndicator, afIndicator)
        End If
        Return True
    End Function
End Class
