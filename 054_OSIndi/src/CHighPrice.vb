' Exposes each bar's high price as a price-based indicator with no parameters. No calculation
' library is used. Plot draws ArrHigh directly on the price chart. GetEntryFilterData returns the
' same data for both long and short sides and reports success unless the exception filter catches
' something.
Option Strict On
Imports System.Runtime.InteropServices
Imports EldeLin

Public NotInheritable Class CHighPrice

  Inherits CIndicatorBase

  Public Sub New()
      MyBase.New()
      Call InitializeIndicator(enuIndicatorType.enuIndicatorTypePriceBased)
      Call InitializeDescription("High Price", "HIGH", "High price of each bar")
      Call InitializeDisplaySettings(1, New String() {"High"}, New Color() {Color.Blue})
      Call InitializeParameters(0, New String() {}, New enuParamType() {}, New Single() {})
  End Sub

  Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)

    Dim sNativeStack As String = String.Empty

    Try
      With oDP
        ' PlotPriceIndicator takes no minimum or maximum arrays, and no scaling call follows it
        ' here.
        oPlot.PlotPriceIndicator(0, .NumRec - 1, oDP.ArrHigh, manLineColor(0), manLineStyle(0), manLineWidth(0))
      End With
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
    End Try

  End Sub

  Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

    Dim sNativeStack As String = String.Empty

    Try
      ' With no parameters there is nothing to validate.
      Return True
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
    End Try
  End Function


  Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

    Dim sNativeStack As String = String.Empty

    Try
      With oDP
        ' Both outputs receive whatever ArrHigh returns, with no Clone, so if it hands back one
        ' stored array the caller gets two references to it.
        afLongIndicator = oDP.ArrHigh
        afShortIndicator = oDP.ArrHigh
        bSeperateArrays = False
      End With
      ' If the catch runs, execution falls past the Try and the function returns False by default.
      Return True
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
    End Try
  End Function

End Class
