' Draws the library's TRIX momentum of closing prices as a zero-based indicator with one integer
' period, default 15, which may range from 2 to 200. Plot computes the series and scales the chart
' from the series values, with no fixed band. ValidParameters enforces a period of at least 2, and
' GetEntryFilterData returns one array for both trade sides. Exceptions that pass the
' native-exception filter are logged rather than thrown.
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
Imports EldeLin.enuSignalLineType
Imports EldeLin.modOTMath

Public NotInheritable Class CTrixMomentum
    Inherits CIndicatorBase

    Public Sub New()
        MyBase.New()
        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypeZeroBased)
        Call InitializeDescription("TRIX Momentum", "TRIXM", "Momentum of the TRIX")
        Call InitializeDisplaySettings(1, New String() {"TRIXM"}, New Color() {Color.Blue})
        Call InitializeParameters(1, New String() {"Periods"}, New enuParamType() {enuParamType.enuParamTypeInteger}, New Single() {15})
        Call InitializeParameterDisplaySettings(New Single() {2}, New Single() {200})
        Call InitializeOptimization(New Single() {2}, New Single() {200}, New Single() {1}, New Boolean() {True})
    End Sub

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
        Dim sMsg As String = String.Empty
        Dim afData() As Single

        Try
            With oDP
                ' The computation spans every record, and the plot happens only if the library
                ' reports success.
                If (oIndicators.indTrixMomentum(0, .NumRec, .ArrClose(), _
                    CInt(mafParamValue(0)), afData)) Then

                    ' The series doubles as its own lower and upper bound arrays, so the plot
                    ' range tracks the values instead of a preset band.
                    oPlot.PlotFullIndicator(0, .NumRec - 1, afData, manLineColor(0), manLineStyle(0), manLineWidth(0), afData, afData)
                    ' The automatic scale takes its limits from the same series.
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
            ' A period of exactly 2 passes. Anything smaller is refused with the message below.
            If (mafParamValue(0) < 2) Then
                sErrorDescription = "Periods cannot be less than two (2)."
                Return False
            End If

            ' This is only reached after the check. A logged exception leaves the default False.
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
                GetEntryFilterData = oIndicators.indTrixMomentum(0, .NumRec, .ArrClose(), _
                     CInt(mafParamValue(0)), afLongIndicator)

                If (GetEntryFilterData) Then
                    ' Assigning the array shares the same object, so the short side sees the same
                    ' values as the long side.
                    afShortIndicator = afLongIndicator
                End If

                ' This flag is set to False even when the calculation failed.
                bSeperateArrays = False
            End With
        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
            modOTError.LogError(ex, Err.Number, Err.Description, _
                (ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMsg), False)
        End Try
    End Function
End Class
