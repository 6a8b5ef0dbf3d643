' Emits signals when the stochastic turns beyond its lower or upper level, as decided by
' GenericPeak, and can draw both stochastic series. CreateSignals and CreatePlot both go through
' RunSignals. RunSignals validates the periods, computes the two series with indStochastic from
' lStartRec and runs GenericPeak starting K + D bars into the range. For plotting, 0 and 100
' bounds are passed through indMinArray and indMaxArray with each series in turn; the scale, the
' two lines and the signals are then drawn in that order.
Option Explicit On

Imports EldeLin
Imports OSUtility
Imports System.Math

Public Class CSystemSTOP
    Inherits CSystemBase

    ''' <summary>
    ''' Names the system, its lines and its parameters for the host, in the order the code reads
    ''' manLine*(0..1) and mafParamValue(0..4).
    ''' </summary>
    Public Sub New()
        InitializeSystem(enuSystemClass.enuSystemClassOscillator)
        InitializeDescription("Stochastic Peak", "STOP", "Stochastic turning beyond its levels")
        InitializeDisplaySettings(2, New String() {"%K", "%D"})
        InitializeParameters(5, New String() {"%K Periods", "%D Periods", "Slowing Periods", "Lower Level", "Upper Level"}, _
            New enuParamType() {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeFloat}, _
            New Single() {14, 3, 3, 20, 80})
    End Sub

    ''' <summary>
    ''' Returns a fixed phrase that does not depend on any parameter.
    ''' </summary>
    Public Overrides ReadOnly Property AdvisorText() As String
        Get
            Dim sPrevSource As String = String.Empty
            Try
                AdvisorText = "a Stochastic Peak"
            Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sPrevSource)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sPrevSource, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Sums the %K, %D and slowing periods from afMaxParm(0..2), giving 20 with the defaults; an
    ''' exception accepted by the filter leaves 0.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        Dim sPrevSource As String = String.Empty
        Try
            WarmupPeriod = CInt(afMaxParm(0)) + CInt(afMaxParm(1)) + CInt(afMaxParm(2))
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sPrevSource)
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
            ' The signal-only path has no plot object, so RunSignals skips all drawing.
            RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sPrevSource)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sPrevSource, False)
        End Try
    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
        Dim sPrevSource As String = String.Empty
        Try
            ' The plot path runs from record 0 to NumRec - 1, with drawing on.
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

        Dim afStoch() As Single
        Dim afOversold() As Single
        Dim afLevels(0 To 5) As Single
        Dim asLevels(0 To 5) As String
        Dim fStochLevel As Single
        Dim fOverSoldLevel As Single
        Dim lKPeriod As Integer = CInt(mafParamValue(0))
        Dim lDPeriod As Integer = CInt(mafParamValue(1))
        Dim lSPeriod As Integer = CInt(mafParamValue(2))
        Dim lnDataPoints As Integer
        Dim iIndex As Integer
        Dim fPlotStoch() As Single
        Dim fPlotOversold() As Single
        Const iMAXOBJECT As Single = 100

        ' Parameter 3 (Lower Level, default 20) becomes fStochLevel and parameter 4 (Upper Level,
        ' default 80) becomes fOverSoldLevel. Both go to GenericPeak in that order.
        fStochLevel = mafParamValue(3)
        fOverSoldLevel = mafParamValue(4)
        lnDataPoints = lEndRec - lStartRec + 1
        If lnDataPoints <= 0 _
                Or lKPeriod < 1 Or lSPeriod < 1 Or lDPeriod < 1 Then
            Exit Sub
        End If
        ' With K=14, D=3 and slowing 3 the range needs 20 bars; K=3 with D=5 is rejected whatever
        ' the range.
        If lnDataPoints < lKPeriod + lSPeriod + lDPeriod Or lKPeriod < lDPeriod Then
            Exit Sub
        End If
        If Not oIndicators.indStochastic(lStartRec, lnDataPoints, oDP.ArrHigh(), _
                oDP.ArrLow(), oDP.ArrClose(), lKPeriod, lDPeriod, lSPeriod, _
                afStoch, afOversold) Then Exit Sub

        ' Peaks are sought from lStartRec + K + D (17 bars in with the defaults) in afStoch only;
        ' afOversold is used only for drawing.
        GenericPeak(lStartRec + lKPeriod + lDPeriod, lEndRec, fStochLevel, _
            fOverSoldLevel, afStoch, oSignals)

        If bPlot Then
            ' ReDim gives zero lower bounds and the loop sets upper bounds of 100 over the range.
            ' Each series then goes through indMinArray and indMaxArray, and the results replace
            ' the bounds.
            ReDim fPlotStoch(0 To lEndRec)
            ReDim fPlotOversold(0 To lEndRec)
            For iIndex = lStartRec To lEndRec
                fPlotOversold(iIndex) = iMAXOBJECT
            Next iIndex
            fPlotStoch = oIndicators.indMinArray( _
                lStartRec, lnDataPoints, fPlotStoch, afStoch)
            fPlotOversold = oIndicators.indMaxArray( _
                lStartRec, lnDataPoints, fPlotOversold, afStoch)
            fPlotStoch = oIndicators.indMinArray( _
                lStartRec, lnDataPoints, fPlotStoch, afOversold)
            fPlotOversold = oIndicators.indMaxArray( _
                lStartRec, lnDataPoints, fPlotOversold, afOversold)

            Dim iHigh As Integer
            Dim fMin As Single
            Dim fMax As Single

            ' Pick values for Scale Maximum & Minimum:
            iHigh = GetStartIndex(afStoch)
            fMin = oIndicators.indMin(lStartRec + iHigh, lnDataPoints - iHigh, fPlotStoch)
            fMax = oIndicators.indMax(lStartRec, lnDataPoints, fPlotOversold)
            If fMin = fMax Then fMin -= 1 : fMax += 1
            ' The level marks are the two user levels. Assigning a Single to a String label uses
            ' the default conversion, so 20 shows as "20" and 20.5 as "20.5".
            afLevels(0) = fStochLevel
            asLevels(0) = fStochLevel
            afLevels(1) = fOverSoldLevel
            asLevels(1) = fOverSoldLevel
            oPlot.PlotFullScaleCustom(2, afLevels, asLevels, fPlotStoch, _
                    fPlotOversold, True, oPlot.Palette(enuPCDPalette.enuPalScale))
            ' Each line starts at its own GetStartIndex offset, taken from its own series, because
            ' afStoch and afOversold can start at different bars. afStoch takes style 0 and
            ' afOversold style 1.
            oPlot.PlotFullIndicator(lStartRec + iHigh, lEndRec, afStoch, _
                        manLineColor(0), manLineStyle(0), manLineWidth(0), fPlotStoch, fPlotOversold)
            iHigh = GetStartIndex(afOversold)
            oPlot.PlotFullIndicator(lStartRec + iHigh, lEndRec, afOversold, _
                        manLineColor(1), manLineStyle(1), manLineWidth(1), fPlotStoch, fPlotOversold)
            ' Signals are drawn last, against the same bounds as the lines.
            oPlot.PlotFullSignals(oSignals, fPlotStoch, fPlotOversold)
        End If

    End Sub
End Class
