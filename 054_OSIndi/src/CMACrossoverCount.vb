' Counts how often the close crosses a moving average within a lookback window, shown as a level
' indicator. It has two integer parameters, Periods and Lookback, both defaulting to 20 with
' ranges of 2 to 200. Plot draws the count, sets the scale from the count itself and adds a gray
' reference line at 100. GetEntryFilterData returns the count for both long and short filtering in
' one shared array. ValidParameters requires both parameters to be at least 2.
Option Strict On
Option Explicit On

Imports EldeLin
Imports System.Drawing
Imports System.Runtime.InteropServices


Public NotInheritable Class CMACrossoverCount
    Inherits CIndicatorBase

    Public Sub New()
        MyBase.New()
        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypeLevel)
        Call InitializeDescription("Moving Average Crossover Count", "MACC", "Number of price crossings of a moving average within the lookback")
        Call InitializeDisplaySettings(1, New String() {"MACC"}, New Color() {Color.Blue})
        Call InitializeParameters(2, New String() {"Periods", "Lookback"}, New enuParamType() {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger}, New Single() {20, 20})
        Call InitializeParameterDisplaySettings(New Single() {2, 2}, New Single() {200, 200})
        Call InitializeOptimization(New Single() {2, 2}, New Single() {200, 200}, New Single() {1, 1}, New Boolean() {True, True})
    End Sub


#Region "Exposed Methods"

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Allows user to verify user parameters
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        Const sPROC As String = "CMACrossoverCount.ValidParameters()"

        Dim sNativeError As String = String.Empty

        Try


            ' And evaluates both tests. When both fail, Periods is checked first so its message
            ' wins; for example, 1 and 1 report Periods. This method reads ParameterValue, while
            ' the calculations read mafParamValue.
            If Me.ParameterValue(0) >= 2 And Me.ParameterValue(1) >= 2 Then
                Return True
            Else
                If Me.ParameterValue(0) < 2 Then
                    sErrorDescription = "Periods cannot be less than two."
                Else
                    sErrorDescription = "Lookback cannot be less than two."
                End If
                Return False
            End If

        Catch eError As System.Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeError)
            LogError(eError, Err.Number, Err.Description, eError.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNativeError, False)
            ' Here a caught exception is reported as invalid parameters through an explicit False.
            Return False
        End Try

    End Function


    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)

        Const sPROC As String = "CMACrossoverCount.Plot()"

        Dim nPos As Integer
        Dim bReturnCode As Boolean
        Dim afIndicator() As Single, afIndicatorTraverse() As Single
        Dim sNativeError As String = String.Empty

        Try

            bReturnCode = oIndicators.indMACrossOverCount(0, oDP.NumRec, oDP.ArrClose, CInt(mafParamValue(0)), CInt(mafParamValue(1)), afIndicator)

            ' On failure nothing is drawn, neither the count nor the reference line.
            If Not bReturnCode Then Exit Try

            ' Periods is passed as the start position where other plots pass 0, so with the
            ' default of 20, bars 0 through 19 are left out. The count array serves as its own
            ' lower and upper bound.
            Call oPlot.PlotFullIndicator(CInt(Me.ParameterValue(0)), oDP.NumRec - 1, afIndicator, manLineColor(0), manLineStyle(0), manLineWidth(0), afIndicator, afIndicator)
            Call oPlot.PlotFullScaleAuto(afIndicator, afIndicator)

            ' ReDim to NumRec gives NumRec + 1 elements. The loop fills indices 0 to NumRec - 1
            ' with 100, the range that the plot covers.
            ReDim afIndicatorTraverse(oDP.NumRec)
            For nPos = 0 To oDP.NumRec - 1
                afIndicatorTraverse(nPos) = 100
            Next nPos
            ' The constant line at 100 is drawn after the scale was set from the count, and it
            ' takes the count as its bounds. It uses a fixed gray solid style of width 1 rather
            ' than the user's line settings.
            Call oPlot.PlotFullIndicator(CInt(Me.ParameterValue(0)), oDP.NumRec - 1, afIndicatorTraverse, Color.Gray.ToArgb, enuLineStyle.enuLineStyleSolid, 1, afIndicator, afIndicator)

        Catch eError As System.Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeError)
            LogError(eError, Err.Number, Err.Description, eError.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sNativeError, False)
        End Try

    End Sub

    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

        Const sPROC As String = "CMACrossoverCount.GetEntryFilterData()"

        Dim bReturnCode As Boolean
        Dim sNativeError As String = String.Empty

        Try

            With oDP
                bReturnCode = oIndicators.indMACrossOverCount(0, .NumRec, .ArrClose(), CInt(mafParamValue(0)), CInt(mafParamValue(1)), afLongIndicator)
                If bReturnCode Then
                    ' Arrays are references, so long and short share one array. On failure,
                    ' afShortIndicator is not assigned here.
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
