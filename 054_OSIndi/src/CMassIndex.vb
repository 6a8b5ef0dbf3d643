' Wraps a library routine that takes the high and low price arrays and two integer periods, and
' exposes it as an oscillator. The constructor registers the two parameters, and ValidParameters
' rejects either one below 2. Plot and GetEntryFilterData both go through the private
' PlotIndicator, so the same checks and the same library call serve both drawing and the entry
' filter. GetEntryFilterData returns one array for both the long and the short side.
Imports EldeLin

Public NotInheritable Class CMassIndex
    Inherits EldeLin.CIndicatorBase

    Public Sub New()
        MyBase.New()
        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypeOscillator)
        Call InitializeDescription("Mass Index", "MASSI", "Mass index of high and low prices")
        Call InitializeDisplaySettings(1, New String() {"MASSI"}, New Color() {Color.Blue})
        ' All arrays here are positional: index 0 is the moving average period (default 9) and
        ' index 1 the mass index period (default 25), matching the constants declared below.
        Call InitializeParameters(2, New String() {"Moving Average Periods", "Mass Index Periods"}, New enuParamType() {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger}, New Single() {9, 25})
        Call InitializeParameterDisplaySettings(New Single() {2, 2}, New Single() {100, 200})
        Call InitializeOptimization(New Single() {2, 2}, New Single() {100, 200}, New Single() {1, 1}, New Boolean() {True, True})
    End Sub

    Private Const mnPARAM_MA_PERIODS As Integer = 0
    Private Const mnPARAM_MI_PERIODS As Integer = 1


    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        Const sPROCEDURE As String = "CMassIndex.ValidParameters"

        Dim sNativeStack As String = String.Empty

        Try

            ' A value of 1.5 fails this check, while 2.4 passes and later becomes 2 through CInt.
            ' On either early exit the function keeps its default False, and sErrorDescription
            ' holds the reason.
            If mafParamValue(mnPARAM_MA_PERIODS) < 2 Then
                sErrorDescription = "Moving Average Periods must be greater than one (1)"
                Exit Function
            ElseIf mafParamValue(mnPARAM_MI_PERIODS) < 2 Then
                sErrorDescription = "Mass Index Periods must be greater than one (1)"
                Exit Function
            End If

            ValidParameters = True

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Function


    Public Overrides Sub Plot(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotExBase, ByVal oSignals As EldeLin.CVoteLineBase)

        Const sPROCEDURE As String = "CMassIndex.Plot"

        Dim sNativeStack As String = String.Empty

        Dim afInd() As Single

        Try

            ' The Boolean result is discarded, so a failed check or calculation simply draws
            ' nothing.
            Call PlotIndicator(oDP, afInd, oIndicators, oPlot, True)

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Sub


    Public Overrides Function GetEntryFilterData(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

        Const sPROCEDURE As String = "CMassIndex.GetEntryFilterData"

        Dim sNativeStack As String = String.Empty

        Try

            ' Set before the calculation so the flag is False even when the calculation fails.
            bSeperateArrays = False

            If Not PlotIndicator(oDP, afLongIndicator, oIndicators, Nothing, False) Then
                Exit Function
            End If

            ' Both outputs now refer to one array object, so a change made through either is seen
            ' through the other.
            afShortIndicator = afLongIndicator

            Return True

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Function


    ''' <summary>
    ''' oPlot may be Nothing only when bShouldPlot is False, since it is used only inside the
    ''' plotting branch. The checks repeat ValidParameters so that an unvalidated call returns False
    ''' without reaching the library.
    ''' </summary>
    Private Function PlotIndicator(ByVal oDP As EldeLin.CNSDPBase, ByRef afIndicator() As Single, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase, ByVal bShouldPlot As Boolean) As Boolean

        If mafParamValue(mnPARAM_MA_PERIODS) < 2 Then
            Exit Function
        ElseIf mafParamValue(mnPARAM_MI_PERIODS) < 2 Then
            Exit Function
        End If

        ' CInt uses banker's rounding, so a stored 2.5 becomes 2 and 3.5 becomes 4.
        PlotIndicator = oIndicators.indMassIndex(0, oDP.NumRec, oDP.ArrHigh, oDP.ArrLow, CInt(mafParamValue(mnPARAM_MA_PERIODS)), CInt(mafParamValue(mnPARAM_MI_PERIODS)), afIndicator)

        If PlotIndicator And bShouldPlot Then

            ' Covers every record, from index 0 through NumRec - 1.
            oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afIndicator, manLineColor(0), manLineStyle(0), manLineWidth(0), afIndicator, afIndicator)

            oPlot.PlotFullScaleAuto(afIndicator, afIndicator)

        End If

    End Function

End Class
