' Computes a forecast oscillator and a time series forecast from closing prices, using two integer
' parameters, periods and weight, with defaults 14 and 3. ValidParameters requires at least two
' periods. Plot runs the library calculation and builds per-bar minimum and maximum arrays across
' both outputs, so the two lines share one scale. It draws each line from the first bar where that
' line can hold data. GetEntryFilterData runs the same calculation but returns only the
' oscillator, as independent long and short copies.
Option Strict On
Imports System.Runtime.InteropServices
Imports EldeLin

Public Class CForecastOscillator

  Inherits CIndicatorBase

  Public Sub New()
      MyBase.New()
      Call InitializeIndicator(enuIndicatorType.enuIndicatorTypeZeroBased)
      Call InitializeDescription("Forecast Oscillator", "FOSC", "Forecast oscillator and time series forecast")
      Call InitializeDisplaySettings(2, New String() {"FOSC", "TSF"}, New Color() {Color.Blue, Color.Red})
      ' Both parameters are integers; the display and optimization ranges below are 2 to 200 for
      ' periods and 1 to 50 for weight, stepping by one.
      Call InitializeParameters(2, New String() {"Periods", "Weight"}, New enuParamType() {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger}, New Single() {14, 3})
      Call InitializeParameterDisplaySettings(New Single() {2, 1}, New Single() {200, 50})
      Call InitializeOptimization(New Single() {2, 1}, New Single() {200, 50}, New Single() {1, 1}, New Boolean() {True, True})
  End Sub

  ''' <summary>
  ''' Equals the most negative finite Single value.
  ''' </summary>
  Public Const FLT_FLOOR As Single = -3.4028235E+38F

  Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

    Dim sNativeStack As String = String.Empty

    Try
      If (Me.ParameterValue(0) >= 2) Then
        Return True
      Else
        sErrorDescription = "Periods cannot be less than two."
        ' If the filter catches an exception instead, the function ends without a Return and
        ' yields False by default.
        Return False
      End If
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
    End Try

  End Function

  Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)

    Dim sNativeStack As String = String.Empty
    Dim lForecastPeriod As Integer
    Dim lForecastWeight As Integer
    Dim afFO() As Single
    Dim afTSF() As Single
    Dim afClose() As Single
    Dim afMin() As Single
    Dim afMax() As Single

    Try
      lForecastPeriod = CInt(Me.ParameterValue(0))
      lForecastWeight = CInt(Me.ParameterValue(1))
      afClose = oDP.ArrClose
      With oDP
        If (oIndicators.indForecastOscillator(0, .NumRec - 1, lForecastPeriod, lForecastWeight, afClose, afFO, afTSF) = True) Then
          ' Bounds are taken across both output series so the oscillator and the forecast plot
          ' against a common scale.
          afMin = oIndicators.indMinArray(0, oDP.NumRec, afFO, afTSF)
          afMax = oIndicators.indMaxArray(0, oDP.NumRec, afFO, afTSF)
          oPlot.PlotFullIndicator(lForecastPeriod, .NumRec - 1, afFO, manLineColor(0), Me.LineStyle(0), Me.LineWidth(0), afMin, afMax)
          ' The forecast line starts later than the oscillator: with the defaults 14 and 3, the
          ' oscillator starts at bar 14 and the forecast at bar 14 + 3 - 1 = 16.
          oPlot.PlotFullIndicator((lForecastPeriod + lForecastWeight - 1), .NumRec - 1, afTSF, manLineColor(1), Me.LineStyle(1), Me.LineWidth(1), afMin, afMax)
          oPlot.PlotFullScaleAuto(afMin, afMax)
        End If
      End With
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
    End Try

  End Sub

  Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

    Dim sNativeStack As String = String.Empty
    Dim bRetVal As Boolean
    Dim lForecastPeriod As Integer
    Dim lForecastWeight As Integer
    Dim afFO() As Single
    Dim afTSF() As Single
    Dim afClose() As Single

    Try
      lForecastPeriod = CInt(Me.ParameterValue(0))
      lForecastWeight = CInt(Me.ParameterValue(1))
      afClose = oDP.ArrClose
      With oDP
        bRetVal = oIndicators.indForecastOscillator(0, .NumRec - 1, lForecastPeriod, lForecastWeight, afClose, afFO, afTSF)
        ' Only the oscillator feeds the filter and the forecast series is dropped; cloning gives
        ' the caller two arrays it can change independently.
        afLongIndicator = CType(afFO.Clone, Single())
        afShortIndicator = CType(afFO.Clone, Single())
        bSeperateArrays = False
      End With
      Return bRetVal
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
    End Try
  End Function

End Class
