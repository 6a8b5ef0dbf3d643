' Tracks the highest high over a rolling number of periods as a price-based indicator drawn on the
' price chart. A single integer Periods parameter, with default 20 and range 1 to 200, is read
' straight from mafParamValue and converted with CInt for indHighestHigh. Plot draws the result
' only when the library call succeeds. GetEntryFilterData returns the result as separate long and
' short copies.
Option Strict On
Imports System.Runtime.InteropServices
Imports EldeLin

Public NotInheritable Class CHighestHigh

  Inherits CIndicatorBase

  Public Sub New()
      MyBase.New()
      Call InitializeIndicator(enuIndicatorType.enuIndicatorTypePriceBased)
      Call InitializeDescription("Highest High Price", "HHV", "Highest high over the periods")
      Call InitializeDisplaySettings(1, New String() {"HHV"}, New Color() {Color.Blue})
      Call InitializeParameters(1, New String() {"Periods"}, New enuParamType() {enuParamType.enuParamTypeInteger}, New Single() {20})
      Call InitializeParameterDisplaySettings(New Single() {1}, New Single() {200})
      Call InitializeOptimization(New Single() {1}, New Single() {200}, New Single() {1}, New Boolean() {True})
  End Sub

  Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)

    Dim sNativeStack As String = String.Empty
    Dim afHH() As Single

    Try
      With oDP
        ' CInt rounds a fractional period to the nearest integer, with halves going to the even
        ' value, so 2.5 becomes 2.
        If (oIndicators.indHighestHigh(0, .NumRec, .ArrHigh, CInt(mafParamValue(0)), afHH) = True) Then
          oPlot.PlotPriceIndicator(0, .NumRec - 1, afHH, manLineColor(0), manLineStyle(0), manLineWidth(0))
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
        ' bRetVal keeps its default False if the filter catches an exception, so failure is what
        ' gets returned.
        bRetVal = oIndicators.indHighestHigh(0, .NumRec, .ArrHigh, CInt(mafParamValue(0)), afLongIndicator)
        If (bRetVal = True) Then
          ' Cloning gives the short side its own array, so changes to one series do not affect the
          ' other.
          afShortIndicator = CType(afLongIndicator.Clone, Single())
        End If
        bSeperateArrays = False
      End With
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
    End Try
    Return bRetVal
  End Function

End Class
