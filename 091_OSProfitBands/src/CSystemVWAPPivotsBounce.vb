' Turns VWAP pivot levels from CVWAPPivotsIndicator into long and short entries, with a separate
' pass for each direction. The level series is split into runs of constant value, and each run is
' tested on its own. A bar arms when price crosses an arming level set a number of ATRs from the
' run's level. The setup fires when a later close gets beyond a trigger before any bar breaches a
' cushion on the other side of the level. CreateSignals and CreatePlot both rebuild the levels and
' call RunSystemSignals once for longs and once for shorts. RunSystemSignals passes each run to
' TestVWAPLevel, which applies IsValidPenetration, IsValidAnchor and IsPriceAcrossTrigger in turn,
' while AddPlotLine collects the flat segments drawn at the end.
Imports System.Drawing

Imports EldeLin
Imports OSUtility

Public Class CSystemVWAPPivotsBounce
    Inherits CSystemBase

    ''' <summary>
    ''' Registers the description, three plot variables and fourteen parameters with the base class.
    ''' The parameter arrays are parallel: index n in names, types, defaults, ranges and
    ''' optimization settings describes one parameter, and the other methods read mafParamValue by
    ''' that same index.
    ''' </summary>
    Public Sub New()
        Dim strDescription As String = "Uses the VWAP Pivots indicator to fire bounce in the direction of short term trend."

        'SECTION 1: Set defaults (these parameter values should ensure that the
        '           system is as plain vanilla as possible: no filters,
        '           generic stops, limits, and sizes, no re-entries...)

        'Section 1.1: Plot variable names 
        Dim astrPlotVariablesText() As String = {
            "VWAP", "Low1", "High1"}

        'Section 1.2: Plot variable display style
        Dim acolPlotVariablesColorDefault() As Color = {
            Color.Green, Color.Blue, Color.Red}
        Dim aenuPlotVariablesLineStyleDefault() As enuLineStyle = {
            enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid}
        Dim anPlotVariablesWidthDefault() As Short = {1, 1, 1}

        'Section 1.3: Parameters default values
        Dim anParamRowDefault() As Integer = {4, 0, 2, 3}

        Dim aanParamColDefault(3)() As Integer
        aanParamColDefault(0) = {1, 2, 3, 4}
        aanParamColDefault(1) = {0, 0, 0}
        aanParamColDefault(2) = {0, 1}
        aanParamColDefault(3) = {1, 2, 3}

        'Section 1.4: String lines in combo-box display on the parameters tab of 
        '             the Report dialog

        Dim aas0_ParamListDialogString(3)() As String
        aas0_ParamListDialogString(0) = {"1 - Daily", "2 - Weekly", "3 - Monthly", "4 - Quarterly"}
        aas0_ParamListDialogString(1) = {"", "", ""}
        ' These two captions match the branches CreateSignals takes on mafParamValue(2): 0 tests
        ' both directions against the band level, and any other value tests longs against tops and
        ' shorts against bottoms.
        aas0_ParamListDialogString(2) = {"0 - VWAP", "1 - High1/Low1"}
        aas0_ParamListDialogString(3) = {"1. ABS(VWAP - Close)", "2. VWAP - Close", "3. Close"}

        'Section 1.3(a): Parameter Names
        Dim astr14_ParamNames() As String
        Dim aenu14_ParamTypes() As enuParamType
        Dim afl14_ParamDefaultValues() As Single

        ' Indices used elsewhere are 0 Boundary, 1 Boundary Periods, 2 Use Band, 3 Method, 4
        ' Periods, 5 Anchor Size, 6 Anchor Lookback, 7 ARM Level, 8 Cushion, 9 Trigger Distance,
        ' 10 TriggerTime, 11 ATR Periods, 12 Deviations and 13 Plot Bands.
        astr14_ParamNames = {
            "Boundary",
            "Boundary Periods",
            "Use Band",
            "Method",
            "Periods",
            "Anchor Size (ATRs)",
            "Anchor Lookback (bars)",
            "ARM Level (ATRs)",
            "Cushion (ATRs)",
            "Trigger Distance (ATRs)",
            "TriggerTime (bars)",
            "ATR Periods",
            "Deviations (Bands)",
            "Plot Bands"
        }
        'Section 1.3(b): Parameter Types
        aenu14_ParamTypes = {
            enuParamType.enuParamTypeEnum,
            enuParamType.enuParamTypeInteger,
            enuParamType.enuParamTypeEnum,
            enuParamType.enuParamTypeEnum,
            enuParamType.enuParamTypePeriod,
            enuParamType.enuParamTypeFloat,
            enuParamType.enuParamTypeInteger,
            enuParamType.enuParamTypeFloat,
            enuParamType.enuParamTypeFloat,
            enuParamType.enuParamTypeInteger,
            enuParamType.enuParamTypeInteger,
            enuParamType.enuParamTypePeriod,
            enuParamType.enuParamTypeFloat,
            enuParamType.enuParamTypeBoolean
        }
        'Section 1.3(c): Parameter Default Values
        afl14_ParamDefaultValues = {
            1, 1, 0, 1, 100, 2, 10, 0.5, 0.5, 0.5, 20, 50, 1, 1
        }

        'Section 1.3(d): Parameter Ranges
        Dim afl14_ParamMinValues() As Single = {
            1, 1, 0, 1, 1, 0.1, 1, 0.1, 0.1, 0.1, 1, 1, 0.1, 0}
        Dim afl14_ParamMaxValues() As Single = {
            3, 100, 3, 3, 300, 10, 20, 10, 10, 10, 200, 20, 3, 1}

        'SECTION 2: Set Optimization Defaults
        Dim afl14_OptimizationMinValues() As Single = {
            1, 1, 0, 1, 5, 0.5, 1, 0.1, 0.5, 0.1, 1, 1, 0.1, 0}
        Dim afl14_OptimizationMaxValues() As Single = {
            3, 100, 3, 3, 200, 10, 20, 10, 10, 10, 200, 20, 3, 1}
        ' Each step pairs with the optimization minimum and maximum at the same index; for
        ' Periods, 5 to 200 in steps of 5 gives 40 values.
        Dim afl14_OptimizationSteps() As Single = {
            1, 1, 1, 1, 5, 0.5, 1, 0.1, 0.5, 1, 1, 1, 0.1, 1}
        ' Every switch is False, so by default no parameter is swept.
        Dim abl14_OptimizationSwitches() As Boolean = {
            False, False, False, False, False, False, False, False, False, False, False, False, False, False}
        Dim abl14_ParamDisplaySwitches() As Boolean = {
            False, False, False, True, False, False, False, False, False, False, False, False, False, False}

        MyBase.InitializeSystem(enuSystemClass.enuSystemClassMovingAverage)
        MyBase.InitializeDescription("VWAP Pivots Bounce", "VWAP-PVB", strDescription)
        ' The counts are taken from the name arrays' lengths and the parallel arrays are passed
        ' beside them, so each is kept at that length here: three plot entries and fourteen
        ' parameters.
        MyBase.InitializeDisplaySettings(astrPlotVariablesText.Length, astrPlotVariablesText, acolPlotVariablesColorDefault, aenuPlotVariablesLineStyleDefault, Nothing)
        MyBase.InitializeParameters(astr14_ParamNames.Length, astr14_ParamNames, aenu14_ParamTypes, afl14_ParamDefaultValues)

        'Section 1.4: Parameter Display Settings
        MyBase.InitializeParameterDisplaySettings(afl14_ParamMinValues, afl14_ParamMaxValues, abl14_ParamDisplaySwitches, anParamRowDefault, aanParamColDefault, aas0_ParamListDialogString)

        'Section 2.1: Optimization Settings
        MyBase.InitializeOptimization(afl14_OptimizationMinValues, afl14_OptimizationMaxValues, afl14_OptimizationSteps, abl14_OptimizationSwitches)

        'SECTION 3: Create Instance Variables
        'If you would like to create system-wide variables for use in more than
        'one overridden function then declare and assign the variables in this
        'section.

        'SECTION 4: Perform Post-Instantiation Initializations
        'None required at this time
    End Sub

    ''' <summary>
    ''' Ignores afMaxParm and reads the current Periods (index 4) and ATR Periods (index 11); with
    ''' the defaults of 100 and 50 it returns 100.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        'Section 5.1: Warmup Period
        '   The value that is returned by this method is the maximum number
        '   of prior records that are needed to generate signals at the current
        '   record: the longer of the VWAP periods and the ATR periods.

        Return Math.Max(CInt(mafParamValue(4)), CInt(mafParamValue(11)))
    End Function

    ''' <summary>
    ''' Computes the levels over the whole series, records 0 to oDP.NumRec, whatever nStartRec and
    ''' nEndRec are. It then runs the long and short passes with plotting off, so the line colour
    ''' passed here has no effect.
    ''' </summary>
    Public Overrides Sub CreateSignals(nStartRec As Integer, nEndRec As Integer, oDP As CNSDPBase, oSignals As CSignalsBase, oIndicators As CIndicatorLibBase)

        'Create the bands
        Dim afTopValue() As Single = Nothing
        Dim afBandLevel() As Single = Nothing
        Dim afBottomValue() As Single = Nothing

        ' Boundary is passed plus one, so the default 1 reaches the indicator as 2. Where
        ' CreatePlot supplies plot options, this call passes -1, False, -1 and Nothing. If the
        ' indicator reports failure, no signals are added.
        If Not CVWAPPivotsIndicator.indVWAPPivots(oDP, oIndicators, 0, oDP.NumRec, oDP.ArrDate, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, oDP.ArrVolume, CInt(mafParamValue(0) + 1), CInt(mafParamValue(1)), CInt(mafParamValue(3)), CInt(mafParamValue(4)), mafParamValue(12), -1, afBandLevel, afBottomValue, afTopValue, False, -1, Nothing, Nothing, Nothing, Nothing) Then Exit Sub

        ' Use Band decides which series the ARM, cushion, trigger and anchor levels are built
        ' from.
        Dim nBoundary As Integer = CInt(mafParamValue(2))

        'Uses the band
        If nBoundary = 0 Then
            ' Long pass first, then short. Both take the parameter slots in the order
            ' RunSystemSignals declares them: cushion 8, trigger distance 9, anchor size 5, anchor
            ' lookback 6, trigger time 10, ATR periods 11 and ARM level 7, with breakout and
            ' reversal modes off.
            RunSystemSignals(True, afBandLevel, afBandLevel, oDP, oSignals, Nothing, False, mafParamValue(8), mafParamValue(9), mafParamValue(5), mafParamValue(6), mafParamValue(10), mafParamValue(11), Me.ArrLineColor(1), False, mafParamValue(7), False)
            RunSystemSignals(False, afBandLevel, afBandLevel, oDP, oSignals, Nothing, False, mafParamValue(8), mafParamValue(9), mafParamValue(5), mafParamValue(6), mafParamValue(10), mafParamValue(11), Me.ArrLineColor(1), False, mafParamValue(7), False)
        Else 'Uses bottoms,tops
            RunSystemSignals(True, afBandLevel, afTopValue, oDP, oSignals, Nothing, False, mafParamValue(8), mafParamValue(9), mafParamValue(5), mafParamValue(6), mafParamValue(10), mafParamValue(11), Me.ArrLineColor(2), False, mafParamValue(7), False)
            RunSystemSignals(False, afBandLevel, afBottomValue, oDP, oSignals, Nothing, False, mafParamValue(8), mafParamValue(9), mafParamValue(5), mafParamValue(6), mafParamValue(10), mafParamValue(11), Me.ArrLineColor(0), False, mafParamValue(7), False)
        End If
    End Sub

    ''' <summary>
    ''' Repeats CreateSignals but lets the indicator draw through oPlot. It passes 1 when Use Band
    ''' is 0 and 4 otherwise in the slot CreateSignals fills with -1, and lets the indicator draw
    ''' its bands only when Plot Bands is non-zero. RunSystemSignals then runs with plotting on, so
    ''' signals are added again and lines are drawn.
    ''' </summary>
    Public Overrides Sub CreatePlot(oDP As CNSDPBase, oSignals As CSignalsBase, oIndicators As CIndicatorLibBase, oPlot As CSystemPlotBase)
        Dim nBoundary As Integer = CInt(mafParamValue(2))

        'Create the bands
        Dim afTopValue() As Single = Nothing
        Dim afBandLevel() As Single = Nothing
        Dim afBottomValue() As Single = Nothing

        If Not CVWAPPivotsIndicator.indVWAPPivots(oDP, oIndicators, 0, oDP.NumRec, oDP.ArrDate, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, oDP.ArrVolume, CInt(mafParamValue(0) + 1), CInt(mafParamValue(1)), CInt(mafParamValue(3)), CInt(mafParamValue(4)), mafParamValue(12), TIIf(nBoundary = 0, 1, 4), afBandLevel, afBottomValue, afTopValue, mafParamValue(13) <> 0, Integer.MaxValue, manLineColor, manLineStyle, manLineWidth, oPlot) Then Exit Sub

        nBoundary = CInt(mafParamValue(2))

        'Uses the band
        If nBoundary = 0 Then
            ' In band mode both directions draw their lines in ArrLineColor(0); otherwise longs
            ' use ArrLineColor(2) and shorts ArrLineColor(1).
            RunSystemSignals(True, afBandLevel, afBandLevel, oDP, oSignals, oPlot, True, mafParamValue(8), mafParamValue(9), mafParamValue(5), mafParamValue(6), mafParamValue(10), mafParamValue(11), Me.ArrLineColor(0), False, mafParamValue(7), False)
            RunSystemSignals(False, afBandLevel, afBandLevel, oDP, oSignals, oPlot, True, mafParamValue(8), mafParamValue(9), mafParamValue(5), mafParamValue(6), mafParamValue(10), mafParamValue(11), Me.ArrLineColor(0), False, mafParamValue(7), False)
        Else 'Uses bottoms,tops
            RunSystemSignals(True, afBandLevel, afTopValue, oDP, oSignals, oPlot, True, mafParamValue(8), mafParamValue(9), mafParamValue(5), mafParamValue(6), mafParamValue(10), mafParamValue(11), Me.ArrLineColor(2), False, mafParamValue(7), False)
            RunSystemSignals(False, afBandLevel, afBottomValue, oDP, oSignals, oPlot, True, mafParamValue(8), mafParamValue(9), mafParamValue(5), mafParamValue(6), mafParamValue(10), mafParamValue(11), Me.ArrLineColor(1), False, mafParamValue(7), False)
        End If
    End Sub

    ''' <summary>
    ''' Splits afBandLevel into runs of equal consecutive values, with a zero treated as the start
    ''' of a new anchor, and tests each run as one level with TestVWAPLevel. Each firing adds a
    ''' signal at the signal bar's close. When bPlot is set, each firing also adds a cushion line
    ''' and a trigger line spanning the arming bar to the signal bar, and every run gets a pivot
    ''' line.
    ''' </summary>
    Sub RunSystemSignals(
        bLong As Boolean,
        afVWAP() As Single,
        afBandLevel() As Single,
        oDP As CNSDPBase,
        oSignals As CSignalsBase,
        oPlot As IOTSystemPlot,
        bPlot As Boolean,
        fCushionSize As Single,
        fTriggerDistance As Single,
        fAnchorSize As Single,
        nAnchorLookback As Integer,
        nTriggerTime As Integer,
        nATRPeriod As Integer,
        nLineColor As Integer,
        bBreakOutSystem As Boolean,
        fARMLevel As Single,
        bReversalSystem As Boolean)

        ' TestVWAPLevel sets this ByRef to the arming level of the run just tested, and the pivot
        ' line is drawn at it. The pivot line therefore sits ARM Level times the run's first-bar
        ' ATR away from the band value, not on it.
        Dim fARMValue As Single
        ' Counts of lines filled so far in each set. AddPlotLine advances them and caps them at
        ' nNumLevels, and they are passed to PlotPriceMultiPolyLine as the number of lines to
        ' draw.
        Dim nPivotLineIndex As Integer
        Dim nCushionLineIndex As Integer
        Dim nTriggerLineIndex As Integer
        Dim afCushionValue() As Single = Nothing
        Dim afTrigger() As Single = Nothing

        ''''Begin Line Drawing Variable''''
        Dim afPivotX(,) As Single = Nothing
        Dim afCushionX(,) As Single = Nothing
        Dim afTriggerX(,) As Single = Nothing
        Dim afPivotY(,) As Single = Nothing
        Dim afCushionY(,) As Single = Nothing
        Dim afTriggerY(,) As Single = Nothing
        ' anBox, anStyleIndex, anLineColor, aenuLineStyle and anLineWidth are shared by the pivot
        ' and cushion sets. AddPlotLine writes the same box, row index, colour, solid style and
        ' width 1 at a given row for either set, so sharing leaves both sets' entries correct.
        Dim anLineColor() As Integer = Nothing
        ' Trigger lines keep their own attribute arrays because they are dotted; writing them into
        ' the shared arrays would overwrite the solid style at the same rows.
        Dim anTriggerLineColor() As Integer = Nothing
        Dim anARMRec() As Integer = Nothing
        Dim anBox() As Integer = Nothing
        Dim anTriggerBox() As Integer = Nothing
        Dim aenuLineStyle() As enuLineStyle = Nothing
        Dim aenuTriggerLineStyle() As enuLineStyle = Nothing
        Dim anLineWidth() As Short = Nothing
        Dim anTriggerLineWidth() As Short = Nothing
        Dim anPivotNumPoints() As Integer = Nothing
        Dim anCushionNumPoints() As Integer = Nothing
        Dim anTriggerNumPoints() As Integer = Nothing
        Dim anSignalRec() As Integer = Nothing
        Dim anStyleIndex() As Short = Nothing
        Dim anTriggerStyleIndex() As Short = Nothing
        Dim nEndRec As Integer
        Dim nBandEndRec As Integer
        ' Capacity of each line set; beyond 100 lines AddPlotLine keeps only the most recent 100.
        Dim nNumLevels As Integer = 100

        'Cache the band point that we are testing
        Dim nTestBandPoint As Single = afBandLevel(0)
        Dim nVWAPAnchor As Integer = 0
        ' Example: levels 0,0,5,5,5,7 skip both zeros and test a run at 5 over records 2 to 4 when
        ' record 5 differs, with its pivot line from record 1 to 4. The final run at 7 over record
        ' 5 is tested after the loop.
        For nEndRec = 1 To afBandLevel.Length - 1
            ' A zero restarts the run without testing anything, so inside this loop zero stretches
            ' yield neither signals nor pivot lines.
            If nTestBandPoint = 0 Then 'We Have Changed VWAP Anchors
                nTestBandPoint = afBandLevel(nEndRec)
                nVWAPAnchor = nEndRec
            ElseIf nTestBandPoint <> afBandLevel(nEndRec) Then
                'We have Changed Bands
                nBandEndRec = nEndRec - 1

                'Now Check the bands for any penetrations
                If TestVWAPLevel(bLong, nTestBandPoint, oDP, fCushionSize, fTriggerDistance, fAnchorSize, nAnchorLookback, nTriggerTime, nATRPeriod, bBreakOutSystem, fARMLevel, nVWAPAnchor, nBandEndRec, anARMRec, anSignalRec, afTrigger, afCushionValue, fARMValue, bReversalSystem) Then  'We broke through a VWAP Level
                    Dim i As Integer
                    ' One iteration per firing; TestVWAPLevel trims its four arrays to the firing
                    ' count, so they all share this length.
                    For i = 0 To anARMRec.Length - 1
                        If bLong Then
                            ' The signal goes on the bar whose close got beyond the trigger, not
                            ' on the arming bar.
                            oSignals.AddSignalToPlot(enuSignals.enuSignalsLong, anSignalRec(i), oDP.Close(anSignalRec(i)), enuPCDChartZone.enuChartZonePricePlot)
                        Else
                            oSignals.AddSignalToPlot(enuSignals.enuSignalsShort, anSignalRec(i), oDP.Close(anSignalRec(i)), enuPCDChartZone.enuChartZonePricePlot)
                        End If
                        If bPlot Then  'We have a valid plot
                            'Add the Cushion Line
                            AddPlotLine(anARMRec(i), anSignalRec(i), afCushionValue(i), afCushionX, afCushionY, anBox, anCushionNumPoints, anStyleIndex, anLineColor, aenuLineStyle, anLineWidth, nCushionLineIndex, nLineColor, enuLineStyle.enuLineStyleSolid, 1, nNumLevels)
                            'Add the Trigger Line
                            AddPlotLine(anARMRec(i), anSignalRec(i), afTrigger(i), afTriggerX, afTriggerY, anTriggerBox, anTriggerNumPoints, anTriggerStyleIndex, anTriggerLineColor, aenuTriggerLineStyle, anTriggerLineWidth, nTriggerLineIndex, nLineColor, enuLineStyle.enuLineStyleDot, 1, nNumLevels)
                        End If
                    Next i
                End If
                ' The pivot line runs from one record before the run's first record to its last,
                ' and is drawn whether or not the run fired.
                If bPlot Then AddPlotLine(nVWAPAnchor - 1, nBandEndRec, fARMValue, afPivotX, afPivotY, anBox, anPivotNumPoints, anStyleIndex, anLineColor, aenuLineStyle, anLineWidth, nPivotLineIndex, nLineColor, enuLineStyle.enuLineStyleSolid, 1, nNumLevels)
                nTestBandPoint = afBandLevel(nEndRec)
                nVWAPAnchor = nEndRec
            End If

        Next nEndRec

        'Now clean up...test the last band
        nBandEndRec = afBandLevel.Length - 1
        ' The last run has no later change of level to close it, so it is tested here up to the
        ' final record of afBandLevel.
        If TestVWAPLevel(bLong, nTestBandPoint, oDP, fCushionSize, fTriggerDistance, fAnchorSize, nAnchorLookback, nTriggerTime, nATRPeriod, bBreakOutSystem, fARMLevel, nVWAPAnchor, nBandEndRec, anARMRec, anSignalRec, afTrigger, afCushionValue, fARMValue, bReversalSystem) Then  'We broke through a VWAP Level
            Dim i As Integer
            For i = 0 To anARMRec.Length - 1
                If bLong Then
                    oSignals.AddSignalToPlot(enuSignals.enuSignalsLong, anSignalRec(i), oDP.Close(anSignalRec(i)), enuPCDChartZone.enuChartZonePricePlot)
                Else
                    oSignals.AddSignalToPlot(enuSignals.enuSignalsShort, anSignalRec(i), oDP.Close(anSignalRec(i)), enuPCDChartZone.enuChartZonePricePlot)
                End If
                If bPlot Then  'We have a valid plot
                    'Add the Cushion Line
                    AddPlotLine(anARMRec(i), anSignalRec(i), afCushionValue(i), afCushionX, afCushionY, anBox, anCushionNumPoints, anStyleIndex, anLineColor, aenuLineStyle, anLineWidth, nCushionLineIndex, nLineColor, enuLineStyle.enuLineStyleSolid, 1, nNumLevels)
                    'Add the Trigger Line
                    AddPlotLine(anARMRec(i), anSignalRec(i), afTrigger(i), afTriggerX, afTriggerY, anTriggerBox, anTriggerNumPoints, anTriggerStyleIndex, anTriggerLineColor, aenuTriggerLineStyle, anTriggerLineWidth, nTriggerLineIndex, nLineColor, enuLineStyle.enuLineStyleDot, 1, nNumLevels)
                End If
            Next i
        End If
        ' The pivot set always holds at least one line after the call below, so it is drawn
        ' unconditionally; the cushion and trigger sets are drawn only when some firing added a
        ' line.
        If bPlot Then
            AddPlotLine(nVWAPAnchor - 1, nBandEndRec, fARMValue, afPivotX, afPivotY, anBox, anPivotNumPoints, anStyleIndex, anLineColor, aenuLineStyle, anLineWidth, nPivotLineIndex, nLineColor, enuLineStyle.enuLineStyleSolid, 1, nNumLevels)

            'Plot The Pivot Lines
            oPlot.PlotPriceMultiPolyLine(afPivotX, afPivotY, anBox, anPivotNumPoints, anStyleIndex, nPivotLineIndex, anLineColor, aenuLineStyle, anLineWidth)

            'Plot the Cushion Lines
            If nCushionLineIndex > 0 Then oPlot.PlotPriceMultiPolyLine(afCushionX, afCushionY, anBox, anCushionNumPoints, anStyleIndex, nCushionLineIndex, anLineColor, aenuLineStyle, anLineWidth)

            'Plot the triggers, invisible
            If nTriggerLineIndex > 0 Then oPlot.PlotPriceMultiPolyLine(afTriggerX, afTriggerY, anTriggerBox, anTriggerNumPoints, anTriggerStyleIndex, nTriggerLineIndex, anTriggerLineColor, aenuTriggerLineStyle, anTriggerLineWidth)
        End If
    End Sub

    ''' <summary>
    ''' Scans records nStartRec to nEndRec of one constant level for arming bars. It returns True
    ''' with the arrays trimmed to the firings found, or False with them left at eleven slots. After
    ''' a firing the scan resumes at the bar after the signal, so firings within one run never
    ''' overlap.
    ''' </summary>
    Friend Function TestVWAPLevel(
        bLong As Boolean,
        fVWAPLevel As Single,
        oDP As CNSDPBase,
        fCushionSize As Single,
        fTriggerDistance As Single,
        fAnchorSize As Single,
        nAnchorLookback As Integer,
        nTriggerTime As Integer,
        nATRPeriod As Integer,
        bBreakOutSystem As Boolean,
        fARMLevel As Single,
        nStartRec As Integer,
        nEndRec As Integer,
        ByRef anARMRec() As Integer,
        ByRef anSignalRec() As Integer,
        ByRef afTrigger() As Single,
        ByRef afCushionValue() As Single,
        ByRef fARMValue As Single,
        bReversalSystem As Boolean) As Boolean


        'anARMRec and anSignalRec are arrays that are used to hold the recs which
        'the Pivot Bounce fires (Also holds secondary firings after the original band
        'has been crossed).

        ReDim anARMRec(10)
        ' ReDim(10) gives eleven slots, indices 0 to 10, and drops whatever the previous run left
        ' in the caller's arrays.
        ReDim anSignalRec(10)
        ReDim afTrigger(10)
        ReDim afCushionValue(10)

        ' Counts firings and is also the next free slot in the four output arrays.
        Dim nSignalNumber As Integer
        Dim nSignalRec As Integer

        Dim fAnchor As Single
        ' ATR at the run's first bar, used only for the arming level so that level stays fixed
        ' across the run; cushion, trigger and anchor use each arming bar's own ATR.
        Dim fATR As Single = oDP.ATREx(nStartRec, nATRPeriod)
        Dim fRecATR As Single
        Dim fCushion As Single
        Dim fTrigger As Single
        Dim nARMRec As Integer

        ''Now create the ARM Level
        'Long Direction
        For nARMRec = nStartRec To nEndRec
            If bLong Then
                ' Without breakout the long arming level sits above the level: level 100, ARM 0.5
                ' and ATR 2 give 101. With breakout the sign flips and it sits below.
                fARMValue = fVWAPLevel + fARMLevel * fATR * CInt(IIf(bBreakOutSystem, -1, 1))
                If bBreakOutSystem Then  'we arm at a low
                    ' nARMRec > nStartRec keeps nARMRec - 1 inside the run, so the run's first bar
                    ' can never arm. The empty Then with Continue in Else lets only crossing bars
                    ' go on.
                    If nARMRec > nStartRec AndAlso oDP.High(nARMRec) - fARMValue > 0 AndAlso oDP.High(nARMRec - 1) <= fARMValue Then
                    Else
                        Continue For
                    End If
                Else  'we arm at a high
                    ' Long without breakout arms on a pullback, when the low moves from at or
                    ' above the arming level to below it; with the 101 example, a low of 100.8
                    ' after a prior low of 101.2 arms.
                    If nARMRec > nStartRec AndAlso oDP.Low(nARMRec) - fARMValue < 0 AndAlso oDP.Low(nARMRec - 1) >= fARMValue Then
                    Else
                        Continue For
                    End If
                End If
            Else  'Short direction
                ' Short mirrors long. Without breakout the arming level is below the level and the
                ' high must rise through it; with breakout it is above and the low must fall
                ' through it.
                fARMValue = fVWAPLevel - fARMLevel * fATR * CInt(IIf(bBreakOutSystem, -1, 1))
                If bBreakOutSystem Then  'We arm at a high
                    If nARMRec > nStartRec AndAlso oDP.Low(nARMRec) - fARMValue < 0 AndAlso oDP.Low(nARMRec - 1) >= fARMValue Then
                    Else
                        Continue For
                    End If
                Else  'We arm at a low
                    If nARMRec > nStartRec AndAlso oDP.High(nARMRec) - fARMValue > 0 AndAlso oDP.High(nARMRec - 1) <= fARMValue Then
                    Else
                        Continue For
                    End If
                End If
            End If

            'Check that there is a a valid penetration
            If Not IsValidPenetration(bLong, oDP, nStartRec, nARMRec, nAnchorLookback, fARMValue, bReversalSystem) Then
                Continue For
            End If

            'If we reach here all criteria has been met, now we need to test a few entry criteria

            'Calculate the ATR for this one
            fRecATR = oDP.ATREx(nARMRec, nATRPeriod)

            'Calculate Cushion and Trigger for this one
            fCushion = fVWAPLevel - fCushionSize * fRecATR * CInt(IIf(bLong, 1, -1))
            ' For a long with level 100, bar ATR 2 and the 0.5 defaults, the cushion is 99 below
            ' the level and the trigger 101 above it; shorts swap the sides.
            fTrigger = fVWAPLevel + fTriggerDistance * fRecATR * CInt(IIf(bLong, 1, -1))

            ' The anchor lies Anchor Size ATRs beyond the level on the trigger side, flipped by
            ' breakout. With size 2 the long anchor in the example is 104, which recent highs must
            ' have reached for IsValidAnchor to pass.
            fAnchor = fVWAPLevel + fAnchorSize * fRecATR * CInt(IIf(bLong, 1, -1)) * CInt(IIf(bBreakOutSystem, -1, 1))

            'Check if the anchor is a Valid Anchor
            If Not IsValidAnchor(bLong, fAnchor, oDP, nAnchorLookback, nStartRec, nARMRec, bBreakOutSystem) Then Continue For

            ' The trigger search starts at the arming bar itself and stops at nEndRec, so a signal
            ' always lies within the run.
            If IsPriceAcrossTrigger(bLong, fTrigger, oDP, fCushion, nTriggerTime, nARMRec, nEndRec, bBreakOutSystem, nSignalRec) Then
                'We had a price crossing within trigger time
                anSignalRec(nSignalNumber) = nSignalRec
                anARMRec(nSignalNumber) = nARMRec
                afTrigger(nSignalNumber) = fTrigger
                afCushionValue(nSignalNumber) = fCushion
                nSignalNumber += 1
                ' When all slots are used the arrays grow to nSignalNumber * 2 + 1 entries, so
                ' after the eleventh firing they go from 11 to 23.
                If nSignalNumber > UBound(anARMRec) Then
                    ReDim Preserve anARMRec(nSignalNumber * 2)
                    ReDim Preserve anSignalRec(nSignalNumber * 2)
                    ReDim Preserve afTrigger(nSignalNumber * 2)
                    ReDim Preserve afCushionValue(nSignalNumber * 2)
                End If
                ' Setting the loop variable to the signal bar makes Next resume at the bar after
                ' it; a signal on the arming bar itself just continues from the next bar.
                nARMRec = nSignalRec
            End If

        Next nARMRec
        'We didn't find anything
        If nSignalNumber = 0 Then
            ' With no firing the output arrays keep their eleven slots, and fARMValue holds the
            ' last arming level computed.
            Return False
        End If

        ' Trimming to the exact count lets callers loop to Length - 1 without reaching unused
        ' slots.
        ReDim Preserve anARMRec(nSignalNumber - 1)
        ReDim Preserve anSignalRec(nSignalNumber - 1)
        ReDim Preserve afTrigger(nSignalNumber - 1)
        ReDim Preserve afCushionValue(nSignalNumber - 1)

        Return True
    End Function

    ''' <summary>
    ''' Filters only when bReversalSystem is set, and every call in this class passes False. When
    ''' set, it rejects the arming bar if any bar in the lookback window before it already lay
    ''' beyond the arming value: for a long a low below it, for a short a high above it.
    ''' </summary>
    Private Function IsValidPenetration(
        bLong As Boolean,
        oDP As CNSDPBase,
        nStartRec As Integer,
        nCurRec As Integer,
        nLookBack As Integer,
        fARMValue As Single,
        bReversalSystem As Boolean) As Boolean

        'See if the penetration is valid
        Dim nTest As Integer

        If Not bReversalSystem Then Return True
        ' The window is the last nLookBack bars before nCurRec, clipped to start no earlier than
        ' the run; nCurRec 25, lookback 10 and run start 20 give bars 20 to 24.
        If nCurRec - nLookBack > nStartRec Then nStartRec = nCurRec - nLookBack
        If bLong Then
            For nTest = nStartRec To nCurRec - 1
                If oDP.Low(nTest) - fARMValue < 0 Then Return False
            Next
        Else
            For nTest = nStartRec To nCurRec - 1
                If oDP.High(nTest) - fARMValue > 0 Then Return False
            Next
        End If
        Return True
    End Function

    ''' <summary>
    ''' Checks that price moved far enough from the level within the lookback window before the
    ''' arming bar. Without breakout, a long needs the highest high at or above the anchor and a
    ''' short needs the lowest low at or below it. With breakout the extremes swap: a long needs the
    ''' lowest low at or below the anchor and a short the highest high at or above it.
    ''' </summary>
    Friend Function IsValidAnchor(
        bLong As Boolean,
        fAnchor As Single,
        oDP As CNSDPBase,
        nAnchorLookback As Integer,
        nStartRec As Integer,
        nCurRec As Integer,
        bBreakOutSystem As Boolean) As Boolean

        'Calculate a range to find the max or min in the range

        If nCurRec - nAnchorLookback > nStartRec Then nStartRec = nCurRec - nAnchorLookback

        Dim nTest As Integer
        Dim fAnchorTest As Single

        If bBreakOutSystem Then
            ' Only the minimum search starts from Single.MaxValue; the maximum search starts from
            ' 0, the default for a Single. The window holds at least one bar when nAnchorLookback
            ' is at least 1, because arming bars come after the run's first record.
            If bLong Then fAnchorTest = Single.MaxValue
            For nTest = nStartRec To nCurRec - 1
                If bLong Then
                    If fAnchorTest > oDP.Low(nTest) Then fAnchorTest = oDP.Low(nTest)
                Else
                    If fAnchorTest < oDP.High(nTest) Then fAnchorTest = oDP.High(nTest)
                End If
            Next
            If Not bLong Then
                Return fAnchorTest >= fAnchor
            Else
                Return fAnchorTest <= fAnchor
            End If
        Else
            If Not bLong Then fAnchorTest = Single.MaxValue
            For nTest = nStartRec To nCurRec - 1
                If Not bLong Then
                    If fAnchorTest > oDP.Low(nTest) Then fAnchorTest = oDP.Low(nTest)
                Else
                    If fAnchorTest < oDP.High(nTest) Then fAnchorTest = oDP.High(nTest)
                End If
            Next
            If bLong Then
                Return fAnchorTest >= fAnchor
            Else
                Return fAnchorTest <= fAnchor
            End If
        End If
    End Function

    ''' <summary>
    ''' Scans from nCurRec for up to nTriggerTime further bars, never past nEndRec, and returns the
    ''' first bar whose close gets beyond the trigger through nSignalRec. The cushion is checked
    ''' first on each bar, so a bar that both breaches the cushion and closes past the trigger ends
    ''' the search with no signal.
    ''' </summary>
    Friend Function IsPriceAcrossTrigger(
        bLong As Boolean,
        fTrigger As Single,
        oDP As CNSDPBase,
        fcushionValue As Single,
        nTriggerTime As Integer,
        nCurRec As Integer,
        nEndRec As Integer,
        bBreakOutSystem As Boolean,
        ByRef nSignalRec As Integer) As Boolean

        ' Example: nCurRec 30, trigger time 20 and nEndRec 100 limit the search to bars 30 to 50.
        If nCurRec + nTriggerTime < nEndRec Then nEndRec = nCurRec + nTriggerTime
        Dim i As Integer
        For i = nCurRec To nEndRec
            'Only look if we crossed the ARM
            If bLong Then
                ' For longs, a low under the cushion voids the setup, while a close above the
                ' trigger fires.
                If oDP.Low(i) - fcushionValue < 0 Then Exit For
                If oDP.Close(i) > fTrigger Then
                    nSignalRec = i
                    Return True
                End If
            Else
                If oDP.High(i) - fcushionValue > 0 Then Exit For
                If oDP.Close(i) < fTrigger Then
                    nSignalRec = i
                    Return True
                End If
            End If
        Next i
        Return False
    End Function

    ''' <summary>
    ''' Appends one flat two-point line from nStartRec to nEndRec at fValue to one line set. It
    ''' allocates the set's arrays to nNumLevels rows on first use and advances nLineIndex, which
    ''' stops at nNumLevels.
    ''' </summary>
    Sub AddPlotLine(
      nStartRec As Integer,
      nEndRec As Integer,
      fValue As Single,
      ByRef afX(,) As Single,
      ByRef afY(,) As Single,
      ByRef anBox() As Integer,
      ByRef anNumPoints() As Integer,
      ByRef anStyleIndex() As Short,
      ByRef anLineColor() As Integer,
      ByRef anLineStyle() As enuLineStyle,
      ByRef anLineWidth() As Short,
      ByRef nLineIndex As Integer,
      nLineColor As Integer,
      nLineStyle As enuLineStyle,
      nLineWidth As Short,
      nNumLevels As Integer)


        Dim i As Integer
        Dim nIndex As Integer
        ' An empty set triggers allocation. afX, afY and anNumPoints belong to this set alone and
        ' are created fresh. The attribute arrays use Preserve because another set sharing them
        ' may already have written rows.
        If nLineIndex = 0 Then
            ReDim afX(nNumLevels - 1, 1)
            ReDim afY(nNumLevels - 1, 1)
            ReDim Preserve anBox(nNumLevels - 1)
            ReDim anNumPoints(nNumLevels - 1)
            ReDim Preserve anStyleIndex(nNumLevels - 1)
            ReDim Preserve anLineColor(nNumLevels - 1)
            ReDim Preserve anLineStyle(nNumLevels - 1)
            ReDim Preserve anLineWidth(nNumLevels - 1)
        End If

        ' Once nLineIndex reaches nNumLevels, each new line shifts the X and Y rows down
        ' by one, dropping row 0, and is written to the last row. Only X and Y are shifted.
        If nLineIndex >= nNumLevels Then
            ' With 100 levels, the 101st line moves rows 1 to 99 into rows 0 to 98 and takes row
            ' 99, so the set holds the latest 100 lines.
            nIndex = nNumLevels - 1
            For i = 1 To nIndex
                afX(i - 1, 0) = afX(i, 0)
                afX(i - 1, 1) = afX(i, 1)
                afY(i - 1, 0) = afY(i, 0)
                afY(i - 1, 1) = afY(i, 1)
            Next i
        Else
            nIndex = nLineIndex
        End If

        If nIndex < 0 Then Return

        ' X holds record numbers and Y the same value at both ends, giving a horizontal segment.
        afX(nIndex, 0) = nStartRec
        afX(nIndex, 1) = nEndRec
        afY(nIndex, 0) = fValue
        afY(nIndex, 1) = fValue
        If Not anBox Is Nothing Then anBox(nIndex) = 0
        anNumPoints(nIndex) = 2
        If Not anStyleIndex Is Nothing Then anStyleIndex(nIndex) = CShort(nIndex)
        If Not anLineColor Is Nothing Then anLineColor(nIndex) = nLineColor
        If Not anLineStyle Is Nothing Then anLineStyle(nIndex) = nLineStyle
        If Not anLineWidth Is Nothing Then anLineWidth(nIndex) = nLineWidth

        ' nLineIndex stays at nNumLevels once reached; that value is the line count passed to the
        ' plot calls and also selects the shifting branch above.
        If nLineIndex <= nNumLevels - 1 Then nLineIndex += 1
    End Sub
End Class
