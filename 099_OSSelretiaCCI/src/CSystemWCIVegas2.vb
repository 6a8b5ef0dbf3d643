' Defines a CCI oscillator system that signals when the CCI breaks out of a rounded turn after
' leaving an outer threshold. The constructor fills four parameters and three display lines and
' registers them with the base class. CreatePlot and CreateSignals both read the current parameter
' values and hand them to the shared RunSignals, one with drawing on and one with it off.
' RunSignals keeps all its state in locals, so the two calls are independent and can come in any
' order.
Imports EldeLin
Imports OSIndi
Imports System.Drawing

Public Class CSystemWCIVegas2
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
        nNumParams = 4

        'Define array sizes
        ReDim abIsParamStepStatic(nNumParams - 1)
        ' Every parameter array has one slot per parameter. Indices 0 to 3 follow the label order
        ' CCI Periods, Origin Threshold, Round Bars, Lookback, which is also the order RunSignals
        ' receives them in.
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
        sSystemDescription = "The Vegas system generates signals upon a breakout from a rounding of the CCI."

        'Initialize values for line arrays
        asLineLabel(0) = "CCI"
        asLineLabel(1) = "Bullish Vegas"
        asLineLabel(2) = "Bearish Vegas"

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
        asParamLabel(1) = "Origin Threshold"
        asParamLabel(2) = "Round Bars"
        asParamLabel(3) = "Lookback"


        aenParamType(0) = enuParamType.enuParamTypeInteger
        aenParamType(1) = enuParamType.enuParamTypeFloat
        aenParamType(2) = enuParamType.enuParamTypeInteger
        aenParamType(3) = enuParamType.enuParamTypeInteger


        'Define the default values of the parameters
        afParamDefaultValue(0) = 14
        ' With these defaults the CCI uses 14 periods and the outer levels are +150 and -150. A
        ' curvature run must be longer than 3 bars, and a setup stays open for up to 15 bars.
        afParamDefaultValue(1) = 150
        afParamDefaultValue(2) = 3
        afParamDefaultValue(3) = 15


        'Populate maximum value array
        afParamMaxValue(0) = 2
        afParamMaxValue(1) = 2
        afParamMaxValue(2) = 2
        afParamMaxValue(3) = 2


        'Populate step value array
        afParamStepValue(0) = 100
        afParamStepValue(1) = 300
        afParamStepValue(2) = 100
        afParamStepValue(3) = 100


        'Populate optimization maximum value array
        afOptMaxValue(0) = 2
        afOptMaxValue(1) = 2
        afOptMaxValue(2) = 2
        afOptMaxValue(3) = 2


        'Populate optimization step value array
        afOptStepValue(0) = 100
        afOptStepValue(1) = 300
        afOptStepValue(2) = 100
        afOptStepValue(3) = 100

        'Populate optimization parameter value array
        afOptParamValue(0) = 1
        afOptParamValue(1) = 1
        afOptParamValue(2) = 1
        afOptParamValue(3) = 1

        'Define whether params are static
        abIsParamStepStatic(0) = False
        abIsParamStepStatic(1) = False
        abIsParamStepStatic(2) = False
        abIsParamStepStatic(3) = False


        'Initialize system variables
        MyBase.InitializeSystem(enuSystemClass.enuSystemClassOscillator)
        MyBase.InitializeDescription("Selretia Vegas", "WCI-Vegas", sSystemDescription)
        MyBase.InitializeDisplaySettings(nNumLines, asLineLabel, anLineColor, aenLineStyle, anLineWidth)
        MyBase.InitializeParameters(nNumParams, asParamLabel, aenParamType, afParamDefaultValue)
        MyBase.InitializeParameterDisplaySettings(afParamMaxValue, afParamStepValue)
        MyBase.InitializeOptimization(afOptMaxValue, afOptStepValue, afOptParamValue, abIsParamStepStatic)

    End Sub

    ''' <summary>
    ''' Runs RunSignals over every record with plotting on. Inside RunSignals nEndRec is exclusive,
    ''' so passing NumRec covers the last record, NumRec - 1. CInt rounds the period, Round Bars and
    ''' Lookback to the nearest integer.
    ''' </summary>
    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, _
                                    ByVal oPlot As CSystemPlotBase)

        'Call subroutine to run through data
        RunSignals(0, oDP.NumRec, CInt(ParameterValue(0)), ParameterValue(1), CInt(ParameterValue(2)), CInt(ParameterValue(3)), oDP, oSignals, _
                   oIndicators, oPlot, True, _
                     manLineColor, manLineStyle, manLineWidth)
    End Sub

    ''' <summary>
    ''' Same pass without drawing: oPlot is Nothing and bPlot is False, so only AddSignal is called.
    ''' Signals can fall only between nStartRec + 2 * CCI Periods and nEndRec - 1.
    ''' </summary>
    Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)

        'Call subroutine to run through data
        RunSignals(nStartRec, nEndRec, CInt(ParameterValue(0)), ParameterValue(1), CInt(ParameterValue(2)), CInt(ParameterValue(3)), oDP, oSignals, _
                   oIndicators, Nothing, False, _
                                       manLineColor, manLineStyle, manLineWidth)

    End Sub

    Public Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer

        'Calculate how much data is needed to calculate
        Dim nPeriods As Integer

        ' Returns the CCI period slot of afMaxParam as the warm-up length. Storing the Single in
        ' an Integer rounds it.
        nPeriods = afMaxParam(0)
        Return nPeriods

    End Function

    ''' <summary>
    ''' Keeps no state between calls. The Origin Threshold arrives as a single, so fractions are
    ''' kept.
    ''' </summary>
    Private Shared Sub RunSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal nCCIPeriods As Integer, _
                                  ByVal fOriginThreshold As Single, ByVal nRoundBars As Integer, _
                                   ByVal nLookback As Integer, ByVal oDP As CNSDPBase, _
                                  ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean, _
                                  ByVal anColor() As Integer, ByVal anStyle() As enuLineStyle, ByVal anWidth() As Short)


        'Create CCI values
        Dim adCCI() As Single
        Dim bPlateau As Boolean
        Dim asLevelLabel() As String
        Dim nTrendBar As Integer
        Dim nNumBars As Integer
        Dim afLevelValue() As Single
        ' Per-bar plot bounds. The main pass sets them to +300 and -300 for each bar it visits,
        ' which matches the clamp applied before drawing.
        Dim afMaxY(nEndRec) As Single
        Dim afMinY(nEndRec) As Single
        Dim nLoop As Integer
        Dim nLoopEndRec As Integer
        ' The level a breakout must cross. It starts at the threshold on a cross, then follows the
        ' CCI to its furthest point inside the setup.
        Dim fLastTrendBar As Single
        ' Counts bars since the second difference last changed sign. nLastPos is the longest such
        ' run since the last threshold cross, and nTempLast is the bar where that run began.
        Dim nConsecNegBars As Integer
        Dim nLastPos As Integer
        Dim bSellSignal As Boolean
        Dim bBuySignal As Boolean
        Dim nFirstZeroCross As Integer
        Dim afDiffCCI() As Single
        Dim afDiffDiffCCI() As Single
        Dim nTempLast As Integer
        Dim nBarCount As Integer

        ' Two reference levels at plus and minus the origin threshold. The labels are the same
        ' numbers converted to text.
        ReDim afLevelValue(1)
        afLevelValue(0) = fOriginThreshold
        afLevelValue(1) = -fOriginThreshold

        ReDim asLevelLabel(1)
        asLevelLabel(0) = fOriginThreshold
        asLevelLabel(1) = -fOriginThreshold

        ' First and second differences of the CCI. A sign change in the second one marks where the
        ' curve's bending reverses.
        ReDim afDiffCCI(nEndRec)
        ReDim afDiffDiffCCI(nEndRec)

        'Initialize loop variables

        nNumBars = nEndRec - nStartRec


        ' nNumBars is nEndRec - nStartRec, which matches the exclusive end used by the loops.
        ' Nothing is processed or drawn unless indCCI returns True.
        If oIndicators.indCCI(nStartRec, nNumBars, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, nCCIPeriods, adCCI) Then

            nTrendBar = 0
            fLastTrendBar = 0
            nFirstZeroCross = 0

            ' The first 2 * nCCIPeriods bars from nStartRec are warm-up: their CCI and differences
            ' are zeroed and no signal is tested there. For example, start 0 and 14 periods give
            ' nLoopEndRec 28.
            nLoopEndRec = nStartRec + (2 * nCCIPeriods)

            ' ReDim Preserve lengthens any array shorter than the warm-up, keeping its values, so
            ' the zeroing loop stays in bounds.
            If nLoopEndRec > adCCI.GetLength(0) Then ReDim Preserve adCCI(nLoopEndRec - 1)

            If nLoopEndRec > afDiffCCI.GetLength(0) Then ReDim Preserve afDiffCCI(nLoopEndRec - 1)

            If nLoopEndRec > afDiffDiffCCI.GetLength(0) Then ReDim Preserve afDiffDiffCCI(nLoopEndRec - 1)

            For nLoop = 0 To nLoopEndRec - 1
                adCCI(nLoop) = 0
                afDiffCCI(nLoop) = 0
                afDiffDiffCCI(nLoop) = 0
            Next

            ' Each loop reads index nLoop - 1, so nLoopEndRec must be at least 1.
            For nLoop = nLoopEndRec To nEndRec - 1
                afMaxY(nLoop) = 300
                afMinY(nLoop) = -300

                ' For example, CCI 100, 110, 115 gives slopes 10 and 5 and a second difference of
                ' -5. The slope at the last warm-up bar was zeroed, so the first second difference
                ' is taken against a slope of 0.
                afDiffCCI(nLoop) = adCCI(nLoop) - adCCI(nLoop - 1)
                afDiffDiffCCI(nLoop) = afDiffCCI(nLoop) - afDiffCCI(nLoop - 1)
            Next

            For nLoop = nLoopEndRec To nEndRec - 1

                ' Signals are tested before this bar updates the state, so they use what earlier
                ' bars left behind. A sell needs all of the following: a setup from above
                ' (nTrendBar > 0), a plateau seen since the last low, a curvature run longer than
                ' nRoundBars, and the CCI now below the recorded low. The buy is the mirror case
                ' from below.
                bSellSignal = bPlateau And nLastPos > nRoundBars And adCCI(nLoop) < fLastTrendBar And nTrendBar > 0
                bBuySignal = bPlateau And nLastPos > nRoundBars And adCCI(nLoop) > fLastTrendBar And nTrendBar < 0

                If bSellSignal Then
                    oSignals.AddSignal(enuSignals.enuSignalsShort, nLoop)
                    If bPlot Then
                        oSignals.AddSignalToPlot(enuSignals.enuSignalsShort, nLoop, 0, enuPCDChartZone.enuChartZonePricePlot)
                        ' Draws the broken level from one bar before the start of the longest
                        ' curvature run up to the signal bar. Slot 2 is the bearish colour and
                        ' slot 1 the bullish one.
                        Call oPlot.PlotFullLine(nTempLast - 1, fLastTrendBar, nLoop, fLastTrendBar, anColor(2), anStyle(2), anWidth(2), afMinY, afMaxY)
                    End If
                    ' Closing the setup sends the update below to its last branch. The level is
                    ' then cleared at the end of this bar unless a new cross opens another setup.
                    nTrendBar = 0
                ElseIf bBuySignal Then
                    oSignals.AddSignal(enuSignals.enuSignalsLong, nLoop)
                    If bPlot Then
                        oSignals.AddSignalToPlot(enuSignals.enuSignalsLong, nLoop, 0, enuPCDChartZone.enuChartZonePricePlot)
                        Call oPlot.PlotFullLine(nTempLast - 1, fLastTrendBar, nLoop, fLastTrendBar, anColor(1), anStyle(1), anWidth(1), afMinY, afMaxY)
                    End If
                    nTrendBar = 0
                End If

                ' A drop from above the threshold to below it opens a short-side setup of
                ' nLookback bars, with the tracked level starting at the threshold. A rise through
                ' the negative threshold opens the long side with a negative count. For example,
                ' with threshold 150 and lookback 15, CCI 160 then 140 sets nTrendBar to 15.
                If adCCI(nLoop) < fOriginThreshold And adCCI(nLoop - 1) > fOriginThreshold Then
                    nTrendBar = nLookback
                    fLastTrendBar = fOriginThreshold
                    nConsecNegBars = 0
                    nLastPos = 0
                    nBarCount = nLoop
                ElseIf adCCI(nLoop) > -fOriginThreshold And adCCI(nLoop - 1) < -fOriginThreshold Then
                    nTrendBar = -nLookback
                    fLastTrendBar = -fOriginThreshold
                    nConsecNegBars = 0
                    nLastPos = 0
                    nBarCount = nLoop
                ElseIf nTrendBar > 0 And adCCI(nLoop) < fOriginThreshold Then
                    nTrendBar = nTrendBar - 1
                ElseIf nTrendBar < 0 And adCCI(nLoop) > -fOriginThreshold Then
                    nTrendBar = nTrendBar + 1
                Else
                    nTrendBar = 0
                End If

                ' A negative product means the second difference changed sign. A zero product
                ' counts as continuing the run.
                If afDiffDiffCCI(nLoop) * afDiffDiffCCI(nLoop - 1) < 0 Then
                    nConsecNegBars = 0
                    nBarCount = nLoop
                Else
                    nConsecNegBars = nConsecNegBars + 1
                End If

                ' nLastPos only grows within a setup, because a threshold cross resets it to 0.
                ' nTempLast keeps the start bar of the longest run.
                If nConsecNegBars > nLastPos Then
                    nLastPos = nConsecNegBars
                    nTempLast = nBarCount
                End If


                ' check for new extremes and record their location
                If nTrendBar > 0 Then
                    ' On the short side the level follows each new low. A bar above the level sets
                    ' bPlateau, and the next new low clears it. For example, after a cross at 140,
                    ' CCI 120, 100, then 110 leaves the level at 100 with bPlateau True, so a
                    ' later bar below 100 can trigger a sell.
                    If adCCI(nLoop) > fLastTrendBar Then
                        bPlateau = True
                    End If
                    If adCCI(nLoop) < fLastTrendBar Then
                        fLastTrendBar = adCCI(nLoop)
                        nFirstZeroCross = nLoop
                        bPlateau = False
                    End If

                ElseIf nTrendBar < 0 Then

                    ' Long-side mirror: the level follows each new high, and a bar below it sets
                    ' bPlateau.
                    If adCCI(nLoop) < fLastTrendBar Then
                        bPlateau = True
                    End If
                    If adCCI(nLoop) > fLastTrendBar Then
                        fLastTrendBar = adCCI(nLoop)
                        nFirstZeroCross = nLoop
                        bPlateau = False
                    End If

                End If

                ' reset the extreme flag for the indicator values which are no longer extreme
                If nTrendBar > 0 And adCCI(nLoop) < 0 Then
                    nTrendBar = 0

                End If

                ' As on the short side above, a long setup ends once the CCI crosses zero toward
                ' the other side.
                If nTrendBar < 0 And adCCI(nLoop) > 0 Then
                    nTrendBar = 0

                End If

                'Reset Everything:
                If nTrendBar = 0 Then
                    ' With no setup open, the tracked level returns to 0, so nothing from a closed
                    ' setup carries into the next one.
                    fLastTrendBar = 0
                    nFirstZeroCross = 0
                End If

            Next

            If bPlot Then

                ' Clamping to plus or minus 300 happens after the signal pass. Signals are
                ' therefore found on raw values, and only the drawn curve is cut to the plot
                ' bounds.
                For nLoop = 0 To nEndRec - 1

                    If adCCI(nLoop) > 300 Then adCCI(nLoop) = 300
                    If adCCI(nLoop) < -300 Then adCCI(nLoop) = -300

                Next

                Call oPlot.PlotFullScaleAuto(afMinY, afMaxY)
                ' Draws the two threshold levels, then the signals, then the CCI from the end of
                ' warm-up to the last record.
                Call oPlot.PlotFullScaleCustom(2, afLevelValue, asLevelLabel, afMinY, afMaxY, False, 3)
                Call oPlot.PlotFullSignals(oSignals, afMinY, afMaxY)
                Call oPlot.PlotFullIndicator(nLoopEndRec, oDP.NumRec - 1, adCCI, anColor(0), anStyle(0), anWidth(0), afMinY, afMaxY)

            End If


        End If
    End Sub

End Class
