Imports EldeLin

''' <summary>
''' Provides information about this system as well as the methods for
''' defining, and generating signals.
''' </summary>
''' <remarks>
''' </remarks>
Public Class CSystemT3S2
    Inherits CSystemBase
    'User globals

#Region "Initialize Default Setting Values"

    ''' <summary>
    ''' RSI length. It is not a user parameter because the constructor registers no parameters.
    ''' </summary>
    Private mnPeriods As Integer = 2

#End Region

    Public Sub New()
        Dim sDescription As String



        Dim abOptimization() As Boolean, asParmNames() As String
        Dim afMax() As Single, afStep() As Single, afMin() As Single, afParmDefaults() As Single
        Dim afParmMin() As Single, afParmMax() As Single
        Dim acolColors() As System.Drawing.Color, aOSLineStyles() As enuLineStyle, asLineDescriptions() As String
        Dim aenuParamTypes() As enuParamType, anDisplaySettingDecimalPlaces() As Short


        sDescription = "System generates T3S2 signals"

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
        Call InitializeDescription("T3 S2", "T3S2", sDescription)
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

        ' The signal test reads RSI up to three records before the current one, so the default of
        ' 2 gives 5.
        Return mnPeriods + 3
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

        Dim afRSI() As Single, afClose() As Single

        ' The range is inclusive, so records 10 to 14 give 5.
        lNumRec = lEndRec - lStartRec + 1

        'check for good data before executing system code
        If lNumRec <= 0 Or mnPeriods < 1 Then Exit Sub    'invalid range or invalid parameter

        If lEndRec < 0 Then Exit Sub
        If lStartRec < 0 Then Exit Sub
        If lStartRec > lEndRec Then Exit Sub

        afClose = oDP.ArrClose

        ' RSI is filled from record 1 up to lEndRec, so values before lStartRec are available for
        ' the look-back.
        If Not indStdRSI(lStartRec, lNumRec, afClose, mnPeriods, afRSI) Then Exit Sub

        For lCurRec = lStartRec + mnPeriods - 1 To lEndRec
            ' A long signal needs three straight RSI drops, RSI below 60 three records back, and a
            ' cross below 10 on this record. The previous value must still be at least 10, so a
            ' run of low readings signals only once.
            If afRSI(lCurRec) < afRSI(lCurRec - 1) AndAlso _
                afRSI(lCurRec - 1) < afRSI(lCurRec - 2) AndAlso _
                afRSI(lCurRec - 2) < afRSI(lCurRec - 3) AndAlso _
                afRSI(lCurRec - 3) < 60 AndAlso _
                afRSI(lCurRec) < 10 AndAlso afRSI(lCurRec - 1) >= 10 Then

                ' The signal is placed at this record's close in the price zone.
                Call oSignals.AddSignalToPlot(enuSignals.enuSignalsLong, lCurRec, afClose(lCurRec), enuPCDChartZone.enuChartZonePricePlot)
            End If
        Next

        If bPlot Then

        End If

    End Sub

    ''' <summary>
    ''' Computes a smoothed RSI over the closes from record 0 to nStartRec + nNumRec - 1. Record 0
    ''' has no prior close and stays 0. On a bad range it returns False and leaves the output unset.
    ''' </summary>
    Private Shared Function indStdRSI(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal afClose() As Single, ByVal nPeriods As Integer, ByRef afStdRSI() As Single) As Boolean

        Dim lCurRec As Integer

        Dim fChange As Single, fGain As Single, fLoss As Single
        Dim fAvgGain As Single, fAvgLoss As Single, fRS As Single

        'Check params before execution
        If nNumRec <= 0 Then Return False
        If nStartRec + nNumRec - 1 < 0 Then Return False
        ' The last record must be inside the close array.
        If nStartRec + nNumRec > afClose.Length Then Return False
        ' At least nPeriods price changes must exist before the last record.
        If nPeriods > nStartRec + nNumRec - 1 Or nPeriods <= 0 Then Return False

        ReDim afStdRSI(nStartRec + nNumRec - 1)

        ' The loop starts at record 1 whatever nStartRec is, so each value depends on the full
        ' history and not on the requested range.
        For lCurRec = 1 To nStartRec + nNumRec - 1
            fChange = afClose(lCurRec) - afClose(lCurRec - 1)

            fGain = CSng(IIf(fChange > 0, fChange, 0))
            fLoss = CSng(IIf(fChange < 0, -fChange, 0))
            ' Smoothing uses weight 1/nPeriods. With 2 periods, a previous average gain of 1 and a
            ' new gain of 3 give (1*1 + 3) / 2 = 2.
            fAvgGain = (fAvgGain * (nPeriods - 1) + fGain) / nPeriods
            fAvgLoss = (fAvgLoss * (nPeriods - 1) + fLoss) / nPeriods

            ' When the average loss is zero, the previous ratio is kept, which avoids division by
            ' zero. Before any loss it is 0.
            If fAvgLoss <> 0 Then
                fRS = fAvgGain / fAvgLoss
            End If

            ' Maps the ratio to 0..100. An average gain of 2 and loss of 0.5 give RS 4 and RSI 100
            ' - 100/5 = 80.
            afStdRSI(lCurRec) = 100 - (100 / (1 + fRS))
        Next

        Return True

    End Function
End Class
