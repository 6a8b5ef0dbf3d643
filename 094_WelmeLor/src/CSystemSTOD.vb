' Finds divergences between closing prices and the slow stochastic, and can draw both stochastic
' lines on a scale fitted to the slow line. CreateSignals and CreatePlot both call RunSignals.
' RunSignals computes the stochastic from bar 0 and takes peaks and troughs of the slow series
' from indZigZagOld. It passes these with the closes to GenericDivergence, which receives the
' signals and plot objects. When plotting, the scale bounds are built before GenericDivergence
' because it receives them, and the scale, lines and signals are drawn after it returns.
Option Explicit On

Imports EldeLin
Imports OSUtility
Imports System.Math

Public Class CSystemSTOD
    Inherits CSystemBase

    ''' <summary>
    ''' Names the system, its lines and its parameters for the host, in the order the code reads
    ''' manLine*(0..3) and mafParamValue(0..4).
    ''' </summary>
    Public Sub New()
        InitializeSystem(enuSystemClass.enuSystemClassDivergence)
        InitializeDescription("Stochastic Divergence", "STOD", "Divergences between the close and the slow stochastic")
        InitializeDisplaySettings(4, New String() {"%K", "%D", "Connector", "Divergence"})
        InitializeParameters(5, New String() {"%K Periods", "%D Periods", "Slowing Periods", "Line 1", "Line 2"}, _
            New enuParamType() {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger}, _
            New Single() {14, 3, 3, 0, 0})
    End Sub

    ''' <summary>
    ''' Sums %K, %D and slowing periods from afMaxParm(0..2), which is 20 with the defaults; an
    ''' exception accepted by the filter leaves 0.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        Dim sPrevSource As String = String.Empty
        Try
            WarmupPeriod = CInt(afMaxParm(0)) + CInt(afMaxParm(1)) + CInt(afMaxParm(2))
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sPrevSource)
            ' Logged only when FilterNativeException accepts the exception; any other exception
            ' propagates to the caller.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sPrevSource, False)
        End Try
    End Function

    Public Overrides Sub CreateSignals( _
            ByVal lStartRec As Integer, _
            ByVal lEndRec As Integer, _
            ByVal oDP As CNSDPBase, _
            ByVal oSignals As CSignalsBase, _
            ByVal oIndicators As CIndicatorLibBase)
        Dim sPrevSource As String = String.Empty
        Try
            ' The signal-only path uses the caller's range with no plot object.
            RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sPrevSource)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sPrevSource, False)
        End Try
    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
        Dim sPrevSource As String = String.Empty
        Try
            ' The plot path rebuilds signals over every record before drawing.
            RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sPrevSource)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sPrevSource, False)
        End Try
    End Sub

    Private Sub RunSignals( _
            ByVal lStartRec As Integer, _
            ByVal lEndRec As Integer, _
            ByVal oDP As CNSDPBase, _
            ByVal oSignals As CSignalsBase, _
            ByVal oIndicators As CIndicatorLibBase, _
            ByVal oPlot As CSystemPlotBase, _
            ByVal bPlot As Boolean)

        Const MAX_OSCILLATOR As Single = 100
        Dim lKPeriod As Integer = CInt(mafParamValue(0))
        Dim lDPeriod As Integer = CInt(mafParamValue(1))
        Dim lSPeriod As Integer = CInt(mafParamValue(2))
        ' Parameters 3 and 4 are read as whole numbers and passed unchanged to GenericDivergence.
        Dim lLine1 As Integer = CInt(mafParamValue(3))
        Dim lLine2 As Integer = CInt(mafParamValue(4))
        Dim afSlow() As Single
        Dim afFast() As Single
        Dim alOHLPeaks() As Integer
        Dim alOHLTroughs() As Integer
        Dim lnDataPoints As Integer
        Dim alDiverg() As Integer
        Dim iIndex As Integer
        Dim afLevels(0 To 2) As Single
        Dim asLevels(0 To 2) As String
        Dim fValue As Single
        Dim bValue As Boolean
        Dim afPlotStoch() As Single
        Dim afPlotOversold() As Single
        Const fPEAKTOLERANCE As Single = 25

        lnDataPoints = lEndRec - lStartRec + 1
        ' An empty range, or any period below 1, ends with no output.
        If lnDataPoints <= 0 _
                Or lKPeriod < 1 Or lSPeriod < 1 Or lDPeriod < 1 Then
            Exit Sub
        End If
        ' At least K + slowing + D bars (20 with the defaults) and %K no shorter than %D are
        ' required.
        If lnDataPoints < lKPeriod + lSPeriod + lDPeriod Or lKPeriod < lDPeriod Then
            Exit Sub
        End If
        ' The series are computed from bar 0 through lEndRec rather than from lStartRec, so
        ' afFast, afSlow and the zigzag peak and trough indices are absolute bar positions. afSlow
        ' is then given to indZigZagOld as both of its input series, with fPEAKTOLERANCE as
        ' tolerance; a False from either call ends the run.
        If Not oIndicators.indStochastic(0, lEndRec + 1, oDP.ArrHigh(), _
                oDP.ArrLow(), oDP.ArrClose(), lKPeriod, lDPeriod, lSPeriod, _
                afFast, afSlow) Then Exit Sub

        ' Get peaks/troughs using ZigZag
        If Not oIndicators.indZigZagOld(0, lEndRec + 1, afSlow, afSlow, _
                fPEAKTOLERANCE, alOHLPeaks, alOHLTroughs) Then Exit Sub

        If bPlot Then
            ' The bounds start as 0 and, over the range, 100. Each is passed with afSlow to
            ' indMinArray or indMaxArray, and the result replaces it.
            ReDim afPlotStoch(0 To lEndRec)
            ReDim afPlotOversold(0 To lEndRec)
            For iIndex = lStartRec To lEndRec
                afPlotOversold(iIndex) = MAX_OSCILLATOR
            Next iIndex
            afPlotStoch = oIndicators.indMinArray( _
                lStartRec, lnDataPoints, afPlotStoch, afSlow)
            afPlotOversold = oIndicators.indMaxArray( _
                lStartRec, lnDataPoints, afPlotOversold, afSlow)
        End If

		' Do Divergence
        GenericDivergence(lStartRec, lEndRec, lLine1, lLine2, _
            alOHLPeaks, alOHLTroughs, oDP.ArrClose(), afSlow, bPlot, _
            afPlotStoch, afPlotOversold, _
            manLineColor, manLineStyle, manLineWidth, _
            2, oDP, oSignals, oPlot)

        If bPlot Then
            Dim fMin As Single
            Dim fMax As Single
            ' The scale minimum is taken from the GetStartIndex offset of afSlow onward, while the
            ' maximum covers the whole range.
            iIndex = GetStartIndex(afSlow)
            fMin = oIndicators.indMin(lStartRec + iIndex, lnDataPoints - iIndex, afPlotStoch)
            fMax = oIndicators.indMax(lStartRec, lnDataPoints, afPlotOversold)
            ' Level marks sit at the fitted minimum and maximum, with empty labels.
            afLevels(0) = fMin
            asLevels(0) = ""
            afLevels(1) = fMax
            asLevels(1) = ""
            oPlot.PlotFullScaleCustom(2, afLevels, asLevels, afPlotStoch, _
                    afPlotOversold, True, oPlot.Palette(enuPCDPalette.enuPalScale))
            ' afSlow is drawn with style 0 and afFast with style 1. Styles 2 and 3 of the same
            ' arrays went to GenericDivergence above.
            oPlot.PlotFullIndicator(lStartRec + iIndex, lEndRec, afSlow, _
                        manLineColor(0), manLineStyle(0), manLineWidth(0), afPlotStoch, afPlotOversold)
            oPlot.PlotFullIndicator(lStartRec + iIndex, lEndRec, afFast, _
                        manLineColor(1), manLineStyle(1), manLineWidth(1), afPlotStoch, afPlotOversold)
            oPlot.PlotFullSignals(oSignals, afPlotStoch, afPlotOversold)
        End If

    End Sub

End Class
