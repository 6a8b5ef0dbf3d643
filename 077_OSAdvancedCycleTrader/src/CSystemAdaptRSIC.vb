Option Strict Off
Option Explicit On

Imports EldeLin

'This system trades when the Adaptive Relative Strength Indicator crosses through 
'+30 to the upside (long) and +70 to the downside (short).  The levels and periods 
'for the Adaptive RSI calculation can be optimized.
Public Class CSystemAdaptRSIC
    Inherits CSystemBase

    '*************************************************************************************************
    'Method: The constructor takes no arguments.  It initializes the system type, its description,
    '        its display settings, its parameters and their optimization ranges.
    '*************************************************************************************************
    Sub New()
        'Display Label for system
        Const sDESCRIPTION As String = _
                "This system trades when the Adaptive Relative Strength Indicator crosses through " & _
                "+30 to the upside (long) and +70 to the downside (short).  The levels and periods " & _
                "for the Adaptive RSI calculation can be optimized."
        ' There is one color and one style because InitializeDisplaySettings declares a single
        ' line, and RunSignals reads index 0.
        Dim lColor() As System.Drawing.Color = {Drawing.Color.DarkGray}
        Dim lStyle() As EldeLin.enuLineStyle = {enuLineStyle.enuLineStyleSolid}
        ' These arrays are parallel: index i describes parameter i. RunSignals reads
        ' mafParamValue(0) to (3) in this order, and WarmupPeriod reads index 1.
        Dim sParamName() As String = {"Min Periods", "Max Periods", "Low Level", "High Level"}
        Dim laParamType() As enuParamType = {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger, _
        enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeFloat}
        ' The level defaults sit at the top of their ranges: Low Level 30 of 1 to 30, High Level
        ' 70 of 1 to 70.
        Dim lngLenInit() As Single = {6, 50, 30, 70}      'default init param val
        Dim lngLenMin() As Single = {5, 10, 1, 1}        'param min val
        Dim lngLenMax() As Single = {21, 100, 30, 70}   'param max val
        Dim lLenStepDefault() As Single = {4, 8, 5, 10}  'default optimization step size
        Dim lngStringLen() As Boolean = {False, False, False, False}
        Dim fldFormatSpecifier() As Single = {1, 2, 5, 60}      'parameter formatting
        Dim fldPlaceHolder() As Single = {100, 100, 40, 95}
        'Build the Base System
        InitializeSystem(enuSystemClass.enuSystemClassOscillator)
        'Initialize the Name, ID, Description
        InitializeDescription("Adaptive Relative Strength Index Crossover", "ARSI-C", sDESCRIPTION)
        'Initialize the Plot Parameters
        InitializeDisplaySettings(1, Nothing, lColor, lStyle, Nothing)
        'Initialize the system's parameters
        InitializeParameters(sParamName.Length, sParamName, laParamType, lngLenInit)
        InitializeParameterDisplaySettings(fldFormatSpecifier, fldPlaceHolder, Nothing, Nothing, Nothing, Nothing)
        InitializeOptimization(lngLenMin, lngLenMax, lLenStepDefault, lngStringLen)
    End Sub

    Public Overrides ReadOnly Property AdvisorText() As String
        Get
            AdvisorText = "an Adaptive RSI Crossover"      'advisor text for the system documentation 
        End Get                                'for use in the Trading Advisor
    End Property

    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        ' Index 1 is Max Periods. RunSignals needs more records than that, so the largest
        ' optimized value sets the warmup, for example 100 bars.
        WarmupPeriod = CInt(afMaxParm(1))
    End Function

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        ' CInt rounds half to even, so 0.5 becomes 0 and fails here, while 1.5 becomes 2.
        If CInt(mafParamValue(0)) < 1 Then
            sErrorDescription = "Min Periods cannot be less than one (1)."
            Return False
        End If
        If CInt(mafParamValue(1)) < 2 Then
            sErrorDescription = "Max Periods cannot be less than two (2)."
            Return False
        End If
        ' Equal values are rejected as well, for example 10 and 10.
        If CInt(mafParamValue(0)) >= CInt(mafParamValue(1)) Then
            sErrorDescription = "Max Periods must be greater than Min Periods."
            Return False
        End If
        Return True
    End Function
    '*************************************************************************************************
    '   Method: CreateSignals creates ONLY the ENTRY SIGNALS, without the plot.
    '*************************************************************************************************
    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
            ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
        ' oPlot is Nothing here, and RunSignals only touches it when bPlot is True.
        RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)
    End Sub
    '*************************************************************************************************
    '   Method: CreatePlot is called to put the plot of the system on the screen.
    'Comments: CreatePlot uses the same calculations as CreateSignals, so that the plot is
    '          consistent with the signals.
    '*************************************************************************************************
    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, _
            ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
        ' Plotting covers every record, so lStartRec is always 0 inside RunSignals on this path.
        RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)
    End Sub
    '*************************************************************************************************
    '   Subroutine: Is called by CreateSignals and CreatePlot because it contains both the generation
    '               of entry signals and generation of the plot.
    '*************************************************************************************************
    Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
            ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, _
            ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean)
        Dim afAdaptRSI As Single() = Nothing
        Dim afPlotMax As Single()
        Dim afPlotMin As Single()
        Dim alValues(2) As Single
        Dim asLabels(2) As String
        Dim lLevel1 As Single, lLevel2 As Single
        Dim lRec As Integer, lNumRec As Integer
        Dim lStart As Integer, lMinPeriod As Integer, lMaxPeriod As Integer
        lMinPeriod = CInt(mafParamValue(0))
        lMaxPeriod = CInt(mafParamValue(1))
        lLevel1 = mafParamValue(2)
        lLevel2 = mafParamValue(3)
        'Calculate the Adapt RSI Indicator
        lNumRec = lEndRec - lStartRec + 1
        ' Without more records than Max Periods there are no signals and no plot. For example, 50
        ' records with Max Periods 50 yields nothing.
        If lNumRec <= 0 Or lNumRec <= lMaxPeriod Then Exit Sub
        Dim oIndLib As New CAdaptiveIndicatorLib
        'calculate the indicator
        If oIndLib.indAdaptRelStrengthIndex(lStartRec, lNumRec, lMinPeriod, lMaxPeriod, _
                    oDP.ArrClose, afAdaptRSI) = False Then Exit Sub
        'Calculate the Signals
        lStart = GenerateSignalsRSI(lLevel1, lLevel2, afAdaptRSI, oSignals, lStartRec, lEndRec, lMaxPeriod)
        ' lStart is the absolute index of the first indicator value, and with lStartRec 0 the
        ' indicator plot starts there.
        If bPlot = True Then
            ' The arrays are sized lEndRec + 1 so they index by absolute record. afPlotMin stays
            ' zero, which gives a fixed 0 to 100 scale.
            ReDim afPlotMin(lEndRec)
            ReDim afPlotMax(lEndRec)
            For lRec = lStartRec To lEndRec
                afPlotMax(lRec) = 100
            Next lRec
            'I want the levels to display with labels 
            alValues(0) = lLevel1
            ' The labels show the level values as text, for example 30 gives "30".
            asLabels(0) = lLevel1.ToString
            alValues(1) = lLevel2
            asLabels(1) = lLevel2.ToString
            oPlot.PlotFullScaleCustom(2, alValues, asLabels, afPlotMin, afPlotMax, False, oPlot.Palette(enuPCDPalette.enuPalScale))
            'Plot the Indicator
            oPlot.PlotFullIndicator(lStartRec + lStart, lEndRec, afAdaptRSI, manLineColor(0), manLineStyle(0), manLineWidth(0), afPlotMin, afPlotMax)
            oPlot.PlotFullSignals(oSignals, afAdaptRSI, afAdaptRSI)
        End If
    End Sub

    '***************************************************************************
    '   Subroutine: Internal method to generate the RSI crossover signals.
    '***************************************************************************
    Private Shared Function GenerateSignalsRSI(ByVal lLevel1 As Single, ByVal lLevel2 As Single, ByRef afData() As Single, _
                ByVal oSignals As CSignalsBase, ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
                ByVal lPeriods As Integer) As Integer
        ' lOBV tracks position only to arm entries: 0 flat, 1 long, 2 short. No exit signals are
        ' ever added.
        Dim lRec As Integer, lOBV As Integer, lFirstRec As Integer
        Dim lExitLongTrigger As Boolean
        Dim lEnterShortFilter As Boolean
        Dim lWaitingToGoShort As Boolean, lHaveFullRun As Boolean
        Dim lPrevData As Single
        ' bLazyExit lets the first cross back through either level arm entries while flat. After
        ' that, arming requires the matching position.
        Dim bLazyExit As Boolean
        bLazyExit = True
        ' Both entry sides start disarmed, so no entry fires before a cross down through Low Level
        ' or up through High Level.
        lExitLongTrigger = False
        lEnterShortFilter = False
        lWaitingToGoShort = False
        lHaveFullRun = False
        lOBV = 0
        lPrevData = 0
        lRec = lStartRec
        lFirstRec = 0
        'Make sure we do not generate signals a minimum period from the beginning of the data.
        For lRec = lStartRec To lEndRec
            If lRec >= (lStartRec + lPeriods - 1) Then Exit For
            ' This writes into the caller's array. Records before lStartRec + lPeriods - 1 become
            ' Single.MinValue, for example 0 to 48 for lStartRec 0 and 50 periods.
            afData(lRec) = System.Single.MinValue
        Next lRec
        'Get the first record with AdaptRSI data
        For lRec = (lStartRec + lPeriods - 1) To lEndRec
            ' Single.MinValue marks a record without indicator data, and the scan skips those
            ' records.
            If afData(lRec) = System.Single.MinValue Then
            Else
                Exit For
            End If
        Next lRec
        ' If every record is marked, lRec is past lEndRec, the loop below never runs and 0 is
        ' returned.
        If lRec <= lEndRec Then
            ' Seeding from real data keeps the first comparison off the marker value.
            lPrevData = afData(lRec)  'first record with Adaptive RSI data  
            lFirstRec = lRec
            lRec += 1
        End If
        'Loop through the Adaptive RSI data to find the crossover signals.
        While lRec <= lEndRec
            'Generate Long Signals on a move up through the low level.
            If Not lWaitingToGoShort And afData(lRec) > lLevel1 And lPrevData <= lLevel1 And lExitLongTrigger = True Then
                'Longs
                lHaveFullRun = True
                ' The signal is placed at the level value, not at the indicator value.
                oSignals.AddSignalToPlot(enuSignals.enuSignalsLong, lRec, lLevel1, enuPCDChartZone.enuChartZoneSystemPlot)
                lOBV = 1
                ' A long entry disarms further longs and arms shorts. Longs re-arm after a short
                ' or after a cross back below Low Level while long.
                lExitLongTrigger = False
                lEnterShortFilter = True
            ElseIf Not lWaitingToGoShort And afData(lRec) < lLevel2 And lPrevData >= lLevel2 And lEnterShortFilter = True Then
                'Shorts
                lHaveFullRun = True
                oSignals.AddSignalToPlot(enuSignals.enuSignalsShort, lRec, lLevel2, enuPCDChartZone.enuChartZoneSystemPlot)
                lOBV = 2
                lEnterShortFilter = False
                lExitLongTrigger = True
            ElseIf lPrevData >= lLevel1 And afData(lRec) < lLevel1 Then
                'Exit on a move back below the level
                If lOBV = 1 Or bLazyExit Then
                    lOBV = 0
                    lExitLongTrigger = True
                    bLazyExit = False
                End If
            ElseIf lPrevData <= lLevel2 And afData(lRec) > lLevel2 Then
                'cut those short
                If lOBV = 2 Or bLazyExit Then
                    lOBV = 0
                    lEnterShortFilter = True
                    bLazyExit = False
                End If
            End If
            If lHaveFullRun Then
                ' This blocks both entry branches on the next record only, so two entries are at
                ' least two records apart; the exit branches still run.
                lWaitingToGoShort = True
                lHaveFullRun = False
            ElseIf lWaitingToGoShort Then
                lWaitingToGoShort = False
            End If
            lPrevData = afData(lRec)
            lRec = lRec + 1
        End While
        ' This is an absolute record index, not an offset from lStartRec.
        Return (lFirstRec)
    End Function

End Class
