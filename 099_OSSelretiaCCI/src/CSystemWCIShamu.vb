' Generates signals from a short CCI swing near the zero line that follows the CCI re-entering the
' band inside ±origin threshold. A re-entry from above opens a window of nLookback bars with a
' positive count, and a re-entry from below opens one with a negative count. While a window is
' open and the CCI stays strictly inside ±inner threshold, the code records a first pivot and then
' the opposite extreme after it. A signal needs that swing to exceed the reject magnitude and the
' CCI to retreat from the second pivot by more than the exit magnitude. CreatePlot and
' CreateSignals both feed RunSignals, and only the plot path draws the boundary lines.
Option Strict On

Imports EldeLin
Imports System.Drawing

Public Class CSystemWCIShamu
    Inherits CSystemBase

    'constructor
    Public Sub New()

        ' call parent first
        ' system type, system name, system description
        '**********************************************************************************
        InitializeSystem( _
            enuSystemClass.enuSystemClassOscillator _
            )

        InitializeDescription( _
        "Selretia Shamu", _
        "WCI-Shamu", _
        "The Shamu system generates signals upon a ZigZag near the Zero Line of the CCI." _
        )

        ' plot name, color
        InitializeDisplaySettings( _
            3, _
            New String() {"CCI", "Bullish Shamu", "Bearish Shamu"}, _
            New Color() {Color.Black, Color.Green, Color.Red}, _
            New enuLineStyle() {enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid}, _
            New Int16() {1, 1, 1} _
        )

        ' number of input parameters
        ' parameter name, parameter type, parameter default value
        '**********************************************************************************
        InitializeParameters( _
            6, _
            New String() {"CCI Periods", "Inner Threshold", "Reject Magnitude", "Exit Magnitude", "Lookback", "Origin Threshold"}, _
            New enuParamType() {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat}, _
            New Single() {14, 50, 10, 10, 15, 120} _
        )

        ' parameter display properties
        ' parameter minimum display value, parameter maximum display value,
        '**********************************************************************************
        InitializeParameterDisplaySettings( _
            New Single() {2, 2, 2, 2, 1, 0}, _
            New Single() {100, 100, 100, 100, 20, 300} _
        )

        ' optimization properties
        ' parameter start optimize value,  parameter step optimize value, parameter stop optimize value, optimize parameter 
        '**********************************************************************************
        InitializeOptimization( _
            New Single() {2, 2, 2, 2, 1, 0}, _
            New Single() {100, 100, 100, 100, 20, 300}, _
            New Single() {1, 1, 1, 1, 1, 1}, _
            New Boolean() {False, False, False, False, False, False} _
        )

    End Sub

    ' create signals, can be used for plotting and as well as build systems
    '****************************************************************************************************************************************
    Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
        ' Inner Threshold, Reject Magnitude, Exit Magnitude and Origin Threshold are declared
        ' as doubles and passed as singles here, so fractions are kept. Argument
        ' order must track the RunSignals signature.
        RunSignals( _
            0, oDP.NumRec - 1, _
            CType(ParameterValue(0), Int32), _
            ParameterValue(1), _
            ParameterValue(2), _
            ParameterValue(3), _
            CType(ParameterValue(4), Int32), _
            ParameterValue(5), _
            oDP, _
            oSignals, _
            oIndicators, _
            oPlot, _
            True, _
            manLineColor, manLineStyle, manLineWidth _
        )
    End Sub

    ' create signals, pure system for building
    '****************************************************************************************************************************************
    Overrides Sub CreateSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
        ' Uses the same parameter order as CreatePlot over the caller's range, with no plotter and
        ' drawing off.
        RunSignals( _
            nStartRec, nEndRec, _
            CType(ParameterValue(0), Int32), _
            ParameterValue(1), _
            ParameterValue(2), _
            ParameterValue(3), _
            CType(ParameterValue(4), Int32), _
            ParameterValue(5), _
            oDP, _
            oSignals, oIndicators, Nothing, False, _
            manLineColor, manLineStyle, manLineWidth _
        )
    End Sub

    Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer
        ' Returns the largest CCI period value passed in, while RunSignals itself skips twice that
        ' many bars after nStartRec.
        WarmupPeriod = CType(afMaxParam(0), Int32)
    End Function

    '*********************************************************************************************
    Private Shared Sub RunSignals( _
                ByVal nStartRec As Int32, _
                ByVal nEndRec As Int32, _
                ByVal nCCIPeriods As Int32, _
                ByVal fInnerThreshold As Single, _
                ByVal fRejectMagnitude As Single, _
                ByVal fExitMagnitude As Single, _
                ByVal nLookback As Int32, _
                ByVal fOriginThreshold As Single, _
                ByVal oDP As CNSDPBase, _
                ByVal oSignals As CSignalsBase, _
                ByVal oIndicators As CIndicatorLibBase, _
                ByVal oPlot As CSystemPlotBase, _
                ByVal bPlot As Boolean, _
                ByVal anColor() As Int32, _
                ByVal anStyle() As enuLineStyle, _
                ByVal anWidth() As Int16 _
            )

        ' The labels are built in the same order as anBoundary: +origin, -origin, +inner, -inner.
        Dim asUnderOverLabel() As String

        Dim fCCI() As Single

        ' plotting arrays
        Dim afYClip() As Single = New Single(nEndRec) {}
        Dim afNaN() As Single = New Single(nEndRec) {}

        ' An entry is True when the CCI on that bar lies strictly between minus and plus the inner
        ' threshold.
        Dim abBullHistorical(nEndRec) As Boolean

        Dim anBoundary(3) As Single

        ' values for ZigZag
        Dim fZigPivotSlot0 As Single
        ' Slot0 is the first pivot in the band and slot1 the extreme in the opposite direction
        ' after it. In a positive window these are a low and then a high; in a negative window, a
        ' high and then a low. The nZigZagLowSlot indexes record their bars in both directions.
        Dim fZigPivotSlot1 As Single

        Dim nZigZagLowSlot0 As Int32
        Dim nZigZagLowSlot1 As Int32

        ' bBoolUpTrigger is set once the swing of a positive window exceeds the reject magnitude.
        ' Only the opening of a new positive window clears it. bBoolDnTrigger works the same way
        ' for negative windows.
        Dim bBoolUpTrigger As Boolean
        Dim bBoolDnTrigger As Boolean

        ' The sign of the count gives the window direction, and its size gives the bars left. Zero
        ' means no window is open.
        Dim nBooleanTriggerCount As Int32

        '*********************************************************************************************
        Dim j As Int32

        ' These flags keep their previous value across bars, because each bar ORs new evidence
        ' into them before the And filters apply.
        Dim bBullSignal As Boolean
        Dim bBearSignal As Boolean

        ' StartRec to NumRec array size
        Dim nArraySize As Int32 = nEndRec - nStartRec + 1

        ' boundary lines
        anBoundary(0) = fOriginThreshold
        anBoundary(1) = -fOriginThreshold
        anBoundary(2) = fInnerThreshold
        anBoundary(3) = -fInnerThreshold

        ' boundary labes
        asUnderOverLabel = {CStr(fOriginThreshold), CStr(-fOriginThreshold), CStr(fInnerThreshold), CStr(-fInnerThreshold)}

        ' a warmup loop to prefill the indicator array before warmup and to initialize indicators
        '*********************************************************************************************
        Dim nTotalWarmupPeriod As Int32 = nStartRec + 2 * nCCIPeriods
        ' Example: with 14 periods and nStartRec 0, scanning starts at record 28, so nEndRec must
        ' exceed 28.
        If (nTotalWarmupPeriod >= nEndRec) Then
            Exit Sub
        End If

        ' run indicator before main to save time
        '*********************************************************************************************
        If (False = oIndicators.indCCI( _
            nStartRec, nArraySize, _
            oDP.ArrHigh(), oDP.ArrLow(), oDP.ArrClose(), _
            nCCIPeriods, _
            fCCI _
            )) Then

            Exit Sub

        End If

        ' reset the ZigZag values and clear the indicator values inside the warmup period
        nBooleanTriggerCount = 0
        ' All pivots start at zero, so no swing exists until a window records one.
        fZigPivotSlot0 = 0
        nZigZagLowSlot0 = 0
        fZigPivotSlot1 = 0
        nZigZagLowSlot1 = 0

        For j = 0 To nTotalWarmupPeriod - 1
            ' Records before the scan start read as 0, including the j - 1 value read on the first
            ' pass.
            fCCI(j) = 0
        Next j

        ' prefill plot arrays here so the purely for loop wont do nothing
        For j = 0 To nEndRec

            afNaN(j) = 300
            afYClip(j) = -300

            abBullHistorical(j) = False

        Next j

        ' now find buy and sell signals
        '******************************************************************************************
        For j = nTotalWarmupPeriod To nEndRec

            'Check if the CCI came back inside the origin threshold
            If (fCCI(j) < fOriginThreshold And fCCI(j - 1) > fOriginThreshold) Then
                ' A fall from above +origin to below it opens a positive window. Example: with
                ' origin 120, going from 130 to 110 sets the count to nLookback. Slot1 is seeded
                ' at -300 so the first higher in-band value replaces it.
                nBooleanTriggerCount = nLookback
                fZigPivotSlot1 = -300
                bBoolUpTrigger = False
            ElseIf (fCCI(j) > -fOriginThreshold And fCCI(j - 1) < -fOriginThreshold) Then
                ' This mirrors the positive case: a rise through -origin opens a negative window,
                ' with slot1 seeded at 300.
                nBooleanTriggerCount = -nLookback
                fZigPivotSlot1 = 300
                bBoolDnTrigger = False
            ElseIf (nBooleanTriggerCount > 0) Then
                ' The window closes after nLookback bars unless another crossing reopens it.
                nBooleanTriggerCount -= 1
            ElseIf (nBooleanTriggerCount < 0) Then
                nBooleanTriggerCount += 1
            Else
                nBooleanTriggerCount = 0
            End If

            ' In VB And binds tighter than Or, so the new evidence is a swing over the reject
            ' magnitude together with a retreat over the exit magnitude. Example with reject 10,
            ' exit 10 and inner 50: pivots -20 then 5 and a CCI of -10 pass, because 25 > 10 and
            ' 15 > 10. The result is kept only with the up trigger set, both pivots inside ±inner
            ' and a positive window.
            bBullSignal = bBullSignal Or _
                (fZigPivotSlot1 - fZigPivotSlot0 > fRejectMagnitude) And (fZigPivotSlot1 - fCCI(j) > fExitMagnitude)
            'Bound Value
            bBullSignal = bBullSignal And bBoolUpTrigger And _
            (Math.Abs(fZigPivotSlot0) < fInnerThreshold) And (Math.Abs(fZigPivotSlot1) < fInnerThreshold)
            'Trigger Value
            bBullSignal = bBullSignal And nBooleanTriggerCount > 0

            ' This mirrors the bull test for a negative window: a swing down of more than the
            ' reject magnitude, then a rise of more than the exit magnitude above slot1.
            bBearSignal = bBearSignal Or _
                (fZigPivotSlot0 - fZigPivotSlot1 > fRejectMagnitude) And (fCCI(j) - fZigPivotSlot1 > fExitMagnitude)
            'Bound Value
            bBearSignal = bBearSignal And bBoolDnTrigger And _
            (Math.Abs(fZigPivotSlot0) < fInnerThreshold) And (Math.Abs(fZigPivotSlot1) < fInnerThreshold)
            'Trigger Value
            bBearSignal = bBearSignal And nBooleanTriggerCount < 0

            ' set signal
            '**************************************************************************************
            If (bBullSignal) Then
                ' The bull pattern adds a short signal, marked on the zero line.
                oSignals.AddSignal(enuSignals.enuSignalsShort, j)
                If (bPlot) Then
                    oSignals.AddSignalToPlot(enuSignals.enuSignalsShort, j, 0, enuPCDChartZone.enuChartZonePlot1)
                    ' The drawing connects the two pivots of the swing that triggered the signal.
                    oPlot.PlotFullLine(nZigZagLowSlot0, fZigPivotSlot0, nZigZagLowSlot1, fZigPivotSlot1, anColor(2), anStyle(2), anWidth(2), afYClip, afNaN)
                End If
                ' Zeroing the count closes the window, so the pivots are cleared at the end of
                ' this bar and the carried flag fails the window test on the next bar.
                nBooleanTriggerCount = 0
            ElseIf (bBearSignal) Then
                ' The bear pattern adds a long signal, drawn in the bullish plot's settings.
                oSignals.AddSignal(enuSignals.enuSignalsLong, j)
                If (bPlot) Then
                    oSignals.AddSignalToPlot(enuSignals.enuSignalsLong, j, 0, enuPCDChartZone.enuChartZonePlot1)
                    oPlot.PlotFullLine(nZigZagLowSlot0, fZigPivotSlot0, nZigZagLowSlot1, fZigPivotSlot1, anColor(1), anStyle(1), anWidth(1), afYClip, afNaN)
                End If
                nBooleanTriggerCount = 0
            End If

            ' The in-band flag is computed after the signal tests, so it feeds the pivot tracking
            ' and exit checks below.
            abBullHistorical(j) = fCCI(j) < fInnerThreshold And fCCI(j) > -fInnerThreshold
            'Detect ZigZag Highs or Lows if there is a trigger set
            If (nBooleanTriggerCount > 0 And abBullHistorical(j)) Then
                ' In a positive window, the first bar back in the band or any new lower value
                ' restarts slot0 at this bar. Otherwise a higher value raises slot1, and the up
                ' trigger is set once the rise from slot0 exceeds the reject magnitude.
                If ((Not abBullHistorical(j - 1)) Or (fCCI(j) < fZigPivotSlot0)) Then
                    fZigPivotSlot0 = fCCI(j)
                    nZigZagLowSlot0 = j
                ElseIf (fCCI(j) > fZigPivotSlot1) Then
                    fZigPivotSlot1 = fCCI(j)
                    nZigZagLowSlot1 = j
                    If (fZigPivotSlot1 - fZigPivotSlot0 > fRejectMagnitude) Then
                        bBoolUpTrigger = True
                    End If
                End If
            ElseIf (nBooleanTriggerCount < 0 And abBullHistorical(j)) Then
                ' This mirrors the positive case: the first in-band bar or a new higher value
                ' restarts slot0, and a lower value deepens slot1 and may set the down trigger.
                If ((Not abBullHistorical(j - 1)) Or (fCCI(j) > fZigPivotSlot0)) Then
                    fZigPivotSlot0 = fCCI(j)
                    nZigZagLowSlot0 = j
                ElseIf (fCCI(j) < fZigPivotSlot1) Then
                    fZigPivotSlot1 = fCCI(j)
                    nZigZagLowSlot1 = j
                    If (fZigPivotSlot0 - fZigPivotSlot1 > fRejectMagnitude) Then
                        bBoolDnTrigger = True
                    End If
                End If
            End If
            ' Leaving the inner band closes any open window.
            If (abBullHistorical(j - 1) And (Not abBullHistorical(j))) Then
                nBooleanTriggerCount = 0
            End If
            'Clear Zig Values if they are no longer needed
            If (nBooleanTriggerCount = 0) Then
                ' Whenever no window is open, both pivots and their bars return to zero, so a
                ' later window starts without earlier swing values.
                fZigPivotSlot0 = 0
                nZigZagLowSlot0 = 0
                fZigPivotSlot1 = 0
                nZigZagLowSlot1 = 0
            End If

        Next j


        ' Only CreatePlot reaches this branch. The signals above were found on unclipped values.
        If (bPlot) Then

            ' clip plot array here
            ' otherwise pure loop wont do nothing
            For j = 0 To nEndRec
                If (fCCI(j) > 300) Then
                    ' Clipping to ±300 in place keeps the plotted CCI within the same range as the
                    ' fill buffers.
                    fCCI(j) = 300
                End If

                If (fCCI(j) < -300) Then
                    fCCI(j) = -300
                End If
            Next j

            ' scale plot area
            '**************************************************************************************
            oPlot.PlotFullScaleAuto( _
                       afYClip, _
                       afNaN _
                   )

            ' custom scale plot area
            oPlot.PlotFullScaleCustom( _
                4, _
                anBoundary, _
                asUnderOverLabel, _
                afYClip, _
                afNaN, _
                False, _
                3 _
            )

            ' plot signals
            '**************************************************************************************
            oPlot.PlotFullSignals( _
                CType(oSignals, CSignalsExBase), _
                afYClip, _
                afNaN _
            )

            ' plot indicators
            '**************************************************************************************
            oPlot.PlotFullIndicator(nTotalWarmupPeriod, oDP.NumRec - 1, fCCI, anColor(0), anStyle(0), anWidth(0), afYClip, afNaN)


        End If

    End Sub

End Class
