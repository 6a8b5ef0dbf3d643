''' <summary>
''' Implements a trailing stop that ratchets the loss level to each newly formed pivot (pivot lows
''' for longs, pivot highs for shorts), offset by a cushion given in points, percent, ATR multiples
''' or forex pips. GetPivot supplies a per-bar series of pivot indices from the data provider's
''' pivot-point calculation for the current term. GetPrice turns such an index into a price, and
''' GetStop turns the cushion parameter into a price distance. CalculateExit walks a trade bar by
''' bar to find where the level is hit. CalculateParam works the other way, deriving a cushion from
''' a given stop level through GetCushion, while Plot and PlotPivotPoints draw the stepped level and
''' the zigzag. All share the inherited parameter array: index 0 is the cushion, 1 the ATR period
''' count and 2 the maximum bars, where zero means no cap.
''' </summary>
Public Class CStops_TrailingPivotPoint

    Inherits EldeLin.CStopBase

    ''' <summary>
    ''' Registers three display lines and three parameters with defaults of a 0.5 cushion, 14 ATR
    ''' periods and 0 max bars; the order of these arrays fixes the indices used with mafParamValue
    ''' and manLineColor in the rest of the class.
    ''' </summary>
    Public Sub New()
        ' Starts with ATR as the cushion unit, medium term and the enuEntry option, so by default
        ' the caller's entry value is used unchanged.
        MyBase.InitializeStop(False, True, enuPriceUnit.enuPriceUnitATR, enuTerm.enuTermMedium, True, True, False, INSStops.enuEntryCalcOptions.enuEntry, False)
        MyBase.InitializeDescription("Trailing Pivot Point", "TPP", "Trails the stop to each new pivot point less a cushion.")
        MyBase.InitializeDisplaySettings(3, New String() {"Stop Level", "Next Level", "Zig Zag"}, New System.Drawing.Color() {System.Drawing.Color.Red, System.Drawing.Color.DarkGray, System.Drawing.Color.Blue}, New enuLineStyle() {enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleDot, enuLineStyle.enuLineStyleSolid}, New Short() {1, 1, 1})
        MyBase.InitializeParameters(3, New String() {"Cushion", "ATR Periods", "Max Bars"}, New enuParamType() {enuParamType.enuParamTypeFloat, enuParamType.enuParamTypePeriod, enuParamType.enuParamTypeInteger}, New Single() {0.5F, 14, 0})
    End Sub

    ''' <summary>
    ''' Builds one line of text from term and unit; for example medium term, ATR unit and cushion
    ''' 0.5 give "Trailing Pivot Point (medium Term) with a cushion of 0.5 ATR."
    ''' </summary>
    Public Overrides ReadOnly Property Summary() As String
        Get
            Dim strError As String = String.Empty

            ' Exceptions are caught only when FilterNativeException returns True, which also fills
            ' strError with native details; other exceptions propagate, and a caught one leaves
            ' the property returning Nothing.
            Try

                Dim strRetVal As String
                Dim strTerm As String

                Select Case mnTerm
                    Case EldeLin.enuTerm.enuTermShort
                        strTerm = "short Term"
                    Case EldeLin.enuTerm.enuTermMedium
                        strTerm = "medium Term"
                    Case EldeLin.enuTerm.enuTermLong
                        strTerm = "long Term"
                    Case Else
                        strTerm = "? Term"
                End Select

                Select Case mnUnit
                    Case EldeLin.enuPriceUnit.enuPriceUnitPoints
                        strRetVal = "Trailing Pivot Point (" & strTerm & ") with a cushion of " & mafParamValue(0).ToString & " points."
                    Case EldeLin.enuPriceUnit.enuPriceUnitPercent
                        strRetVal = "Trailing Pivot Point (" & strTerm & ") with a cushion of " & mafParamValue(0).ToString & " percent."
                    Case EldeLin.enuPriceUnit.enuPriceUnitATR
                        strRetVal = "Trailing Pivot Point (" & strTerm & ") with a cushion of " & mafParamValue(0).ToString & " ATR."
                    Case EldeLin.enuPriceUnit.enuPriceUnitPip
                        strRetVal = "Trailing Pivot Point (" & strTerm & ") with a cushion of " & mafParamValue(0).ToString & " PIPs."
                    Case Else
                        ' An unknown unit trips the assertion in debug builds but still yields a
                        ' summary, just without a unit word.
                        Debug.Assert(False)
                        strRetVal = "Trailing Pivot Point (" & strTerm & ") with a cushion of " & mafParamValue(0).ToString & "."
                End Select
                Summary = strRetVal

            Catch e As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, strError)
                '-- attach native exception info --
                EldeLin.modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & vbNewLine & vbNewLine & _
                                "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strError)

            End Try
        End Get
    End Property

    ''' <summary>
    ''' Writes its result into tExitInfo. On entry tExitInfo.nExitBar must already hold the last bar
    ''' to scan, and it is only overwritten when the trailing level is hit.
    ''' </summary>
    Public Overloads Overrides Sub CalculateExit(ByVal bLong As Boolean, _
                                                 ByVal oDP As EldeLin.CNSDPBase, _
                                                 ByVal oIndicators As EldeLin.CIndicatorLibBase, _
                                                 ByVal lEntryRec As Integer, _
                                                 ByVal fEntryValue As Single, _
                                                 ByVal bCloseThruStop As Boolean, _
                                                 ByVal anLongAdvisor() As Short, _
                                                 ByVal anShortAdvisor() As Short, _
                                                 ByRef tExitInfo As EldeLin.INSStops.TypeExitInfo)

        Dim strError As String = String.Empty
        Dim nZZ() As Integer
        Dim afLevel(0) As Single
        Dim fSwingPrice As Single
        ' nZZOld is the pivot bar that last moved the stop; -1 means none yet.
        Dim nZZOld As Integer


        Try

            nZZOld = -1
            ' Bar 0 has no prior bar, and lEntryRec - 1 is read below, so such trades get no stop
            ' and tExitInfo is left untouched.
            If lEntryRec <= 0 Then Exit Sub
            ' With an ATR cushion a non-positive period count gives no usable ATR, so the stop is
            ' skipped.
            If mafParamValue(1) <= 0.0F AndAlso mnUnit = EldeLin.enuPriceUnit.enuPriceUnitATR Then Exit Sub

            ' Re-derives the reference price from the entry option; it feeds GetStop only for
            ' percent units and for the 1% fallback when the ATR is unusable.
            Select Case mnEntryCalcOption
                Case EldeLin.INSStops.enuEntryCalcOptions.enuOpen
                    fEntryValue = oDP.Open(lEntryRec)
                Case EldeLin.INSStops.enuEntryCalcOptions.enuClose
                    ' enuClose and enuHighLow take the bar before entry, while enuOpen takes the entry
                    ' bar itself.
                    fEntryValue = oDP.Close(lEntryRec - 1)
                Case EldeLin.INSStops.enuEntryCalcOptions.enuHighLow
                    If bLong Then
                        fEntryValue = oDP.Low(lEntryRec - 1)
                    Else
                        fEntryValue = oDP.High(lEntryRec - 1)
                    End If
                Case EldeLin.INSStops.enuEntryCalcOptions.enuEntry
                    'no action necessary
                Case Else
                    Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
            End Select

            ' A zero level means no stop yet. For longs a low at or below zero cannot occur with
            ' positive prices, and the short branch tests for > 0 explicitly.
            With tExitInfo
                .bActive = True
                .fCurrentLossLevel = 0.0
                .fNextLossLevel = 0.0
            End With

            'get DP for current term
            Dim afHigh() As Single
            Dim afLow() As Single

            oDP.ArrClose()

            'get zigzag points for current term
            Dim lCushion As Integer
            Dim lStopRec As Integer
            ' nZZ(i) is used as the bar index of the latest pivot known at bar i, negative when
            ' none: it indexes price arrays, and a larger value counts as a newer pivot.
            Call GetPivot(oDP, nZZ, bLong)

            ' Caps the scan at Max Bars. Entry 100 with max bars 5 scans to 105 when nExitBar is
            ' 120, but only to 103 when nExitBar is 103.
            If mafParamValue(2) > 0.0! Then
                If lEntryRec + mafParamValue(2) < tExitInfo.nExitBar Then
                    lStopRec = lEntryRec + CInt(mafParamValue(2))
                Else
                    lStopRec = tExitInfo.nExitBar
                End If
            Else
                lStopRec = tExitInfo.nExitBar
            End If

            'use low/high depending on setting defined by user in properties
            If bCloseThruStop Then
                ' With close-through checking both sides test the close, otherwise longs test the
                ' low and shorts the high. Pivot prices from GetPrice follow mbUseClosePrice
                ' instead, independently of this flag.
                afHigh = oDP.ArrClose
                afLow = oDP.ArrClose
            Else
                afHigh = oDP.ArrHigh
                afLow = oDP.ArrLow
            End If

            Dim fNextLevel As Single
            ' The cushion as a price distance, computed once from the entry bar and applied to
            ' every pivot of the trade; ATR unit, cushion 0.5 and ATR 2.0 give 1.0.
            fNextLevel = GetStop(oDP, lEntryRec, fEntryValue)

            If bLong Then
                afLevel = oDP.ArrLow
                ' Only when a pivot is known at the entry bar does the stop start at the pivot
                ' before entry less the cushion: pivot low 100 with cushion 1.0 gives 99.0. A
                ' non-positive price ends the run with the stop active and both levels at zero.
                If nZZ(lEntryRec) <> -1 Then
                    'set the loss point to the lowest pivot
                    tExitInfo.fCurrentLossLevel = GetPrice(oDP, nZZ(lEntryRec - 1), True)
                    If tExitInfo.fCurrentLossLevel > 0 Then
                        tExitInfo.fCurrentLossLevel = RoundLevel(tExitInfo.fCurrentLossLevel - fNextLevel, oDP.TickSize)
                    Else
                        Exit Sub
                    End If
                End If
                ' Seeds the pending level. Each pass first promotes it, so a level found on bar n
                ' is tested only from bar n + 1.
                tExitInfo.fNextLossLevel = tExitInfo.fCurrentLossLevel
                For lCushion = lEntryRec To lStopRec
                    tExitInfo.fCurrentLossLevel = tExitInfo.fNextLossLevel
                    'has a new pivot low formed?
                    If nZZ(lCushion) > nZZ(lEntryRec) Then
                        ' The hit test runs before trailing, so a bar that both shows a new pivot
                        ' and breaches the level exits at the old level.
                        If afLow(lCushion) <= tExitInfo.fCurrentLossLevel Then
                            'exit
                            tExitInfo.nExitBar = lCushion
                            ' nExitBar and nSigExit are written only on a hit; otherwise the
                            ' caller's exit bar stands.
                            tExitInfo.nSigExit = EldeLin.enuStops.enuStopTrailPivot
                            Exit Sub
                        ElseIf nZZ(lCushion) > nZZOld Then
                            'else is the pivot low higher than the entry low?
                            fSwingPrice = GetPrice(oDP, nZZ(lCushion), True) - fNextLevel
                            ' Compared against the current level, the stop only ratchets upward.
                            ' Continuing the example, a pivot low at 103 gives 102.0, replacing
                            ' 99.0 from the next bar, while a pivot low at 98 (97.0) is ignored.
                            ' nZZOld moves only when a level is taken, so a rejected pivot is
                            ' re-tested on later bars.
                            If fSwingPrice >= tExitInfo.fCurrentLossLevel Then
                                'trail the stop
                                tExitInfo.fNextLossLevel = RoundLevel(fSwingPrice, oDP.TickSize)
                                nZZOld = nZZ(lCushion)
                            End If
                        End If
                    Else
                        ' Bars without a newer pivot only test for a hit against the current
                        ' level.
                        If afLow(lCushion) <= tExitInfo.fCurrentLossLevel Then
                            'exit
                            tExitInfo.nExitBar = lCushion
                            tExitInfo.nSigExit = EldeLin.enuStops.enuStopTrailPivot
                            Exit Sub
                        End If
                    End If
                Next
            Else
                afLevel = oDP.ArrHigh
                ' Mirror of the long case, starting from the pivot high before entry plus the
                ' cushion.
                If nZZ(lEntryRec) <> -1 Then
                    'set the loss point to the highest pivot
                    tExitInfo.fCurrentLossLevel = GetPrice(oDP, nZZ(lEntryRec - 1), False)
                    If tExitInfo.fCurrentLossLevel > 0 Then
                        tExitInfo.fCurrentLossLevel = RoundLevel(tExitInfo.fCurrentLossLevel + fNextLevel, oDP.TickSize)
                    Else
                        Exit Sub
                    End If
                End If

                tExitInfo.fNextLossLevel = tExitInfo.fCurrentLossLevel
                For lCushion = lEntryRec To lStopRec
                    tExitInfo.fCurrentLossLevel = tExitInfo.fNextLossLevel
                    'has a new pivot high formed?
                    If nZZ(lCushion) > nZZ(lEntryRec) Then
                        ' Shorts need the explicit > 0 test, since with no level yet any high
                        ' would be at or above zero and exit at once.
                        If tExitInfo.fCurrentLossLevel > 0 AndAlso afHigh(lCushion) >= tExitInfo.fCurrentLossLevel Then
                            'exit
                            tExitInfo.nExitBar = lCushion
                            tExitInfo.nSigExit = EldeLin.enuStops.enuStopTrailPivot
                            Exit Sub
                        ElseIf nZZ(lCushion) > nZZOld Then
                            'else is the pivot high lower than the entry High?
                            fSwingPrice = GetPrice(oDP, nZZ(lCushion), False) + fNextLevel
                            ' The = 0 alternative lets the first pivot set a level when none
                            ' exists; after that only a lower level is taken. With cushion 1, a
                            ' pivot high of 50 sets 51, then a pivot high of 48 moves it to 49.
                            If fSwingPrice <= tExitInfo.fCurrentLossLevel OrElse tExitInfo.fCurrentLossLevel = 0 Then
                                'trail the stop
                                tExitInfo.fNextLossLevel = RoundLevel(fSwingPrice, oDP.TickSize)
                                nZZOld = nZZ(lCushion)
                            End If
                        End If
                    Else
                        If tExitInfo.fCurrentLossLevel > 0 AndAlso afHigh(lCushion) >= tExitInfo.fCurrentLossLevel Then
                            'exit
                            tExitInfo.nExitBar = lCushion
                            tExitInfo.nSigExit = EldeLin.enuStops.enuStopTrailPivot
                            Exit Sub
                        End If
                    End If
                Next
            End If

        Catch e As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, strError)
            '-- attach native exception info --
            EldeLin.modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & vbNewLine & vbNewLine & _
                            "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strError)

        End Try
    End Sub

    ''' <summary>
    ''' Returns the integer series of the pivot-point calculation for the current term: series 1 for
    ''' longs, 0 for shorts. oDP must be a COTDPBase, or CType raises InvalidCastException.
    ''' </summary>
    Private Sub GetPivot(ByVal oDP As EldeLin.CNSDPBase, _
                         ByRef anZZ() As Integer, _
                         ByVal bLong As Boolean)

        Dim afParams(0) As Single
        Dim oTempDP As EldeLin.COTDPBase
        Dim oCalc As EldeLin.CCalculationsBase

        oTempDP = CType(oDP, EldeLin.COTDPBase)
        With oTempDP
            oCalc = .GetDPCalculation(EldeLin.enuDPCalculationType.enuDPCalculationTypePivotPoints, mnTerm, afParams)
            anZZ = oCalc.ArrayIntegerData(CShort(IIf(bLong, 1, 0)))
        End With
    End Sub

    ''' <summary>
    ''' Returns the low for longs or the high for shorts at bar nZZ, or the close for both when
    ''' mbUseClosePrice is set. For a negative index nothing is assigned, so the result is 0, which
    ''' callers read as no pivot price.
    ''' </summary>
    Private Function GetPrice(ByVal oDP As EldeLin.CNSDPBase, _
                              ByVal nZZ As Integer, _
                              ByVal bLong As Boolean) As Single

        Dim afClose() As Single
        Dim afLow() As Single

        'GET the close, high, and low arrays
        'Do not mess with the level
        If nZZ >= 0 Then

            'use low/high depending on setting defined by user in properties
            If mbUseClosePrice Then
                afClose = oDP.ArrClose
                afLow = oDP.ArrClose
            Else
                afClose = oDP.ArrHigh
                afLow = oDP.ArrLow
            End If

            GetPrice = IIf(bLong, afLow(nZZ), afClose(nZZ))
        End If

    End Function

    ''' <summary>
    ''' Works backwards from a known stop level. It finds the widest pivot-to-stop distance over the
    ''' trade through GetCushion and stores it in mafParamValue(0), converted to the current unit;
    ''' fStopLevel is only read.
    ''' </summary>
    Public Overloads Overrides Sub CalculateParam(ByVal fEntryValue As Single, _
                                                  ByRef fStopLevel As Single, _
                                                  ByVal oDP As EldeLin.CNSDPBase, _
                                                  ByVal oIndicators As EldeLin.CIndicatorLibBase, _
                                                  ByVal lEntryRec As Integer, _
                                                  ByVal lEndRec As Integer, _
                                                  ByVal bLong As Boolean)

        Dim strError As String = String.Empty
        Dim nZZ() As Integer
        Dim fCushion As Single
        Dim fATR As Single

        Try

            If lEntryRec <= 0 Then Exit Sub
            If mafParamValue(1) <= 0.0F AndAlso mnUnit = EldeLin.enuPriceUnit.enuPriceUnitATR Then Exit Sub

            Call GetPivot(oDP, nZZ, bLong)
            ' Without a pivot just before entry no cushion can be measured, so the parameter keeps
            ' its value.
            If nZZ(lEntryRec - 1) < 0 Then Exit Sub
            Select Case mnEntryCalcOption
                Case EldeLin.INSStops.enuEntryCalcOptions.enuOpen
                    fEntryValue = oDP.Open(lEntryRec)
                Case EldeLin.INSStops.enuEntryCalcOptions.enuClose
                    fEntryValue = oDP.Close(lEntryRec - 1)
                Case EldeLin.INSStops.enuEntryCalcOptions.enuHighLow
                    If bLong Then
                        fEntryValue = oDP.Low(lEntryRec - 1)
                    Else
                        fEntryValue = oDP.High(lEntryRec - 1)
                    End If
                Case EldeLin.INSStops.enuEntryCalcOptions.enuEntry
                    'no action necessary
                Case Else
                    Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
            End Select

            ' The cushion is a price distance, converted below into the same unit GetStop expects.
            fCushion = GetCushion(oDP, nZZ, fStopLevel, lEntryRec, lEndRec, bLong)
            If mnUnit = EldeLin.enuPriceUnit.enuPriceUnitATR Then
                ' For example, a cushion of 6 with an ATR of 3 at the bar before entry stores 2.0.
                fATR = oDP.ATREx(lEntryRec - 1, mafParamValue(1))
                If fATR > -1.0E+38 And fATR < 1.0E+38 And fATR > 0.0 Then
                    mafParamValue(0) = fCushion / fATR
                End If
                'Do not overwrite the original value if the ATR is not set
            ElseIf mnUnit = EldeLin.enuPriceUnit.enuPriceUnitPercent Then
                ' For example, a cushion of 2 on an entry value of 50 stores 4.
                mafParamValue(0) = 100 * fCushion / fEntryValue
            ElseIf mnUnit = EldeLin.enuPriceUnit.enuPriceUnitPip AndAlso oDP.SymbolType = EldeLin.enuSymbolType.enuSymbolTypeForex Then
                ' Pip units on a non-forex symbol fall to the last branch and store the raw price
                ' distance, matching GetStop.
                mafParamValue(0) = (fCushion / oDP.ProfitData.Pip)
            Else
                mafParamValue(0) = fCushion
            End If
        Catch e As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, strError)
            '-- attach native exception info --
            EldeLin.modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & vbNewLine & vbNewLine & _
                                    "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strError)

        End Try
    End Sub

    ''' <summary>
    ''' Starts from the distance between the pivot before entry and fStopLevel, positive when the
    ''' pivot lies beyond the stop on the profit side. It then scans bars lEntry to lEnd for newer
    ''' pivots and keeps the largest distance. For a long with stop 95, a pivot low of 100 gives 5
    ''' and a later one of 104 gives 9, so 9 is returned. Returns 0 when there is no price before
    ''' entry.
    ''' </summary>
    Private Function GetCushion(ByVal oDP As EldeLin.CNSDPBase, _
                                ByVal anZZ() As Integer, _
                                ByVal fStopLevel As Single, _
                                ByVal lEntry As Integer, _
                                ByVal lEnd As Integer, _
                                ByVal bLong As Boolean) As Single

        Dim fMaxDiff As Single
        Dim fPrice As Single
        Dim fPriceDiff As Single
        Dim lCheck As Integer
        Dim nMaxZZ As Integer

        fPrice = GetPrice(oDP, anZZ(lEntry - 1), bLong)
        If fPrice > 0.0 Then
            fMaxDiff = IIf(bLong, fPrice - fStopLevel, fStopLevel - fPrice)
            For lCheck = lEntry To lEnd
                ' nMaxZZ starts at 0 and moves only to the pivot that set the current maximum, so
                ' older pivots are skipped while rejected newer ones are re-read on each bar that
                ' still shows them.
                If anZZ(lCheck) > anZZ(lEntry) And anZZ(lCheck) > nMaxZZ Then
                    fPrice = GetPrice(oDP, anZZ(lCheck), bLong)
                    fPriceDiff = IIf(bLong, fPrice - fStopLevel, fStopLevel - fPrice)
                    If fPriceDiff > fMaxDiff Then
                        fMaxDiff = fPriceDiff
                        nMaxZZ = anZZ(lCheck)
                    End If
                End If
            Next
            GetCushion = fMaxDiff
        End If
    End Function

    ''' <summary>
    ''' Converts the cushion parameter into a price distance for the current unit, the inverse of
    ''' the conversion at the end of CalculateParam.
    ''' </summary>
    Private Function GetStop(ByVal oDP As EldeLin.CNSDPBase, _
                             ByVal lEntryRec As Integer, _
                             ByVal fEntryValue As Single) As Single

        Dim fATR As Single

        If mnUnit = EldeLin.enuPriceUnit.enuPriceUnitATR Then
            fATR = oDP.ATREx(lEntryRec - 1, mafParamValue(1))
            ' The ±1.0E+38 bounds reject out-of-range ATR readings, and > 0 rejects zero or
            ' negative ones.
            If fATR > -1.0E+38 And fATR < 1.0E+38 And fATR > 0.0 Then
                Return (mafParamValue(0) * fATR)
            Else
                Return (fEntryValue * 0.01F) 'Default to 1% of the entry value
            End If
        ElseIf mnUnit = EldeLin.enuPriceUnit.enuPriceUnitPercent Then
            ' For example, entry 50 with a cushion of 2 percent gives 1.0.
            Return (fEntryValue * mafParamValue(0) / 100)
        ElseIf mnUnit = EldeLin.enuPriceUnit.enuPriceUnitPip AndAlso oDP.SymbolType = EldeLin.enuSymbolType.enuSymbolTypeForex Then
            ' Pips apply only to forex symbols; anything else, pips included, uses the cushion as
            ' a plain price distance.
            Return (mafParamValue(0) * oDP.ProfitData.Pip)
        Else
            Return (mafParamValue(0))
        End If

    End Function

    ''' <summary>
    ''' Draws the zigzag over all records once. It then walks the trades from oSignals and draws
    ''' each trade's stepped stop using the pivot series for its side.
    ''' </summary>
    Public Overloads Overrides Sub Plot(ByVal oDP As EldeLin.CNSDPBase, _
                                        ByVal oSignals As EldeLin.CSignalsBase, _
                                        ByVal oIndicators As EldeLin.CIndicatorLibBase, _
                                        ByVal oPlot As EldeLin.CSystemPlotBase, _
                                        ByVal anLongAdvisor() As Short, _
                                        ByVal anShortAdvisor() As Short)

        Dim lEntryRec As Integer
        Dim lExitRec As Integer
        Dim lSarRec As Integer
        Dim nSigExit As Integer
        Dim bInTrade As Boolean
        Dim bLong As Boolean
        Dim fEntryPrice As Single
        Dim afVal() As Single
        Dim nZZLong() As Integer
        Dim nZZShort() As Integer
        Dim afClose() As Single
        Dim afHigh() As Single
        Dim afLow() As Single
        Dim strError As String = String.Empty

        Try
            ReDim afVal(0)

            If oDP.NumRec <= 0 Then Exit Sub
            If mafParamValue(1) <= 0.0F AndAlso mnUnit = EldeLin.enuPriceUnit.enuPriceUnitATR Then Exit Sub

            'get single measurements
            With CType(oDP, EldeLin.COTDPBase) 'get_DPCalculation is exposed (public function), GetDPXXX functions are not.
                ' Both sides come from one pivot-point calculation, series 1 for longs and 0 for
                ' shorts, matching GetPivot.
                With .GetDPCalculation(EldeLin.enuDPCalculationType.enuDPCalculationTypePivotPoints, mnTerm, afVal)
                    nZZLong = .ArrayIntegerData(1)
                    nZZShort = .ArrayIntegerData(0)
                End With
            End With

            'get data
            afClose = oDP.ArrClose
            ' These high and low arrays are passed to PlotPivotPoints whatever mbUseClosePrice
            ' says, so plotted levels come from highs and lows.
            afHigh = oDP.ArrHigh
            afLow = oDP.ArrLow

            If mbUseClosePrice Then
                oDP.ArrClose()
                oDP.ArrClose()
            Else
                oDP.ArrHigh()
                oDP.ArrLow()
            End If

            'plot trailing zigzag line
            PlotPriceZigZag(oDP, oIndicators, oPlot, mnTerm, 0.0F, 0, oDP.NumRec - 1, manLineColor(2), manLineStyle(2), manLineWidth(2))

            'calculate trailing pivot point for each trade
            bInTrade = oSignals.GetNextTrade(0, lEntryRec, lExitRec, lSarRec, nSigExit, fEntryPrice, bLong)

            ' GetNextTrade is first asked from bar 0, then from the previous trade's lSarRec. A
            ' trade with entry bar 0 ends the loop, so no later trade is drawn.
            Do While bInTrade And lEntryRec > 0

                'cap the trade if max bars is set and it has been exceeded.
                If mafParamValue(2) > 0 AndAlso lExitRec > (lEntryRec + mafParamValue(2)) Then
                    ' The trade is drawn only up to the capped bar, as CalculateExit scans.
                    lExitRec = lEntryRec + CInt(mafParamValue(2))
                End If

                ' Same entry re-derivation as in CalculateExit, so GetStop sees the same reference
                ' price.
                Select Case mnEntryCalcOption
                    Case EldeLin.INSStops.enuEntryCalcOptions.enuOpen
                        fEntryPrice = oDP.Open(lEntryRec)
                    Case EldeLin.INSStops.enuEntryCalcOptions.enuClose
                        fEntryPrice = oDP.Close(lEntryRec - 1)
                    Case EldeLin.INSStops.enuEntryCalcOptions.enuHighLow
                        If bLong Then
                            fEntryPrice = oDP.Low(lEntryRec - 1)
                        Else
                            fEntryPrice = oDP.High(lEntryRec - 1)
                        End If
                    Case EldeLin.INSStops.enuEntryCalcOptions.enuEntry
                        'no action necessary
                    Case Else
                        Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
                End Select

                'send the long or short zigzag data
                If bLong Then
                    PlotPivotPoints(oDP, oIndicators, oPlot, nZZLong, afClose, afHigh, afLow, bLong, lEntryRec, fEntryPrice, lExitRec)
                Else
                    PlotPivotPoints(oDP, oIndicators, oPlot, nZZShort, afClose, afHigh, afLow, bLong, lEntryRec, fEntryPrice, lExitRec)
                End If

                bInTrade = oSignals.GetNextTrade(lSarRec, lEntryRec, lExitRec, lSarRec, nSigExit, fEntryPrice, bLong)
            Loop

        Catch e As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, strError)
            '-- attach native exception info --
            EldeLin.modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & vbNewLine & vbNewLine & _
                "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strError)

        End Try
    End Sub

    ''' <summary>
    ''' Builds one trade's stepped line from a horizontal segment per level, a vertical step where a
    ''' newer pivot gives an equal or tighter level, and a last run to lExitRec. PlotLine collects
    ''' the segments and PlotPriceMultiLine draws them together. Unlike CalculateExit, each step is
    ''' drawn on the bar the pivot appears, drawing does not stop at a hit, and the starting level
    ''' uses the pivot known at the entry bar itself.
    ''' </summary>
    Private Sub PlotPivotPoints(ByVal oDP As EldeLin.CNSDPBase, _
                                ByVal oIndicators As EldeLin.CIndicatorLibBase, _
                                ByVal oPlot As EldeLin.CSystemPlotBase, _
                                ByRef anZZ() As Integer, _
                                ByRef afDPClose() As Single, _
                                ByRef afDPHigh() As Single, _
                                ByRef afDPLow() As Single, _
                                ByVal bLong As Boolean, _
                                ByVal lEntryRec As Integer, _
                                ByVal fEntryValue As Single, _
                                ByVal lExitRec As Integer)

        Dim fFirstLevel As Single
        Dim fNextLevel As Single
        Dim lCushion As Integer
        Dim nZZOldest As Integer
        Dim fNewestLevel As Single
        Dim fStopLevel As Single
        Dim bLastLine As Boolean

        Dim afLineX1()() As Single
        Dim afLineX2()() As Single
        Dim anLineY() As Integer
        Dim anLineStyle() As Short
        Dim nLines As Integer

        'get the first price level
        nZZOldest = lEntryRec
        ' The starting level is the pivot low less the cushion for longs, or the pivot high plus
        ' it for shorts; it stays 0 when no pivot is known at entry.
        If anZZ(nZZOldest) > -1 Then
            If bLong Then
                fFirstLevel = RoundLevel(afDPLow(anZZ(nZZOldest)) - GetStop(oDP, lEntryRec, fEntryValue), oDP.TickSize)
            Else
                fFirstLevel = RoundLevel(afDPHigh(anZZ(nZZOldest)) + GetStop(oDP, lEntryRec, fEntryValue), oDP.TickSize)
            End If
        End If

        fStopLevel = GetStop(oDP, lEntryRec, fEntryValue)
        For lCushion = lEntryRec + 1 To lExitRec

            ' nZZOldest holds the bar of the last accepted step, at first the entry bar, so this
            ' asks whether a newer pivot than at that bar has appeared.
            If anZZ(lCushion) > anZZ(nZZOldest) Then
                If bLong Then
                    fNextLevel = RoundLevel(afDPLow(anZZ(lCushion)) - fStopLevel, oDP.TickSize)
                Else
                    fNextLevel = RoundLevel(afDPHigh(anZZ(lCushion)) + fStopLevel, oDP.TickSize)
                End If

                ' Without a starting level the first new level becomes the baseline. fNewestLevel
                ' keeps the first new level seen for the fallback after the loop.
                If fFirstLevel = 0 Then fFirstLevel = fNextLevel
                If fNewestLevel = 0 Then fNewestLevel = fNextLevel

                ' Looser levels are skipped and nZZOldest stays put, so the same pivot is
                ' re-tested on later bars. For a long with cushion 1 starting at 99, a pivot low
                ' of 103 draws 99 up to this bar, then a step to 102.
                If (bLong And fNextLevel >= fFirstLevel) Or _
                   (Not bLong And fNextLevel <= fFirstLevel) Then
                    ' With no pivot at the baseline bar the new level is adopted without drawing
                    ' anything for the old one.
                    If anZZ(nZZOldest) > -1 Then
                        'Draw the horizontal and vertical lines
                        PlotLine(IIf(nZZOldest < lEntryRec, lEntryRec, nZZOldest), fFirstLevel, lCushion, fFirstLevel, 0, afLineX1, afLineX2, anLineY, anLineStyle, nLines)
                        PlotLine(lCushion, fFirstLevel, lCushion, fNextLevel, 1, afLineX1, afLineX2, anLineY, anLineStyle, nLines)
                        bLastLine = True
                    End If
                    fFirstLevel = fNextLevel
                    nZZOldest = lCushion
                End If
            End If

        Next

        ' Extends the last level to the exit bar. With no step drawn it falls back to the first
        ' new level, then to the starting level, and draws nothing when both are 0.
        If bLastLine Then
            PlotLine(IIf(nZZOldest < lEntryRec, lEntryRec, nZZOldest), fFirstLevel, lExitRec, fFirstLevel, 0, afLineX1, afLineX2, anLineY, anLineStyle, nLines)
        ElseIf (fNewestLevel <> 0) Then
            PlotLine(lEntryRec, fNewestLevel, lExitRec, fNewestLevel, 0, afLineX1, afLineX2, anLineY, anLineStyle, nLines)
        ElseIf fFirstLevel <> 0 Then
            PlotLine(lEntryRec, fFirstLevel, lExitRec, fFirstLevel, 0, afLineX1, afLineX2, anLineY, anLineStyle, nLines)
        Else
            'Plot nada
        End If

        'Draw the lines
        PlotPriceMultiLine(oPlot, 0, oDP.NumRec - 1, afLineX1, afLineX2, anLineY, anLineStyle, nLines, _
                            manLineColor, manLineStyle, manLineWidth)

    End Sub

    ''' <summary>
    ''' Only the cushion at index 0 is adjustable, matching CalculateParam, which writes only
    ''' mafParamValue(0).
    ''' </summary>
    Public Overloads Overrides ReadOnly Property ParamAdjustable(ByVal nParamIndex As Integer) As Boolean
        Get
            Dim strError As String = String.Empty

            Try

                Return (nParamIndex = 0)

            Catch e As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, strError)
                '-- attach native exception info --
                EldeLin.modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & vbNewLine & vbNewLine & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strError)

            End Try

        End Get
    End Property

End Class
