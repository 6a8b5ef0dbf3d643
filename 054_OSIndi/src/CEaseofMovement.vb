' Computes and plots an Ease of Movement line from bar highs, lows and volume over a configurable
' period, which defaults to 14. The constructor registers a zero-based indicator with one line and
' one integer parameter. Plot and GetEntryFilterData both send the same inputs and
' ParameterValue(0) to the indicator library's calculation. Plot draws the result as a full-panel
' line and auto-scales it. GetEntryFilterData hands the one series back for both long and short
' use.
Option Explicit On

Imports System.Runtime.InteropServices

''' <summary>
''' Full Name: Ease of Movement
''' Short Name: EMV
''' Purpose: Evaluates the amount of volume required to move price.
''' Indicator Type: Volume
''' Inputs: High, Low, Volume
''' Outputs: Single plot
''' </summary>
Public NotInheritable Class CEaseofMovement
    Inherits EldeLin.CIndicatorBase

    Public Sub New()
        MyBase.New()
        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypeZeroBased)
        Call InitializeDescription("Ease of Movement", "EMV", "Ease of movement from high, low and volume")
        Call InitializeDisplaySettings(1, New String() {"EMV"}, New Color() {Color.Blue})
        ' Periods is the only parameter, so ParameterValue(0) below always reads it; its display
        ' and optimization range is 1 to 200 in steps of 1.
        Call InitializeParameters(1, New String() {"Periods"}, New enuParamType() {enuParamType.enuParamTypeInteger}, New Single() {14})
        Call InitializeParameterDisplaySettings(New Single() {1}, New Single() {200})
        Call InitializeOptimization(New Single() {1}, New Single() {200}, New Single() {1}, New Boolean() {True})
    End Sub
#Region "Functions override"
    Public Overrides Sub Plot(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotExBase, ByVal oSignals As EldeLin.CVoteLineBase)
        Dim sSource As String = String.Empty

        Try
            With oDP
                Dim afIndicator() As Single
                ' Nothing is drawn or rescaled when the library reports failure.
                If oIndicators.indEaseOfMovement(0, .NumRec, .ArrHigh(), .ArrLow(), .ArrVolume(), ParameterValue(0), afIndicator) Then
                    ' The same array fills all three array positions here and both positions of
                    ' PlotFullScaleAuto, so no separate series is supplied for them.
                    oPlot.PlotFullIndicator(0, .NumRec - 1, afIndicator, manLineColor(0), manLineStyle(0), manLineWidth(0), afIndicator, afIndicator)
                    oPlot.PlotFullScaleAuto(afIndicator, afIndicator)
                End If
            End With
        Catch oEx As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
            EldeLin.modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Sub
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        Dim sSource As String = String.Empty
        Try
            ' Zero or negative periods are refused; the function then keeps its default False, and
            ' the error text is set only on this branch.
            If ParameterValue(0) < 1 Then
                sErrorDescription = "Periods cannot be less than one (1)."
            Else
                ValidParameters = True
            End If
        Catch oEx As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
            EldeLin.modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Function
    Public Overrides Function GetEntryFilterData(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase _
        , ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        Dim sSource As String = String.Empty

        Try
            With oDP
                ' The result lands in afLongIndicator; on success the short side receives the same
                ' array reference, not a copy.
                GetEntryFilterData = oIndicators.indEaseOfMovement(0, .NumRec, .ArrHigh(), .ArrLow(), .ArrVolume(), ParameterValue(0), afLongIndicator)
                If GetEntryFilterData = True Then
                    afShortIndicator = afLongIndicator
                End If
                ' False tells the caller that long and short share one series; it is set whether
                ' or not the calculation succeeded.
                bSeperateArrays = False
            End With
        Catch oEx As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
            EldeLin.modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Function
#End Region
End Class
