' Turns the patterns that a trendline search finds on one indicator series into long and short
' trading signals, and builds the parameter and line lists such a system exposes. RunSignals first
' fills the leading Single.MinValue entries of the indicator and then has CPatternTrendlines find
' patterns. FilterSignals or FilterSignalsBySlope then keeps the results whose line, projected by
' LineValue to the pattern's end bar, passes the thresholds, and RecordSignals and PlotSignals add
' and draw the results that remain. The parameter and line lists are built by joining indicator,
' editable trendline and system entries in that order. WriteParametersBack and WriteLinesBack walk
' the same order back, so the editable flags set by OverrideEditableParameters must not change
' between loading and writing back.
Option Explicit On

Imports EldeLin
Imports OSIndicators

Public Module modTLBSystemUtils
    Public Const mfMAX_BARS As Single = 500

#Region "Parms and Lines structures"
#Region "Parms and Lines"
    ''' <summary>
    ''' Parallel arrays indexed by parameter number, NumParameters entries each, copied slot by slot
    ''' into the combined lists by LoadParameters.
    ''' </summary>
    Public Structure structParms
        Dim NumParameters As Integer
        Dim ParameterName() As String
        Dim ParameterType() As enuParamType
        Dim ParameterFixedValue() As Single
        Dim ParameterDisplayMin() As Single
        Dim ParameterDisplayMax() As Single
        Dim ParameterUsesUnit() As Boolean
        Dim ParameterOptimized() As Boolean
        Dim ParameterIncrementValue() As Single
        Dim EnumCount() As Integer
        ''' <summary>
        ''' Jagged: one names array and one values array per parameter. PrepTLBParms leaves both
        ''' Nothing, with EnumCount 0, for its non-enumerated parameters.
        ''' </summary>
        Dim EnumNames()() As String
        Dim EnumValues()() As Integer
    End Structure

    ''' <summary>
    ''' Parallel arrays indexed by line number. LoadLines appends them after the indicator and
    ''' trendline lines.
    ''' </summary>
    Public Structure structLines
        Dim NumLines As Integer
        Dim LineName() As String
        Dim LineColor() As System.Drawing.Color
        Dim LineStyle() As enuLineStyle
    End Structure
#End Region

    'Parm lists
