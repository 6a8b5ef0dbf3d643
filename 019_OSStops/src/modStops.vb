' Builds price-chart drawings and stop levels for callers. PlotPriceZigZag turns pivot-point
' record indices from the data provider into a high/low polyline and plots it. Line drawings take
' two steps. First, PlotLine or PlotPolyLine append to caller-owned growable arrays, passed by
' reference with a running line count. Then PlotPriceMultiLine or PlotPriceMultiPolyLine repack
' those arrays into 2D tables for oPlot. The two append helpers use different array layouts, so
' each must be paired with its own plot routine. GetContingencyLevel converts a level in ATR,
' percent, pip or absolute units into a tick-rounded stop price on the proper side of entry.
Option Explicit On

Imports EldeLin
Imports EldeLin.enuLineStyle
Imports EldeLin.enuPriceUnit
Imports EldeLin.enuDPCalculationType
Imports EldeLin.enuTerm
Imports EldeLin.enuSymbolType
Imports System.Drawing.Drawing2D
Imports System.Drawing

Public Module modStops
#Region "CONSTANTS"

#Region "Colors"
    Public Const DARKGREY = &H808080
    Public Const BRIGHTRED = &H80FF
    Public Const BRIGHTPURPLE = &HFF60E0
    Public Const GREEN = &HC000
    Public Const WHITE = &HFFFFFF
#End Region

