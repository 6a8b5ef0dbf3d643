' Draws price overlays on a system plot and computes stop price levels. PlotPriceZigZag asks the
' data provider for pivot-point results and turns them into one alternating high/low polyline.
' PlotLine and PlotPolyLine append lines into caller-owned jagged arrays passed ByRef, growing
' capacity in chunks and advancing the caller's nNumLines counter. The caller then passes those
' arrays to PlotPriceMultiLine (for PlotLine output) or PlotPriceMultiPolyLine (for PlotPolyLine
' output), which copy them into rectangular arrays for oPlot. GetContingencyLevel turns a level in
' ATR, percent, pip or price units into a distance from the entry price and rounds it to the tick
' size.
Imports EldeLin

Module modStops

    ''' <summary>
    ''' One shared instance of the form, created with the module and reachable from anywhere in the
    ''' project.
    ''' </summary>
    Public gofrmPictures As New frmPictures


    Public Const DARKGREY As Integer = 8421504
    Public Const BRIGHTRED As Integer = 33023
    Public Const BRIGHTPURPLE As Integer = 16736480
    Public Const GREEN As Integer = 49152
    Public Const WHITE As Integer = &HFFFFFF

    ''' <summary>
    ''' Each entry of the two pivot arrays is used as a record index into oDP.High and oDP.Low, and
    ''' both arrays must hold at least oDP.NumRec entries. A pivot counts as new when its index
    ''' rises above the last one taken.
    ''' </summary>
    Public Sub PlotPriceZigZag(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal nTerm As enuTerm, ByVal fParam As Single, ByVal lStartRecord As Integer, ByVal lEndRecord As Integer, ByVal lLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short)
        Dim afParam() As Single = {fParam}
        Dim oDPCalc As CCalculationsBase = CType(oDP, COTDPBase).GetDPCalculation(enuDPCalculationType.enuDPCalculationTypePivotPoints, nTerm, afParam)
        Dim anPSHigh() As Integer = oDPCalc.ArrayIntegerData(0)
        Dim anPSLow() As Integer = oDPCalc.ArrayIntegerData(1)
        ' Sizes the point buffers from the longer of the two pivot arrays, one slot per index up
        ' to its upper bound.
        Dim nNumPoints As Integer = CInt(IIf(UBound(anPSHigh) > UBound(anPSLow), UBound(anPSHigh), UBound(anPSLow)))
        Dim anX(0 To nNumPoints) As Integer
        Dim afY(0 To nNumPoints) As Single
        Dim nIndex As Integer = 0
        ' -1 means no pivot of that kind has been taken yet, so any index of 0 or more counts as
        ' new.
        Dim nHP As Integer = -1
        Dim nLP As Integer = -1

        For i As Integer = 0 To oDP.NumRec - 1
            ' When a high and a low both change on the same record, the order of the last pivots
            ' decides which comes first. If the last high is later than the last low, the low is
            ' stored before the high, otherwise the high before the low, so the line keeps
            ' alternating.
            If anPSHigh(i) > nHP And anPSLow(i) > nLP Then
                If nHP > nLP Then
                    nLP = anPSLow(i)
                    ' A point is stored only once both indexes are non-negative. For example, a
                    ' first high at record 5 sets nHP = 5 but stores nothing, and a later low at 9
                    ' stores only the low at 9.
                    If nHP > -1 And nLP > -1 Then
                        anX(nIndex) = nLP
                        afY(nIndex) = oDP.Low(nLP)
                        nIndex += 1
                    End If
                    nHP = anPSHigh(i)
                    If nHP > -1 And nLP > -1 Then
                        anX(nIndex) = nHP
                        afY(nIndex) = oDP.High(nHP)
                        nIndex += 1
                    End If
                Else
                    nHP = anPSHigh(i)
                    If nHP > -1 And nLP > -1 Then
                        anX(nIndex) = nHP
                        afY(nIndex) = oDP.High(nHP)
                        nIndex += 1
                    End If
                    nLP = anPSLow(i)
                    If nHP > -1 And nLP > -1 Then
                        anX(nIndex) = nLP
                        afY(nIndex) = oDP.Low(nLP)
                        nIndex += 1
                    End If
                End If
            ElseIf anPSHigh(i) > nHP Then
                nHP = anPSHigh(i)
                If nHP > -1 And nLP > -1 Then
                    anX(nIndex) = nHP
                    afY(nIndex) = oDP.High(nHP)
                    nIndex += 1
                End If
            ElseIf anPSLow(i) > nLP Then
                nLP = anPSLow(i)
                If nHP > -1 And nLP > -1 Then
                    anX(nIndex) = nLP
                    afY(nIndex) = oDP.Low(nLP)
                    nIndex += 1
                End If
            End If
        Next

        ' Only the first nIndex entries are filled, so that count is passed rather than the buffer
        ' length.
        oPlot.PlotPricePolyLine(anX, afY, nIndex, lLineColor, nLineStyle, nLineWidth)

    End Sub

    ''' <summary>
    ''' Stores one two-point segment per call. afX(0) and afY(0) hold every segment's start, and
    ''' afX(1) and afY(1) every segment's end, indexed by line number. This is the layout that
    ''' PlotPriceMultiLine reads.
    ''' </summary>
    Public Sub PlotLine(ByVal nX1 As Integer, ByVal fY1 As Single, ByVal nX2 As Integer, ByVal fY2 As Single, ByVal nStyleIndex As Short, ByRef afX()() As Single, ByRef afY()() As Single, ByRef anNumPoints() As Integer, ByRef anStyleIndex() As Short, ByRef nNumLines As Integer)
        Dim lArrayDimension As Integer
        ' A zero count starts a fresh pair of inner arrays, so earlier segments are discarded.
        If nNumLines = 0 Then
            ReDim afX(0 To 1)
            ReDim afY(0 To 1)
            lArrayDimension = 0
        Else
            lArrayDimension = anNumPoints.Length
        End If
        ' Capacity grows 16 slots at a time. With 16 lines stored and anNumPoints.Length = 16, the
        ' check 17 > 16 grows every array to 32.
        If nNumLines + 1 > lArrayDimension Then
            lArrayDimension += 16
            ReDim Preserve afX(0)(0 To lArrayDimension - 1)
            ReDim Preserve afY(0)(0 To lArrayDimension - 1)
            ReDim Preserve afX(1)(0 To lArrayDimension - 1)
            ReDim Preserve afY(1)(0 To lArrayDimension - 1)
            ReDim Preserve anNumPoints(0 To lArrayDimension - 1)
            ReDim Preserve anStyleIndex(0 To lArrayDimension - 1)
        End If
        afX(0)(nNumLines) = nX1
        afY(0)(nNumLines) = fY1
        afX(1)(nNumLines) = nX2
        afY(1)(nNumLines) = fY2
        anNumPoints(nNumLines) = 2
        anStyleIndex(nNumLines) = nStyleIndex
        nNumLines += 1
    End Sub

    ''' <summary>
    ''' Reads PlotLine's layout: row 0 holds start points and row 1 end points, each indexed by
    ''' line.
    ''' </summary>
    Public Sub PlotPriceMultiLine(ByVal oPlot As CSystemPlotBase, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal afX()() As Single, ByVal afY()() As Single, ByVal anNumPoints() As Integer, ByVal anStyleIndex() As Short, ByVal nNumLines As Integer, ByVal anLineColor() As Integer, ByVal anLineStyle() As enuLineStyle, ByVal anLineWidth() As Short)

        If nNumLines = 0 Then Exit Sub

        ' The upper bound nNumLines gives one extra row, which stays zero.
        Dim afPlotX(0 To nNumLines, 0 To 1) As Single
        Dim afPlotY(0 To nNumLines, 0 To 1) As Single

        For i As Integer = 0 To nNumLines - 1
            afPlotX(i, 0) = afX(0)(i)
            afPlotX(i, 1) = afX(1)(i)
            afPlotY(i, 0) = afY(0)(i)
            afPlotY(i, 1) = afY(1)(i)
        Next

        ' anPoints is created zero-filled with one entry per line. The Preserve resizes trim the
        ' capacity slack to exactly nNumLines. The arrays are ByVal, so the caller's arrays keep
        ' their size.
        Dim anPoints() As Integer
        ReDim Preserve anPoints(0 To nNumLines - 1)
        ReDim Preserve anNumPoints(0 To nNumLines - 1)
        ReDim Preserve anStyleIndex(0 To nNumLines - 1)

        oPlot.PlotPriceMultiPolyLine(afPlotX, afPlotY, anPoints, anNumPoints, anStyleIndex, nNumLines, anLineColor, anLineStyle, anLineWidth)

    End Sub

    ''' <summary>
    ''' Adds one line whose points run from record nStartRec to nEndRec, with x set to the record
    ''' number and y read from afValues at that record. afX(n) holds line n's points, the layout
    ''' PlotPriceMultiPolyLine reads.
    ''' </summary>
    Public Sub PlotPolyLine(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal afValues() As Single, ByVal nStyleIndex As Short, ByRef afX()() As Single, ByRef afY()() As Single, ByRef anNumPoints() As Integer, ByRef anStyleIndex() As Short, ByRef nNumLines As Integer)

        Dim lNumPoints As Integer = nEndRec - nStartRec + 1
        ' A range of one record or fewer cannot form a line and adds nothing.
        If lNumPoints <= 1 Then Exit Sub

        Dim lArrayDimension As Integer
        If nNumLines = 0 Then
            lArrayDimension = 0
        Else
            lArrayDimension = anNumPoints.Length
        End If

        If nNumLines + 1 > lArrayDimension Then
            ' Capacity grows eight lines at a time. Each line's own point array is sized exactly
            ' to its length just below.
            lArrayDimension += 8
            ReDim Preserve afX(0 To lArrayDimension - 1)
            ReDim Preserve afY(0 To lArrayDimension - 1)
            ReDim Preserve anNumPoints(0 To lArrayDimension - 1)
            ReDim Preserve anStyleIndex(0 To lArrayDimension - 1)
        End If
        ReDim Preserve afX(nNumLines)(0 To lNumPoints - 1)
        ReDim Preserve afY(nNumLines)(0 To lNumPoints - 1)

        For i As Integer = 0 To lNumPoints - 1
            afX(nNumLines)(i) = nStartRec + i
            afY(nNumLines)(i) = afValues(nStartRec + i)
        Next

        anNumPoints(nNumLines) = lNumPoints
        anStyleIndex(nNumLines) = nStyleIndex
        nNumLines += 1

    End Sub

    Public Sub PlotPriceMultiPolyLine(ByVal oPlot As CSystemPlotBase, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal afX()() As Single, ByVal afY()() As Single, ByVal anNumPoints() As Integer, ByVal anStyleIndex() As Short, ByVal nNumLines As Integer, ByVal anLineColor() As Integer, ByVal anLineStyle() As enuLineStyle, ByVal anLineWidth() As Short)
        Dim anPoints() As Integer
        Dim nMaxPoints As Integer = -1
        If nNumLines = 0 Then Exit Sub
        For i As Integer = 0 To nNumLines - 1
            If anNumPoints(i) > nMaxPoints Then nMaxPoints = anNumPoints(i)
        Next
        ' Rectangular arrays are sized to the longest line. With lines of 3 and 5 points, both
        ' arrays span rows 0..2 and columns 0..5. Shorter rows keep zero padding, and anNumPoints
        ' tells the plot how many points in each row are real.
        Dim afPlotX(0 To nNumLines, 0 To nMaxPoints) As Single
        Dim afPlotY(0 To nNumLines, 0 To nMaxPoints) As Single
        For i As Integer = 0 To nNumLines - 1
            For j As Integer = 0 To anNumPoints(i) - 1
                afPlotX(i, j) = afX(i)(j)
                afPlotY(i, j) = afY(i)(j)
            Next
        Next
        ReDim Preserve anPoints(0 To nNumLines - 1)
        ReDim Preserve anNumPoints(0 To nNumLines - 1)
        ReDim Preserve anStyleIndex(0 To nNumLines - 1)
        oPlot.PlotPriceMultiPolyLine(afPlotX, afPlotY, anPoints, anNumPoints, anStyleIndex, nNumLines, anLineColor, anLineStyle, anLineWidth)
    End Sub

    ''' <summary>
    ''' Returns a price offset from fEntryValue by a distance derived from fLevel in the unit nUnit.
    ''' A loss stop lies on the adverse side of the entry and any other level on the favourable
    ''' side.
    ''' </summary>
    Public Function GetContingencyLevel(ByVal nEntryRec As Integer, ByVal bLong As Boolean, ByVal nUnit As enuPriceUnit, ByVal fLevel As Single, ByVal fEntryValue As Single, ByVal nATRPeriods As Integer, ByVal bLossStop As Boolean, ByVal oDP As CNSDPBase) As Single
        Dim fDistance As Single
        If nUnit = enuPriceUnit.enuPriceUnitATR Then
            ' ATR is taken from the record before the entry. Values that are not positive or reach
            ' ±1E38 are rejected, and the distance then falls back to 1% of the entry value.
            Dim fATR As Single = oDP.ATREx(nEntryRec - 1, nATRPeriods)
            If fATR > -1.0E+38 And fATR < 1.0E+38 And fATR > 0 Then
                fDistance = fLevel * fATR
            Else
                fDistance = fEntryValue * 0.01F
            End If
        ElseIf nUnit = enuPriceUnit.enuPriceUnitPercent Then
            ' For example, an entry of 50 at level 2 gives 50 × 2 / 100 = 1.
            fDistance = fEntryValue * fLevel / 100
        ElseIf (nUnit = enuPriceUnit.enuPriceUnitPip) AndAlso _
         (oDP.SymbolType = enuSymbolType.enuSymbolTypeForex) Then
            ' Pip units apply only to forex symbols. A pip level on any other symbol type falls
            ' through to the raw price branch below.
            fDistance = fLevel * CSng(oDP.ProfitData.Pip)
        Else
            ' Any other case treats fLevel as a distance in price.
            fDistance = fLevel
        End If
        ' Long positions subtract the distance for a loss stop and add it otherwise, and shorts do
        ' the reverse. For example, a long at 100 with ATR 0.5 and level 3 gives a loss stop of
        ' 100 − 1.5 = 98.5 before rounding to oDP.TickSize.
        If bLossStop Then
            Return CStopBase.RoundLevel(fEntryValue + CSng(IIf(bLong, -fDistance, fDistance)), oDP.TickSize)
        Else
            Return CStopBase.RoundLevel(fEntryValue + CSng(IIf(bLong, fDistance, -fDistance)), oDP.TickSize)
        End If
    End Function

End Module
