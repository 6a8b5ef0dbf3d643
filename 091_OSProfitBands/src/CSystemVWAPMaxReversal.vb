' A trading system on CSystemBase that uses VWAP band values to issue a long signal when the close
' crosses back up through the Lower3 band, or a short when it crosses back down through the Upper3
' band. The constructor registers the description, seven plot lines and six parameters with the
' base class. CreateSignals and CreatePlot both go through RunSignals, which computes the bands
' for the requested records, scans them for crossings and, when plotting, draws the centre line
' and optionally the two bands used. Parameters are read from mafParamValue by position, so the
' order of strParamName fixes every index used below.
#Region "Namespaces"
Imports EldeLin
#End Region

Public Class CSystemVWAPMaxReversal

    Inherits CSystemBase

    Public Sub New()

        Dim strParamName() As String
        Dim alParamType() As enuParamType
        Dim adfParamDefault() As Single
        Dim adfParamMin() As Single
        Dim adfParamMax() As Single
        Dim adfParamIncrement() As Single
        Dim abNoOptimize() As Boolean
        Dim abHideParam() As Boolean

        Dim acLineColor() As System.Drawing.Color
        Dim aenuLineStyle() As enuLineStyle
        Dim aiLineWidth() As Short
        Dim aszPlotNames() As String

        Dim adfHRRParamMin() As Single
        Dim adfHRRParamMax() As Single

        Dim szDescription As String


        ' set some information about the system
        InitializeSystem(enuSystemClass.enuSystemClassMovingAverage)

        ' initialize system descriptions
        szDescription = "Uses the VWAP Bands indicator to fire bounce signals in the direction of short term trend."
        InitializeDescription("VWAP Max Reversal", "VWAP-MR", szDescription)

        ' initialize the plot characteristics
        aszPlotNames = {"VWAP Indicator", "Low1", "Low2", "Low3", _
                        "High1", "High2", "High3"}

        acLineColor = {System.Drawing.Color.Blue, System.Drawing.Color.Green, _
                       System.Drawing.Color.Green, System.Drawing.Color.Green, _
                       System.Drawing.Color.Red, System.Drawing.Color.Red, _
                       System.Drawing.Color.Red}
        aenuLineStyle = {enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid, _
                         enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid, _
                         enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid, _
                         enuLineStyle.enuLineStyleSolid}
        aiLineWidth = {1, 1, 1, 1, 1, 1, 1}

        InitializeDisplaySettings(aszPlotNames.Length, aszPlotNames, acLineColor, aenuLineStyle, Nothing)

        ' now initialize the parameters
        strParamName = {"Boundary", "Boundary Periods", _
                        "Method", "Periods", _
                        "Deviations (Bands)", "Plot Bands"}

        alParamType = {enuParamType.enuParamTypeEnum, enuParamType.enuParamTypeInteger, _
                       enuParamType.enuParamTypeEnum, enuParamType.enuParamTypeInteger, _
                       enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeBoolean}

        ' By position these give Boundary=0, Boundary Periods=1, Method=2, Periods=3, Deviations=4
        ' and Plot Bands=5, and each array below must keep that order and length.
        adfParamDefault = {1, 1, 1, 100, 1, 1}
        adfParamMax = {3, 100, 3, 300, 3, 1}
        adfParamMin = {1, 1, 1, 1, 0, 0}
        adfHRRParamMin = {1, 1, 1, 1, 0, 0}
        adfHRRParamMax = {3, 100, 3, 300, 3, 1}
        adfParamIncrement = {1, 1, 1, 25, 0.1, 1}
        ' Only Periods is excluded from optimization, so a sweep steps the other five parameters
        ' by their increments between the HRR limits.
        abNoOptimize = {False, False, False, True, False, False}
        abHideParam = {False, False, False, False, False, False}

        InitializeParameters(strParamName.Length, strParamName, alParamType, adfParamDefault)

        Dim aiComboColumn() As Integer = {4, 0, 3}
        Dim aiItemsToDisplay()() As Integer = {New Integer() {1, 2, 3, 4}, New Integer() {0, 0, 0}, New Integer() {1, 2, 3}}

        Dim astrEntries()() As String = {New String() {"1 - Daily", "2 - Weekly", "3 - Monthly", "4 - Quarterly"}, _
                                         New String() {"", "", ""}, _
                                         New String() {"1. ABS(VWAP - Close)", "2. VWAP - Close", "3. Close"}}


        InitializeParameterDisplaySettings(adfParamMin, adfParamMax, abHideParam, aiComboColumn, aiItemsToDisplay, astrEntries)
        InitializeOptimization(adfHRRParamMin, adfHRRParamMax, adfParamIncrement, abNoOptimize)

    End Sub

    ''' <summary>
    ''' The warmup is the Periods setting (100 by default), converted from Single to Integer on
    ''' return.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer

        Return mafParamValue(3)

    End Function

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
        RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)
    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
        ' Plotting always covers every record from 0 to NumRec-1, whereas CreateSignals covers
        ' only the range it is given.
        RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)
    End Sub

    Private Sub RunSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, _
                           ByVal oSignals As IOTSignals, ByVal oIndicators As CIndicatorLibBase, _
                           ByVal oPlot As IOTSystemPlot, ByVal bPlot As Boolean)

        Dim afProfitBand() As Single = Nothing
        Dim afUpper1(), afUpper2(), afUpper3() As Single
        Dim afLower1(), afLower2(), afLower3() As Single
        Dim bError As Boolean

        Dim enuBPType As enuPeriodicity
        Dim I As Integer
        Dim aiShift() As Integer

        ' The Boundary parameter is shifted up by one before being used as a periodicity, so a
        ' Boundary of 1 gives the enum value 2.
        enuBPType = mafParamValue(0) + 1

        ' The record count is inclusive, so records 10 to 19 give 10. The seven band arrays and
        ' aiShift passed here are the ones read afterwards, and the indicator's result is inverted
        ' so that True means failure.
        bError = Not CVWAPBandsIndicator.indVWAPBands(oDP, oIndicators, nStartRec, nEndRec - nStartRec + 1, enuBPType, mafParamValue(1), mafParamValue(2), _
                                                    mafParamValue(3), mafParamValue(4), oDP.ArrDate(), _
                                                    oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, oDP.ArrVolume, _
                                                    afLower3, afLower2, afLower1, afProfitBand, _
                                                    afUpper1, afUpper2, afUpper3, aiShift)

        ' On failure, nothing is signalled or plotted.
        If bError Then Return
        ' The loop starts one record after nStartRec because each test compares the previous close
        ' with the current one. The band arrays are indexed by absolute record number.
        For I = nStartRec + 1 To nEndRec
            ' If Lower3 is 100, a close of 99 followed by 101 gives a long on the second record.
            ' Both comparisons are strict, so a close exactly on the band starts no crossing.
            If oDP.Close(I - 1) < afLower3(I) AndAlso oDP.Close(I) > afLower3(I) Then
                oSignals.AddSignal(enuSignals.enuSignalsLong, I)
            ElseIf oDP.Close(I - 1) > afUpper3(I) AndAlso oDP.Close(I) < afUpper3(I) Then
                oSignals.AddSignal(enuSignals.enuSignalsShort, I)
            End If
        Next I

        If bPlot Then
            ' The centre line uses style slot 0, and the bands use slots 3 and 6 (Low3 and High3).
            ' Slots 1, 2, 4 and 5 are configured but never drawn.
            CVWAPIndicator.PlotBand(oPlot, oDP.Periodicity, enuBPType, oDP.NumRec, afProfitBand, aiShift, manLineColor(0), manLineStyle(0), manLineWidth(0))
            ' Any nonzero Plot Bands value (index 5) adds the two bands that trigger signals.
            If mafParamValue(5) <> 0 Then
                CVWAPIndicator.PlotBand(oPlot, oDP.Periodicity, enuBPType, oDP.NumRec, afLower3, aiShift, manLineColor(3), manLineStyle(3), manLineWidth(3))
                CVWAPIndicator.PlotBand(oPlot, oDP.Periodicity, enuBPType, oDP.NumRec, afUpper3, aiShift, manLineColor(6), manLineStyle(6), manLineWidth(6))
            End If
        End If


    End Sub

End Class
