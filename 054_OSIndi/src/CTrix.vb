' Wraps the library's TRIX calculation over closing prices as a zero-based indicator with one
' integer period, default 15, which may range from 2 to 200 for display and optimisation. Plot
' computes the full series and draws it on a scale taken from the data itself rather than a fixed
' band. ValidParameters rejects periods below 2. GetEntryFilterData reuses the same series for
' long and short. Exceptions that FilterNativeException accepts are logged and swallowed.
Option Strict On
Option Explicit On

Imports System.Windows.Forms
Imports EldeLin
Imports EldeLin.CParameterBase.enuParameterType
Imports EldeLin.CParameterBase
Imports EldeLin.enuHorizontalAlignment
Imports EldeLin.enuFillStyle
Imports EldeLin.enuLineStyle
Imports EldeLin.enuVerticalAlignment
Imports EldeLin.enuPCDChartZone
Imports EldeLin.modOTMath

Public NotInheritable Class CTrix
    Inherits CIndicatorBase

    Public Sub New()
        MyBase.New()
        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypeZeroBased)
        Call InitializeDescription("TRIX", "TRIX", "Rate of change of a triple smoothed exponential average")
        Call InitializeDisplaySettings(1, New String() {"TRIX"}, New Color() {Color.Blue})
        ' There is one parameter, so every lookup below uses mafParamValue(0).
        Call InitializeParameters(1, New String() {"Periods"}, New enuParamType() {enuParamType.enuParamTypeInteger}, New Single() {15})
        Call InitializeParameterDisplaySettings(New Single() {2}, New Single() {200})
        Call InitializeOptimization(New Single() {2}, New Single() {200}, New Single() {1}, New Boolean() {True})
    End Sub

    Private mnChartZone As enuPCDChartZone

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
        Dim sMsg As String = String.Empty
        Dim afData() As Single

        Try
            With oDP
                ' CInt rounds the stored Single to the nearest integer, with halves going to the
                ' even value, before the library sees it.
                If (oIndicators.indTrix(0, .NumRec, .ArrClose(), _
                    CInt(mafParamValue(0)), afData)) Then

                    ' The data array is passed as both the lower and upper bound arrays, so the
                    ' plot bounds follow the series instead of a fixed range.
                    oPlot.PlotFullIndicator(0, .NumRec - 1, afData, _
                                                       manLineColor(0), manLineStyle(0), manLineWidth(0), afData, _
                                                       afData)
                    ' The scale is derived from the same series, so its extremes set the visible
                    ' range.
                    oPlot.PlotFullScaleAuto(afData, afData)
                End If
            End With
        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
            modOTError.LogError(ex, Err.Number, Err.Description, _
                (ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMsg), False)
        End Try
    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        Dim sMsg As String = String.Empty

        Try
            ' Any value under 2 fails, including fractional values such as 1.9.
            If (mafParamValue(0) < 2) Then
                sErrorDescription = "Periods cannot be less than two (2)."
                Return False
            End If

            ValidParameters = True
        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
            modOTError.LogError(ex, Err.Number, Err.Description, _
                (ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMsg), False)
        End Try
    End Function

    Public Overrides Function GetEntryFilterData(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByRef _
        afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        Dim sMsg As String = String.Empty

        Try
            With oDP
                GetEntryFilterData = oIndicators.indTrix(0, .NumRec, .ArrClose(), _
                     CInt(mafParamValue(0)), afLongIndicator)

                If (GetEntryFilterData) Then
                    ' Both outputs refer to one shared array object. They are only assigned when
                    ' the calculation succeeded.
                    afShortIndicator = afLongIndicator
                End If

                ' This is cleared on every call, so callers read afLongIndicator for both
                ' directions.
                bSeperateArrays = False
            End With
        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
            modOTError.LogError(ex, Err.Number, Err.Description, _
                (ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMsg), False)
        End Try
    End Function
End Class
