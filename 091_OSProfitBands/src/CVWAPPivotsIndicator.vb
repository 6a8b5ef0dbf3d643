' Turns VWAP band values into stepped pivot levels: whenever the boundary period changes, the
' VWAP, lower and upper band values from the last bar of the finished period are held flat for
' every bar of the new period. The constructor registers three plots and seven parameters with the
' base class, all held in parallel arrays in the same order. Plot and GetEntryFilterData both call
' the shared indVWAPPivots with the current parameter values. Plot draws horizontal segments from
' the result, while GetEntryFilterData hands the pivot arrays to entry filtering. indVWAPPivots
' gets its band values and per-bar boundary type from CVWAPBandsIndicator.indVWAPBands.
Imports System.Drawing

Imports EldeLin

Public Class CVWAPPivotsIndicator
    Inherits CIndicatorBase

    Public Sub New()

        MyBase.New()

        Const ccsIndicatorName As String = "VWAP Pivots"

        Const ccsPlot1 As String = "VWAP Pivots"
        Const cnPlot1LineWidthDefault As Short = 2
        Const ccsPlot2 As String = "Low1 Pivots"
        Const cnPlot2LineWidthDefault As Short = 2
        Const ccsPlot3 As String = "High1 Pivots"
        Const cnPlot3LineWidthDefault As Short = 2

        Const ccsIndicatorShortName As String = ccsIndicatorName
        Const ccsIndicatorDescriptiveName As String = ccsIndicatorName

        ' These defaults are menu ids from anParamValueIds, so 4 selects the fourth entry of each
        ' list, "4 - Quarterly" here and "4 - All" for Show Pivots.
        Const cnBoundaryDefault As Integer = 4 'Quarterly
        Const cnBoundaryPeriodsDefault As Integer = 0
        Const cnMethodDefault As Integer = 3
        Const cnPeriodsDefault As Integer = 0
        Const cfDeviationsDefault As Single = 0.0!
        Const cnBandsDefault As Integer = 4 'All

        InitializeIndicator(enuIndicatorType.enuIndicatorTypePriceBased)

        MyBase.InitializeDescription(ccsIndicatorName, ccsIndicatorShortName, ccsIndicatorDescriptiveName)

        ' Plot order fixes the index used later for colour, style and width: 0 is VWAP, 1 is Low1
        ' and 2 is High1.
        Dim asPlotNames As String() = {ccsPlot1, ccsPlot2, ccsPlot3}

        Dim asParamNames As String() = {"Boundary", "Boundary Periods", "Method", "Periods", "Deviations (Bands)", "Show Pivots", "Levels to Plot"}

        Dim aenParamTypes As enuParamType() = {enuParamType.enuParamTypeEnum, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeEnum, enuParamType.enuParamTypePeriod, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeEnum, enuParamType.enuParamTypeInteger}

        Dim acolPlotLineColor As Color() = {Color.Blue, Color.Green, Color.Red}
        Dim anPlotLineStyle As enuLineStyle() = {enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid}
        Dim anPlotLineWeight As Short() = {cnPlot1LineWidthDefault, cnPlot2LineWidthDefault, cnPlot3LineWidthDefault}

        MyBase.InitializeDisplaySettings(asPlotNames.Length, asPlotNames, acolPlotLineColor, anPlotLineStyle, anPlotLineWeight)

        ' Every per-parameter array below has seven entries that follow the order of asParamNames,
        ' so adding or moving a parameter means editing each of them at the same position.
        Dim afSampleValues As Single() = {1.0!, 1.0!, 1.0!, 100.0!, 1.0!, 4.0!, 5.0!}

        MyBase.InitializeParameters(asParamNames.Length, asParamNames, aenParamTypes, afSampleValues)

        ' Periods may range from 1 to 300 and Levels to Plot from 1 to 20, while the three menu
        ' parameters are bounded by their list sizes.
        Dim afMinValue As Single() = {1.0!, 1.0!, 1.0!, 1.0!, 0.0!, 1.0!, 1.0!}
        Dim afMaxValue As Single() = {3.0!, 100.0!, 3.0!, 300.0!, 3.0!, 4.0!, 20.0!}

        Dim afStartValue As Single() = {1.0!, 1.0!, 1.0!, 1.0!, 0.0!, 1.0!, 1.0!}
        Dim afStopValue As Single() = {3.0!, 100.0!, 3.0!, 300.0!, 3.0!, 4.0!, 20.0!}
        ' Periods, the only optimized parameter, steps 1, 26, 51 and so on up to 300 in increments
        ' of 25.
        Dim afIncrement As Single() = {1.0!, 1.0!, 1.0!, 25.0!, 0.1!, 1.0!, 1.0!}

        Dim abOptimize As Boolean() = {False, False, False, True, False, False, False}

        Dim abValuesSet As Boolean() = {False, False, False, True, False, False, False}

        ' The Single deviations default goes through CInt to fit this Integer array, so 0.0
        ' becomes 0.
        Dim anParamDefaults As Integer() = {cnBoundaryDefault, cnBoundaryPeriodsDefault, cnMethodDefault, cnPeriodsDefault, CInt(cfDeviationsDefault), cnBandsDefault, 0}

        ' Ids and labels matter only for the enum parameters (Boundary, Method, Show Pivots); the
        ' zero rows and empty strings fill the slots of the numeric parameters.
        Dim anParamValueIds As Integer()() = _
        {New Integer() {1, 2, 3, 4}, _
            New Integer() {0, 0, 0}, _
            New Integer() {1, 2, 3}, _
            New Integer() {0, 0, 0}, _
            New Integer() {0, 0, 0}, _
            New Integer() {1, 2, 3, 4}, _
            New Integer() {0, 0, 0}}

        Dim asParamValueList As String()() = _
        {New String() {"1 - Daily", "2 - Weekly", "3 - Monthly", "4 - Quarterly"}, _
            New String() {"", "", ""}, _
            New String() {"1. ABS(VWAP - Close)", "2. VWAP - Close", "3. Close"}, _
            New String() {"", "", ""}, _
            New String() {"", "", ""}, _
            New String() {"1 - VWAP", "2 - Low1", "3 - High1", "4 - All"}, _
            New String() {"", "", ""}}

        MyBase.InitializeParameterDisplaySettings(afMinValue, afMaxValue, abValuesSet, anParamDefaults, anParamValueIds, asParamValueList)

        MyBase.InitializeOptimization(afStartValue, afStopValue, afIncrement, abOptimize)

    End Sub

    ''' <summary>
    ''' Adds nothing to the base warm-up calculation.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParam As Single()) As Integer

        WarmupPeriod = MyBase.WarmupPeriod(afMaxParam)

    End Function

    ''' <summary>
    ''' Validation is left entirely to the base class.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        ValidParameters = MyBase.ValidParameters(sErrorDescription)

    End Function

    ''' <summary>
    ''' Computes the pivots with plotting enabled and draws them through oPlot; the filled pivot
    ''' arrays are not kept after the call.
    ''' </summary>
    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)

        Dim oData As CNSDPBase = oDP
        Dim oIndLib As CIndicatorLibBase = oIndicators
        Dim nStartRec As Integer = 0
        Dim nNumRec As Integer = oDP.NumRec
        Dim adDate As DateTime() = oDP.ArrDate()
        Dim afHigh As Single() = oDP.ArrHigh()
        Dim afLow As Single() = oDP.ArrLow()
        Dim afClose As Single() = oDP.ArrClose()
        Dim afVolume As Single() = oDP.ArrVolume()

        ' The Boundary menu id is shifted up by one before being cast to enuPeriodicity in the
        ' call below, and GetEntryFilterData applies the same shift.
        Dim nBoundary As Integer = CInt(mafParamValue(0) + 1.0!)
        Dim nBoundaryPeriods As Integer = CInt(mafParamValue(1))
        Dim nMethod As Integer = CInt(mafParamValue(2))
        Dim nPeriods As Integer = CInt(mafParamValue(3))
        Dim fDeviations As Single = mafParamValue(4)
        Dim nBand As Integer = CInt(mafParamValue(5))

        Dim afPivotsVWAP As Single() = Nothing
        Dim afPivotsL1 As Single() = Nothing
        Dim afPivotsH1 As Single() = Nothing

        ' Parameter 6 (Levels to Plot) limits how many of the most recent pivot segments are
        ' drawn.
        indVWAPPivots(oData, oIndLib, nStartRec, nNumRec, adDate, afHigh, afLow, afClose, afVolume, CType(nBoundary, enuPeriodicity), _
            nBoundaryPeriods, nMethod, nPeriods, fDeviations, nBand, afPivotsVWAP, afPivotsL1, afPivotsH1, True, CInt(mafParamValue(6)), _
            manLineColor, manLineStyle, manLineWidth, oPlot)

    End Sub

    ''' <summary>
    ''' Runs the same pivot calculation without plotting and maps the result to long and short
    ''' filter arrays according to Show Pivots; returns False when the calculation fails.
    ''' </summary>
    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator As Single(), ByRef afShortIndicator As Single(), ByRef bSeperateArrays As Boolean) As Boolean

        Dim afPivots As Single() = Nothing
        Dim afLowPivots As Single() = Nothing
        Dim afHighPivots As Single() = Nothing

        Dim nBand As Integer = CInt(mafParamValue(5))

        If (CVWAPPivotsIndicator.indVWAPPivots(oDP, oIndicators, 0, oDP.NumRec, oDP.ArrDate(), oDP.ArrHigh(), oDP.ArrLow(), oDP.ArrClose(), oDP.ArrVolume(), CType(CInt(mafParamValue(0) + 1.0!), enuPeriodicity), _
            CInt(mafParamValue(1)), CInt(mafParamValue(2)), CInt(mafParamValue(3)), mafParamValue(4), CInt(mafParamValue(5)), afPivots, afLowPivots, afHighPivots, _
            False, CInt(mafParamValue(6)), manLineColor, manLineStyle, manLineWidth, Nothing) = False) Then

            Return (False)
        End If

        ' For a single chosen level, the same array serves both directions and bSeperateArrays
        ' tells the caller there is only one.
        If (nBand = 1) Then
            afLongIndicator = afPivots
            afShortIndicator = afPivots
            bSeperateArrays = False
        ElseIf (nBand = 2) Then
            afLongIndicator = afLowPivots
            afShortIndicator = afLowPivots
            bSeperateArrays = False
        ElseIf (nBand = 3) Then
            afLongIndicator = afHighPivots
            afShortIndicator = afHighPivots
            bSeperateArrays = False
        Else
            'The values in afLowPivots make a long trade and the values in afHighPivots make a short trade.
            afLongIndicator = afLowPivots
            afShortIndicator = afHighPivots
            bSeperateArrays = True
        End If

        Return (True)
    End Function

    ''' <summary>
    ''' Returns False, leaving the ByRef pivot arrays untouched, when afClose is missing or shorter
    ''' than nStartRec + nNumRec, or when indVWAPBands fails. Otherwise it fills the three pivot
    ''' arrays bar by bar and, if bPlot is set, draws the segments.
    ''' </summary>
    Public Shared Function indVWAPPivots(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal nStartRec As Integer, ByVal nNumRec As Integer, _
        ByVal adDate As DateTime(), ByVal afHigh As Single(), ByVal afLow As Single(), ByVal afClose As Single(), ByVal afVolume As Single(), ByVal nBoundary As enuPeriodicity, _
        ByVal nBoundaryPeriods As Integer, ByVal nMethod As Integer, ByVal nPeriods As Integer, ByVal fDeviations As Single, ByVal nBand As Integer, _
        ByRef afPivotsVWAP As Single(), ByRef afPivotsL1 As Single(), ByRef afPivotsH1 As Single(), ByVal bPlot As Boolean, ByVal nLevelsToPlot As Integer, _
        ByVal anLineColor As Integer(), ByVal anLineStyle As enuLineStyle(), ByVal anLineWidth As Short(), ByVal oPlot As CSystemPlotBase) As Boolean

        ' Seven band arrays are filled by indVWAPBands, but only elements 2, 3 and 4 are read
        ' below.
        Dim aafVWAPBands As Single()() = New Single(6)() {}
        Dim afPivotsMean As Single() = Nothing
        Dim afPivotsL1_Plot As Single() = Nothing
        Dim afPivotsH1_Plot As Single() = Nothing
        Dim anPivotsIndex As Integer() = Nothing
        Dim anBoundaryType As Integer() = Nothing
        Dim nIndex As Integer
        Dim nLastBoundaryType As Integer
        Dim fPivotVWAP As Single = 0.0!
        Dim fPivotL1 As Single = 0.0!
        Dim fPivotH1 As Single = 0.0!
        ' Counts the boundary changes stored for plotting, plus one extra entry added later to
        ' reach the last bar.
        Dim nPivotCount As Integer = 0

        'Check to see if there is is data
        If (afClose Is Nothing OrElse afClose.Length < (nStartRec + nNumRec)) Then
            Return (False) 'Not enough data points
        End If

        'Get the vwap bands array
        If (CVWAPBandsIndicator.indVWAPBands(oDP, oIndicators, nStartRec, nNumRec, nBoundary, nBoundaryPeriods, nMethod, nPeriods, _
                fDeviations, adDate, afHigh, afLow, afClose, afVolume, aafVWAPBands(0), aafVWAPBands(1), aafVWAPBands(2), aafVWAPBands(3), _
                aafVWAPBands(4), aafVWAPBands(5), aafVWAPBands(6), anBoundaryType) = False) Then

            Return (False)
        End If

        'Create Pivots Array 
        ReDim afPivotsVWAP(nStartRec + nNumRec - 1)
        ' Sized up to the last bar index so the pivot arrays line up with the source price arrays.
        ReDim afPivotsL1(nStartRec + nNumRec - 1)
        ReDim afPivotsH1(nStartRec + nNumRec - 1)

        'Create arrays to save pivots to plot them
        If (bPlot = True) Then
            ' The loop finds at most nNumRec - 1 boundary changes, and one extension entry is
            ' added, so nStartRec + nNumRec slots always hold every stored pivot.
            ReDim afPivotsMean(nStartRec + nNumRec - 1)
            ReDim afPivotsL1_Plot(nStartRec + nNumRec - 1)
            ReDim afPivotsH1_Plot(nStartRec + nNumRec - 1)
            ReDim anPivotsIndex(nStartRec + nNumRec - 1)
        End If

        'Initialize to zero
        afPivotsVWAP(0) = 0.0!
        afPivotsL1(0) = 0.0!
        afPivotsH1(0) = 0.0!

        'Populate VWAP Pivots
        nLastBoundaryType = anBoundaryType(nStartRec)
        For nIndex = nStartRec + 1 To nStartRec + nNumRec - 1

            'Check if it is a new time Boundary
            If (anBoundaryType(nIndex) <> nLastBoundaryType) Then

                'Save current vwap to use for next time period
                fPivotVWAP = aafVWAPBands(3)(nIndex - 1)

                'Save current pivots High and Low values for the next time period
                fPivotL1 = aafVWAPBands(2)(nIndex - 1)
                fPivotH1 = aafVWAPBands(4)(nIndex - 1)

                'Save the current pivot values to plot
                If (bPlot = True) Then
                    afPivotsMean(nPivotCount) = fPivotVWAP
                    afPivotsL1_Plot(nPivotCount) = fPivotL1
                    afPivotsH1_Plot(nPivotCount) = fPivotH1
                    ' Records the bar where this level begins; the next stored index marks where
                    ' its segment ends.
                    anPivotsIndex(nPivotCount) = nIndex
                    nPivotCount += 1
                End If

                'Set the new time Boundary
                nLastBoundaryType = anBoundaryType(nIndex)

            End If

            'Poplulate the arrays for pivots
            afPivotsVWAP(nIndex) = fPivotVWAP
            afPivotsL1(nIndex) = fPivotL1
            afPivotsH1(nIndex) = fPivotH1

        Next nIndex

        'Plot the Pivots 
        If (bPlot = True AndAlso nPivotCount > 0) Then
            'Cases when the last pivot has to be drawn again to extend to the last bar
            If (anPivotsIndex(nPivotCount - 1) < nStartRec + nNumRec - 1) Then
                'Last pivot has to be drawn again
                afPivotsMean(nPivotCount) = afPivotsMean(nPivotCount - 1)
                afPivotsL1_Plot(nPivotCount) = afPivotsL1_Plot(nPivotCount - 1)
                afPivotsH1_Plot(nPivotCount) = afPivotsH1_Plot(nPivotCount - 1)
                anPivotsIndex(nPivotCount) = nStartRec + nNumRec - 1
                nPivotCount += 1
            End If

            'Calculate the starting pivot
            Dim nStartPivot As Integer = (nPivotCount - nLevelsToPlot) - 1
            'Adjust if the starting pivot is less than 0
            If (nStartPivot < 0) Then
                nStartPivot = 0
            End If
            Dim nPivot As Integer

            ' The loop stops at nPivotCount - 2 because each segment needs the following entry for
            ' its end bar.
            For nPivot = nStartPivot To nPivotCount - 2
                'Plot VWAP Pivots
                Select Case nBand
                    Case 4, 1
                        oPlot.PlotPriceLine(anPivotsIndex(nPivot), afPivotsMean(nPivot), anPivotsIndex(nPivot + 1), afPivotsMean(nPivot), _
                                           anLineColor(0), anLineStyle(0), anLineWidth(0))
                End Select

                'Plot Low1 Pivots
                Select Case nBand
                    Case 4, 2
                        oPlot.PlotPriceLine(anPivotsIndex(nPivot), afPivotsL1_Plot(nPivot), anPivotsIndex(nPivot + 1), afPivotsL1_Plot(nPivot), _
                                            anLineColor(1), anLineStyle(1), anLineWidth(1))
                End Select

                'Plot High1 Pivots
                Select Case nBand
                    Case 4, 3
                        oPlot.PlotPriceLine(anPivotsIndex(nPivot), afPivotsH1_Plot(nPivot), anPivotsIndex(nPivot + 1), afPivotsH1_Plot(nPivot), _
                                            anLineColor(2), anLineStyle(2), anLineWidth(2))
                End Select
            Next nPivot
        End If

        ' True is returned even when no boundary change was found and nothing was plotted.
        Return (True)
    End Function
End Class
