' Produces the MACD histogram of closing prices, which is the MACD minus its trigger line. The
' short, long and trigger periods are all set by the user. Plot gets the series from
' indMACDHistogram, derives per-bar bounds that always include zero, and draws the histogram and
' an auto scale from those bounds. ValidParameters requires each period to be at least 2 and the
' short period to stay below the long one. GetEntryFilterData returns the histogram for both long
' and short filtering in one shared array.
Option Explicit On
Option Strict On

Imports EldeLin
Imports System.Runtime.InteropServices

''' <summary>
''' Headers for indicator functions
''' </summary>
Public NotInheritable Class CMACDHistogram
    Inherits CIndicatorBase

    Public Sub New()
        MyBase.New()
        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypeZeroBased)
        Call InitializeDescription("MACD Histogram", "MACDH", "MACD minus its trigger line")
        Call InitializeDisplaySettings(1, New String() {"Histogram"}, New Color() {Color.Blue})
        ' The defaults are 12, 26 and 9. The next two lines give display and optimization ranges
        ' of 2 to 100, 2 to 200 and 2 to 50, each stepping by 1.
        Call InitializeParameters(3, New String() {"Short Periods", "Long Periods", "Trigger Line Periods"}, New enuParamType() {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger}, New Single() {12, 26, 9})
        Call InitializeParameterDisplaySettings(New Single() {2, 2, 2}, New Single() {100, 200, 50})
        Call InitializeOptimization(New Single() {2, 2, 2}, New Single() {100, 200, 50}, New Single() {1, 1, 1}, New Boolean() {True, True, True})
    End Sub


#Region "Exposed Methods"

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)

        Const sPROC As String = "CMACDHistogram.Plot()"

        Dim afIndicator() As Single, afMinIndicator() As Single, afMaxIndicator() As Single
        Dim sNativeError As String = String.Empty

        Try

            With oDP
                If oIndicators.indMACDHistogram(0, .NumRec, .ArrClose(), CInt(mafParamValue(0)), CInt(mafParamValue(1)), CInt(mafParamValue(2)), afIndicator) Then
                    ' Each bar spans from zero to its value, so the lower bound is the smaller and
                    ' the upper bound the larger of the two; the scale uses the same pair.
                    ReDim afMinIndicator(.NumRec - 1)
                    ReDim afMaxIndicator(.NumRec - 1)
                    ' ReDim to NumRec - 1 gives NumRec elements, which matches this loop. With
                    ' NumRec of 0 the arrays are empty and the loop does not run.
                    For nIndex As Integer = 0 To .NumRec - 1
                        ' For example, a value of -0.4 gives bounds of -0.4 and 0, while 0.7 gives
                        ' bounds of 0 and 0.7.
                        afMinIndicator(nIndex) = Math.Min(0.0F, afIndicator(nIndex))
                        afMaxIndicator(nIndex) = Math.Max(0.0F, afIndicator(nIndex))
                    Next
                    oPlot.PlotFullHistogram(0, .NumRec - 1, 0, afIndicator, manLineColor(0), manLineStyle(0), manLineWidth(0), afMinIndicator, afMaxIndicator)

                    ' The scale uses the same zero-inclusive bounds as the histogram, so the zero
                    ' level is always inside the visible range.
                    Call oPlot.PlotFullScaleAuto(afMinIndicator, afMaxIndicator)
                End If
            End With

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

        Const sPROC As String = "CMACDHistogram.ValidParameters()"

        Dim sNativeError As String = String.Empty

        Try

            ' The checks run in order and stop at the first failure, so 1, 26 and 9 set only the
            ' Short Periods message. Values of 2 and 2 pass the first three tests and fail the
            ' last one. Any failure leaves through Exit Try, and the function then returns the
            ' Boolean default, False.
            If mafParamValue(0) < 2 Then
                sErrorDescription = "Short Periods cannot be less than two (2)."
                Exit Try
            ElseIf mafParamValue(1) < 2 Then
                sErrorDescription = "Long Periods cannot be less than two (2)."
                Exit Try
            ElseIf mafParamValue(2) < 2 Then
                sErrorDescription = "Trigger Line Periods cannot be less than two (2)."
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

        Const sPROC As String = "CMACDHistogram.GetEntryFilterData()"

        Dim bReturnCode As Boolean
        Dim sNativeError As String = String.Empty

        Try

            With oDP
                bReturnCode = oIndicators.indMACDHistogram(0, .NumRec, .ArrClose(), CInt(mafParamValue(0)), CInt(mafParamValue(1)), CInt(mafParamValue(2)), afLongIndicator)
                If bReturnCode Then
                    ' Both outputs refer to the same array, so a change through one is seen
                    ' through the other. If indMACDHistogram fails, afShortIndicator is not
                    ' assigned here.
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
