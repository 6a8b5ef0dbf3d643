' Wraps the library's force index calculation, fed with closing prices and volume, as an indicator
' with no parameters. The constructor registers one blue output line and an empty parameter list,
' so ValidParameters has nothing to check. Plot and GetEntryFilterData both call indForceIndex
' over every record. Plot draws the result and scales the chart from that same array.
' GetEntryFilterData hands the result back as the long and short filter series.
Option Strict On
Imports System.Runtime.InteropServices
Imports EldeLin

Public NotInheritable Class CForceIndex

  Inherits CIndicatorBase

  Public Sub New()
      MyBase.New()
      Call InitializeIndicator(enuIndicatorType.enuIndicatorTypeZeroBased)
      Call InitializeDescription("Force Index", "FORCE", "Force index of closing prices and volume")
      Call InitializeDisplaySettings(1, New String() {"Force"}, New Color() {Color.Blue})
      Call InitializeParameters(0, New String() {}, New enuParamType() {}, New Single() {})
  End Sub

  Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)

    Dim sNativeStack As String = String.Empty
    Dim afFI() As Single

    Try
      With oDP
        ' The plot and scale calls run only when the library reports success; on failure nothing
        ' is drawn.
        If (oIndicators.indForceIndex(0, .NumRec, .ArrClose, .ArrVolume, afFI) = True) Then
          ' The indicator array is passed as its own lower and upper bound arrays, so the plotted
          ' range follows its values alone.
          oPlot.PlotFullIndicator(0, .NumRec - 1, afFI, manLineColor(0), manLineStyle(0), manLineWidth(0), afFI, afFI)
          oPlot.PlotFullScaleAuto(afFI, afFI)
        End If
      End With
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
    End Try

  End Sub

  Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

    Dim sNativeStack As String = String.Empty

    Try
      Return True
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
    End Try

  End Function

  Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

    Dim sNativeStack As String = String.Empty
    Dim bRetVal As Boolean

    Try
      With oDP
        bRetVal = oIndicators.indForceIndex(0, .NumRec, .ArrClose, .ArrVolume, afLongIndicator)
        If (bRetVal = True) Then
          ' Both outputs then refer to the same array object, not copies; the short side is left
          ' untouched when the calculation fails.
          afShortIndicator = afLongIndicator
        End If
        bSeperateArrays = False
      End With
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
    End Try
    Return bRetVal

  End Function

End Class
