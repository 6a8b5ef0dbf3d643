' Implements a break-even exit: after price moves a threshold distance in the trade's favour, a
' stop placed at another distance from the entry becomes live, and the trade exits on the first
' later bar that crosses that stop. GetStop turns parameters 0 and 1 into absolute price levels in
' the selected unit, and both CalculateExit and Plot rely on it. CalculateParam and
' CalculateThreshold run the conversion in reverse, from a price level back into parameter 1 or 0.
' All methods read the shared fields mafParamValue, mnUnit, mbUseClosePrice, mbActive and
' mnEntryCalcOption, which are not declared in this class.
Option Strict On
Option Explicit On

Imports EldeLin
Imports EldeLin.modLocalize
Imports System.Xml.Serialization
Imports System.Drawing

Public Class CStopsNSP_BreakEven
    Inherits CStopBase 'Need this to inherit from the base class - this class requires all methods in base-class

    Public Sub New()

        Dim s As String = TL("Signals an exit when price moves to the gain side a specified threshold, and then retraces to a specified stop level relative to the entry price.")


        ' The stop is registered with ATR as the price unit and enuEntry as the entry calculation
        ' option.
        InitializeStop(False, True, enuPriceUnit.enuPriceUnitATR, True, True, True, INSStops.enuEntryCalcOptions.enuEntry, True)
        InitializeDescription("NSP Break even stop", "NSP Break even stop", s, "NSPBE") ' This name will be shown in strategy properties - stops tab.  Dont use these reserved words/characters in the short name: [;,\|]

        'Initialize UI
        InitializeDisplaySettings(2, Nothing, {Color.Purple, Color.DarkGray}, {enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleDashDot}, Nothing, modStops.gofrmPictures.picBreakEven.Image)

        ' Parameter order fixes the indices used everywhere below: 0 threshold, 1 stop level, 2
        ' ATR periods, 3 time limit in bars.
        Dim lblParams() As String = {"Threshold", "Stop Level", "ATR Periods", "Time Limit"}
        Dim eParamTypes() As enuParamType = {enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger}


        ' The default time limit of 0 means no limit, because CalculateExit and Plot only cap the
        ' trade when parameter 3 is above zero.
        InitializeParameters(4, lblParams, eParamTypes, New Single() {2.0F, 1.0F, 14.0F, 0.0F}) 'Default values

        InitializeParameterDisplaySettings(New Single() {1.0F, 0.5F, 6.0F, 0.0F}, New Single() {3.0F, 1.5F, 22.0F, 10.0F}, New Boolean() {True, True, False, False}, Nothing, Nothing, Nothing)

        'Optimization parameters
        InitializeOptimization(New Single() {1.0F, 0.5F, 6.0F, 0.0F}, New Single() {3.0F, 1.5F, 22.0F, 10.0F}, New Single() {0.5F, 0.25F, 4.0F, 1.0F}, New Boolean() {True, True, True, False})

    End Sub

    ''' <summary>
    ''' Builds the text from parameters 0 and 1 in the current unit. An unknown unit trips the
    ''' assertion in debug builds and returns Nothing.
    ''' </summary>
    Public Overrides ReadOnly Property Summary() As String
        Get
            Select Case mnUnit
                Case enuPriceUnit.enuPriceUnitATR
                    Return "Break even stop with a threshold of " & mafParamValue(0).ToString & " ATR, and a stop of " & mafParamValue(1).ToString & " ATR."
                Case enuPriceUnit.enuPriceUnitPercent
                    Return "Break even stop with a threshold of " & mafParamValue(0).ToString & " percent, and a stop of " & mafParamValue(1).ToString & " percent."
                Case enuPriceUnit.enuPriceUnitPoints
                    Return "Break even stop with a threshold of " & mafParamValue(0).ToString & " points, and a stop of " & mafParamValue(1).ToString & " points."
                Case enuPriceUnit.enuPriceUnitPip
                    Return "Break even stop with a threshold of " & mafParamValue(0).ToString & " PIP, and a stop of " & mafParamValue(1).ToString & " PIP."
                Case Else
                    Debug.Assert(False, "")
            End Select
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Scans bars after the entry, first waiting for activation and then for a stop hit. tExitInfo
    ''' is both input (nExitBar is the current exit bar) and output. If nothing triggers, nExitBar
    ''' stays as it was.
    ''' </summary>
    Public Overrides Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByRef tExitInfo As INSStops.TypeExitInfo)
        ' Besides rejecting missing entries, this guard keeps lEntryRec - 1 a valid index for the
        ' enuClose and enuHighLow options below.
        If lEntryRec <= 0 Then Return
        ' With ATR units, a period of zero or less cannot produce an ATR, so the method leaves
        ' tExitInfo untouched.
        If mafParamValue(2) <= 0.0F And mnUnit = enuPriceUnit.enuPriceUnitATR Then Return

        ' When mbActive is set, the stop is live from the first bar after entry, with no threshold
        ' crossing needed.
        tExitInfo.bActive = mbActive

        Dim lEndRec As Integer
        ' Time limit caps the scan. For example, entry 100, limit 5 and nExitBar 120 scan to bar
        ' 105, while nExitBar 103 keeps 103.
        If mafParamValue(3) > 0 Then
            If lEntryRec + mafParamValue(3) < tExitInfo.nExitBar Then
                lEndRec = lEntryRec + CInt(mafParamValue(3))
            Else
                lEndRec = tExitInfo.nExitBar
            End If
        Else
            lEndRec = tExitInfo.nExitBar
        End If

        Dim arClose, arLow, arHigh, arOpen As Single()
        ' With bCloseThruStop, the stop test compares closes only; otherwise the long stop is
        ' tested against lows and the short stop against highs.
        If bCloseThruStop Then
            arHigh = oDP.ArrClose : arLow = oDP.ArrClose
        Else
            arHigh = oDP.ArrHigh : arLow = oDP.ArrLow
        End If

        ' Without mbUseClosePrice, arClose holds highs and arOpen holds lows, so a long activates
        ' on a high reaching the threshold and a short on a low reaching it.
        If mbUseClosePrice Then
            arClose = oDP.ArrClose : arOpen = oDP.ArrClose
        Else
            arClose = oDP.ArrHigh : arOpen = oDP.ArrLow
        End If

        ' Sets the reference price both levels are measured from: the fill price, the entry bar's
        ' open, the previous bar's close, or the previous bar's low (long) or high (short).
        Select Case mnEntryCalcOption
            Case INSStops.enuEntryCalcOptions.enuEntry
                'do nothing 
            Case INSStops.enuEntryCalcOptions.enuOpen
                fEntryValue = oDP.Open(lEntryRec)
            Case INSStops.enuEntryCalcOptions.enuClose
                fEntryValue = oDP.Close(lEntryRec - 1)
            Case INSStops.enuEntryCalcOptions.enuHighLow
                If bLong Then fEntryValue = oDP.Low(lEntryRec - 1) Else fEntryValue = oDP.High(lEntryRec - 1)
            Case Else
                Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
        End Select

        ' GetStop writes the threshold price through its ByRef argument and returns the stop
        ' price. The next loss level equals the current one because this stop never trails.
        tExitInfo.fCurrentLossLevel = GetStop(oDP, oIndicators, bLong, lEntryRec, fEntryValue, tExitInfo.fThreshold)
        tExitInfo.fNextLossLevel = tExitInfo.fCurrentLossLevel

        If bLong Then
            ' On the bar where activation happens, the stop is not tested; the earliest exit is
            ' the following bar. Example: long entry 100, threshold 102, stop 101. A bar closing
            ' at 102.5 activates, and a next bar with low 100.8 exits there.
            For lRec As Integer = lEntryRec + 1 To lEndRec
                If tExitInfo.bActive Then
                    'Check for stop
                    If arLow(lRec) <= tExitInfo.fCurrentLossLevel Then
                        tExitInfo.nExitBar = lRec
                        tExitInfo.nSigExit = enuStops.enuStopBreakEven
                        Exit Sub
                    End If
                ElseIf Not tExitInfo.bActive Then
                    'Check for activation 
                    tExitInfo.bActive = (arClose(lRec) >= tExitInfo.fThreshold)
                    If tExitInfo.bActive Then tExitInfo.nActiveBar = lRec
                End If
            Next
        Else 'Short exits here
            ' Mirror of the long loop: activation when arOpen falls to the threshold, exit when
            ' arHigh rises to the stop.
            For lRec As Integer = lEntryRec + 1 To lEndRec
                If tExitInfo.bActive Then
                    'Check for stop
                    If arHigh(lRec) >= tExitInfo.fCurrentLossLevel Then
                        tExitInfo.nExitBar = lRec
                        tExitInfo.nSigExit = enuStops.enuStopBreakEven
                        Exit Sub
                    End If
                ElseIf Not tExitInfo.bActive Then
                    'Check for activation 
                    tExitInfo.bActive = (arOpen(lRec) <= tExitInfo.fThreshold)
                    If tExitInfo.bActive Then tExitInfo.nActiveBar = lRec
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Reverse of GetStop for the stop level: from a stop price, writes parameter 1 in the current
    ''' unit. Example, percent unit, long entry 50, stop 50.5: diff 0.5 gives 1.0.
    ''' </summary>
    Public Overrides Sub CalculateParam(ByVal fEntryValue As Single, ByRef fStopLevel As Single, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal lEndRec As Integer, ByVal bLong As Boolean)
        ' A stop price of zero or less is treated as absent and changes nothing.
        If lEntryRec <= 0 OrElse fStopLevel <= 0 Then Return
        If mafParamValue(2) <= 0.0F And mnUnit = enuPriceUnit.enuPriceUnitATR Then Return


        Select Case mnEntryCalcOption
            Case INSStops.enuEntryCalcOptions.enuEntry
                'do nothing 
            Case INSStops.enuEntryCalcOptions.enuOpen
                fEntryValue = oDP.Open(lEntryRec)
            Case INSStops.enuEntryCalcOptions.enuClose
                fEntryValue = oDP.Close(lEntryRec - 1)
            Case INSStops.enuEntryCalcOptions.enuHighLow
                If bLong Then fEntryValue = oDP.Low(lEntryRec - 1) Else fEntryValue = oDP.High(lEntryRec - 1)
            Case Else
                Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
        End Select

        Dim fDiff As Single
        ' Distance is positive when the stop lies on the gain side of the entry: above for longs,
        ' below for shorts.
        If bLong Then
            fDiff = fStopLevel - fEntryValue
        Else
            fDiff = fEntryValue - fStopLevel
        End If

        ' If the ATR is out of range or not positive, parameter 1 keeps its old value. This
        ' differs from GetStop, which falls back to fixed percentages instead.
        If mnUnit = enuPriceUnit.enuPriceUnitATR Then
            Dim fATR As Single = oDP.ATREx(lEntryRec, CInt(mafParamValue(2)))
            If fATR > CSng(-10 ^ 38) And fATR < CSng(10 ^ 38) And fATR > 0 Then mafParamValue(1) = fDiff / fATR
        ElseIf mnUnit = enuPriceUnit.enuPriceUnitPercent Then
            mafParamValue(1) = 100.0F * fDiff / fEntryValue
        ElseIf mnUnit = enuPriceUnit.enuPriceUnitPip AndAlso oDP.SymbolType = enuSymbolType.enuSymbolTypeForex Then
            mafParamValue(1) = fDiff / CSng(oDP.ProfitData.Pip)
        Else
            mafParamValue(1) = fDiff
        End If

    End Sub

    ''' <summary>
    ''' Same reverse conversion as CalculateParam, but it writes the threshold, parameter 0.
    ''' Example, ATR unit, short entry 80, level 77, ATR 2: diff 3 gives 1.5.
    ''' </summary>
    Public Overrides Sub CalculateThreshold(ByVal fEntryValue As Single, ByRef fStopLevel As Single, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal lEndRec As Integer, ByVal bLong As Boolean) 'Calculate optimal parameter, and insert it into mafParamValue(nThresholdParamIndex)
        If lEntryRec <= 0 OrElse fStopLevel <= 0 Then Return
        If mafParamValue(2) <= 0.0F And mnUnit = enuPriceUnit.enuPriceUnitATR Then Return

        Select Case mnEntryCalcOption
            Case INSStops.enuEntryCalcOptions.enuEntry
                'do nothing 
            Case INSStops.enuEntryCalcOptions.enuOpen
                fEntryValue = oDP.Open(lEntryRec)
            Case INSStops.enuEntryCalcOptions.enuClose
                fEntryValue = oDP.Close(lEntryRec - 1)
            Case INSStops.enuEntryCalcOptions.enuHighLow
                If bLong Then fEntryValue = oDP.Low(lEntryRec - 1) Else fEntryValue = oDP.High(lEntryRec - 1)
            Case Else
                Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
        End Select

        ' IIf evaluates both expressions, which is harmless here since both are plain arithmetic.
        Dim fDiff As Single = CSng(IIf(bLong, fStopLevel - fEntryValue, fEntryValue - fStopLevel))

        If mnUnit = enuPriceUnit.enuPriceUnitATR Then
            Dim fATR As Single = oDP.ATREx(lEntryRec, CInt(mafParamValue(2)))

            If fATR > CSng(-10 ^ 38) And fATR < CSng(10 ^ 38) And fATR > 0 Then mafParamValue(0) = fDiff / fATR
        ElseIf mnUnit = enuPriceUnit.enuPriceUnitPercent Then
            mafParamValue(0) = 100.0F * fDiff / fEntryValue
        ElseIf mnUnit = enuPriceUnit.enuPriceUnitPip AndAlso oDP.SymbolType = enuSymbolType.enuSymbolTypeForex Then
            mafParamValue(0) = fDiff / CSng(oDP.ProfitData.Pip)
        Else
            mafParamValue(0) = fDiff
        End If
    End Sub

    ''' <summary>
    ''' Returns the stop price and passes the threshold price back through fThresHold. Both are the
    ''' entry plus the distance for longs and minus it for shorts. Example, percent unit, entry 200,
    ''' parameters 2 and 1: long gives threshold 204 and stop 202, short gives 196 and 198.
    ''' </summary>
    Private Function GetStop(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal bLong As Boolean, ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByRef fThresHold As Single) As Single

        Dim fATR As Single, fStopLoss As Single

        If mnUnit = enuPriceUnit.enuPriceUnitATR Then
            fATR = oDP.ATREx(lEntryRec, CInt(mafParamValue(2)))
            ' Values at or beyond ±1e38 are treated as invalid ATR readings. In that case fixed
            ' fallbacks apply: 2% of entry for the threshold and 1% for the stop, as the default
            ' parameters give in percent units.
            If (fATR > CSng(-10 ^ 38) And fATR < CSng(10 ^ 38)) And fATR > 0 Then
                fThresHold = mafParamValue(0) * fATR
                fStopLoss = mafParamValue(1) * fATR
            Else
                fThresHold = fEntryValue * 0.02F
                fStopLoss = fEntryValue * 0.01F
            End If
        ElseIf mnUnit = enuPriceUnit.enuPriceUnitPercent Then
            fThresHold = fEntryValue * mafParamValue(0) / 100.0F
            fStopLoss = fEntryValue * mafParamValue(1) / 100.0F
        ElseIf mnUnit = enuPriceUnit.enuPriceUnitPip AndAlso oDP.SymbolType = enuSymbolType.enuSymbolTypeForex Then
            fThresHold = mafParamValue(0) * CSng(oDP.ProfitData.Pip)
            fStopLoss = mafParamValue(1) * CSng(oDP.ProfitData.Pip)
        Else
            fThresHold = mafParamValue(0)
            fStopLoss = mafParamValue(1)
        End If


        ' Both levels are snapped with RoundLevel to the symbol's tick size, so they can differ
        ' slightly from the unrounded distance that CalculateParam and CalculateThreshold invert.
        fThresHold = RoundLevel(fEntryValue + CSng(IIf(bLong, fThresHold, -fThresHold)), oDP.TickSize)

        Return RoundLevel(fEntryValue + CSng(IIf(bLong, fStopLoss, -fStopLoss)), oDP.TickSize)
    End Function

    ''' <summary>
    ''' Walks the trades from oSignals and collects line segments for each one, then draws them all
    ''' in one call. The exit bar comes from the signals, capped by the time limit; this method does
    ''' not search for the stop hit itself.
    ''' </summary>
    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short)
        If oDP.NumRec <= 0 Then Return
        If mafParamValue(2) <= 0.0F And mnUnit = enuPriceUnit.enuPriceUnitATR Then Return


        Dim arClose, arOpen As Single()


        If mbUseClosePrice Then
            arClose = oDP.ArrClose : arOpen = oDP.ArrClose
        Else
            arClose = oDP.ArrHigh : arOpen = oDP.ArrLow
        End If

        ' These arrays and lNumLine are passed to every PlotLine call for every trade and are
        ' drawn together at the end.
        Dim anXCoord()() As Single = Nothing, anYCoord()() As Single = Nothing, anNumInXArray() As Integer = Nothing, abLineUseYOffset() As Short = Nothing
        Dim lNumLine As Integer = 0


        Dim bValid As Boolean, bLongTrade As Boolean, lEntryRec As Integer, lExitRec As Integer, lNextStartRec As Integer, lBarsInTrade As Integer, fEntryPrice As Single
        bValid = oSignals.GetNextTrade(0, lEntryRec, lExitRec, lNextStartRec, lBarsInTrade, fEntryPrice, bLongTrade)
        ' Stops at the last trade, or at an entry of zero or less, which also keeps lEntryRec - 1
        ' valid below.
        Do Until bValid = False OrElse lEntryRec <= 0
            If mafParamValue(3) > 0 AndAlso lExitRec > lEntryRec + mafParamValue(3) Then
                lExitRec = lEntryRec + CInt(mafParamValue(3))
            End If

            Select Case mnEntryCalcOption
                Case INSStops.enuEntryCalcOptions.enuEntry
                    'do nothing 
                Case INSStops.enuEntryCalcOptions.enuOpen
                    fEntryPrice = oDP.Open(lEntryRec)
                Case INSStops.enuEntryCalcOptions.enuClose
                    fEntryPrice = oDP.Close(lEntryRec - 1)
                Case INSStops.enuEntryCalcOptions.enuHighLow
                    If bLongTrade Then fEntryPrice = oDP.Low(lEntryRec - 1) Else fEntryPrice = oDP.High(lEntryRec - 1)
                Case Else
                    Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
            End Select


            Dim fStop As Single
            Dim fThresHold As Single
            fStop = GetStop(oDP, oIndicators, bLongTrade, lEntryRec, fEntryPrice, fThresHold)

            ' If the threshold is never reached, lNext stays at the exit bar, so the threshold and
            ' stop lines span the whole trade and the final segment has zero length.
            Dim lNext As Integer = lExitRec
            For lRec As Integer = lEntryRec + 1 To lExitRec
                'Get  the first bar... to check where the stop started
                If (bLongTrade And arClose(lRec) >= fThresHold) Or (Not bLongTrade And arOpen(lRec) <= fThresHold) Or mbActive Then
                    lNext = lRec
                    Exit For
                End If
            Next


            ' The vertical marker at the entry bar spans the lowest to the highest of the
            ' entry-bar price, threshold and stop. Example: long, close 100, threshold 102, stop
            ' 101 draws from 100 to 102.
            Dim fLow As Single = CSng(IIf(bLongTrade, arClose(lEntryRec), arOpen(lEntryRec)))
            fLow = CSng(IIf(fLow < fThresHold, fLow, fThresHold))
            fLow = CSng(IIf(fLow < fStop, fLow, fStop))

            'Set stop range
            Dim fHigh As Single = CSng(IIf(bLongTrade, arClose(lEntryRec), arOpen(lEntryRec)))
            fHigh = CSng(IIf(fHigh > fThresHold, fHigh, fThresHold))
            fHigh = CSng(IIf(fHigh > fStop, fHigh, fStop))

            modStops.PlotLine(lEntryRec, fLow, lEntryRec, fHigh, 1, anXCoord, anYCoord, anNumInXArray, abLineUseYOffset, lNumLine)

            'Set up a segment of the threshold line
            modStops.PlotLine(lEntryRec, fThresHold, lNext, fThresHold, 1, anXCoord, anYCoord, anNumInXArray, abLineUseYOffset, lNumLine)
            'Set up a segment of the stop line
            modStops.PlotLine(lEntryRec, fStop, lNext, fStop, 1, anXCoord, anYCoord, anNumInXArray, abLineUseYOffset, lNumLine)

            'Set up smooth transition from the TP line to the exit line.
            modStops.PlotLine(lNext, fStop, lExitRec, fStop, 0, anXCoord, anYCoord, anNumInXArray, abLineUseYOffset, lNumLine)

            ' lNextStartRec, returned by the previous call, is the starting point for finding the
            ' next trade.
            bValid = oSignals.GetNextTrade(lNextStartRec, lEntryRec, lExitRec, lNextStartRec, lBarsInTrade, fEntryPrice, bLongTrade)
        Loop
        modStops.PlotPriceMultiLine(oPlot, 0, oDP.NumRec - 1, anXCoord, anYCoord, anNumInXArray, abLineUseYOffset, lNumLine, manLineColor, manLineStyle, manLineWidth)
    End Sub

    ''' <summary>
    ''' Only parameter 1, the stop level, reports as adjustable. Any other index reaches End Get
    ''' without a Return and yields the Boolean default, False.
    ''' </summary>
    Default Public Overrides ReadOnly Property ParamAdjustable(ByVal nParamIndex As Integer) As Boolean
        Get
            If nParamIndex = 1 Then
                Return True
            End If
        End Get
    End Property


End Class