#Region "Parm Enums"
    ''' <summary>
    ''' Positions of the system parameters inside structParms: index 0 is "Short Above" and index 1
    ''' is "Long Below". enuNumParameters equals the count (2), and PrepTLBParms asserts its array
    ''' sizes against it.
    ''' </summary>
    Public Enum enuPARMS
        enuParmShortAbove = 0
        enuParmLongBelow = 1
        enuNumParameters
    End Enum

#End Region
#End Region

    ''' <summary>
    ''' Clears the editable flag of these trendline parameters. LoadParameters and
    ''' WriteParametersBack skip non-editable trendline parameters, so this must run before both, or
    ''' the combined parameter slots shift.
    ''' </summary>
    Public Sub OverrideEditableParameters(ByVal oTrendlines As CPatternTrendlines)
        ' Pivots Term and Min Pivots on Trendline stay editable.
        oTrendlines.mabParmIsEditable(CPatternTrendlines.enuParms.enuParmDrawATRBand) = False
        oTrendlines.mabParmIsEditable(CPatternTrendlines.enuParms.enuParmMaxLength) = False
        oTrendlines.mabParmIsEditable(CPatternTrendlines.enuParms.enuParmMaxDistPnts) = False

        oTrendlines.mabParmIsEditable(CPatternTrendlines.enuParms.enuParmFindReversals) = False
        oTrendlines.mabParmIsEditable(CPatternTrendlines.enuParms.enuParmMinLength) = False
        oTrendlines.mabParmIsEditable(CPatternTrendlines.enuParms.enuParmMinDistPnts) = False
        oTrendlines.mabParmIsEditable(CPatternTrendlines.enuParms.enuParmMinAngle) = False
        oTrendlines.mabParmIsEditable(CPatternTrendlines.enuParms.enuParmMaxAngle) = False
        oTrendlines.mabParmIsEditable(CPatternTrendlines.enuParms.enuParmPatterns) = False

    End Sub

    ''' <summary>
    ''' Returns whatever FindIndicatorPatterns produces for records nStartRec to nEndRec. The
    ''' filtering, recording and plotting are done separately by the caller through the functions
    ''' below.
    ''' </summary>
    Public Function RunSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, _
                            ByRef oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, _
                            ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean, _
                                 ByVal oTrendline As CPatternTrendlines, ByVal oInd As CIndicatorBase, _
                            ByVal afInd() As Single) As CPatternBase.TypePatternResult()
        Dim atResults() As CPatternBase.TypePatternResult

        ' The whole series is cleaned, not just the requested range. afInd is ByVal here, so if it
        ' is all Single.MinValue only this local reference becomes Nothing, and that Nothing is
        ' what the pattern search receives.
        RemoveFltFloor(afInd, 0, oDP.NumRec - 1)

        ' atResults is still Nothing when it is handed to the search.
        atResults = oTrendline.FindIndicatorPatterns(oDP, oIndicators, atResults, nStartRec, nEndRec, afInd)

        Return atResults
    End Function

    ''' <summary>
    ''' Keeps a short result (direction -1) when its projected line value at the end bar is above
    ''' fShortAbove, and a long result (direction 1) when it is below fLongBelow. Results with any
    ''' other direction, or with a date outside [nStart, nEnd], are dropped. Returns Nothing for
    ''' Nothing input, and an empty array when nothing passes.
    ''' </summary>
    Public Function FilterSignals(ByVal nStart As Integer, ByVal nEnd As Integer, _
            ByVal fShortAbove As Single, ByVal fLongBelow As Single, ByVal fCenterVal As Single, _
            ByVal bMustCrossCenter As Boolean, _
            ByVal oDP As CNSDPBase, ByVal afInd() As Single, ByVal atResults() As CPatternBase.TypePatternResult) As CPatternBase.TypePatternResult()
        Dim atFilteredResults() As CPatternBase.TypePatternResult
        Dim nFilteredResults As Integer
        Dim fLV, fIV As Single
        Dim nEndIndex, nStartIndex As Integer
        Dim i, nNumBars As Integer

        If atResults Is Nothing Then Return Nothing

        ' Sized for the worst case, in which every result passes, then trimmed at the end.
        ReDim atFilteredResults(UBound(atResults, 1))

        'walk thru previously found, unfiltered results:
        For i = 0 To UBound(atResults)
            nStartIndex = oDP.FindRecordByDate(atResults(i).dStartDate)
            nEndIndex = oDP.FindRecordByDate(atResults(i).dEndDate)

            ' FindRecordByDate gives -1 for a date it cannot place, so both the -1 checks and the
            ' range bounds are needed. The start bar may lie after nEnd as long as the end bar is
            ' within range.
            If nStartIndex >= 0 AndAlso nStartIndex >= nStart AndAlso _
                nEndIndex >= 0 AndAlso nEndIndex >= nStart AndAlso _
                nEndIndex <= nEnd Then
                fIV = afInd(nStartIndex)
                ' fIV is the raw indicator value where the pattern starts, while fLV is the fitted
                ' line evaluated at the end bar, not afInd at that bar.
                fLV = LineValue(nEndIndex, atResults(i), oDP, afInd)


                nNumBars = nEndIndex - nStartIndex + 1

                ' Example: fShortAbove 70 and fLongBelow 30. A short with fLV 75 passes; a long
                ' with fLV 35 does not.
                If (atResults(i).nDirection = -1 And fLV > fShortAbove) OrElse _
                        (atResults(i).nDirection = 1 And fLV < fLongBelow) Then
                    ' The crossing test treats values equal to the center as below it. With center
                    ' 50, fIV 45 and fLV 72, the Xor gives True and the result is kept; with fIV
                    ' 50 and fLV 50 it is dropped.
                    If (bMustCrossCenter = True AndAlso ((fIV <= fCenterVal) Xor (fLV <= fCenterVal))) OrElse _
                       bMustCrossCenter = False Then
                        atFilteredResults(nFilteredResults) = atResults(i)
                        nFilteredResults += 1
                    End If
                End If
            End If
        Next i

        ' With zero kept, this gives a zero-length array, not Nothing.
        ReDim Preserve atFilteredResults(nFilteredResults - 1)

        Return atFilteredResults
    End Function

    ''' <summary>
    ''' Same range checks and output shape as FilterSignals, but the thresholds are compared with
    ''' the indicator's move per bar, measured in ATR units, instead of with the line value itself.
    ''' </summary>
    Public Function FilterSignalsBySlope(ByVal nStart As Integer, ByVal nEnd As Integer, _
        ByVal fShortAbove As Single, ByVal fLongBelow As Single, ByVal fCenterVal As Single, _
        ByVal oIndicators As CIndicatorLibBase, ByVal oDP As CNSDPBase, ByVal afInd() As Single, _
        ByVal atResults() As CPatternBase.TypePatternResult) As CPatternBase.TypePatternResult()
        Dim atFilteredResults() As CPatternBase.TypePatternResult
        Dim nFilteredResults As Integer
        Dim fLV, fIV, fATR, fSlope As Single
        Dim nEndIndex, nStartIndex As Integer
        Dim i, nNumBars, nNumResults As Integer

        If atResults Is Nothing Then Return Nothing

        ReDim atFilteredResults(UBound(atResults, 1))

        'walk thru previously found, unfiltered results:
        For i = 0 To UBound(atResults)
            nStartIndex = oDP.FindRecordByDate(atResults(i).dStartDate)
            nEndIndex = oDP.FindRecordByDate(atResults(i).dEndDate)

            If nStartIndex >= 0 AndAlso nStartIndex >= nStart AndAlso _
                nEndIndex >= 0 AndAlso nEndIndex >= nStart AndAlso _
                nEndIndex <= nEnd Then
                fIV = afInd(nStartIndex)
                fLV = LineValue(nEndIndex, atResults(i), oDP, afInd)


                nNumBars = nEndIndex - nStartIndex + 1

                ' Absolute change from the start value to the projected end value, divided by ATR
                ' times the bar count. Example: fIV 40, fLV 60, ATREx 2 over 5 bars gives |20 /
                ' 10| = 2.
                fSlope = Math.Abs((fLV - fIV) / (oDP.ATREx(nEndIndex, nNumBars) * nNumBars))

                ' fSlope is never negative, so a short passes when it exceeds fShortAbove, and a
                ' long passes when its negated value is below fLongBelow. With fSlope 2 and
                ' fLongBelow -1, -2 < -1 and the long is kept.
                If (atResults(i).nDirection = -1 And fSlope > fShortAbove) OrElse _
                        (atResults(i).nDirection = 1 And -fSlope < fLongBelow) Then
                    atFilteredResults(nFilteredResults) = atResults(i)
                    nFilteredResults += 1
                End If
            End If
        Next i

        ReDim Preserve atFilteredResults(nFilteredResults - 1)

        Return atFilteredResults
    End Function

    ''' <summary>
    ''' Projects a result's line to bar nX3. The pattern is rebuilt from the result's dates and blob
    ''' data, and two (bar, value) points are taken from afInd: the key's start record and the
    ''' blob's nLastTouch. They go to CLeastSquares.PointSlope, and CLeastSquares.Value evaluates
    ''' the resulting slope and intercept at nX3.
    ''' </summary>
    Private Function LineValue(ByVal nX3 As Integer, ByVal tResult As CPatternBase.TypePatternResult, _
                               ByVal oDP As CNSDPBase, ByVal afInd() As Single) As Single
        Dim dLS_Slope, dLS_Intercept As Double
        Dim dB As Single
        Dim nStartIndex, nEndIndex As Integer
        Dim fSlope As Single
        Dim fCorrelationCoef As Single

        Dim tSdLn As modCommonPattern.structPatterns

        ' The decode below reads tKey.nStartRec and tKey.nEndRec, so this rebuild must run first
        ' to fill the key.
        Dim bErr As Boolean = tSdLn.RebuildPattern(tResult, oDP)

        ' The blob is decoded against oDP.NumRec and the key's record range. Its bHasError flag is
        ' merged with the rebuild's error flag.
        tSdLn.oBlob = CPatternTrendlines.CBlob.DecodeBlob(tResult.anBlobData, tSdLn.tKey.nStartRec, _
                                                          tSdLn.tKey.nEndRec, oDP.NumRec)
        bErr = bErr Or DirectCast(tSdLn.oBlob, CPatternTrendlines.CBlob).bHasError
        ' On a rebuild or decode error the function returns NaN. Every filter comparison with NaN
        ' is False, so the result is dropped.
        If bErr Then
            Return Single.NaN
        Else
            nStartIndex = tSdLn.tKey.nStartRec
            ' dB holds the indicator value at the first point of the line.
            dB = afInd(nStartIndex)

            ' fSlope holds the indicator value at the last touch point, the second point of the
            ' line, not a slope.
            nEndIndex = (DirectCast(tSdLn.oBlob, CPatternTrendlines.CBlob)).nLastTouch
            fSlope = afInd(nEndIndex)

            CLeastSquares.PointSlope(nStartIndex, dB, nEndIndex, fSlope, dLS_Slope, dLS_Intercept, fCorrelationCoef)

            Dim fVal As Single = CSng(CLeastSquares.Value(dLS_Slope, dLS_Intercept, nX3))

            Return fVal
        End If
    End Function

    ''' <summary>
    ''' Adds one signal per result at its end bar, priced at the indicator value there. Results
    ''' whose end date is not found are skipped.
    ''' </summary>
    Public Sub RecordSignals(ByVal atResults() As CPatternBase.TypePatternResult, ByVal oDP As CNSDPBase, ByRef oSignals As CSignalsBase, ByVal afInd() As Single)
        Dim nEndIndex As Integer
        Dim nLastIndex As Integer = -1
        Dim nSignal As enuSignals
        Dim i As Integer

        If atResults Is Nothing Then Exit Sub

        For i = 0 To UBound(atResults)
            nEndIndex = oDP.FindRecordByDate(atResults(i).dEndDate)
            If nEndIndex <> -1 Then
                ' Direction 1 records a long signal and any other direction a short
                ' one.
                nSignal = CType(IIf(atResults(i).nDirection = 1, enuSignals.enuSignalsLong, enuSignals.enuSignalsShort), enuSignals)
                ' Only consecutive results that end on the same bar are collapsed, keeping the
                ' first one's direction. End bars 100, 100, 105, 100 add signals at 100, 105 and
                ' 100.
                If nEndIndex <> nLastIndex Then
                    oSignals.AddSignalToPlot(nSignal, nEndIndex, afInd(nEndIndex), enuPCDChartZone.enuChartZoneNone)
                    nLastIndex = nEndIndex
                End If
            End If
        Next i

    End Sub



    ''' <summary>
    ''' Does nothing without a plot target or results. Otherwise it draws the patterns, then the
    ''' signals in the style that suits the chart kind.
    ''' </summary>
    Public Sub PlotSignals(ByVal atResults() As CPatternBase.TypePatternResult, ByVal oDP As CNSDPBase, ByRef oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean, ByVal oTrendline As CPatternTrendlines, ByVal oInd As CIndicatorBase, ByVal afInd() As Single,
                           ByVal afMin() As Single, ByVal afMax() As Single, ByVal bPriceChart As Boolean)

        If oPlot Is Nothing Then Exit Sub

        If atResults Is Nothing Then Exit Sub

        oTrendline.PlotIndicatorPatterns(oDP, oIndicators, oPlot, atResults, afInd, afMin, afMax, bPriceChart)

        ' A price chart gets the volume-style signal plot. An indicator chart gets the full signal
        ' plot, with afInd supplied for both series arguments.
        If bPriceChart Then
            oPlot.PlotVolumeSignals(oSignals)
        Else
            oPlot.PlotFullSignals(oSignals, afInd, afInd)
        End If
    End Sub
    ''' <summary>
    ''' Scans nStartRec to nEndRec for the first value that is not Single.MinValue. That value then
    ''' overwrites every element from index 0 up to it, regardless of nStartRec. Example: [MinValue,
    ''' MinValue, 3.2, 4.0] becomes [3.2, 3.2, 3.2, 4.0].
    ''' </summary>
    Public Sub RemoveFltFloor(ByRef afInd() As Single, ByVal nStartRec As Integer, ByVal nEndRec As Integer)
        Dim i, j As Integer

        For i = nStartRec To nEndRec
            If afInd(i) <> Single.MinValue Then
                Exit For
            End If
        Next i
        ' When the loop runs to the end without exiting, i is nEndRec + 1, which means every value
        ' in the range was Single.MinValue.
        If i > nEndRec Then
            afInd = Nothing
        Else
            ' If the first value is already valid, i - 1 is below 0 and nothing is written.
            For j = 0 To i - 1
                afInd(j) = afInd(i)
            Next j

        End If
    End Sub

    ''' <summary>
    ''' nSelectedPivotTerms is a bit mask over the terms from short to long: bit 1 is the first
    ''' term, bit 2 the next, and so on. A mask of 5 (binary 101) selects the first and third terms.
    ''' The loop steps through enuTerm values one at a time, so the bit order follows their numeric
    ''' order.
    ''' </summary>
    Public Sub PlotPivots(ByVal afInd() As Single, ByVal nSelectedPivotTerms As CTrendline.enuPivotTerms, _
                          ByVal nLineIndex As Integer, ByVal nExtensionIndex As Integer, ByVal oPlot As CSystemPlotBase, _
                          ByVal oDP As CNSDPBase, ByVal anLineColor() As Integer, ByVal anLineStyle() As enuLineStyle, _
                          ByVal anLineWidth() As Short, ByVal afMin() As Single, ByVal afMax() As Single, _
                          ByVal oIndicators As CIndicatorLibBase)
        Dim nIndex As Integer
        Dim eTerm As enuTerm
        Dim oLines As New CMultiLines
        ' The same indicator array is passed as both data series, so the pivots are found on the
        ' indicator itself.
        Dim oTLData As New CTrendline.structData(afInd, afInd, Nothing, oDP, True)

        nIndex = 1
        For eTerm = enuTerm.enuTermShort To enuTerm.enuTermLong
            If (nSelectedPivotTerms And nIndex) <> 0 Then
                ' A term whose pivot points cannot be initialised adds no lines. The other
                ' selected terms still draw.
                If oTLData.InitPivotPoints(eTerm, oIndicators) Then
                    GetPivotLines(nLineIndex, nExtensionIndex, False, oLines, oTLData)
                End If
            End If
            nIndex <<= 1
        Next eTerm

        ' Lines from every selected term are gathered in one CMultiLines and drawn in a single
        ' call. The line index passed to GetPivotLines selects the colour, style and width
        ' entries.
        oLines.PlotFullMultiLine(anLineColor, anLineStyle, anLineWidth, oPlot, afMin, afMax)

    End Sub

    ''' <summary>
    ''' Joins successive pivots from CTrendline.GetNextPivot with straight segments. Each pivot's
    ''' value is read from the data series that the pivot was reported in. With bShowExtensions,
    ''' each pivot also gets two extension segments drawn at nOldPivot with nExtensionLineIndex.
    ''' Lines are appended to oLines, and nothing is cleared.
    ''' </summary>
    Public Sub GetPivotLines(ByVal nLineIndex As Integer, ByVal nExtensionLineIndex As Integer, _
                             ByVal bShowExtensions As Boolean, ByRef oLines As CMultiLines, _
                             ByVal oTLData As CTrendline.structData)
        Dim nOldPivot As Integer
        Dim eLastTerm As CTrendline.enuDataSelection
        Dim nPrevPivot As Integer
        Dim ePrevTerm As CTrendline.enuDataSelection
        ' Starts at -1 for the first GetNextPivot call; after that the call advances it.
        Dim nLastPivot As Integer = -1

        ' With no first pivot, no line is added.
        If Not CTrendline.GetNextPivot(oTLData, eLastTerm, nLastPivot, nOldPivot) Then
            Return
        End If

        ' Extension segments: a level segment at the last pivot's value, from the last pivot to
        ' nOldPivot. Then a segment at nOldPivot from that level to nOldPivot's own value in the
        ' same series.
        If bShowExtensions Then
            oLines.AddNewLine(nLastPivot, oTLData.ArrData(eLastTerm)(nLastPivot), _
                              nOldPivot, oTLData.ArrData(eLastTerm)(nLastPivot), _
                              nExtensionLineIndex, enuBoxStyle.enuBoxStyleNone, oTLData.oDP)
            oLines.AddNewLine(nOldPivot, oTLData.ArrData(eLastTerm)(nLastPivot), _
                              nOldPivot, oTLData.ArrData(eLastTerm)(nOldPivot), _
                              nExtensionLineIndex, enuBoxStyle.enuBoxStyleNone, oTLData.oDP)
        End If

        ' The first pivot only becomes the start point. The segments between pivots begin with the
        ' second pivot found.
        nPrevPivot = nLastPivot
        ePrevTerm = eLastTerm

        Do While CTrendline.GetNextPivot(oTLData, eLastTerm, nLastPivot, nOldPivot)
            ' The segment runs from the previous pivot's value in its own series to the current
            ' pivot's value in its series, so consecutive pivots may come from different data
            ' selections.
            oLines.AddNewLine(nPrevPivot, oTLData.ArrData(ePrevTerm)(nPrevPivot), _
                              nLastPivot, oTLData.ArrData(eLastTerm)(nLastPivot), _
                              nLineIndex, enuBoxStyle.enuBoxStyleNone, oTLData.oDP)

            If bShowExtensions Then
                oLines.AddNewLine(nLastPivot, oTLData.ArrData(eLastTerm)(nLastPivot), _
                                  nOldPivot, oTLData.ArrData(eLastTerm)(nLastPivot), _
                                  nExtensionLineIndex, enuBoxStyle.enuBoxStyleNone, oTLData.oDP)
                oLines.AddNewLine(nOldPivot, oTLData.ArrData(eLastTerm)(nLastPivot), _
                                  nOldPivot, oTLData.ArrData(eLastTerm)(nOldPivot), _
                                  nExtensionLineIndex, enuBoxStyle.enuBoxStyleNone, oTLData.oDP)
            End If

            nPrevPivot = nLastPivot
            ePrevTerm = eLastTerm
        Loop

    End Sub


    ''' <summary>
    ''' Fills the output arrays in order: indicator lines, then trendline lines, then system lines.
    ''' The caller must size them to hold all three counts; nNumLines is not used to check.
    ''' WriteLinesBack relies on the same order for the first two blocks.
    ''' </summary>
    Public Sub LoadLines(ByVal oInd As CIndicatorBase, ByVal oTrendlines As CPatternTrendlines, ByVal nNumLines As Integer, ByRef asLineName() As String, ByRef anLineColor() As System.Drawing.Color, ByRef anLineStyle() As enuLineStyle, ByRef tSysParms As structLines)
        Dim i, j As Integer

        j = 0
        For i = 0 To oInd.NumLines - 1
            asLineName(j) = oInd.LineName(i)
            anLineColor(j) = oInd.LineColor(i)
            anLineStyle(j) = oInd.LineStyle(i)
            j += 1
        Next i

        'oTrendline
        For i = 0 To oTrendlines.NumLines - 1
            asLineName(j) = oTrendlines.LineName(i)
            anLineColor(j) = oTrendlines.LineColor(i)
            anLineStyle(j) = oTrendlines.LineStyle(i)
            j += 1
        Next i

        For i = 0 To tSysParms.NumLines - 1
            asLineName(j) = tSysParms.LineName(i)
            anLineColor(j) = tSysParms.LineColor(i)
            anLineStyle(j) = tSysParms.LineStyle(i)
            j += 1
        Next i

    End Sub

    ''' <summary>
    ''' The output arrays are filled in this order: indicator parameters, then the editable
    ''' trendline parameters, then the system parameters. Slots past those are left to the caller.
    ''' </summary>
    Public Sub LoadParameters(ByVal oInd As CIndicatorBase, ByVal oTrendlines As CPatternTrendlines, ByVal nNumParms As Integer, _
                              ByRef asParamName() As String, ByRef anParamType() As enuParamType, ByRef afDefault() As Single, _
                              ByRef afMinimum() As Single, ByRef afMaximum() As Single, ByRef abUsesUnit() As Boolean, _
                              ByRef abOptimize() As Boolean, ByRef afIncrement() As Single, ByRef asEnumNames()() As String, _
                              ByRef anEnumValues()() As Integer, ByRef anEnumCount() As Integer, ByRef tSysParms As structParms)
        Dim i, j As Integer

        j = 0
        For i = 0 To oInd.NumParameters - 1
            LoadParameter(oInd, i, j, asParamName, anParamType, afDefault, afMinimum, afMaximum, abUsesUnit, abOptimize, afIncrement, asEnumNames, anEnumValues, anEnumCount)
            j += 1
        Next i

        'oTrendline
        For i = 0 To oTrendlines.NumParameters - 1
            ' Only editable trendline parameters take a slot, so the slot numbers of later
            ' parameters depend on OverrideEditableParameters.
            If oTrendlines.ParameterEditable(i) Then
                LoadParameter(oTrendlines, i, j, asParamName, anParamType, afDefault, afMinimum, afMaximum, abUsesUnit, abOptimize, afIncrement, asEnumNames, anEnumValues, anEnumCount)
                j += 1
            End If
        Next i

        ' The system parameters go last. Their enum arrays are the structure's own array objects,
        ' so changing them through these outputs also changes tSysParms.
        For i = 0 To tSysParms.NumParameters - 1
            asParamName(j) = tSysParms.ParameterName(i)
            anParamType(j) = tSysParms.ParameterType(i)
            afDefault(j) = tSysParms.ParameterFixedValue(i)
            afMinimum(j) = tSysParms.ParameterDisplayMin(i)
            afMaximum(j) = tSysParms.ParameterDisplayMax(i)
            abUsesUnit(j) = tSysParms.ParameterUsesUnit(i)
            abOptimize(j) = tSysParms.ParameterOptimized(i)
            afIncrement(j) = tSysParms.ParameterIncrementValue(i)
            asEnumNames(j) = tSysParms.EnumNames(i)
            anEnumValues(j) = tSysParms.EnumValues(i)
            anEnumCount(j) = tSysParms.EnumCount(i)
            j += 1
        Next i

    End Sub

    ''' <summary>
    ''' Copies parameter i of oFrom into slot j of the output arrays. The caller advances j.
    ''' </summary>
    Private Sub LoadParameter(ByVal oFrom As CPlottableBase, ByVal i As Integer, ByVal j As Integer, _
                              ByRef asParamName() As String, ByRef anParamType() As enuParamType, ByRef afDefault() As Single, _
                              ByRef afMinimum() As Single, ByRef afMaximum() As Single, ByRef abUsesUnit() As Boolean, _
                              ByRef abOptimize() As Boolean, ByRef afIncrement() As Single, ByRef asEnumNames()() As String, _
                              ByRef anEnumValues()() As Integer, ByRef anEnumCount() As Integer)
        asParamName(j) = oFrom.ParameterName(i)
        anParamType(j) = oFrom.ParameterType(i)
        afDefault(j) = oFrom.ParameterFixedValue(i)
        afMinimum(j) = oFrom.ParameterDisplayMin(i)
        afMaximum(j) = oFrom.ParameterDisplayMax(i)
        abUsesUnit(j) = oFrom.ParameterUsesUnit(i)
        abOptimize(j) = oFrom.ParameterOptimized(i)
        afIncrement(j) = oFrom.ParameterIncrementValue(i)
        ' The enum count comes back from ParameterDisplayEnum, which is also given this slot's
        ' values and names arrays.
        anEnumCount(j) = oFrom.ParameterDisplayEnum(i, anEnumValues(j), asEnumNames(j))
    End Sub

    '----------------------------------------------------
    'WriteParametersBack 
    Public Sub WriteParametersBack(ByVal oMe As CSystemBase, ByVal oInd As CIndicatorBase, ByVal oTrendlines As CPatternTrendlines)
        Dim i, j As Integer

        ' Reads the combined parameter values in the order LoadParameters wrote them. The system
        ' parameters after these two blocks are left to the caller.
        j = 0
        For i = 0 To oInd.NumParameters - 1
            oInd.ParameterValue(i) = oMe.ParameterValue(j)
            j += 1
        Next i

        'oTrendline
        For i = 0 To oTrendlines.NumParameters - 1
            ' Slots are consumed only for editable parameters, matching LoadParameters. If the
            ' editable set changed in between, values land on the wrong parameters.
            If oTrendlines.ParameterEditable(i) Then
                oTrendlines.ParameterValue(i) = oMe.ParameterValue(j)
                j += 1
            End If
        Next i
    End Sub

    '----------------------------------------------------
    'WriteLinesBack 
    Public Sub WriteLinesBack(ByVal oMe As CSystemBase, ByVal oInd As CIndicatorBase, ByVal oTrendlines As CPatternTrendlines)
        Dim i, j As Integer

        ' Copies colour, style and width back in LoadLines order: indicator lines first, then
        ' trendline lines. The system lines at the end are not written here.
        j = 0
        For i = 0 To oInd.NumLines - 1
            oInd.LineColor(i) = oMe.LineColor(j)
            oInd.LineStyle(i) = oMe.LineStyle(j)
            oInd.LineWidth(i) = oMe.LineWidth(j)
            j += 1
        Next i

        'oTrendline
        For i = 0 To oTrendlines.NumLines - 1
            oTrendlines.LineColor(i) = oMe.LineColor(j)
            oTrendlines.LineStyle(i) = oMe.LineStyle(j)
            oTrendlines.LineWidth(i) = oMe.LineWidth(j)
            j += 1
        Next i
    End Sub
    '----------------------------------------------------
    Public Sub PrepTLBParms(ByVal mfCENTER_VALUE As Single, ByVal mfLOWEST_VALUE As Single, ByVal mfHIGHEST_VALUE As Single, ByVal mfIncrement_Value As Single, ByVal fShortAbove As Single, ByVal fLongBelow As Single, _
                           ByRef mnNumSystemParms As Integer, ByRef mnNumSystemLines As Integer, ByRef tSysParms As structParms, ByRef tSysLines As structLines)
        '----------------------------------------------------
        'set default parameter values
        fShortAbove = mfCENTER_VALUE
        ' Both defaults become the center value, whatever was passed. The two parameters are
        ' ByVal, so the caller's variables are not changed.
        fLongBelow = mfCENTER_VALUE

#Region "Miscellaneous Parameters"
        With tSysParms
            .ParameterName = New String() {"Short Above", "Long Below"}
            .ParameterType = New enuParamType() {enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeFloat}
            .ParameterFixedValue = New Single() {fShortAbove, fLongBelow}
            ' Short Above ranges from center to highest and Long Below from lowest to center.
            ' Example: center 50, lowest 0, highest 100 gives 50–100 and 0–50, with both defaults
            ' at 50.
            .ParameterDisplayMin = New Single() {mfCENTER_VALUE, mfLOWEST_VALUE}
            .ParameterDisplayMax = New Single() {mfHIGHEST_VALUE, mfCENTER_VALUE}
            .ParameterUsesUnit = New Boolean() {False, False}
            .ParameterOptimized = New Boolean() {False, False}
            .ParameterIncrementValue = New Single() {mfIncrement_Value, mfIncrement_Value}
            'no enumerated parameters
            .EnumCount = New Integer() {0, 0}
            .EnumNames = New String()() {Nothing, Nothing}
            .EnumValues = New Integer()() {Nothing, Nothing}
            .NumParameters = 2
            ' The ByRef counts tell the caller how many system entries LoadParameters and
            ' LoadLines will append.
            mnNumSystemParms = 2

        End With

#End Region

#Region "Plotted Lines"
        'LINES
        With tSysLines
            .LineName = New String() {"Pivots"}
            .LineColor = New System.Drawing.Color() {Drawing.Color.Black}
            .LineStyle = New enuLineStyle() {enuLineStyle.enuLineStyleSolid}
            ' NumLines is derived from the name array, so adding a name here without matching
            ' colour and style entries trips the line asserts below.
            .NumLines = .LineName.Length

            mnNumSystemLines = .NumLines

        End With
#End Region

        ' Debug builds check that every parameter array has exactly enuNumParameters entries, so
        ' the enuPARMS indexes and the array order stay in step.
        Debug.Assert(UBound(tSysParms.ParameterName) = CInt(enuPARMS.enuNumParameters) - 1)
        Debug.Assert(UBound(tSysParms.ParameterType) = CInt(enuPARMS.enuNumParameters) - 1)
        Debug.Assert(UBound(tSysParms.ParameterFixedValue) = CInt(enuPARMS.enuNumParameters) - 1)
        Debug.Assert(UBound(tSysParms.ParameterDisplayMin) = CInt(enuPARMS.enuNumParameters) - 1)
        Debug.Assert(UBound(tSysParms.ParameterDisplayMax) = CInt(enuPARMS.enuNumParameters) - 1)
        Debug.Assert(UBound(tSysParms.ParameterUsesUnit) = CInt(enuPARMS.enuNumParameters) - 1)
        Debug.Assert(UBound(tSysParms.EnumNames) = CInt(enuPARMS.enuNumParameters) - 1)
        Debug.Assert(UBound(tSysParms.EnumValues) = CInt(enuPARMS.enuNumParameters) - 1)
        Debug.Assert(UBound(tSysParms.EnumCount) = CInt(enuPARMS.enuNumParameters) - 1)
        Debug.Assert(UBound(tSysParms.ParameterOptimized) = CInt(enuPARMS.enuNumParameters) - 1)
        Debug.Assert(UBound(tSysParms.ParameterIncrementValue) = CInt(enuPARMS.enuNumParameters) - 1)
        Debug.Assert(UBound(tSysLines.LineColor) = tSysLines.NumLines - 1)
        Debug.Assert(UBound(tSysLines.LineStyle) = tSysLines.NumLines - 1)
    End Sub

End Module
