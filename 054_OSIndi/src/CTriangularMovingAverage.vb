' Computes a triangular moving average of closing prices over one integer period and provides it
' to the host in two ways: as a plotted price line and as entry-filter arrays. The constructor
' registers the name, colour and parameter ranges. Plot and GetEntryFilterData both call
' indTriangularMovingAverage over records 0 to NumRec using CInt of mafParamValue(0), so the
' plotted line and the filter use the same values. Each overridden method catches exceptions that
' pass FilterNativeException and logs them with the native stack text.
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

''' <summary>
''' Triangular moving average of closing prices over a single period, drawn with PlotPriceIndicator.
''' </summary>
Public NotInheritable Class CTriangularMovingAverage
    Inherits CIndicatorBase

    Public Sub New()
        MyBase.New()
        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypePriceBased)
        Call InitializeDescription("Triangular Moving Average", "TMA", "Triangular moving average of closing prices")
        Call InitializeDisplaySettings(1, New String() {"TMA"}, New Color() {Color.Blue})
        ' Registers one integer parameter, Periods, with a default value of 20, read later as
        ' mafParamValue(0).
        Call InitializeParameters(1, New String() {"Periods"}, New enuParamType() {enuParamType.enuParamTypeInteger}, New Single() {20})
        ' Sets the parameter's display range to 1 through 200. ValidParameters checks only the
        ' lower bound.
        Call InitializeParameterDisplaySettings(New Single() {1}, New Single() {200})
        ' Sets the single parameter's optimization range to 1 through 200, stepping by 1, with its
        ' flag set to True.
        Call InitializeOptimization(New Single() {1}, New Single() {200}, New Single() {1}, New Boolean() {True})
    End Sub

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
        Dim sMsg As String = String.Empty
        Dim afData() As Single

        Try
            With oDP
                ' CInt rounds to the nearest even integer on a half, so 2.5 becomes 2 and 20.6
                ' becomes 21. If the calculation returns False, nothing is plotted.
                If (oIndicators.indTriangularMovingAverage(0, .NumRec, .ArrClose(), _
                    CInt(mafParamValue(0)), afData)) Then

                    ' PlotPriceIndicator takes no scale bounds, unlike the oscillators in this
                    ' set.
                    oPlot.PlotPriceIndicator(0, .NumRec - 1, afData, _
                                       manLineColor(0), manLineStyle(0), manLineWidth(0))
                End If
            End With
        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
            modOTError.LogError(ex, Err.Number, Err.Description, _
                (ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMsg), False)
        End Try
    End Sub

    ''' <summary>
    ''' If an exception is caught, the function returns its default of False and leaves
    ''' sErrorDescription unset.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        Dim sMsg As String = String.Empty

        Try
            ' A period of one is accepted here, while the TRIX classes require two. A value such
            ' as 1.4 passes and CInt rounds it to 1.
            If (mafParamValue(0) < 1) Then
                sErrorDescription = "Periods cannot be less than one (1)."
                Return False
            End If

            ' This line is reached only when the period is at least one.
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
                ' The result is written into afLongIndicator by reference. As in ValidParameters,
                ' a caught exception leaves the return value False.
                GetEntryFilterData = oIndicators.indTriangularMovingAverage(0, .NumRec, .ArrClose(), _
                     CInt(mafParamValue(0)), afLongIndicator)

                ' Both sides share one array reference, flagged by bSeperateArrays = False. This
                ' assignment runs whether or not the calculation succeeded, so only the return
                ' value shows failure.
                afShortIndicator = afLongIndicator

                bSeperateArrays = False
            End With
        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
            modOTError.LogError(ex, Err.Number, Err.Description, _
                (ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMsg), False)
        End Try
    End Function
End Class
