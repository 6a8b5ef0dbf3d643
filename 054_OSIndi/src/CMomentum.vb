' Exposes a one-parameter oscillator over closing prices. The period goes to the library routine,
' and the result is either drawn with a single custom scale mark at 100 or returned as one shared
' array for the entry filter. ValidParameters rejects periods below 2. Plot and GetEntryFilterData
' do not repeat that check and pass the period straight through.
Imports EldeLin

Public NotInheritable Class CMomentum
    Inherits EldeLin.CIndicatorBase

    Public Sub New()
        MyBase.New()
        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypeOscillator)
        Call InitializeDescription("Momentum", "MOM", "Momentum of closing prices")
        Call InitializeDisplaySettings(1, New String() {"MOM"}, New Color() {Color.Blue})
        ' The one parameter sits at index 0 (mnPARAM_PERIODS), with default 10, and is shown and
        ' optimized from 2 to 200 in steps of 1.
        Call InitializeParameters(1, New String() {"Periods"}, New enuParamType() {enuParamType.enuParamTypeInteger}, New Single() {10})
        Call InitializeParameterDisplaySettings(New Single() {2}, New Single() {200})
        Call InitializeOptimization(New Single() {2}, New Single() {200}, New Single() {1}, New Boolean() {True})
    End Sub

    Private Const mnPARAM_PERIODS As Integer = 0

    Public Overrides Sub Plot(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotExBase, ByVal oSignals As EldeLin.CVoteLineBase)

        Const sPROCEDURE As String = "CMomentum.Plot"

        Dim sNativeStack As String = String.Empty

        Dim afIrd() As Single
        ' These are single-element arrays because the scale below gets exactly one mark.
        Dim afSplitIrd(0) As Single
        Dim asSplitLabel(0) As String

        Try

            With oDP

                ' The period is passed as the raw Single, without the CInt rounding used by the
                ' mass index and adaptive average.
                If oIndicators.indMomentum(0, .NumRec, .ArrClose, mafParamValue(mnPARAM_PERIODS), afIrd) Then

                    oPlot.PlotFullIndicator(0, .NumRec - 1, afIrd, manLineColor(0), manLineStyle(0), manLineWidth(0), afIrd, afIrd)

                    ' One mark at value 100 is labelled "100"; the count of 1 passed next must
                    ' match the length of both arrays.
                    afSplitIrd(0) = 100
                    asSplitLabel(0) = "100"

                    oPlot.PlotFullScaleCustom(CType(1, Short), afSplitIrd, asSplitLabel, afIrd, afIrd, True, oPlot.Palette(EldeLin.enuPCDPalette.enuPalScale))

                End If

            End With

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Sub


    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        Const sPROCEDURE As String = "CMomentum.ValidParameters"

        Dim sNativeStack As String = String.Empty

        Try

            ' Fractions are checked too: 1.9 is rejected and 2 is accepted.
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

        Const sPROCEDURE As String = "CMomentum.GetEntryFilterData"

        Dim sNativeStack As String = String.Empty

        Try

            With oDP

                ' The function's return value is the library's result, so a False from the library
                ' reaches the caller unchanged.
                GetEntryFilterData = oIndicators.indMomentum(0, .NumRec, .ArrClose, mafParamValue(mnPARAM_PERIODS), afLongIndicator)

                If GetEntryFilterData Then

                    afShortIndicator = afLongIndicator

                End If

                ' This flag is set after the call whatever the result, but an exception in the
                ' call leaves it untouched.
                bSeperateArrays = False

            End With

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Function

End Class
