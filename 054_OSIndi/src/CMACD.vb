' Builds the moving average convergence divergence of closing prices from a short and a long
' period, as a zero-based indicator with a second trigger line. Plot first computes the MACD
' series. It then smooths that series with a 9-bar exponential average to form the trigger line,
' and draws both lines against one shared per-bar range. ValidParameters requires both periods to
' be at least 1 and the short period to be below the long one. GetEntryFilterData returns only the
' MACD series, without the trigger line, for both long and short filtering.
Option Explicit On
Option Strict On

Imports EldeLin
Imports System.Runtime.InteropServices

''' <summary>
''' Headers for indicator functions
''' </summary>
Public NotInheritable Class CMACD
    Inherits CIndicatorBase

    Public Sub New()
        MyBase.New()
        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypeZeroBased)
        Call InitializeDescription("MACD", "MACD", "Moving average convergence divergence with a 9 period trigger line")
        Call InitializeDisplaySettings(2, New String() {"MACD", "Trigger"}, New Color() {Color.Blue, Color.Red})
        Call InitializeParameters(2, New String() {"Short Periods", "Long Periods"}, New enuParamType() {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger}, New Single() {12, 26})
        ' Display and optimization ranges are 1 to 100 for Short Periods and 2 to 200 for Long
        ' Periods, stepping by 1, around the defaults of 12 and 26.
        Call InitializeParameterDisplaySettings(New Single() {1, 2}, New Single() {100, 200})
        Call InitializeOptimization(New Single() {1, 2}, New Single() {100, 200}, New Single() {1, 1}, New Boolean() {True, True})
    End Sub


#Region "Exposed Methods"

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)

        Const sPROC As String = "CMACD.Plot()"

        Dim afMACD() As Single, afTriggerLine() As Single
        Dim afMinIndicator() As Single, afMaxIndicator() As Single
        Dim sNativeError As String = String.Empty

        Try

            ' Plot indicator
            If oIndicators.indMACD(0, oDP.NumRec, oDP.ArrClose(), CInt(mafParamValue(0)), CInt(mafParamValue(1)), afMACD) Then
                ' Get trigger line
                If oIndicators.indExpMovAvg(0, oDP.NumRec, afMACD, 9, afTriggerLine) Then
                    ' Go ahead and pad in the range of both arrays
                    afMinIndicator = oIndicators.indMinArray(0, oDP.NumRec, afMACD, afTriggerLine)
                    ' The min and max arrays built from both series are passed to each line plot
                    ' and to the scale, so the MACD and trigger lines share one vertical range.
                    ' The trigger period is fixed at 9 and is not a user parameter.
                    afMaxIndicator = oIndicators.indMaxArray(0, oDP.NumRec, afMACD, afTriggerLine)
                    oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afMACD, manLineColor(0), manLineStyle(0), manLineWidth(0), afMinIndicator, afMaxIndicator)
                    oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afTriggerLine, manLineColor(1), manLineStyle(1), manLineWidth(1), afMinIndicator, afMaxIndicator)

                    ' The scale is set after both lines are drawn, from the same combined bounds.
                    ' If either indicator call fails, nothing at all is drawn.
                    Call oPlot.PlotFullScaleAuto(afMinIndicator, afMaxIndicator)
                End If
            End If

        Catch eError As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeError)
            LogError(eError, Err.Number, Err.Description, eError.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNativeError, False)
        End Try

    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''	Allows user to verify user parameters
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        Const sPROC As String = "CMACD.ValidParameters()"

        Dim sNativeError As String = String.Empty

        Try

            ' The checks run in order and only the first failure is reported. For example, with 26
            ' and 12 the first two checks pass and the third sets its message. Exit Try skips
            ' Return True, so the function ends without a Return and gives the Boolean default,
            ' False.
            If mafParamValue(0) < 1 Then
                sErrorDescription = "Short Periods cannot be less than one (1)."
                Exit Try
            ElseIf mafParamValue(1) < 1 Then
                sErrorDescription = "Long Periods cannot be less than one (1)."
                Exit Try
            ElseIf mafParamValue(0) >= mafParamValue(1) Then
                sErrorDescription = "Short Periods cannot equal or be greater than Long Periods."
                Exit Try
            End If

            Return True

        Catch eError As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeError)
            LogError(eError, Err.Number, Err.Description, eError.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNativeError, False)
        End Try

    End Function


    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

        Const sPROC As String = "CMACD.GetEntryFilterData()"

        Dim bReturnCode As Boolean
        Dim sNativeError As String = String.Empty

        Try

            With oDP
                bReturnCode = oIndicators.indMACD(0, .NumRec, .ArrClose(), CInt(mafParamValue(0)), CInt(mafParamValue(1)), afLongIndicator)
                If bReturnCode Then
                    ' Arrays are reference types, so both ByRef outputs now point to one array and
                    ' a change made through either is seen through the other. When indMACD fails,
                    ' afShortIndicator is left unassigned.
                    afShortIndicator = afLongIndicator
                End If

                bSeperateArrays = False

            End With

            Return bReturnCode

        Catch eError As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeError)
            LogError(eError, Err.Number, Err.Description, eError.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNativeError, False)
        End Try

    End Function

#End Region

End Class
