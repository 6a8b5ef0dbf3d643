' Generates long and short signals when price breaks out of adaptive Bollinger-style bands and
' comes back inside, and can draw the bands on the price chart. RunSignals gets an adaptive EMA of
' the close and an adaptive deviation around it from CAdaptiveIndicatorLib. GenerateSignalsBOLC
' then sets the upper and lower bands at the EMA plus or minus Deviations times that deviation and
' scans them for re-entries. Single.MinValue marks records where a band has no value.
Imports System.Drawing
Imports EldeLin

Public Class CSystemAdaptBOLC
    Inherits EldeLin.CSystemBase
    
    ''' <summary>
    ''' Only Deviations can be optimized, from 1 to 3 in steps of 0.5.
    ''' </summary>
    Public Sub New()

        ' Description of the Bollinger Band Crossover system parameters:
        '         0* - Minimum Periods for Expontential Moving Average (Default = 6, Cannot Optimize)
        '         1* - Maximum Periods for Expontential Moving Average (Default = 50, Cannot Optimize)
        '         2 - Standard Deviations from MA (Default = 2, Can Optimize)

        Dim acolLineColors() As Color = {Color.DarkGray, Color.Green, Color.Green}
        Dim aeLineStyles() As enuLineStyle = {enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid, _
                                                enuLineStyle.enuLineStyleSolid}
        Dim aeParamTypes() As enuParamType = {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat}
        Dim asParamNames() As String = {"Min Periods", "Max Periods", "Deviations"}
        Dim afParamDefaultValue() As Single = {6, 50, 2}
        Dim afOptParamMinValue() As Single = {5, 10, 1}
        Dim afOptParamMaxValue() As Single = {21, 100, 3}
        Dim afOptParamStepValue() As Single = {4, 8, 0.5}
        Dim abCanOptimize() As Boolean = {False, False, True}

        Dim sDescription As String = EldeLin.modLocalize.TL("Adaptive Bollinger Bands are formed by two lines drawn one standard deviation of price above and below the adaptive exponential moving average of the close. The bands expand and contract as volatility increases and decreases.  The Adaptive Bollinger Band Crossover system generates buy and sell signals when price moves outside the bands, then closes within them.")

        MyBase.InitializeSystem(enuSystemClass.enuSystemClassMovingAverage)
        MyBase.InitializeDescription("Adaptive Bollinger Band Crossover", "ABOL-C", sDescription)
        MyBase.InitializeDisplaySettings(3, Nothing, acolLineColors, aeLineStyles)
        MyBase.InitializeParameters(asParamNames.Length, asParamNames, aeParamTypes, afParamDefaultValue)
        MyBase.InitializeOptimization(afOptParamMinValue, afOptParamMaxValue, afOptParamStepValue, abCanOptimize)
    End Sub

    ''' <summary>
    ''' Warmup equals the largest Max Periods being tested, in line with RunSignals, which needs at
    ''' least Max Periods records.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        Return CInt(afMaxParm(1))
    End Function

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As EldeLin.CNSDPBase, _
        ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase)

        RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)

    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, _
                ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase)

        RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)

    End Sub

    ''' <summary>
    ''' oPlot is used only when bPlot is True, so CreateSignals can pass Nothing.
    ''' </summary>
    Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As EldeLin.CNSDPBase, _
            ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, _
            ByVal oPlot As EldeLin.CSystemPlotBase, ByVal bPlot As Boolean)

        ' create the price indicator
        Dim afExpMovAvg() As Single
        Dim afMovADev() As Single
        Dim afUpperBand() As Single
        Dim afLowerBand() As Single
        Dim fDeviations As Single
        Dim lStartPointU As Integer
        Dim lStartPointD As Integer
        Dim nRec As Integer

        ' parameter data
        Dim lPeriodMin As Integer = CInt(mafParamValue(0))
        Dim lPeriodMax As Integer = CInt(mafParamValue(1))
        fDeviations = mafParamValue(2)

        ' Exit if too little price data or at end of market data
        nRec = lEndRec - lStartRec + 1
        ' Fewer records than Max Periods, or a Max Periods below 1, produces no signals and no
        ' plot.
        If nRec <= 0 Or nRec < lPeriodMax Or lPeriodMax < 1 Then Exit Sub

        ' Create Exponential Moving Average
        Dim oAIL As New CAdaptiveIndicatorLib
        ' The deviation is measured around the EMA computed here, so the two calls must stay in
        ' this order; a failure in either one ends the run.
        If Not oAIL.indAdaptExpMovAvg(lStartRec, nRec, lPeriodMin, lPeriodMax, oDP.ArrClose, afExpMovAvg) Then Exit Sub
        ' Create Mean Average Deviation
        If Not oAIL.indAdaptDev(lStartRec, nRec, oDP.ArrClose, afExpMovAvg, lPeriodMin, lPeriodMax, afMovADev) Then Exit Sub
        oAIL = Nothing

        ' see if signals are traded by the system
        GenerateSignalsBOLC(lPeriodMax, lStartRec, lEndRec, fDeviations, oDP.ArrHigh, oDP.ArrLow, afExpMovAvg, _
                            afMovADev, afUpperBand, afLowerBand, oSignals)
        ' The bands hold values from Max Periods - 1 records after the start on.
        lStartPointU = lPeriodMax - 1
        lStartPointD = lPeriodMax - 1

        If bPlot Then
            ' The EMA line starts one record later than the bands.
            oPlot.PlotPriceIndicator(lStartRec + lPeriodMax, lEndRec, afExpMovAvg, manLineColor(0), _
                                manLineStyle(0), manLineWidth(0))
            oPlot.PlotPriceIndicator(lStartRec + lStartPointU, lEndRec, afUpperBand, manLineColor(1), _
                                manLineStyle(1), manLineWidth(1))
            oPlot.PlotPriceIndicator(lStartRec + lStartPointD, lEndRec, afLowerBand, manLineColor(2), _
                                manLineStyle(2), manLineWidth(2))
            oPlot.PlotVolumeSignals(CType(oSignals, EldeLin.CSignalsExBase))

        End If

    End Sub

    ''' <summary>
    ''' afDest1 is the EMA and afDest2 the deviation; afDest3 and afDest4 receive the upper and
    ''' lower bands. The bands are resized to lEndRec + 1 entries, so they are indexed by absolute
    ''' record number.
    ''' </summary>
    Private Shared Sub GenerateSignalsBOLC(ByVal lPeriods As Integer, ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
                                    ByVal fDeviations As Single, ByVal afHigh() As Single, ByVal afLow() As Single, _
                                    ByRef afDest1() As Single, ByRef afDest2() As Single, _
                                    ByRef afDest3() As Single, ByRef afDest4() As Single, _
                                    ByVal oSignals As EldeLin.CSignalsBase)

        Dim lRec As Integer
        Dim bBroadensUp As Boolean
        Dim bBroadensDown As Boolean

        ReDim afDest3(lEndRec)
        ReDim afDest4(lEndRec)

        ' create the bollinger bands
        For lRec = lStartRec To lEndRec
            ' Records before the first full window get the sentinel; records before lStartRec are
            ' left at zero.
            If lRec < lStartRec + lPeriods - 1 Then
                afDest3(lRec) = System.Single.MinValue
                afDest4(lRec) = System.Single.MinValue
            End If
        Next lRec

        For lRec = lStartRec + lPeriods - 1 To lEndRec
            ' A sentinel in either input is passed on to both bands.
            If afDest2(lRec) = System.Single.MinValue OrElse afDest1(lRec) = System.Single.MinValue Then
                afDest3(lRec) = System.Single.MinValue
                afDest4(lRec) = System.Single.MinValue
                Continue For
            End If
            ' Example: EMA 100, deviation 1.5 and Deviations 2 give bands at 103 and 97.
            afDest3(lRec) = afDest1(lRec) + fDeviations * afDest2(lRec)
            afDest4(lRec) = afDest1(lRec) - fDeviations * afDest2(lRec)
        Next


        '  find first bar with a valid bollinger band value
        For lRec = lStartRec + lPeriods To lEndRec
            ' If no record from lStartRec + lPeriods on has a valid lower band, lRec ends at
            ' lEndRec + 1 and the scan below does not run; otherwise the scan starts at the first
            ' valid record.
            If afDest4(lRec) <> System.Single.MinValue Then
                Exit For
            End If
        Next
        bBroadensUp = False
        bBroadensDown = False

        ' Starts from the lRec left by the search above.
        For lRec = lRec To lEndRec
            ' Each flag records a breakout on its side and stays set until price is back inside
            ' that band and the signal fires.
            If afHigh(lRec) > afDest3(lRec) Then
                bBroadensUp = True
            End If
            If afLow(lRec) < afDest4(lRec) Then
                bBroadensDown = True
            End If

            ' Long is tested first. On a bar that meets both conditions only the long fires, and
            ' the up flag stays pending. A breakout bar cannot trigger on itself because its low
            ' is still below the band. Example: a low of 96.5 against a band of 97 sets the flag;
            ' a next low of 97.4 against 97.2 signals long.
            If bBroadensDown AndAlso afLow(lRec) > afDest4(lRec) Then
                ' Markers are placed at the EMA value on the price chart.
                oSignals.AddSignalToPlot(EldeLin.enuSignals.enuSignalsLong, lRec, afDest1(lRec), EldeLin.enuPCDChartZone.enuChartZonePricePlot)
                bBroadensDown = False
            ElseIf bBroadensUp AndAlso afHigh(lRec) < afDest3(lRec) Then
                oSignals.AddSignalToPlot(EldeLin.enuSignals.enuSignalsShort, lRec, afDest1(lRec), EldeLin.enuPCDChartZone.enuChartZonePricePlot)
                bBroadensUp = False
            End If
        Next lRec

    End Sub
End Class
