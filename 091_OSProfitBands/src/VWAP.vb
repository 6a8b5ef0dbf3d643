' Computes an anchored volume weighted average price that restarts at each boundary chosen by the
' Boundary parameter, and uses VWAP bands to place a fixed loss stop. CVWAPIndicator.indVWAP walks
' the records once and resets its running price-volume and volume sums whenever the trade period
' changes. It returns both the VWAP series and a period number for each record; Plot passes both
' to PlotBand, which draws one segment per period so separate periods are not joined.
' CVWAPFixedLossStop gets seven band series from CVWAPBandsIndicator.indVWAPBands and uses
' GetVWAPBands to pick the band the entry bar crossed and the next band beyond it. It offsets that
' next band by an ATR cushion to get a stop level that is computed once at entry.
Imports EldeLin
Imports OSUtility

'-----------------------------------------------------------------
Public Class CVWAPIndicator
    Inherits CIndicatorBase

    ''' <summary>
    ''' Registers one line and two parameters, Boundary as a combo choice and Boundary Periods as an
    ''' integer. The per-parameter arrays below are matched by position, so element 0 belongs to
    ''' Boundary and element 1 to Boundary Periods.
    ''' </summary>
    Public Sub New()
        Dim sDescription As String = "Volume Weighted Average Price"

#Region "Line Setup"
        'STEP 1: Specify Line Series Display Settings
        Dim asLineSeries() As String = New String() {"VWAP"}
        Dim aclrLineColor() As System.Drawing.Color = New System.Drawing.Color() {System.Drawing.Color.Blue}
        Dim anLineStyle() As enuLineStyle = New enuLineStyle() {enuLineStyle.enuLineStyleSolid}
        Dim anLineSize() As Int16 = New Int16() {1}
#End Region

#Region "Parameter Setup"
        'STEP 2: Specify Parameters
        Dim asParamName() As String = New String() {"Boundary", "Boundary Periods"}
        Dim anParamType() As enuParamType = New enuParamType() {enuParamType.enuParamTypeEnum, enuParamType.enuParamTypeInteger}
#End Region

#Region "Parameter Display Settings"
        'STEP 4: Specify Parameter Display and Optimization Settings

        'Set defaults for the parameters
        Dim anAdvDefault As Integer() = New Integer() {4}
        ' Combo values and their labels pair by position; the stored Boundary value is later
        ' converted to an enuPeriodicity after adding 1.
        Dim aanComboValue As Integer()() = {New Integer() {1, 2, 3, 4}}

        Dim aasComboString As String()() = {New String() {"1 - Daily", "2 - Weekly", "3 - Monthly", "4 - Quarterly"}}

        'Set beginning, end, step, and default for parameters
        Dim afDefault() As Single = New Single() {1, 1}
        Dim afMin() As Single = New Single() {1, 1}
        Dim afMax() As Single = New Single() {3, 100}
        Dim afOptMin() As Single = New Single() {1, 1}
        Dim afOptMax() As Single = New Single() {3, 100}
        Dim afOptStep() As Single = New Single() {1, 1}

        'Set optimization flags for parameters
        Dim abDontOptimize() As Boolean = New Boolean() {False, False}

        Dim abColumnVisible() As Boolean = New Boolean() {False, False}

#End Region

        Call Me.InitializeIndicator(enuIndicatorType.enuIndicatorTypePriceBased)

        Call InitializeDescription("VWAP", "VWAP", sDescription)
        Call InitializeDisplaySettings(asLineSeries.Length, asLineSeries, aclrLineColor, anLineStyle, anLineSize)

        ' asParamName.Length sets the parameter count at two, so mafParamValue(0) and
        ' mafParamValue(1) are the only slots Plot and GetEntryFilterData read.
        Call InitializeParameters(asParamName.Length, asParamName, anParamType, afDefault)
        Call InitializeParameterDisplaySettings(afMin, afMax, abColumnVisible, anAdvDefault, aanComboValue, aasComboString)
        Call InitializeOptimization(afOptMin, afOptMax, afOptStep, abDontOptimize)

    End Sub

    ''' <summary>
    ''' Returns a fixed one-record warmup regardless of parameters; indVWAP itself leaves its output
    ''' at 0 until the first change of period.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer
        Return 1
    End Function

    ''' <summary>
    ''' Adds no checks of its own; a non-positive Boundary Periods value is rejected later, when
    ''' indVWAP returns False.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        Return MyBase.ValidParameters(sErrorDescription)
    End Function


    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, _
                                ByVal oIndicators As CIndicatorLibBase, _
                                ByVal oPlot As CSystemPlotExBase, _
                                ByVal oSignals As CVoteLineBase)

        Dim afVWAP() As Single = Nothing
        Dim anBoundary() As Integer = Nothing

        ' Adding 1 maps the stored Boundary value onto enuPeriodicity; indVWAP and PlotBand
        ' receive the same nTimeframe.
        Dim nTimeframe As enuPeriodicity = CType(mafParamValue(0) + 1, enuPeriodicity)
        Dim bSuccess As Boolean

        ' afVWAP and anBoundary are allocated inside indVWAP through its ByRef arguments, so no
        ' ReDim is needed here.
        bSuccess = indVWAP(oDP, 0, oDP.NumRec, oDP.ArrDate, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, oDP.ArrVolume, _
                            nTimeframe, CInt(mafParamValue(1)), _
                            afVWAP, anBoundary)

        ' indVWAP returns False on bad input and also when no record after the first had positive
        ' running volume; in either case nothing is drawn.
        If Not bSuccess Then
            Exit Sub
        End If

        Call PlotBand(oPlot, oDP.Periodicity, nTimeframe, oDP.NumRec, afVWAP, anBoundary, manLineColor(0), manLineStyle(0), manLineWidth(0))

    End Sub

    ''' <summary>
    ''' Draws afData as separate line segments, cutting wherever anBoundary changes so the reset at
    ''' each new period shows as a gap rather than a joined jump. nDataPeriod and nBoundaryUsed are
    ''' not read. Example: anBoundary = {0,0,0,1,1,2,2,2} over eight records draws records 1-2, 3-4
    ''' and 5-7. When each period is only one bar long, the whole series is drawn as one line
    ''' instead.
    ''' </summary>
    Public Shared Sub PlotBand(ByVal oPlot As CSystemPlotBase, _
            ByVal nDataPeriod As enuPeriodicity, _
            ByVal nBoundaryUsed As enuPeriodicity, _
            ByVal nNumRec As Integer, _
            ByVal afData() As Single, _
            ByVal anBoundary() As Integer, _
            ByVal nLineColor As Integer, _
            ByVal nLineStyle As enuLineStyle, _
            ByVal nLineWidth As Int16)

        Dim i As Integer
        Dim nStartIndex As Integer

        'Look for first section (threshold for first boundary)


        nStartIndex = -1

        If nNumRec = 0 Then
            Exit Sub
        End If

        'Look for first signifigant date change after trading has started, this sets the first boundary
        For i = 1 To nNumRec - 1
            ' A record starts a counted period when its number is nonzero and differs from the
            ' previous one; this first pass only checks whether the first two such starts are on
            ' neighbouring records.
            If anBoundary(i) <> 0 AndAlso anBoundary(i) <> anBoundary(i - 1) Then
                If nStartIndex < 0 Then
                    nStartIndex = i
                Else
                    ' Neighbouring starts, as with boundaries {0,1,2,...}, mean every period holds
                    ' one bar; the entire series 0..nNumRec-1 is then drawn as one line and the
                    ' method ends.
                    If i - nStartIndex = 1 Then
                        'no price changes, this VWAP Price was not used by anyone
                        Call oPlot.PlotPriceIndicator(0, nNumRec - 1, afData, nLineColor, nLineStyle, nLineWidth)
                        Return
                    Else
                        GoTo FoundStart
                    End If
                End If
            End If
        Next

