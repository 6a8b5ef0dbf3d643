' Defines a trailing profit stop whose cushion is rescaled on every bar from an advisor score. A
' score of 50 gives the Mid Cushion parameter, 100 gives Max Cushion, and 0 gives twice Mid minus
' Max. CalculateExit walks the bars after an entry: it arms the stop once price reaches the
' Threshold distance, then exits when price touches a level that only moves in the trade's favour.
' Plot repeats that walk for each trade to build one line before activation and one after.
' CalculateParam works backwards from a given stop price to the Mid Cushion that would have held
' it. GetStop turns a parameter into a price distance in the unit held in mnUnit, and all three
' rely on it.
Option Strict On
Option Explicit On

Imports System.Drawing
Imports EldeLin

Public Class CStopsNSP_NNTrailingProfit
    Inherits CStopBase

    ''' <summary>
    ''' Parameter order is fixed by the code below: 0 Threshold, 1 Mid Cushion, 2 ATR Periods, 3
    ''' Time Limit in bars (0 turns the limit off in CalculateExit and Plot), 4 Max Cushion. The
    ''' min, max and step arrays feed InitializeOptimization, and only the first three parameters
    ''' are flagged optimizable there.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        InitializeStop(
            True, True, enuPriceUnit.enuPriceUnitATR, True, True, True, EldeLin.INSStops.enuEntryCalcOptions.enuHighLow, True)
        Const sDESCRIPTION As String = _
            "Works as an NSP Trailing Profit stop, with a cushion " _
          & "that varies linearly with the NN Score value at the current bar."
        InitializeDescription("NN NSP Trailing Profit Stop", "NN NSP Trailing Profit Stop", sDESCRIPTION, "NNNSPTP")
        InitializeDisplaySettings(2, Nothing, New Color() {Color.Purple, Color.DarkGray}, _
            New enuLineStyle() {enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleDot}, Nothing, modStops.gofrmPictures.picTrailingProfit.Image)

        Dim asParamName() As String = { _
            "Threshold", _
            "Mid Cushion (NN = 50)", _
            "ATR Periods", _
            "Time Limit", _
            "Max Cushion (NN = 100)"}
        Dim anParamType() As enuParamType = { _
            enuParamType.enuParamTypeFloat, _
            enuParamType.enuParamTypeFloat, _
            enuParamType.enuParamTypeInteger, _
            enuParamType.enuParamTypeInteger, _
            enuParamType.enuParamTypeFloat}
        ' The default Max Cushion (1) is below the default Mid Cushion (2), so with the defaults a
        ' higher score narrows the cushion: score 0 gives 3, score 50 gives 2, and score 100 gives
        ' 1 ATR.
        Dim afParamDefaultValue() As Single = {4, 2, 14, 0, 1}
        Dim afParamStepValue() As Single = {2, 1, 6, 0, 0}
        Dim afParamMaxValue() As Single = {6, 3, 22, 10, 10}
        Dim afParamMinValue() As Single = {1, 0.5, 4, 1, 0.25}
        Dim abParamOptimizable() As Boolean = {True, True, True, False, False}

        InitializeParameters( _
            5, asParamName, anParamType, afParamDefaultValue)
        Dim afManParamStepValue() As Single = {2, 1, 6, 0, 0}
        Dim afManParamMaxValue() As Single = {6, 3, 22, 10, 10}
        Dim abManParamOptimizable() As Boolean = {False, True, False, False, False}
        InitializeParameterDisplaySettings(afManParamStepValue, afManParamMaxValue)

        InitializeOptimization( _
            afParamMinValue, afParamMaxValue, afParamStepValue, abParamOptimizable)
    End Sub

    ''' <summary>
    ''' Reports Threshold (param 0) and Mid Cushion (param 1) in the unit held in mnUnit; a unit
    ''' outside the four listed trips the debug assertion.
    ''' </summary>
    Public Overrides ReadOnly Property Summary() As String
        Get
            Dim sSummary As String
            Select Case mnUnit

                Case enuPriceUnit.enuPriceUnitPoints
                    sSummary = "Trailing Profit Stop with a threshold of " & _
                        mafParamValue(0).ToString() & " points, and a stop of " & _
                      mafParamValue(1).ToString() & " points."

                Case enuPriceUnit.enuPriceUnitPercent
                    sSummary = "Trailing Profit Stop with a threshold of " & _
                        mafParamValue(0).ToString() & " percent, and a stop of " & _
                      mafParamValue(1).ToString() & " percent."

                Case enuPriceUnit.enuPriceUnitATR
                    sSummary = "Trailing Profit Stop with a threshold of " & _
                        mafParamValue(0).ToString() & " ATR, and a stop of " & _
                      mafParamValue(1).ToString() & " ATR."

                Case enuPriceUnit.enuPriceUnitPip
                    sSummary = "Trailing Profit Stop with a threshold of " & _
                        mafParamValue(0).ToString() & " PIP, and a stop of " & _
                      mafParamValue(1).ToString() & " PIP."

                Case Else
                    Debug.Assert(False, "")
            End Select

            Return sSummary
        End Get
    End Property

    ''' <summary>
    ''' Fills tExitInfo for one trade. On entry nExitBar must hold the last bar to scan, and it is
    ''' overwritten with the stop-out bar if the stop is hit. bActive starts from mbActive, so a
    ''' stop flagged active from the start skips the threshold test. An lEntryRec of 0 or less
    ''' returns without touching tExitInfo.
    ''' </summary>
    Public Overrides Sub CalculateExit( _
        ByVal bLong As Boolean, _
        ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal lEntryRec As Integer, _
        ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean, _
        ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, _
        ByRef tExitInfo As EldeLin.INSStops.TypeExitInfo)

        If lEntryRec <= 0 Then Exit Sub
        Dim nScore As Short

        tExitInfo.bActive = mbActive
        Dim nExitTime As Integer
        ' A Time Limit of 0 keeps the scan end at nExitBar; otherwise the earlier of entry plus
        ' the limit and nExitBar wins, e.g. entry 100, limit 5 and nExitBar 120 give 105.
        If mafParamValue(3) > 0 Then
            If lEntryRec + mafParamValue(3) < tExitInfo.nExitBar Then
                nExitTime = lEntryRec + CInt(mafParamValue(3))
            Else
                nExitTime = tExitInfo.nExitBar
            End If
        Else
            nExitTime = tExitInfo.nExitBar
        End If

        Dim afActualHighArray() As Single
        Dim afActualLowArray() As Single
        ' bCloseThruStop chooses the prices that test whether the stop was hit, while
        ' mbUseClosePrice separately chooses the prices that set the threshold and trail the stop.
        If bCloseThruStop Then
            afActualHighArray = oDP.ArrClose
            afActualLowArray = oDP.ArrClose
        Else
            afActualHighArray = oDP.ArrHigh
            afActualLowArray = oDP.ArrLow
        End If

        Dim afHighArray() As Single
        Dim afLowArray() As Single
        If mbUseClosePrice Then
            afHighArray = oDP.ArrClose()
            afLowArray = oDP.ArrClose()
        Else
            afHighArray = oDP.ArrHigh()
            afLowArray = oDP.ArrLow()
        End If

        ' When the advisor array is missing, nScore stays 0, which scales the cushion to 2*Mid -
        ' Max, floored at 0.
        If bLong Then
            If Not anLongAdvisor Is Nothing Then
                nScore = anLongAdvisor(lEntryRec)
            End If
        Else
            If Not anShortAdvisor Is Nothing Then
                nScore = anShortAdvisor(lEntryRec)
            End If
        End If

        ' Only the cushion is score-scaled; the threshold distance below comes from param 0
        ' unchanged because bCushion is False.
        Dim fCushion As Single = GetStop(oDP, lEntryRec, fEntryValue, mafParamValue(1), nScore, True)
        If bLong Then
            tExitInfo.fThreshold = afHighArray(lEntryRec) + GetStop(oDP, lEntryRec, fEntryValue, mafParamValue(0), nScore, False)
            Dim fStopPrice As Single = afLowArray(lEntryRec) - fCushion
            ' Current and next levels start equal. Inside the loop, the level computed on bar lRec
            ' becomes the current level on bar lRec+1, so each bar is tested against a stop set
            ' from the bar before.
            tExitInfo.fCurrentLossLevel = RoundLevel(fStopPrice, oDP.TickSize)
            tExitInfo.fNextLossLevel = tExitInfo.fCurrentLossLevel

            Dim lRec As Integer
            For lRec = lEntryRec + 1 To nExitTime
                tExitInfo.fCurrentLossLevel = tExitInfo.fNextLossLevel
                ' On the bar where the threshold is first reached the stop is armed but not
                ' tested; testing begins on the following bar.
                If tExitInfo.bActive Then
                    If afActualLowArray(lRec) <= tExitInfo.fCurrentLossLevel Then
                        tExitInfo.nExitBar = lRec
                        tExitInfo.nSigExit = enuStops.enuStopProfitTrail
                        Exit For
                    End If
                ElseIf Not tExitInfo.bActive Then
                    tExitInfo.bActive = afHighArray(lRec) >= tExitInfo.fThreshold
                    If tExitInfo.bActive Then tExitInfo.nActiveBar = lRec
                End If

                'Calculate stop for next bar.

                If Not anLongAdvisor Is Nothing Then
                    nScore = anLongAdvisor(lRec)
                End If
                ' The stop keeps trailing before activation too. The bar's low replaces the entry
                ' value here, which changes percent-unit distances and the 1%-of-price fallback in
                ' GetStop.
                fCushion = GetStop(oDP, lRec, afLowArray(lRec), mafParamValue(1), nScore, True)
                fStopPrice = afLowArray(lRec) - fCushion
                ' The level only rises for a long: e.g. a current level of 98.00 with a low of
                ' 101.20 and a cushion of 2.50 gives 98.70, rounded to the tick and used on the
                ' next bar.
                If fStopPrice > tExitInfo.fCurrentLossLevel Then
                    tExitInfo.fNextLossLevel = RoundLevel(fStopPrice, oDP.TickSize)
                End If
            Next lRec
        Else
            ' Mirror of the long case: the threshold sits below the entry bar's low, the stop sits
            ' above its high, a high at or above the level ends the trade, and the level only
            ' falls.
            tExitInfo.fThreshold = afLowArray(lEntryRec) - GetStop(oDP, lEntryRec, fEntryValue, mafParamValue(0), nScore, False)
            Dim fStopPrice As Single = afHighArray(lEntryRec) + fCushion
            tExitInfo.fCurrentLossLevel = RoundLevel(fStopPrice, oDP.TickSize)
            tExitInfo.fNextLossLevel = tExitInfo.fCurrentLossLevel

            Dim lRec As Integer
            For lRec = lEntryRec + 1 To nExitTime
                tExitInfo.fCurrentLossLevel = tExitInfo.fNextLossLevel
                If tExitInfo.bActive Then
                    If afActualHighArray(lRec) >= tExitInfo.fCurrentLossLevel Then
                        tExitInfo.nExitBar = lRec
                        tExitInfo.nSigExit = enuStops.enuStopProfitTrail
                        Exit For
                    End If
                ElseIf Not tExitInfo.bActive Then
                    tExitInfo.bActive = afLowArray(lRec) <= tExitInfo.fThreshold
                    If tExitInfo.bActive Then tExitInfo.nActiveBar = lRec
                End If

                'Calculate stop for next bar.

                If Not anShortAdvisor Is Nothing Then
                    nScore = anShortAdvisor(lRec)
                End If

                fCushion = GetStop(oDP, lRec, afHighArray(lRec), mafParamValue(1), nScore, True)
                fStopPrice = afHighArray(lRec) + fCushion
                If fStopPrice < tExitInfo.fCurrentLossLevel Then
                    tExitInfo.fNextLossLevel = RoundLevel(fStopPrice, oDP.TickSize)
                End If
            Next lRec
        End If
    End Sub

    ''' <summary>
    ''' Back-solves Mid Cushion (param 1) from the stop price fStopLevel. GetCushion finds the
    ''' cushion needed to keep that price from lEntryRec to lEndRec, and the cushion is then
    ''' expressed in the stop's unit. A nonpositive entry record or stop level leaves the parameters
    ''' unchanged.
    ''' </summary>
    Public Overrides Sub CalculateParam(ByVal fEntryValue As Single, _
        ByRef fStopLevel As Single, ByVal oDP As CNSDPBase, _
        ByVal oIndicators As CIndicatorLibBase, ByVal lEntryRec As Integer, _
        ByVal lEndRec As Integer, ByVal bLong As Boolean)
        If lEntryRec <= 0 Then Exit Sub

        If fStopLevel <= 0 Then Exit Sub

        Dim afHighArray() As Single
        Dim afLowArray() As Single
        If mbUseClosePrice Then
            afHighArray = oDP.ArrClose()
            afLowArray = oDP.ArrClose()
        Else
            afHighArray = oDP.ArrHigh()
            afLowArray = oDP.ArrLow()
        End If

        Dim fCushion As Single
        If bLong Then
            ' Score 50 is passed so that the score scaling inside GetCushion leaves the stop level
            ' as given.
            fCushion = GetCushion(lEntryRec, lEndRec, afLowArray, fStopLevel, bLong, 50)
        Else
            fCushion = GetCushion(lEntryRec, lEndRec, afHighArray, fStopLevel, bLong, 50)
        End If

        Dim fATR As Single
        Select Case mnUnit
            Case enuPriceUnit.enuPriceUnitATR
                fATR = oDP.ATREx(lEntryRec, CInt(mafParamValue(2)))

                ' An ATR outside ±1E38 or not above 0 leaves param 1 as it was.
                If fATR > -1.0E+38 And fATR < 1.0E+38 And fATR > 0 Then
                    mafParamValue(1) = fCushion / fATR 'Avg Loss divided by ATR.
                End If

            Case enuPriceUnit.enuPriceUnitPercent
                ' For example, a cushion of 2.5 on an entry of 125 gives 2 percent.
                mafParamValue(1) = fCushion * 100 / fEntryValue   'Avg loss as a percentage of entry price.

            Case Else
                If mnUnit = enuPriceUnit.enuPriceUnitPip AndAlso oDP.SymbolType = enuSymbolType.enuSymbolTypeForex Then
                    mafParamValue(1) = fCushion / CSng(oDP.ProfitData.Pip)  'Avg loss in units of pip.
                Else
                    mafParamValue(1) = fCushion    'Avg loss in dollar per contract.
                End If
        End Select
    End Sub

    'Sets the cushion based on the specs of the stop. 
    Private Function GetCushion(ByVal lEntry As Integer, ByVal lEnd As Integer, _
        ByRef afArray() As Single, ByVal fStopLevel As Single, ByVal bLong As Boolean, _
        ByVal nScore As Short) As Single

        'Create the stop level for the range from the input Score (FROM 0 - 100 to the max and min params).
        fStopLevel = CSng(nScore / 50 * (mafParamValue(4) - fStopLevel) + 2 * fStopLevel - mafParamValue(4))
        ' At score 50 the mapping above reduces to the input, since 1*(Max - S) + 2S - Max = S;
        ' the clamp keeps low scores from giving a negative level.
        fStopLevel = Math.Max(fStopLevel, 0)

        'Set the cushion default equal to the stop.
        Dim fCushion As Single = CType( _
            IIf(bLong, afArray(lEntry) - fStopLevel, fStopLevel - afArray(lEntry)), Single)

        ' The loop leaves fCushion as the largest gap between fStopLevel and any bar from lEntry
        ' to lEnd (above the level for longs, below it for shorts). That is the cushion a trailing
        ' stop needs to never pass fStopLevel: long lows of 100, 103 and 101 with a level of 98
        ' give 5.
        Dim bStoppedOut As Boolean
        Dim fNewCushion As Single
        For lTemp As Integer = lEntry + 1 To lEnd
            If bLong Then
                bStoppedOut = afArray(lTemp) - fCushion > fStopLevel
            Else
                bStoppedOut = afArray(lTemp) + fCushion < fStopLevel
            End If

            If bStoppedOut Then
                fNewCushion = CType( _
                      IIf(bLong, afArray(lTemp) - fStopLevel, fStopLevel - afArray(lTemp)), Single)
                If fNewCushion > fCushion Then fCushion = fNewCushion
            End If
        Next lTemp

        GetCushion = fCushion
    End Function

    ''' <summary>
    ''' Converts fValue into a price distance. With bCushion True it first maps fValue, the Mid
    ''' Cushion, through the score, using param 4 as the score-100 end: Mid 2, Max 1 and score 75
    ''' give 1.5*(1-2) + 4 - 1 = 1.5.
    ''' </summary>
    Private Function GetStop(ByVal oDP As CNSDPBase, ByVal lEntryRec As Integer, _
        ByVal fEntryValue As Single, ByVal fValue As Single, _
        ByVal nScore As Short, ByVal bCushion As Boolean) As Single


        If bCushion Then

            'Score Cushion 
            fValue = CType(nScore / 50 * (mafParamValue(4) - fValue) + 2 * fValue - mafParamValue(4), Single)
            fValue = Math.Max(fValue, 0)

        End If
        Dim fStop As Single
        Select Case mnUnit
            Case enuPriceUnit.enuPriceUnitATR
                Dim fATR As Single = oDP.ATREx(lEntryRec, CInt(mafParamValue(2)))
                ' When the ATR is not finite or not above 0, the distance falls back to 1% of
                ' fEntryValue.
                If fATR > -1.0E+38 And fATR < 1.0E+38 And fATR > 0 Then
                    fStop = fValue * fATR
                Else
                    fStop = fEntryValue * 0.01F
                End If

            Case enuPriceUnit.enuPriceUnitPercent
                fStop = CSng(fEntryValue * fValue / 100)

            ' Any unit other than ATR or percent uses fValue as a raw price distance, except pip
            ' units on a forex symbol, which are scaled by the pip size.
            Case Else
                If mnUnit = enuPriceUnit.enuPriceUnitPip AndAlso oDP.SymbolType = enuSymbolType.enuSymbolTypeForex Then
                    fStop = fValue * CSng(oDP.ProfitData.Pip)
                Else
                    fStop = fValue
                End If
        End Select

        GetStop = fStop
    End Function

    ''' <summary>
    ''' Draws the stop for each trade that oSignals.GetNextTrade returns, collecting segments and
    ''' passing them all to PlotPriceMultiPolyLine once at the end. The walk mirrors CalculateExit,
    ''' but bNextEntryTrade picks the side and the entry score is read from the bar before
    ''' lEntryRec. fNextEntryValue also serves as the entry value throughout, and no stop-out test
    ''' shortens the line.
    ''' </summary>
    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, _
        ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, _
        ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short)

        If oDP.NumRec <= 0 Then Exit Sub
        Dim nScore As Short

        Dim aafLongLevels()() As Single
        Dim aafShortLevels()() As Single
        Dim anLevelCounts() As Integer
        Dim anLineStyles() As Short
        Dim lLineEnd As Integer

        Dim lEntryRec, lExitRec, lNextEntryRec, nNextEntrySignal As Integer
        Dim fNextEntryValue As Single
        Dim bNextEntryTrade As Boolean

        'Setup.
        Dim afHigh() As Single
        Dim afLow() As Single
        If mbUseClosePrice Then
            afHigh = oDP.ArrClose()
            afLow = oDP.ArrClose()
        Else
            afHigh = oDP.ArrHigh()
            afLow = oDP.ArrLow()
        End If

        Dim afStopArray(oDP.NumRec - 1) As Single
        Dim afThresholdArray(oDP.NumRec - 1) As Single

        Dim bIsLong As Boolean = oSignals.GetNextTrade(0, lEntryRec, _
              lExitRec, lNextEntryRec, _
              nNextEntrySignal, fNextEntryValue, _
              bNextEntryTrade)
        ' The loop continues while GetNextTrade returns True with a positive entry record; each
        ' pass feeds lNextEntryRec back in to fetch the following trade.
        Do While bIsLong And lEntryRec > 0

            Dim lActiveRec As Integer = 0
            Dim lTemp As Integer

            ' The time limit caps the plotted range the same way CalculateExit caps its scan.
            If mafParamValue(3) > 0 Then
                If lExitRec > lEntryRec + mafParamValue(3) Then lExitRec = lEntryRec + CInt(mafParamValue(3))
            End If

            'Find Threshold and Initial Stop.
            Dim fCushion As Single
            Dim fThreshold As Single
            Dim fStopPrice As Single
            If bNextEntryTrade Then
                If Not anLongAdvisor Is Nothing Then
                    nScore = anLongAdvisor(lEntryRec - 1)
                End If
                fCushion = GetStop(oDP, lEntryRec, fNextEntryValue, mafParamValue(1), nScore, True)
                fThreshold = CSng(afHigh(lEntryRec) + GetStop(oDP, lEntryRec, fNextEntryValue, mafParamValue(0), nScore, False))
                fStopPrice = CSng(afLow(lEntryRec) - fCushion)
            Else
                If Not anShortAdvisor Is Nothing Then
                    nScore = anShortAdvisor(lEntryRec - 1)
                End If
                fCushion = GetStop(oDP, lEntryRec, fNextEntryValue, mafParamValue(1), nScore, True)
                fThreshold = CSng(afLow(lEntryRec) - GetStop(oDP, lEntryRec, fNextEntryValue, mafParamValue(0), nScore, False))
                fStopPrice = CSng(afHigh(lEntryRec) + fCushion)
            End If

            Dim fLvl As Single = RoundLevel(fStopPrice, oDP.TickSize)
            ' afThresholdArray holds the trailing level on every bar from entry to exit, while
            ' afStopArray is filled only from the activation bar on, so each array feeds one of
            ' the two line segments.
            afThresholdArray(lEntryRec) = fLvl

            'Plot profit levels that are updated each bar.
            For lTemp = lEntryRec + 1 To lExitRec

                ' In VB And binds tighter than Or, so this reads (long and high reaches threshold)
                ' or (short and low reaches threshold) or mbActive, and only the first such bar
                ' sets lActiveRec.
                If (bNextEntryTrade And afHigh(lTemp) >= fThreshold Or _
                      Not bNextEntryTrade And afLow(lTemp) <= fThreshold Or _
                      mbActive) And lActiveRec <= 0 Then lActiveRec = lTemp

                ' Each bar shows the level computed on the previous bar, the same one-bar lag as
                ' CalculateExit.
                If lActiveRec > 0 Then afStopArray(lTemp) = fLvl
                afThresholdArray(lTemp) = fLvl

                'Find the stop level for the next bar.
                If bNextEntryTrade Then
                    If Not anLongAdvisor Is Nothing Then
                        nScore = anLongAdvisor(lTemp)
                    End If
                    fCushion = GetStop(oDP, lTemp, fNextEntryValue, mafParamValue(1), nScore, True)
                Else
                    If Not anShortAdvisor Is Nothing Then
                        nScore = anShortAdvisor(lTemp)
                    End If

                    fCushion = GetStop(oDP, lTemp, fNextEntryValue, mafParamValue(1), nScore, True)
                End If

                Dim fTest As Single = RoundLevel( _
                      CSng(IIf(bNextEntryTrade, afLow(lTemp) - fCushion, afHigh(lTemp) + fCushion)), _
                      oDP.TickSize)

                ' This is the same ratchet as in CalculateExit: the level moves up only for longs
                ' and down only for shorts.
                If bNextEntryTrade And fTest > fLvl Or _
                      Not bNextEntryTrade And fTest < fLvl Or _
                      lTemp = lEntryRec Then fLvl = fTest
            Next lTemp

            ' If the threshold is never reached, the first segment spans the whole trade up to
            ' lExitRec.
            If lActiveRec = 0 Then lActiveRec = lExitRec

            'Now plot active levels.
            PlotPolyLine(lEntryRec, lActiveRec, afThresholdArray, 1, aafLongLevels, aafShortLevels, _
            anLevelCounts, anLineStyles, lLineEnd)

            If lActiveRec > 0 Then PlotPolyLine(lActiveRec, lExitRec, afStopArray, 0, aafLongLevels, aafShortLevels, _
            anLevelCounts, anLineStyles, lLineEnd)

            bIsLong = oSignals.GetNextTrade(lNextEntryRec, lEntryRec, lExitRec, lNextEntryRec, nNextEntrySignal, _
                 fNextEntryValue, bNextEntryTrade)

        Loop

        ' All collected segments are drawn in one call over the full record range.
        PlotPriceMultiPolyLine(oPlot, 0, oDP.NumRec - 1, aafLongLevels, aafShortLevels, anLevelCounts, _
              anLineStyles, lLineEnd, manLineColor, manLineStyle, manLineWidth)
    End Sub

    ''' <summary>
    ''' Only index 0, Threshold, is reported as adjustable; every other index returns False.
    ''' </summary>
    Default Public Overloads Overrides ReadOnly Property ParamAdjustable(ByVal nParamIndex As Integer) As Boolean
        Get
            Select Case nParamIndex
                Case 0
                    Return True
                Case Else
                    Return False
            End Select
        End Get
    End Property
End Class