#End Region

    ''' <summary>
    ''' Single form instance held at module level, created when the module is first used and shared
    ''' by every caller.
    ''' </summary>
    Public gofrmPictures As New frmPictures
    ''' <summary>
    ''' Draws a zigzag through swing highs and lows, using the pivot-point calculation for nTerm
    ''' with fParam as its only parameter.
    ''' </summary>
    Public Sub PlotPriceZigZag(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase, ByVal nTerm As enuTerm, ByVal fParam As Single, ByVal lStartRecord As Integer, ByVal lEndRecord As Integer, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)
        'pick up zigzag
        Dim lArrayRec As Integer
        Dim nPrevActionPrices As Integer
        Dim nPrevTroughPrices As Integer
        Dim afParams() As Single = {fParam}
        Dim anZPrices() As Integer
        Dim anZFlag() As Integer
        Dim anPrices() As Integer
        Dim afValues() As Single
        Dim nRecs As Integer
        ' ArrayIntegerData(0) is read as record indices of highs (fed to oDP.High) and
        ' ArrayIntegerData(1) as record indices of lows (fed to oDP.Low).
        Dim oCal As EldeLin.CCalculationsBase = CType(oDP, EldeLin.COTDPBase).GetDPCalculation(enuDPCalculationTypePivotPoints, nTerm, afParams)
        anZPrices = oCal.ArrayIntegerData(0)
        anZFlag = oCal.ArrayIntegerData(1)

        ' Output arrays get one slot more than the larger upper bound of the two index arrays.
        nRecs = CInt(IIf(UBound(anZPrices) > UBound(anZFlag), UBound(anZPrices), UBound(anZFlag)))
        ReDim anPrices(nRecs)
        ReDim afValues(nRecs)
        nRecs = 0
        ' -1 means no high or low seen yet, so the first index of 0 or more is accepted.
        nPrevActionPrices = -1
        nPrevTroughPrices = -1
        ' Both index arrays are read at every record up to NumRec - 1, so each must hold at least
        ' NumRec entries.
        For lArrayRec = 0 To oDP.NumRec - 1
            ' Both the high and the low index moved forward at this record, so both points are
            ' added.
            If anZPrices(lArrayRec) > nPrevActionPrices And anZFlag(lArrayRec) > nPrevTroughPrices Then
                ' Emission order follows the previous indices. For example, with previous high 5
                ' and low 3, a record giving high 9 and low 7 emits the low (7) and then the high
                ' (9).
                If nPrevActionPrices > nPrevTroughPrices Then
                    nPrevTroughPrices = anZFlag(lArrayRec)
                    ' Points are only emitted once both a high and a low have been seen, so the
                    ' leading lone pivot is dropped.
                    If nPrevActionPrices > -1 And nPrevTroughPrices > -1 Then
                        anPrices(nRecs) = nPrevTroughPrices
                        afValues(nRecs) = oDP.Low(nPrevTroughPrices)
                        nRecs += 1
                    End If
                    nPrevActionPrices = anZPrices(lArrayRec)
                    If nPrevActionPrices > -1 And nPrevTroughPrices > -1 Then
                        anPrices(nRecs) = nPrevActionPrices
                        afValues(nRecs) = oDP.High(nPrevActionPrices)
                        nRecs += 1
                    End If
                Else
                    nPrevActionPrices = anZPrices(lArrayRec)
                    If nPrevActionPrices > -1 And nPrevTroughPrices > -1 Then
                        anPrices(nRecs) = nPrevActionPrices
                        afValues(nRecs) = oDP.High(nPrevActionPrices)
                        nRecs += 1
                    End If
                    nPrevTroughPrices = anZFlag(lArrayRec)
                    If nPrevActionPrices > -1 And nPrevTroughPrices > -1 Then
                        anPrices(nRecs) = nPrevTroughPrices
                        afValues(nRecs) = oDP.Low(nPrevTroughPrices)
                        nRecs += 1
                    End If
                End If
            ElseIf anZPrices(lArrayRec) > nPrevActionPrices Then
                ' Only the high index moved forward; records where neither index grows add
                ' nothing.
                nPrevActionPrices = anZPrices(lArrayRec)
                If nPrevActionPrices > -1 And nPrevTroughPrices > -1 Then
                    anPrices(nRecs) = nPrevActionPrices
                    afValues(nRecs) = oDP.High(nPrevActionPrices)
                    nRecs += 1
                End If
            Else
                ' Only the low index moved forward; a repeated or smaller index is ignored.
                If anZFlag(lArrayRec) > nPrevTroughPrices Then
                    nPrevTroughPrices = anZFlag(lArrayRec)
                    If nPrevActionPrices > -1 And nPrevTroughPrices > -1 Then
                        anPrices(nRecs) = nPrevTroughPrices
                        afValues(nRecs) = oDP.Low(nPrevTroughPrices)
                        nRecs += 1
                    End If
                End If
            End If
        Next

        'Plot
        oPlot.PlotPricePolyLine(anPrices, afValues, nRecs, lLineColor, nLineStyle, nLineWidth)
    End Sub
    ''' <summary>
    ''' Appends one two-point segment, storing start points in afX(0)/afY(0) and end points in
    ''' afX(1)/afY(1), each indexed by line number.
    ''' </summary>
    Public Sub PlotLine(ByVal nX1 As Integer, ByVal fY1 As Single, ByVal nX2 As Integer, ByVal fY2 As Single, ByVal nStyleIndex As Short, ByRef afX()() As Single, ByRef afY()() As Single, ByRef anNumPoints() As Integer, ByRef anStyleIndex() As Short, ByRef nNumLines As Integer)
        'adds a line to the array
        Dim nSize As Integer

        ' Starting from zero lines discards any existing afX/afY contents and forces the first
        ' growth step.
        If nNumLines = 0 Then
            ReDim afX(1)
            ReDim afY(1)
            nSize = 0
        Else
            nSize = anNumPoints.Length()
        End If

        If nNumLines + 1 > nSize Then
            nSize += 16
            ReDim Preserve afX(0)(nSize - 1)
            ReDim Preserve afY(0)(nSize - 1)
            ReDim Preserve afX(1)(nSize - 1)
            ReDim Preserve afY(1)(nSize - 1)
            ReDim Preserve anNumPoints(nSize - 1)
            ReDim Preserve anStyleIndex(nSize - 1)
        End If

        afX(0)(nNumLines) = nX1
        afY(0)(nNumLines) = fY1
        afX(1)(nNumLines) = nX2
        afY(1)(nNumLines) = fY2
        ' Every segment has exactly 2 points, which PlotPriceMultiLine copies as two columns.
        anNumPoints(nNumLines) = 2
        anStyleIndex(nNumLines) = nStyleIndex

        nNumLines = nNumLines + 1
    End Sub
    ''' <summary>
    ''' Repacks segments built by PlotLine into line-by-point 2D tables and hands them to oPlot;
    ''' with no lines nothing is plotted.
    ''' </summary>
    Public Sub PlotPriceMultiLine(ByVal oPlot As EldeLin.CSystemPlotBase, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal afX()() As Single, ByVal afY()() As Single, ByVal anNumPoints() As Integer, ByVal anStyleIndex() As Short, ByVal nNumLines As Integer, ByVal anLineColor() As Integer, ByVal anLineStyle() As enuLineStyle, ByVal anLineWidth() As Short)
        'plot the line(s)
        Dim afXValues(,) As Single
        Dim afYValues(,) As Single
        Dim anCount() As Integer
        Dim nLine As Integer

        If nNumLines = 0 Then Return

        ' ReDim bounds are inclusive, so the tables have nNumLines + 1 rows of 2 columns, and the
        ' last row stays zero.
        ReDim afXValues(nNumLines, 1)
        ReDim afYValues(nNumLines, 1)

        For nLine = 0 To nNumLines - 1
            afXValues(nLine, 0) = afX(0)(nLine)
            afXValues(nLine, 1) = afX(1)(nLine)
            afYValues(nLine, 0) = afY(0)(nLine)
            afYValues(nLine, 1) = afY(1)(nLine)
        Next

        'clean the arrays
        ReDim Preserve anCount(nNumLines - 1)
        ' The arrays are passed ByVal, so trimming to nNumLines gives local copies and leaves the
        ' caller's arrays unchanged; anCount is a new zero-filled array of that length.
        ReDim Preserve anNumPoints(nNumLines - 1)
        ReDim Preserve anStyleIndex(nNumLines - 1)

        oPlot.PlotPriceMultiPolyLine(afXValues, afYValues, anCount, anNumPoints, anStyleIndex, nNumLines, anLineColor, anLineStyle, anLineWidth)
    End Sub
    ''' <summary>
    ''' Appends one polyline over consecutive records, with afX(line)(point) as the record index and
    ''' afY(line)(point) as afValues at that record.
    ''' </summary>
    Public Sub PlotPolyLine(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal afValues() As Single, ByVal nStyleIndex As Short, ByRef afX()() As Single, ByRef afY()() As Single, ByRef anNumPoints() As Integer, ByRef anStyleIndex() As Short, ByRef nNumLines As Integer)
        'adds a polyline to the arrays
        Dim nSize As Integer
        Dim nNumPoints As Integer
        Dim nRec As Integer

        nNumPoints = nEndRec - nStartRec + 1
        ' Ranges with fewer than two points, including reversed ranges, add nothing and leave
        ' nNumLines unchanged.
        If nNumPoints > 1 Then
            If nNumLines = 0 Then
                nSize = 0
            Else
                nSize = anNumPoints.Length()
            End If
            ' The outer arrays grow in steps of 8, again using anNumPoints.Length as the capacity.
            If nNumLines + 1 > nSize Then
                nSize += 8
                ReDim Preserve afX(nSize - 1)
                ReDim Preserve afY(nSize - 1)
                ReDim Preserve anNumPoints(nSize - 1)
                ReDim Preserve anStyleIndex(nSize - 1)
            End If

            ' Each line's inner arrays are sized exactly to its point count.
            ReDim Preserve afX(nNumLines)(nNumPoints - 1)
            ReDim Preserve afY(nNumLines)(nNumPoints - 1)

            For nRec = 0 To nNumPoints - 1
                ' For example, nStartRec 10 and nEndRec 14 give 5 points with X values 10 to 14
                ' and Y values afValues(10) to afValues(14), so afValues must reach nEndRec.
                afX(nNumLines)(nRec) = nStartRec + nRec
                afY(nNumLines)(nRec) = afValues(nStartRec + nRec)
            Next

            anNumPoints(nNumLines) = nNumPoints
            anStyleIndex(nNumLines) = nStyleIndex

            nNumLines += 1
        End If
    End Sub
    ''' <summary>
    ''' Repacks polylines built by PlotPolyLine into 2D tables as wide as the longest line; shorter
    ''' rows are zero-padded, and anNumPoints tells oPlot how many entries are real.
    ''' </summary>
    Public Sub PlotPriceMultiPolyLine(ByVal oPlot As EldeLin.CSystemPlotBase, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal afX()() As Single, ByVal afY()() As Single, ByVal anNumPoints() As Integer, ByVal anStyleIndex() As Short, ByVal nNumLines As Integer, ByVal anLineColor() As Integer, ByVal anLineStyle() As enuLineStyle, ByVal anLineWidth() As Short)
        'plot the line(s)
        Dim afXValues(,) As Single
        Dim afYValues(,) As Single
        Dim anCount() As Integer
        Dim nLine As Integer
        Dim lCount As Integer
        Dim lCurrMax As Integer

        lCurrMax = -1
        If nNumLines = 0 Then Return

        For nLine = 0 To nNumLines - 1
            If anNumPoints(nLine) > lCurrMax Then lCurrMax = anNumPoints(nLine)
        Next

        ' For example, lines of 3 and 5 points give ReDim (2, 5), which is 3 rows by 6 columns
        ' because of inclusive bounds.
        ReDim afXValues(nNumLines, lCurrMax)
        ReDim afYValues(nNumLines, lCurrMax)

        For nLine = 0 To nNumLines - 1
            For lCount = 0 To anNumPoints(nLine) - 1
                afXValues(nLine, lCount) = afX(nLine)(lCount)
                afYValues(nLine, lCount) = afY(nLine)(lCount)
            Next
        Next

        'clean the arrays
        ReDim Preserve anCount(nNumLines - 1)
        ReDim Preserve anNumPoints(nNumLines - 1)
        ReDim Preserve anStyleIndex(nNumLines - 1)

        oPlot.PlotPriceMultiPolyLine(afXValues, afYValues, anCount, anNumPoints, anStyleIndex, nNumLines, anLineColor, anLineStyle, anLineWidth)
    End Sub
    ''' <summary>
    ''' Returns a stop price offset from fEntryValue by fLevel, measured in nUnit. Pip units apply
    ''' only to forex symbols; other symbol types fall through to treating fLevel as an absolute
    ''' amount. Percent uses fLevel as a percentage of entry, so entry 50 and level 2 give an offset
    ''' of 1.
    ''' </summary>
    Public Function GetContingencyLevel(ByVal nEntryRec As Integer, ByVal bLong As Boolean, ByVal nUnit As enuPriceUnit, ByVal fLevel As Single, ByVal fEntryValue As Single, ByVal nATRPeriods As Integer, ByVal bLossStop As Boolean, ByVal oDP As CNSDPBase) As Single
        'gets contingency stop level
        Dim fATR As Single
        Dim fProfit As Single

        If nUnit = enuPriceUnitATR Then
            'ATR value
            fATR = oDP.ATREx(nEntryRec - 1, nATRPeriods)
            ' The ATR is taken at the record before entry over nATRPeriods and is used only if it
            ' is positive and below 1E+38; otherwise the offset falls back to 1% of the entry
            ' value.
            If fATR > -1.0E+38 And fATR < 1.0E+38 And fATR > 0 Then
                fProfit = fLevel * fATR
            Else
                fProfit = fEntryValue * 0.01!
            End If
        ElseIf nUnit = enuPriceUnitPercent Then
            'percent value
            fProfit = (fEntryValue * fLevel) / 100!
        ElseIf nUnit = enuPriceUnitPip AndAlso oDP.SymbolType = enuSymbolTypeForex Then
            'pip value
            fProfit = fLevel * CSng(oDP.ProfitData.Pip)
        Else
            'absolute value
            fProfit = fLevel
        End If

        ' A loss stop sits below entry for longs and above it for shorts, and a profit target does
        ' the opposite. For example, a long loss stop with entry 100, level 2 and ATR 1.5 gives 97
        ' before RoundLevel snaps it to oDP.TickSize.
        If bLossStop Then
            GetContingencyLevel = CStopBase.RoundLevel(fEntryValue + CSng(IIf(bLong, -fProfit, fProfit)), oDP.TickSize)
        Else
            GetContingencyLevel = CStopBase.RoundLevel(fEntryValue + CSng(IIf(bLong, fProfit, -fProfit)), oDP.TickSize)
        End If
    End Function
End Module
