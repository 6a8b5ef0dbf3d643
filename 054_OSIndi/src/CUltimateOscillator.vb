' Wraps the library's ultimate oscillator, which combines high, low and close over three integer
' periods: short, medium and long, with defaults 7, 14 and 28. Plot computes the series, draws it
' with bounds taken from the data, and adds one labelled guide level at 50. ValidParameters checks
' that each period is at least 2 but does not compare the periods with each other.
' GetEntryFilterData feeds the same series to both long and short. Exceptions that
' FilterNativeException accepts are logged and not rethrown.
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
Imports EldeLin.modOTMath
Imports EldeLin.enuPCDChartZone

Public NotInheritable Class CUltimateOscillator
    Inherits CIndicatorBase

    Public Sub New()
        MyBase.New()
        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypeOscillator)
        Call InitializeDescription("Ultimate Oscillator", "ULTO", "Ultimate oscillator over short, medium and long periods")
        Call InitializeDisplaySettings(1, New String() {"ULTO"}, New Color() {Color.Blue})
        ' The parameter order is short, medium, long, matching mafParamValue(0) to
        ' mafParamValue(2) in every call below.
        Call InitializeParameters(3, New String() {"Short Periods", "Medium Periods", "Long Periods"}, New enuParamType() {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger}, New Single() {7, 14, 28})
        ' The maximum is 100 for the short and medium periods but 200 for the long one. The
        ' optimisation ranges below use the same limits.
        Call InitializeParameterDisplaySettings(New Single() {2, 2, 2}, New Single() {100, 100, 200})
        Call InitializeOptimization(New Single() {2, 2, 2}, New Single() {100, 100, 200}, New Single() {1, 1, 1}, New Boolean() {True, True, True})
    End Sub

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
        Dim sMsg As String = String.Empty
        Dim afData() As Single
        Dim strIncrements(0) As String
        Dim afIncrements(0) As Single

        Try
            With oDP
                ' All three periods are rounded with CInt and passed in order after the three
                ' price arrays.
                If (oIndicators.indUltimateOscillator(0, .NumRec, .ArrHigh(), _
                    .ArrLow(), .ArrClose(), CInt(mafParamValue(0)), CInt(mafParamValue(1)), CInt(mafParamValue(2)), _
                    afData)) Then

                    ' The series serves as both bound arrays, so the plotted range follows the
                    ' data.
                    oPlot.PlotFullIndicator(0, .NumRec - 1, afData, _
                                  manLineColor(0), manLineStyle(0), manLineWidth(0), afData, _
                                  afData)

                    ' Custom centrelines
                    strIncrements(0) = "50"
                    ' This is a single entry, matching the count of 1 passed to
                    ' PlotFullScaleCustom. Adding a level means growing both arrays and the count
                    ' together.
                    afIncrements(0) = 50

                    ' Plot the custom scale
                    oPlot.PlotFullScaleCustom(1, afIncrements, _
                                              strIncrements, afData, afData, True, oPlot.Palette(enuPCDPalette.enuPalScale))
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
            ' Each period is checked separately, and the first one below 2 decides the message.
            If (mafParamValue(0) < 2) Then
                sErrorDescription = "Short Periods cannot be less than two (2)."
                Return False
            End If
            If (mafParamValue(1) < 2) Then
                sErrorDescription = "Medium Periods cannot be less than two (2)."
                Return False
            End If
            If (mafParamValue(2) < 2) Then
                sErrorDescription = "Long Periods cannot be less than two (2)."
                Return False
            End If

            ' The periods' order is not checked, so a set like 50/14/28 passes validation.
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
                GetEntryFilterData = oIndicators.indUltimateOscillator(0, .NumRec, .ArrHigh(), _
                    .ArrLow(), .ArrClose(), CInt(mafParamValue(0)), CInt(mafParamValue(1)), CInt(mafParamValue(2)), _
                    afLongIndicator)

                If (GetEntryFilterData) Then
                    ' Both outputs refer to the same array object, and they are only set when the
                    ' library call succeeds.
                    afShortIndicator = afLongIndicator
                End If

                ' This is set on every call, whatever the calculation returned.
                bSeperateArrays = False
            End With
        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
            modOTError.LogError(ex, Err.Number, Err.Description, _
                (ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMsg), False)
        End Try
    End Function
End Class
