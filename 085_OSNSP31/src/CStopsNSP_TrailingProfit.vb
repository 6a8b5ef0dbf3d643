' Implements a trailing profit stop: the exit stays dormant until price reaches a threshold
' distance beyond the entry bar, then a loss level trailing the bars' extremes by a cushion
' distance can end the trade. Threshold and cushion are parameters 0 and 1, held in the configured
' price unit and turned into price distances by GetStop, with parameter 2 giving the ATR period
' and parameter 3 an optional bar limit. CalculateExit walks the bars after entry to fill the exit
' record, and Plot repeats that walk for each trade to draw the stop lines. CalculateParam and
' CalculateThreshold work backward from a given stop level to rewrite parameter 1 or 0, which
' later GetStop calls then read. The routines share base-class state: the unit, the entry-price
' option, the close-price mode and the preset active flag.
#Region " CStopsNSP_TrailingProfit "

Public Class CStopsNSP_TrailingProfit
    Inherits EldeLin.CStopBase

#Region " Global Variable Declarations "
#End Region

#Region " New "

    ''' <summary>
    ''' Passes ATR as the starting price unit and the plain entry value as the entry option, then
    ''' registers four parameters in a fixed order. That order is what every other routine indexes:
    ''' 0 threshold, 1 cushion, 2 ATR periods, 3 time limit in bars.
    ''' </summary>
    Public Sub New()
        ' Initialize base class
        Call InitializeStop(True, True, EldeLin.enuPriceUnit.enuPriceUnitATR, True, True, True, _
                            EldeLin.INSStops.enuEntryCalcOptions.enuEntry, True)

        ' Description
        Call InitializeDescription("NSP Trailing Profit Stop", _
                                   "NSP Trailing Profit Stop", _
                                   EldeLin.modLocalize.TL("Signals an exit " & _
                                                         "when price moves " & _
                                                         "to the gain side " & _
                                                         "a specified " & _
                                                         "threshold, and " & _
                                                         "then moves to the " & _
                                                         "loss side of a " & _
                                                         "cushion relative to " & _
                                                         "the greatest gain " & _
                                                         "achieved.", _
                                                         New Object() {}), _
                                   "NSPTP")

        ' Display Settings
        Call InitializeDisplaySettings(2, Nothing, _
                                       New System.Drawing.Color() {System.Drawing.Color.Purple, _
                                                                   System.Drawing.Color.DarkGray}, _
                                       New EldeLin.enuLineStyle() {EldeLin.enuLineStyle.enuLineStyleSolid, _
                                                                  EldeLin.enuLineStyle.enuLineStyleDash}, _
                                       Nothing, _
                                       gofrmPictures.picTrailingProfit.Image)

        ' Parameters & Optimization Settings
        Call InitializeParameters(4, _
                                  New String() {"Threshold", _
                                                "Cushion", _
                                                "ATR Periods", _
                                                "Time Limit"}, _
                                  New EldeLin.enuParamType() {EldeLin.enuParamType.enuParamTypeFloat, _
                                                             EldeLin.enuParamType.enuParamTypeFloat, _
                                                             EldeLin.enuParamType.enuParamTypeInteger, _
                                                             EldeLin.enuParamType.enuParamTypeInteger}, _
                                  New Single() {4, _
                                                2, _
                                                14, _
                                                0})
        ' The display ranges give each parameter's edit limits in the same index order, so the
        ' defaults of 4, 2, 14 and 0 all fall inside them.
        Call InitializeParameterDisplaySettings(New Single() {2, 1, 6, 0}, _
                                                New Single() {6, 3, 22, 10}, _
                                                Nothing, Nothing, Nothing, Nothing)
        ' The steps of 1, 0.5, 4 and 1 walk those same ranges during optimization, so the cushion
        ' is tried at 1, 1.5, 2, 2.5 and 3. The time limit is left out of optimization by default.
        Call InitializeOptimization(New Single() {2, 1, 6, 0}, _
                                    New Single() {6, 3, 22, 10}, _
                                    New Single() {1, 0.5, 4, 1}, _
                                    New Boolean() {True, True, True, False})
    End Sub

#End Region

#Region " ParamAdjustable "

    ' Bug 51:  OS Filters for adding stops wreck ParamAdjustable mechanism
    '   and it has to be overloaded here to prevent errors.
    Default Public Overrides ReadOnly Property ParamAdjustable(ByVal nParamIndex As Integer) As Boolean
        Get
            ' Only the threshold reports itself as adjustable; every other index, including the
            ' cushion, returns False.
            Return nParamIndex = 0
        End Get
    End Property

#End Region

#Region " Summary "

    ''' <summary>
    ''' Builds a readable line from the threshold and cushion values, using the unit name that
    ''' matches the current price unit.
    ''' </summary>
    Public Overrides ReadOnly Property Summary() As String
        Get
            Select Case mnUnit
                Case EldeLin.enuPriceUnit.enuPriceUnitPoints
                    Return "Trailing Profit Stop with a threshold of " & _
                           mafParamValue(0).ToString & " points, and a " & _
                           "stop of " & _
                           mafParamValue(1).ToString & " points."
                Case EldeLin.enuPriceUnit.enuPriceUnitPercent
                    Return "Trailing Profit Stop with a threshold of " & _
                           mafParamValue(0).ToString & " percent, and a " & _
                           "stop of " & _
                           mafParamValue(1).ToString & " percent."
                Case EldeLin.enuPriceUnit.enuPriceUnitATR
                    Return "Trailing Profit Stop with a threshold of " & _
                           mafParamValue(0).ToString & " ATR, and a " & _
                           "stop of " & _
                           mafParamValue(1).ToString & " ATR."
                Case EldeLin.enuPriceUnit.enuPriceUnitPip
                    Return "Trailing Profit Stop with a threshold of " & _
                           mafParamValue(0).ToString & " PIP, and a " & _
                           "stop of " & _
                           mafParamValue(1).ToString & " PIP."
                ' For a unit outside the four listed, the assert fires in debug builds and the
                ' property returns Nothing, the String default.
                Case Else
                    Debug.Assert(False, "")
            End Select
        End Get
    End Property

#End Region

#Region " CalculateExit "

    ''' <summary>
    ''' Scans the bars from the one after entry up to the earlier of the time limit and the exit bar
    ''' already held in tExitInfo. It fills in the threshold, the active bar and the current and
    ''' next loss levels. It sets the exit bar and signal only if the trailing level is crossed
    ''' after activation, and otherwise leaves them as received.
    ''' </summary>
    Public Overrides Sub CalculateExit(ByVal bLong As Boolean, _
                                       ByVal oDP As EldeLin.CNSDPBase, _
                                       ByVal oIndicators As EldeLin.CIndicatorLibBase, _
                                       ByVal lEntryRec As Integer, _
                                       ByVal fEntryValue As Single, _
                                       ByVal bCloseThruStop As Boolean, _
                                       ByVal anLongAdvisor() As Short, _
                                       ByVal anShortAdvisor() As Short, _
                                       ByRef tExitInfo As EldeLin.INSStops.TypeExitInfo)
        ' Make sure the records line up

        Dim afHigh() As Single
        Dim afLow() As Single
        Dim afHighCheck() As Single
        Dim afLowCheck() As Single

        Dim fNewStop As Single
        Dim fLossLevel As Single
        Dim nTimeLimit As Integer
        Dim enEntryOption As EldeLin.INSStops.enuEntryCalcOptions

        Dim nCheck As Integer

        ' A non-positive entry record has no prior bar for the entry options to read. In ATR mode
        ' a non-positive period cannot produce an ATR, so either case leaves tExitInfo unchanged.
        If lEntryRec <= 0 Then Exit Sub
        If mafParamValue(2) <= 0 And Me.mnUnit = EldeLin.enuPriceUnit.enuPriceUnitATR Then Exit Sub

        ' If the stop is already triggered, return immediately
        tExitInfo.bActive = mbActive

        ' Capture time limit as either entry + param time or exit bar 
        '   whichever comes first.
        If mafParamValue(3) > 0 Then
            ' Example: entry record 100 with a limit of 5 and an incoming exit bar of 120 gives a
            ' last scanned bar of 105. With an incoming exit bar of 103 the scan still stops at
            ' 103.
            If lEntryRec + mafParamValue(3) < tExitInfo.nExitBar Then
                nTimeLimit = lEntryRec + CInt(mafParamValue(3))
            Else
                nTimeLimit = tExitInfo.nExitBar
            End If
        Else
            nTimeLimit = tExitInfo.nExitBar
        End If

        ' Select the correct array to use for loss monitoring
        If bCloseThruStop = True Then
            ' Crossing the loss level is tested against these arrays. With close-through selected,
            ' only a close beyond the level counts, not an intrabar touch.
            afHighCheck = oDP.ArrClose()
            afLowCheck = oDP.ArrClose()
        Else
            afHighCheck = oDP.ArrHigh()
            afLowCheck = oDP.ArrLow()
        End If

        ' Get trigger and exit prices - note that clear requires special handling
        '   as the record aligments change with analysis type.
        If mbUseClosePrice = True Then
            ' The threshold trigger and the trailing levels are built from these arrays.
            ' Close-price mode uses closes for both sides.
            afHigh = oDP.ArrClose
            afLow = oDP.ArrClose
        Else
            afHigh = oDP.ArrHigh
            afLow = oDP.ArrLow
        End If

        ' The adjusted entry value feeds only GetStop, so it changes the distances only in percent
        ' mode or when the ATR is unusable. The bar extremes still anchor the threshold and the
        ' loss levels.
        Select Case mnEntryCalcOption
            Case EldeLin.INSStops.enuEntryCalcOptions.enuEntry
                ' No adjustment to entry price required
            Case EldeLin.INSStops.enuEntryCalcOptions.enuOpen
                ' Objective:   Adjust fEntryValue to be the open price of the bar following entry
                fEntryValue = oDP.Open(lEntryRec)
            Case EldeLin.INSStops.enuEntryCalcOptions.enuClose
                ' Objective:   Adjust fEntryValue to be the close of the previous close from entry
                fEntryValue = oDP.Close(lEntryRec - 1)
            Case EldeLin.INSStops.enuEntryCalcOptions.enuHighLow
                ' Objective: Adjust fEntryValue to be the prior bar's extreme
                If bLong = True Then
                    fEntryValue = oDP.Low(lEntryRec - 1)
                Else
                    fEntryValue = oDP.High(lEntryRec - 1)
                End If
            Case Else
                Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
        End Select

        ' Calculate the stop
        fNewStop = GetStop(oDP, lEntryRec, fEntryValue, Me.mafParamValue(1))

        ' Long example: cushion 2, threshold distance 4, entry bar high 100 and low 98 give a
        ' threshold of 104 and a starting loss level of 96. On a next bar with high 105 and low
        ' 101, the stop activates and the next level becomes 99. On the bar after that, a low of
        ' 98.5 is at or below 99, so the trade exits there.
        If bLong = True Then
            ' Calculate threshold
            tExitInfo.fThreshold = EldeLin.CStopBase.RoundLevel(afHigh(lEntryRec) + _
                                                               GetStop(oDP, lEntryRec, _
                                                                       fEntryValue, _
                                                                       Me.mafParamValue(0)), _
                                                               oDP.TickSize)

            ' Calculate initial stop level
            fLossLevel = afLow(lEntryRec) - fNewStop

            ' Round stop level to minimum tick 
            tExitInfo.fCurrentLossLevel = EldeLin.CStopBase.RoundLevel(fLossLevel, oDP.TickSize)
            ' Both levels start equal so the first scanned bar tests against the entry bar's
            ' level.
            tExitInfo.fNextLossLevel = tExitInfo.fCurrentLossLevel

            ' Analyze each record 
            For nCheck = lEntryRec + 1 To nTimeLimit   ' Scan till time limit
                ' Promoting the previous bar's next level here delays each raise by one bar. A bar
                ' is never tested against a level derived from its own low.
                tExitInfo.fCurrentLossLevel = tExitInfo.fNextLossLevel

                ' The exit test runs only if the stop was already active when the bar began. On
                ' the bar that activates it, only the trigger is evaluated, so the earliest
                ' possible exit is the following bar.
                If tExitInfo.bActive = True Then
                    ' Check for exits
                    If afLowCheck(nCheck) <= tExitInfo.fCurrentLossLevel Then
                        tExitInfo.nExitBar = nCheck
                        tExitInfo.nSigExit = EldeLin.enuStops.enuStopProfitTrail
                        Exit Sub
                    End If
                ElseIf tExitInfo.bActive = False Then
                    ' Check for trigger
                    tExitInfo.bActive = (afHigh(nCheck) >= tExitInfo.fThreshold)
                    If tExitInfo.bActive = True Then
                        tExitInfo.nActiveBar = nCheck
                    End If
                End If

                ' Calculate tentative loss level and make new assignment
                fLossLevel = afLow(nCheck) - fNewStop
                ' The level trails from entry onward, even before activation, and only ever moves
                ' up. Once activated, the stop therefore already sits a cushion below the highest
                ' low seen so far.
                If fLossLevel > tExitInfo.fCurrentLossLevel Then
                    tExitInfo.fNextLossLevel = EldeLin.CStopBase.RoundLevel(fLossLevel, _
                                                                           oDP.TickSize)
                End If
            Next
        Else
            ' Calculate threshold
            tExitInfo.fThreshold = EldeLin.CStopBase.RoundLevel(afLow(lEntryRec) - _
                                                               GetStop(oDP, lEntryRec, _
                                                                       fEntryValue, _
                                                                       Me.mafParamValue(0)), _
                                                               oDP.TickSize)

            ' Calculate initial stop level
            fLossLevel = afHigh(lEntryRec) + fNewStop

            ' Round stop level to minimum tick 
            tExitInfo.fCurrentLossLevel = EldeLin.CStopBase.RoundLevel(fLossLevel, oDP.TickSize)
            ' Short side mirrors the long side: the threshold lies below the entry bar's low and
            ' the loss level starts a cushion above its high.
            tExitInfo.fNextLossLevel = tExitInfo.fCurrentLossLevel

            ' Analyze each record 
            For nCheck = lEntryRec + 1 To nTimeLimit   ' Scan till time limit
                ' Same one-bar lag as the long side: a level lowered on this bar applies from the
                ' next one.
                tExitInfo.fCurrentLossLevel = tExitInfo.fNextLossLevel

                If tExitInfo.bActive = True Then
                    ' Check for exits
                    If afHighCheck(nCheck) >= tExitInfo.fCurrentLossLevel Then
                        tExitInfo.nExitBar = nCheck
                        tExitInfo.nSigExit = EldeLin.enuStops.enuStopProfitTrail
                        Exit Sub
                    End If
                ElseIf tExitInfo.bActive = False Then
                    ' Check for trigger
                    tExitInfo.bActive = (afLow(nCheck) <= _
                                         tExitInfo.fThreshold)
                    If tExitInfo.bActive = True Then
                        tExitInfo.nActiveBar = nCheck
                    End If
                End If

                ' Calculate tentative loss level and make new assignment
                fLossLevel = afHigh(nCheck) + fNewStop
                ' For shorts the level only ever moves down, staying a cushion above the lowest
                ' high since entry.
                If fLossLevel < tExitInfo.fCurrentLossLevel Then
                    tExitInfo.fNextLossLevel = EldeLin.CStopBase.RoundLevel(fLossLevel, _
                                                                           oDP.TickSize)
                End If
            Next
        End If
    End Sub

#End Region

#Region " CalculateParam "

    ''' <summary>
    ''' Solves for the cushion parameter that would place the initial loss level exactly at
    ''' fStopLevel. It writes the result into parameter 1 in the current unit, and on a rejected
    ''' input leaves the parameter as it was.
    ''' </summary>
    Public Overrides Sub CalculateParam(ByVal fEntryValue As Single, _
                                        ByRef fStopLevel As Single, _
                                        ByVal oDP As EldeLin.CNSDPBase, _
                                        ByVal oIndicators As EldeLin.CIndicatorLibBase, _
                                        ByVal lEntryRec As Integer, _
                                        ByVal lEndRec As Integer, _
                                        ByVal bLong As Boolean)
        ' Object:   Complete the cushion such that the exit will trigger just 
        '             at the threshold.

        Dim afHigh() As Single
        Dim afLow() As Single
        Dim fCushion As Single
        Dim fATR As Single
        Dim enEntryOption As EldeLin.INSStops.enuEntryCalcOptions

        If lEntryRec <= 0 Then Exit Sub
        If fStopLevel <= 0 Then Exit Sub
        If mafParamValue(2) <= 0 And Me.mnUnit = EldeLin.enuPriceUnit.enuPriceUnitATR Then Exit Sub

        ' Get trigger and exit prices - note that clear requires special handling
        '   as the record aligments change with analysis type.
        If mbUseClosePrice = True Then
            afHigh = oDP.ArrClose
            afLow = oDP.ArrClose
        Else
            afHigh = oDP.ArrHigh
            afLow = oDP.ArrLow
        End If

        Select Case mnEntryCalcOption
            Case EldeLin.INSStops.enuEntryCalcOptions.enuEntry
                ' No adjustment to entry price required
            Case EldeLin.INSStops.enuEntryCalcOptions.enuOpen
                ' Objective:   Adjust fEntryValue to be the open price of the bar following entry
                fEntryValue = oDP.Open(lEntryRec)
            Case EldeLin.INSStops.enuEntryCalcOptions.enuClose
                ' Objective:   Adjust fEntryValue to be the close of the previous close from entry
                fEntryValue = oDP.Close(lEntryRec - 1)
            Case EldeLin.INSStops.enuEntryCalcOptions.enuHighLow
                ' Objective: Adjust fEntryValue to be the prior bar's extreme
                If bLong = True Then
                    fEntryValue = oDP.Low(lEntryRec - 1)
                Else
                    fEntryValue = oDP.High(lEntryRec - 1)
                End If
            Case Else
                Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
        End Select

        ' Get the cushion
        If bLong = True Then
            ' The cushion is the gap between the entry bar's low (long) or high (short) and the
            ' given level. It matches how CalculateExit places the starting loss level. Example:
            ' long, entry bar low 98 and a level of 96 give a cushion of 2.
            fCushion = GetCushion(lEntryRec, lEndRec, afLow, fStopLevel, bLong)
        Else
            fCushion = GetCushion(lEntryRec, lEndRec, afHigh, fStopLevel, bLong)
        End If

        ' Convert the cushion back to the appropriate unit
        If mnUnit = EldeLin.enuPriceUnit.enuPriceUnitATR Then
            ' Dividing by the same entry-bar ATR that GetStop multiplies by makes the two calls
            ' inverses. A cushion of 2 with an ATR of 1.6 stores 1.25. An unusable ATR leaves
            ' parameter 1 unchanged.
            fATR = oDP.ATREx(lEntryRec, CInt(mafParamValue(2)))
            If fATR > -1.0E+38 And _
               fATR < 1.0E+38 And _
               fATR > 0 Then
                mafParamValue(1) = fCushion / fATR
            End If
        ElseIf mnUnit = EldeLin.enuPriceUnit.enuPriceUnitPercent Then
            ' Inverse of the percent branch of GetStop: a cushion of 2 on an entry value of 50
            ' stores 4.
            mafParamValue(1) = 100 * fCushion / fEntryValue
        ElseIf mnUnit = EldeLin.enuPriceUnit.enuPriceUnitPip AndAlso _
               oDP.SymbolType = EldeLin.enuSymbolType.enuSymbolTypeForex Then
            mafParamValue(1) = fCushion / CType(oDP.ProfitData.Pip, Single)
        Else
            ' Points, and pip units on a non-forex symbol, store the raw price distance, matching
            ' GetStop's fallback branch.
            mafParamValue(1) = fCushion
        End If
    End Sub
