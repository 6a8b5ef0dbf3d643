' Defines a parameterless level indicator with one blue line named "TRC". Its values come from the
' indicator library's indTradingRangeToClose, applied to the high, low and close of every bar.
' Plot computes and draws through the private PlotIndicator. GetEntryFilterData uses the same
' helper without drawing and returns one array for both long and short filtering.
Option Explicit On

Imports System.Runtime.InteropServices
Imports EldeLin
Imports EldeLin.modOTError

<Serializable()> _
Public NotInheritable Class CTradingRangeToClose
    Inherits CIndicatorBase

    Public Sub New()
        MyBase.New()
        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypeLevel)
        Call InitializeDescription("Trading Range to Close", "TRC", "Trading range relative to the close")
        Call InitializeDisplaySettings(1, New String() {"TRC"}, New Color() {Color.Blue})
        Call InitializeParameters(0, New String() {}, New enuParamType() {}, New Single() {})
    End Sub

    Public Overloads Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        Const sPROC As String = "CTradingRangeToClose.ValidParameters"

        Dim sEXCEPTION_INFO As String = String.Empty

        Try

            ' The indicator declares zero parameters, so validation has nothing to reject and
            ' always succeeds.
            Return True

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEXCEPTION_INFO)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEXCEPTION_INFO)
        End Try

    End Function

    Public Overloads Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
        Const sPROC As String = "CTradingRangeToClose.Plot"

        Dim sEXCEPTION_INFO As String = String.Empty

        Try

            Dim afOutput() As Single

            ' Drawing is the only aim here, so the success flag and the computed array are
            ' discarded.
            PlotIndicator(oDP, afOutput, oIndicators, oPlot, True)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEXCEPTION_INFO)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEXCEPTION_INFO)
        End Try

    End Sub

    Public Overloads Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        Const sPROC As String = "CTradingRangeToClose.GetEntryFilterData"

        Dim sEXCEPTION_INFO As String = String.Empty

        Try

            ' False signals that the long and short filters share one set of values.
            bSeperateArrays = False
            If Not PlotIndicator(oDP, afLongIndicator, oIndicators, Nothing, False) Then Return False
            ' Array assignment copies the reference, so the short output is the very same array as
            ' the long output.
            afShortIndicator = afLongIndicator

            Return True

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEXCEPTION_INFO)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEXCEPTION_INFO)
        End Try

    End Function

    Private Function PlotIndicator(oDP As CNSDPBase, ByRef afIndicator() As Single, oIndicators As CIndicatorLibBase, oPlot As CSystemPlotBase, bShouldPlot As Boolean) As Boolean

        ' An empty series returns False before the library or the plot object is used.
        If oDP.NumRec <= 0 Then Return False

        With oIndicators
            ' The closes are passed along with the highs and lows. The computation spans bar 0 for
            ' NumRec bars and fills the caller's array through ByRef.
            Dim bRet As Boolean = .indTradingRangeToClose(0, oDP.NumRec, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, afIndicator)

            ' Drawing needs both a successful calculation and the plotting flag. The entry filter
            ' path passes Nothing for oPlot and never reaches it.
            If bRet And bShouldPlot Then
                ' The last plotted index is NumRec - 1. For example, 20 bars plot indices 0 to 19
                ' with the first line's colour, style and width.
                oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afIndicator, manLineColor(0), manLineStyle(0), manLineWidth(0), afIndicator, afIndicator)
                ' The same array serves as both scale bounds, so the vertical scale follows the
                ' indicator's own range.
                oPlot.PlotFullScaleAuto(afIndicator, afIndicator)
            End If

            Return bRet
        End With

    End Function

End Class
