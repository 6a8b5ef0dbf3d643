' Builds two pieces of a trading system: a trailing exit stop and a crossover entry system.
' CStopIchiCloud turns the cushion in parameter 0 into a price distance with GetStop, using ATR,
' percent, pip or point units. It places the first stop that distance from the entry price, then
' trails it on countertrend bars and only ever in the trade's favour. CalculateExitEx uses that
' trailing rule to find the exit bar, and PlotEx repeats it trade by trade to draw the stop line.
' CalculateParamEx works the other way, turning a given stop level back into parameter 0.
' CSystemCBCross computes a conversion line and a base line, emits long or short signals where
' they cross, and can also plot both lines.
Imports System.Drawing
Imports System.Math
Imports EldeLin
Imports EldeLin.CIndicatorLibBase
Imports EldeLin.Constants
Imports EldeLin.Signals
Imports EldeLin.modMain
Imports EldeLin.modStops
Imports EldeLin.OTModule

''' <summary>
''' Exit stop whose state lives in base-class fields: mafParamValue(0) is the cushion,
''' mafParamValue(1) the ATR period count, plus mnUnit, mnEntryCalcOption and mbUseClosePrice.
''' </summary>
Public Class CStopIchiCloud
    Inherits CStopBase


#Region " Constructor "
    ''' <summary>
    ''' Registers two parameters: index 0 is the float cushion (default 1, step 0.25, range 0.25 to
    ''' 10) and index 1 is the integer ATR period count (default 14, step 2, range 10 to 100).
    ''' Neither is optimized by default; the stop starts with the ATR unit and the enuEntry entry
    ''' option.
    ''' </summary>
    Public Sub New()
        Dim sDesc As String = "Signals an exit based on the Ichimoku cloud"
        Dim anLineColor() As Color = {Color.Red}
        Dim anLineStyle() As enuLineStyle = {enuLineStyle.enuLineStyleSolid}
        Dim asParamName() As String = {"Cushion", "ATR Periods"}
        Dim aeParamType() As enuParamType = {enuParamType.enuParamTypeFloat, _
            enuParamType.enuParamTypeInteger}
        Dim afParamDef() As Single = {1, 14}
        Dim afParamStep() As Single = {0.25, 2}
        Dim afParamMax() As Single = {10, 100}
        Dim afParamMin() As Single = {0.25, 10}
        Dim abParamOptimize() As Boolean = {False, False}
        Dim afPPStep() As Single = {0.25, 2}
        Dim afPPMax() As Single = {10, 100, 0}
        Dim abPPUseDecim() As Boolean = {False, False}

        MyBase.InitializeStop(True, True, enuPriceUnit.enuPriceUnitATR, True, True, False, INSStops.enuEntryCalcOptions.enuEntry, False)
        MyBase.InitializeDescription("ICM Trailing Stop", "ICMT", sDesc)
        MyBase.InitializeDisplaySettings(1, Nothing, anLineColor, anLineStyle, Nothing)
        MyBase.InitializeParameters(asParamName.Length, asParamName, aeParamType, _
            afParamDef)
        MyBase.InitializeParameterDisplaySettings(afPPStep, afPPMax, _
            Nothing, Nothing, Nothing, Nothing)
        MyBase.InitializeOptimization(afParamMin, afParamMax, afParamStep, _
            abParamOptimize)
    End Sub
#End Region 'Constructor

#Region " Methods "

    ''' <summary>
    ''' Reports parameter 0 with a unit label; for example, a cushion of 1.5 in ATR units gives
    ''' "&lt;name&gt; with a stop of 1.5 ATR."
    ''' </summary>
    Public Overrides ReadOnly Property Summary() As String
        Get
            Select Case mnUnit
                Case enuPriceUnit.enuPriceUnitATR
                    Return msName & " with a stop of " & mafParamValue(0).ToString & " ATR."
                Case enuPriceUnit.enuPriceUnitPercent
                    Return msName & " with a stop of " & mafParamValue(0).ToString & " percent."
                Case enuPriceUnit.enuPriceUnitPoints
                    Return msName & " with a stop of " & mafParamValue(0).ToString & " points."
                Case enuPriceUnit.enuPriceUnitPip
                    Return msName & " with a stop of " & mafParamValue(0).ToString & " PIP."
                ' An unknown unit asserts in debug builds and still returns the text, without a
                ' unit word.
                Case Else
                    Debug.Assert(False, "")
                    Return msName & " with a stop of " & mafParamValue(0).ToString & "."
            End Select
        End Get
    End Property

    'Updates the tExitInfo with the initial stop loss level for each bar.
    Public Overrides Sub CalculateExit(ByVal bLong As Boolean, _
                                       ByVal oDP As CNSDPBase, _
                                       ByVal oIndicators As CIndicatorLibBase, _
                                       ByVal lEntryRec As Integer, _
                                       ByVal fEntryValue As Single, _
                                       ByVal bCloseThruStop As Boolean, _
                                       ByVal anLongAdvisor() As Short, _
                                       ByVal anShortAdvisor() As Short, _
                                       ByRef tExitInfo As INSStops.TypeExitInfo)
        ' Thin override; all of the work is in CalculateExitEx.
        CalculateExitEx(bLong, oDP, oIndicators, lEntryRec, fEntryValue, bCloseThruStop, anLongAdvisor, anShortAdvisor, tExitInfo)
    End Sub 'CalculateExit

    'Calculates a parameter associated with this stop based on
    ' a given entry point and price.
    Public Overrides Sub CalculateParam(ByVal fEntryValue As Single, _
                                        ByRef fStopLevel As Single, _
                                        ByVal oDP As CNSDPBase, _
        ByVal oIndicators As CIndicatorLibBase, _
                                        ByVal lEntryRec As Integer, _
                                        ByVal lEndRec As Integer, ByVal bLong As Boolean)
        ' Thin override; all of the work is in CalculateParamEx.
        CalculateParamEx(fEntryValue, fStopLevel, oDP, oIndicators, lEntryRec, lEndRec, bLong)
    End Sub 'CalculateParam

    ''' <summary>
    ''' Returns the distance between entry and stop, positive when the stop is on the losing side:
    ''' long entry 100 with stop 97 gives 3, and short entry 100 with stop 103 also gives 3.
    ''' </summary>
    Private Function GetCushion( _
    ByVal lEntry As Integer, ByVal lEnd As Integer, _
    ByRef fEntryValue As Single, ByVal fStopLevel As Single, _
    ByVal bLong As Boolean) As Single

        Return IIf(bLong, fEntryValue - fStopLevel, fStopLevel - fEntryValue)

    End Function 'GetCushion

    ''' <summary>
    ''' Converts a cushion value fValue into an absolute price distance according to mnUnit; both
    ''' the initial stop and every trailing step call it.
    ''' </summary>
    Private Function GetStop(ByVal oDP As CNSDPBase, _
        ByVal lEntryRec As Integer, _
        ByVal fEntryValue As Single, _
        ByVal fValue As Single) As Single

        If mnUnit = enuPriceUnit.enuPriceUnitATR Then
            ' ATR is read on the bar before lEntryRec, so the bar being evaluated does not feed
            ' its own distance.
            Dim fATR As Single = oDP.ATREx(lEntryRec - 1, CInt(mafParamValue(1)))

            ' Accepts only a finite positive ATR, e.g. cushion 2 with ATR 1.5 gives 3.0; otherwise
            ' it falls back to 1% of fEntryValue, so an entry of 50 gives 0.5.
            If fATR > -1.0E+38 And fATR < 1.0E+38 And fATR > 0 Then
                Return fValue * fATR
            Else
                Return fEntryValue * 0.01F
            End If

        ElseIf mnUnit = enuPriceUnit.enuPriceUnitPercent Then
            ' Percent of the reference price: entry 200 with cushion 2 gives 4.
            Return fEntryValue * fValue / 100

        ElseIf mnUnit = enuPriceUnit.enuPriceUnitPip AndAlso _
            oDP.SymbolType = enuSymbolType.enuSymbolTypeForex Then
            ' Pip units apply only to forex symbols; pip on other symbols drops to the Else branch
            ' and is taken as raw points.
            Return fValue * CSng(oDP.ProfitData.Pip)
        Else
            Return fValue

        End If

    End Function

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, _
        ByVal oSignals As CSignalsBase, _
        ByVal oIndicators As CIndicatorLibBase, _
        ByVal oPlot As CSystemPlotBase, _
        ByVal anLongAdvisor() As Short, _
        ByVal anShortAdvisor() As Short)

        ' Draws with neither side forced, so each trade's line follows its own direction.
        PlotEx(oDP, oSignals, oIndicators, oPlot, anLongAdvisor, anShortAdvisor, False, False)

    End Sub 'Plot

    Default Public Overrides ReadOnly Property ParamAdjustable(ByVal nParamIndex As Integer) As Boolean
        Get
            ' Only the cushion (index 0) is adjustable; the ATR period count is not.
            Return nParamIndex = 0
        End Get
    End Property

