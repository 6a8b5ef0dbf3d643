' Implements a break-even exit for a trading system: once price moves a threshold distance in the
' trade's favour from the entry price, the position is closed if price later returns to a stop
' level set relative to that entry. The constructor registers four parameters in the base class
' (threshold, stop level, ATR periods, max bars). GetStop turns the first two into absolute price
' levels in the selected unit, and CalculateExit scans bars from entry, first arming the stop and
' then detecting the exit. CalculateParam and CalculateThreshold work in reverse, turning a given
' price level back into the stop or threshold parameter. GetPlotInfo rebuilds the same levels for
' each trade taken from the signals object, and Plot draws them. All members share the inherited
' fields mafParamValue, mnUnit, mnEntryCalcOption, mbUseClosePrice and mbActive.
Option Explicit On

Imports System.Runtime.InteropServices
Imports EldeLin

Public Class CStops_BreakEven
    Inherits CStopBase

    Public Sub New()
        ' The defaults passed here are ATR as the price unit and the passed-in entry price as the
        ' entry calculation option.
        MyBase.InitializeStop(False, True, enuPriceUnit.enuPriceUnitATR, True, True, True, INSStops.enuEntryCalcOptions.enuEntry, True)
        MyBase.InitializeDescription("Break Even Stop", "BE", "Exits when price has moved a threshold in the trade's favour and then comes back to a stop level relative to the entry price.")
        ' Two plot lines are defined: index 0 is the stop level and index 1 is the threshold.
        MyBase.InitializeDisplaySettings(2, New String() {"Stop Level", "Threshold"}, New System.Drawing.Color() {System.Drawing.Color.Purple, System.Drawing.Color.DarkGray}, New enuLineStyle() {enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleDot}, New Short() {1, 1})
        ' Parameters are addressed by position everywhere else: 0 threshold, 1 stop level, 2 ATR
        ' periods, 3 max bars. A max-bars value of 0 means no cap, because CalculateExit and
        ' GetPlotInfo apply the cap only when it is above zero.
        MyBase.InitializeParameters(4, New String() {"Threshold", "Stop Level", "ATR Periods", "Max Bars"}, New enuParamType() {enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypePeriod, enuParamType.enuParamTypeInteger}, New Single() {2, 1, 14, 0})
    End Sub

    Public Overrides ReadOnly Property Summary() As String
        Get
            Const SUB_NAME As String = "Summary"

            Dim sNativeInfo As String = String.Empty

            Try
                Dim sToRet As String

                ' The wording follows the current unit and prints the raw parameter values, so the
                ' text is not converted into price terms.
                Select Case mnUnit
                    Case enuPriceUnit.enuPriceUnitPoints
                        sToRet = "Break Even Stop with a threshold of " & mafParamValue(0).ToString & " points, and a stop of " & mafParamValue(1).ToString & " points."
                    Case enuPriceUnit.enuPriceUnitPercent
                        sToRet = "Break Even Stop with a threshold of " & mafParamValue(0).ToString & " percent, and a stop of " & mafParamValue(1).ToString & " percent."
                    Case enuPriceUnit.enuPriceUnitATR
                        sToRet = "Break Even Stop with a threshold of " & mafParamValue(0).ToString & " ATR, and a stop of " & mafParamValue(1).ToString & " ATR."
                    Case enuPriceUnit.enuPriceUnitPip
                        sToRet = "Break Even Stop with a threshold of " & mafParamValue(0).ToString() & " PIPs, and a stop of " & mafParamValue(1).ToString() & " PIPs."
                    Case Else
                        Debug.Assert(False, "")
                        sToRet = "Break Even Stop with a threshold of " & mafParamValue(0).ToString & ", and a stop of " & mafParamValue(1).ToString & "."
                End Select
                Return sToRet
            Catch Exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' tExitInfo is both input and output. Its incoming nExitBar is the last bar to scan, and it is
    ''' overwritten only when the stop is hit. fThreshold, fCurrentLossLevel, bActive and nActiveBar
    ''' are always rewritten once the guards pass.
    ''' </summary>
    Public Overrides Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByRef tExitInfo As INSStops.TypeExitInfo)

        Const SUB_NAME As String = "CalculateExit"
        Dim sNativeInfo As String = String.Empty

        Try
            ' Several entry options and the ATR lookup read record lEntryRec - 1, so an entry on
            ' record 0 or earlier is rejected and tExitInfo is left untouched.
            If lEntryRec <= 0 Then Exit Sub
            ' In ATR mode a non-positive period count cannot produce an ATR, so the method returns
            ' before changing anything.
            If (mafParamValue(2) <= 0 AndAlso mnUnit = enuPriceUnit.enuPriceUnitATR) Then Exit Sub
            ' When mbActive is set, the stop is armed from the entry bar without waiting for the
            ' threshold to be reached.
            tExitInfo.bActive = mbActive
            'Adding LTS MaxBars option.
            Dim fHArr As Single()
            Dim fLArr As Single()
            Dim fHAdvArr As Single()
            Dim fLAdvArr As Single()
            Dim lIndex As Integer
            Dim lMaxExitBar As Integer

            ' Example: entry 100, max bars 5 and incoming exit bar 120 give a scan end of 105.
            ' With an incoming exit bar of 103 the scan end stays 103.
            If (mafParamValue(3) > 0.0) Then
                If lEntryRec + mafParamValue(3) < tExitInfo.nExitBar Then
                    lMaxExitBar = lEntryRec + CInt(mafParamValue(3))
                Else
                    lMaxExitBar = tExitInfo.nExitBar
                End If
            Else
                lMaxExitBar = tExitInfo.nExitBar
            End If

            ' With close-through-stop set, the stop is tested against closes only. Otherwise the
            ' stop is tested against the bar's low (long) or high (short).
            If bCloseThruStop Then
                fHArr = oDP.ArrClose
                fLArr = oDP.ArrClose
            Else
                fHArr = oDP.ArrHigh
                fLArr = oDP.ArrLow
            End If

            ' mbUseClosePrice independently chooses which prices can arm the threshold, so arming
            ' and stopping may use different series.
            If mbUseClosePrice Then
                fHAdvArr = oDP.ArrClose
                fLAdvArr = oDP.ArrClose
            Else
                fHAdvArr = oDP.ArrHigh
                fLAdvArr = oDP.ArrLow
            End If

            '
            'What is the entry value for this bar?
            'We know the entry rec; the parameter tells us what price to use.
            Select Case mnEntryCalcOption
                ' Open reads the entry bar itself, while the Close and HighLow options read the
                ' bar before entry.
                Case INSStops.enuEntryCalcOptions.enuOpen
                    fEntryValue = oDP.Open(lEntryRec)
                Case INSStops.enuEntryCalcOptions.enuClose
                    fEntryValue = oDP.Close(lEntryRec - 1)
                Case INSStops.enuEntryCalcOptions.enuHighLow
                    If bLong Then
                        fEntryValue = oDP.High(lEntryRec - 1)
                    Else
                        fEntryValue = oDP.Low(lEntryRec - 1)
                    End If
                Case INSStops.enuEntryCalcOptions.enuEntry
                    'Do nothing; we use the price passed in.
                Case Else
                    ' An unknown option leaves fEntryValue as it was passed in.
                    Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
            End Select

            ' GetStop returns the stop price and, through its ByRef argument, writes the threshold
            ' price into tExitInfo.fThreshold.
            tExitInfo.fCurrentLossLevel = GetStop(oDP, oIndicators, bLong, lEntryRec, fEntryValue, tExitInfo.fThreshold)
            ' The level does not trail, so the next level equals the current one.
            tExitInfo.fNextLossLevel = tExitInfo.fCurrentLossLevel

            If bLong Then
                ' The bar that arms the stop is not tested for an exit; testing starts on the
                ' following bar. Example: long entry 50, threshold 52, stop 51. A high of 52.5 on
                ' bar k arms the stop, and a low of 50.8 on bar k+1 exits on k+1.
                For lIndex = lEntryRec To lMaxExitBar
                    'LTS
                    'Is it inactive -or- was it activated yesterday?
                    If Not tExitInfo.bActive Then
                        'No?
                        'Are we active now?
                        tExitInfo.bActive = (fHAdvArr(lIndex) >= tExitInfo.fThreshold)
                        'What bar are we active on?
                        If tExitInfo.bActive Then tExitInfo.nActiveBar = lIndex
                    Else
                        'Yes, it was active yesterday(and only active yesterday).
                        'So, now we have to worry about a stop exit.
                        If fLArr(lIndex) <= tExitInfo.fCurrentLossLevel Then
                            ' If no bar breaks the stop, nExitBar keeps its incoming value and
                            ' nSigExit is not set.
                            tExitInfo.nExitBar = lIndex
                            tExitInfo.nSigExit = enuStops.enuStopBreakEven
                            Exit For
                        End If
                    End If
                Next
            Else
                ' This mirrors the long case: the threshold lies below entry and arms on a low at
                ' or under it, and the stop fires when a high reaches the stop level.
                For lIndex = lEntryRec To lMaxExitBar
                    'Is it inactive -or- was it activated yesterday?
                    If Not tExitInfo.bActive Then
                        'No?
                        'Are we active now?
                        tExitInfo.bActive = (fLAdvArr(lIndex) <= tExitInfo.fThreshold)
                        'What bar are we active on?
                        If tExitInfo.bActive Then tExitInfo.nActiveBar = lIndex
                    Else
                        'Yes, it was active yesterday(and only active yesterday).
                        'So, now we have to worry about a stop exit.
                        If fHArr(lIndex) >= tExitInfo.fCurrentLossLevel Then
                            tExitInfo.nExitBar = lIndex
                            tExitInfo.nSigExit = enuStops.enuStopBreakEven
                            Exit For
                        End If
                    End If
                Next
            End If

        Catch Exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub

    ' ===========================================================================
    '   Description : Calculate optimized parameter values for the stop
    ' ===========================================================================
    Public Overrides Sub CalculateParam(ByVal fEntryValue As Single, ByRef fStopLevel As Single, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal lEndRec As Integer, ByVal bLong As Boolean)

        ' This is the inverse of GetStop for the stop-level parameter: it converts the price
        ' distance from entry to fStopLevel into parameter 1 in the current unit. Example: long
        ' entry 100, stop 101 in percent mode gives 1. In ATR mode with ATR 2 it gives 0.5.
        ' fStopLevel is read but not changed.
        Const SUB_NAME As String = "CalculateParam"
        Dim sNativeInfo As String = String.Empty

        Try
            If lEntryRec <= 0 Then Exit Sub
            If (mafParamValue(2) <= 0 AndAlso mnUnit = enuPriceUnit.enuPriceUnitATR) Then Exit Sub

            'What is the entry value for this bar?
            'We know the entry rec; the parameter tells us what price to use.
            Select Case mnEntryCalcOption
                Case INSStops.enuEntryCalcOptions.enuOpen
                    fEntryValue = oDP.Open(lEntryRec)
                Case INSStops.enuEntryCalcOptions.enuClose
                    fEntryValue = oDP.Close(lEntryRec - 1)
                Case INSStops.enuEntryCalcOptions.enuHighLow
                    If bLong Then
                        fEntryValue = oDP.High(lEntryRec - 1)
                    Else
                        fEntryValue = oDP.Low(lEntryRec - 1)
                    End If
                Case INSStops.enuEntryCalcOptions.enuEntry
                    'Do nothing; we use the price passed in.
                Case Else
                    Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
            End Select

            Dim fATR, fPrice As Single

            ' The sign makes a stop on the favourable side of entry positive for both directions,
            ' matching how GetStop adds the amount for longs and subtracts it for shorts.
            If bLong Then
                fPrice = fStopLevel - fEntryValue
            Else
                fPrice = fEntryValue - fStopLevel
            End If

            If mnUnit = enuPriceUnit.enuPriceUnitATR Then
                fATR = oDP.ATREx(lEntryRec - 1, CInt(mafParamValue(2)))
                ' The ATR must be finite and positive. Otherwise parameter 1 keeps its previous
                ' value.
                If fATR > -1.0E+38 And fATR < 1.0E+38 And fATR > 0 Then
                    mafParamValue(1) = fPrice / fATR
                End If
            ElseIf mnUnit = enuPriceUnit.enuPriceUnitPercent Then
                mafParamValue(1) = (100 * fPrice / fEntryValue)
            ElseIf mnUnit = enuPriceUnit.enuPriceUnitPip AndAlso oDP.SymbolType = enuSymbolType.enuSymbolTypeForex Then
                mafParamValue(1) = fPrice / CSng(oDP.ProfitData.Pip)
            Else
                mafParamValue(1) = fPrice
            End If

        Catch Exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub

    ' ===========================================================================
    '   Description : Calculate optimized threshold value for the stop
    ' ===========================================================================
    Public Overrides Sub CalculateThreshold(ByVal fEntryValue As Single, ByRef fStopLevel As Single, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal lEndRec As Integer, ByVal bLong As Boolean)

        ' This mirrors CalculateParam but writes the threshold parameter 0 from a threshold price
        ' passed in fStopLevel.
        Const SUB_NAME As String = "CalculateParam"
        Dim sNativeInfo As String = String.Empty

        Try
            If lEntryRec <= 0 Then Exit Sub
            ' A non-positive price level is treated as absent, and the parameter is left
            ' unchanged.
            If fStopLevel <= 0 Then Exit Sub
            If (mafParamValue(2) <= 0 AndAlso mnUnit = enuPriceUnit.enuPriceUnitATR) Then Exit Sub

            'What is the entry value for this bar?
            'We know the entry rec; the parameter tells us what price to use.
            Select Case mnEntryCalcOption
                Case INSStops.enuEntryCalcOptions.enuOpen
                    fEntryValue = oDP.Open(lEntryRec)
                Case INSStops.enuEntryCalcOptions.enuClose
                    fEntryValue = oDP.Close(lEntryRec - 1)
                Case INSStops.enuEntryCalcOptions.enuHighLow
                    If bLong Then
                        fEntryValue = oDP.High(lEntryRec - 1)
                    Else
                        fEntryValue = oDP.Low(lEntryRec - 1)
                    End If
                Case INSStops.enuEntryCalcOptions.enuEntry
                    'Do nothing; we use the price passed in.
                Case Else
                    Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
            End Select

            Dim fATR, fPrice As Single
            ' IIf returns Object, so the chosen difference is converted back to Single on
            ' assignment.
            fPrice = IIf(bLong, (fStopLevel - fEntryValue), (fEntryValue - fStopLevel))

            If mnUnit = enuPriceUnit.enuPriceUnitATR Then
                fATR = oDP.ATREx(lEntryRec - 1, CInt(mafParamValue(2)))
                ' If the ATR is invalid, parameter 0 is left unchanged.
                If fATR > -1.0E+38 And fATR < 1.0E+38 And fATR > 0 Then
                    mafParamValue(0) = (fPrice / fATR)
                End If
            ElseIf mnUnit = enuPriceUnit.enuPriceUnitPercent Then
                mafParamValue(0) = (100 * fPrice / fEntryValue)
            ElseIf mnUnit = enuPriceUnit.enuPriceUnitPip AndAlso oDP.SymbolType = enuSymbolType.enuSymbolTypeForex Then
                mafParamValue(0) = fPrice / CSng(oDP.ProfitData.Pip)
            Else
                mafParamValue(0) = fPrice
            End If

        Catch Exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub

    ''' <summary>
    ''' Returns the stop price and sets fThresHold to the threshold price, both measured from
    ''' fEntryValue in the current unit and passed through RoundLevel with the symbol's tick size.
    ''' Example in ATR mode: threshold 2, stop 1, ATR 1.5, long entry 100 give a threshold of 103
    ''' and a stop of 101.5 before rounding.
    ''' </summary>
    Private Function GetStop(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal bLong As Boolean, ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByRef fThresHold As Single) As Single

        Dim fLossAmt As Single

        Dim fATR As Single
        If (mnUnit = enuPriceUnit.enuPriceUnitATR) Then

            ' The ATR is taken on the bar before entry, which is why callers reject entry records
            ' below 1.
            fATR = oDP.ATREx(lEntryRec - 1, CInt(mafParamValue(2)))
            If fATR > -1.0E+38 And fATR < 1.0E+38 And fATR > 0 Then
                fThresHold = mafParamValue(0) * fATR
                fLossAmt = mafParamValue(1) * fATR
            Else
                ' When the ATR is not finite and positive, fixed fractions of the entry price are
                ' used instead: 20% for the threshold and 1% for the stop distance.
                fThresHold = fEntryValue * 0.2F
                fLossAmt = fEntryValue * 0.01F
            End If

        ElseIf (mnUnit = enuPriceUnit.enuPriceUnitPercent) Then

            fThresHold = fEntryValue * mafParamValue(0) / 100.0F
            fLossAmt = fEntryValue * mafParamValue(1) / 100.0F

        ElseIf mnUnit = enuPriceUnit.enuPriceUnitPip AndAlso oDP.SymbolType = enuSymbolType.enuSymbolTypeForex Then
            fThresHold = mafParamValue(0) * CSng(oDP.ProfitData.Pip)
            fLossAmt = mafParamValue(1) * CSng(oDP.ProfitData.Pip)

        Else

            fThresHold = mafParamValue(0)
            fLossAmt = mafParamValue(1)

        End If

        ' Longs add the distances to the entry price and shorts subtract them, so both levels sit
        ' on the trade's favourable side.
        fThresHold = RoundLevel(fEntryValue + CSng(IIf(bLong, fThresHold, -fThresHold)), oDP.TickSize)

        GetStop = RoundLevel(fEntryValue + CSng(IIf(bLong, fLossAmt, -fLossAmt)), oDP.TickSize)
    End Function


    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short)

        Const SUB_NAME As String = "Plot"
        Dim sNativeInfo As String = String.Empty

        Try

            Dim afX()() As Single = Nothing
            Dim afY()() As Single = Nothing
            Dim anStyleIndex() As Short = Nothing
            Dim anNumPoints() As Integer = Nothing

            ' GetPlotInfo fills the jagged point arrays and the style indices by reference and
            ' returns how many lines were produced.
            Dim nNumPoints As Integer = GetPlotInfo(oDP, oSignals, oIndicators, anLongAdvisor, anShortAdvisor, afX, afY, anStyleIndex, anNumPoints)

            ' The lines are drawn across the full record range using the colours, styles and
            ' widths stored by the constructor.
            modStops.PlotPriceMultiLine(oPlot, 0, oDP.NumRec - 1, afX, afY, anNumPoints, anStyleIndex, nNumPoints, manLineColor, manLineStyle, manLineWidth)

        Catch Exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub
    ''' <summary>
    ''' Walks every trade from the signals object, recomputes its entry price, threshold and stop,
    ''' and appends line segments through modStops.PlotLine. The return value is the number of
    ''' lines, and it is 0 when there is no data or no usable ATR period count.
    ''' </summary>
    Public Overrides Function GetPlotInfo(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByRef afX()() As Single, ByRef afY()() As Single, ByRef anStyleIndex() As Short, ByRef anNumPoints() As Integer) As Integer

        Const SUB_NAME As String = "GetPlotInfo"
        Dim sNativeInfo As String = String.Empty

        Try
            If (oDP.NumRec <= 0) Then Return 0
            If (mafParamValue(2) <= 0 AndAlso mnUnit = enuPriceUnit.enuPriceUnitATR) Then Return 0

            Dim fHArr As Single()
            Dim fLArr As Single()
            ' Only the mbUseClosePrice series is used here, both to find the arming bar and for
            ' the entry-bar marker.
            If mbUseClosePrice Then
                fHArr = oDP.ArrClose
                fLArr = oDP.ArrClose
            Else
                fHArr = oDP.ArrHigh
                fLArr = oDP.ArrLow
            End If

            Dim nEntryRec, nExitRec, nNextEntryRec, nNextExitRec As Integer
            Dim bIsLong As Boolean
            Dim fEntryValue, fBrokenThresh As Single
            Dim nNumPoints As Integer
            ' The search starts at record 0, and each later call continues from the previous
            ' trade's next-entry record.
            Dim bGotTrade As Boolean = oSignals.GetNextTrade(0, nEntryRec, nExitRec, nNextEntryRec, nNextExitRec, fEntryValue, bIsLong)
            While (bGotTrade And nEntryRec > 0)
                ' A trade longer than the max-bars parameter is drawn only up to entry plus that
                ' many bars, matching the cap in CalculateExit.
                If mafParamValue(3) > 0.0 AndAlso nExitRec > nEntryRec + mafParamValue(3) Then
                    nExitRec = nEntryRec + CInt(mafParamValue(3))
                End If

                'What is the entry value for this bar?
                'We know the entry rec; the parameter tells us what price to use.
                Select Case mnEntryCalcOption
                    Case INSStops.enuEntryCalcOptions.enuOpen
                        fEntryValue = oDP.Open(nEntryRec)
                    Case INSStops.enuEntryCalcOptions.enuClose
                        fEntryValue = oDP.Close(nEntryRec - 1)
                    Case INSStops.enuEntryCalcOptions.enuHighLow
                        If bIsLong Then
                            fEntryValue = oDP.High(nEntryRec - 1)
                        Else
                            fEntryValue = oDP.Low(nEntryRec - 1)
                        End If
                    Case INSStops.enuEntryCalcOptions.enuEntry
                        'Do nothing; we use the price passed in.
                    Case Else
                        Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
                End Select

                ' fBrokenThresh receives the threshold price through GetStop's ByRef argument.
                Dim fInitialStop As Single = GetStop(oDP, oIndicators, bIsLong, nEntryRec, fEntryValue, fBrokenThresh)

                'LTS
                'We want to end the stop plot when the position exits.  
                'This will have the visual effect of the stop run up with the price run-ups during the trade,
                ' and will prove to be intuituve to the user. 
                'So, we have to find an exit bar to stop the plotting on.
                Dim nExitBar As Integer = nExitRec

                ' nExitBar becomes the first bar that reaches the threshold, or the entry bar when
                ' mbActive is set. If the threshold is never reached it stays at the trade's end.
                For nIndex As Integer = nEntryRec To nExitRec
                    ' And binds tighter than Or, so this reads as: a long reaching the threshold,
                    ' or a short reaching it, or an already active stop.
                    If bIsLong And fHArr(nIndex) >= fBrokenThresh Or Not bIsLong And fLArr(nIndex) <= fBrokenThresh Or Me.mbActive Then
                        nExitBar = nIndex
                        Exit For
                    End If
                Next

                ' fCurHigh ends as the minimum of the entry-bar price, the threshold and the stop,
                ' and fCurLow as their maximum. Example: a long entry-bar high of 100.5, threshold
                ' 103 and stop 101.5 give 100.5 and 103.
                Dim fCurHigh As Single = IIf(bIsLong, fHArr(nEntryRec), fLArr(nEntryRec))
                fCurHigh = IIf(fCurHigh < fBrokenThresh, fCurHigh, fBrokenThresh)
                fCurHigh = IIf(fCurHigh < fInitialStop, fCurHigh, fInitialStop)

                Dim fCurLow As Single = IIf(bIsLong, fHArr(nEntryRec), fLArr(nEntryRec))
                fCurLow = IIf(fCurLow > fBrokenThresh, fCurLow, fBrokenThresh)
                fCurLow = IIf(fCurLow > fInitialStop, fCurLow, fInitialStop)

                ' This vertical segment at the entry bar spans all three values so both horizontal
                ' lines visibly start from it.
                modStops.PlotLine(nEntryRec, fCurHigh, nEntryRec, fCurLow, 1, afX, afY, anNumPoints, anStyleIndex, nNumPoints)

                ' The threshold and stop lines are drawn up to the arming bar, and only the stop
                ' line continues from there to the trade's end, passing 0 instead of 1 for that
                ' segment.
                modStops.PlotLine(nEntryRec, fBrokenThresh, nExitBar, fBrokenThresh, 1, afX, afY, anNumPoints, anStyleIndex, nNumPoints)
                modStops.PlotLine(nEntryRec, fInitialStop, nExitBar, fInitialStop, 1, afX, afY, anNumPoints, anStyleIndex, nNumPoints)
                modStops.PlotLine(nExitBar, fInitialStop, nExitRec, fInitialStop, 0, afX, afY, anNumPoints, anStyleIndex, nNumPoints)

                ' The next search starts from nNextEntryRec, and the loop ends when no trade is
                ' found or the entry record is not positive.
                bGotTrade = oSignals.GetNextTrade(nNextEntryRec, nEntryRec, nExitRec, nNextEntryRec, nNextExitRec, fEntryValue, bIsLong)
            End While

            Return nNumPoints

        Catch Exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function


    ''' <summary>
    ''' Only index 1, the stop level, reports itself as adjustable. Every other index returns False.
    ''' </summary>
    Default Public Overloads Overrides ReadOnly Property ParamAdjustable(ByVal nParamIndex As Integer) As Boolean
        Get
            Const SUB_NAME As String = "ParamAdjustable"
            Dim sNativeInfo As String = String.Empty

            Try
                Return (nParamIndex = 1)
            Catch Exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property
End Class
