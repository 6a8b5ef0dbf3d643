Public Module modRTFilters
    Public Function GetRTFilters(ByVal lEndRec As Integer, _
                                 ByVal oDP As EldeLin.CNSDPBase, _
                                 ByVal oIndicators As EldeLin.CIndicatorLibBase, _
                                 ByRef afHighGapFilter() As Single, _
                                 ByRef afR2V() As Single) As Boolean
        'This is for subset of the filters used in the program
        Dim i As Integer
        ' Every array holds lEndRec + 1 bars, matching the count passed to the indicator calls.
        Dim afMaxOne(lEndRec) As Single
        ReDim afHighGapFilter(lEndRec)
        Dim afMax(lEndRec) As Single
        Dim afMin(lEndRec) As Single
        Dim afRawR2V(lEndRec) As Single
        Dim afAveRange(lEndRec) As Single
        ReDim afR2V(lEndRec)
        Dim afHigh() As Single = oDP.ArrHigh
        Dim afLow() As Single = oDP.ArrLow
        Dim afOpen() As Single = oDP.ArrOpen
        Dim afClose() As Single = oDP.ArrClose

        If oIndicators.indHighestHigh(0, lEndRec + 1, afHigh, 12, afMax) = False Then Return False
        If oIndicators.indLowestLow(0, lEndRec + 1, afLow, 12, afMin) = False Then Return False

        'R2V
        'lParamID (7) - Calculate range using Highest High Lowest Low
        'lParamID (8) - Normalize the high minus low - Simple average
        For i = 0 To lEndRec
            afRawR2V(i) = afHigh(i) - afLow(i)
        Next
        If oIndicators.indSimpleMovAvg(0, lEndRec + 1, afRawR2V, 12, afAveRange) = False Then Return False

        'R2V ratio calculation itself
        For i = 1 To lEndRec
            ' Starts at bar 1 because each gap compares this open with the previous close, so bar
            ' 0 keeps 0 in both afMaxOne and afR2V.
            If Math.Abs(afOpen(i) - afClose(i - 1)) > oDP.ATREx(i, 14) * 2 Then
                afMaxOne(i) = 1
            Else
                afMaxOne(i) = 0
            End If

            ' Where the average range is zero, afR2V stays 0 instead of dividing by zero.
            If afAveRange(i) <> 0 Then
                ' Example: max 110, min 100 and average range 2 give 5.
                afR2V(i) = (afMax(i) - afMin(i)) / afAveRange(i)
            End If
        Next

        'Evaluate highest high on data
        If oIndicators.indHighestHigh(0, lEndRec + 1, afMaxOne, 12, afHighGapFilter) = False Then Return False

        Return True
    End Function
End Module
