' Draws a point-and-figure chart as a custom filter indicator that produces no entry-filter data.
' Plot packs the price type, box size and reversal parameters into a request to the data provider,
' takes back the columns, and passes them to PlotPNF. PlotPNF finds the lowest and highest box
' across all columns and asks PNFWidthAndOffset how many bars wide each column slot is and where
' the first slot starts. It then has PlotPNFScale fill per-bar vertical ranges and grid ticks
' before it draws one thick vertical line per column. The vertical axis uses box numbers, not
' prices.
Imports System.Runtime.InteropServices

Imports EldeLin
Imports OSUtility

Partial Public NotInheritable Class CPointAndFigure
    Inherits CIndicatorBase

    Public Sub New()
        MyBase.New()
        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypeCustomFilter)
        Call InitializeDescription("Point and Figure", "PNF", "Point and figure columns")
        Call InitializeDisplaySettings(1, New String() {"P&F"}, New Color() {Color.Blue})
        ' Four parameters: price type (default 1), box size (default 1), reversal (default 3) and
        ' plot type (default 0), read back by index through ParameterValue(0..3).
        Call InitializeParameters(4, New String() {"Price Type", "Box Size", "Reversal", "Plot Type"}, New enuParamType() {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger}, New Single() {1, 1, 3, 0})
        Call InitializeParameterDisplaySettings(New Single() {1, 0.25F, 1, 0}, New Single() {3, 5, 10, 2})
        ' Optimization uses the same bounds as the display ranges, with steps of 1, 0.25, 1 and 1,
        ' and no parameter flagged.
        Call InitializeOptimization(New Single() {1, 0.25F, 1, 0}, New Single() {3, 5, 10, 2}, New Single() {1, 0.25F, 1, 1}, New Boolean() {False, False, False, False})
    End Sub

    ''' <summary>
    ''' Index into a column's anBox pair: element 1 is the top box number and element 0 is the
    ''' bottom one.
    ''' </summary>
    Private Const mnHIGH As Integer = 1
    Private Const mnLOW As Integer = 0

    Private Const mnNUMTICKLINES As Integer = 4
    Private Const mnNUMREGLINES As Integer = 4
    Private Const mnALIGNMENTLINE As Integer = 8
    Private Const mnNUMLINESTOTAL As Integer = 9

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        Const sPROCEDURE As String = "ValidParameters()"

        Dim sStack As String = String.empty

        Try

            ' Price type must be 1 to 3, but box size and reversal may go up to three times their
            ' display maximum; with the constructor's settings, box size may run from 0.25 to 15
            ' and reversal from 1 to 30.
            If ParameterValue(0) < 1 Or ParameterValue(0) > 3 Then

                sErrorDescription = "Invalid price type: " & ParameterValue(0).ToString
                ValidParameters = False
                Exit Try
            ElseIf ParameterValue(1) < ParameterMinValue(1) Or ParameterValue(1) > 3 * ParameterMaxValue(1) Then

                sErrorDescription = "Invalid box size value: " & ParameterValue(1).ToString
                ValidParameters = False
                Exit Try
            ElseIf ParameterValue(2) < ParameterMinValue(2) Or ParameterValue(2) > 3 * ParameterMaxValue(2) Then

                sErrorDescription = "Invalid reversal value: " & ParameterValue(2).ToString
                ValidParameters = False
                Exit Try
            End If

            ' Reached only when every check passes; a failed check or a caught exception leaves
            ' the default False.
            ValidParameters = True

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sStack)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack)

        End Try

    End Function

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)

        Const sPROCEDURE As String = "Plot()"

        Dim asIndiParam() As Single
        Dim oCalc As CCalculationsBase

        Dim atPNF() As CPNFColumn
        Dim nNumPNF As Integer
        Dim atPNFBox() As CPNFBox
        Dim nNumBox As Integer
        Dim aPNFGrid()() As Single

        Dim sStack As String = String.empty


        Try
            'Plot the run-time calculated indicators
            asIndiParam = New Single() {ParameterValue(0), ParameterValue(1), ParameterValue(2), -1}
            ' The fourth slot is always -1, and the data provider must be a COTDPBase for the cast
            ' to succeed.
            oCalc = CType(oDP, COTDPBase).GetDPCalculation(enuDPCalculationType.enuDPCalculationTypePointAndFigure, enuTerm.enuTermShort, asIndiParam)
            ' The column array, box array, grid and both counts are filled by reference.
            oCalc.PointAndFigureData(atPNF, nNumPNF, atPNFBox, nNumBox, aPNFGrid)

            ' Nothing is drawn when the calculation produced neither columns nor boxes; PlotPNF
            ' also returns early when there are no columns.
            If nNumPNF = 0 And nNumBox = 0 Then Exit Try

            ' Spans every record, starting at record 0, with no alignment point (both alignment
            ' indices 0), so the columns are laid out right-aligned across the whole chart.
            PlotPNF(0, oDP.NumRec, oDP, oPlot, 0, 0, atPNF, nNumPNF, atPNFBox, nNumBox, aPNFGrid, CType(CInt(ParameterValue(3)), enuSystemPlotType))

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sStack)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack)

        End Try

    End Sub

    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

        Const sPROCEDURE As String = "GetEntryFilterData()"

        Dim sStack As String = String.empty

        Try
            ' This indicator offers no entry-filter series, so the caller always gets False.
            GetEntryFilterData = False

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sStack)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack)

        End Try

    End Function

    Public Overrides ReadOnly Property SupportsTimeframe() As Boolean

        Get

            Const sPROCEDURE As String = "SupportsTimeframe (Get)"

            Dim sStack As String = String.empty

            Try
                ' The timeframe, market-vision and heatmap modes all report False.
                SupportsTimeframe = False

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sStack)

                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack)

            End Try

        End Get

    End Property

    Public Overrides ReadOnly Property SupportsMarketVision() As Boolean

        Get

            Const sPROCEDURE As String = "SupportsMarketVision (Get)"

            Dim sStack As String = String.empty

            Try
                SupportsMarketVision = False

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sStack)

                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack)

            End Try

        End Get

    End Property

    Public Overrides ReadOnly Property SupportsHeatmap() As Boolean

        Get

            Const sPROCEDURE As String = "SupportsHeatmap (Get)"

            Dim sStack As String = String.empty

            Try
                SupportsHeatmap = False

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sStack)

                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack)

            End Try

        End Get

    End Property

    '--------------------------------------------------------------------------------------------------------------------------
    ' Draws each column as a vertical run of boxes in its slot of the chart, X columns in the long-signal colour and O
    ' columns in the short-signal colour, on the box-number scale PlotPNFScale sets up.
    Private Sub PlotPNF(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal oDP As CNSDPBase, ByVal oPlot As CSystemPlotBase,
                        ByVal nAlignPriceNdx As Integer, ByVal nAlignPNFNdx As Integer,
                        ByVal atColumns() As CPNFColumn, ByVal nNumColumns As Integer, ByVal atBoxes() As CPNFBox, ByVal nNumBoxes As Integer,
                        ByVal aGrid()() As Single, ByVal ePlotType As enuSystemPlotType)

        ' A plot type of none, a missing plot or an empty column list draws nothing.
        If oPlot Is Nothing Or nNumColumns <= 0 Or ePlotType = enuSystemPlotType.enuSystemPlotTypeNone Then Exit Sub

        Dim anMinMaxBox(1) As Integer
        Dim nColumn As Integer
        ' Seed the overall range from the first column, then widen it with every later column; the
        ' result drives the tick count in PlotPNFScale.
        anMinMaxBox(mnLOW) = atColumns(0).anBox(mnLOW)
        anMinMaxBox(mnHIGH) = atColumns(0).anBox(mnHIGH)
        For nColumn = 1 To nNumColumns - 1
            anMinMaxBox(mnLOW) = Math.Min(anMinMaxBox(mnLOW), atColumns(nColumn).anBox(mnLOW))
            anMinMaxBox(mnHIGH) = Math.Max(anMinMaxBox(mnHIGH), atColumns(nColumn).anBox(mnHIGH))
        Next

        Dim nPNFColWidth, nPNFOffset As Integer
        Dim afMin() As Single = Nothing, afMax() As Single = Nothing
        PNFWidthAndOffset(nNumColumns, nAlignPriceNdx, nAlignPNFNdx, nNumRec, nPNFColWidth, nPNFOffset)
        ' This must run before the drawing loop because it fills afMin and afMax, which
        ' PlotFullLine needs for every column.
        PlotPNFScale(nStartRec, nNumRec, oPlot, atColumns, nNumColumns, anMinMaxBox, afMin, afMax, nPNFColWidth, nPNFOffset, False, ParameterValue(1))

        For nColumn = 0 To nNumColumns - 1
            ' Centre of the column's slot; for example, width 5, offset 3 and column 2 give x = 0
            ' + 3 + 10 + 2 = 15.
            Dim nX As Integer = nStartRec + nPNFOffset + nColumn * nPNFColWidth + nPNFColWidth \ 2
            ' Up columns take the long-signal colour; every other direction takes the short-signal
            ' colour.
            Dim lColor As Integer = oPlot.Palette(If(atColumns(nColumn).nDirection = enuDirection.enuDirectionUp, enuPCDPalette.enuPalSigLong, enuPCDPalette.enuPalSigShort))
            ' The line runs from the bottom box to one past the top box, so a one-box column still
            ' has height. It is one bar narrower than the slot so neighbouring columns stay apart,
            ' but never less than 1 wide.
            oPlot.PlotFullLine(nX, atColumns(nColumn).anBox(mnLOW), nX, atColumns(nColumn).anBox(mnHIGH) + 1, lColor, enuLineStyle.enuLineStyleSolid, CShort(Math.Max(1, nPNFColWidth - 1)), afMin, afMax)
        Next

    End Sub

    '--------------------------------------------------------------------------------------------------------------------------
    ' Meant for static chart
    Private Shared Sub PNFWidthAndOffset(ByVal nNumColumns As Integer, ByVal nAlignPriceNdx As Integer, ByVal nAlignPNFNdx As Integer,
                                         ByVal nNumRec As Integer, ByRef nPNFColWidth As Integer, ByRef nPNFOffset As Integer)

        'Calculate the width of a PNF column
        If nAlignPriceNdx = 0 Or nAlignPNFNdx = 0 Then
            'No alignment point specified
            nPNFColWidth = (nNumRec - 1) \ nNumColumns
            If (nNumColumns - 1) * nPNFColWidth + nPNFColWidth - 1 >= nNumRec Then nPNFColWidth = nPNFColWidth - 1
            ' Columns are packed against the right edge. For example, 100 records and 7 columns
            ' give width 99 \ 7 = 14 and offset 100 - 98 = 2, so the slots cover bars 2 to 99.
            ' With more columns than records minus one, the width becomes 0 and every column gets
            ' the same x.
            nPNFOffset = nNumRec - ((nNumColumns - 1) * nPNFColWidth + nPNFColWidth)
        Else
            'Alignment point specified
            '   find smallest bar period width (largest width) that can accommodate the specfied number of columns
            Dim dAlignColWidth As Double = nAlignPriceNdx / CInt(IIf(nAlignPNFNdx = 0, 1, nAlignPNFNdx))    'Column width for chart in bars
            Dim dRightMostColWidth As Double    'Column width for chart in bars
            Dim dRightMostOffset As Double
            Dim nRightNumCol As Integer = nNumColumns - nAlignPNFNdx
            dRightMostColWidth = (nNumRec - 1 - nAlignPriceNdx) / CInt(IIf(nRightNumCol = 0, 1, nRightNumCol))

            If dAlignColWidth < dRightMostColWidth Then
                nPNFColWidth = Math.Floor(dAlignColWidth)
            Else
                nPNFColWidth = Math.Floor(dRightMostColWidth)
            End If
            ' Keeps at least one bar per column even when the records are too few.
            If nPNFColWidth < 1 Then nPNFColWidth = 1

            dRightMostOffset = nNumRec - nPNFColWidth * nNumColumns
            Dim x As Double = nAlignPNFNdx * nPNFColWidth + dRightMostOffset - nAlignPriceNdx
            If x < 0 Then x = 0
            ' Shifts the layout so that column nAlignPNFNdx starts at bar nAlignPriceNdx. For
            ' example, 100 records, 10 columns, alignment at bar 40 and column 4 give widths 10
            ' and 59/6, so the width is 9. The right offset is 10, x is 36 + 10 - 40 = 6, and the
            ' offset is 4, which puts column 4 at 4 + 36 = 40. When x would be negative, the
            ' right-aligned layout is kept instead.
            nPNFOffset = dRightMostOffset - x

        End If

    End Sub

    '--------------------------------------------------------------------------------------------------------------------------
    '  This method assumes full-scale plotting such as used for a static chart.
    Private Shared Sub PlotPNFScale(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal oPlot As CSystemPlotBase,
                                    ByVal atColumns() As CPNFColumn, ByVal nNumColumns As Integer, ByVal anMinMaxBox() As Integer,
                                    ByRef afMin() As Single, ByRef afMax() As Single,
                                    ByVal nPNFColWidth As Integer, ByVal nPNFOffset As Integer,
                                    ByVal bRSDP As Boolean, ByVal fBoxMultiplier As Single)


        If oPlot Is Nothing Then Exit Sub

        'Plot the calculated indicators

        'Set up vertical scale ticks
        Dim nNumTicks As Integer = anMinMaxBox(mnHIGH) \ 10
        ' One tick every 10 boxes from box 0 up to the top box; for example, a top box of 37 gives
        ' 37 \ 10 = 3, so four ticks at 0, 10, 20 and 30.
        Dim afTicks(nNumTicks) As Single
        Dim asBox(nNumTicks) As String
        Dim i As Integer
        For i = 0 To nNumTicks
            afTicks(i) = i * 10
            ' Each tick label is the value GetBoxByNumber returns for the box size and that box
            ' number.
            asBox(i) = CStr(CCalc_PointAndFigure.GetBoxByNumber(fBoxMultiplier, i * 10))
        Next

        'Set up value arrays for the PNF columns
        ReDim afMax(nStartRec + nNumRec - 1)
        ' There is one entry per bar up to nStartRec + nNumRec - 1, and each holds the vertical
        ' range the plot scales to at that bar.
        ReDim afMin(nStartRec + nNumRec - 1)
        Dim nBox As Integer
        Dim nCol As Integer
        Dim nColumn As Integer
        Dim oC As CPNFColumn
        For nColumn = 0 To nNumColumns - 1
            oC = atColumns(nColumn)
            nCol = nPNFOffset + nColumn * nPNFColWidth
            For nBox = 0 To nPNFColWidth - 1
                ' Every bar in a column's slot gets the same range as the line drawn for it, from
                ' the bottom box to the top box plus one.
                afMax(nCol + nBox) = oC.anBox(mnHIGH) + 1
                afMin(nCol + nBox) = oC.anBox(mnLOW)
            Next nBox
            oC = Nothing
        Next nColumn

        'Extend the PNF line partial across the entire left side
        For nBox = 0 To nPNFOffset - 1
            ' Bars before the first slot repeat the first column's range, so the scale has values
            ' across the left edge.
            afMax(nBox) = atColumns(0).anBox(mnHIGH) + 1
            afMin(nBox) = atColumns(0).anBox(mnLOW)
        Next nBox

        'Extend the PNF line partial across the entire right side
        For nBox = nPNFOffset + (nNumColumns - 1) * nPNFColWidth + nPNFColWidth To UBound(afMax)
            ' Bars after the last slot repeat the last column's range up to the end of the arrays.
            afMax(nBox) = atColumns(nNumColumns - 1).anBox(mnHIGH) + 1
            afMin(nBox) = atColumns(nNumColumns - 1).anBox(mnLOW)
        Next nBox

        '   Put an invisible entry at lower right corner. This is so that the full-scaling won't autoscale
        '   the vertical parameters.
        If bRSDP Then afMax(nStartRec + nNumRec - 1) = anMinMaxBox(mnHIGH) + 2

        'Set up full scale Plotting
        oPlot.PlotFullScaleCustom(CShort(nNumTicks + 1),
                                  afTicks,
                                  asBox,
                                  afMin,
                                  afMax,
                                  False,
                                  oPlot.Palette(enuPCDPalette.enuPalGridlines))

    End Sub
    '--------------------------------------------------------------------------------------------------------------------------

    Private Shared Function Min(ByVal f1 As Single, ByVal f2 As Single, ByVal f3 As Single) As Single
        Return Math.Min(Math.Min(f1, f2), f3)
    End Function

End Class