FoundStart:
        ' Reached by the jump above and also when the first pass finds fewer than two starts; the
        ' index found there is replaced, so segmenting always begins at record 1.
        nStartIndex = 1

        'Look for other boundarie changes

        For i = 1 To nNumRec - 1
            ' The i - 1 >= nStartIndex test keeps each segment at least one record long; each
            ' change closes segment nStartIndex..i-1 and opens a new one at i.
            If (i - 1 >= nStartIndex) AndAlso anBoundary(i) <> anBoundary(i - 1) Then
                Call oPlot.PlotPriceIndicator(nStartIndex, i - 1, afData, nLineColor, nLineStyle, nLineWidth)
                nStartIndex = i
            End If
        Next

        ' After the For loop i equals nNumRec, so this draws the last open segment up to record
        ' nNumRec - 1. With nNumRec = 1 the loop does not run, i is 1, and nothing is drawn.
        If i - 1 >= nStartIndex Then
            Call oPlot.PlotPriceIndicator(nStartIndex, i - 1, afData, nLineColor, nLineStyle, nLineWidth)
        End If

    End Sub

    ''' <summary>
    ''' Supplies the VWAP as the entry filter series, using one series for both long and short
    ''' entries.
    ''' </summary>
    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, _
                                                             ByVal oIndicators As CIndicatorLibBase, _
                                                             ByRef afLongIndicator() As Single, _
                                                             ByRef afShortIndicator() As Single, _
                                                             ByRef bSeperateArrays As Boolean) As Boolean

        ' indVWAP reallocates this array through its ByRef argument, so the size set here is
        ' replaced by one of nStartRec + nNumRec records.
        ReDim afLongIndicator(oDP.NumRec - 1)
        Dim bSuccess As Boolean
        Dim anBoundary() As Integer = Nothing

        bSuccess = indVWAP(oDP, 0, oDP.NumRec, oDP.ArrDate, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, oDP.ArrVolume(), _
                            CType(mafParamValue(0) + 1, enuPeriodicity), CInt(mafParamValue(1)), _
                            afLongIndicator, anBoundary)

        If bSuccess = False Then
            Return False
        End If

        ' Both outputs refer to the same array, and bSeperateArrays = False tells the caller that
        ' one series serves both sides.
        afShortIndicator = afLongIndicator
        bSeperateArrays = False

        Return True

    End Function

    ''' <summary>
    ''' Computes an anchored VWAP over records nStartRec to nStartRec + nNumRec - 1. Each record's
    ''' typical price (high + low + close) / 3 is weighted by its volume. The running sums restart
    ''' at the first record of every new trade period, and each record gets the running ratio.
    ''' anBoundary numbers the periods 1, 2, 3... from the first change of period. Records before
    ''' that change get 0 in both arrays.
    ''' </summary>
    Public Shared Function indVWAP(ByVal oDP As CNSDPBase, _
                                        ByVal nStartRec As Integer, _
                                        ByVal nNumRec As Integer, _
                                        ByVal adDate() As Date, _
                                        ByVal afHigh() As Single, _
                                        ByVal afLow() As Single, _
                                        ByVal afClose() As Single, _
                                        ByVal afVolume() As Single, _
                                        ByVal nTimeframe As enuPeriodicity, _
                                        ByVal nPeriods As Integer, _
                                        ByRef afVWAP() As Single, _
                                        ByRef anBoundary() As Integer) As Boolean
        Dim i As Integer
        Dim dLastTradePeriod As Date = Date.MinValue
        Dim dCurTradePeriod As Date = Date.MinValue
        Dim bSuccess As Boolean

        Dim fPriceVolume As Single
        Dim fVWAP As Single
        Dim fTotalPriceVolume As Single
        Dim fTotalVolume As Single
        Dim fAvgPrice As Single

        Dim nPeriodCount As Integer

        Dim oTradePeriod As INSTradePeriodPC


        ' Stays False until some record yields a VWAP from positive running volume, so a series
        ' with only zero volume reports failure even though the arrays are filled.
        bSuccess = False

        'Verify Parameters
        If Not oDP.Period.TimeBased OrElse nPeriods <= 0 Then
            ' Rejects data that is not time-based and a non-positive period count before anything
            ' is allocated; afVWAP and anBoundary are then left untouched.
            Return False
        End If

        ' Only the close array's length is checked; dates, highs, lows and volumes are read at the
        ' same indices.
        If afClose Is Nothing OrElse afClose.Length < nStartRec + nNumRec Then
            Return False
        End If

        ' When the data already has this periodicity and compression, the data's own trade-period
        ' object is used by casting oDP to COTDPBase. Otherwise oDP.TradePeriod builds one for the
        ' requested timeframe and count.
        If oDP.Periodicity = nTimeframe AndAlso oDP.Compression = nPeriods Then
            oTradePeriod = CType(CObj(oDP), COTDPBase).TradePeriodPC
        Else
            oTradePeriod = oDP.TradePeriod(nTimeframe, CShort(nPeriods))
        End If


        ' Arrays are sized to end at the last computed record; indices below nStartRec stay at
        ' zero.
        ReDim afVWAP(nStartRec + nNumRec - 1)
        ReDim anBoundary(nStartRec + nNumRec - 1)

        afVWAP(nStartRec) = 0
        anBoundary(nStartRec) = 0
        nPeriodCount = 0
        ' The first record only seeds the current trade period; its own price and volume are never
        ' added to the sums.
        dCurTradePeriod = oTradePeriod.MakeTradeDate(adDate(nStartRec))

        For i = nStartRec + 1 To nStartRec + nNumRec - 1

            dLastTradePeriod = oTradePeriod.MakeTradeDate(adDate(i))

            ' MakeTradeDate maps each date to its trade period; a later period starts a new VWAP,
            ' while an equal or earlier one counts as the same period and keeps accumulating.
            If Date.Compare(dLastTradePeriod, dCurTradePeriod) > 0 Then
                'Start of new period
                nPeriodCount += 1

                ' The sums restart from this bar alone. Example: high 12, low 9 and close 9 give a
                ' typical price of 10; with volume 100 the sums become 1000 and 100, so the VWAP
                ' is 10.
                fAvgPrice = (afHigh(i) + afLow(i) + afClose(i)) / 3
                fPriceVolume = fAvgPrice * afVolume(i)
                fTotalPriceVolume = fPriceVolume
                fTotalVolume = afVolume(i)
                dCurTradePeriod = dLastTradePeriod

            Else
                ' Continuing the example, a bar with high 13, low 10, close 13 (typical 12) and
                ' volume 300 adds 3600 and 300, giving 4600 / 400 = 11.5.
                fAvgPrice = (afHigh(i) + afLow(i) + afClose(i)) / 3
                fPriceVolume = fAvgPrice * afVolume(i)
                fTotalPriceVolume += fPriceVolume
                fTotalVolume += afVolume(i)
            End If


            ' Zero running volume would divide by zero, so the VWAP for that record is set to 0
            ' instead.
            If fTotalVolume > 0 Then
                fVWAP = fTotalPriceVolume / fTotalVolume
                bSuccess = True
            Else
                fVWAP = 0
            End If

            ' Before the first change of period the sums still accumulate, but the output stays 0
            ' and anBoundary keeps its default 0, marking those records as outside any counted
            ' period.
            If nPeriodCount > 0 Then
                afVWAP(i) = fVWAP
                anBoundary(i) = nPeriodCount
            Else
                afVWAP(i) = 0
            End If

        Next

        Return bSuccess

    End Function

End Class


''' <summary>
''' A fixed loss stop that takes the VWAP band the entry bar crossed, moves one band further against
''' the trade, and subtracts (long) or adds (short) an ATR cushion; the level is set once at entry
''' and does not trail.
''' </summary>
Public Class CVWAPFixedLossStop
    Inherits CStopBase

    ''' <summary>
    ''' Seven parameters are read later by index: 0 Boundary, 1 Boundary Periods, 2 Method, 3
    ''' Periods (Bands), 4 Cushion (ATRs), 5 ATR Period, 6 Deviations (Bands). Each per-parameter
    ''' array below is ordered the same way.
    ''' </summary>
    Public Sub New()
        Dim sDescription As String = "Uses the closest band from the VWAP bands to identify a fixed loss level"

#Region "Line Setup"
        'STEP 1: Specify Line Series Display Settings

        Dim asLineSeries() As String = New String() {"Stop Loss Level"}
        Dim aclrLineColor() As System.Drawing.Color = New System.Drawing.Color() {System.Drawing.Color.Red}
        Dim anLineStyle() As enuLineStyle = New enuLineStyle() {enuLineStyle.enuLineStyleSolid}
        Dim anLineSize() As Int16 = New Int16() {1}

#End Region

#Region "Parameter Setup"
        'STEP 2: Specify Parameters
        Dim asParamName() As String = New String() {"Boundary", "Boundary Periods", "Method", "Periods (Bands)", "Cushion (ATRs)", "ATR Period", "Deviations (Bands)"}
        Dim anParamType() As enuParamType = New enuParamType() {enuParamType.enuParamTypeEnum, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeEnum, _
                                                                    enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat}
#End Region

#Region "Parameter Display Settings"
        'STEP 4: Specify Parameter Display and Optimization Settings

        'Set beginning, end, step, and default for parameters

        Dim afDefault() As Single = New Single() {1, 1, 1, 100, 0.1F, 14, 1}
        Dim afMin() As Single = New Single() {1, 1, 1, 1, 0.1F, 1, 0}
        Dim afMax() As Single = New Single() {3, 300, 3, 300, 10, 100, 3}
        Dim afOptMin() As Single = New Single() {1, 1, 1, 1, 0.1F, 1, 0}
        Dim afOptMax() As Single = New Single() {3, 300, 3, 300, 3, 100, 3}
        Dim afOptStep() As Single = New Single() {1, 1, 1, 25, 0.5F, 1, 0.1F}

        'Set optimization flags for parameters
        Dim abDontOptimize() As Boolean = New Boolean() {False, False, False, True, True, True, False}

        'This indicator is not displayed with its parameters, but it can be previewed.
        Dim abColumnVisible() As Boolean = New Boolean() {False, False, False, False, False, False, False}

        'Set defaults for the parameters
        Dim anAdvDefault As Integer() = New Integer() {4, 0, 3}
        ' Combo lists are given for parameters 0, 1 and 2 in that order; the empty middle list
        ' belongs to Boundary Periods, which is an integer.
        Dim aanComboValue As Integer()() = {New Integer() {1, 2, 3, 4}, New Integer() {0, 0, 0}, New Integer() {1, 2, 3}}
        Dim aasComboString As String()() = {New String() {"1 - Daily", "2 - Weekly", "3 - Monthly", "4 - Quarterly"}, _
                                            New String() {"", "", ""}, _
                                            New String() {"1 - First", "2 - Second", "3 - Third"}}
#End Region

        MyBase.InitializeStop(False, True, enuPriceUnit.enuPriceUnitPoints, False, True, False, INSStops.enuEntryCalcOptions.enuEntry, False)

        Call InitializeDescription("VWAP Fixed Loss Stop", "VWAP Fixed Loss Stop", sDescription, "VWAP-FL")
        Call InitializeDisplaySettings(asLineSeries.Length, asLineSeries, aclrLineColor, anLineStyle, anLineSize)
        Call InitializeParameters(asParamName.Length, asParamName, anParamType, afDefault) 'IMPORTANT
        Call InitializeParameterDisplaySettings(afMin, afMax, abColumnVisible, anAdvDefault, aanComboValue, aasComboString)
        Call InitializeOptimization(afOptMin, afOptMax, afOptStep, abDontOptimize)
    End Sub


    ''' <summary>
    ''' Sets the stop level for one trade from its entry record and scans forward for the first
    ''' record that reaches it, writing the result into tExitInfo. An nExitBar already in tExitInfo
    ''' caps the scan, so it is only replaced by an earlier or equal record.
    ''' </summary>
    Public Overrides Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByRef tExitInfo As INSStops.TypeExitInfo)

        Dim afVWAPBands As Single()() = Nothing
        Dim fBandForEntry() As Single = Nothing
        Dim fBandForStop() As Single = Nothing

        ' Seven slots, one for each band series that indVWAPBands fills through ByRef arguments.
        ReDim afVWAPBands(6)

        ' An entry on record 0 is skipped because CalcStop asks for the ATR at nEntryRec - 1.
        If lEntryRec <= 0 Then
            Exit Sub
        End If

        ' Requires a positive ATR Period and points as the price unit; otherwise tExitInfo is left
        ' unchanged.
        If mafParamValue(5) <= 0 OrElse mnUnit <> enuPriceUnit.enuPriceUnitPoints Then
            Exit Sub
        End If

        ' The bands use parameters 0-3 and 6; the boundary array is not needed here, so Nothing is
        ' passed.
        If CVWAPBandsIndicator.indVWAPBands(oDP, oIndicators, 0, oDP.NumRec, _
            CType(mafParamValue(0) + 1, enuPeriodicity), CInt(mafParamValue(1)), CInt(mafParamValue(2)), CInt(mafParamValue(3)), _
            mafParamValue(6), _
            oDP.ArrDate, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, oDP.ArrVolume, _
            afVWAPBands(0), afVWAPBands(1), afVWAPBands(2), afVWAPBands(3), afVWAPBands(4), afVWAPBands(5), afVWAPBands(6), _
            Nothing) = False Then
            Exit Sub
        End If


        ' When no band below the entry low (long) or above the entry high (short) is found, the
        ' trade is closed on its entry record with a system-defined exit.
        If Not GetVWAPBands(bLong, lEntryRec, oDP, afVWAPBands, fBandForEntry, fBandForStop) Then
            With tExitInfo
                .nExitBar = lEntryRec
                .nSigExit = enuStops.enuStopSystemDefined
            End With
            Exit Sub        'Should have been stopped out earliera
        End If

        'Propagate some fields for future bars
        Call GetStop(oDP, bLong, lEntryRec, fBandForStop, mafParamValue, tExitInfo.fCurrentLossLevel)
        ' The level comes only from the entry record, so the next-bar level equals the current
        ' one.
        tExitInfo.fNextLossLevel = tExitInfo.fCurrentLossLevel
        tExitInfo.bActive = True

        'Look for exit point
        Dim nLastExit As Integer

        ' The scan ends at the last record or at the exit already in tExitInfo, whichever is
        ' earlier.
        nLastExit = oDP.NumRec - 1
        If nLastExit > tExitInfo.nExitBar Then
            nLastExit = tExitInfo.nExitBar
        End If


        Dim nExitRec As Integer
        Dim afPrice() As Single
        Dim afPrice2() As Single

        ' With bCloseThruStop only closes count as a hit; otherwise a long tests the low and a
        ' short tests the high.
        If bCloseThruStop Then
            afPrice = oDP.ArrClose
            afPrice2 = oDP.ArrClose
        Else
            afPrice = oDP.ArrHigh
            afPrice2 = oDP.ArrLow
        End If

        If bLong Then
            'Long
            For nExitRec = lEntryRec To nLastExit
                ' The scan includes the entry record itself. Example: a long stop at 99 with lows
                ' of 101, 100 and 98.5 exits on the third record.
                If afPrice2(nExitRec) <= tExitInfo.fCurrentLossLevel Then
                    tExitInfo.nExitBar = nExitRec
                    tExitInfo.nSigExit = enuStops.enuStopSystemDefined
                    Exit Sub
                End If
            Next
        Else
            'Short
            For nExitRec = lEntryRec To nLastExit
                ' A short exits on the first record whose high (or close) reaches or passes the
                ' stop from below.
                If afPrice(nExitRec) >= tExitInfo.fCurrentLossLevel Then
                    tExitInfo.nExitBar = nExitRec
                    tExitInfo.nSigExit = enuStops.enuStopSystemDefined
                    Exit Sub
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Draws each trade's stop as a horizontal line from its entry record to its exit record,
    ''' taking trades one at a time from oSignals.GetNextTrade and computing the level the same way
    ''' CalculateExit does.
    ''' </summary>
    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short)
        Dim afVWAPBands As Single()() = Nothing
        Dim fStopLevel() As Single = Nothing
        Dim fBandForEntry() As Single = Nothing
        Dim anBoundary() As Integer = Nothing
        Dim bTradeExists As Boolean
        Dim bTradeLong As Boolean
        Dim fStopLevelForEntry As Single
        Dim nEntryBar As Integer
        Dim nExitBar As Integer
        Dim nNextSearchStart As Integer
        Dim nExitSignal As Integer
        Dim fEntryPrice As Single

        ReDim afVWAPBands(6)
        Dim nTimeframe As enuPeriodicity = CType(mafParamValue(0) + 1, enuPeriodicity)

        If oDP.NumRec <= 0 Then
            Exit Sub
        End If

        ' Same guard as in CalculateExit; when it fails, no lines are drawn.
        If mafParamValue(5) <= 0 OrElse mnUnit <> enuPriceUnit.enuPriceUnitPoints Then
            Exit Sub
        End If

        If CVWAPBandsIndicator.indVWAPBands(oDP, oIndicators, 0, oDP.NumRec, _
            nTimeframe, CInt(mafParamValue(1)), CInt(mafParamValue(2)), CInt(mafParamValue(3)), _
            mafParamValue(6), _
            oDP.ArrDate, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, oDP.ArrVolume, _
            afVWAPBands(0), afVWAPBands(1), afVWAPBands(2), afVWAPBands(3), afVWAPBands(4), afVWAPBands(5), afVWAPBands(6), _
            anBoundary) = False Then
            Exit Sub
        End If


        ' Trades are read from search position 0; each later call resumes from the
        ' nNextSearchStart returned by the previous one.
        bTradeExists = oSignals.GetNextTrade(0, nEntryBar, nExitBar, nNextSearchStart, nExitSignal, fEntryPrice, bTradeLong)


        ' The loop stops at the first trade whose entry is on record 0, since the ATR lookup needs
        ' the record before entry.
        Do While bTradeExists And nEntryBar > 0

            ' Each branch fetches the next trade before Continue Do; without that, the same trade
            ' would be tested again on every pass.
            If Not GetVWAPBands(bTradeLong, nEntryBar, oDP, afVWAPBands, fBandForEntry, fStopLevel) Then
                bTradeExists = oSignals.GetNextTrade(nNextSearchStart, nEntryBar, nExitBar, nNextSearchStart, nExitSignal, fEntryPrice, bTradeLong)
                Continue Do 'skip levels for entries
            Else
                'if entry = exit, just move on, otherwise plot volatility level
                If nEntryBar = nExitBar Then
                    ' An exit on the entry record leaves no span to draw.
                    bTradeExists = oSignals.GetNextTrade(nNextSearchStart, nEntryBar, nExitBar, nNextSearchStart, nExitSignal, fEntryPrice, bTradeLong)
                    Continue Do
                End If

            End If

            Call GetStop(oDP, bTradeLong, nEntryBar, fStopLevel, mafParamValue, fStopLevelForEntry)
            ' The same level at both ends gives a flat line across the trade.
            Call oPlot.PlotPriceLine(nEntryBar, fStopLevelForEntry, nExitBar, fStopLevelForEntry, manLineColor(0), manLineStyle(0), manLineWidth(0))
            bTradeExists = oSignals.GetNextTrade(nNextSearchStart, nEntryBar, nExitBar, nNextSearchStart, nExitSignal, fEntryPrice, bTradeLong)
        Loop

    End Sub

    ''' <summary>
    ''' Every unit returns the same text; Case Else also asserts in debug builds when the unit is
    ''' unexpected.
    ''' </summary>
    Public Overrides ReadOnly Property Summary() As String
        Get
            Select Case mnUnit
                Case enuPriceUnit.enuPriceUnitPercent
                    Return "Fixed Loss Stop based on VWAP bands"

                Case enuPriceUnit.enuPriceUnitPoints
                    Return "Fixed Loss Stop based on VWAP bands"

                Case enuPriceUnit.enuPriceUnitPoints
                    Return "Fixed Loss Stop based on VWAP bands"

                Case enuPriceUnit.enuPriceUnitNone
                    Return "Fixed Loss Stop based on VWAP bands"

                Case Else
                    Debug.Assert(False, "")
                    Return "Fixed Loss Stop based on VWAP bands"
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Takes the band value at the entry record and passes parameter 5 (ATR Period) and parameter 4
    ''' (Cushion in ATRs) to CalcStop.
    ''' </summary>
    Private Sub GetStop(ByVal oDp As CNSDPBase, ByVal bLong As Boolean, ByVal nEntryRec As Integer, ByVal afVWAPBand() As Single, ByVal afParams() As Single, ByRef fStopLevel As Single)
        Dim fBandLevel As Single

        fBandLevel = afVWAPBand(nEntryRec)

        Call CalcStop(oDp, bLong, fBandLevel, CInt(afParams(5)), afParams(4), nEntryRec, fStopLevel)
    End Sub

    Private Sub CalcStop(ByVal oDp As CNSDPBase, ByVal bLong As Boolean, ByVal fVWAPBandLevel As Single, ByVal nATRPeriod As Integer, ByVal fCushionSize As Single, ByVal nEntryRec As Integer, ByRef fStopLevel As Single)
        Dim fCushion As Single
        Dim fATRCushion As Single

        ' ATREx is asked for the record before entry, so nEntryRec must be at least 1; both
        ' callers check this.
        fATRCushion = oDp.ATREx(nEntryRec - 1, nATRPeriod)

        ' The ATR cushion is used only when the ATR is positive and below 1.0E+38; otherwise the
        ' cushion falls back to 1% of the band level. Example: ATR 2 with Cushion 0.5 gives 1, so
        ' band 100 yields a long stop of 99 and a short stop of 101 before rounding. The fallback
        ' with band 100 also gives 1.
        If fATRCushion > -1.0E+38 And fATRCushion < 1.0E+38 And fATRCushion > 0 Then
            fCushion = fATRCushion * fCushionSize
        Else
            fCushion = fVWAPBandLevel * 0.01F
        End If

        ' Long stops go below the band and short stops above it; the result is passed through
        ' RoundLevel with oDp.TickSize.
        fStopLevel = RoundLevel(fVWAPBandLevel + CSng(IIf(bLong, -fCushion, fCushion)), oDp.TickSize)

    End Sub


    ''' <summary>
    ''' Picks, at the entry record, the band the price went through and the next band further
    ''' against the trade. For a long, bands are scanned from index 0 upward, and the first one
    ''' above the entry low is the entry band, with index - 1 as the stop band. For a short, bands
    ''' are scanned downward, and the first one below the entry high is the entry band, with index +
    ''' 1 as the stop band. Lower indices are therefore treated as lower bands. If no band
    ''' qualifies, the result depends on afEntryBand as passed in: Nothing gives False, while an
    ''' array left from an earlier call gives True with both outputs unchanged.
    ''' </summary>
    Private Function GetVWAPBands(ByVal bLong As Boolean, ByVal nEntryRec As Integer, ByVal oDP As CNSDPBase, ByVal afBands As Single()(), _
                                   ByRef afEntryBand As Single(), ByRef afStopBand As Single()) As Boolean


        If bLong Then
            Dim nBand As Integer
            'For fades, look for a day when we move DOWNWARD through a band (stopping lower)
            For nBand = 0 To afBands.Length - 1
                If oDP.Low(nEntryRec) < afBands(nBand)(nEntryRec) Then
                    'Price is coming down to the volatility level, so look down for the next volatility band and return it
                    If nBand - 1 >= 0 Then
                        'Previous channel lower
                        afEntryBand = afBands(nBand)
                        afStopBand = afBands(nBand - 1)
                    Else
                        'Already on the lowest band - add an additional band with same interval
                        afEntryBand = afBands(nBand)
                        ' Band 0 has no lower neighbour, so a new array is built from every record
                        ' of band 0, shifted down by the gap from band 0 to band 1 measured at the
                        ' entry record. Example: band 0 at 95 and band 1 at 98 give a gap of 3 and
                        ' a stop band at 92 on the entry record.
                        ReDim afStopBand(afEntryBand.Length - 1)
                        Dim afInterval As Single = afBands(nBand + 1)(nEntryRec) - afBands(nBand)(nEntryRec)
                        Dim nSub As Integer
                        For nSub = 0 To afStopBand.Length - 1
                            afStopBand(nSub) = afEntryBand(nSub) - afInterval
                        Next
                    End If
                    Return True
                End If
            Next
        Else
            'For Pops, look for a day when we move UPWARD through a band (stopping higher)
            Dim nBand As Integer
            For nBand = afBands.Length - 1 To 0 Step -1
                ' The scan runs from the top band down, so the highest band below the entry high
                ' becomes the entry band.
                If oDP.High(nEntryRec) > afBands(nBand)(nEntryRec) Then
                    'Price is coming up to the volatility level, so look up for the next volatility band and return it
                    If nBand + 1 < afBands.Length Then
                        'Next channel higher
                        afEntryBand = afBands(nBand)
                        afStopBand = afBands(nBand + 1)
                    Else
                        'Already on the highest band - add an additional band with same interval
                        afEntryBand = afBands(nBand)
                        ReDim afStopBand(afEntryBand.Length - 1)
                        ' Mirrors the lowest-band case: the gap between the top band and the band
                        ' below it, measured at the entry record, is added to every record of the
                        ' top band.
                        Dim afInterval As Single = afBands(nBand)(nEntryRec) - afBands(nBand - 1)(nEntryRec)
                        Dim nSub As Integer
                        For nSub = 0 To afStopBand.Length - 1
                            afStopBand(nSub) = afEntryBand(nSub) + afInterval
                        Next
                    End If


                    Return True

                End If
            Next
        End If

        'Can't find;  possibly all the bands were below high (For LONGs) or all above low (for shorts) at the entry date
        Return Not afEntryBand Is Nothing

    End Function

End Class

'-----------------------------------------------------------------
