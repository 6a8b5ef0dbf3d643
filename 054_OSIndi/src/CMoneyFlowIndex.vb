' Exposes a one-parameter oscillator that the library computes from the high, low, close and
' volume arrays. Plot draws the result and adds a custom scale with marks at 0, 20, 80 and 100.
' GetEntryFilterData returns the same array for both the long and the short side. The period is
' validated only in ValidParameters and is otherwise passed through unrounded.
Imports EldeLin

Public NotInheritable Class CMoneyFlowIndex
    Inherits EldeLin.CIndicatorBase

    Public Sub New()
        MyBase.New()
        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypeOscillator)
        Call InitializeDescription("Money Flow Index", "MFI", "Money flow index")
        Call InitializeDisplaySettings(1, New String() {"MFI"}, New Color() {Color.Blue})
        ' Index 0 holds the period, default 14, with a display and optimization range of 2 to 200.
        Call InitializeParameters(1, New String() {"Periods"}, New enuParamType() {enuParamType.enuParamTypeInteger}, New Single() {14})
        Call InitializeParameterDisplaySettings(New Single() {2}, New Single() {200})
        Call InitializeOptimization(New Single() {2}, New Single() {200}, New Single() {1}, New Boolean() {True})
    End Sub

    Private Const mnPARAM_PERIODS As Integer = 0

    Public Overrides Sub Plot(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotExBase, ByVal oSignals As EldeLin.CVoteLineBase)

        Const sPROCEDURE As String = "CMoneyFlowIndex.Plot"

        Dim sNativeStack As String = String.Empty

        Dim afIrd() As Single
        ' An upper bound of 3 gives four elements, one for each scale mark.
        Dim afSplitIrd(3) As Single
        Dim asSplitLabel(3) As String

        Try

            With oDP

                If oIndicators.indMoneyFlowIndex(0, .NumRec, .ArrHigh, .ArrLow, .ArrClose, .ArrVolume, mafParamValue(mnPARAM_PERIODS), afIrd) Then

                    oPlot.PlotFullIndicator(0, .NumRec - 1, afIrd, manLineColor(0), manLineStyle(0), manLineWidth(0), afIrd, afIrd)

                    ' The marks run in ascending order from index 0 (value 0) to index 3 (value
                    ' 100).
                    afSplitIrd(3) = 100
                    afSplitIrd(2) = 80
                    afSplitIrd(1) = 20
                    afSplitIrd(0) = 0

                    ' Each label is the text of the value at the same index, so the two arrays
                    ' must be edited together.
                    asSplitLabel(3) = "100"
                    asSplitLabel(2) = "80"
                    asSplitLabel(1) = "20"
                    asSplitLabel(0) = "0"

                    ' The count of 4 must equal the number of filled elements in both arrays.
                    oPlot.PlotFullScaleCustom(CType(4, Short), afSplitIrd, asSplitLabel, afIrd, afIrd, False, oPlot.Palette(EldeLin.enuPCDPalette.enuPalScale))

                End If

            End With

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Sub


    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        Const sPROCEDURE As String = "CMoneyFlowIndex.ValidParameters"

        Dim sNativeStack As String = String.Empty

        Try

            ' Any value below 2 fails, so 1.5 is rejected; sErrorDescription is written only when
            ' a check fails.
            If mafParamValue(mnPARAM_PERIODS) < 2 Then
                sErrorDescription = "Periods cannot be less than two (2)."
                Exit Function
            End If

            ValidParameters = True

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Function


    Public Overrides Function GetEntryFilterData(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

        Const sPROCEDURE As String = "CMoneyFlowIndex.GetEntryFilterData"

        Dim sNativeStack As String = String.Empty

        Try

            With oDP

                ' All four oDP arrays are required, and the library's result becomes this
                ' function's return value.
                GetEntryFilterData = oIndicators.indMoneyFlowIndex(0, .NumRec, .ArrHigh, .ArrLow, .ArrClose, .ArrVolume, mafParamValue(mnPARAM_PERIODS), afLongIndicator)

                If GetEntryFilterData Then

                    ' The short side is assigned only on success; on failure the caller's variable
                    ' is left as it was passed in.
                    afShortIndicator = afLongIndicator

                End If

                bSeperateArrays = False

            End With

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Function

End Class