#End Region

#Region " CalculateThreshold "

    ''' <summary>
    ''' Solves for the threshold parameter whose distance from the adjusted entry value reaches
    ''' fStopLevel. It writes the result into parameter 0 in the current unit, leaving it unchanged
    ''' on rejected input.
    ''' </summary>
    Public Overrides Sub CalculateThreshold(ByVal fEntryValue As Single, _
                                            ByRef fStopLevel As Single, _
                                            ByVal oDP As EldeLin.CNSDPBase, _
                                            ByVal oIndicators As EldeLin.CIndicatorLibBase, _
                                            ByVal lEntryRec As Integer, _
                                            ByVal lEndRec As Integer, _
                                            ByVal bLong As Boolean)
        ' Object:   Complete the threshold such that the exit will trigger just 
        '             at the stop level.

        Dim fThreshold As Single
        Dim fATR As Single
        Dim enEntryOption As EldeLin.INSStops.enuEntryCalcOptions

        If lEntryRec <= 0 Then Exit Sub
        If fStopLevel <= 0 Then Exit Sub
        If mafParamValue(2) <= 0 And Me.mnUnit = EldeLin.enuPriceUnit.enuPriceUnitATR Then Exit Sub

        Select Case mnEntryCalcOption
            Case EldeLin.INSStops.enuEntryCalcOptions.enuEntry
                ' No adjustment to entry price required
            Case EldeLin.INSStops.enuEntryCalcOptions.enuOpen
                ' Objective:   Adjust fEntryValue to be the open price of the bar following entry
                fEntryValue = oDP.Open(lEntryRec)
            Case EldeLin.INSStops.enuEntryCalcOptions.enuClose
                ' Objective:   Adjust fEntryValue to be the close of the previous close from entry
                fEntryValue = oDP.Close(lEntryRec - 1)
            Case EldeLin.INSStops.enuEntryCalcOptions.enuHighLow
                ' Objective: Adjust fEntryValue to be the prior bar's extreme
                If bLong = True Then
                    fEntryValue = oDP.Low(lEntryRec - 1)
                Else
                    fEntryValue = oDP.High(lEntryRec - 1)
                End If
            Case Else
                Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
        End Select

        ' Get the threshold
        fThreshold = CType(IIf(bLong, (fStopLevel - fEntryValue), _
                               (fEntryValue - fStopLevel)), Single)

        ' Convert the threshold back to the appropriate unit
        If mnUnit = EldeLin.enuPriceUnit.enuPriceUnitATR Then
            ' The distance is measured from the adjusted entry value, not from the entry bar's
            ' extreme. Example: long, entry value 100 and a level of 106 give 6, stored as 3 with
            ' an ATR of 2, or as 6 in percent mode.
            fATR = oDP.ATREx(lEntryRec, CInt(mafParamValue(2)))
            If fATR > -1.0E+38 And _
               fATR < 1.0E+38 And _
               fATR > 0 Then
                ' A non-finite or non-positive ATR skips the write, so parameter 0 keeps its
                ' previous value.
                mafParamValue(0) = fThreshold / fATR
            End If
        ElseIf mnUnit = EldeLin.enuPriceUnit.enuPriceUnitPercent Then
            mafParamValue(0) = 100 * fThreshold / fEntryValue
        ElseIf mnUnit = EldeLin.enuPriceUnit.enuPriceUnitPip AndAlso _
               oDP.SymbolType = EldeLin.enuSymbolType.enuSymbolTypeForex Then
            mafParamValue(0) = fThreshold / CType(oDP.ProfitData.Pip, Single)
        Else
            mafParamValue(0) = fThreshold
        End If
    End Sub

#End Region

#Region " Local Routines "

    ''' <summary>
    ''' Returns the signed distance from the entry bar's value in the given array to the level. It
    ''' is positive when the level lies on the loss side: below for longs, above for shorts.
    ''' </summary>
    Private Function GetCushion(ByVal lEntry As Integer, _
                                ByVal lEnd As Integer, _
                                ByRef afArray() As Single, _
                                ByVal fStopLevel As Single, _
                                ByVal bLong As Boolean) As Single
        ' This function returns the cushion between the entry bar value
        '   and the stop level.
        GetCushion = CType(IIf(bLong, _
                               (afArray(lEntry) - fStopLevel), _
                               (fStopLevel - afArray(lEntry))), Single)
    End Function

    ''' <summary>
    ''' Converts a parameter value in the current unit into a price distance. Every threshold and
    ''' cushion calculation in this class goes through it.
    ''' </summary>
    Private Function GetStop(ByVal oDP As EldeLin.CNSDPBase, _
                             ByVal lEntryRec As Integer, _
                             ByVal fEntryValue As Single, _
                             ByVal fValue As Single) As Single
        ' This function returns the value of a stop

        Dim fATR As Single

        ' Calculate the stop
        If Me.mnUnit = EldeLin.enuPriceUnit.enuPriceUnitATR Then
            fATR = oDP.ATREx(lEntryRec, CInt(Me.mafParamValue(2)))
            ' The ATR is taken at the entry record over the period in parameter 2. A non-positive
            ' value, or one of magnitude 1E+38 or more, counts as unusable. Example: a value of 2
            ' with an ATR of 1.5 gives 3. With an unusable ATR and an entry value of 50, the
            ' result is 0.5, 1% of entry whatever the value is.
            If fATR > -1.0E+38 And _
               fATR < 1.0E+38 And _
               fATR > 0 _
                    Then GetStop = fValue * fATR _
            Else GetStop = fEntryValue * 0.01F
        ElseIf mnUnit = EldeLin.enuPriceUnit.enuPriceUnitPercent Then
            ' Example: an entry value of 200 and a value of 2 give a distance of 4.
            GetStop = fEntryValue * fValue / 100
        ElseIf mnUnit = EldeLin.enuPriceUnit.enuPriceUnitPip AndAlso _
               oDP.SymbolType = EldeLin.enuSymbolType.enuSymbolTypeForex Then
            ' Pip conversion applies only to forex symbols; other symbols in pip mode fall through
            ' to raw points.
            GetStop = fValue * CType(oDP.ProfitData.Pip, Single)
        Else
            GetStop = fValue
        End If
    End Function

#End Region

#Region " Plot "

    ''' <summary>
    ''' For each trade reported by the signals, replays the trailing logic of CalculateExit and
    ''' collects two polylines. The tentative level runs from entry to activation and the active
    ''' level from activation to the trade end. Everything is drawn in one call after the last
    ''' trade.
    ''' </summary>
    Public Overrides Sub Plot(ByVal oDP As EldeLin.CNSDPBase, _
                              ByVal oSignals As EldeLin.CSignalsBase, _
                              ByVal oIndicators As EldeLin.CIndicatorLibBase, _
                              ByVal oPlot As EldeLin.CSystemPlotBase, _
                              ByVal anLongAdvisor() As Short, _
                              ByVal anShortAdvisor() As Short)
        ' Object: Plots the stop on the current record

        Dim lStartExit As Integer
        Dim lEndRec As Integer
        Dim lNextTrade As Integer
        Dim nTradeType As Integer
        Dim bLong As Boolean
        Dim bTrade As Boolean
        Dim afHigh() As Single
        Dim afLow() As Single

        Dim fNewStop As Single
        Dim afLongPoints() As Single
        Dim afShortPoints() As Single
        Dim fCurrentStopLevel As Single
        Dim enEntryOption As EldeLin.INSStops.enuEntryCalcOptions

        Dim lCheck As Integer
        Dim fEntryPrice As Single
        Dim afPlotPoints()() As Single
        Dim afHighPoints()() As Single
        Dim alLines() As Integer
        Dim anFuscia() As Short
        Dim nPlotted As Integer
        Dim bFound As Boolean
        Dim lStopExit As Integer
        Dim fCandidateLevel As Single
        Dim fNewStopLevel As Single

        ' An empty data set has nothing to draw, and in ATR mode a non-positive period makes no
        ' usable stop distance.
        If oDP.NumRec <= 0 Then Exit Sub
        If mafParamValue(2) <= 0 And Me.mnUnit = EldeLin.enuPriceUnit.enuPriceUnitATR _
            Then Exit Sub

        ' Get trigger and exit prices - note that clear requires special handling
        '   as the record aligments change with analysis type.
        If mbUseClosePrice = True Then
            afHigh = oDP.ArrClose
            afLow = oDP.ArrClose
        Else
            afHigh = oDP.ArrHigh
            afLow = oDP.ArrLow
        End If
        ' Both point arrays span the whole data set and are shared by all trades. Each
        ' PlotPolyLine call reads only its own trade's record range.
        ReDim afLongPoints(oDP.NumRec - 1)
        ReDim afShortPoints(oDP.NumRec - 1)

        ' Analyze each trade
        bTrade = oSignals.GetNextTrade(0, lStartExit, lEndRec, lNextTrade, nTradeType, fEntryPrice, bLong)
        ' Each GetNextTrade call resumes from the record returned by the previous one. The walk
        ' ends when no trade is left or a trade starts at record 0 or before.
        Do While (bTrade = True) And (lStartExit > 0)
            ' Prepare for stop analysis
            lStopExit = 0

            If mafParamValue(3) > 0 Then
                ' A trade that outlasts the limit is drawn only up to the capped bar.
                If lEndRec > lStartExit + mafParamValue(3) Then lEndRec = lStartExit + CInt(mafParamValue(3))
            End If

            Select Case mnEntryCalcOption
                Case EldeLin.INSStops.enuEntryCalcOptions.enuEntry
                    ' No adjustment to entry price required
                Case EldeLin.INSStops.enuEntryCalcOptions.enuOpen
                    ' Objective:   Adjust fEntryValue to be the open price of the bar following entry
                    fEntryPrice = oDP.Open(lStartExit)
                Case EldeLin.INSStops.enuEntryCalcOptions.enuClose
                    ' Objective:   Adjust fEntryValue to be the close of the previous close from entry
                    fEntryPrice = oDP.Close(lStartExit - 1)
                Case EldeLin.INSStops.enuEntryCalcOptions.enuHighLow
                    ' Objective: Adjust fEntryValue to be the prior bar's extreme
                    If bLong = True Then
                        fEntryPrice = oDP.Low(lStartExit - 1)
                    Else
                        fEntryPrice = oDP.High(lStartExit - 1)
                    End If
                Case Else
                    Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
            End Select

            ' Get the stop, the threshold and the initial stop level.
            fNewStop = GetStop(oDP, lStartExit, fEntryPrice, mafParamValue(1))
            ' Threshold price for this trade, built as in CalculateExit: the entry bar's high plus
            ' the threshold distance for longs, or its low minus it for shorts.
            fCandidateLevel = CType(IIf(bLong, _
                               (afHigh(lStartExit) + _
                                GetStop(oDP, lStartExit, fEntryPrice, _
                                        mafParamValue(0))), _
                               (afLow(lStartExit) - _
                                GetStop(oDP, lStartExit, fEntryPrice, _
                                        mafParamValue(0)))), Single)
            fCurrentStopLevel = CType(IIf(bLong, afLow(lStartExit) - fNewStop, _
                                          afHigh(lStartExit) + fNewStop), Single)
            fNewStopLevel = EldeLin.CStopBase.RoundLevel(fCurrentStopLevel, oDP.TickSize)
            ' Seeds the tentative line at the entry bar with the rounded starting loss level.
            afShortPoints(lStartExit) = fNewStopLevel

            ' Only the first bar that reaches the threshold is kept as the activation bar; later
            ' hits are ignored. A preset active flag activates the stop on the first bar after
            ' entry.
            For lCheck = lStartExit + 1 To lEndRec
                ' Check whether the threshold has been reached
                bFound = (((bLong = True) And (afHigh(lCheck) >= fCandidateLevel)) Or _
                          ((bLong = False) And (afLow(lCheck) <= fCandidateLevel)) Or _
                          mbActive = True) And (lStopExit <= 0)
                If bFound = True Then lStopExit = lCheck

                ' Get the data
                If lStopExit > 0 Then afLongPoints(lCheck) = fNewStopLevel

                ' Writing the level before the ratchet below gives the same one-bar lag as
                ' CalculateExit, so each plotted point is the level in force on that bar.
                afShortPoints(lCheck) = fNewStopLevel

                fCurrentStopLevel = EldeLin.CStopBase.RoundLevel(CType(IIf(bLong, afLow(lCheck) - fNewStop, _
                                                                          afHigh(lCheck) + fNewStop), Single), _
                                                                oDP.TickSize)
                ' Accepts the rounded candidate only if it moves the level toward profit: up for
                ' longs and down for shorts. A retreating bar leaves the line flat.
                bFound = (((bLong = True) And (fCurrentStopLevel > fNewStopLevel)) Or _
                          ((bLong = False) And (fCurrentStopLevel < fNewStopLevel))) Or _
                          (lCheck = lStartExit)
                If bFound = True Then
                    fNewStopLevel = fCurrentStopLevel
                End If
            Next

            ' Without activation the tentative line covers the whole trade.
            If lStopExit = 0 Then lStopExit = lEndRec

            ' Plot the short points on the tentative stop line
            Call PlotPolyLine(lStartExit, lStopExit, afShortPoints, 1, afPlotPoints, _
                              afHighPoints, alLines, anFuscia, nPlotted)

            ' Plot the points on the active stop line if available
            If lStopExit > 0 Then
                ' The active line starts at the activation bar and runs to the trade end or the
                ' capped time-limit bar, drawing from the long-point array filled since
                ' activation.
                Call PlotPolyLine(lStopExit, lEndRec, afLongPoints, 0, _
                                  afPlotPoints, _
                                  afHighPoints, alLines, anFuscia, nPlotted)
            End If

            ' Get next trade
            bTrade = oSignals.GetNextTrade(lNextTrade, lStartExit, lEndRec, lNextTrade, nTradeType, _
                                           fEntryPrice, bLong)
        Loop

        ' Plot all of the poly lines
        Call PlotPriceMultiPolyLine(oPlot, 0, oDP.NumRec - 1, _
                                    afPlotPoints, afHighPoints, _
                                    alLines, anFuscia, nPlotted, _
                                    manLineColor, manLineStyle, _
                                    manLineWidth)

    End Sub

#End Region
End Class
#End Region
