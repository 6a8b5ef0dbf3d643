Option Explicit On

Imports System.Runtime.InteropServices
Imports EldeLin

''' <summary>
''' Divergence system comparing the closing price with the Trix of the close; signals come from
''' GenericDivergence, with an optional scaled indicator plot.
''' </summary>
Public Class CSystemTRXD
    Inherits EldeLin.CSystemBase

    ''' <summary>
    ''' Names the system, its lines and its parameters for the host, in the order the code reads
    ''' manLine*(0..2) and mafParamValue(0..2).
    ''' </summary>
    Public Sub New()
        InitializeSystem(enuSystemClass.enuSystemClassDivergence)
        InitializeDescription("Trix Divergence", "TRXD", "Divergences between the close and the Trix")
        InitializeDisplaySettings(3, New String() {"Trix", "Connector", "Divergence"})
        InitializeParameters(3, New String() {"Smoothing Periods", "Trade Length", "Zigzag Days"}, _
            New enuParamType() {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger}, _
            New Single() {9, 0, 0})
    End Sub

#Region "Defaults"
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer

        Dim sNativeInfo As String = String.Empty

        Try
            ' Warmup is the first entry of afMaxParm, the same slot RunSignals reads as the
            ' smoothing length; CInt rounds half to even, so 2.5 gives 2.
            WarmupPeriod = CInt(afMaxParm(0))
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function
#End Region

#Region "Create Signals"
    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase)

        Dim sNativeInfo As String = String.Empty

        Try
            RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase)

        Dim sNativeInfo As String = String.Empty

        Try
            RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub
#End Region

#Region "RunScript"
    Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase, ByVal bPlot As Boolean)
        Dim lSmoothLen As Integer 'Smoothing period
        Dim lTradeLen As Integer 'Number of days for Zigzag signals
        Dim lZZDays As Integer 'Number of days for Zigzag Period
        Dim lLength As Integer 'System build period
        Dim afTrix() As Single 'Trix Value
        Dim alPeak() As Integer, alValley() As Integer 'Significant turning points
        Dim fZZ_Days As Single 'Zigzag Period
        Dim fIndMax As Single, fIndMin As Single
        Dim lPlotType() As Single, fUp() As Single 'Used to plot PriceClone bars
        Dim asParams(2) As String 'Indicator values
        Dim afParams(2) As Single 'Indicator values
        Dim lStart As Integer 'Stores the first valid x value (this is to set the movingaverages using the gaps provided from smoothing the movingaverages)

        If lEndRec >= lStartRec Then

            ' CInt rounds each parameter half to even before use.
            lSmoothLen = CInt(mafParamValue(0))
            lTradeLen = CInt(mafParamValue(1))
            lZZDays = CInt(mafParamValue(2))

            'GET THE NUMBER OF BARS TO CALCULATE
            lLength = lEndRec - lStartRec + 1

            ' There must be more bars than the smoothing length: with lStartRec 100 and
            ' lEndRec 119, lLength is 20, so lSmoothLen must be 1 to 19.
            If lLength <= 0 Or lLength <= lSmoothLen Or lSmoothLen < 1 Then Exit Sub

            ' A failed Trix calculation leaves no signals and no plot.
            If oIndicators.indTrix(0, lEndRec + 1, oDP.ArrClose, lSmoothLen, afTrix) = False Then Exit Sub

            '===GET THE ZIGZAG VALUES
            fZZ_Days = 25 'Price change required to form a new zigzag point
            ' The count lEndRec + 1 runs the zigzag from record 0 rather than from lStartRec,
            ' and afTrix is passed as both input series.
            If oIndicators.indZigZagOld(0, lEndRec + 1, afTrix, afTrix, fZZ_Days, alPeak, alValley) = False Then Exit Sub

            'GENERATE THE TRADE SIGNALS
            GenericDivergence(lStartRec, lEndRec, lTradeLen, lZZDays, alPeak, alValley, oDP.ArrClose, afTrix, bPlot, afTrix, afTrix, manLineColor, manLineStyle, manLineWidth, 1, oDP, oSignals, oPlot)

            ' GenericDivergence has already run at this point, so PlotFullSignals sees the
            ' signals it added.
            If bPlot = True Then 'PLOT CALCULATION AND RETURN TO CALLER
                ' The minimum starts lStart bars in, so the leading gap left by smoothing does
                ' not set the low end of the scale.
                lStart = GetStartIndex(afTrix)
                'Find the indicator scaling
                fIndMin = oIndicators.indMin(lStartRec + lStart, lLength - lStart, afTrix)
                fIndMax = oIndicators.indMax(lStartRec, lLength, afTrix)

                'Left axis labels
                afParams(0) = fIndMin
                asParams(0) = ""
                afParams(1) = fIndMax
                asParams(1) = ""
                ' The scale is set before the indicator and the signals are drawn, and all
                ' three calls share the same lPlotType and fUp arrays.
                oPlot.PlotFullScaleCustom(2, afParams, asParams, lPlotType, fUp, True, oPlot.Palette(2))

                'PLOT THE SIGNALS
                oPlot.PlotFullIndicator(lStartRec + lStart, lEndRec, afTrix, manLineColor(0), manLineStyle(0), manLineWidth(0), lPlotType, fUp)
                oPlot.PlotFullSignals(oSignals, lPlotType, fUp) 'Add the signals
            End If
        End If
    End Sub
#End Region

End Class
