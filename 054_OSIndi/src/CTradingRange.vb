' Defines a level indicator with no parameters and one blue output line named "TRA". Its values
' come from the indicator library's indTradingRange, applied to each bar's high and low. Plot and
' GetEntryFilterData both go through the private PlotIndicator: Plot computes and draws, while the
' entry filter only computes. The filter hands the same array back for both long and short use.
Option Explicit On

Imports System.Runtime.InteropServices
Imports EldeLin
Imports EldeLin.CUtility
Imports EldeLin.modOTError

<Serializable()> _
Public NotInheritable Class CTradingRange
    Inherits CIndicatorBase

    Public Sub New()
        MyBase.New()
        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypeLevel)
        Call InitializeDescription("Trading Range", "TRA", "High minus low of each bar")
        Call InitializeDisplaySettings(1, New String() {"TRA"}, New Color() {Color.Blue})
        Call InitializeParameters(0, New String() {}, New enuParamType() {}, New Single() {})
    End Sub

    Public Overloads Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        Const sPROC As String = "CTradingRange.ValidParameters"

        Dim sEXCEPTION_INFO As String = String.Empty

        Try

            ' With no parameters declared, there is nothing to check, so every call reports valid.
            Return True

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEXCEPTION_INFO)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEXCEPTION_INFO)
        End Try

    End Function

    Public Overloads Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
        Const sPROC As String = "CTradingRange.Plot"

        Dim sEXCEPTION_INFO As String = String.Empty

        Try

            Dim afOutput() As Single

            ' The computed values are only drawn, and the boolean result is ignored here.
            PlotIndicator(oDP, afOutput, oIndicators, oPlot, True)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEXCEPTION_INFO)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEXCEPTION_INFO)
        End Try

    End Sub

    Public Overloads Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        Const sPROC As String = "CTradingRange.GetEntryFilterData"

        Dim sEXCEPTION_INFO As String = String.Empty

        Try

            ' False tells the caller that one array serves both long and short filtering.
            bSeperateArrays = False
            If Not PlotIndicator(oDP, afLongIndicator, oIndicators, Nothing, False) Then Return False
            ' Arrays are reference types, so both ByRef outputs point at the same array instance,
            ' and a change through one shows through the other.
            afShortIndicator = afLongIndicator

            Return True

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEXCEPTION_INFO)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEXCEPTION_INFO)
        End Try

    End Function

    Private Function PlotIndicator(oDP As CNSDPBase, ByRef afIndicator() As Single, oIndicators As CIndicatorLibBase, oPlot As CSystemPlotBase, bShouldPlot As Boolean) As Boolean

        ' With no bars there is nothing to compute, so the library and the plot are never touched.
        If oDP.NumRec < 1 Then Return False

        With oIndicators
            ' Covers the whole series, starting at bar 0 and running for NumRec bars, and writes
            ' the result into the caller's ByRef array.
            Dim bRet As Boolean = .indTradingRange(0, oDP.NumRec, oDP.ArrHigh, oDP.ArrLow, afIndicator)

            ' The entry filter passes oPlot as Nothing with bShouldPlot False, so the plot object
            ' is used only on the drawing path.
            If bRet And bShouldPlot Then
                ' The draw range runs to the last index. For example, NumRec = 50 plots bars 0
                ' through 49, using the first configured colour, style and width.
                oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afIndicator, manLineColor(0), manLineStyle(0), manLineWidth(0), afIndicator, afIndicator)
                ' Passing the indicator array as both scale arrays makes the auto-scale fit the
                ' indicator's own values.
                oPlot.PlotFullScaleAuto(afIndicator, afIndicator)
            End If

            Return bRet
        End With

    End Function

End Class
