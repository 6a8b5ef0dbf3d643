' Computes a trailing stop from two simple moving averages, detects the bar where it is hit,
' derives a cushion from a given stop level, and draws the stop lines. The average over parameter
' 1 periods is the base the stop trails, offset by a cushion (parameter 3) in pips, percent, ATR
' multiples or raw points. The average over parameter 0 periods decides when the stop arms: its
' slope must turn against the trade. CalculateExit, CalculateParam and Plot each fetch both
' averages through GetMovingAvg and turn averages into levels through GetStop. All of them read
' the parameter array and unit kept by the base class.
Imports System.Runtime.InteropServices
Imports EldeLin

Public Class CStops_2MovingAvg
    Inherits EldeLin.CStopBase

#Region "Summary Property"

    ''' <summary>
    ''' Builds the description from the two period parameters (0 and 1) and the cushion (parameter
    ''' 3). If an exception is caught, the getter ends without a Return, so it yields Nothing.
    ''' </summary>
    Public Overrides ReadOnly Property Summary() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Dim sUnitText As String

                ' Unrecognized units assert in debug builds and end the sentence with a bare
                ' period.
                Select Case mnUnit
                    Case enuPriceUnit.enuPriceUnitPip
                        sUnitText = " PIPs."

                    Case enuPriceUnit.enuPriceUnitPercent
                        sUnitText = " percent."

                    Case enuPriceUnit.enuPriceUnitATR
                        sUnitText = " ATR."

                    Case enuPriceUnit.enuPriceUnitPoints
                        sUnitText = " points."

                    Case Else
                        Debug.Assert(False, "")
                        sUnitText = "."
                End Select

                Return "Two Moving Average Stop using " & mafParamValue(0).ToString & _
                            " and " & mafParamValue(1).ToString & _
                            " period moving averages, and a cushion of " & mafParamValue(3).ToString & sUnitText
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Walks bars from entry to the exit bar with two gates. The local bActive opens once price
    ''' reaches the base average. tExitInfo.bActive opens once the parameter-0 average turns against
    ''' the trade. Only with both open is a touch of the stop tested. The stop lags by one bar: the
    ''' level computed on one bar is tested on the next.
    ''' </summary>
    Public Overrides Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByRef tExitInfo As INSStops.TypeExitInfo)
        Dim sNativeInfo As String = String.Empty
        Dim afMovAvgLong() As Single = Nothing, afMovAvgShort() As Single = Nothing
        Try
            ' Entry record 0 is refused because later steps read the bar before entry. An ATR unit
            ' with a non-positive ATR period cannot size the cushion.
            If lEntryRec <= 0 Then Exit Sub
            If mafParamValue(4) <= 0 AndAlso mnUnit = enuPriceUnit.enuPriceUnitATR Then Exit Sub

            Dim afHigh() As Single, afLow() As Single
            ' Starts from the base-class flag, so the first gate can be open from the entry bar.
            Dim bActive As Boolean = mbActive
            Dim afExitHigh() As Single, afExitLow() As Single

            ' With bCloseThruStop, only a close beyond the stop counts as a hit; otherwise
            ' intrabar highs and lows do.
            If bCloseThruStop Then
                afExitHigh = oDP.ArrClose()
                afExitLow = oDP.ArrClose()
            Else
                afExitHigh = oDP.ArrHigh()
                afExitLow = oDP.ArrLow()
            End If

            ' These arrays feed the price-reached-average test and the reference price for the
            ' percent cushion, not the hit test.
            If mbUseClosePrice Then
                afHigh = oDP.ArrClose()
                afLow = oDP.ArrClose()
            Else
                afHigh = oDP.ArrHigh()
                afLow = oDP.ArrLow()
            End If

            Dim lRec As Integer, lEndRec As Integer, lStartRec As Integer

            ' Re-bases the entry value on bar data: the open of the entry bar, the close of the
            ' prior bar, or the prior bar's low (long) or high (short). enuEntry keeps the
            ' caller's value.
            Select Case mnEntryCalcOption
                Case INSStops.enuEntryCalcOptions.enuOpen
                    fEntryValue = oDP.Open(lEntryRec)
                Case INSStops.enuEntryCalcOptions.enuClose
                    fEntryValue = oDP.Close(lEntryRec - 1)
                Case INSStops.enuEntryCalcOptions.enuHighLow
                    If bLong Then
                        fEntryValue = oDP.Low(lEntryRec - 1)
                    Else
                        fEntryValue = oDP.High(lEntryRec - 1)
                    End If
                Case INSStops.enuEntryCalcOptions.enuEntry
                Case Else
                    Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
            End Select

            ' Either average can come back Nothing, and there is then nothing to trail.
            GetMovingAvg(oDP, afMovAvgLong, afMovAvgShort)
            If afMovAvgLong Is Nothing Or afMovAvgShort Is Nothing Then Exit Sub

            ' Max Bars (parameter 2) caps the walk when positive. For example, entry 100 with a
            ' cap of 20: exit bar 150 gives an end of 120, while exit bar 110 keeps 110.
            If mafParamValue(2) > 0 Then
                If lEntryRec + mafParamValue(2) < tExitInfo.nExitBar Then
                    lEndRec = lEntryRec + CInt(mafParamValue(2))
                Else
                    lEndRec = tExitInfo.nExitBar
                End If
            Else
                lEndRec = tExitInfo.nExitBar
            End If

            ' Values at or beyond ±1e38 mark averages without enough history. Such bars are
            ' overwritten with the close, and lStartRec ends on the last of them. If bars 100 and
            ' 101 are undefined, the walk starts at 101 and the initial stop uses bar 100, now
            ' holding its close.
            lStartRec = lEntryRec
            For lRec = lEntryRec To lEndRec
                If afMovAvgShort(lRec) > -1.0E+38 And afMovAvgShort(lRec) < 1.0E+38 Then Exit For
                lStartRec = lRec
                afMovAvgShort(lRec) = oDP.Close(lRec)
            Next

            If lStartRec <= 0 Then Exit Sub

            ' When the entry bar already has a valid average, the bar before it may still be
            ' undefined. It is patched because the initial stop reads it.
            If lStartRec = lEntryRec AndAlso (afMovAvgShort(lStartRec - 1) <= -1.0E+38 Or afMovAvgShort(lStartRec - 1) >= 1.0E+38) Then
                afMovAvgShort(lStartRec - 1) = oDP.Close(lStartRec - 1)
            End If

            ' The initial stop comes from the entry value and the average of the bar before the
            ' start. Current and next levels start equal, so the first tested bar uses it.
            tExitInfo.fCurrentLossLevel = GetStop(oDP, lEntryRec, fEntryValue, afMovAvgShort(lStartRec - 1), bLong)
            tExitInfo.fNextLossLevel = tExitInfo.fCurrentLossLevel

            If bLong Then
                For lRec = lStartRec To lEndRec
                    ' Promotes last bar's computed level before testing, giving the one-bar lag.
                    If bActive Then
                        tExitInfo.fCurrentLossLevel = tExitInfo.fNextLossLevel
                        If tExitInfo.bActive Then
                            If afExitLow(lRec) <= tExitInfo.fCurrentLossLevel Then
                                tExitInfo.nExitBar = lRec
                                tExitInfo.nSigExit = enuStops.enuStop2MovAvgXOver
                                Exit Sub
                            End If
                        Else
                            ' A parameter-0 average flat or falling against the previous bar arms
                            ' a long stop. The bar that arms it is not tested.
                            tExitInfo.bActive = afMovAvgLong(lRec) <= afMovAvgLong(lRec - 1)
                        End If
                        If tExitInfo.bActive Then
                            tExitInfo.nActiveBar = lRec
                        End If
                        ' For longs, the bar's low is passed as the reference value, which only
                        ' matters for the percent cushion and the ATR fallback.
                        tExitInfo.fNextLossLevel = GetStop(oDP, lRec, afLow(lRec), afMovAvgShort(lRec), True)
                    ElseIf Not bActive Then
                        ' While the first gate is closed, the stop does not move and the bar's
                        ' level is never tested.
                        bActive = afHigh(lRec) >= afMovAvgShort(lRec)
                    End If
                Next
            Else
                ' Mirror of the long walk: a rising or flat parameter-0 average arms it, and a
                ' high at or above the level exits.
                For lRec = lStartRec To lEndRec
                    If bActive Then
                        tExitInfo.fCurrentLossLevel = tExitInfo.fNextLossLevel
                        If tExitInfo.bActive Then
                            If afExitHigh(lRec) >= tExitInfo.fCurrentLossLevel Then
                                tExitInfo.nExitBar = lRec
                                tExitInfo.nSigExit = enuStops.enuStop2MovAvgXOver
                                Exit Sub
                            End If
                        Else
                            tExitInfo.bActive = afMovAvgLong(lRec) >= afMovAvgLong(lRec - 1)
                        End If
                        If tExitInfo.bActive Then
                            tExitInfo.nActiveBar = lRec
                        End If
                        tExitInfo.fNextLossLevel = GetStop(oDP, lRec, afHigh(lRec), afMovAvgShort(lRec), False)
                    ElseIf Not bActive Then
                        bActive = afLow(lRec) <= afMovAvgShort(lRec)
                    End If
                Next
            End If
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Asks the data provider, which must be a COTDPBase, for two simple moving averages.
    ''' afMovAvgLong uses parameter 0 and afMovAvgShort uses parameter 1. Both go back through ByRef
    ''' for the callers to check.
    ''' </summary>
    Private Sub GetMovingAvg(ByVal oDP As CNSDPBase, ByRef afMovAvgLong() As Single, ByRef afMovAvgShort() As Single)
        Dim oCalc As CCalculationsBase
        Dim afParams(1) As Single
        Dim oOTDP As COTDPBase = CType(oDP, COTDPBase)

        afParams(0) = mafParamValue(0)
        ' The second calculation parameter is fixed at 4 for both requests.
        afParams(1) = 4
        oCalc = oOTDP.GetDPCalculation(enuDPCalculationType.enuDPCalculationTypeSimpleMovAvg, enuTerm.enuTermShort, afParams)
        afMovAvgLong = oCalc.ArraySingleData(0)

        afParams(0) = mafParamValue(1)
        afParams(1) = 4
        oCalc = oOTDP.GetDPCalculation(enuDPCalculationType.enuDPCalculationTypeSimpleMovAvg, enuTerm.enuTermShort, afParams)
        afMovAvgShort = oCalc.ArraySingleData(0)
    End Sub

    ''' <summary>
    ''' Inverts GetStop: from a known stop level it measures the cushion between that level and the
    ''' base average, then stores it in parameter 3 expressed in the current unit.
    ''' </summary>
    Public Overrides Sub CalculateParam(ByVal fEntryValue As Single, ByRef fStopLevel As Single, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal lEndRec As Integer, ByVal bLong As Boolean)
        Dim sNativeInfo As String = String.Empty
        Dim fCushion As Single, fATR As Single
        Dim afMovAvgShort() As Single = Nothing, afMovAvgLong() As Single = Nothing
        Dim lRec As Integer
        Dim bActive As Boolean
        Dim afHigh() As Single, afLow() As Single
        Try
            If lEntryRec <= 0 Then Exit Sub
            If mafParamValue(4) <= 0 AndAlso mnUnit = enuPriceUnit.enuPriceUnitATR Then Exit Sub

            If mbUseClosePrice Then
                afHigh = oDP.ArrClose()
                afLow = oDP.ArrClose()
            Else
                afHigh = oDP.ArrHigh()
                afLow = oDP.ArrLow()
            End If

            Select Case mnEntryCalcOption
                Case INSStops.enuEntryCalcOptions.enuOpen
                    fEntryValue = oDP.Open(lEntryRec)
                Case INSStops.enuEntryCalcOptions.enuClose
                    fEntryValue = oDP.Close(lEntryRec - 1)
                Case INSStops.enuEntryCalcOptions.enuHighLow
                    If bLong Then
                        fEntryValue = oDP.Low(lEntryRec - 1)
                    Else
                        fEntryValue = oDP.High(lEntryRec - 1)
                    End If
                Case INSStops.enuEntryCalcOptions.enuEntry
                Case Else
                    Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
            End Select

            GetMovingAvg(oDP, afMovAvgLong, afMovAvgShort)
            ' Only the base average is checked here, although GetCushion also reads the
            ' parameter-0 average.
            If afMovAvgShort Is Nothing Then Exit Sub
            If lEntryRec <= 0 Then Exit Sub

            ' Starts one bar before entry because GetCushion begins from that bar's average.
            For lRec = lEntryRec - 1 To lEndRec
                If afMovAvgShort(lRec) <= -1.0E+38 Or afMovAvgShort(lRec) >= 1.0E+38 Then
                    afMovAvgShort(lRec) = oDP.Close(lRec)
                End If
            Next

            ' GetCushion sets bActive, but the value is not used afterwards.
            fCushion = GetCushion(lEntryRec, lEndRec, afMovAvgShort, afMovAvgLong, fStopLevel, oDP, bLong, bActive)

            ' With an ATR unit, the cushion is divided by the ATR of the bar before entry. For
            ' example, a cushion of 1.5 with ATR 0.75 stores 2. An undefined or non-positive ATR
            ' leaves parameter 3 unchanged.
            If mnUnit = enuPriceUnit.enuPriceUnitATR Then
                fATR = oDP.ATREx(lEntryRec - 1, CInt(mafParamValue(4)))
                If fATR > -1.0E+38 And fATR < 1.0E+38 And fATR > 0 Then
                    mafParamValue(3) = fCushion / fATR
                End If
            ElseIf mnUnit = enuPriceUnit.enuPriceUnitPercent Then
                ' Percent of the entry value: a cushion of 1.5 on an entry of 100 stores 1.5.
                mafParamValue(3) = 100 * fCushion / fEntryValue
            ElseIf mnUnit = enuPriceUnit.enuPriceUnitPip AndAlso oDP.SymbolType = enuSymbolType.enuSymbolTypeForex Then
                ' Pips apply to forex symbols only. With a pip of 0.0001, a cushion of 0.003
                ' stores 30. Non-forex symbols fall through to raw points.
                mafParamValue(3) = fCushion / CSng(oDP.ProfitData.Pip)
            Else
                mafParamValue(3) = fCushion
            End If
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Replays the activation rules to find the average the stop trailed when price reached
    ''' fStopLevel, and returns the distance from that average to the level.
    ''' </summary>
    Private Function GetCushion(ByVal lEntry As Integer, ByVal lEnd As Integer, ByVal afMovShort() As Single, ByVal afMovLong() As Single, ByVal fStopLevel As Single, ByVal oDP As CNSDPBase, ByVal bLong As Boolean, ByRef bActive As Boolean) As Single
        Dim afHigh() As Single, afLow() As Single

        If mbUseClosePrice Then
            afHigh = oDP.ArrClose()
            afLow = oDP.ArrClose()
        Else
            afHigh = oDP.ArrHigh()
            afLow = oDP.ArrLow()
        End If

        ' If the gate never opens, the average of the bar before entry is used.
        bActive = False
        Dim fMovAvg As Single = afMovShort(lEntry - 1)
        Dim lRec As Integer

        For lRec = lEntry To lEnd
            If bLong Then
                If bActive Then
                    fMovAvg = afMovShort(lRec - 1)
                    ' Exits on the first bar where the parameter-0 average is not rising and the
                    ' low touches the level. fMovAvg then holds the prior bar's average, matching
                    ' the one-bar lag in CalculateExit.
                    If afMovLong(lRec) <= afMovLong(lRec - 1) And oDP.Low(lRec) <= fStopLevel Then Exit For
                Else
                    ' The arming test compares the previous bar's high with this bar's average,
                    ' one bar earlier than the test in CalculateExit.
                    If afHigh(lRec - 1) >= afMovShort(lRec) Then
                        bActive = True
                    End If
                End If
            Else
                If bActive Then
                    fMovAvg = afMovShort(lRec - 1)
                    If afMovLong(lRec) >= afMovLong(lRec - 1) And oDP.High(lRec) >= fStopLevel Then Exit For
                Else
                    If afLow(lRec - 1) <= afMovShort(lRec) Then
                        bActive = True
                    End If
                End If
            End If
        Next

        ' Positive when a long stop sits below the average or a short stop above it. For example,
        ' average 105 and a long stop at 103.5 give 1.5.
        Return CSng(IIf(bLong, fMovAvg - fStopLevel, fStopLevel - fMovAvg))
    End Function

    ''' <summary>
    ''' Turns parameter 3 into a price distance in the current unit and places it below fValue for
    ''' longs or above it for shorts, rounded to the tick size.
    ''' </summary>
    Private Function GetStop(ByVal oDP As CNSDPBase, ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByVal fValue As Single, ByVal bLong As Boolean) As Single
        Dim fATR As Single, fCushion As Single

        If mnUnit = enuPriceUnit.enuPriceUnitATR Then
            ' The ATR comes from the bar before lEntryRec, so per-bar calls use the prior bar's
            ' ATR.
            fATR = oDP.ATREx(lEntryRec - 1, CInt(mafParamValue(4)))
            If fATR > -1.0E+38 And fATR < 1.0E+38 And fATR > 0 Then
                fCushion = mafParamValue(3) * fATR
            Else
                ' With an undefined or non-positive ATR, the cushion falls back to 1% of
                ' fEntryValue.
                fCushion = fEntryValue * 0.01F
            End If
        ElseIf mnUnit = enuPriceUnit.enuPriceUnitPercent Then
            fCushion = fEntryValue * mafParamValue(3) / 100
        ElseIf mnUnit = enuPriceUnit.enuPriceUnitPip AndAlso oDP.SymbolType = enuSymbolType.enuSymbolTypeForex Then
            fCushion = mafParamValue(3) * CSng(oDP.ProfitData.Pip)
        Else
            fCushion = mafParamValue(3)
        End If

        ' For example, average 105, cushion 2 ATR and ATR 0.75 give 103.5 for a long and 106.5 for
        ' a short, before tick rounding.
        Return RoundLevel(fValue + CSng(IIf(bLong, -fCushion, fCushion)), oDP.TickSize)
    End Function

    ''' <summary>
    ''' Replays each trade from the signal list and gathers polylines for the averages and the stop.
    ''' Segments before and after the arming bar get different line types. Everything is drawn in
    ''' one call at the end.
    ''' </summary>
    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short)
        Dim sNativeInfo As String = String.Empty
        Dim afHigh() As Single, afLow() As Single, afStop() As Single
        Dim afMovAvgLong() As Single = Nothing, afMovAvgShort() As Single = Nothing
        Dim lEntryRec As Integer, lExitRec As Integer, lTradeIndex As Integer, lSignal As Integer
        Dim fEntryValue As Single, fPrice As Single
        Dim bLong As Boolean, bFound As Boolean
        Dim lActiveRec As Integer, lRec As Integer
        Dim aafLinesX()() As Single = Nothing, aafLinesY()() As Single = Nothing
        Dim alPointCount() As Integer = Nothing
        Dim anLineType() As Short = Nothing
        Dim lLineCount As Integer
        Try
            If oDP.NumRec <= 0 Then Exit Sub
            If mafParamValue(4) <= 0 AndAlso mnUnit = enuPriceUnit.enuPriceUnitATR Then Exit Sub

            If mbUseClosePrice Then
                afHigh = oDP.ArrClose()
                afLow = oDP.ArrClose()
            Else
                afHigh = oDP.ArrHigh()
                afLow = oDP.ArrLow()
            End If

            GetMovingAvg(oDP, afMovAvgLong, afMovAvgShort)
            If afMovAvgShort Is Nothing Or afMovAvgLong Is Nothing Then Exit Sub

            ' Trade iteration starts at index 0 and stops when no trade is found or an entry lies
            ' on record 0.
            bFound = oSignals.GetNextTrade(0, lEntryRec, lExitRec, lTradeIndex, lSignal, fEntryValue, bLong)
            Do While bFound And lEntryRec > 0
                ' A fresh stop array per trade keeps one trade's levels out of the next.
                ReDim afStop(oDP.NumRec - 1)
                lActiveRec = -1

                ' Applies the same Max Bars cap as CalculateExit to the drawn range.
                If mafParamValue(2) > 0 AndAlso lExitRec > lEntryRec + mafParamValue(2) Then lExitRec = lEntryRec + CInt(mafParamValue(2))

                ' Trades ending before either period count are skipped.
                If lExitRec > mafParamValue(1) And lExitRec > mafParamValue(0) Then
                    Select Case mnEntryCalcOption
                        Case INSStops.enuEntryCalcOptions.enuOpen
                            fEntryValue = oDP.Open(lEntryRec)
                        Case INSStops.enuEntryCalcOptions.enuClose
                            fEntryValue = oDP.Close(lEntryRec - 1)
                        Case INSStops.enuEntryCalcOptions.enuHighLow
                            If bLong Then
                                fEntryValue = oDP.Low(lEntryRec - 1)
                            Else
                                fEntryValue = oDP.High(lEntryRec - 1)
                            End If
                        Case INSStops.enuEntryCalcOptions.enuEntry
                        Case Else
                            Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
                    End Select

                    ' Patches undefined averages with closes as CalculateExit does. Here lEntryRec
                    ' moves to the first bar whose average is defined.
                    If afMovAvgShort(lEntryRec - 1) <= -1.0E+38 Or afMovAvgShort(lEntryRec - 1) >= 1.0E+38 Then
                        afMovAvgShort(lEntryRec - 1) = oDP.Close(lEntryRec - 1)
                    End If

                    For lRec = lEntryRec To lExitRec
                        If afMovAvgShort(lRec) > -1.0E+38 And afMovAvgShort(lRec) < 1.0E+38 Then Exit For
                        afMovAvgShort(lRec) = oDP.Close(lRec)
                    Next
                    lEntryRec = lRec

                    ' The stop array is indexed by bar. The initial level uses the entry value and
                    ' the prior bar's average.
                    afStop(lEntryRec) = GetStop(oDP, lEntryRec, fEntryValue, afMovAvgShort(lEntryRec - 1), bLong)

                    For lRec = lEntryRec To lExitRec
                        ' The reference price is the low for longs and the high for shorts, as in
                        ' CalculateExit.
                        fPrice = CSng(IIf(bLong, afLow(lRec), afHigh(lRec)))
                        If lActiveRec >= 0 Then
                            ' Using the previous bar's average reproduces the one-bar lag of
                            ' CalculateExit. Before arming, the stop stays flat at the initial
                            ' level.
                            afStop(lRec) = GetStop(oDP, lRec, fPrice, afMovAvgShort(lRec - 1), bLong)
                        Else
                            afStop(lRec) = GetStop(oDP, lEntryRec, fEntryValue, afMovAvgShort(lEntryRec - 1), bLong)
                        End If
                        ' Only the slope of the parameter-0 average, or the base-class active
                        ' flag, marks the arming bar. The price-reaches-average gate is not
                        ' replayed here.
                        If ((bLong And afMovAvgLong(lRec) <= afMovAvgLong(lRec - 1)) Or (Not bLong And afMovAvgLong(lRec) >= afMovAvgLong(lRec - 1)) Or mbActive) And lActiveRec < 0 Then
                            lActiveRec = lRec
                        End If
                    Next

                    ' When the stop never arms, the whole trade is drawn in the inactive style.
                    If lActiveRec < 0 Then
                        lActiveRec = lExitRec
                    End If

                    ' Line types 0, 1 and 2 follow the order of the display settings in the
                    ' constructor: stop level, inactive, moving average.
                    modStops.PlotPolyLine(lEntryRec, lExitRec, afMovAvgLong, 2, aafLinesX, aafLinesY, alPointCount, anLineType, lLineCount)
                    modStops.PlotPolyLine(lEntryRec, lActiveRec, afMovAvgShort, 1, aafLinesX, aafLinesY, alPointCount, anLineType, lLineCount)
                    modStops.PlotPolyLine(lActiveRec, lExitRec, afMovAvgShort, 0, aafLinesX, aafLinesY, alPointCount, anLineType, lLineCount)
                    modStops.PlotPolyLine(lEntryRec, lActiveRec, afStop, 1, aafLinesX, aafLinesY, alPointCount, anLineType, lLineCount)
                    modStops.PlotPolyLine(lActiveRec, lExitRec, afStop, 0, aafLinesX, aafLinesY, alPointCount, anLineType, lLineCount)
                End If

                ' Continues from the returned trade index. Line arrays keep growing across trades.
                bFound = oSignals.GetNextTrade(lTradeIndex, lEntryRec, lExitRec, lTradeIndex, lSignal, fEntryValue, bLong)
            Loop

            ' Draws every collected line over the full record range with the configured colors,
            ' styles and widths.
            modStops.PlotPriceMultiPolyLine(oPlot, 0, oDP.NumRec - 1, aafLinesX, aafLinesY, alPointCount, anLineType, lLineCount, manLineColor, manLineStyle, manLineWidth)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Only the cushion (index 3) is reported adjustable, the value CalculateParam rewrites.
    ''' </summary>
    Default Public Overrides ReadOnly Property ParamAdjustable(ByVal nParamIndex As Integer) As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return nParamIndex = 3
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Sets ATR as the default unit and enuEntry as the entry option, so the caller's entry price
    ''' is used unchanged.
    ''' </summary>
    Sub New()
        MyBase.New()
        MyBase.InitializeStop(True, True, enuPriceUnit.enuPriceUnitATR, True, True, True, INSStops.enuEntryCalcOptions.enuEntry, False)
        MyBase.InitializeDescription("Two Moving Average Stop", "2MA", "Exits when the close crosses the second of two moving averages less a cushion.")
        ' Three display entries, whose positions are the line types Plot passes.
        MyBase.InitializeDisplaySettings(3, New String() {"Stop Level", "Inactive", "Moving Average"}, New System.Drawing.Color() {System.Drawing.Color.Red, System.Drawing.Color.DarkGray, System.Drawing.Color.Blue}, New enuLineStyle() {enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleDot, enuLineStyle.enuLineStyleSolid}, New Short() {1, 1, 1})
        ' Parameter defaults are 10 and 30 periods, no bar cap (0 disables it), a zero cushion,
        ' and a 14-period ATR.
        MyBase.InitializeParameters(5, New String() {"Fast Periods", "Slow Periods", "Max Bars", "Cushion", "ATR Periods"}, New enuParamType() {enuParamType.enuParamTypePeriod, enuParamType.enuParamTypePeriod, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypePeriod}, New Single() {10, 30, 0, 0, 14})
    End Sub


End Class
