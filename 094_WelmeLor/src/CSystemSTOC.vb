' Produces short and long signals when the fast stochastic enters the zone above the upper level
' or below the lower level, and can draw both stochastic lines on a fixed 0 to 100 scale.
' CreateSignals and CreatePlot both go through RunSignals. RunSignals checks the periods, gets the
' fast and slow series from indStochastic and hands the fast series to GenerateSignalsSTOC. That
' signal pass returns the index of the first defined fast value, and the plot path uses it as the
' start of both lines.
Option Explicit On

Imports EldeLin
Imports OSUtility
Imports System.Math

Public Class CSystemSTOC
    Inherits CSystemBase

    ''' <summary>
    ''' Names the system, its lines and its parameters for the host, in the order the code reads
    ''' manLine*(0..1) and mafParamValue(0..4).
    ''' </summary>
    Public Sub New()
        InitializeSystem(enuSystemClass.enuSystemClassOscillator)
        InitializeDescription("Stochastic Zone Cross", "STOC", "Fast stochastic entering the zone above the upper or below the lower level")
        InitializeDisplaySettings(2, New String() {"%K", "%D"})
        InitializeParameters(5, New String() {"%K Periods", "%D Periods", "Slowing Periods", "Upper Level", "Lower Level"}, _
            New enuParamType() {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeFloat}, _
            New Single() {14, 3, 3, 80, 20})
    End Sub

    ''' <summary>
    ''' Sums the %K, %D and slowing periods from afMaxParm(0..2), the same three periods RunSignals
    ''' needs as a minimum bar count; the defaults 14, 3 and 3 give 20. If CInt throws and the
    ''' filter accepts the exception, the result stays 0.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        Dim sPrevSource As String = String.Empty
        Try
            WarmupPeriod = CInt(afMaxParm(0)) + CInt(afMaxParm(1)) + CInt(afMaxParm(2))
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sPrevSource)
            ' Only exceptions for which FilterNativeException returns True reach this line; any
            ' other exception passes to the caller. The string given to the filter as sPrevSource
            ' is appended to the logged stack text.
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
            ' This is the signal-only path: with no plot object and bPlot False, RunSignals works
            ' on lStartRec..lEndRec and draws nothing.
            RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sPrevSource)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sPrevSource, False)
        End Try
    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
        Dim sPrevSource As String = String.Empty
        Try
            ' The plot path covers every record from 0 to NumRec - 1, so signals for the whole
            ' series are rebuilt before drawing.
            RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sPrevSource)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sPrevSource, False)
        End Try
    End Sub


    ''' <summary>
    ''' Shared by both entry points. bPlot alone decides whether oPlot is used, so oPlot may be
    ''' Nothing when bPlot is False.
    ''' </summary>
    Private Sub RunSignals( _
            ByVal lStartRec As Integer, _
            ByVal lEndRec As Integer, _
            ByVal oDP As CNSDPBase, _
            ByVal oSignals As CSignalsBase, _
            ByVal oIndicators As CIndicatorLibBase, _
            ByVal oPlot As CSystemPlotBase, _
            ByVal bPlot As Boolean)

        Dim afSlow() As Single
        Dim afFast() As Single
        Dim lnDataPoints As Integer
        Dim lKPeriod As Integer
        Dim lDPeriod As Integer
        Dim lSPeriod As Integer
        Dim fLevel1 As Single
        Dim flevel2 As Single
        Dim afLevels(0 To 2) As Single
        Dim asLevels(0 To 2) As String
        Dim lSStart As Integer


        lnDataPoints = lEndRec - lStartRec + 1
        lKPeriod = CInt(mafParamValue(0))
        lDPeriod = CInt(mafParamValue(1))
        lSPeriod = CInt(mafParamValue(2))
        fLevel1 = mafParamValue(3)
        flevel2 = mafParamValue(4)
        ' An empty range, or any period below 1, returns with no signals and no plot.
        If lnDataPoints <= 0 _
                Or lKPeriod < 1 Or lDPeriod < 1 Or lSPeriod < 1 Then
            Exit Sub
        End If
        ' The range must hold at least K + slowing + D bars (20 with the defaults), and %K may not
        ' be shorter than %D. Only when both checks pass is indStochastic called.
        If lnDataPoints < lKPeriod + lSPeriod + lDPeriod Or lKPeriod < lDPeriod Then
            Exit Sub
        End If
        If oIndicators.indStochastic(lStartRec, lnDataPoints, oDP.ArrHigh(), _
                oDP.ArrLow(), oDP.ArrClose(), lKPeriod, lDPeriod, lSPeriod, _
                afFast, afSlow) Then
            ' The scan starts K + D bars into the range. The returned value is the absolute index
            ' of the first defined fast value, or 0 if there is none.
            lSStart = GenerateSignalsSTOC( _
                    fLevel1, flevel2, lKPeriod + lDPeriod, _
                    afFast, oSignals, lStartRec, lEndRec)
            If bPlot Then
                Dim afPlotStoch() As Single
                Dim afPlotFast() As Single
                Dim i As Integer
                ' ReDim leaves afPlotStoch all zeros, and the loop sets afPlotFast to 100 across
                ' the range, giving one fixed 0 to 100 scale for the lines, the levels and the
                ' signals.
                ReDim afPlotStoch(0 To lEndRec)
                ReDim afPlotFast(0 To lEndRec)
                For i = lStartRec To lEndRec
                    afPlotFast(i) = 100
                Next i
                ' Only slots 0 and 1 are filled, and the count 2 is passed below. Labels use
                ' format "0", so the levels show with no decimals.
                afLevels(0) = fLevel1
                asLevels(0) = Format(fLevel1, "0")
                afLevels(1) = flevel2
                asLevels(1) = Format(flevel2, "0")
                oPlot.PlotFullScaleCustom(2, afLevels, asLevels, afPlotStoch, _
                        afPlotFast, True, oPlot.Palette(enuPCDPalette.enuPalScale))
                ' The fast series uses line style 0 and the slow series style 1, in the order of
                ' the display names set in New.
                oPlot.PlotFullIndicator(lStartRec + lSStart, lEndRec, afFast, _
                        manLineColor(0), manLineStyle(0), manLineWidth(0), afPlotStoch, afPlotFast)
                oPlot.PlotFullIndicator(lStartRec + lSStart, lEndRec, afSlow, _
                        manLineColor(1), manLineStyle(1), manLineWidth(1), afPlotStoch, afPlotFast)
                oPlot.PlotFullSignals(oSignals, afPlotStoch, afPlotFast)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Walks afData bar by bar and compares each value with the previous one, held in fAcctLevel,
    ''' to find zone entries and exits. Leaving the upper zone arms the short and leaving the lower
    ''' zone arms the long; the very first exit of either kind arms regardless of state. Entering
    ''' the upper zone with the short armed emits a Short at fLevel1, and entering the lower zone
    ''' with the long armed emits a Long at flevel2. Nothing here ever sets bSellsig or bBuysig back
    ''' to False.
    ''' </summary>
    Private Shared Function GenerateSignalsSTOC( _
            ByVal fLevel1 As Single, _
            ByVal flevel2 As Single, _
            ByVal lKPeriods As Integer, _
            ByRef afData() As Single, _
            ByVal oSignals As CSignalsBase, _
            ByVal lStartRec As Integer, _
            ByVal lEndRec As Integer _
            ) As Integer

        Dim fAcctLevel As Single
        Dim bSellsig As Boolean
        Dim bBuysig As Boolean
        Dim bBetween As Boolean
        Dim iAcctStatus As Integer
        Dim i As Integer
        Dim bFirstTime As Boolean = True

        ' Skips leading values equal to Single.MinValue. If no value in the range differs from it,
        ' the function exits and returns 0.
        For i = lStartRec + lKPeriods - 1 To lEndRec
            If afData(i) <> Single.MinValue Then
                Exit For
            End If
        Next i
        If i > lEndRec Then Exit Function
        fAcctLevel = afData(i)
        GenerateSignalsSTOC = i
        i += 1
        Do While i <= lEndRec
            ' Example with levels 80 and 20 and values 50, 85, 70, 82. The bar at 85 gives no
            ' signal because nothing is armed yet. The bar at 70 arms the short as the first exit
            ' (85 >= 80 > 70). The bar at 82 then emits a Short, since 70 <= 80 < 82.
            If (Not bBetween) And (afData(i) > fLevel1) _
                    And (fAcctLevel <= fLevel1) Then
                If bSellsig Then
                    oSignals.AddSignalToPlot( _
                            enuSignals.enuSignalsShort, i, fLevel1, _
                            enuPCDChartZone.enuChartZoneSystemPlot)
                    ' iAcctStatus remembers the last signal (1 short, 2 long). Only an exit from
                    ' that same zone, or the first exit, resets it to 0 and re-arms.
                    iAcctStatus = 1
                    bBuysig = True
                End If
                ' After an entry, bBetween stops the next bar from counting as an entry into the
                ' other zone. A jump from 85 to 15 is therefore handled by the upper-zone exit
                ' branch instead.
                bBetween = True
            ElseIf (Not bBetween) And (afData(i) < flevel2) _
                    And (fAcctLevel >= flevel2) Then
                If bBuysig Then
                    oSignals.AddSignalToPlot(enuSignals.enuSignalsLong, i, flevel2, _
                        enuPCDChartZone.enuChartZoneSystemPlot)
                    iAcctStatus = 2
                    bSellsig = True
                End If
                bBetween = True
            ElseIf fAcctLevel >= fLevel1 And afData(i) < fLevel1 Then
                If iAcctStatus = 1 Or bFirstTime Then
                    iAcctStatus = 0
                    bSellsig = True
                    bFirstTime = False
                End If
                bBetween = False
            ElseIf fAcctLevel <= flevel2 And afData(i) > flevel2 Then
                If iAcctStatus = 2 Or bFirstTime Then
                    iAcctStatus = 0
                    bBuysig = True
                    bFirstTime = False
                End If
                bBetween = False
            Else
                ' Every branch except an entry clears bBetween, so its guard lasts exactly one
                ' bar.
                bBetween = False
            End If
            fAcctLevel = afData(i)
            i += 1
        Loop

    End Function
End Class
