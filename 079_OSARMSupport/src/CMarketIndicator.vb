' Builds a 0 to 100 market timing oscillator by passing eight price-derived inputs for each bar
' into a CMatrix set up from embedded coefficient, grid and output-mapping tables. Plot calls
' GetEntryFilterData and then draws the long array between fixed bounds of 0 and 100.
' GetEntryFilterData first gets lowest-low, highest-high, RSI, CCI and forecast oscillator series
' from the indicator library. It then scores each bar that passes its guards and writes the
' inverted, clamped score into both output arrays. The matrix is rebuilt on every call, so no
' state carries from one call to the next.
Imports System.Drawing

Imports EldeLin
Imports OSConsensusMatrixSolver

Public Class CMarketIndicator
    Inherits CIndicatorBase

    'Constructor
    Public Sub New()
        Dim sDescription As String = "Market Timing Indicator"
        Dim arrDisplayNames() As String = {"Market Timing"}

        Dim arrLineColors() As Color = {Color.Blue}
        Dim arrLineStyles() As enuLineStyle = {enuLineStyle.enuLineStyleSolid}
        Dim arrLineWidth() As Int16 = {1}

        ' arrDisplayNames.Length (1) sets the line count, so the color, style and width arrays
        ' each hold exactly one matching entry.
        MyBase.InitializeIndicator(enuIndicatorType.enuIndicatorTypeOscillator)
        MyBase.InitializeDescription(sDescription, "MTI", sDescription)
        MyBase.InitializeDisplaySettings(arrDisplayNames.Length, arrDisplayNames, arrLineColors, arrLineStyles, arrLineWidth)
    End Sub

    'Valid Parameters
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        ' The constructor declares no parameters, so there is nothing to check.
        Return True
    End Function

    'Plot
    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
        Dim bSeperateArrays As Boolean
        Dim afData(oDP.NumRec - 1), afShortData(oDP.NumRec - 1), afTopIndicator(oDP.NumRec - 1), afBottomIndicator(oDP.NumRec - 1) As Single

        If GetEntryFilterData(oDP, oIndicators, afData, afShortData, bSeperateArrays) = False Then Return

        ' These constant bound series fix the scale to 0..100. Every value GetEntryFilterData
        ' writes falls in that range: skipped bars stay 0, and scored bars are clamped before
        ' inversion.
        For nRec As Integer = 0 To oDP.NumRec - 1
            afTopIndicator(nRec) = 0
            afBottomIndicator(nRec) = 100
        Next

        oPlot.PlotFullScaleAuto(afTopIndicator, afBottomIndicator)

        oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afData, ArrLineColor(0), ArrLineStyle(0), ArrLineWidth(0), afTopIndicator, afBottomIndicator)
    End Sub 'Plot

    'Optimized Entry Signal
    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        ' Eight structures, one for each row of aaAnalogStructures and aaGridData and each slot of
        ' afInputIndicator.
        Dim nTotalAnalogStructures As Integer = 8
        Dim nTotalDaysForTest As Integer = oDP.NumRec
        Dim fTempScore, fFinalScore As Single
        Dim afCCI_14, afCCI_28, afFOSC_14_3, afForecast_14, afRSI_28 As Single()
        Dim afHH_5, afClose, afLL_5, afHigh, afLow As Single()
        Dim bTrendUp As Boolean
        Dim nRec, nStruct, n, nExpression As Integer

        afClose = oDP.ArrClose()
        afLow = oDP.ArrLow()
        afHigh = oDP.ArrHigh()

        Dim oMatrix As New CMatrix
        Dim afInputIndicator(nTotalAnalogStructures - 1) As Single
        Dim abShowTrade(nTotalAnalogStructures - 1) As Boolean

        Dim aaAnalogStructures(,) As Single
        Dim aaGridData As Single(,), aaBinData As Integer()
        Dim afMapping As Single()

        'NOTE: Analog Structure format
        aaAnalogStructures = New Single(,) { _
            {0.7935564, -0.05889709, 0.685809, 0.05701638, 0.3431582, 0.3837809, -0.1436638, -0.1036473, -0.09293191, 0.01983061}, _
            {0.8138998, 0.804868, 0.8026255, -0.1419727, 0.747907, -0.1347303, -0.1484443, 0.3628368, -0.1042264, 0.4058361}, _
            {0.8052261, 0.7210492, 0.03313589, 0.8066458, 0.7744941, -0.1086249, -0.150689, -0.05343249, -0.1497241, -0.1390091}, _
            {0.03162294, 0.7873225, 0.7737982, -0.155553, 0.03332206, -0.1359539, 0.01680605, 0.4570698, -0.1231116, 0.7838266}, _
            {0.8050982, 0.7979046, 0.7968884, 0.8165172, -0.1477636, 0.764264, 0.7955173, -0.0920353, -0.109152, -0.1438345}, _
            {0.8070485, 0.3518265, -0.1224474, 0.8024273, 0.3385389, -0.02945151, -0.1353302, -0.1429556, -0.1400999, 0.8082985}, _
            {0.7900951, 0.8154376, -0.1010897, 0.4545998, -0.1284423, -0.1558694, -0.106243, 0.08902727, 0.8035062, -0.141376}, _
            {0.8072966, 0.7825941, 0.3237031, 0.1866347, 0.1582296, -0.1486785, -0.1503229, -0.1493671, -0.1502376, -0.121577} _
        }

        aaGridData = New Single(,) {{0.9839849, 0.9913257, 0.9951516, 0.9982182, 1.001, 1.003734, 1.00664, 1.010403, 1.01615}, _
                                    {0.9761327, 0.9864274, 0.9930962, 0.9983428, 1.002671, 1.007043, 1.011558, 1.016782, 1.025752}, _
                                    {0.09707997, 0.233242, 0.3547903, 0.4812651, 0.6214424, 0.735014, 0.8310955, 0.9055023, 0.9734014}, _
                                    {39.47427, 44.19594, 47.68388, 50.58823, 53.60634, 56.65902, 60.07364, 63.68495, 68.51382}, _
                                    {-128.7819, -83.61584, -42.99974, -1.854545, 36.49612, 66.11611, 89.88721, 113.6345, 142.7733}, _
                                    {-130.3652, -79.48086, -36.70424, 8.018982, 45.63736, 73.80646, 96.6611, 120.5449, 150.45}, _
                                    {0.06438769, 0.1771342, 0.301416, 0.425321, 0.567593, 0.7112246, 0.8273767, 0.9244358, 0.995931}, _
                                    {-1.820803, -1.097178, -0.6728915, -0.3202168, -0.0258508, 0.3032148, 0.6466949, 1.094956, 1.771887}}

        afMapping = New Single(0 To 100) {-0.1590222, -0.149231, -0.1394399, -0.1296488, -0.1198577, -0.1100666, -0.1002755, -0.09048435, -0.08069323, -0.07090212, _
                                          -0.061111, -0.05131989, -0.04152877, -0.03173766, -0.02194654, -0.01215543, -0.002364314, 0.007426801, 0.01721792, 0.02700903, _
                                          0.03680015, 0.04659126, 0.05638238, 0.06617349, 0.07596461, 0.08575572, 0.09554683, 0.1053379, 0.1151291, 0.1249202, _
                                          0.1347113, 0.1445024, 0.1542935, 0.1640846, 0.1738757, 0.1836669, 0.193458, 0.2032491, 0.2130402, 0.2228313, _
                                          0.2326224, 0.2424136, 0.2522047, 0.2619958, 0.2717869, 0.281578, 0.2913691, 0.3011602, 0.3109514, 0.3207425, _
                                          0.3305336, 0.3403247, 0.3501158, 0.3599069, 0.369698, 0.3794892, 0.3892803, 0.3990714, 0.4088625, 0.4186536, _
                                          0.4284447, 0.4382358, 0.448027, 0.4578181, 0.4676092, 0.4774003, 0.4871914, 0.4969825, 0.5067737, 0.5165648, _
                                          0.5263559, 0.536147, 0.5459381, 0.5557292, 0.5655203, 0.5753115, 0.5851026, 0.5948937, 0.6046848, 0.6144759, _
                                          0.624267, 0.6340582, 0.6438493, 0.6536404, 0.6634315, 0.6732226, 0.6830137, 0.6928049, 0.7025959, 0.7123871, _
                                          0.7221782, 0.7319693, 0.7417604, 0.7515515, 0.7613426, 0.7711338, 0.7809249, 0.790716, 0.8005071, 0.8102982, _
                                          0.8200893}
        'This is used to map CO Score outputs to IC Score outputs.  Indexes into this range represent the
        'CO Inputs, assume a range of 0 to 100 with 100 equal intervals (1 per 1 unit).

        'Set up Dimensions for Matrix
        oMatrix.Inputs = nTotalAnalogStructures  'Not including the Outputs
        ' Inputs and NumBins must both be set before ResetMatrixDimension, because it sizes the
        ' arrays that the coefficient, grid and mapping setters below write into.
        oMatrix.NumBins = 10
        oMatrix.Global = True

        oMatrix.ResetMatrixDimension()  'Initializes all the arrays
        'Set up the grid values for the Structures - this is a SEPARATE step from Val. Ctrl. 

        'Establish Analog Structures
        For nStruct = 0 To nTotalAnalogStructures - 1
            ' Each structure gets ten coefficients, one per bin, but only nine grid values,
            ' because each row of aaGridData has nine columns. The guard skips n = 9 so aaGridData
            ' is never read past its last column.
            For n = 0 To oMatrix.NumBins - 1
                oMatrix.SetCoefficient(nStruct, n, aaAnalogStructures(nStruct, n))
                If (n) < (oMatrix.NumBins - 1) Then
                    oMatrix.SetGridValue(nStruct, n, aaGridData(nStruct, n))
                End If
            Next n
        Next nStruct

        ' afMapping has 101 entries, indexes 0 to 100, so each whole number from 0 to 100 has an
        ' output grid value.
        For n = 0 To afMapping.Length - 1
            oMatrix.SetOutputGridValue(n, afMapping(n))
        Next n

        aaBinData = New Int32() {3, 3, 3, 3, 3, 3, 3, 3}
        'The "3" refers to the Bin Number of a Structure.  To see this, look at Validation Control input screen and second number
        'corresponds to the Variable Number.  Align this second number with the Bin Number and it will correspond to these value assignments.

        'Set up Bin information for the Structures
        oMatrix.SetBinArray(aaBinData)

        ' Each library call fills its output array by reference. Any failure returns False before
        ' the output arrays are resized, so the caller's arrays are left as they were.
        If oIndicators.indLowestLow(0, nTotalDaysForTest, afLow, 5, afLL_5) = False Then Return False
        If oIndicators.indHighestHigh(0, nTotalDaysForTest, afHigh, 5, afHH_5) = False Then Return False
        If oIndicators.indRelStrengthIndex(0, nTotalDaysForTest, afClose, 28, afRSI_28) = False Then Return False
        If oIndicators.indCCI(0, nTotalDaysForTest, afHigh, afLow, afClose, 14, afCCI_14) = False Then Return False
        If oIndicators.indCCI(0, nTotalDaysForTest, afHigh, afLow, afClose, 28, afCCI_28) = False Then Return False
        If oIndicators.indForecastOscillator(0, nTotalDaysForTest - 1, 14, 3, afClose, afFOSC_14_3, afForecast_14) = False Then Return False

        ' ReDim replaces the caller's arrays with new zero-filled arrays of NumRec length, so any
        ' bar the loop below skips reports 0.
        ReDim afLongIndicator(oDP.NumRec - 1)
        ReDim afShortIndicator(oDP.NumRec - 1)

        ' Every structure is enabled in the flags passed to RunFuzzyLogic.
        For nExpression = 0 To nTotalAnalogStructures - 1
            abShowTrade(nExpression) = True
        Next nExpression

        ' Starting at 28 keeps nRec - 5 and nRec - 2 in range. Records 0 to 27 stay 0.
        For nRec = 28 To nTotalDaysForTest - 1
            ' These four checks guard the divisions below. The closes two and five bars back must
            ' be positive, the five-bar high must exceed the five-bar low, and the bar's high must
            ' exceed its low, so no ratio divides by zero. A bar that fails any check is skipped
            ' and stays 0.
            bTrendUp = afClose(nRec - 2) > 0.0
            If bTrendUp = True Then bTrendUp = afClose(nRec - 5) > 0.0
            If bTrendUp = True Then bTrendUp = afHH_5(nRec) > afLL_5(nRec)
            If bTrendUp = True Then bTrendUp = afHigh(nRec) > afLow(nRec)

            If bTrendUp Then
                'Establish Indicators Again
                afInputIndicator(0) = afClose(nRec) / afClose(nRec - 2)
                afInputIndicator(1) = afClose(nRec) / afClose(nRec - 5)
                afInputIndicator(2) = (afClose(nRec) - afLL_5(nRec)) / (afHH_5(nRec) - afLL_5(nRec))
                afInputIndicator(3) = afRSI_28(nRec)
                afInputIndicator(4) = afCCI_14(nRec)
                afInputIndicator(5) = afCCI_28(nRec)
                afInputIndicator(6) = (afClose(nRec) - afLow(nRec)) / (afHigh(nRec) - afLow(nRec))
                afInputIndicator(7) = afFOSC_14_3(nRec)

                ' NaN becomes 0 and any other score is clamped to 0..100 before inversion, so a
                ' NaN bar ends at 100. A rescaled 37.4 becomes 62.6.
                fTempScore = oMatrix.RescaleScore(oMatrix.RunFuzzyLogic(afInputIndicator, abShowTrade))  'Setup for the Trend Up
                If Single.IsNaN(fTempScore) = True Then fTempScore = 0.0 Else fTempScore = Math.Max(0, Math.Min(100, fTempScore))
                fFinalScore = 100.0 - fTempScore 'We are in a trend UP, therefore, take 100.0 - Score 

                ' CShort rounds to the nearest whole number (62.6 gives 63, and halves go to the
                ' even neighbor), and the same value goes to both arrays.
                afLongIndicator(nRec) = CShort(fFinalScore)
                afShortIndicator(nRec) = CShort(fFinalScore)
            End If
        Next nRec 'Record

        oMatrix = Nothing 'Destroys the Object in Memory
        ' The long and short arrays carry identical values.
        bSeperateArrays = False
        Return True
    End Function   'OptimizedEntrySignal

End Class
