' Exposes each bar's closing price as a price-based indicator with no parameters. Plot draws the
' close series across every loaded bar, and GetEntryFilterData returns the close array as both the
' long and the short filter.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices
Imports EldeLin
Imports OSUtility

Public NotInheritable Class CClosePrice
    Inherits EldeLin.CIndicatorBase

    Public Sub New()
        MyBase.New()
        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypePriceBased)
        Call InitializeDescription("Close Price", "CLOSE", "Closing price of each bar")
        Call InitializeDisplaySettings(1, New String() {"Close"}, New Color() {Color.Blue})
        Call InitializeParameters(0, New String() {}, New enuParamType() {}, New Single() {})
    End Sub

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
        Dim sNativeInfo As String = String.Empty

        Try
            With oDP
                ' The range 0 to NumRec-1 spans every loaded bar.
                oPlot.PlotPriceIndicator(0, (.NumRec - 1), oDP.ArrClose, Me.manLineColor(0), Me.manLineStyle(0), Me.manLineWidth(0))
            End With

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub

    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        Dim sNativeInfo As String = String.Empty

        Try
            ' With no bars the function returns its default False and leaves both output arrays
            ' unassigned.
            If oDP.NumRec <= 0 Then Exit Function

            afLongIndicator = oDP.ArrClose
            afShortIndicator = oDP.ArrClose
            ' One array serves both sides, so bSeperateArrays is False.
            bSeperateArrays = False

            GetEntryFilterData = True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

End Class
