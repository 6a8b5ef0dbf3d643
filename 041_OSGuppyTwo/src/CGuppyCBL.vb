''' <summary>
''' Chart indicator with two price-pane plots. Plot 0 draws the stop while the trend is long and
''' plot 1 while it is short. The Count parameter is the number of points used for the count back.
''' </summary>
Public Class CGuppyCBL
    Inherits EldeLin.CIndicatorBase

    Public Sub New()
        Dim sPlotLabels() As String
        Dim anPlotColor() As System.Drawing.Color
        Dim anPlotStyle() As EldeLin.enuLineStyle
        Dim anPlotWidth() As Short

        Dim sParamLabels() As String

        Dim sHelpText As String
        Dim anParamType() As EldeLin.enuParamType
        Dim afDefaults() As Single
        Dim afIncrements() As Single
        Dim afRangeMin() As Single
        Dim afRangeMax() As Single
        Dim afOptMin() As Single
        Dim afOptMax() As Single
        Dim abOptOK() As Boolean

        Dim abVisible() As Boolean

        Dim anTickSize() As Integer
        Dim anTickDashStyle()() As Integer
        Dim asTickLabels()() As String

        Dim abSeparate As Boolean

        sHelpText = "Plots and Returns the Count Back Line High as given by Guppy."

        '------Price/Clarity Plot Configuration------------------------------------------------
        ReDim sPlotLabels(1)
        ' The plot order sets the index used in Plot: index 0 for a long direction (anPivotDir =
        ' 1), index 1 for a short direction (anPivotDir = -1).
        sPlotLabels(0) = "CBL Long"
        sPlotLabels(1) = "CBL Short"

        ReDim anPlotColor(1)
        anPlotColor(0) = System.Drawing.Color.Red
        anPlotColor(1) = System.Drawing.Color.Green

        ReDim anPlotStyle(1)
        anPlotStyle(0) = EldeLin.enuLineStyle.enuLineStyleSolid
        anPlotStyle(1) = EldeLin.enuLineStyle.enuLineStyleSolid

        ReDim anPlotWidth(1)
        anPlotWidth(0) = 1
        anPlotWidth(1) = 1

        'Parameters
        ReDim sParamLabels(0)
        sParamLabels(0) = "Count"

        ReDim anParamType(0)
        anParamType(0) = EldeLin.enuParamType.enuParamTypeInteger

        ReDim afDefaults(0)
        ' Count defaults to 3, is limited to 1..4, is hidden, and is never optimized.
        afDefaults(0) = 3

        ReDim afRangeMin(0)
        afRangeMin(0) = 1

        ReDim afRangeMax(0)
        afRangeMax(0) = 4

        ReDim afOptMin(0)
        afOptMin(0) = 1

        ReDim afOptMax(0)
        afOptMax(0) = 4

        ReDim afIncrements(0)
        afIncrements(0) = 1

        ReDim abOptOK(0)
        abOptOK(0) = False

        ReDim abVisible(0)
        abVisible(0) = False

        ' ReDim to -1 gives empty arrays, so the parameter has no tick marks.
        ReDim anTickSize(-1)
        ReDim anTickDashStyle(-1)
        ReDim asTickLabels(-1)

        abSeparate = False

        SeparateArrays = abSeparate

        InitializeIndicator(EldeLin.enuIndicatorType.enuIndicatorTypePriceBased)
        InitializeDescription("Guppy CBL", "G-CBL", sHelpText)
        InitializeDisplaySettings(2, sPlotLabels, anPlotColor, anPlotStyle, anPlotWidth)
        InitializeParameters(1, sParamLabels, anParamType, afDefaults)
        InitializeParameterDisplaySettings(afRangeMin, afRangeMax, abVisible, anTickSize, anTickDashStyle, asTickLabels)
        InitializeOptimization(afOptMin, afOptMax, afIncrements, abOptOK)
    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        If ParameterValue(0) < 0 OrElse ParameterValue(0) > 4 Then
            sErrorDescription = "The Count parameter must be between 0 and 4."
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Splits the records into runs of one trend direction, stores each run as a polyline, and then
    ''' draws each run as a stepped stop line.
    ''' </summary>
    Public Overrides Sub Plot(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotExBase, ByVal oSignals As EldeLin.CVoteLineBase)

        Dim afIndicatorValues() As Single
        Dim anStartRec(), anPivotRec(), anPivotDir() As Integer
        Dim afLongPivotLoc()() As Single, afLongPivotXVal()() As Single, afLongPivotVal()() As Single
        Dim anLongPivotElements() As Integer
        Dim anLongPivotStyleIndex() As Short
        Dim nLongPivotNumElements As Integer
        Dim fLastLongPivotVal As Single, fCurrentLongPivotVal As Single
        Dim nLastLongPivotLoc As Integer, nCurrentLongPivotLoc As Integer
        Dim nAnchorLongPivotLoc As Integer
        Dim nStartRec As Integer
        Dim nRec As Integer
        Dim nLastPivotDir As Integer = 0

        If Not bPivotBars(oDP, oIndicators, anStartRec, afIndicatorValues, anPivotRec, anPivotDir) Then
            Exit Sub
        End If

        ' A run ends on the bar where the direction flips between 1 and -1. That bar belongs to
        ' the ending run, and the next run starts on the bar after it.
        For nRec = 0 To oDP.NumRec - 1
            ' A run that was long (direction 1) is stored with style index 0.
            If (nLastPivotDir = 1) And (anPivotDir(nRec) = -1) Then
                'We need to crossover to the long plot.
                PlotPolyLine(nStartRec, nRec, afIndicatorValues, anPivotRec, 0, _
                     afLongPivotLoc, afLongPivotXVal, afLongPivotVal, _
                     anLongPivotElements, anLongPivotStyleIndex, nLongPivotNumElements)
                nStartRec = nRec + 1
                nLastPivotDir = -1
            ElseIf (nLastPivotDir = -1) And (anPivotDir(nRec) = 1) Then
                PlotPolyLine(nStartRec, nRec, afIndicatorValues, anPivotRec, 1, _
                                 afLongPivotLoc, afLongPivotXVal, afLongPivotVal, _
                                 anLongPivotElements, anLongPivotStyleIndex, nLongPivotNumElements)
                nStartRec = nRec + 1
                nLastPivotDir = 1
            ElseIf (nLastPivotDir <> anPivotDir(nRec)) Then
                'The next record will be the start point for the next line
                nStartRec = nRec + 1
                nLastPivotDir = anPivotDir(nRec)
            ElseIf nRec = (oDP.NumRec - 1) Then
                'We are at the end of the session, plot the final data
                PlotPolyLine(nStartRec, nRec, afIndicatorValues, anPivotRec, _
                             CShort(IIf(nLastPivotDir = 1, 0, 1)), _
                             afLongPivotLoc, afLongPivotXVal, afLongPivotVal, _
                             anLongPivotElements, anLongPivotStyleIndex, nLongPivotNumElements)
            End If
        Next nRec

        'Now plot the points
        If afLongPivotLoc Is Nothing Then
            ' No run had two or more points, so nothing is drawn.
            Exit Sub
        End If

        ' Each level is drawn as a flat line until the level changes, then a vertical step to the
        ' new level. A dashed line runs from the bar the new level came from.
        For nSession As Integer = 0 To afLongPivotLoc.Length - 1
            If afLongPivotLoc(nSession) Is Nothing = False Then
                fLastLongPivotVal = afLongPivotVal(nSession)(0)
                nLastLongPivotLoc = CInt(afLongPivotLoc(nSession)(0))
                For nRec = 1 To afLongPivotLoc(nSession).Length - 1
                    fCurrentLongPivotVal = afLongPivotVal(nSession)(nRec)
                    nCurrentLongPivotLoc = CInt(afLongPivotLoc(nSession)(nRec))
                    nAnchorLongPivotLoc = CInt(afLongPivotXVal(nSession)(nRec))
                    If fCurrentLongPivotVal <> fLastLongPivotVal Then
                        ' The colour comes from the direction on the bar where the previous level
                        ' started.
                        If anPivotDir(nLastLongPivotLoc) = 1 Then
                            oPlot.PlotPriceLine(nLastLongPivotLoc, fLastLongPivotVal, nCurrentLongPivotLoc, fLastLongPivotVal, _
                                                manLineColor(0), manLineStyle(0), manLineWidth(0))
                            oPlot.PlotPriceLine(nCurrentLongPivotLoc, fLastLongPivotVal, nCurrentLongPivotLoc, _
                                                fCurrentLongPivotVal, manLineColor(0), manLineStyle(0), manLineWidth(0))
                            oPlot.PlotPriceLine(nAnchorLongPivotLoc, fCurrentLongPivotVal, nCurrentLongPivotLoc, _
                                                fCurrentLongPivotVal, manLineColor(0), EldeLin.enuLineStyle.enuLineStyleDash, manLineWidth(0))
                        ElseIf anPivotDir(nLastLongPivotLoc) = -1 Then
                            oPlot.PlotPriceLine(nLastLongPivotLoc, fLastLongPivotVal, nCurrentLongPivotLoc, fLastLongPivotVal, _
                                                manLineColor(1), manLineStyle(1), manLineWidth(1))
                            oPlot.PlotPriceLine(nCurrentLongPivotLoc, fLastLongPivotVal, nCurrentLongPivotLoc, _
                                                fCurrentLongPivotVal, manLineColor(1), manLineStyle(1), manLineWidth(1))
                            oPlot.PlotPriceLine(nAnchorLongPivotLoc, fCurrentLongPivotVal, nCurrentLongPivotLoc, _
                                                fCurrentLongPivotVal, manLineColor(1), EldeLin.enuLineStyle.enuLineStyleDash, manLineWidth(1))
                        End If
                        fLastLongPivotVal = fCurrentLongPivotVal
                        nLastLongPivotLoc = nCurrentLongPivotLoc
                    End If
                Next nRec
                ' Extends the last level to the end of the run. nCurrentLongPivotLoc is always set
                ' here, because every stored run has at least two points.
                If anPivotDir(nLastLongPivotLoc) = 1 Then
                    oPlot.PlotPriceLine(nLastLongPivotLoc, fLastLongPivotVal, nCurrentLongPivotLoc, fLastLongPivotVal, _
                                        manLineColor(0), manLineStyle(0), manLineWidth(0))
                ElseIf anPivotDir(nLastLongPivotLoc) = -1 Then
                    oPlot.PlotPriceLine(nLastLongPivotLoc, fLastLongPivotVal, nCurrentLongPivotLoc, fLastLongPivotVal, _
                                        manLineColor(1), manLineStyle(1), manLineWidth(1))
                End If
            End If
        Next nSession

    End Sub 'Plot


    ''' <summary>
    ''' Returns the stop level per record. Records before the calculation starts hold 0.
    ''' </summary>
    Public Overrides Function GetEntryFilterData(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, _
                         ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

        ' These arrays are replaced by the ReDim inside bPivotBars. Only their types matter here.
        Dim anPivotTemp(oDP.NumRec - 1) As Integer
        Dim anPivotDirTemp(oDP.NumRec - 1) As Integer
        Dim anStartRecTemp() As Integer

        If Not bPivotBars(oDP, oIndicators, anStartRecTemp, afLongIndicator, anPivotTemp, anPivotDirTemp) Then
            Return False
        End If

        bSeperateArrays = False
        ' Arrays are reference types, so both outputs are the same array.
        afShortIndicator = afLongIndicator

        Return True

    End Function


#Region " Private Subroutines and Functions "

    ''' <summary>
    ''' Fills, per record, the stop level, the bar that level came from, and the trend direction (1
    ''' long, -1 short, 0 not yet known). Returns False when there are too few records or when a
    ''' countback fails.
    ''' </summary>
    Private Function bPivotBars(ByRef oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, _
                 ByRef anStartRec() As Integer, ByRef afIndicator() As Single, _
                 ByRef anPivotRec() As Integer, ByRef anPivotDir() As Integer) As Boolean

        Dim fCBH() As Single, fCBL() As Single
        Dim afHigh() As Single, afLow() As Single, afClose() As Single
        Dim nStartPtr As Integer
        Dim nPivotType As Integer, fNewPivot As Single, nNewPivotBar As Integer
        Dim fWTPivotHigh As Single, fWTMeasure As Single
        Dim anLBPivotBar() As Integer, anHBPivotBar() As Integer
        Dim afLBPivotVal() As Single, afHBPivotVal() As Single
        Dim bPivotSignalOK As Boolean
        Dim nPlotStartPtr As Integer
        Dim nBasisPeriods As Integer = 3

        ReDim anLBPivotBar(nBasisPeriods), anHBPivotBar(nBasisPeriods)
        ReDim fCBH(oDP.NumRec - 1), fCBL(oDP.NumRec - 1)
        ReDim afLBPivotVal(nBasisPeriods), afHBPivotVal(nBasisPeriods)

        'Generate high and low countbacks
        nStartPtr = 21
        ' At least 22 records are needed, because the pivot calculation starts at record 21.
        If nStartPtr >= oDP.NumRec Then
            Return False
        End If
        If ParameterValue(0) < 0 Then
            Return False
        End If

        ReDim afIndicator(oDP.NumRec - 1)
        ReDim anPivotRec(oDP.NumRec - 1)
        ReDim anPivotDir(oDP.NumRec - 1)
        ReDim anStartRec(oDP.NumRec - 1)

        afHigh = oDP.ArrHigh
        afLow = oDP.ArrLow
        afClose = oDP.ArrClose

        ' fCBH is built from highs and gives the short side's stop. fCBL is built from lows and
        ' gives the long side's stop. A Count below 1 makes this return False, so nothing is
        ' plotted.
        If Not CalculateCountback(0, oDP.NumRec, oDP.ArrHigh, CInt(ParameterValue(0)), True, fCBH) Then
            Return False
        End If
        If Not CalculateCountback(0, oDP.NumRec, oDP.ArrLow, CInt(ParameterValue(0)), False, fCBL) Then
            Return False
        End If

        ' Picks which stored pivot is reported as the start record, clamped to the four slots
        ' (nBasisPeriods + 1). For example, Count 3 gives slot 2.
        nPlotStartPtr = CInt(ParameterValue(0)) - 1
        If nPlotStartPtr > 3 Then nPlotStartPtr = 3
        If nPlotStartPtr < 0 Then nPlotStartPtr = 0

        'Start triple witching and calculations
        oIndicators.indInitializeWTPivots(afHigh, afLow, afClose, nPivotType, fNewPivot, _
                                         nNewPivotBar, _
                                         anLBPivotBar, afLBPivotVal, anHBPivotBar, _
                                         afHBPivotVal, bPivotSignalOK, _
                                         nBasisPeriods, nStartPtr)

        ' Records before nStartPtr keep 0 in every output array.
        For nRec As Integer = nStartPtr To oDP.NumRec - 1
            Dim fOldMeasure As Single = fWTPivotHigh
            Dim nOldPivotType As Integer = nPivotType

            fWTMeasure = CDevPivots.bCalculateGuppyPivots(afHigh(nRec), afLow(nRec), _
              afClose(nRec), afClose, nRec, nPivotType, fNewPivot, _
              nNewPivotBar, anLBPivotBar, afLBPivotVal, anHBPivotBar, _
              afHBPivotVal, bPivotSignalOK, fWTPivotHigh, fCBL, fCBH)


            ' On the bar where the direction flips, the record keeps the level that was broken,
            ' not the new trend's first level.
            afIndicator(nRec) = fWTPivotHigh
            anPivotRec(nRec) = nRec
            If nOldPivotType <> nPivotType Then
                'We have crossed. Update the previous indicator
                afIndicator(nRec) = fOldMeasure
            End If

            ' Searches back for the most recent low (long) or high (short) equal to the target.
            ' This finds the bar the level came from. Exact equality works because the target is
            ' one of the countback values, which are picked from those same series. If no bar
            ' matches, the record points to itself.
            For i As Integer = nRec To 0 Step -1
                If IIf(nPivotType > 0, afLow(i) = fWTPivotHigh, afHigh(i) = fWTPivotHigh) Then
                    anPivotRec(nRec) = i
                    Exit For
                End If
            Next i

            anPivotDir(nRec) = nPivotType
            ' The pivot history holds the reversals themselves. Lows are used while long and highs
            ' while short.
            anStartRec(nRec) = IIf(nPivotType > 0, anLBPivotBar(nPlotStartPtr), _
                                                   anHBPivotBar(nPlotStartPtr))
        Next nRec

        Return True
    End Function

    ''' <summary>
    ''' Appends one polyline to jagged arrays. X holds record indexes, XAnchor holds the source bar
    ''' of each level, and Y holds the level. nNumLines counts the lines in use. The outer arrays
    ''' may be longer than that.
    ''' </summary>
    Public Sub PlotPolyLine(ByVal nStartRec As Integer, ByVal nEndRec As Integer, _
                         ByVal afValues() As Single, ByVal anPivotRec() As Integer, _
                         ByVal nStyleIndex As Short, _
                         ByRef afX()() As Single, ByRef afXAnchor()() As Single, ByRef afY()() As Single, _
                         ByRef anNumPoints() As Integer, _
                         ByRef anStyleIndex() As Short, ByRef nNumLines As Integer)

        Dim nNumRec As Integer
        Dim nNewArraySize As Integer

        nNumRec = nEndRec - nStartRec + 1

        ' A single point cannot form a line, so it is dropped without counting a line.
        If nNumRec <= 1 Then
            Exit Sub
        End If

        'If there are no lines yet, we start from an empty array
        If nNumLines = 0 Then
            nNewArraySize = 0
        Else
            nNewArraySize = anNumPoints.Length()
        End If

        ' Make room for the new data
        If (nNumLines + 1 > nNewArraySize) Then
            ' Capacity grows in steps of 8. For example, the ninth line raises the capacity from 8
            ' to 16.
            nNewArraySize = nNewArraySize + 8
            ReDim Preserve afX(nNewArraySize - 1)
            ReDim Preserve afXAnchor(nNewArraySize - 1)
            ReDim Preserve afY(nNewArraySize - 1)
            ReDim Preserve anNumPoints(nNewArraySize - 1)
            ReDim Preserve anStyleIndex(nNewArraySize - 1)
        End If

        ' Each line's inner arrays hold exactly its own point count.
        ReDim Preserve afX(nNumLines)(nNumRec - 1)
        ReDim Preserve afXAnchor(nNumLines)(nNumRec - 1)
        ReDim Preserve afY(nNumLines)(nNumRec - 1)

        For i As Integer = 0 To nNumRec - 1
            afX(nNumLines)(i) = nStartRec + i
            afXAnchor(nNumLines)(i) = anPivotRec(nStartRec + i)
            afY(nNumLines)(i) = afValues(nStartRec + i)
        Next

        anNumPoints(nNumLines) = nNumRec
        anStyleIndex(nNumLines) = nStyleIndex
        nNumLines = nNumLines + 1


    End Sub

    ''' <summary>
    ''' For example, with bHigh True and nPeriods 3, highs 10, 12, 11, 9 give 12 at the last bar.
    ''' The count is 9 and then 11 back to 12.
    ''' </summary>
    Friend Shared Function CalculateCountback(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal afValues() As Single, _
ByVal nPeriods As Integer, ByVal bHigh As Boolean, ByRef afGuppyCBL() As Single) As Boolean

        'Notes: Returns a CountBack line. If bHigh is True, then this is a CBH
        ' Calculation, If bHigh is False, then this is CBL calculation. Periods
        ' Represents the number of times that a previous price must be exceeded
        ' In order to make a new countback.
        '
        'Param: nStartRec - The record to begin the calculation at
        'Param: nNumRec - The number of records to perform the calculation on.
        'Param: afValues - an array containing the values to perform the calculation on.
        'Param: nPeriods - an integer indicating how many times a price must be exceeded
        '    before we go short or long. nPeriods can be thought of as the number of bars
        '        to look backward. It is not one less.
        'Param: bHigh - True if we want to find a new countback highline, false if we want a countback low line.
        '              bHigh should be true for a high countback, and false for a low countback.
        'Param: afGuppyCBL - the calculated indicator array. Must already be redimed before this call.
        'Returns: True on Success, false on Failure.

        Dim afPoints() As Single        'Array holding price values for testing.
        Dim anIndex() As Integer        'Array holding the index locations corresponding ot each of the points.
        Dim nLastRec As Integer         'The last record we will try to calculate
        Dim i, j As Integer             'For Loop Iterators and Array Locations
        Dim nPointsCol As Integer          'A count of the number of elements in the array
        Dim nNewPointsCol As Integer       'The location in the rebuilt points array
        Dim nPointDepth As Integer      'A count of how many points we have kept over the last countback
        Dim nLastCurrentRec As Integer  'A count inticating the last current record we searched back to
        Dim nPoints As Integer          'The number of points we currently have
        Dim nCountbackPoint As Integer  'The number of points used for the current countback value

        ' afGuppyCBL must have a slot up to nStartRec + nNumRec - 1.
        nLastRec = nStartRec + nNumRec - 1

        'Error Checking
        If nStartRec < 0 Then Return False
        If nPeriods < 1 Then Return False
        If (afValues Is Nothing) OrElse (afValues.Length = 0) Then Return False

        'Initialization - We need 2X Periods to get through the initialization. 
        ReDim afPoints(2 * nPeriods)
        ReDim anIndex(2 * nPeriods)
        ' Slot 0 always holds the latest value. Each later slot holds an older value that is
        ' further from price: higher for bHigh, lower otherwise.
        afPoints(0) = afValues(nStartRec)
        nPointsCol = 1
        nPoints = 1
        ' With nStartRec 0, as both calls in this file pass, this loop only compares the first
        ' value with itself. So the line starts at that value.
        For i = 0 To nStartRec            ' Start at nStartRec and try to populate the array
            If IIf(bHigh, afValues(nStartRec - i) > afPoints(nPointsCol - 1), afValues(nStartRec - i) < afPoints(nPointsCol - 1)) Then
                afPoints(nPointsCol) = afValues(nStartRec - i)
                anIndex(nPointsCol) = nStartRec - i
                nPoints = nPoints + 1
                nPointsCol = nPointsCol + 1
                If nPointsCol = nPeriods OrElse nPointsCol > 2 * nPeriods Then
                    Exit For
                End If
            End If
        Next i

        'Set the first element of the countback array
        nCountbackPoint = System.Math.Min(nPoints, nPeriods)
        ' With fewer than nPeriods points found, the deepest point found is used instead.
        If nCountbackPoint > 0 Then afGuppyCBL(nStartRec) = afPoints(nCountbackPoint - 1)

        ' That was the hard part. Now all we need to do is start at where we left off and go to the last record
        For i = nStartRec + 1 To nLastRec
            ' The new value does not exceed the current top point, so it goes on top and every
            ' older point is kept.
            If IIf(bHigh, afValues(i) < afPoints(0), afValues(i) > afPoints(0)) Then   'We have a point that is closer. 
                ' Record it in the Points array
                nPoints = nPoints + 1                   'The next open point
                ' Resize the Array if necessary
                If nPoints > afPoints.Length Then
                    ' Adds headroom of 10 so that a run of closer values does not resize on every
                    ' bar.
                    ReDim Preserve afPoints(nPoints + 10)
                    ReDim Preserve anIndex(nPoints + 10)
                End If
                'Move everything in the points column down
                For j = 1 To nPoints - 1
                    ' Copies from the bottom up, so no point is overwritten before it moves.
                    afPoints(nPoints - j) = afPoints(nPoints - j - 1)
                    anIndex(nPoints - j) = anIndex(nPoints - j - 1)
                Next j
                'Add the new point to the top of the list.
                afPoints(0) = afValues(i)
                anIndex(0) = i
            Else                                        'Not a closer value
                ' If the new value exceeds every kept point, j ends at nPoints, so no old point is
                ' kept and all slots are rebuilt by the backward scan.
                For j = 1 To nPoints - 1                            'Find the lower point
                    If IIf(bHigh, afValues(i) < afPoints(j), afValues(i) > afPoints(j)) Then Exit For
                Next j
                afPoints(0) = afValues(i)
                anIndex(0) = i
                nPointDepth = 1
                For nNewPointsCol = 1 To nPoints - j                'Save the juice
                    ' Copying forward in place loses nothing, because j is at least 1, so each
                    ' source index is at or past its destination.
                    afPoints(nNewPointsCol) = afPoints(j + nNewPointsCol - 1)
                    anIndex(nNewPointsCol) = anIndex(j + nNewPointsCol - 1)
                    nPointDepth = nPointDepth + 1
                Next nNewPointsCol
                ' Find the rest of your points in addition to the current point
                For nNewPointsCol = nPoints - j + 1 To nPeriods - 1
                    ' Searches back from just before the previous point's bar for the first value
                    ' that is further from price.
                    nLastCurrentRec = anIndex(nNewPointsCol - 1) - 1
                    For nRec As Integer = nLastCurrentRec To 0 Step -1
                        If IIf(bHigh, afValues(nRec) > afPoints(nNewPointsCol - 1), afValues(nRec) < afPoints(nNewPointsCol - 1)) Then
                            afPoints(nNewPointsCol) = afValues(nRec)
                            anIndex(nNewPointsCol) = nRec
                            nPointDepth = nPointDepth + 1
                            Exit For
                        End If
                    Next nRec
                    ' Stops when no further point was found, so no slot is searched from or counted
                    ' twice.
                    If nPointDepth <= nNewPointsCol Then Exit For
                Next nNewPointsCol
                nPoints = nPointDepth
            End If
            'Calculation the current record
            nCountbackPoint = System.Math.Min(nPeriods, nPoints)
            ' The countback value is the nPeriods-th point, counting the current bar as the first.
            If nCountbackPoint > 0 Then afGuppyCBL(i) = afPoints(nCountbackPoint - 1)
        Next i

        Return True
    End Function
#End Region

End Class
