' Draws the pair ratio that the data provider computes, as a single blue full-scale line. Plot
' reads the ratio itself and does nothing unless the provider reports pair-trader data with a
' non-empty ratio array. PlotRatio instead draws a ratio array supplied by the caller, using the
' same line settings and scaling calls. Neither method calculates the ratio; both only display it.
Imports EldeLin

Imports EldeLin.CSystemPlotBase

Imports EldeLin.modOTError

Imports EldeLin.CIndicatorBase

Public Class CPairTraderRatio
    Inherits CIndicatorBase

    Public Sub New()
        MyBase.New()
        ' Custom-filter type with one Ratio line and no parameters.
        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypeCustomFilter)
        Call InitializeDescription("Pair Trader Ratio", "PAIRRATIO", "Ratio of the legs of a pair trading series")
        Call InitializeDisplaySettings(1, New String() {"Ratio"}, New Color() {Color.Blue})
        Call InitializeParameters(0, New String() {}, New enuParamType() {}, New Single() {})
    End Sub

    Private moDp1 As IOTDP
    Private moDp2 As IOTDP
    Private moDP As IOTDP
    Private mfRatio As Single

    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

        Const sPROCEDURE_NAME As String = "CPairTraderRatio.GetEntryFilterData"

        Dim sNativeStackTrace As String = String.Empty

        Try

        Catch oException As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStackTrace)

            LogError(oException, Err.Number, Err.Description, oException.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStackTrace, False)

        End Try

    End Function

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)

        Const sPROCEDURE_NAME As String = "CPairTraderRatio.Plot"

        Dim sNativeStackTrace As String = String.Empty

        Try

            ' Non-pair data is ignored, so the pane stays empty instead of failing.
            If Not oDP.IsPairTrader Then Exit Try

            Dim ratio = oDP.ArrPairRatio()
            ' Null and zero-length results are both skipped; an empty array would otherwise give a
            ' last index of -1.
            If ratio Is Nothing OrElse ratio.Length = 0 Then Exit Try

            With oPlot
                ' The end index comes from the ratio array's length, not from NumRec, so the line
                ' spans exactly the values the provider returned; the same array fills every array
                ' argument.
                .PlotFullIndicator(0, ratio.Length - 1, ratio, manLineColor(0), manLineStyle(0), manLineWidth(0), ratio, ratio)
                .PlotFullScaleAuto(ratio, ratio)
            End With

        Catch oException As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStackTrace)

            LogError(oException, Err.Number, Err.Description, oException.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStackTrace, False)

        End Try

    End Sub

    ''' <summary>
    ''' Lets a caller draw a ratio it already holds, with the same line settings as Plot.
    ''' </summary>
    Public Sub PlotRatio(ByVal afRatio() As Single, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase)

        Const sPROCEDURE_NAME As String = "CPairTraderRatio.PlotRatio"

        Dim sNativeStackTrace As String = String.Empty

        Try

            ' Only a null array is screened out here before drawing.
            If afRatio Is Nothing Then Exit Sub
            With oPlot
                .PlotFullIndicator(0, afRatio.Length - 1, afRatio, manLineColor(0), manLineStyle(0), manLineWidth(0), afRatio, afRatio)
                .PlotFullScaleAuto(afRatio, afRatio)
            End With

        Catch oException As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStackTrace)

            LogError(oException, Err.Number, Err.Description, oException.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStackTrace, False)

        End Try

    End Sub

End Class
