' Places a fixed stop level beyond a money-zone boundary at the trade's entry bar and exits when
' price reaches it. GetStop picks the lower boundary for longs and the upper boundary for shorts.
' CalcStop then moves that level away from price by a cushion of ATR times the cushion parameter
' and rounds it to the tick size. CalculateExit computes the level once per trade and scans
' forward from the entry bar for the first touch. Plot repeats the same calculation for each trade
' from oSignals and draws it as a flat line from entry to exit. Both rely on
' modGeneral.GetMZLevels reading the parameter array by the same positions as this class.
Imports System.Drawing

Public Class CMZFixedLossStop
    Inherits EldeLin.CStopBase

    Public Sub New()
        MyBase.New()

        'Initialize stop
        InitializeStop(False, True, EldeLin.enuPriceUnit.enuPriceUnitATR, False, True, False, EldeLin.INSStops.enuEntryCalcOptions.enuEntry, False)

        'Description
        Me.InitializeDescription("MZ Fixed Loss Stop 1", "MZ Fixed Loss Stop 1", _
                "Signals an exit when price moves below the cushion level ", _
                "MZ-FL1")

        'Display Settings
        Dim asPlotLabels() As String = _
            {"Stop Level"}

        Dim anLineColor() As Color = _
            {Color.Red}

        Dim anLineStyle() As EldeLin.enuLineStyle = _
            {EldeLin.enuLineStyle.enuLineStyleSolid}

        Dim anLineWidth() As Int16 = _
            {1S}

        ' There is one plot line only; Plot draws every trade's level with index 0 of these
        ' settings.
        Me.InitializeDisplaySettings(1, asPlotLabels, anLineColor, anLineStyle, anLineWidth)

        'Parameters
        Dim asParamLabels() As String = _
            {"Size", _
                "Increment", _
                "Lookback EOD (days)", _
                "Lookback RT (days)", _
                "Cushion (ATRs)", _
                "ATR Period", _
                "Boundary"}

        ' There are seven parameters, indexed 0 to 6. GetStop reads index 4 as the cushion
        ' multiplier and index 5 as the ATR period, and the whole array goes to
        ' modGeneral.GetMZLevels by position.
        Dim anParamType() As EldeLin.enuParamType = _
            {EldeLin.enuParamType.enuParamTypeFloat, _
                EldeLin.enuParamType.enuParamTypeEnum, _
                EldeLin.enuParamType.enuParamTypeInteger, _
                EldeLin.enuParamType.enuParamTypeInteger, _
                EldeLin.enuParamType.enuParamTypeFloat, _
                EldeLin.enuParamType.enuParamTypeInteger, _
                EldeLin.enuParamType.enuParamTypeEnum}

        ' The defaults give a one-ATR cushion over a 10-period ATR, with a 20-day EOD lookback and
        ' a 1-day RT lookback.
        Dim afDefaultValue() As Single = _
            {1, 1, _
                20, 1, _
                1, 10, _
                0}

        Me.InitializeParameters(asParamLabels.Length, asParamLabels, anParamType, afDefaultValue)

        'Parameter Display Settings
        Dim afMinimum() As Single = _
            {0.1, 1, _
                0, 0, _
                0.1, 6, _
                0}

        ' The ATR period is limited to 6 through 22 and the cushion to 0.1 through 10 ATRs.
        Dim afMaximum() As Single = _
            {10, 3, _
                250, 20, _
                10, 22, _
                3}

        Dim abDisplayParameter() As Boolean = _
            {False, True, _
                False, False, _
                False, False, _
                False}

        Dim anDecimalPlaces() As Integer = _
            {0, 3, _
                0, 0, _
                0, 0, _
                4}

        ' Only the increment (index 1) and boundary (index 6) parameters have linked choices.
        ' Boundary values 0 to 3 pick the labels in the last row of asLinkedLabels.
        Dim aanLinkedScrollIndices()() As Integer = _
            {New Integer() {0, 0, 0}, _
                New Integer() {1, 2, 3}, _
                New Integer() {0, 0, 0}, _
                New Integer() {0, 0, 0}, _
                New Integer() {0, 0, 0}, _
                New Integer() {0, 0, 0}, _
                New Integer() {0, 1, 2, 3}}

        Dim asLinkedLabels()() As String = _
            {New String() {"", _
                            "", _
                            ""}, _
                New String() {"1 - Ticks Per Increment", _
                            "2 - Points Per Increment", _
                            "3 - Increments"}, _
                New String() {"", _
                            "", _
                            ""}, _
                New String() {"", _
                             "", _
                             ""}, _
                New String() {"", _
                            "", _
                            ""}, _
                New String() {"", _
                            "", _
                            ""}, _
                New String() {"0- Default", _
                            "1 - Weekly", _
                            "2 - Monthly", _
                            "3 - Quarterly"}}

        Me.InitializeParameterDisplaySettings(afMinimum, afMaximum, abDisplayParameter, anDecimalPlaces, _
                                            aanLinkedScrollIndices, asLinkedLabels)

        'optimization settings
        Dim afOptMinimum() As Single = _
            {0.1, 1, _
                0, 0, _
                0.1, 6, _
                0}

        Dim afOptMaximum() As Single = _
            {10, 3, _
                250, 20, _
                10, 22, _
                3}

        ' Optimization steps are 0.1 for the cushion and 4 for the ATR period, while every
        ' abDisplayOptimization entry is False.
        Dim afOptIncrement() As Single = _
            {1, 1, _
                20, 5, _
                0.1, 4, _
                1}

        Dim abDisplayOptimization() As Boolean = _
            {False, False, _
                False, False, _
                False, False, _
                False}

        Me.InitializeOptimization(afOptMinimum, afOptMaximum, afOptIncrement, abDisplayOptimization)

    End Sub


    ''' <summary>
    ''' Calculates an exit STOP level.
    ''' </summary>
    ''' <param name="bLong">Set for stop on a Long position, False for short.</param>
    ''' <param name="lEntryRec">Set for entry record.</param>
    ''' <param name="fEntryValue">Set for entry price of position.</param>
    ''' <param name="tExitInfo">Shows if a trade should be exited. Values are read from and should be placed back in this record.</param>
    ''' <remarks>fCurrentLossLevel and fNextLossLevel receive the stop level computed from the money zone at the entry bar.
    ''' nExitBar is set to the first bar at or after entry that reaches the stop level.
    ''' </remarks>
    Public Overrides Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByRef tExitInfo As EldeLin.INSStops.TypeExitInfo)

        ' An entry at record 0 or earlier leaves tExitInfo untouched. CalcStop reads ATR at the
        ' record before entry, which needs an entry at record 1 or later.
        If (lEntryRec <= 0) Then
            Exit Sub
        End If

        ' tExitInfo is also left untouched when parameter 1 is 0 or less while the stop's unit is
        ' ATR. Plot applies the same guard.
        If (mafParamValue(1) <= 0) AndAlso (mnUnit = EldeLin.enuPriceUnit.enuPriceUnitATR) Then
            Exit Sub
        End If

        Dim afMoneyZoneHigh() As Single
        Dim afMoneyZoneLow() As Single
        Dim nLastARRRec As Integer
        Dim nARRRec As Integer

        ' The money-zone levels are computed without a plot target. If that fails, the trade keeps
        ' its existing exit information.
        If (modGeneral.GetMZLevels(oDP, oIndicators, False, Nothing, lEntryRec, mafParamValue, afMoneyZoneHigh, afMoneyZoneLow) = False) Then
            Exit Sub
        End If
        'Compute stop level
        tExitInfo.bActive = True

        ' The level goes straight into fCurrentLossLevel for the entry record.
        If GetStop(oDP, bLong, lEntryRec, afMoneyZoneHigh, afMoneyZoneLow, mafParamValue, tExitInfo.fCurrentLossLevel) = False Then
            Exit Sub
        End If

        ' The level is set once at entry and the next level copies it, so the stop never trails.
        tExitInfo.fNextLossLevel = tExitInfo.fCurrentLossLevel

        Dim arrLow() As Single
        Dim arrHigh() As Single
        nLastARRRec = oDP.NumRec - 1
        ' The scan ends at the earlier of the last record and the exit bar already in tExitInfo,
        ' so this stop can only claim that bar or an earlier one. For example, with 500 records
        ' and nExitBar = 120, bars from entry through 120 are checked.
        If nLastARRRec > tExitInfo.nExitBar Then nLastARRRec = tExitInfo.nExitBar

        ' With bCloseThruStop, both sides compare closes, so only a close at or past the level
        ' triggers. Otherwise intrabar highs and lows count.
        If bCloseThruStop Then
            arrHigh = oDP.ArrClose
            arrLow = oDP.ArrClose
        Else
            arrHigh = oDP.ArrHigh
            arrLow = oDP.ArrLow
        End If

        If bLong Then
            For nARRRec = lEntryRec To nLastARRRec
                ' The entry bar itself is included. For example, a long stop at 97.50 triggers on
                ' a bar whose low is 97.50, and the scan stops there.
                If arrLow(nARRRec) <= tExitInfo.fCurrentLossLevel Then
                    tExitInfo.nExitBar = nARRRec
                    tExitInfo.nSigExit = EldeLin.enuStops.enuStopFixedLoss
                    Exit Sub
                End If
            Next
        Else
            For nARRRec = lEntryRec To nLastARRRec
                ' This mirrors the long case for shorts: any high at or above the level exits,
                ' such as a high of 102.75 against a stop at 102.50.
                If arrHigh(nARRRec) >= tExitInfo.fCurrentLossLevel Then
                    tExitInfo.nExitBar = nARRRec
                    tExitInfo.nSigExit = EldeLin.enuStops.enuStopFixedLoss
                    Exit Sub
                End If
            Next
        End If

        Exit Sub

    End Sub

    ''' <summary>
    ''' Draws each trade's stop as a horizontal segment from its entry bar to its exit bar. The
    ''' money-zone levels are recomputed for each trade through the same GetMZLevels and GetStop
    ''' path that CalculateExit uses.
    ''' </summary>
    Public Overrides Sub Plot(ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short)

        If (oDP.NumRec <= 0) Then
            Exit Sub
        End If
        If (mafParamValue(1) <= 0) AndAlso (mnUnit = EldeLin.enuPriceUnit.enuPriceUnitATR) Then
            Exit Sub
        End If

        'useful variables
        Dim nTradeIndex As Integer
        Dim bLong As Boolean
        Dim nEntryBar As Integer
        Dim nEntryPrice As Integer
        Dim nExitBar As Integer
        Dim nExitPrice As Single

        Dim fStopLevel As Single

        Dim afMoneyZoneHigh() As Single
        Dim afMoneyZoneLow() As Single

        Dim afPlotValues(,) As Single
        Dim afPlotFilter(,) As Single
        Dim anPlotIndex() As Integer
        Dim anPlotPoints() As Short
        Dim anLineColor() As Integer
        Dim anLineStyle() As EldeLin.enuLineStyle
        Dim anLineWidth() As Short
        Dim nLineCount As Integer

        Dim bTradesLeft As Boolean
        ' The first call passes 0 and each later call passes the index returned before, walking
        ' trades until GetNextTrade returns False.
        bTradesLeft = oSignals.GetNextTrade(0, nEntryBar, nExitBar, nTradeIndex, nEntryPrice, nExitPrice, bLong)


        ' Trades whose entry bar is 0 or less are skipped, since no stop is computed
        ' there.
        While (bTradesLeft)
            ' A trade whose money-zone levels cannot be computed is left out of the plot without
            ' ending the loop. The same arrays and nLineCount go to every AddPlotLine call and
            ' then to PlotPriceMultiPolyLine.
            If (nEntryBar > 0) AndAlso modGeneral.GetMZLevels(oDP, oIndicators, True, oPlot, nEntryBar, mafParamValue, afMoneyZoneHigh, afMoneyZoneLow) _
                AndAlso GetStop(oDP, bLong, nEntryBar, afMoneyZoneHigh, afMoneyZoneLow, mafParamValue, fStopLevel) Then

                'Add plot for this trade.
                modCommon.AddPlotLine(nEntryBar, nExitBar, fStopLevel, _
                            afPlotValues, afPlotFilter, Nothing, anPlotIndex, anPlotPoints, anLineColor, anLineStyle, anLineWidth, nLineCount, _
                            Me.manLineColor(0), Me.manLineStyle(0), Me.manLineWidth(0), 1000)

            End If

            bTradesLeft = oSignals.GetNextTrade(nTradeIndex, nEntryBar, nExitBar, nTradeIndex, nEntryPrice, nExitPrice, bLong)
        End While

        'Break the line at the end
        Dim antPlotFilter() As Integer
        ' There is one filter entry per collected line, each left at 0. With no lines, ReDim to -1
        ' gives an empty array.
        ReDim antPlotFilter(nLineCount - 1)
        oPlot.PlotPriceMultiPolyLine(afPlotValues, afPlotFilter, antPlotFilter, anPlotIndex, anPlotPoints, nLineCount, anLineColor, anLineStyle, anLineWidth)

        Exit Sub

    End Sub

    ''' <summary>
    ''' Builds the description from mnUnit and parameter 0. An unlisted unit trips Debug.Assert in
    ''' debug builds and still returns a text without a unit word.
    ''' </summary>
    Public Overrides ReadOnly Property Summary() As String
        Get
            Dim strText As String

            Select Case mnUnit
                Case EldeLin.enuPriceUnit.enuPriceUnitPoints
                    strText = "Fixed Loss Stop with a stop of " & Me.mafParamValue(0).ToString & " points."
                Case EldeLin.enuPriceUnit.enuPriceUnitPercent
                    strText = "Fixed Loss Stop with a stop of " & Me.mafParamValue(0).ToString & " percent."
                Case EldeLin.enuPriceUnit.enuPriceUnitATR
                    strText = "Fixed Loss Stop with a stop of " & Me.mafParamValue(0).ToString & " ATR."
                Case EldeLin.enuPriceUnit.enuPriceUnitPip
                    strText = "Fixed Loss Stop with a stop of " & Me.mafParamValue(0).ToString & " PIP."
                Case Else
                    Debug.Assert(False, "")
                    strText = "Fixed Loss Stop with a stop of " & Me.mafParamValue(0).ToString & "."
            End Select
            Return strText
        End Get
    End Property

    ''' <summary>
    ''' Longs take the lower money-zone boundary at the entry record and shorts take the upper one.
    ''' Parameters 5 and 4 become the ATR period and the cushion multiplier.
    ''' </summary>
    Private Function GetStop(ByVal oDp As EldeLin.CNSDPBase, ByVal bLong As Boolean, ByVal nEntryRec As Integer, _
                             ByVal afMoneyZoneHigh() As Single, ByRef afMoneyZoneLow() As Single, _
                             ByVal afParams() As Single, ByRef fStopLevel As Single) As Boolean
        Dim fMoneyZoneLevel As Single
        If bLong Then
            fMoneyZoneLevel = afMoneyZoneLow(nEntryRec)
        Else
            fMoneyZoneLevel = afMoneyZoneHigh(nEntryRec)
        End If

        'Assumes use the same parameters mapped exactly the same ways:
        Return CalcStop(oDp, bLong, fMoneyZoneLevel, CInt(afParams(5)), afParams(4), nEntryRec, fStopLevel)
    End Function

    Private Function CalcStop(ByVal oDp As EldeLin.CNSDPBase, ByVal bLong As Boolean, _
                              ByVal fMoneyZoneLevel As Single, ByVal nATRPeriod As Integer, _
                              ByVal fCushionSize As Single, ByVal nEntryRec As Integer, _
                              ByRef fStopLevel As Single) As Boolean
        Dim fTotalCushion As Single
        'select cushion
        'if atr outside of range of price, use 1% of the money zone level for cushion.
        Dim fATR As Single = oDp.ATREx(nEntryRec - 1, nATRPeriod)
        If (fATR > -1.0E+38 And fATR < 1.0E+38 And fATR > 0) Then
            fTotalCushion = fATR * fCushionSize
        Else
            ' For example, a zone level of 100 with no usable ATR gives a cushion of 1.
            fTotalCushion = fMoneyZoneLevel * 0.01F '1%
        End If

        ' A long subtracts the cushion and a short adds it, and the result is rounded to the tick
        ' size. For example, a long at zone low 100.00 with ATR 2.50 and cushion 1.0 gives 97.50,
        ' and a short at zone high 105.00 gives 107.50.
        fStopLevel = EldeLin.CStopBase.RoundLevel(fMoneyZoneLevel + CSng(IIf(bLong, -fTotalCushion, +fTotalCushion)), oDp.TickSize)

        Return True
    End Function


End Class
