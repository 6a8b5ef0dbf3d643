' Computes the typical price from high, low and close through the indicator library and overlays
' it on the price chart. There are no parameters, so validation always passes unless an exception
' is logged. The entry filter returns one series for both long and short.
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

Public NotInheritable Class CTypicalPrice
    Inherits CIndicatorBase

    Public Sub New()
        MyBase.New()
        ' Because the type is price-based, Plot draws the series with PlotPriceIndicator and adds
        ' no separate scale.
        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypePriceBased)
        Call InitializeDescription("Typical Price", "TYPICAL", "Typical price of high, low and close")
        Call InitializeDisplaySettings(1, New String() {"Typical"}, New Color() {Color.Blue})
        ' Zero parameters with empty arrays means no mafParamValue entries exist. No display or
        ' optimisation ranges are set up.
        Call InitializeParameters(0, New String() {}, New enuParamType() {}, New Single() {})
    End Sub

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
        Dim sMsg As String = String.Empty
        Dim afData() As Single

        Try
            With oDP
                ' High, low and close are passed in that order across all NumRec records, and the
                ' line is drawn only on success.
                If (oIndicators.indTypicalPrice(0, .NumRec, .ArrHigh(), .ArrLow(), .ArrClose(), afData)) Then

                    ' No scale arrays are passed here, unlike the oscillators, because the line
                    ' sits on the price axis.
                    oPlot.PlotPriceIndicator(0, .NumRec - 1, afData, _
                                       manLineColor(0), manLineStyle(0), manLineWidth(0))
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
            ' Nothing can make validation fail. Only an exception caught by the filter leaves the
            ' default False.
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
                ' This uses the same library call and inputs as Plot, so the filter data match the
                ' drawn line.
                GetEntryFilterData = oIndicators.indTypicalPrice(0, .NumRec, .ArrHigh(), .ArrLow(), _
                    .ArrClose(), afLongIndicator)

                If (GetEntryFilterData) Then
                    ' Both outputs then refer to the same array.
                    afShortIndicator = afLongIndicator
                End If

                ' This is cleared even when the calculation failed.
                bSeperateArrays = False
            End With
        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
            modOTError.LogError(ex, Err.Number, Err.Description, _
                (ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMsg), False)
        End Try
    End Function
End Class
