' Tracks the highest volume over a rolling number of periods as a volume-based indicator. It
' reuses indHighestHigh, the same library routine the highest-high indicator applies to highs, but
' feeds it ArrVolume. A single integer Periods parameter, with default 20 and range 1 to 200, is
' checked to be at least 1. Plot draws and auto-scales the result. GetEntryFilterData returns the
' result as separate long and short copies.
Option Strict On
Imports System.Runtime.InteropServices
Imports EldeLin

Public NotInheritable Class CHighestVolume

  Inherits CIndicatorBase

  Public Sub New()
      MyBase.New()
      Call InitializeIndicator(enuIndicatorType.enuIndicatorTypeVolumeBased)
      Call InitializeDescription("Highest Volume", "HVV", "Highest volume over the periods")
      Call InitializeDisplaySettings(1, New String() {"HVV"}, New Color() {Color.Blue})
      Call InitializeParameters(1, New String() {"Periods"}, New enuParamType() {enuParamType.enuParamTypeInteger}, New Single() {20})
      Call InitializeParameterDisplaySettings(New Single() {1}, New Single() {200})
      Call InitializeOptimization(New Single() {1}, New Single() {200}, New Single() {1}, New Boolean() {True})
  End Sub

  Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)

    Dim sNativeStack As String = String.Empty
    Dim afHV() As Single

    Try
      With oDP
        ' Any series can be passed where highs are expected; here the volume array takes their
        ' place.
        If (oIndicators.indHighestHigh(0, .NumRec, .ArrVolume, CInt(mafParamValue(0)), afHV) = True) Then
          ' The result serves as its own bound arrays, so the plotted range comes from the
          ' highest-volume values alone.
          oPlot.PlotFullIndicator(0, .NumRec - 1, afHV, manLineColor(0), manLineStyle(0), manLineWidth(0), afHV, afHV)
          oPlot.PlotFullScaleAuto(afHV, afHV)
        End If
      End With
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
    End Try

  End Sub

  Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

    Dim sNativeStack As String = String.Empty

    Try
      ' sanity check - valid period
      If (mafParamValue(0) < 1) Then
        sErrorDescription = "Number of periods needs to be at least 1."
        Return False
      Else
        Return True
      End If
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
    End Try

  End Function

  Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

    Dim sNativeStack As String = String.Empty
    Dim bRetVal As Boolean

    Try
      With oDP
        bRetVal = oIndicators.indHighestHigh(0, .NumRec, .ArrVolume, CInt(mafParamValue(0)), afLongIndicator)
        If (bRetVal = True) Then
          ' The clone keeps the short series separate from the long one, and it is made only after
          ' a successful call.
          afShortIndicator = CType(afLongIndicator.Clone, Single())
        End If
        bSeperateArrays = False
      End With
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
    End Try
    ' False comes back both on a failed library call and when the exception filter catches an
    ' error.
    Return bRetVal
  End Function

End Class
