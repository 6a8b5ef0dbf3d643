' Builds an oscillator trading system and its matching exit stop. CSystemVBX3 emits a long signal
' when the close sits in the bottom fifth of its Bollinger Bands for three bars running while the
' trend intensity index is above 80, and a short signal in the mirror case (top fifth, index below
' 20). CreateSignals and CreatePlot both hand their record range to RunSignals, so signal logic
' lives in one place. CStopVBX3 ends a trade on the first bar, from entry onward, where the close
' crosses its 5-bar simple moving average against the position.
Imports System.Drawing
Imports EldeLin
Imports EldeLin.modOTError

''' <summary>
''' Signal side of the strategy, with one "Distance" setting (default 2.5, range 0 to 10 in steps of
''' 0.5) that RunSignals passes to the Bollinger Bands after the 20-bar period.
''' </summary>
Public Class CSystemVBX3
    Inherits CSystemBase

    'Class constructor
    Public Sub New()
        Dim strSummary As String
        ' The signal-label array stays empty, so zero signal lines are set up for display. The
        ' parameter arrays each hold one slot, for "Distance".
        Dim astrParmLabels(), astrParmsLbl() As String
        Dim aenuParmTypes() As enuParamType
        Dim afParmDefaults(), afParmMin(), afParmMax(), afParmStep(), afParmVals() As Single
        Dim abOptVals() As Boolean

        strSummary = "System generates VBX-3 signals"

        ' Define the labels for the system signals
        ' none
        astrParmLabels = New String() {}

        ' Define any system parameters
        ReDim astrParmsLbl(0), aenuParmTypes(0), afParmDefaults(0), afParmMin(0), afParmMax(0), afParmStep(0)
        ' The single optimization flag keeps its Boolean default of False.
        ReDim abOptVals(0)
        astrParmsLbl(0) = "Distance"
        aenuParmTypes(0) = enuParamType.enuParamTypeFloat
        afParmDefaults(0) = 2.5
        afParmMin(0) = 0
        afParmMax(0) = 10
        afParmStep(0) = 0.5

        ' Initialize the system
        InitializeSystem(enuSystemClass.enuSystemClassOscillator)

        ' Initialize the system descriptions and parameters
        InitializeDescription("VBX-3", "VBX-3", strSummary)
        InitializeDisplaySettings(0, astrParmLabels, New Color() {}, New enuLineStyle() {}, New Short() {})
        ' The count comes from the label array's length, so adding a parameter means growing every
        ' parameter array in step.
        InitializeParameters(astrParmsLbl.Length, _
                             astrParmsLbl, _
                             aenuParmTypes, _
                             afParmDefaults)
        InitializeParameterDisplaySettings(New Single() {0}, New Single() {10}, Nothing, Nothing, Nothing, Nothing)
        InitializeOptimization(afParmMin, afParmMax, afParmStep, abOptVals)

    End Sub


    ''' <summary>
    ''' Fixed whatever afMaxParm holds: indTrendIntensityIndex(60, 30) gives its first value 60 + 30
    ''' records after the start, and before that its 0 would pass the TII &lt; 20 test.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        Return 90
    End Function


    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, _
                                       ByVal lEndRec As Integer, _
                                       ByVal oDP As CNSDPBase, _
                                       ByVal oSignals As CSignalsBase, _
                                       ByVal oIndicators As CIndicatorLibBase)
        
        ' Limits signal generation to the caller's record window.
        RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)
    End Sub


    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, _
                                    ByVal oSignals As CSignalsBase, _
                                    ByVal oIndicators As CIndicatorLibBase, _
                                    ByVal oPlot As CSystemPlotBase)
        ' Covers every record, from 0 to NumRec - 1.
        RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)
    End Sub


    Private Sub RunSignals(ByVal lStartRec As Integer, _
                           ByVal lEndRec As Integer, _
                           ByVal oDP As CNSDPBase, _
                           ByVal oSignals As CSignalsBase, _
                           ByVal oIndicators As CIndicatorLibBase, _
                           ByVal oPlot As CSystemPlotBase, _
                           ByVal bPlot As Boolean)

        ' The band arrays and afTII are indexed by record number, the same as afClose.
        Dim afUpBand(), afMovAvg(), afStdDev(), afLowBand() As Single
        Dim afClose(), afTII() As Single
        Dim fNormClose1, fNormClose2, fNormClose3 As Single
        Dim fUpperLine, fLowerLine As Single
        Dim lRec As Integer

        afClose = oDP.ArrClose()

        ' The bands use a 20-bar period and span lEndRec - lStartRec + 1 records from lStartRec.
        ' If either indicator call fails, no signals are added.
        If Not oIndicators.indBollingerBands(lStartRec, lEndRec - lStartRec + 1, _
                                             afClose, _
                                             20, Me.ParameterValue(0), afUpBand, afMovAvg, afStdDev, afLowBand) Then
            Exit Sub
        End If

        If Not oIndicators.indTrendIntensityIndex(lStartRec, lEndRec - lStartRec + 1, afClose, _
                                                  60, 30, afTII) Then
            Exit Sub
        End If


        fLowerLine = 0.2
        fUpperLine = 0.8

        ' Starts at record 2 or later, because each bar also reads the two before it. With
        ' lStartRec = 0, the first pass reads records 0, 1 and 2.
        For lRec = Math.Max(2, lStartRec) To lEndRec
            ' Calculate the normalized close
            fNormClose1 = ((afClose(lRec) - afLowBand(lRec)) / (afUpBand(lRec) - afLowBand(lRec)))
            fNormClose2 = ((afClose(lRec - 1) - afLowBand(lRec - 1)) / (afUpBand(lRec - 1) - afLowBand(lRec - 1)))
            fNormClose3 = ((afClose(lRec - 2) - afLowBand(lRec - 2)) / (afUpBand(lRec - 2) - afLowBand(lRec - 2)))

            ' All three bars must be past the same line, so a single dip or spike is not enough.
            ' Only one of the two branches can fire on a bar.
            If (fNormClose1 < fLowerLine And fNormClose2 < fLowerLine And fNormClose3 < fLowerLine And _
                afTII(lRec) > 80) Then
                oSignals.AddSignalToPlot(enuSignals.enuSignalsLong, lRec, _
                                         afClose(lRec), enuPCDChartZone.enuChartZonePricePlot)
            ElseIf (fNormClose1 > fUpperLine And fNormClose2 > fUpperLine And fNormClose3 > fUpperLine And _
                    afTII(lRec) < 20) Then
                oSignals.AddSignalToPlot(enuSignals.enuSignalsShort, lRec, _
                                         afClose(lRec), enuPCDChartZone.enuChartZonePricePlot)
            End If
        Next
    End Sub


End Class

''' <summary>
''' Exit side of the strategy. It takes no parameters, so nothing can be optimized.
''' </summary>
Public Class CStopVBX3
    Inherits CStopBase

    Public Sub New()
        Dim strSummary As String

        strSummary = "Signals an exit for the VBX-3 strategy"

        InitializeStop(False, True, enuPriceUnit.enuPriceUnitPoints, False, False, _
                        False, INSStops.enuEntryCalcOptions.enuEntry, False)
        InitializeDescription("VBX-3 Stop", "VBX-3 Stop", strSummary, "VBX-3")
        InitializeDisplaySettings(0, New String() {}, New Color() {}, New enuLineStyle() {}, New Short() {})
        InitializeParameters(0, New String() {}, _
            New enuParamType() {}, _
            New Single() {})
        InitializeParameterDisplaySettings(New Single() {}, New Single() {}, New Boolean() {})
        InitializeOptimization(New Single() {}, New Single() {}, New Single() {}, New Boolean() {})
    End Sub

    ''' <summary>
    ''' Leaves tExitInfo untouched when there are 5 records or fewer, or when lEntryRec is 0 or
    ''' less. Otherwise it marks the stop active and scans from entry up to the caller's nExitBar.
    ''' The first crossing bar replaces nExitBar; with no crossing, nExitBar stays as passed.
    ''' Example: a long entered at 10 with nExitBar 20, whose close first exceeds the average at bar
    ''' 14, gets nExitBar = 14.
    ''' </summary>
    Public Overrides Sub CalculateExit(ByVal bLong As Boolean, _
                                       ByVal oDP As CNSDPBase, _
                                       ByVal oIndicators As CIndicatorLibBase, _
                                       ByVal lEntryRec As Integer, _
                                       ByVal fEntryPrice As Single, _
                                       ByVal bCloseThruStop As Boolean, _
                                       ByVal anLongAdvisor() As Short, _
                                       ByVal anShortAdvisor() As Short, _
                                       ByRef tExitInfo As INSStops.TypeExitInfo)

        Dim lBarCnt, lLastBar, lWarmup As Integer
        Dim afClose(), afMovAvg() As Single

        lWarmup = 5

        If (oDP.NumRec <= lWarmup) Then Exit Sub
        If (lEntryRec <= 0) Then Exit Sub

        ' Get necessary arrays
        afClose = oDP.ArrClose()
        GetMovingAvg(oDP, 5, afMovAvg)

        ' Ensure look back period is OK
        If lEntryRec < lWarmup Then lEntryRec = lWarmup

        tExitInfo.bActive = True

        If bLong Then
            ' Check for a long exit
            For lBarCnt = lEntryRec To tExitInfo.nExitBar
                If afClose(lBarCnt) > afMovAvg(lBarCnt) Then
                    ' We want to close long so close is > MA
                    tExitInfo.nExitBar = lBarCnt
                    tExitInfo.nSigExit = enuStops.enuStopMovAvgXOver
                    Exit Sub
                End If
            Next
        Else
            ' Check for a short exit
            For lBarCnt = lEntryRec To tExitInfo.nExitBar
                If afClose(lBarCnt) < afMovAvg(lBarCnt) Then
                    ' We want to close short so close < MA
                    tExitInfo.nExitBar = lBarCnt
                    tExitInfo.nSigExit = enuStops.enuStopMovAvgXOver
                    Exit Sub
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Asks the data provider for a simple-moving-average calculation with settings {nParam, 4} and
    ''' returns its first data array. oDP must really be a COTDPBase, or the assignment throws
    ''' InvalidCastException.
    ''' </summary>
    Private Shared Sub GetMovingAvg(ByVal oDP As CNSDPBase, ByVal nParam As Integer, ByRef afMovAvg() As Single)
        Dim oCalc As CCalculationsBase

        Dim oOTDP As COTDPBase
        oOTDP = oDP
        oCalc = oOTDP.GetDPCalculation(enuDPCalculationType.enuDPCalculationTypeSimpleMovAvg, _
                                       enuTerm.enuTermNone, _
                                       New Single() {nParam, 4})

        afMovAvg = oCalc.ArraySingleData(0)
    End Sub


    ''' <summary>
    ''' Draws nothing for this stop.
    ''' </summary>
    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, _
                              ByVal oSignals As CSignalsBase, _
                              ByVal oIndicators As CIndicatorLibBase, _
                              ByVal oPlot As CSystemPlotBase, _
                              ByVal anLongAdvisor() As Short, _
                              ByVal anShortAdvisor() As Short)


    End Sub

    Public Overrides ReadOnly Property Summary() As String
        Get
            Return "VBX-3 Stop"
        End Get
    End Property

End Class
