''' <summary>
''' Collects price polylines and hands them to a plot object. PlotPolyLine appends the values for
''' bars nStartRec to nEndRec as line nNumLines, with bar numbers as X, then increments nNumLines; a
''' range of one bar or fewer adds nothing. The outer arrays grow eight slots at a time, with
''' capacity read from anNumPoints.Length, so a caller starts nNumLines at 0 and keeps passing the
''' same arrays. PlotPriceMultiPolyLine copies the jagged lines into rectangular arrays sized by the
''' longest line, leaving shorter rows padded with 0, and passes them to oPlot with the counts,
''' style indexes and line settings.
''' </summary>
Module modStops
    ' Plot Functions


    Public Sub PlotPolyLine(ByVal nStartRec As Integer, ByVal nEndRec As Integer, _
                            ByVal afValues() As Single, ByVal nStyleIndex As Short, _
                            ByRef afX()() As Single, ByRef afY()() As Single, _
                            ByRef anNumPoints() As Integer, ByRef anStyleIndex() As Short, _
                            ByRef nNumLines As Integer)
        Dim lLoop As Integer
        Dim nNumBarsPlotted As Integer = nEndRec - nStartRec + 1
        Dim nNumLineArrayMembers As Integer

        If nNumBarsPlotted <= 1 Then Exit Sub

        If nNumLines = 0 Then
            nNumLineArrayMembers = 0
        Else
            nNumLineArrayMembers = anNumPoints.Length
        End If

        'Check if we need to redimension the arrays
        If nNumLines + 1 > nNumLineArrayMembers Then
            nNumLineArrayMembers += 8
            ReDim Preserve afX(nNumLineArrayMembers - 1)
            ReDim Preserve afY(nNumLineArrayMembers - 1)
            ReDim Preserve anNumPoints(nNumLineArrayMembers - 1)
            ReDim Preserve anStyleIndex(nNumLineArrayMembers - 1)
        End If

        ReDim Preserve afX(nNumLines)(nNumBarsPlotted - 1)
        ReDim Preserve afY(nNumLines)(nNumBarsPlotted - 1)

        For lLoop = 0 To nNumBarsPlotted - 1
            afX(nNumLines)(lLoop) = nStartRec + lLoop
            afY(nNumLines)(lLoop) = afValues(nStartRec + lLoop)
        Next

        anNumPoints(nNumLines) = nNumBarsPlotted
        anStyleIndex(nNumLines) = nStyleIndex
        nNumLines = nNumLines + 1

    End Sub

    Public Sub PlotPriceMultiPolyLine(ByVal oPlot As EldeLin.CSystemPlotBase, ByVal nStartRec As Integer, ByVal nEndRec As Integer, _
                          ByVal afX()() As Single, ByVal afY()() As Single, _
                          ByVal anNumPoints() As Integer, ByVal anStyleIndex() As Short, _
                          ByVal nNumLines As Integer, ByVal anLineColor() As Integer, ByVal anLineStyle() As EldeLin.enuLineStyle, ByVal anLineWidth() As Short)
        Dim lLoop As Integer
        Dim lLoop2 As Integer
        Dim nMaxTrendLength As Integer = -1
        Dim afXPlt(,) As Single
        Dim afYPlt(,) As Single
        Dim anLinePoints() As Integer
        If nNumLines = 0 Then Exit Sub

        For lLoop = 0 To nNumLines - 1
            If anNumPoints(lLoop) > nMaxTrendLength Then nMaxTrendLength = anNumPoints(lLoop)
        Next lLoop

        ReDim afXPlt(nNumLines, nMaxTrendLength)
        ReDim afYPlt(nNumLines, nMaxTrendLength)
        For lLoop = 0 To nNumLines - 1
            For lLoop2 = 0 To anNumPoints(lLoop) - 1
                afXPlt(lLoop, lLoop2) = afX(lLoop)(lLoop2)
                afYPlt(lLoop, lLoop2) = afY(lLoop)(lLoop2)
            Next
        Next

        ReDim Preserve anLinePoints(nNumLines - 1)
        ReDim Preserve anNumPoints(nNumLines - 1)
        ReDim Preserve anStyleIndex(nNumLines - 1)
        oPlot.PlotPriceMultiPolyLine(afXPlt, afYPlt, anLinePoints, anNumPoints, anStyleIndex, nNumLines, anLineColor, anLineStyle, anLineWidth)
    End Sub

End Module