#End Region 'Methods

    ''' <summary>
    ''' Scans from the entry bar to the bar already in tExitInfo.nExitBar; if the trailing stop is
    ''' hit first, nExitBar and nSigExit are overwritten with that bar and the user-defined stop
    ''' type.
    ''' </summary>
    Public Overloads Sub CalculateExitEx(ByVal bLong As Boolean, _
            ByVal oDP As CNSDPBase, _
            ByVal oIndicators As CIndicatorLibBase, _
            ByVal lEntryRec As Integer, _
            ByVal fEntryValue As Single, _
            ByVal bCloseThruStop As Boolean, _
            ByVal anLongAdvisor() As Short, _
            ByVal anShortAdvisor() As Short, _
            ByRef tExitInfo As INSStops.TypeExitInfo)

        Dim l As Integer = lEntryRec
        Dim fStop As Single
        Dim fLoss As Single
        Dim lExitBar As Integer
        Dim lEndRec As Integer
        Dim afOpen() As Single
        Dim afClose() As Single
        Dim afPeriodHigh() As Single
        Dim afPeriodLow() As Single
        Dim afHigh() As Single
        Dim afLow() As Single

        ' Entry on bar 0 has no previous bar to read, and ATR units need a positive period count;
        ' in either case the method returns before touching tExitInfo.
        If lEntryRec <= 0 OrElse _
            (mafParamValue(1) <= 0 AndAlso mnUnit = enuPriceUnit.enuPriceUnitATR) _
            Then Exit Sub

        'Initialize the exit as not active.
        tExitInfo.bActive = False

        'Remember the current exit bar in case no new is found.
        lExitBar = tExitInfo.nExitBar

        'Set up the enpoint for stops
        lEndRec = lExitBar

        'Get the price data arrays
        afOpen = oDP.ArrOpen
        afClose = oDP.ArrClose
        ' With bCloseThruStop, only closes are tested against the stop, so an intrabar move
        ' through the level does not trigger an exit.
        If bCloseThruStop Then
            afPeriodHigh = oDP.ArrClose
            afPeriodLow = oDP.ArrClose 'only use 1 period
        Else
            afPeriodHigh = oDP.ArrHigh
            afPeriodLow = oDP.ArrLow
        End If

        ' mbUseClosePrice changes the anchor that trailing steps measure from (closes instead of
        ' lows or highs), not the hit test.
        If mbUseClosePrice Then
            afHigh = oDP.ArrClose
            afLow = oDP.ArrClose
        Else
            afHigh = oDP.ArrHigh
            afLow = oDP.ArrLow
        End If

        ' enuEntry keeps the passed fEntryValue. The previous-bar options read bar
        ' lEntryRec - 1.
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

        ' Initial distance, measured from the entry reference value.
        fStop = GetStop(oDP, lEntryRec, fEntryValue, mafParamValue(0))

        ' Long example: entry 100 with a 3-point distance puts the first level at 97, rounded by
        ' RoundLevel to the symbol's tick size.
        If bLong Then 'if the trade is long.
            'Calculate the starting loss value and round down to nearest tick.
            fLoss = fEntryValue - fStop
            tExitInfo.fCurrentLossLevel = RoundLevel(fLoss, oDP.TickSize)
            tExitInfo.fNextLossLevel = tExitInfo.fCurrentLossLevel

            For l = lEntryRec To lEndRec
                ' The level in force on this bar is the one trailed on the previous bar, so a
                ' trailing move only takes effect one bar later.
                tExitInfo.fCurrentLossLevel = tExitInfo.fNextLossLevel

                'If the loss level is hit, then exit the previously set
                ' stop exit at the loss level.
                If tExitInfo.bActive AndAlso afPeriodLow(l) <= tExitInfo.fCurrentLossLevel Then
                    tExitInfo.nExitBar = l
                    tExitInfo.nSigExit = enuStops.enuStopUserDefined
                    Exit For
                End If

                'Trail the loss level if a higher fStop level is available.
                If afOpen(l) > afClose(l) Then
                    fStop = GetStop(oDP, l, afLow(l), mafParamValue(0))

                    If tExitInfo.bActive Then
                        fLoss = Max(afLow(l) - fStop, fLoss)
                    Else
                        ' The first trailing candidate replaces the initial loss outright; it can
                        ' still only raise the live level through the check below.
                        fLoss = afLow(l) - fStop
                    End If
                    tExitInfo.bActive = True
                End If

                'If a new loss level has been set by the trailing stop,
                ' make sure the loss exit is set at the next bar.
                'Else the loss level stays the same.
                If fLoss > tExitInfo.fCurrentLossLevel Then
                    tExitInfo.fNextLossLevel = RoundLevel(fLoss, oDP.TickSize)
                End If
            Next l

        Else 'if the trade is a short.

            'Calculate the starting loss value and round up to nearest tick
            fLoss = fEntryValue + fStop
            tExitInfo.fCurrentLossLevel = RoundLevel(fLoss, oDP.TickSize)
            tExitInfo.fNextLossLevel = tExitInfo.fCurrentLossLevel

            For l = lEntryRec To lEndRec
                tExitInfo.fCurrentLossLevel = tExitInfo.fNextLossLevel

                'If the loss level is hit, then exit the previously set
                ' stop exit at the loss level.
                If tExitInfo.bActive AndAlso afPeriodHigh(l) >= tExitInfo.fCurrentLossLevel Then
                    tExitInfo.nExitBar = l
                    tExitInfo.nSigExit = enuStops.enuStopUserDefined
                    Exit For
                End If

                'Trail the loss level if a lower fStop level is available.
                If afOpen(l) < afClose(l) Then
                    fStop = GetStop(oDP, l, afHigh(l), mafParamValue(0))

                    If tExitInfo.bActive Then
                        fLoss = Min(afHigh(l) + fStop, fLoss)
                    Else
                        fLoss = afHigh(l) + fStop
                    End If
                    tExitInfo.bActive = True
                End If

                'If a new loss level has been set by the trailing stop,
                ' make sure the loss exit is set at the next bar.
                'Else the loss level stays the same.
                If fLoss < tExitInfo.fCurrentLossLevel Then
                    tExitInfo.fNextLossLevel = RoundLevel(fLoss, oDP.TickSize)
                End If
            Next l
        End If
    End Sub 'CalculateExit

    ''' <summary>
    ''' Inverse of GetStop: derives the cushion in parameter 0 from a stop level. For example, a
    ''' long entry of 100 with a stop of 97 and ATR 1.5 sets the cushion to 2; in percent units it
    ''' sets 3.
    ''' </summary>
    Public Overloads Sub CalculateParamEx(ByVal fEntryValue As Single, _
                                        ByRef fStopLevel As Single, _
                                        ByVal oDP As CNSDPBase, _
                                        ByVal oIndicators As CIndicatorLibBase, _
                                        ByVal lEntryRec As Integer, _
                                        ByVal lEndRec As Integer, ByVal bLong As Boolean)

        Dim fCushion As Single
        Dim fATR As Single

        If lEntryRec <= 0 OrElse _
            (mafParamValue(1) <= 0 AndAlso mnUnit = enuPriceUnit.enuPriceUnitATR) _
            Then Exit Sub

        ' Uses the same entry-reference selection as CalculateExitEx, so the derived cushion
        ' matches the distance that method would apply.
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

        If bLong Then
            fCushion = GetCushion(lEntryRec, lEndRec, fEntryValue, fStopLevel, bLong)
        Else
            fCushion = GetCushion(lEntryRec, lEndRec, fEntryValue, fStopLevel, bLong)
        End If


        If mnUnit = enuPriceUnit.enuPriceUnitATR Then
            fATR = oDP.ATREx(lEntryRec - 1, CInt(mafParamValue(1)))
            ' If ATR is not finite and positive, parameter 0 keeps its previous value.
            If fATR > -1.0E+38 And fATR < 1.0E+38 And fATR > 0 Then
                mafParamValue(0) = fCushion / fATR
            End If

        ElseIf mnUnit = enuPriceUnit.enuPriceUnitPercent Then
            mafParamValue(0) = 100 * fCushion / fEntryValue

        ElseIf mnUnit = enuPriceUnit.enuPriceUnitPip AndAlso _
            oDP.SymbolType = enuSymbolType.enuSymbolTypeForex Then
            ' Pip conversion for forex only; for any other unit or symbol type, the raw cushion is
            ' stored as points.
            mafParamValue(0) = fCushion / CSng(oDP.ProfitData.Pip)

        Else
            mafParamValue(0) = fCushion

        End If


    End Sub 'CalculateParam

    ''' <summary>
    ''' Asks oSignals for each trade in turn and rebuilds the trailing stop from entry to
    ''' lExitSignal using the same rules as CalculateExitEx. Each trade's segment is queued, and all
    ''' segments are drawn in one call after the loop. bAlwaysAbove forces the short-side line and
    ''' bAlwaysBelow forces the long-side line.
    ''' </summary>
    Public Overloads Sub PlotEx(ByVal oDP As CNSDPBase, _
        ByVal oSignals As CSignalsBase, _
        ByVal oIndicators As CIndicatorLibBase, _
        ByVal oPlot As CSystemPlotBase, _
        ByVal anLongAdvisor() As Short, _
        ByVal anShortAdvisor() As Short, _
        ByVal bAlwaysAbove As Boolean, _
        ByVal bAlwaysBelow As Boolean)

        Dim lEntryRec As Integer
        Dim lExitRec As Integer
        Dim nDir As Integer
        Dim fEntry As Single
        Dim lExitSignal As Integer
        Dim bLong As Boolean
        Dim fStop As Single
        Dim fLoss As Single
        Dim fRoundedLoss As Single
        Dim lExit As Integer
        Dim bLossInitialized As Boolean
        Dim bValidNextTrade As Boolean
        Dim lStopStartRec As Integer

        ' A single line slot, matching the one colour and style set in the constructor.
        Const lArraySize As Integer = 1
        Dim anPoints(lArraySize - 1) As Integer
        Dim anPointType(lArraySize - 1) As Short
        Dim aafLine(lArraySize - 1)() As Single
        Dim aanPointRange(lArraySize - 1)() As Single

        Dim lLine As Integer

        Dim afClose() As Single
        Dim afOpen() As Single
        Dim afHigh() As Single
        Dim afLow() As Single
        Dim afValue() As Single

        'Skip if less than 1 record
        If oDP.NumRec <= 0 OrElse (mafParamValue(1) <= 0 AndAlso _
            mnUnit = enuPriceUnit.enuPriceUnitATR) Then Exit Sub

        'Get price data
        afOpen = oDP.ArrOpen
        afClose = oDP.ArrClose
        If mbUseClosePrice Then
            afHigh = oDP.ArrClose
            afLow = oDP.ArrClose
        Else
            afHigh = oDP.ArrHigh
            afLow = oDP.ArrLow
        End If

        ' One value per record; only bars inside trade ranges are ever filled and plotted.
        ReDim afValue(oDP.NumRec - 1)

        bValidNextTrade = oSignals.GetNextTrade( _
            0, lEntryRec, lExitSignal, lExitRec, nDir, fEntry, bLong)

        If bAlwaysAbove Then bLong = False
        If bAlwaysBelow Then bLong = True

        ' Stops at the first missing trade, or at a trade entered on bar 0, since the previous-bar
        ' options need bar lEntryRec - 1.
        While bValidNextTrade And lEntryRec > 0
            Select Case mnEntryCalcOption
                Case INSStops.enuEntryCalcOptions.enuEntry
                Case INSStops.enuEntryCalcOptions.enuOpen
                    fEntry = oDP.Open(lEntryRec)
                Case INSStops.enuEntryCalcOptions.enuClose
                    fEntry = oDP.Close(lEntryRec - 1)
                Case INSStops.enuEntryCalcOptions.enuHighLow
                    If bLong Then
                        fEntry = oDP.Low(lEntryRec - 1)
                    Else
                        fEntry = oDP.High(lEntryRec - 1)
                    End If
                Case Else
                    Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
            End Select

            ' Initial distance and level for this trade, computed as in CalculateExitEx.
            fStop = GetStop(oDP, lEntryRec, fEntry, mafParamValue(0))

            'The trade was initiated when the IC value was on the opposite
            ' side of the price.  IC long means the trade is short at the cloud.
            fLoss = IIf(bLong, fEntry - fStop, fEntry + fStop)
            fRoundedLoss = RoundLevel(fLoss, oDP.TickSize)

            afValue(lEntryRec) = fRoundedLoss

            bLossInitialized = False
            lStopStartRec = lEntryRec

            ' Each bar records the level in force before its own trailing update, which reproduces
            ' the one-bar delay of CalculateExitEx. There is no hit test here, so the line runs to
            ' the signalled exit.
            For lExit = lEntryRec To lExitSignal
                'Stop loss is trailed at the current bar and applied at the
                ' next bar.
                afValue(lExit) = fRoundedLoss

                If bLong Then
                    If afOpen(lExit) > afClose(lExit) Then
                        ' The segment starts at the first countertrend bar, the point from which
                        ' CalculateExitEx can trigger; if no such bar occurs, it starts at the
                        ' entry.
                        If lStopStartRec = lEntryRec Then lStopStartRec = lExit

                        fStop = GetStop(oDP, lExit, afLow(lExit), mafParamValue(0))

                        If bLossInitialized Then
                            fLoss = Max(afLow(lExit) - fStop, fLoss)
                        Else
                            fLoss = afLow(lExit) - fStop
                        End If
                        bLossInitialized = True
                    End If
                Else
                    If afOpen(lExit) < afClose(lExit) Then
                        If lStopStartRec = lEntryRec Then lStopStartRec = lExit

                        fStop = GetStop(oDP, lExit, afHigh(lExit), mafParamValue(0))

                        If bLossInitialized Then
                            fLoss = Min(afHigh(lExit) + fStop, fLoss)
                        Else
                            fLoss = afHigh(lExit) + fStop
                        End If
                        bLossInitialized = True
                    End If
                End If

                'If a new trailing stop is initiated, add it to the plot
                If (bLong And fLoss > fRoundedLoss) Or _
                    (Not bLong And fLoss < fRoundedLoss) Then
                    fRoundedLoss = RoundLevel(fLoss, oDP.TickSize)
                End If
            Next lExit

            'Add the stop to the plot.
            PlotPolyLine(lStopStartRec, lExitSignal, afValue, 0, _
                aafLine, aanPointRange, anPoints, anPointType, lLine)

            ' The search resumes from the previous trade's exit record, so trades are visited in
            ' order.
            bValidNextTrade = oSignals.GetNextTrade(lExitRec, _
                lEntryRec, lExitSignal, lExitRec, nDir, fEntry, bLong)

            If bAlwaysAbove Then bLong = False
            If bAlwaysBelow Then bLong = True
        End While

        ' Draws every collected segment at once with the configured colour, style and width.
        PlotPriceMultiPolyLine(oPlot, 0, oDP.NumRec - 1, _
            aafLine, aanPointRange, anPoints, anPointType, _
            lLine, manLineColor, manLineStyle, manLineWidth)

    End Sub 'Plot

