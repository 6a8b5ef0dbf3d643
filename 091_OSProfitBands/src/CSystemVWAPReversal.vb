' Defines a trading system that raises a long signal when a bar trades below one chosen VWAP band
' from CVWAPBandsIndicator and closes back above it, and a short signal for the mirror case at the
' upper band. The constructor registers seven parameters with the base class, along with their
' list controls, ranges and optimization steps, plus seven plotted series. CreateSignals and
' CreatePlot both call RunSignals. RunSignals reads settings from mafParamValue by position, so
' the order of asNames sets the index used for each one. The Use Band parameter picks the center,
' inner or outer pair, both for signals and for what is drawn.
Imports System.Drawing
Imports EldeLin
Imports OSUtility

Public Class CSystemVWAPReversal
    Inherits CSystemBase

    ''' <summary>
    ''' Every array below is positional: entry n of the names, types, defaults, limits and
    ''' optimization arrays all describe parameter n. They must therefore keep the same length and
    ''' order.
    ''' </summary>
    Public Sub New()
        Dim sDescription As String
        Dim sDisplayNames() As String
        Dim anColors() As System.Drawing.Color
        Dim anLineStyles() As enuLineStyle
        Dim asLineWidths() As Short

        Dim anDisplay() As Integer
        Dim aanListItemIDs()() As Integer
        Dim aasListData(3)() As String

        Dim aenParamType() As enuParamType
        Dim asNames() As String

        Dim afMin() As Single
        Dim afMax() As Single
        Dim afOptMin() As Single
        Dim afOptMax() As Single
        Dim afOptInc() As Single
        Dim afValue() As Single

        Dim abNoOptimization() As Boolean
        Dim abHideParams() As Boolean

        sDescription = "Uses the VWAP Bands indicator to fire reversal signals at each standard deviation band."

        'Indicate what type of control/list is associated with the group
        anDisplay = {4, 0, 3, 3}

        'Indicate which items contain the data for the control.
        'NOTE - Do not create extra groups for these. The number of items in the groups should match the number of items 
        '       for each of the controls that correspond to the required parameters
        aanListItemIDs = New Integer()() {New Integer() {1, 2, 3, 4}, New Integer() {0, 0, 0}, New Integer() {1, 2, 3}, New Integer() {1, 2, 3}}

        'Provide the data for the combo boxes
        'NOTE - Do not create extra groups for these. The number of entries should match the number of entries 
        '       for each of the controls that correspond to the required parameters
        aasListData(0) = New String(3) {"1 - Daily", "2 - Weekly", "3 - Monthly", "4 - Quarterly"}
        aasListData(1) = New String(2) {"", "", ""}
        aasListData(2) = New String(2) {"1. ABS(VWAP - Close)", "2. VWAP - Close", "3. Close"}
        ' Group 3 serves Use Band, whose value 1, 2 or 3 RunSignals maps to the center, inner and
        ' outer band pair.
        aasListData(3) = New String(2) {"1 - First", "2 - Second", "3 - Third"}

        'Name the results
        sDisplayNames = {"VWAP Indicator", "Low1", "Low2", "Low3", "High1", "High2", "High3"}

        'Colors of the lines for each series
        anColors = {Color.Blue, Color.Green, Color.Green, Color.Green, Color.Red, Color.Red, Color.Red}

        'Line styles for each series
        anLineStyles = {enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid}

        'How thick should the lines be for each series 
        asLineWidths = {1, 1, 1, 1, 1, 1, 1}

        'Initialize the system and set the long and short descriptions
        InitializeSystem(enuSystemClass.enuSystemClassMovingAverage)
        InitializeDescription("VWAP Reversal", "VWAP-R", sDescription)

        'Initialize the information needed to describe the results
        InitializeDisplaySettings(sDisplayNames.Length, sDisplayNames, anColors, anLineStyles, Nothing)

        'Name the parameters and provide their attributes
        asNames = {"Boundary", "Boundary Periods", "Method", "Use Band", "Periods", "Deviations (Bands)", "Plot Bands"}
        aenParamType = {enuParamType.enuParamTypeEnum, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeEnum, enuParamType.enuParamTypeEnum, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeBoolean}
        ' Defaults by index: Boundary 1, Boundary Periods 1, Method 1, Use Band 2 (inner), Periods
        ' 100, Deviations 1, Plot Bands on. Because Use Band sits at index 3, Periods is read from
        ' index 4.
        afValue = {1.0F, 1.0F, 1.0F, 2.0F, 100.0F, 1.0F, 1.0F}
        InitializeParameters(asNames.Length, asNames, aenParamType, afValue)   'Initialize the params

        'Provide the parameter attributes
        afMin = {1.0F, 1.0F, 1.0F, 1.0F, 1.0F, 0.0F, 0.0F}
        ' Use Band is limited to 1..3, matching the three branches in RunSignals. Plot Bands runs
        ' from 0 to 1, so it can be switched off.
        afMax = {3.0F, 100.0F, 3.0F, 3.0F, 300.0F, 3.0F, 1.0F}
        afOptMin = {1.0F, 1.0F, 1.0F, 1.0F, 1.0F, 0.0F, 0.0F}
        afOptMax = {3.0F, 100.0F, 3.0F, 3.0F, 300.0F, 3.0F, 1.0F}
        afOptInc = {1.0F, 1.0F, 1.0F, 1.0F, 25.0F, 0.1F, 1.0F}
        ' Periods alone is left out of optimization.
        abNoOptimization = {False, False, False, False, True, False, False}
        abHideParams = {False, False, False, False, False, False, False}

        InitializeParameterDisplaySettings(afMin, afMax, abHideParams, anDisplay, aanListItemIDs, aasListData)
        InitializeOptimization(afOptMin, afOptMax, afOptInc, abNoOptimization)
    End Sub

    'For signals, provide the number of bars needed to warmup the indicators
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        ' Only Periods feeds a lookback here, so the default warmup is 100 bars.
        Return CInt(mafParamValue(4))
    End Function

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
        RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)
    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
        ' Covers all records and draws; CreateSignals covers only the requested range and never
        ' draws.
        RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)
    End Sub

    ''' <summary>
    ''' Results are indexed by absolute record number across nStartRec..nEndRec.
    ''' </summary>
    Private Sub RunSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As IOTSignals, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As IOTSystemPlot, ByVal bPlot As Boolean)
        Dim afVWAP() As Single = Nothing
        Dim afUpperOuter() As Single = Nothing, afUpperInner() As Single = Nothing, afUpperCenter() As Single = Nothing
        Dim afLowerCenter() As Single = Nothing, afLowerInner() As Single = Nothing, afLowerOuter() As Single = Nothing
        Dim anPoints() As Integer = Nothing
        ' Read once, so the signal loop and the plot pick the same band pair.
        Dim nBand As Integer = CInt(mafParamValue(3))
        Dim ePeriodicity As enuPeriodicity
        Dim i As Integer
        Dim bError As Boolean

        ' Boundary is shifted up by one to form the enuPeriodicity, so the default of 1 passes 2.
        ePeriodicity = CInt(mafParamValue(0) + 1)
        ' The band arrays start as Nothing and are indexed below, so a True return must leave them
        ' filled. A False return ends the run with no signals and no plot.
        bError = Not CVWAPBandsIndicator.indVWAPBands(oDP, oIndicators, nStartRec, nEndRec - nStartRec + 1, ePeriodicity, CInt(mafParamValue(1)), CInt(mafParamValue(2)), CInt(mafParamValue(4)), mafParamValue(5), oDP.ArrDate, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, oDP.ArrVolume, afLowerOuter, afLowerInner, afLowerCenter, afVWAP, afUpperCenter, afUpperInner, afUpperOuter, anPoints)
        If bError Then
            Return
        End If

        ' Starts one record after nStartRec, so the first record of the range never gets a signal.
        ' Long is tested before short, so a bar that meets both tests gets only the long signal.
        For i = nStartRec + 1 To nEndRec
            If nBand = 1 Then
                ' A bar whose low is under the band but whose close is above it is a long; for
                ' example low 97, band 98, close 99. A value exactly equal to the band fails
                ' either strict test.
                If oDP.Low(i) < afLowerCenter(i) AndAlso oDP.Close(i) > afLowerCenter(i) Then
                    oSignals.AddSignal(enuSignals.enuSignalsLong, i)
                ElseIf oDP.High(i) > afUpperCenter(i) AndAlso oDP.Close(i) < afUpperCenter(i) Then
                    oSignals.AddSignal(enuSignals.enuSignalsShort, i)
                End If
            ElseIf nBand = 2 Then
                If oDP.Low(i) < afLowerInner(i) AndAlso oDP.Close(i) > afLowerInner(i) Then
                    oSignals.AddSignal(enuSignals.enuSignalsLong, i)
                ElseIf oDP.High(i) > afUpperInner(i) AndAlso oDP.Close(i) < afUpperInner(i) Then
                    oSignals.AddSignal(enuSignals.enuSignalsShort, i)
                End If
            ElseIf nBand = 3 Then
                If oDP.Low(i) < afLowerOuter(i) AndAlso oDP.Close(i) > afLowerOuter(i) Then
                    oSignals.AddSignal(enuSignals.enuSignalsLong, i)
                ElseIf oDP.High(i) > afUpperOuter(i) AndAlso oDP.Close(i) < afUpperOuter(i) Then
                    oSignals.AddSignal(enuSignals.enuSignalsShort, i)
                End If
            Else
                ' Any other Use Band value trips the debug assertion and stops the loop with no
                ' signals added.
                Debug.Assert(False)
                Exit For
            End If
        Next i

        ' The VWAP line (slot 0) is always drawn. With Plot Bands nonzero, only the chosen pair is
        ' added: the lower band in slot 1, 2 or 3 and the upper band in slot 4, 5 or 6, by band.
        If bPlot Then
            CVWAPIndicator.PlotBand(oPlot, oDP.Periodicity, ePeriodicity, oDP.NumRec, afVWAP, anPoints, manLineColor(0), manLineStyle(0), manLineWidth(0))
            If mafParamValue(6) Then
                If nBand = 1 Then
                    CVWAPIndicator.PlotBand(oPlot, oDP.Periodicity, ePeriodicity, oDP.NumRec, afLowerCenter, anPoints, manLineColor(1), manLineStyle(1), manLineWidth(1))
                    CVWAPIndicator.PlotBand(oPlot, oDP.Periodicity, ePeriodicity, oDP.NumRec, afUpperCenter, anPoints, manLineColor(4), manLineStyle(4), manLineWidth(4))
                ElseIf nBand = 2 Then
                    CVWAPIndicator.PlotBand(oPlot, oDP.Periodicity, ePeriodicity, oDP.NumRec, afLowerInner, anPoints, manLineColor(2), manLineStyle(2), manLineWidth(2))
                    CVWAPIndicator.PlotBand(oPlot, oDP.Periodicity, ePeriodicity, oDP.NumRec, afUpperInner, anPoints, manLineColor(5), manLineStyle(5), manLineWidth(5))
                ElseIf nBand = 3 Then
                    CVWAPIndicator.PlotBand(oPlot, oDP.Periodicity, ePeriodicity, oDP.NumRec, afLowerOuter, anPoints, manLineColor(3), manLineStyle(3), manLineWidth(3))
                    CVWAPIndicator.PlotBand(oPlot, oDP.Periodicity, ePeriodicity, oDP.NumRec, afUpperOuter, anPoints, manLineColor(6), manLineStyle(6), manLineWidth(6))
                Else
                    Debug.Assert(False)
                End If
            End If
        End If
    End Sub

End Class
