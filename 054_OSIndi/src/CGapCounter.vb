' Counts price gaps in a rolling window from open, high, low and close data, as a level-type
' indicator. It takes five parameters: periods, gap size, price unit, ATR periods and gap method.
' The gap method value decides which gap directions are counted; it is turned into two flags that
' go to indGapCounter along with the other settings. ValidParameters checks ranges in a fixed
' order and reports the first failure. Plot and GetEntryFilterData each repeat the flag setup and
' a short guard before calling the library.
Option Strict On
Imports System.Runtime.InteropServices
Imports EldeLin

Public NotInheritable Class CGapCounter

  Inherits CIndicatorBase

  Public Sub New()
      MyBase.New()
      Call InitializeIndicator(enuIndicatorType.enuIndicatorTypeLevel)
      Call InitializeDescription("Gap Counter", "GAPS", "Number of price gaps over the periods")
      Call InitializeDisplaySettings(1, New String() {"Gaps"}, New Color() {Color.Blue})
      ' Defaults are 20 periods, gap size 1, price unit 2, 14 ATR periods and gap method 2, which
      ' counts gaps in either direction.
      Call InitializeParameters(5, New String() {"Periods", "Gap Size", "Price Unit", "ATR Periods", "Gap Method"}, New enuParamType() {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger}, New Single() {20, 1, 2, 14, 2})
      Call InitializeParameterDisplaySettings(New Single() {1, 0, 1, 1, 0}, New Single() {200, 10, 3, 200, 2})
      Call InitializeOptimization(New Single() {1, 0, 1, 1, 0}, New Single() {200, 10, 3, 200, 2}, New Single() {1, 0.5F, 1, 1, 1}, New Boolean() {True, False, False, True, False})
  End Sub

  ''' <summary>
  ''' Values match the 0 to 2 range accepted for the Gap Method parameter, which is cast straight to
  ''' this enum.
  ''' </summary>
  Public Enum enuGapMethod
    enuGapUp = 0
    enuGapDown = 1
    enuGapEither = 2
  End Enum

  Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

    Dim sNativeStack As String = String.Empty
    Dim bRetVal As Boolean

    Try
      ' Each Exit Try leaves bRetVal at its default False, so only input that passes all three
      ' checks returns True; the first failing check sets the message.
      If ((Me.ParameterValue(0) < 1) Or (Me.ParameterValue(3) < 1)) Then
        sErrorDescription = "Periods cannot be less than one (1)."
        Exit Try
      End If

      If ((Me.ParameterValue(4) < 0) Or (Me.ParameterValue(4) > 2)) Then
        sErrorDescription = "Invalid Gap method value!"
        Exit Try
      End If

      ' Price Unit must lie in 1 to 3 before Plot casts it to enuPriceUnit.
      If ((Me.ParameterValue(2) < 1) Or (Me.ParameterValue(2) > 3)) Then
        sErrorDescription = "Invalid Price Unit value!"
        Exit Try
      End If

      bRetVal = True
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
    End Try
    Return bRetVal

  End Function

  Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)

    Dim sNativeStack As String = String.Empty
    Dim afValue() As Single
    Dim afGC() As Single
    Dim eGapMethod As enuGapMethod
    Dim eUnit As enuPriceUnit
    Dim bIncGapUp As Boolean
    Dim bIncGapDn As Boolean

    Try
      eGapMethod = CType(Me.ParameterValue(4), enuGapMethod)
      eUnit = CType(Me.ParameterValue(2), enuPriceUnit)
      ' For example, method 2 sets both flags, method 0 sets only the up flag and method 1 sets
      ' only the down flag.
      bIncGapUp = ((eGapMethod = enuGapMethod.enuGapEither) Or (eGapMethod = enuGapMethod.enuGapUp))
      bIncGapDn = ((eGapMethod = enuGapMethod.enuGapEither) Or (eGapMethod = enuGapMethod.enuGapDown))
      With oDP

        '   valid parameters?
        If ((.NumRec <= 0) Or (Me.ParameterValue(0) <= 0) Or (Me.ParameterValue(3) <= 0)) Then
          ' Leaving early skips the library call when there are no records or either period count
          ' is not positive.
          Exit Sub
        End If

        If (oIndicators.indGapCounter(0, .NumRec, .ArrOpen, .ArrHigh, .ArrLow, .ArrClose, CInt(Me.ParameterValue(0)), Me.ParameterValue(1), eUnit, CInt(Me.ParameterValue(3)), bIncGapUp, bIncGapDn, afGC) = True) Then
          ' ReDim fills a new Single array of matching length with zeros, which serves as the
          ' lower bound so the scale always includes zero.
          ReDim afValue(afGC.Length - 1)
          oPlot.PlotFullScaleAuto(afValue, afGC)
          oPlot.PlotFullIndicator(0, .NumRec - 1, afGC, manLineColor(0), Me.LineStyle(0), Me.LineWidth(0), afValue, afGC)
        End If

      End With
    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
    End Try

  End Sub

  Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

    Dim sNativeStack As String = String.Empty
    Dim bRetVal As Boolean
    Dim eGapMethod As enuGapMethod
    Dim eUnit As enuPriceUnit
    Dim bIncGapUp As Boolean
    Dim bIncGapDn As Boolean

    Try
      eGapMethod = CType(Me.ParameterValue(4), enuGapMethod)
      eUnit = CType(Me.ParameterValue(2), enuPriceUnit)
      bIncGapUp = ((eGapMethod = enuGapMethod.enuGapEither) Or (eGapMethod = enuGapMethod.enuGapUp))
      bIncGapDn = ((eGapMethod = enuGapMethod.enuGapEither) Or (eGapMethod = enuGapMethod.enuGapDown))
      With oDP

        '   valid parameters?
        If ((.NumRec <= 0) Or (Me.ParameterValue(0) <= 0)) Then
          ' Returns False with both output arrays and bSeperateArrays left as they were.
          Return False
        End If

        bRetVal = oIndicators.indGapCounter(0, .NumRec, .ArrOpen, .ArrHigh, .ArrLow, .ArrClose, CInt(Me.ParameterValue(0)), Me.ParameterValue(1), eUnit, CInt(Me.ParameterValue(3)), bIncGapUp, bIncGapDn, afLongIndicator)
        If (bRetVal = True) Then
          ' The short series is a clone, so the two returned arrays can be changed independently.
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
