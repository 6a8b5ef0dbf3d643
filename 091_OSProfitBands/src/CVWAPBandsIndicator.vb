' Builds a VWAP price envelope: a VWAP line plus three lower and three upper bands set one, two
' and three scaled standard deviations away from it. The constructor registers six parameters and
' seven plots with the base class. Plot and GetEntryFilterData read the same parameter slots in
' the same way and both run indVWAPBands. Plot then draws the chosen bands, while
' GetEntryFilterData hands them to the strategy engine. indVWAPBands gets the VWAP line and its
' boundary markers from CVWAPIndicator.indVWAP, takes a standard deviation of a method-chosen
' series over the Periods window, and offsets the VWAP by multiples of it.
Imports System.Math
Imports System.Drawing
Imports EldeLin
Imports OSUtility
Public Class CVWAPBandsIndicator
    Inherits CIndicatorBase

#Region "Constructor Initialization"

    ''' <summary>
    ''' Every array built here is parallel and positional: the parameter arrays need six entries in
    ''' parameter order, and the plot arrays need seven entries in plot order, because each
    ''' Initialize call takes them by index.
    ''' </summary>
    Public Sub New()
        Const sName As String = "VWAP Bands"
        Dim asPlotName(), sDescription As String
        Dim asParamName() As String
        Dim anLineColor() As Color
        Dim astrLineStyle() As enuLineStyle
        Dim anLineWidth() As Short
        Dim anParamType() As enuParamType
        Dim anParamValues()() As Integer
        Dim astrParamValueDescriptions()() As String
        Dim afMinParam(), afMaxParam(), afStepParam(), afDefaultParam() As Single
        Dim afOptMinParam(), afOptMaxParam() As Single
        Dim abOptimize(), abLogScale() As Boolean
        Dim anPeriodicityFilter() As Integer

        sDescription = "VWAP Bands"
        ' Plot order is relied on elsewhere. Slot 0 is the VWAP line, slot k is lower band k and
        ' slot k+3 is upper band k, so Plot picks colors, styles and widths by these indices.
        asPlotName = {"VWAP Indicator", "Low1", "Low2", "Low3", "High1", "High2", "High3"}
        anLineColor = {Color.Blue, Color.Green, Color.Green, Color.Green, Color.Red, Color.Red, Color.Red}
        astrLineStyle = {enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid}
        anLineWidth = {1, 2, 2, 2, 2, 2, 2}

        ' Holds one entry per parameter, in the same order as asParamName, and is passed unchanged
        ' to InitializeParameterDisplaySettings.
        anPeriodicityFilter = {4, 0, 3, 0, 0, 4}
        ' Jagged, with one row per parameter. Only the enum parameters (Boundary, Method, Plot
        ' Band) carry real choices and labels. The integer and float rows are filler of zeros and
        ' empty strings.
        ReDim anParamValues(5)
        anParamValues(0) = {1, 2, 3, 4}
        anParamValues(1) = {0, 0, 0}
        anParamValues(2) = {1, 2, 3}
        anParamValues(3) = {0, 0, 0}
        anParamValues(4) = {0, 0, 0}
        anParamValues(5) = {0, 1, 2, 3}
        ReDim astrParamValueDescriptions(5)
        astrParamValueDescriptions(0) = {"1 - Daily", "2 - Weekly", "3 - Monthly", "4 - Quarterly"}
        astrParamValueDescriptions(1) = {"", "", ""}
        astrParamValueDescriptions(2) = {"1. ABS(VWAP - Close)", "2. VWAP - Close", "3. Close"}
        astrParamValueDescriptions(3) = {"", "", ""}
        astrParamValueDescriptions(4) = {"", "", ""}
        astrParamValueDescriptions(5) = {"0 - All", "1 - First", "2 - Second", "3 - Third"}

        asParamName = {"Boundary", "Boundary Periods", "Method", "Periods", "Deviations", "Plot Band"}
        anParamType = {enuParamType.enuParamTypeEnum, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeEnum, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeEnum}
        ' Defaults are Boundary 1, one boundary period, Method 1 (absolute VWAP minus close), a
        ' 100-bar deviation window, a factor of 1, and Plot Band 0 (all bands).
        afDefaultParam = {1, 1, 1, 100, 1, 0}
        afMinParam = {1, 1, 1, 1, 0, 0}
        afMaxParam = {3, 100, 3, 300, 3, 3}
        afOptMinParam = {1, 1, 1, 1, 0, 0}
        afOptMaxParam = {3, 100, 3, 300, 3, 3}
        ' Deviations moves in steps of 0.1 between 0 and 3. At 0, every band equals the VWAP line.
        afStepParam = {1, 1, 1, 25, 0.1F, 1}
        abOptimize = {False, False, False, False, False, False}
        abLogScale = {False, False, False, False, False, False}

        InitializeIndicator(enuIndicatorType.enuIndicatorTypePriceEnvelope)
        InitializeDescription(sName, sName, sDescription)
        InitializeParameters(asParamName.Length, asParamName, anParamType, afDefaultParam)
        InitializeParameterDisplaySettings(afMinParam, afMaxParam, abLogScale, anPeriodicityFilter, anParamValues, astrParamValueDescriptions)
        InitializeDisplaySettings(asPlotName.Length, asPlotName, anLineColor, astrLineStyle, anLineWidth)
        InitializeOptimization(afOptMinParam, afOptMaxParam, afStepParam, abOptimize)
    End Sub

#End Region


#Region "CIndicatorBase Implementation"

    ''' <summary>
    ''' Warm-up is the Periods parameter (slot 3), the standard-deviation window. The afMaxParam
    ''' argument is not read.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer
        Return CInt(mafParamValue(3)) ' number of periods
    End Function

    ''' <summary>
    ''' No checks are added beyond those in the base class.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        Return MyBase.ValidParameters(sErrorDescription)
    End Function

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
        Dim afStdL3() As Single = Nothing, afStdL2() As Single = Nothing, afStdL1() As Single = Nothing, afVWAP() As Single = Nothing, afStdH1() As Single = Nothing, afStdH2() As Single = Nothing, afStdH3() As Single = Nothing
        Dim anBoundary() As Integer = Nothing
        Dim nBoundaryPeriods, nMethod, nPeriods As Integer
        Dim nBoundary As enuPeriodicity
        Dim fDeviationFactor As Single
        Dim nPlotBand As Integer = Nothing

        ' The Boundary parameter is shifted up by one before it becomes an enuPeriodicity, so
        ' parameter 1 becomes enum value 2. GetEntryFilterData applies the same shift, so both
        ' compute identical bands.
        nBoundary = CInt(mafParamValue(0) + 1)
        nBoundaryPeriods = CInt(mafParamValue(1))
        nMethod = CInt(mafParamValue(2))
        nPeriods = CInt(mafParamValue(3))
        fDeviationFactor = mafParamValue(4)

        ' If the calculation fails, nothing is drawn, not even the VWAP line.
        If indVWAPBands(oDP, oIndicators, 0, oDP.NumRec, nBoundary, nBoundaryPeriods, nMethod, nPeriods, fDeviationFactor, oDP.ArrDate(), oDP.ArrHigh(), oDP.ArrLow(), oDP.ArrClose(), oDP.ArrVolume(), afStdL3, afStdL2, afStdL1, afVWAP, afStdH1, afStdH2, afStdH3, anBoundary) = False Then Exit Sub

        CVWAPIndicator.PlotBand(oPlot, oDP.Periodicity, nBoundary, oDP.NumRec, afVWAP, anBoundary, manLineColor(0), manLineStyle(0), manLineWidth(0))

        ' Three separate Select blocks let Plot Band 0 match each block and draw all three band
        ' pairs. Values 1 to 3 draw only the matching pair.
        nPlotBand = CInt(mafParamValue(5))
        Select Case nPlotBand
            Case 0, 1 : CVWAPIndicator.PlotBand(oPlot, oDP.Periodicity, nBoundary, oDP.NumRec, afStdL1, anBoundary, manLineColor(1), manLineStyle(1), manLineWidth(1)) : CVWAPIndicator.PlotBand(oPlot, oDP.Periodicity, nBoundary, oDP.NumRec, afStdH1, anBoundary, manLineColor(4), manLineStyle(4), manLineWidth(4))
        End Select
        Select Case nPlotBand
            Case 0, 2 : CVWAPIndicator.PlotBand(oPlot, oDP.Periodicity, nBoundary, oDP.NumRec, afStdL2, anBoundary, manLineColor(2), manLineStyle(2), manLineWidth(2)) : CVWAPIndicator.PlotBand(oPlot, oDP.Periodicity, nBoundary, oDP.NumRec, afStdH2, anBoundary, manLineColor(5), manLineStyle(5), manLineWidth(5))
        End Select
        Select Case nPlotBand
            Case 0, 3 : CVWAPIndicator.PlotBand(oPlot, oDP.Periodicity, nBoundary, oDP.NumRec, afStdL3, anBoundary, manLineColor(3), manLineStyle(3), manLineWidth(3)) : CVWAPIndicator.PlotBand(oPlot, oDP.Periodicity, nBoundary, oDP.NumRec, afStdH3, anBoundary, manLineColor(6), manLineStyle(6), manLineWidth(6))
        End Select

    End Sub

    ' This methods returns the data series that will be used as entry filters by the Strategy Engine 
    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        Dim afStdL3() As Single = Nothing, afStdL2() As Single = Nothing, afStdL1() As Single = Nothing, afVWAP() As Single = Nothing, afStdH1() As Single = Nothing, afStdH2() As Single = Nothing, afStdH3() As Single = Nothing
        Dim anBoundary() As Integer = Nothing
        Dim nBoundaryPeriods, nMethod, nPeriods As Integer
        Dim nBoundary As enuPeriodicity
        Dim fDeviationFactor As Single
        Dim nPlotBand As Integer = Nothing

        nBoundary = CInt(mafParamValue(0) + 1)
        nBoundaryPeriods = CInt(mafParamValue(1))
        nMethod = CInt(mafParamValue(2))
        nPeriods = CInt(mafParamValue(3))
        fDeviationFactor = mafParamValue(4)

        ' A failed calculation returns False, so no filter arrays are assigned.
        If indVWAPBands(oDP, oIndicators, 0, oDP.NumRec, nBoundary, nBoundaryPeriods, nMethod, nPeriods, fDeviationFactor, oDP.ArrDate(), oDP.ArrHigh(), oDP.ArrLow(), oDP.ArrClose(), oDP.ArrVolume(), afStdL3, afStdL2, afStdL1, afVWAP, afStdH1, afStdH2, afStdH3, anBoundary) = False Then Return False

        nPlotBand = CInt(mafParamValue(5))

        ' Plot Band k hands lower band k to the long side and upper band k to the short side. For
        ' example, 2 gives the two-deviation pair. Any other value, including the default 0, falls
        ' to the Else branch, which gives the VWAP line to both sides with bSeperateArrays False.
        If nPlotBand = 1 Then
            afLongIndicator = afStdL1 : afShortIndicator = afStdH1 : bSeperateArrays = True
        ElseIf nPlotBand = 2 Then
            afLongIndicator = afStdL2 : afShortIndicator = afStdH2 : bSeperateArrays = True
        ElseIf nPlotBand = 3 Then
            afLongIndicator = afStdL3 : afShortIndicator = afStdH3 : bSeperateArrays = True
        Else
            afLongIndicator = afVWAP : afShortIndicator = afVWAP : bSeperateArrays = False
        End If

        Return True
    End Function