End Class 'CStopIchiCloud

''' <summary>
''' Entry system built on two lines, with signals at their crossings.
''' </summary>
Public Class CSystemCBCross : Inherits CSystemBase

#Region " Constructor "
    ''' <summary>
    ''' Two integer period parameters: conversion (default 9) and base (default 26), each with an
    ''' optimization range of 1 to 100 and optimization off by default.
    ''' </summary>
    Public Sub New()
        Dim sDesc As String = "The Ichimoku Cross system fires when the " & _
            "Conversion Line Crosses the Base Line."
        Dim asLineNames() As String = {"Conversion Line", "Base Line"}
        Dim anLineColor() As Color = {Color.Blue, Color.DarkRed}
        Dim anLineStyle() As enuLineStyle = {enuLineStyle.enuLineStyleSolid, _
            enuLineStyle.enuLineStyleSolid}
        Dim anLineWidth() As Short = {1, 1}
        Dim asParamName() As String = {"Conversion Periods", "Base Periods"}
        Dim aeParamType() As enuParamType = {enuParamType.enuParamTypeInteger, _
            enuParamType.enuParamTypeInteger}
        Dim afParamDef() As Single = {9, 26}

        Dim afOptStep() As Single = {1, 2}
        Dim afOptMax() As Single = {100, 100}
        Dim afOptMin() As Single = {1, 1}
        Dim abOptimize() As Boolean = {False, False}

        MyBase.InitializeSystem(enuSystemClass.enuSystemClassMovingAverage)
        MyBase.InitializeDescription("ICM - CB Cross", "IC-X", sDesc)
        MyBase.InitializeDisplaySettings(asLineNames.Length, asLineNames, _
            anLineColor, anLineStyle, anLineWidth)
        MyBase.InitializeParameters(asParamName.Length, asParamName, _
            aeParamType, afParamDef)
        MyBase.InitializeOptimization(afOptMin, afOptMax, afOptStep, abOptimize)
    End Sub 'New

#End Region 'Constructor

#Region " Methods "

    ''' <summary>
    ''' Warm-up is the longer of the two periods, e.g. 9 and 26 give 26.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParm As Single()) As Integer

        Return Max(CInt(ParameterValue(0)), CInt(ParameterValue(1)))

    End Function

    Public Overrides Sub CreateSignals( _
    ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
    ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, _
    ByVal oIndicators As CIndicatorLibBase)

        ' Signal-only pass over the requested range; nothing is plotted.
        RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)

    End Sub 'CreateSignals

    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, _
    ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, _
    ByVal oPlot As CSystemPlotBase)

        ' Plot pass over every record; it also regenerates the signals.
        RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)

    End Sub

    ''' <summary>
    ''' Shared body for signal creation and plotting. The lines are computed over all records, while
    ''' signals and plots are limited to lStartRec..lEndRec.
    ''' </summary>
    Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
                            ByVal oDP As CNSDPBase, _
                            ByVal oSignals As IOTSignals, _
                            ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As IOTSystemPlot, _
                            ByVal bPlot As Boolean)

        Const LINE_COLOR_0 As Integer = 0
        Const LINE_COLOR_1 As Integer = 1

        Dim l As Integer
        Dim oConversion As New CConversionLine
        Dim oBase As New CBaseLine
        Dim afConversion() As Single
        Dim afBase() As Single
        Dim bRange As Boolean

        ' An empty or inverted range, or one ending before record 0, produces nothing.
        If lStartRec > lEndRec OrElse lEndRec < 0 Then Exit Sub

        ' Copies this system's periods into fresh line calculators on every call, so no line state
        ' carries over between runs.
        oConversion.ParameterValue(0) = CInt(ParameterValue(0))
        oBase.ParameterValue(0) = CInt(ParameterValue(1))

        ReDim afConversion(oDP.NumRec - 1)
        ReDim afBase(oDP.NumRec - 1)

        ' If either line cannot be computed, the method returns without plotting or signalling.
        If Not oConversion.GetEntryFilterData(oDP, oIndicators, afConversion, afConversion, bRange) Then Exit Sub
        If Not oBase.GetEntryFilterData(oDP, oIndicators, afBase, afBase, bRange) Then Exit Sub

        If bPlot Then
            oPlot.PlotPriceIndicator(lStartRec, lEndRec, afConversion, manLineColor(LINE_COLOR_0), manLineStyle(LINE_COLOR_0), manLineWidth(LINE_COLOR_0))
            oPlot.PlotPriceIndicator(lStartRec, lEndRec, afBase, manLineColor(LINE_COLOR_1), manLineStyle(LINE_COLOR_1), manLineWidth(LINE_COLOR_1))
        End If

        ' Starts at record 1 or later, because each cross test reads the previous bar.
        For l = Max(1, lStartRec) To lEndRec
            ' Long when conversion moves strictly above base after being at or below it:
            ' conversion 10 and base 10 followed by 11 and 10.5 fires. Lines that merely stay
            ' equal do not fire.
            If afConversion(l) > afBase(l) AndAlso afConversion(l - 1) <= afBase(l - 1) Then

                ' The long marker is placed at the previous bar's base value.
                oSignals.AddSignalToPlot(enuSignals.enuSignalsLong, l, afBase(l - 1), enuPCDChartZone.enuChartZonePricePlot)

            ElseIf afConversion(l) < afBase(l) AndAlso afConversion(l - 1) >= afBase(l - 1) Then

                ' The short marker is placed at the previous bar's conversion value.
                oSignals.AddSignalToPlot(enuSignals.enuSignalsShort, l, afConversion(l - 1), enuPCDChartZone.enuChartZonePricePlot)
            End If
        Next

    End Sub 'RunSignals

#End Region 'Methods
End Class
