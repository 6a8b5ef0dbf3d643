' Defines a stop that exits a trade at a fixed loss level on the far side of the entry from a
' pivot-based profit target, sized as a ratio of the entry-to-target distance, and the library
' class that carries the library ID and name. CalculateExit and Plot follow the same chain: adjust
' the entry value per the entry calculation option, turn the target method and number into a
' target factor, and get per-bar targets from modPivotTarget.CalculatePivotTarget. They then apply
' the ratio, or fall back to modStops.GetContingencyLevel when the target is unusable.
' CalculateExit scans bars for the first breach of that level, while Plot draws the level once for
' each trade that the signals object reports.
Imports System.Drawing
Imports EldeLin

Public Class CStopRatioLoss
    Inherits CStopBase

    Public Sub New()
        '********************************************************************************************
        '   Be sure to list all parameter arrays in the same order that you will use to call InitializeParameters()
        '********************************************************************************************

        Dim sDescription As String = "Signals an exit when price moves to the loss side of a fixed stop level that is" & _
                                " determined as a ratio of the predicted pivot profit target."
        ' Index 0 (red) is the stop level line that Plot draws through manLineColor(0),
        ' LineStyle(0) and LineWidth(0); index 1 is the gray pivots line.
        Dim asDisplayNames() As String = {"Stop Level", "Pivots"}
        Dim acolDefaults() As Color = {Color.Red, Color.Gray}
        Dim aenuLineStyles() As enuLineStyle = {enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid}
        Dim anWidths() As Int16 = {1, 1}

        ' The position in this array is the index passed to ParameterValue below: 1 must be
        ' positive or both CalculateExit and Plot return early, 4 and 5 choose the target factor,
        ' 6 is the ratio, 7 is the contingency level and 8 is the custom level used when the
        ' target method is 0.
        Dim asParamNames() As String = {"Pivot Sensitivity", "ATR Periods", "Cycles", "All Cycles", "Target Method", "Target Number", "Ratio", "Contingency Level", "Custom Level"}
        Dim aenuParamTypes() As enuParamType = {enuParamType.enuParamTypeFloat, enuParamType.enuParamTypePeriod, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeBoolean, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeFloat}

        ' These parallel arrays each hold nine entries, one per parameter name, so adding or
        ' reordering a parameter means editing every array in step.
        Dim afParamStarts() As Single = {1, 14, 5, 1, 1, 1, 2, 3, 0}
        Dim afParamSteps() As Single = {1, 2, 1, 0, 1, 1, 0, 3, 0}
        Dim afParamStops() As Single = {5, 100, 10, 1, 3, 3, 5, 6, 0}
        Dim afParamDefaults() As Single = {1, 1, 1, 1, 1, 1, 0.1, 0.5, 0}
        Dim abOptomized() As Boolean = {False, False, False, False, False, False, False, False, False}
        Dim afDisplayStarts() As Single = {0, 2, 1, 0, 1, 1, 0, 3, 0}
        Dim afDisplayStops() As Single = {5, 100, 10, 1, 3, 3, 5, 6, 0}
        ' Only Contingency Level is displayed, and every abOptomized entry is False, so no
        ' parameter is optimized.
        Dim abDisplayed() As Boolean = {False, False, False, False, False, False, False, True, False}

        Call InitializeStop(False, True, enuPriceUnit.enuPriceUnitPercent, False, True, False, _
                    INSStops.enuEntryCalcOptions.enuEntry, False)
        Call InitializeDescription("Ratio Loss Stop", "Ratio Loss Stop", sDescription, "RLS")
        Call InitializeDisplaySettings(asDisplayNames.Length, asDisplayNames, acolDefaults, aenuLineStyles, anWidths)
        Call InitializeParameters(asParamNames.Length, asParamNames, aenuParamTypes, afParamStarts)
        Call InitializeParameterDisplaySettings(afDisplayStarts, afDisplayStops, abDisplayed)
        Call InitializeOptimization(afParamSteps, afParamStops, afParamDefaults, abOptomized)
    End Sub

    ''' <summary>
    ''' Narrows tExitInfo.nExitBar to the first bar, from the entry on, whose price reaches the loss
    ''' level. The incoming nExitBar is the inclusive upper bound of that scan, and if no bar
    ''' breaches the level it keeps its value while both loss levels are still set.
    ''' </summary>
    Public Overrides Sub CalculateExit(ByVal bLong As Boolean, _
                            ByVal oDP As CNSDPBase, _
                            ByVal oIndicators As CIndicatorLibBase, _
                            ByVal lEntryRec As Int32, _
                            ByVal fEntryValue As Single, _
                            ByVal bCloseThruStop As Boolean, _
                            ByVal anLongAdvisor() As Int16, _
                            ByVal anShortAdvisor() As Int16, _
                            ByRef tExitInfo As INSStops.TypeExitInfo)

        ' The entry must be at least record 1 because the close and high/low options read the bar
        ' before it, and it must be below NumRec so fTarget(lEntryRec) and the price arrays are in
        ' range.
        If lEntryRec <= 0 Then Return
        If lEntryRec >= oDP.NumRec Then Return

        If ParameterValue(1) <= 0 Then Return    '   no target to calculate from
        Dim fRatio As Single = ParameterValue(6)
        Dim fStopLevel As Single

        ' enuEntry keeps the fill price passed in; the other options replace it with the entry
        ' bar's open, the prior close, or the prior low for longs and prior high for shorts.
        Select Case mnEntryCalcOption
            Case INSStops.enuEntryCalcOptions.enuEntry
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
            Case Else
                Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
        End Select

        ' A method outside 0 to 3 leaves fTargetFactor at 0. Worked values: method 1 with target
        ' number 3 gives 0.26 + 0.36 = 0.62; method 2 with number 2 gives 0.16 + 0.34 = 0.50;
        ' method 3 with number 1 gives 1; method 0 with a custom level of 50 gives 0.5.
        Dim nPredictMethod As Int32 = ParameterValue(4)
        Dim fTargetFactor As Single
        If nPredictMethod = 0 Then
            fTargetFactor = ParameterValue(8) / 100
        ElseIf nPredictMethod = 1 Then
            fTargetFactor = 0.26 + (0.12 * ParameterValue(5))    'fib ranges from 0.38 for 1 to .871 for 5
        ElseIf nPredictMethod = 2 Then
            fTargetFactor = 0.16 + (0.17 * ParameterValue(5))        'root ranges from 0.33 for 1 to .98 for 5
        ElseIf nPredictMethod = 3 Then
            fTargetFactor = CSng(IIf(ParameterValue(5) = 1, 1, 1.14 + (0.12 * ParameterValue(5)))) ' fibs ranges from 1.14, 1.24, 1.37, 1.51 for 2,3,4,5
        End If

        ' bActive is set before the target is calculated, so it stays True even when
        ' CalculatePivotTarget fails and the method returns.
        tExitInfo.bActive = True
        Dim nn As Int32
        Dim fTarget() As Single
        Dim afStopLevel() As Single
        Dim bStopBeforeCurTarget As Boolean

        '   Get the Profit Target
        If Not modPivotTarget.CalculatePivotTarget(ParameterValue(0), CInt(ParameterValue(1)), _
                                    CInt(ParameterValue(2)), ParameterValue(3) <> 0, _
                                    100 * fTargetFactor, oDP, Not bLong, fTarget, afStopLevel) Then Return

        ' The target at the entry bar, rounded to the tick size, counts only when it is positive
        ' and on the profit side of the entry: above it for longs, below it for shorts.
        fStopLevel = CStopBase.RoundLevel(fTarget(lEntryRec), oDP.TickSize)
        If bLong Then
            bStopBeforeCurTarget = fStopLevel > 0 AndAlso fStopLevel > fEntryValue
        Else
            bStopBeforeCurTarget = fStopLevel > 0 AndAlso fStopLevel < fEntryValue
        End If

        If bStopBeforeCurTarget Then
            ' This is the entry minus ratio times the distance to the target. A long entry of 100
            ' with a target of 110 and a ratio of 0.5 gives 1.5 * 100 - 0.5 * 110 = 95; a short at
            ' 100 with a target of 90 gives 150 - 45 = 105.
            tExitInfo.fCurrentLossLevel = CStopBase.RoundLevel(((fRatio + 1) * fEntryValue - (fRatio * fStopLevel)), oDP.TickSize)
        Else
            ' Without a usable target, the level comes from the contingency parameter, with
            ' parameter 1 passed as the period count.
            tExitInfo.fCurrentLossLevel = modStops.GetContingencyLevel(lEntryRec, bLong, mnUnit, _
                                    ParameterValue(7), fEntryValue, CInt(ParameterValue(1)), True, oDP)
        End If
        ' The level is fixed for the whole trade, so the next level equals the current one.
        tExitInfo.fNextLossLevel = tExitInfo.fCurrentLossLevel

        Dim afClose() As Single
        Dim afPriceData() As Single 'Array to check prices breaking pivot line

        If bLong Then
            ' When mbUseClosePrice is False a long compares bar lows, so an intrabar touch exits;
            ' otherwise only closes count.
            If mbUseClosePrice Then afClose = oDP.ArrClose() Else afClose = oDP.ArrLow()
            'Since we don't have an actual signal that exits the trade we need to find the
            '   first day price closes below the loss level looking from the entry
            For nn = lEntryRec To tExitInfo.nExitBar
                ' The test is inclusive and starts at the entry bar itself; the first match sets
                ' the exit and ends the method.
                If afClose(nn) <= tExitInfo.fCurrentLossLevel Then
                    tExitInfo.nExitBar = nn
                    tExitInfo.nSigExit = enuStops.enuStopFixedLoss
                    Return
                End If
            Next
        Else
            If mbUseClosePrice Then
                afPriceData = oDP.ArrClose()
            Else
                afPriceData = oDP.ArrHigh()
            End If
            'Since we don't have an actual signal that exits the trade we need to find the
            '   first day price closes above the loss level looking from the entry
            For nn = lEntryRec To tExitInfo.nExitBar
                ' Mirrors the long scan, using highs or closes and an inclusive test at or above
                ' the level.
                If afPriceData(nn) >= tExitInfo.fCurrentLossLevel Then
                    tExitInfo.nExitBar = nn
                    tExitInfo.nSigExit = enuStops.enuStopFixedLoss
                    Return
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Both target arrays are built once for all bars, because each trade found below may be long
    ''' or short and reads its own array at its entry record.
    ''' </summary>
    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, _
                        ByVal oSignals As CSignalsBase, _
                        ByVal oIndicators As CIndicatorLibBase, _
                        ByVal oPlot As CSystemPlotBase, _
                        ByVal anLongAdvisor() As Int16, _
                        ByVal anShortAdvisor() As Int16)

        Dim fRatio As Single = ParameterValue(6)
        Dim fStopLevel As Single
        Dim bStopBeforeCurTarget As Boolean

        If oDP.NumRec <= 0 Then Return

        If ParameterValue(1) <= 0 Then Return    '   no target to calculate from

        Dim nPredictMethod As Int32 = ParameterValue(4)
        Dim fTargetFactor As Single
        If nPredictMethod = 0 Then
            fTargetFactor = ParameterValue(8) / 100
        ElseIf nPredictMethod = 1 Then
            fTargetFactor = 0.26 + (0.12 * ParameterValue(5))    'fib ranges from 0.38 for 1 to .871 for 5
        ElseIf nPredictMethod = 2 Then
            fTargetFactor = 0.16 + (0.17 * ParameterValue(5))        'root ranges from 0.33 for 1 to .98 for 5
        ElseIf nPredictMethod = 3 Then
            fTargetFactor = CSng(IIf(ParameterValue(5) = 1, 1, 1.14 + (0.12 * ParameterValue(5)))) ' fibs ranges from 1.14, 1.24, 1.37, 1.51 for 2,3,4,5
        End If

        ' Both arrays are filled by the CalculatePivotTarget calls below; Nothing in the last
        ' argument skips the stop level array, which Plot does not need.
        Dim fTargetTrailLong As Single() = Nothing
        Dim fTargetTrailShort As Single() = Nothing

        '   Get the Profit Target
        If Not modPivotTarget.CalculatePivotTarget(ParameterValue(0), CInt(ParameterValue(1)), _
                                    CInt(ParameterValue(2)), ParameterValue(3) <> 0, _
                                    100 * fTargetFactor, oDP, False, fTargetTrailLong, Nothing) Then Return

        '   Get the Profit Target
        If Not modPivotTarget.CalculatePivotTarget(ParameterValue(0), CInt(ParameterValue(1)), _
                                    CInt(ParameterValue(2)), ParameterValue(3) <> 0, _
                                    100 * fTargetFactor, oDP, True, fTargetTrailShort, Nothing) Then Return

        Dim afHighPrice() As Single
        Dim afLowPrice() As Single
        If mbUseClosePrice Then
            afHighPrice = oDP.ArrClose()
            afLowPrice = oDP.ArrClose()
        Else
            afHighPrice = oDP.ArrHigh()
            afLowPrice = oDP.ArrLow()
        End If

        Dim bLong As Boolean
        Dim fEntryValue As Single
        Dim fTrailingStopLevel As Single
        Dim lEntryRec As Int32
        Dim lEntryIndex As Int32
        Dim lEntrySigRec As Int32
        Dim lEntrySigIndex As Int32
        Dim bFound As Boolean

        bFound = oSignals.GetNextTrade(0, lEntryRec, lEntryIndex, lEntrySigRec, lEntrySigIndex, fEntryValue, bLong)
        ' An entry at record 0 is skipped, since it has no prior bar.
        If bFound AndAlso lEntryRec = 0 Then bFound = oSignals.GetNextTrade(lEntryIndex, lEntryRec, lEntryIndex, lEntrySigRec, lEntrySigIndex, fEntryValue, bLong)

        ' Each trade gets the same entry adjustment, target check and ratio or contingency level
        ' as in CalculateExit.
        Do While bFound
            Select Case mnEntryCalcOption
                Case INSStops.enuEntryCalcOptions.enuEntry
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
                Case Else
                    Debug.Assert(False, "Invalid entry calculation option in Plot!")
            End Select
            If bLong Then
                fStopLevel = CStopBase.RoundLevel(fTargetTrailLong(lEntryRec), oDP.TickSize)
                bStopBeforeCurTarget = fStopLevel > 0 AndAlso fStopLevel > fEntryValue
            Else
                fStopLevel = CStopBase.RoundLevel(fTargetTrailShort(lEntryRec), oDP.TickSize)
                bStopBeforeCurTarget = fStopLevel > 0 AndAlso fStopLevel < fEntryValue
            End If

            If bStopBeforeCurTarget Then
                fTrailingStopLevel = CStopBase.RoundLevel(((fRatio + 1) * fEntryValue - (fRatio * fStopLevel)), oDP.TickSize)
            Else
                fTrailingStopLevel = modStops.GetContingencyLevel(lEntryRec, bLong, mnUnit, _
                                        ParameterValue(7), fEntryValue, CInt(ParameterValue(1)), True, oDP)
            End If

            oPlot.PlotPriceLine(lEntryRec, fTrailingStopLevel, lEntryIndex, _
                            fTrailingStopLevel, manLineColor(0), LineStyle(0), LineWidth(0))

            ' The search resumes from lEntryIndex, so each trade is drawn once and the loop ends
            ' when GetNextTrade reports no further trade.
            bFound = oSignals.GetNextTrade(lEntryIndex, lEntryRec, lEntryIndex, lEntrySigRec, lEntrySigIndex, fEntryValue, bLong)
        Loop

    End Sub

    ''' <summary>
    ''' With the default ratio this reads "Ratio Loss Stop with a Ratio of 0.1 : 1".
    ''' </summary>
    Public Overrides ReadOnly Property Summary() As String
        Get
            Dim sSummary As String = ""
            Dim fRatio As Single = ParameterValue(6)
            sSummary = "Ratio Loss Stop with a Ratio of " & Format(fRatio) & " : 1"
            Return sSummary
        End Get
    End Property

End Class

''' <summary>
''' Exposes library ID 234 and the display name "Dynamic Profit", and passes the error log path and
''' file to modOTError.InitError.
''' </summary>
Public Class CSystemsLib
    Inherits CLibraryBase

    Public Const gnLibraryID As Integer = 234
    Public Overrides Sub InitError(ByVal sPath As String, ByVal sLogFile As String)
        Call modOTError.InitError(sPath, sLogFile)
    End Sub
    Public Overrides ReadOnly Property LibraryID() As Integer
        Get
            Return gnLibraryID
        End Get
    End Property
    Public Overrides ReadOnly Property Name() As String
        Get
            Return "Dynamic Profit"
        End Get
    End Property
End Class