#End Region

#Region "Indicator Library"

    '**********************************************************************
    ' Name: indVWAPBands
    ' Description: CVWAP plus bands 1, 2 and 3 standard deviations
    ' Input: oDP
    '        oIndicators
    '        Periodicity to calculate VWAP at
    '        Periodicity boundary periods (e.g. VWAP every 2 or 3 days? etc...)
    '        Formula to use (ABS(VWAP - ClosePrice), VWAP - Close or Close)
    '        Deviation factor
    ' Output: afVWAP
    '         afStdH3
    '         afStdH2
    '         afStdH1
    '         afStdL1
    '         afStdL2
    '         afStdL3
    '         anBoundary
    ' Returns: True on success False otherwise
    '**********************************************************************
    Public Shared Function indVWAPBands(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal nBoundary As enuPeriodicity, ByVal nBoundaryPeriods As Integer, ByVal nMethod As Integer, ByVal nPeriods As Integer, ByVal fDeviationFactor As Single, ByVal adDate() As Date, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal afVolume() As Single, ByRef afStdL3() As Single, ByRef afStdL2() As Single, ByRef afStdL1() As Single, ByRef afVWAP() As Single, ByRef afStdH1() As Single, ByRef afStdH2() As Single, ByRef afStdH3() As Single, ByRef anBoundary() As Integer) As Boolean
        ' Computes over records nStartRec to nStartRec + nNumRec - 1. Arrays are indexed by
        ' absolute record number, not relative to nStartRec.
        Dim nRecord As Integer
        Dim nBar As Integer
        Dim afTempArray() As Single
        Dim afStdDev() As Single

        ' Exit Function leaves the Boolean result at its default, False. For example, a 100-bar
        ' window over 80 records fails here, as does a window of 0.
        If nPeriods > nStartRec + nNumRec Or nPeriods <= 0 Then Exit Function

        ' Every later loop reads afClose up to index nStartRec + nNumRec - 1, so a shorter or
        ' missing array is rejected before any work is done.
        If afClose Is Nothing OrElse afClose.Length < nStartRec + nNumRec Then
            Return False
        End If

        ' indVWAP fills afVWAP and anBoundary. The length of afVWAP then sets the size of the
        ' deviation and band arrays below.
        If CVWAPIndicator.indVWAP(oDP, nStartRec, nNumRec, adDate, afHigh, afLow, afClose, afVolume, nBoundary, nBoundaryPeriods, afVWAP, anBoundary) = False Then Return False

        ' Sized to the end of the range. Entries before nStartRec are never written and stay zero.
        ReDim afTempArray(nStartRec + nNumRec - 1)

        For nBar = nStartRec To nStartRec + nNumRec - 1
            ' Method 2 uses the signed gap VWAP minus close, method 3 uses the close itself, and
            ' method 1 uses the absolute gap. Any other value also takes the method 1 path,
            ' because Debug.Assert only checks it in debug builds.
            If nMethod = 2 Then
                afTempArray(nBar) = afVWAP(nBar) - afClose(nBar)
            ElseIf nMethod = 3 Then
                afTempArray(nBar) = afClose(nBar)
            Else
                Debug.Assert(nMethod = 1)
                afTempArray(nBar) = Abs(afVWAP(nBar) - afClose(nBar))
            End If
        Next

        ReDim afStdDev(afVWAP.Length - 1)

        ' The deviation comes from the library routine over nPeriods bars of the series built
        ' above, written into afStdDev over the same record range.
        If oIndicators.indStdDev(nStartRec, nNumRec, afTempArray, nPeriods, afStdDev) = False Then Return False

        ' Entries still holding Single.MinValue are set to 0, so the bands sit exactly on the VWAP
        ' there instead of being pushed by a huge value.
        For nRecord = 0 To afStdDev.Length - 1
            If afStdDev(nRecord) = [Single].MinValue Then
                afStdDev(nRecord) = 0
            End If
        Next

        ' The band arrays match the VWAP length. Entries outside the computed range stay zero.
        ReDim afStdL1(afVWAP.Length - 1)
        ReDim afStdL2(afVWAP.Length - 1)
        ReDim afStdL3(afVWAP.Length - 1)
        ReDim afStdH1(afVWAP.Length - 1)
        ReDim afStdH2(afVWAP.Length - 1)
        ReDim afStdH3(afVWAP.Length - 1)

        ' Each band is the VWAP plus or minus k times the deviation times the factor. For example,
        ' VWAP 100, deviation 2 and factor 1.5 give L1 97, L2 94, L3 91, H1 103, H2 106 and H3
        ' 109.
        For nBar = nStartRec To nStartRec + nNumRec - 1
            afStdL1(nBar) = afVWAP(nBar) - (afStdDev(nBar) * 1 * fDeviationFactor)
            afStdL2(nBar) = afVWAP(nBar) - (afStdDev(nBar) * 2 * fDeviationFactor)
            afStdL3(nBar) = afVWAP(nBar) - (afStdDev(nBar) * 3 * fDeviationFactor)
            afStdH1(nBar) = afVWAP(nBar) + (afStdDev(nBar) * 1 * fDeviationFactor)
            afStdH2(nBar) = afVWAP(nBar) + (afStdDev(nBar) * 2 * fDeviationFactor)
            afStdH3(nBar) = afVWAP(nBar) + (afStdDev(nBar) * 3 * fDeviationFactor)
        Next

        Return True
    End Function

#End Region

End Class
