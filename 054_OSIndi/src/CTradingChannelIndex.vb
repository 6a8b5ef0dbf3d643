' Computes a trading channel index oscillator from high, low and close prices over a short period
' and a long period, and supplies it for charting and entry filtering. The constructor registers
' one plotted line and two integer parameters, Short Periods with a default of 10 and Long Periods
' with a default of 21. It passes 1 as the lower value to display and optimization setup, and 100
' and 200 as the upper values. ValidParameters requires both periods to be at least one. Plot and
' GetEntryFilterData read both values straight from mafParamValue and call indTradingChannelIndex
' with the same arguments. Filtered exceptions are logged, not rethrown.
Option Explicit On

Imports System.Runtime.InteropServices
Imports EldeLin
Imports EldeLin.modOTError

<Serializable()> _
Public NotInheritable Class CTradingChannelIndex
    Inherits CIndicatorBase

    ''' <summary>
    ''' Every settings array lists two entries in the order short, then long, matching the parameter
    ''' count of two. Index 0 and index 1 of mafParamValue follow that same order.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypeOscillator)
        Call InitializeDescription("Trading Channel Index", "TRCI", "Trading channel index over short and long periods")
        Call InitializeDisplaySettings(1, New String() {"TRCI"}, New Color() {Color.Blue})
        Call InitializeParameters(2, New String() {"Short Periods", "Long Periods"}, New enuParamType() {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger}, New Single() {10, 21})
        Call InitializeParameterDisplaySettings(New Single() {1, 1}, New Single() {100, 200})
        Call InitializeOptimization(New Single() {1, 1}, New Single() {100, 200}, New Single() {1, 1}, New Boolean() {True, True})
    End Sub

    Public Overloads Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
        Const sPROC As String = "CTradingChannelIndex.Plot"

        Dim sEXCEPTION_INFO As String = String.Empty

        Try

            ' The array starts as Nothing and is drawn only after the library call reports
            ' success.
            Dim afOutput() As Single

            With oDP
                ' Parameters 0 and 1 are the short and long periods. The bar count NumRec is
                ' passed here, while drawing covers bars 0 through NumRec - 1.
                If oIndicators.indTradingChannelIndex(0, .NumRec, .ArrHigh, .ArrLow, .ArrClose, mafParamValue(0), mafParamValue(1), afOutput) Then
                    ' Drawing starts at bar 0, so no leading bars are skipped for either period.
                    ' Style and width are read directly from the manLineStyle and manLineWidth
                    ' fields.
                    oPlot.PlotFullIndicator(0, .NumRec - 1, afOutput, manLineColor(0), manLineStyle(0), manLineWidth(0), afOutput, afOutput)
                    ' The scale is fitted to the output array, which is given for both array
                    ' arguments.
                    oPlot.PlotFullScaleAuto(afOutput, afOutput)
                End If
            End With

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEXCEPTION_INFO)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEXCEPTION_INFO)
        End Try

    End Sub

    ''' <summary>
    ''' The short period is checked first, so if both values are below one, only the short-period
    ''' message comes back. No check compares the short period with the long one.
    ''' </summary>
    Public Overloads Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        Const sPROC As String = "CTradingChannelIndex.ValidParameters"

        Dim sEXCEPTION_INFO As String = String.Empty

        Try

            ' Exit Function returns False, the Boolean default, with the message left for the
            ' caller.
            If mafParamValue(0) < 1 Then
                sErrorDescription = "Short Periods cannot be less than one (1)."
                Exit Function
            End If

            If mafParamValue(1) < 1 Then
                sErrorDescription = "Long Periods cannot be less than one (1)."
                Exit Function
            End If

            ' This is reached only when both periods are at least one, as with the defaults 10 and
            ' 21.
            Return True

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEXCEPTION_INFO)
            ' After logging, control reaches End Function, so the caller gets False.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEXCEPTION_INFO)
        End Try

    End Function

    ''' <summary>
    ''' Unlike Plot, no local array is used here, and the same arguments as Plot go to the library,
    ''' so the filter values match the drawn line.
    ''' </summary>
    Public Overloads Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        Const sPROC As String = "CTradingChannelIndex.GetEntryFilterData"

        Dim sEXCEPTION_INFO As String = String.Empty

        Try

            With oDP
                ' The result is written straight into the caller's long array.
                Dim bRet As Boolean = oIndicators.indTradingChannelIndex(0, .NumRec, .ArrHigh, .ArrLow, .ArrClose, mafParamValue(0), mafParamValue(1), afLongIndicator)
                ' Short refers to the same array as long, not a copy, so a change through one
                ' shows in the other. On failure the short array is left as the caller passed it.
                If bRet Then afShortIndicator = afLongIndicator
                ' This is set whether or not the library call succeeded.
                bSeperateArrays = False
                ' The caller gets the library's flag unchanged, so on False the long array holds
                ' whatever the library call left in it.
                Return bRet
            End With

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEXCEPTION_INFO)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEXCEPTION_INFO)
        End Try

    End Function

End Class
