' Defines a CCI oscillator system that signals a zero line reject. After the CCI falls back
' through an outer threshold, it dips into an inner band around zero and then bounces away by more
' than a set amount. The constructor registers five parameters and three lines with the base
' class. CreatePlot and CreateSignals pass the current parameter values to the shared RunSignals,
' with drawing on or off. RunSignals goes through the bars in order, carrying a countdown window,
' the last extreme and that extreme's bar from one bar to the next.
Imports EldeLin
Imports OSIndi
Imports System.Drawing

Public Class CSystemWCIZLR
    Inherits CSystemBase

    Public Sub New()

        'Initialize miscellaneous params
        Dim nNumParams As Integer
        Dim nNumLines As Integer

        'Create arrays to describe system properties
        Dim sSystemDescription As String
        Dim asLineLabel() As String
        Dim anLineColor() As Color
        Dim aenLineStyle() As enuLineStyle
        Dim anLineWidth() As Short
        Dim aenParamType() As enuParamType
        Dim asParamLabel() As String

        'Create arrays to describe system parameters
        Dim afParamMaxValue() As Single
        Dim afParamStepValue() As Single
        Dim afParamDefaultValue() As Single
        Dim afOptMaxValue() As Single
        Dim afOptStepValue() As Single
        Dim afOptParamValue() As Single
        Dim abIsParamStepStatic() As Boolean

        'Define Number of Parameters
        nNumParams = 5

        'Define array sizes
        ReDim abIsParamStepStatic(nNumParams - 1)
        ' One slot per parameter. Indices 0 to 4 follow the labels below, and RunSignals receives
        ' them in the same order.
        ReDim afParamMaxValue(nNumParams - 1)
        ReDim afParamStepValue(nNumParams - 1)
        ReDim afParamDefaultValue(nNumParams - 1)
        ReDim afOptMaxValue(nNumParams - 1)
        ReDim afOptStepValue(nNumParams - 1)
        ReDim afOptParamValue(nNumParams - 1)
        ReDim asParamLabel(nNumParams - 1)
        ReDim aenParamType(nNumParams - 1)

        'Define Number of Lines
        nNumLines = 3
        ReDim asLineLabel(nNumLines - 1)
        ReDim anLineColor(nNumLines - 1)
        ReDim aenLineStyle(nNumLines - 1)
        ReDim anLineWidth(nNumLines - 1)

        'Provide Description of System
        sSystemDescription = "The WCI-ZLR system generates signals upon a  ZLR on the CCI."

        'Initialize values for line arrays
        asLineLabel(0) = "CCI"
        asLineLabel(1) = "Bullish ZLR"
        asLineLabel(2) = "Bearish ZLR"

        anLineColor(0) = Color.Black
        anLineColor(1) = Color.Green
        anLineColor(2) = Color.Red

        aenLineStyle(0) = enuLineStyle.enuLineStyleSolid
        aenLineStyle(1) = enuLineStyle.enuLineStyleSolid
        aenLineStyle(2) = enuLineStyle.enuLineStyleSolid

        anLineWidth(0) = 1
        anLineWidth(1) = 1
        anLineWidth(2) = 1

        'Define Parameter Types
        asParamLabel(0) = "CCI Periods"
        asParamLabel(1) = "Inner Threshold"
        asParamLabel(2) = "Reject Magnitude"
        asParamLabel(3) = "Lookback"
        asParamLabel(4) = "Origin Threshold"


        aenParamType(0) = enuParamType.enuParamTypeInteger
        ' Only the period and Lookback are integers; the thresholds and Reject Magnitude can be
        ' fractional.
        aenParamType(1) = enuParamType.enuParamTypeFloat
        aenParamType(2) = enuParamType.enuParamTypeFloat
        aenParamType(3) = enuParamType.enuParamTypeInteger
        aenParamType(4) = enuParamType.enuParamTypeFloat

        'Define the default values of the parameters
        afParamDefaultValue(0) = 14
        ' Defaults: a 14-period CCI, outer levels at plus and minus 120, an inner band strictly
        ' between -50 and 50, a bounce of more than 10 points, and a 15-bar window after the outer
        ' cross.
        afParamDefaultValue(1) = 50
        afParamDefaultValue(2) = 10
        afParamDefaultValue(3) = 15
        afParamDefaultValue(4) = 120

        'Populate maximum value array
        afParamMaxValue(0) = 2
        afParamMaxValue(1) = 2
        afParamMaxValue(2) = 2
        afParamMaxValue(3) = 1
        afParamMaxValue(4) = 0

        'Populate step value array
        afParamStepValue(0) = 100
        afParamStepValue(1) = 100
        afParamStepValue(2) = 100
        afParamStepValue(3) = 20
        afParamStepValue(4) = 300

        'Populate optimization maximum value array
        afOptMaxValue(0) = 2
        afOptMaxValue(1) = 2
        afOptMaxValue(2) = 2
        afOptMaxValue(3) = 1
        afOptMaxValue(4) = 0

        'Populate optimization step value array
        afOptStepValue(0) = 100
        afOptStepValue(1) = 100
        afOptStepValue(2) = 100
        afOptStepValue(3) = 10
        afOptStepValue(4) = 300

        'Populate optimization parameter value array
        afOptParamValue(0) = 1
        afOptParamValue(1) = 1
        afOptParamValue(2) = 1
        afOptParamValue(3) = 1
        afOptParamValue(4) = 1

        'Define whether params are static
        abIsParamStepStatic(0) = False
        abIsParamStepStatic(1) = False
        abIsParamStepStatic(2) = False
        abIsParamStepStatic(3) = False
        abIsParamStepStatic(4) = False


        'Initialize system variables
        MyBase.InitializeSystem(enuSystemClass.enuSystemClassOscillator)
        MyBase.InitializeDescription("Selretia Zero Line Reject", "WCI-ZLR", sSystemDescription)
        MyBase.InitializeDisplaySettings(nNumLines, asLineLabel, anLineColor, aenLineStyle, anLineWidth)
        MyBase.InitializeParameters(nNumParams, asParamLabel, aenParamType, afParamDefaultValue)
        MyBase.InitializeParameterDisplaySettings(afParamMaxValue, afParamStepValue)
        MyBase.InitializeOptimization(afOptMaxValue, afOptStepValue, afOptParamValue, abIsParamStepStatic)

    End Sub

    ''' <summary>
    ''' Plot pass over all records. Here nEndRec is inclusive, so NumRec - 1 is the last record
    ''' processed.
    ''' </summary>
    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, _
                                    ByVal oPlot As CSystemPlotBase)

        'Call subroutine to run through data
        RunSignals(0, oDP.NumRec - 1, CInt(ParameterValue(0)), ParameterValue(1), ParameterValue(2), CInt(ParameterValue(3)), ParameterValue(4), oDP, oSignals, _
                   oIndicators, oPlot, True, _
                     manLineColor, manLineStyle, manLineWidth)
    End Sub

    ''' <summary>
    ''' Signal-only pass: oPlot is Nothing and bPlot is False, so nothing is drawn. Signals fall
    ''' between nStartRec + 2 * CCI Periods and nEndRec.
    ''' </summary>
    Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)

        'Call subroutine to run through data
        RunSignals(nStartRec, nEndRec, CInt(ParameterValue(0)), ParameterValue(1), ParameterValue(2), CInt(ParameterValue(3)), ParameterValue(4), oDP, oSignals, _
                   oIndicators, Nothing, False, _
                                       manLineColor, manLineStyle, manLineWidth)

    End Sub

    Public Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer

        'Calculate how much data is needed to calculate
        Dim nPeriods As Integer

        ' Returns the CCI period slot of afMaxParam as the warm-up length, rounded when stored in
        ' an Integer.
        nPeriods = afMaxParam(0)
        Return nPeriods

    End Function

    ''' <summary>
    ''' Keeps no state between calls; everything is local. The thresholds and the Reject
    ''' Magnitude arrive as singles, so fractions are kept.
    ''' </summary>
    Private Shared Sub RunSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal nCCIPeriods As Integer, _
                                  ByVal fInnerThreshold As Single, ByVal fRejectMagnitude As Single, _
                                   ByVal nLookback As Integer, ByVal fOriginThreshold As Single, ByVal oDP As CNSDPBase, _
                                  ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean, _
                                  ByVal anColor() As Integer, ByVal anStyle() As enuLineStyle, ByVal anWidth() As Short)


        'Create CCI values
        Dim adCCI() As Single
        ' Plot bounds per bar, set to plus or minus 300 for every bar from 0 to nEndRec.
        Dim afMax(nEndRec) As Single
        Dim afMin(nEndRec) As Single
        Dim afLevelValue() As Single
        Dim asLevelLabel() As String
        ' True for bars whose CCI lies strictly inside the inner band.
        Dim abInnerThreshold(nEndRec) As Boolean
        ' The open window. It is positive after a fall through the upper outer level and negative
        ' after a rise through the lower one, and it counts toward zero each bar. A value of 0
        ' means no setup is open.
        Dim nBarCount As Integer
        Dim nNumBars As Integer
        ' The furthest CCI value in the reject direction seen during the window, with its bar
        ' index, where the marker line is drawn.
        Dim fLastExtreme As Single
        Dim nLastExtremeIndex As Integer
        Dim nCount As Integer
        Dim nLoopEndRec As Integer


        ' Four reference levels, outer pair first and inner pair second. The labels are the same
        ' numbers as text.
        ReDim afLevelValue(3)
        afLevelValue(0) = fOriginThreshold
        afLevelValue(1) = -fOriginThreshold
        afLevelValue(2) = fInnerThreshold
        afLevelValue(3) = -fInnerThreshold

        ReDim asLevelLabel(3)
        asLevelLabel(0) = fOriginThreshold
        asLevelLabel(1) = -fOriginThreshold
        asLevelLabel(2) = fInnerThreshold
        asLevelLabel(3) = -fInnerThreshold


        'Initialize loop variables
        nNumBars = nEndRec - nStartRec + 1
        ' nEndRec is inclusive here, so records 0 to 9 give nNumBars 10. The first 2 * nCCIPeriods
        ' bars from nStartRec are warm-up.
        nLoopEndRec = nStartRec + (2 * nCCIPeriods)

        ' Nothing is computed or drawn if warm-up reaches nEndRec. For example, start 0, 14
        ' periods and nEndRec 28 returns at once.
        If nLoopEndRec >= nEndRec Then Exit Sub

        If oIndicators.indCCI(nStartRec, nNumBars, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, nCCIPeriods, adCCI) Then

            nBarCount = 0
            ' Zeroing the warm-up CCI means no outer cross can be detected inside it.
            For nCount = 0 To nLoopEndRec - 1
                adCCI(nCount) = 0
            Next


            ' Bars before nLoopEndRec also get bounds and a False band flag, so the first bar of
            ' the pass reads its predecessor as outside the band.
            For nCount = 0 To nEndRec
                afMax(nCount) = 300
                afMin(nCount) = -300
                abInnerThreshold(nCount) = False
            Next

            ' Each bar reads the previous one, so nLoopEndRec must be at least 1.
            For nCount = nLoopEndRec To nEndRec

                ' A fall through the upper outer level opens a long-side window of nLookback bars
                ' and takes the current CCI as the first extreme. A rise through the lower level
                ' opens the short side with a negative count. Otherwise the count moves one step
                ' toward zero.
                If adCCI(nCount) < fOriginThreshold And adCCI(nCount - 1) > fOriginThreshold Then

                    nBarCount = nLookback
                    fLastExtreme = adCCI(nCount)
                    nLastExtremeIndex = nCount
                ElseIf adCCI(nCount) > -fOriginThreshold And adCCI(nCount - 1) < -fOriginThreshold Then

                    nBarCount = -nLookback
                    fLastExtreme = adCCI(nCount)
                    nLastExtremeIndex = nCount
                ElseIf nBarCount > 0 Then
                    nBarCount = nBarCount - 1
                ElseIf nBarCount < 0 Then
                    nBarCount = nBarCount + 1
                Else
                    nBarCount = 0
                End If

                'Check if Indicator is Within Inner Threshold
                abInnerThreshold(nCount) = adCCI(nCount) < fInnerThreshold And adCCI(nCount) > -fInnerThreshold


                'If CCI has just entered the inner threshold, set new extreme
                If nBarCount > 0 And abInnerThreshold(nCount) = True And adCCI(nCount - 1) > fInnerThreshold Then

                    ' The branches form one chain, so at most one of them acts per bar. Long side:
                    ' entering the band from above resets the extreme, and a lower value inside
                    ' the band replaces it. A rise of more than fRejectMagnitude above the extreme
                    ' right after a bar inside the band fires the long. With defaults, CCI 130,
                    ' 110, 60, 40, 30, 45 gives extreme 40, then 30, and 45 - 30 = 15 > 10 signals
                    ' on the last bar.
                    fLastExtreme = adCCI(nCount)
                    nLastExtremeIndex = nCount

                ElseIf nBarCount > 0 And abInnerThreshold(nCount) = True And adCCI(nCount) < fLastExtreme Then


                    fLastExtreme = adCCI(nCount)
                    nLastExtremeIndex = nCount

                ElseIf nBarCount > 0 And abInnerThreshold(nCount - 1) = True And adCCI(nCount) - fLastExtreme > fRejectMagnitude Then
                    'If CCI has previously been within the inner threshold, the ZLR in question is
                    'executed

                    'Add signal
                    oSignals.AddSignal(enuSignals.enuSignalsLong, nCount)
                    If bPlot Then
                        oSignals.AddSignalToPlot(enuSignals.enuSignalsLong, nCount, 0, enuPCDChartZone.enuChartZonePricePlot)
                    End If
                    If bPlot Then
                        ' Marks the extreme with a short line from one bar before it to one bar
                        ' after, drawn 10 points below it in the bullish colour.
                        Call oPlot.PlotFullLine(nLastExtremeIndex - 1, fLastExtreme - 10, nLastExtremeIndex + 1, fLastExtreme - 10, anColor(1), anStyle(1), anWidth(1), afMin, afMax)
                    End If
                    'Reset the last Extreme Condition, else it might be repeated:
                    nBarCount = 0

                ElseIf nBarCount < 0 And abInnerThreshold(nCount) = True And adCCI(nCount - 1) < -fInnerThreshold Then

                    ' The short side mirrors the long: entering the band from below resets the
                    ' extreme, a higher value in the band replaces it, and a drop of more than
                    ' fRejectMagnitude fires the short.
                    fLastExtreme = adCCI(nCount)
                    nLastExtremeIndex = nCount


                ElseIf nBarCount < 0 And abInnerThreshold(nCount) = True And adCCI(nCount) > fLastExtreme Then

                    fLastExtreme = adCCI(nCount)
                    nLastExtremeIndex = nCount

                ElseIf nBarCount < 0 And abInnerThreshold(nCount - 1) = True And fLastExtreme - adCCI(nCount) > fRejectMagnitude Then

                    'Add signal
                    oSignals.AddSignal(enuSignals.enuSignalsShort, nCount)
                    If bPlot Then
                        oSignals.AddSignalToPlot(enuSignals.enuSignalsShort, nCount, 0, enuPCDChartZone.enuChartZonePricePlot)
                    End If
                    If bPlot Then
                        ' The bearish marker sits 10 points above the extreme.
                        Call oPlot.PlotFullLine(nLastExtremeIndex - 1, fLastExtreme + 10, nLastExtremeIndex + 1, fLastExtreme + 10, anColor(2), anStyle(2), anWidth(2), afMin, afMax)
                    End If
                    'Reset the last Extreme Condition, else it might be repeated:
                    nBarCount = 0
                ElseIf nBarCount <> 0 And abInnerThreshold(nCount - 1) = True And abInnerThreshold(nCount) = False Then

                    'Reset Everything:
                    nBarCount = 0
                End If
                ' A window also closes when the CCI leaves the band without a reject. Once the
                ' window is closed, the extreme and its index go back to 0, so the next window
                ' starts fresh.
                If nBarCount = 0 Then
                    fLastExtreme = 0
                    nLastExtremeIndex = 0
                End If
            Next


            'Variable and help plotting
            If bPlot Then

                ' Clamping only after all signals are found keeps the signal tests on raw values,
                ' while the drawn curve fits the plus or minus 300 bounds.
                For nCount = 0 To nEndRec

                    If adCCI(nCount) > 300 Then adCCI(nCount) = 300
                    If adCCI(nCount) < -300 Then adCCI(nCount) = -300

                Next

                'Plot Full Scale
                Call oPlot.PlotFullScaleAuto(afMin, afMax)

                'Plot price data and signals
                Call oPlot.PlotFullScaleCustom(4, afLevelValue, asLevelLabel, afMin, afMax, False, 3)
                ' Signals are drawn after the four levels and before the CCI curve, which starts
                ' after warm-up.
                Call oPlot.PlotFullSignals(oSignals, afMin, afMax)

                'Plot line data
                Call oPlot.PlotFullIndicator(nLoopEndRec, oDP.NumRec - 1, adCCI, anColor(0), anStyle(0), anWidth(0), afMin, afMax)

            End If

        End If
    End Sub

End Class
