Imports EldeLin

''' <summary>
''' Provides information about this system as well as the methods for
''' defining, and generating signals.
''' </summary>
''' <remarks>
''' </remarks>
Public Class CSystemT3S3
    Inherits CSystemBase

#Region "Initialize Default Setting Values"

    ''' <summary>
    ''' Fixed lengths for the RSI, the RSI sum window and the EMA. The constructor registers no
    ''' parameters to change them.
    ''' </summary>
    Private mnPeriodsCumRSI As Integer = 2
    Private mnPeriodsCumRSIAvg As Integer = 2
    Private mnPeriodsEMA As Integer = 5

#End Region

    Public Sub New()
        Dim sDescription As String



        Dim abOptimization() As Boolean, asParmNames() As String
        Dim afMax() As Single, afStep() As Single, afMin() As Single, afParmDefaults() As Single
        Dim afParmMin() As Single, afParmMax() As Single
        Dim acolColors() As System.Drawing.Color, aOSLineStyles() As enuLineStyle, asLineDescriptions() As String
        Dim aenuParamTypes() As enuParamType, anDisplaySettingDecimalPlaces() As Short


        sDescription = "System generates T3S3 signals"

        'Set up arrays that define the signals the system generates
        ReDim asLineDescriptions(-1)
        ReDim acolColors(-1)
        ReDim aOSLineStyles(-1)
        ReDim anDisplaySettingDecimalPlaces(-1)
        ReDim asParmNames(-1)
        ReDim aenuParamTypes(-1)

        'Set up arrays that define the params required by this system and whether they should be optimized
        ReDim afParmDefaults(-1)
        ReDim afStep(-1)
        ReDim afMin(-1)
        ReDim afMax(-1)
        ReDim abOptimization(-1)
        ReDim afParmMin(-1)
        ReDim afParmMax(-1)

        ' Every setup array is zero-length, so the system registers no display lines, parameters
        ' or optimization ranges.
        Call InitializeSystem(enuSystemClass.enuSystemClassOscillator)
        Call InitializeDescription("T3 S3", "T3S3", sDescription)
        'Call the base class's methods to complete the initialization
        Call InitializeDisplaySettings(asLineDescriptions.Length, asLineDescriptions, acolColors, aOSLineStyles, anDisplaySettingDecimalPlaces)
        Call InitializeParameters(asParmNames.Length, asParmNames, aenuParamTypes, afParmDefaults)
        Call InitializeParameterDisplaySettings(afParmMin, afParmMax, Nothing, Nothing, Nothing, Nothing)
        Call InitializeOptimization(afStep, afMin, afMax, abOptimization)

    End Sub

    ''' <summary>
    ''' Returns the number of records needed before this system can begin processing.
    ''' </summary>
    ''' <param name="afMaxParm"></param>
    ''' <returns>The number of records.</returns>
    '''	<remarks>
    ''' </remarks>
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer

        ' Warm-up is the larger of the EMA length and the RSI length plus the sum window. The
        ' defaults give max(5, 2 + 2) = 5.
        If mnPeriodsEMA > mnPeriodsCumRSI + mnPeriodsCumRSIAvg Then
            Return mnPeriodsEMA
        Else
            Return mnPeriodsCumRSI + mnPeriodsCumRSIAvg
        End If
    End Function
    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)

        Call RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)

    End Sub
    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)

        ' Plotting covers every record in the data, not a requested range.
        Call RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)
    End Sub


    'Process the data passed: event occurs for each time period
    ''' <summary>
    ''' Evaluates price data passed to it and creates trading position signals.
    ''' </summary>
    ''' <param name="lStartRec">The starting record on which to begin the signal creating process.</param>
    ''' <param name="lEndRec">The last record to perform the signal creating process on.</param>
    ''' <param name="oDP">The data structure containing the price data and symbol information</param>
    ''' <param name="oSignals">The data structure that holds the generated signals.</param>
    ''' <remarks>
    ''' </remarks>
    Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean)
        Dim lNumRec As Integer, lCurRec As Integer

        Dim afCumRSI() As Single, afClose() As Single, afEMA() As Single

        lNumRec = lEndRec - lStartRec + 1

        'check for good data before executing system code
        If lNumRec <= 0 Or mnPeriodsCumRSI < 1 Or mnPeriodsCumRSIAvg < 1 Or mnPeriodsEMA < 1 Then Exit Sub   'invalid range or invalid parameter

        If lEndRec < 0 Then Exit Sub
        If lStartRec < 0 Then Exit Sub
        If lStartRec > lEndRec Then Exit Sub

        afClose = oDP.ArrClose

        ' Both indicators are computed from record 0 to lEndRec, so history before lStartRec
        ' smooths them.
        If Not oIndicators.indExpMovAvg(0, lStartRec + lNumRec, afClose, mnPeriodsEMA, afEMA) Then Exit Sub
        If Not indCumRSI(oIndicators, 0, lStartRec + lNumRec, afClose, mnPeriodsCumRSI, mnPeriodsCumRSIAvg, afCumRSI) Then Exit Sub

        ' Skips the warm-up records after lStartRec. With the defaults, the first tested record is
        ' lStartRec + 4.
        For lCurRec = lStartRec + Me.WarmupPeriod(Me.ArrParameterValue) - 1 To lEndRec
            ' Goes long when the summed RSI is below 15 and the close is under its EMA. With two
            ' periods, RSI values of 6 and 8 sum to 14 and qualify.
            If afCumRSI(lCurRec) < 15 And afClose(lCurRec) < afEMA(lCurRec) Then Call oSignals.AddSignalToPlot(enuSignals.enuSignalsLong, lCurRec, afClose(lCurRec), enuPCDChartZone.enuChartZonePricePlot)


        Next

        If bPlot Then

        End If

    End Sub

    ''' <summary>
    ''' Fills afCumRSI with the sum of the last nPeriodsCum RSI values, found as their simple
    ''' average times nPeriodsCum. Returns False on a bad range or if the average fails.
    ''' </summary>
    Private Shared Function indCumRSI(ByVal oIndicators As CIndicatorLibBase, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal afClose() As Single, ByVal nPeriods As Integer, ByVal nPeriodsCum As Integer, ByRef afCumRSI() As Single) As Boolean

        Dim afRSI() As Single
        Dim lCurRec As Integer

        Dim fChange As Single, fGain As Single, fLoss As Single
        Dim fAvgGain As Single, fAvgLoss As Single, fRS As Single

        'Check params before execution
        If nNumRec <= 0 Then Return False
        If nStartRec + nNumRec - 1 < 0 Then Return False
        If nStartRec + nNumRec > afClose.Length Then Return False
        ' At least nPeriods price changes must exist before the last record.
        If nPeriods > nStartRec + nNumRec - 1 Or nPeriods <= 0 Then Return False

        ReDim afRSI(nStartRec + nNumRec - 1)
        ReDim afCumRSI(nStartRec + nNumRec - 1)

        ' The loop starts at record 1 whatever nStartRec is, so the RSI depends on the full
        ' history. Record 0 stays 0.
        For lCurRec = 1 To nStartRec + nNumRec - 1
            fChange = CSng(afClose(lCurRec) - afClose(lCurRec - 1))

            fGain = CSng(IIf(fChange > 0, fChange, 0))
            fLoss = CSng(IIf(fChange < 0, -fChange, 0))
            ' Smoothing uses weight 1/nPeriods. With 2 periods, a previous average loss of 1 and a
            ' new loss of 3 give (1*1 + 3) / 2 = 2.
            fAvgGain = (fAvgGain * (nPeriods - 1) + fGain) / nPeriods
            fAvgLoss = (fAvgLoss * (nPeriods - 1) + fLoss) / nPeriods

            ' When the average loss is zero, the previous ratio is kept, which avoids division by
            ' zero. Before any loss it is 0.
            If fAvgLoss <> 0 Then
                fRS = fAvgGain / fAvgLoss
            End If

            afRSI(lCurRec) = 100 - (100 / (1 + fRS))
        Next

        ' The zero at record 0 of afRSI is part of the averaged series.
        If Not oIndicators.indSimpleMovAvg(0, nStartRec + nNumRec, afRSI, nPeriodsCum, afCumRSI) Then Return False

        For lCurRec = 0 To nStartRec + nNumRec - 1
            ' Average times window gives the sum, so an average of 7 over 2 periods becomes 14.
            ' The range becomes 0 to 100 * nPeriodsCum.
            afCumRSI(lCurRec) *= nPeriodsCum

        Next
        Return True

    End Function
End Class
