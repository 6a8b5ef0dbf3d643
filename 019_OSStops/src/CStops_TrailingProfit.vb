' Implements a profit-trailing exit. Once an open trade has moved a threshold distance in its
' favour, a stop trails bar prices by a fixed distance, and the trade exits when price comes back
' to it. The threshold (parameter 0) and trail (parameter 1) are stated in points, percent, ATR
' multiples or forex pips. GetStop turns either value into a price distance, while CalculateParam
' and CalculateThreshold work the other way and rewrite those parameters from price levels.
' CalculateExit walks bars from entry to find the exit bar, and GetPlotInfo replays the same rules
' over every trade from the signals object to build the polylines that Plot draws.
Imports EldeLin.modOTError
Imports System.Runtime.InteropServices
Imports EldeLin
Imports System.Math

''' <summary>
''' Parameter slots used throughout: 0 is the threshold and 1 is the trail distance. Slot 2 is the
''' ATR period, which must be positive when the unit is ATR, or every calculation returns early.
''' Slot 3 is the maximum number of bars held, with 0 meaning no limit.
''' </summary>
Public Class CStops_TrailingProfit
    Inherits EldeLin.CStopBase

    ''' <summary>
    ''' Registers with the base the ATR unit and the option that keeps the passed entry price. It
    ''' also sets two display lines, which GetPlotInfo uses as style 0 for the active stop and style
    ''' 1 for the stretch before activation. The four parameters default to a 4 ATR threshold, a 2
    ''' ATR trail, a 14-bar ATR and no bar limit.
    ''' </summary>
    Public Sub New()
        MyBase.InitializeStop(False, True, enuPriceUnit.enuPriceUnitATR, True, True, True, INSStops.enuEntryCalcOptions.enuEntry, True)
        MyBase.InitializeDescription("Trailing Profit Stop", "TP", "Trails the best price by a fixed distance once the trade has gained a threshold.")
        MyBase.InitializeDisplaySettings(2, New String() {"Stop Level", "Threshold"}, New System.Drawing.Color() {System.Drawing.Color.Blue, System.Drawing.Color.DarkGray}, New enuLineStyle() {enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleDot}, New Short() {1, 1})
        MyBase.InitializeParameters(4, New String() {"Threshold", "Trail", "ATR Periods", "Max Bars"}, New enuParamType() {enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypePeriod, enuParamType.enuParamTypeInteger}, New Single() {4, 2, 14, 0})
    End Sub


#Region "Properties"
    ''' <summary>
    ''' Only the threshold (index 0) is reported as adjustable, and any other index gives False. If
    ''' the filtered catch logs an exception, the getter ends without a Return and so yields False.
    ''' </summary>
    Default Public Overrides ReadOnly Property ParamAdjustable(ByVal nParamIndex As Integer) As Boolean
        Get
            Dim strAuxInfo As String = String.Empty

            Try
                Return (nParamIndex = 0)

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, strAuxInfo)
                ' The When filter runs before the stack unwinds, so Marshal.GetExceptionPointers
                ' still refers to the failing exception. Exceptions the filter rejects propagate
                ' to the caller instead of being logged.
                Call LogError(ex, Err.Number, Err.Description, _
                                ex.StackTrace & vbNewLine & vbNewLine & _
                                      "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strAuxInfo, False)
            End Try

        End Get
    End Property


    ''' <summary>
    ''' Builds a one-sentence description from the threshold and trail parameters in the current
    ''' unit. For example, the ATR unit with values 4 and 2 reads "threshold of 4 ATR, and a stop of
    ''' 2 ATR."
    ''' </summary>
    Public Overrides ReadOnly Property Summary() As String
        Get
            Dim strAuxInfo As String = String.Empty

            Try
                Dim strSummary As String
                Select Case mnUnit
                    Case enuPriceUnit.enuPriceUnitPoints
                        strSummary = "Trailing Profit Stop with a threshold of " & _
                            mafParamValue(0).ToString & _
                            " points, and a stop of " & _
                            mafParamValue(1).ToString & " points."
                    Case enuPriceUnit.enuPriceUnitPercent
                        strSummary = "Trailing Profit Stop with a threshold of " & _
                            mafParamValue(0).ToString & _
                            " percent, and a stop of " & _
                            mafParamValue(1).ToString & " percent."
                    Case enuPriceUnit.enuPriceUnitATR
                        strSummary = "Trailing Profit Stop with a threshold of " & _
                            mafParamValue(0).ToString & _
                            " ATR, and a stop of " & _
                            mafParamValue(1).ToString & " ATR."
                    Case enuPriceUnit.enuPriceUnitPip
                        strSummary = "Trailing Profit Stop with a threshold of " & _
                            mafParamValue(0).ToString & _
                            " PIPs, and a stop of " & _
                            mafParamValue(1).ToString & " PIPs."

                    Case Else
                        ' Any unit not listed trips a debug assertion and falls back to a sentence
                        ' with no unit word.
                        Debug.Assert(False, "")
                        strSummary = "Trailing Profit Stop with a threshold of " & _
                            mafParamValue(0).ToString & _
                            ", and a stop of " & _
                            mafParamValue(1).ToString & "."
                End Select

                Return strSummary

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, strAuxInfo)
                ' After a logged exception the getter returns Nothing, because no value was
                ' assigned.
                Call LogError(ex, Err.Number, Err.Description, _
                                ex.StackTrace & vbNewLine & vbNewLine & _
                                      "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strAuxInfo, False)
            End Try

        End Get
    End Property


#End Region

#Region "Exit Calculation Helper Procs"

    ''' <summary>
    ''' Scans bars from the entry bar to the end bar. On the first active bar whose price reaches
    ''' the trailing stop, it writes that bar and the profit-trail reason into tExitInfo and
    ''' returns. If no bar qualifies, nExitBar keeps the caller's value, and tExitInfo still carries
    ''' the threshold, the final loss levels and the bar where trailing began. tExitInfo.nExitBar is
    ''' read as the search limit, so callers must set it before calling.
    ''' </summary>
    Public Overrides Sub CalculateExit(ByVal bLong As Boolean, _
                                       ByVal oDP As CNSDPBase, _
                                       ByVal oIndicators As CIndicatorLibBase, _
                                       ByVal lEntryRec As Integer, _
                                       ByVal fEntryValue As Single, _
                                       ByVal bCloseThruStop As Boolean, _
                                       ByVal anLongAdvisor() As Short, _
                                       ByVal anShortAdvisor() As Short, _
                                       ByRef tExitInfo As INSStops.TypeExitInfo)

        Dim strAuxInfo As String = String.Empty

        Try

            Dim anClose(), anLow(), anHigh(), anOpen() As Single, nRec, nEndRec As Integer

            'ENTRY ADJUSTMENTS
            If lEntryRec <= 0 Then Exit Sub
            ' An entry bar of 0 or less is rejected because the entry options and the ATR read the
            ' bar before entry. With ATR units, a non-positive ATR period leaves no way to size
            ' distances. Both early returns leave tExitInfo untouched.
            If mafParamValue(2) <= 0 AndAlso mnUnit = enuPriceUnit.enuPriceUnitATR Then Exit Sub

            'INITIALIZE EXIT VALUES
            tExitInfo.bActive = mbActive

            'GET DATA ARRAYS
            If mafParamValue(3) > 0 Then
                ' Parameter 3 caps the scan. With entry bar 10, a limit of 3 and a caller exit bar
                ' of 20, the loop runs through bar 13 inclusive. A limit of 0, or one that would
                ' reach the caller's exit bar or beyond, keeps that exit bar.
                If lEntryRec + mafParamValue(3) < tExitInfo.nExitBar Then
                    nEndRec = lEntryRec + CInt(mafParamValue(3))
                Else
                    nEndRec = tExitInfo.nExitBar
                End If
            Else
                nEndRec = tExitInfo.nExitBar
            End If

            ' With close-through-stop set, both exit tests read closes, so a bar that only touches
            ' the stop intrabar without closing beyond it does not end the trade.
            If bCloseThruStop Then
                anHigh = oDP.ArrClose
                anLow = oDP.ArrClose
            Else
                anHigh = oDP.ArrHigh
                anLow = oDP.ArrLow
            End If

            ' With mbUseClosePrice both arrays are closes; otherwise anOpen holds highs and
            ' anClose holds lows. Longs test activation on anOpen and trail from anClose, while
            ' shorts test activation on anClose and trail from anOpen. Each side therefore
            ' activates on its favourable extreme and trails from its adverse one.
            If mbUseClosePrice Then
                anOpen = oDP.ArrClose
                anClose = oDP.ArrClose
            Else
                anOpen = oDP.ArrHigh
                anClose = oDP.ArrLow
            End If

            ' enuEntry keeps the passed fEntryValue. enuHighLow takes the prior low for longs and
            ' the prior high for shorts.
            Select Case mnEntryCalcOption
                ' enuOpen takes the entry bar's open and enuClose the previous bar's close. This
                ' re-derivation matches CalculateParam, CalculateThreshold and GetPlotInfo, so
                ' converted parameters and plotted levels agree with the exit computed here.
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

            'ADAPT STOP VALUE TO PRICE UNITS
            Dim fStopValue As Single = GetStop(oDP, lEntryRec, fEntryValue, mafParamValue(1))

            ' Worked long case in ATR units with ATR 1.5, entry 100, threshold 4 and trail 2.
            ' fStopValue is 3, the threshold level is 106 and the starting loss level is 97, each
            ' passed through RoundLevel with the tick size.
            If bLong Then
                '-------------------------------------------------------
                'LONG POSITION
                '-------------------------------------------------------

                'CALCULATE THRESHOLD
                '-------------------------------------------------------
                tExitInfo.fThreshold = RoundLevel( _
                                        fEntryValue + GetStop(oDP, lEntryRec, fEntryValue, mafParamValue(0)), _
                                        oDP.TickSize)

                'INITIALIZE TRAILING STOP LEVEL AND LOSS LEVELS
                '-------------------------------------------------------
                Dim fNewHighestHigh As Single
                ' The starting loss level sits one trail distance below entry. It is the level
                ' tested once trailing is active, until a higher candidate replaces it.
                fNewHighestHigh = fEntryValue - fStopValue
                tExitInfo.fCurrentLossLevel = _
                    RoundLevel(fNewHighestHigh, oDP.TickSize)
                ' Current and next start equal, so the first loop pass keeps the starting level.
                tExitInfo.fNextLossLevel = tExitInfo.fCurrentLossLevel


                'CHECK FOR EXIT BEGINNING ON THE NEXT BAR
                '--------------------------------------------------
                For nRec = lEntryRec To nEndRec

                    'INITIALIZE TRAILING STOP
                    tExitInfo.fCurrentLossLevel = tExitInfo.fNextLossLevel

                    'EXIT?
                    If tExitInfo.bActive Then

                        ' Exits are tested only on bars that were already active when the bar
                        ' began. On the bar that first crosses the threshold the ElseIf branch
                        ' runs instead, so the earliest exit is the following bar, unless mbActive
                        ' made the stop active from the start.
                        If anLow(nRec) <= tExitInfo.fCurrentLossLevel Then
                            tExitInfo.nExitBar = nRec
                            tExitInfo.nSigExit = enuStops.enuStopProfitTrail
                            ' Returning here skips the trailing update, so fNextLossLevel still
                            ' holds the level set on the previous bar.
                            Exit Sub
                        End If

                    ElseIf Not tExitInfo.bActive Then

                        'CHECK IF THRESHOLD IS CROSSED
                        tExitInfo.bActive = (anOpen(nRec) >= tExitInfo.fThreshold)

                        'SAVE BAR AT BEGINNING OF EXIT MODE
                        If tExitInfo.bActive Then tExitInfo.nActiveBar = nRec

                    End If

                    'SET TRAILING STOP LEVEL FOR NEXT BAR
                    fNewHighestHigh = anClose(nRec) - fStopValue
                    ' The update runs whether or not trailing is active, and the level only moves
                    ' up. With trail 3 and lows of 104 then 102, the next level becomes 101 and
                    ' then stays 101. The candidate goes to fNextLossLevel and is copied into
                    ' fCurrentLossLevel at the top of the next pass, so a bar's own price never
                    ' tightens the stop tested on that bar.
                    If fNewHighestHigh > tExitInfo.fCurrentLossLevel Then
                        tExitInfo.fNextLossLevel = _
                            RoundLevel(fNewHighestHigh, oDP.TickSize)

                    End If

                Next

            Else
                '-------------------------------------------------------
                'SHORT POSITION
                '-------------------------------------------------------

                'CALCULATE THRESHOLD
                '-------------------------------------------------------
                tExitInfo.fThreshold = RoundLevel( _
                                        fEntryValue - GetStop(oDP, lEntryRec, fEntryValue, mafParamValue(0)), _
                                        oDP.TickSize)

                'INITIALIZE TRAILING STOP LEVEL ANd LOSS LEVELS
                '-------------------------------------------------------
                Dim fNewLowestLow As Single
                ' Mirror of the long case: with entry 100, trail 3 and threshold 6, the threshold
                ' level is 94 and the starting loss level is 103.
                fNewLowestLow = fEntryValue + fStopValue
                tExitInfo.fCurrentLossLevel = _
                    RoundLevel(fNewLowestLow, oDP.TickSize)
                tExitInfo.fNextLossLevel = tExitInfo.fCurrentLossLevel


                'CHECK FOR EXIT BEGINNING ON THE NEXT BAR
                '--------------------------------------------------
                For nRec = lEntryRec To nEndRec

                    'INITIALIZE TRAILING STOP
                    tExitInfo.fCurrentLossLevel = tExitInfo.fNextLossLevel

                    'EXIT?

                    If tExitInfo.bActive Then

                        ' An exit needs a high (or close) at or above the loss level on a bar that
                        ' was already active.
                        If anHigh(nRec) >= tExitInfo.fCurrentLossLevel Then
                            tExitInfo.nExitBar = nRec
                            tExitInfo.nSigExit = enuStops.enuStopProfitTrail
                            Exit Sub
                        End If

                    ElseIf Not tExitInfo.bActive Then

                        'CHECK IF THRESHOLD IS CROSSED
                        tExitInfo.bActive = (anClose(nRec) <= tExitInfo.fThreshold)

                        'SAVE BAR AT BEGINNING OF EXIT MODE
                        If tExitInfo.bActive Then tExitInfo.nActiveBar = nRec

                    End If

                    'SET TRAILING STOP LEVEL FOR NEXT BAR
                    fNewLowestLow = anOpen(nRec) + fStopValue
                    ' For shorts the level only moves down, following highs (or closes) plus the
                    ' trail distance.
                    If fNewLowestLow < tExitInfo.fCurrentLossLevel Then
                        tExitInfo.fNextLossLevel = _
                            RoundLevel(fNewLowestLow, oDP.TickSize)

                    End If

                Next

            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, strAuxInfo)
            Call LogError(ex, Err.Number, Err.Description, _
                            ex.StackTrace & vbNewLine & vbNewLine & _
                                  "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strAuxInfo, False)
        End Try

    End Sub


#End Region

#Region "Parameter Calculation Helper Procs"

    ''' <summary>
    ''' Works the other way from GetStop for the trail parameter. It measures how far a stop level
    ''' on the losing side lies from the re-derived entry price, then stores that distance in
    ''' parameter 1 in the current unit. For example, a long entry at 100 with stop level 97 gives a
    ''' cushion of 3, which is a trail of 2 with ATR 1.5, or 3 in percent units.
    ''' </summary>
    Public Overrides Sub CalculateParam(ByVal fEntryValue As Single, _
                                        ByRef fStopLevel As Single, _
                                        ByVal oDP As CNSDPBase, _
                                        ByVal oIndicators As CIndicatorLibBase, _
                                        ByVal lEntryRec As Integer, _
                                        ByVal lEndRec As Integer, _
                                        ByVal bLong As Boolean)
        Dim strAuxInfo As String = String.Empty

        Try

            Dim fStop As Single

            'ADJUSTMENTS

            If lEntryRec <= 0 Then Exit Sub

            ' These early returns leave parameter 1 unchanged.
            If mafParamValue(2) <= 0 AndAlso mnUnit = enuPriceUnit.enuPriceUnitATR Then Exit Sub


            'ADJUST ENTRY VALUE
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

            'UPDATE STOP LEVEL VARIABLE
            If bLong Then
                ' The cushion is positive when the stop lies below entry for longs or above it for
                ' shorts.
                fStop = GetCushion(lEntryRec, lEndRec, fEntryValue, fStopLevel, bLong)
            Else
                fStop = GetCushion(lEntryRec, lEndRec, fEntryValue, fStopLevel, bLong)
            End If

            'STORE NEW STOP PERCENTAGE VALUE
            If mnUnit = enuPriceUnit.enuPriceUnitATR Then
                Dim fATR As Single
                fATR = oDP.ATREx(lEntryRec - 1, mafParamValue(2))
                ' An ATR outside the accepted range, or not positive, leaves parameter 1
                ' unchanged. GetStop instead falls back to 1% of the entry price in that case.
                If fATR > -1.0E+38 And fATR < 1.0E+38 And fATR > 0 Then
                    mafParamValue(1) = fStop / fATR
                End If
            ElseIf mnUnit = enuPriceUnit.enuPriceUnitPercent Then
                mafParamValue(1) = 100 * fStop / fEntryValue
            ElseIf mnUnit = enuPriceUnit.enuPriceUnitPip AndAlso oDP.SymbolType = enuSymbolType.enuSymbolTypeForex Then
                ' Pip conversion applies only to forex symbols. Other symbols under the pip unit
                ' fall through to the raw price distance, as in GetStop.
                mafParamValue(1) = fStop / CSng(oDP.ProfitData.Pip)
            Else
                mafParamValue(1) = fStop
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, strAuxInfo)
            Call LogError(ex, Err.Number, Err.Description, _
                            ex.StackTrace & vbNewLine & vbNewLine & _
                                  "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strAuxInfo, False)
        End Try

    End Sub


    ''' <summary>
    ''' Works the other way from GetStop for the threshold parameter. Here fStopLevel is a level on
    ''' the profitable side, above entry for longs and below for shorts, and its distance from the
    ''' re-derived entry is stored in parameter 0 in the current unit. For example, a long entry at
    ''' 100 with level 106 and ATR 1.5 gives 4, and so does a short entry at 100 with level 94.
    ''' </summary>
    Public Overrides Sub CalculateThreshold(ByVal fEntryValue As Single, _
                                        ByRef fStopLevel As Single, _
                                        ByVal oDP As CNSDPBase, _
                                        ByVal oIndicators As CIndicatorLibBase, _
                                        ByVal lEntryRec As Integer, _
                                        ByVal lEndRec As Integer, _
                                        ByVal bLong As Boolean)
        Dim strAuxInfo As String = String.Empty

        Try

            'ADJUSTMENTS

            If lEntryRec <= 0 Then Exit Sub
            ' A non-positive level is treated as unset and leaves parameter 0 unchanged.
            If fStopLevel <= 0 Then Exit Sub
            If mafParamValue(2) <= 0 AndAlso mnUnit = enuPriceUnit.enuPriceUnitATR Then Exit Sub


            'ADJUST ENTRY VALUE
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

            Dim fCurrentCushion As Single

            ' IIf evaluates both branch expressions and returns Object, which is converted back to
            ' Single on assignment.
            fCurrentCushion = Microsoft.VisualBasic.IIf(bLong, _
                            fStopLevel - fEntryValue, _
                            fEntryValue - fStopLevel)

            'STORE NEW STOP VALUE AND CALCULATE NEW STOP PERCENTAGE VALUE
            If mnUnit = enuPriceUnit.enuPriceUnitATR Then
                Dim fATR As Single
                fATR = oDP.ATREx(lEntryRec - 1, mafParamValue(2))
                ' As in CalculateParam, an unusable ATR leaves parameter 0 unchanged.
                If fATR > -1.0E+38 And fATR < 1.0E+38 And fATR > 0 Then
                    mafParamValue(0) = fCurrentCushion / fATR
                End If
            ElseIf mnUnit = enuPriceUnit.enuPriceUnitPercent Then
                mafParamValue(0) = 100 * fCurrentCushion / fEntryValue
            ElseIf mnUnit = enuPriceUnit.enuPriceUnitPip AndAlso oDP.SymbolType = enuSymbolType.enuSymbolTypeForex Then
                mafParamValue(0) = fCurrentCushion / CSng(oDP.ProfitData.Pip)
            Else
                'ELSE STORE NEW STOP VALUE
                mafParamValue(0) = fCurrentCushion
            End If


        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, strAuxInfo)
            Call LogError(ex, Err.Number, Err.Description, _
                            ex.StackTrace & vbNewLine & vbNewLine & _
                                  "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strAuxInfo, False)
        End Try

    End Sub


#End Region

#Region "Private Support Functions"

    ''' <summary>
    ''' Returns the distance from entry to a protective stop, positive when the stop is on the
    ''' losing side. A long at 100 with stop 97 gives 3, and so does a short at 100 with stop 103.
    ''' fEntryValue is passed ByRef but only read.
    ''' </summary>
    Private Function GetCushion(ByVal lEntry As Integer, _
                                ByVal lEnd As Integer, _
                                ByRef fEntryValue As Single, _
                                ByVal fStopLevel As Single, _
                                ByVal bLong As Boolean) As Single

        Dim fCushion As Single
        fCushion = Microsoft.VisualBasic.IIf(bLong, _
                                              fEntryValue - fStopLevel, _
                                              fStopLevel - fEntryValue)
        Return fCushion

    End Function


    ''' <summary>
    ''' Turns a parameter value into a price distance in the current unit, using ATREx at the bar
    ''' before entry with parameter 2 as its period. For example, ATR 1.5 and value 2 give 3, and
    ''' the percent unit with entry 50 and value 4 gives 2. Pips on a forex symbol are multiplied by
    ''' the pip size. Any other unit, or pips on a non-forex symbol, returns the value unchanged as
    ''' a price distance.
    ''' </summary>
    Private Function GetStop(ByVal oDP As CNSDPBase, _
                             ByVal lEntryRec As Integer, _
                             ByVal fEntryValue As Single, _
                             ByVal fValue As Single) As Single
        Dim fStopValue As Single
        If mnUnit = enuPriceUnit.enuPriceUnitATR Then
            Dim fATR As Single
            fATR = oDP.ATREx(lEntryRec - 1, mafParamValue(2))
            ' An ATR outside the accepted range, or not positive, falls back to 1% of the entry
            ' price whatever fValue is; for example, entry 80 gives 0.8.
            If fATR > -1.0E+38 And fATR < 1.0E+38 And fATR > 0 Then
                fStopValue = fValue * fATR
            Else
                fStopValue = fEntryValue * 0.01F
            End If
        ElseIf mnUnit = enuPriceUnit.enuPriceUnitPercent Then
            fStopValue = fEntryValue * fValue / 100
        ElseIf mnUnit = enuPriceUnit.enuPriceUnitPip AndAlso oDP.SymbolType = enuSymbolType.enuSymbolTypeForex Then
            fStopValue = fValue * CSng(oDP.ProfitData.Pip)
        Else
            fStopValue = fValue
        End If
        Return fStopValue
    End Function

#End Region

#Region "Plot Helper Procs"

    ''' <summary>
    ''' Draws the lines built by GetPlotInfo over every record from 0 to the last, using the line
    ''' colour, style and width arrays held by the base.
    ''' </summary>
    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, _
                                        ByVal oSignals As CSignalsBase, _
                                        ByVal oIndicators As CIndicatorLibBase, _
                                        ByVal oPlot As CSystemPlotBase, _
                                        ByVal anLongAdvisor() As Short, _
                                        ByVal anShortAdvisor() As Short)

        Dim strAuxInfo As String = String.Empty

        Try

            Dim nNumPoints, nStartRec, nEndRec As Integer

            Dim afX()(), afY()() As Single
            Dim anLineStyle() As Short
            Dim anNumPoints() As Integer

            nStartRec = 0
            nEndRec = oDP.NumRec - 1

            'Calculate the number of lines to plot, and populate the line location arrays

            nNumPoints = GetPlotInfo(oDP, oSignals, oIndicators, anLongAdvisor, anShortAdvisor, afX, afY, anLineStyle, anNumPoints)


            'Plot the trailing stop line
            PlotPriceMultiPolyLine(oPlot, nStartRec, nEndRec, _
                                   afX, afY, _
                                   anNumPoints, anLineStyle, _
                                   nNumPoints, _
                                   manLineColor, manLineStyle, manLineWidth)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, strAuxInfo)
            Call LogError(ex, Err.Number, Err.Description, _
                            ex.StackTrace & vbNewLine & vbNewLine & _
                                  "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strAuxInfo, False)
        End Try

    End Sub


    ''' <summary>
    ''' Replays the trailing rules over every trade returned by oSignals to fill the polyline
    ''' arrays. It returns the count built up by PlotPolyLine, or 0 when there is no data or no ATR
    ''' period. Each trade yields a style 1 segment from entry to activation and a style 0 segment
    ''' from activation to the trade's last bar. No exit crossing is searched for here; each trade
    ''' is drawn up to its next entry bar or its bar limit.
    ''' </summary>
    Public Overrides Function GetPlotInfo(ByVal oDP As CNSDPBase, _
                                        ByVal oSignals As CSignalsBase, _
                                        ByVal oIndicators As CIndicatorLibBase, _
                                        ByVal anLongAdvisor() As Short, _
                                        ByVal anShortAdvisor() As Short, _
                                        ByRef afX()() As Single, _
                                        ByRef afY()() As Single, _
                                        ByRef anStyleIndex() As Short, _
                                        ByRef anNumPoints() As Integer) As Integer

        Dim strAuxInfo As String = String.Empty

        Try

            Dim nNumPoints As Integer

            If oDP.NumRec <= 0 Then Return 0
            If mafParamValue(2) <= 0 AndAlso mnUnit = enuPriceUnit.enuPriceUnitATR Then Return 0

            'Get arrays for indicators

            Dim anLow(), anOpen() As Single

            ' Here anLow plays the role anClose has in CalculateExit: with mbUseClosePrice both
            ' arrays are closes, otherwise they are highs and lows.
            If mbUseClosePrice Then
                anOpen = oDP.ArrClose
                anLow = oDP.ArrClose
            Else
                anOpen = oDP.ArrHigh
                anLow = oDP.ArrLow
            End If

            'Dimension Arrays for plotting

            Dim afY1(oDP.NumRec - 1), afY2(oDP.NumRec - 1) As Single

            'Dimension working variables
            Dim bLong As Boolean
            Dim nEntryBar, nStopBar, nCalcBar, nExitBar, nNextEntryBar, nNextExitBar As Integer
            Dim fStop, fEntry, fStopSide, fCurrentStop As Single


            'get first signal
            Dim bTrade As Boolean = oSignals.GetNextTrade(0, nEntryBar, nNextEntryBar, nNextExitBar, _
                                                    nExitBar, fEntry, bLong)

            ' Trades are fetched one at a time, each search starting from the previous trade's
            ' next-exit bar. An entry on bar 0 ends the loop, because the entry options read the
            ' bar before entry.
            While bTrade And nEntryBar > 0

                ' The fixed exit check below ends a trade's lines param 3 bars after its entry, as
                ' in CalculateExit.
                nStopBar = 0


                'CHECK FOR FIXED EXIT BAR
                If mafParamValue(3) > 0 _
                    AndAlso _
                    nNextEntryBar > nEntryBar + mafParamValue(3) Then nNextEntryBar = nEntryBar + CInt(mafParamValue(3))


                ' Uses the same entry re-derivation as CalculateExit, so plotted levels match the
                ' computed exit.
                Select Case mnEntryCalcOption
                    Case INSStops.enuEntryCalcOptions.enuOpen
                        fEntry = oDP.Open(nEntryBar)
                    Case INSStops.enuEntryCalcOptions.enuClose
                        fEntry = oDP.Close(nEntryBar - 1)
                    Case INSStops.enuEntryCalcOptions.enuHighLow
                        If bLong Then
                            fEntry = oDP.Low(nEntryBar - 1)
                        Else
                            fEntry = oDP.High(nEntryBar - 1)
                        End If
                    Case INSStops.enuEntryCalcOptions.enuEntry
                    Case Else
                        Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
                End Select


                'ADAPT STOP VALUE TO PRICE UNITS
                Dim fStopValue As Single = GetStop(oDP, nEntryBar, fEntry, mafParamValue(1))


                'Initialize plot values
                fCurrentStop = IIf(bLong, fEntry + GetStop(oDP, nEntryBar, fEntry, mafParamValue(0)), _
                                          fEntry - GetStop(oDP, nEntryBar, fEntry, mafParamValue(0)))
                ' fCurrentStop is the threshold level that starts trailing, and fStop is the
                ' trailing level, which begins one trail distance against entry. A long at 100
                ' with distances 6 and 3 gives 106 and 97.
                fStopSide = IIf(bLong, fEntry - fStopValue, _
                                    fEntry + fStopValue)
                fStop = RoundLevel(fStopSide, oDP.TickSize)
                afY2(nEntryBar) = fStop


                'set loop conditions
                For nCalcBar = nEntryBar To nNextEntryBar
                    ' In VB, And binds tighter than Or. This condition therefore holds for a long
                    ' whose anOpen is at or above the threshold, a short whose anLow is at or
                    ' below it, or any trade when mbActive is set. nStopBar <= 0 keeps only the
                    ' first such bar.
                    If (bLong And anOpen(nCalcBar) >= fCurrentStop Or Not bLong And anLow(nCalcBar) <= fCurrentStop Or mbActive) And nStopBar <= 0 Then
                        nStopBar = nCalcBar
                    End If

                    If nStopBar > 0 Then
                        afY1(nCalcBar) = fStop
                    End If
                    ' afY2 is filled on every bar and afY1 only from activation on. Each holds the
                    ' level from before this bar's update, which matches the one-bar lag in
                    ' CalculateExit.
                    afY2(nCalcBar) = fStop

                    ' The candidate is low minus the trail for longs, or high (or close) plus the
                    ' trail for shorts, rounded to the tick size. The next line keeps it only when
                    ' it tightens the stop.
                    fStopSide = RoundLevel(IIf(bLong, anLow(nCalcBar) - fStopValue, anOpen(nCalcBar) + fStopValue), oDP.TickSize)
                    If bLong And fStopSide > fStop Or Not bLong And fStopSide < fStop Then fStop = fStopSide

                Next nCalcBar

                ' A trade that never activates gets its last bar as nStopBar, so the style 1
                ' segment covers the whole trade.
                If nStopBar = 0 Then nStopBar = nNextEntryBar

                'Plot pre and post trailing stop waypoints

                PlotPolyLine(nEntryBar, nStopBar, afY2, 1, _
                             afX, afY, anNumPoints, anStyleIndex, nNumPoints)


                ' Draws the style 0 segment from activation to the trade's last bar; the two
                ' segments share the activation bar.
                If nStopBar > 0 Then
                    PlotPolyLine(nStopBar, nNextEntryBar, afY1, 0, _
                                 afX, afY, anNumPoints, anStyleIndex, nNumPoints)
                End If


                'get next signal
                bTrade = oSignals.GetNextTrade(nNextExitBar, nEntryBar, nNextEntryBar, nNextExitBar, _
                                                nExitBar, fEntry, bLong)


            End While

            ' After a logged exception the function falls through and returns 0, the Integer
            ' default.
            Return nNumPoints

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, strAuxInfo)
            Call LogError(ex, Err.Number, Err.Description, _
                            ex.StackTrace & vbNewLine & vbNewLine & _
                                  "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strAuxInfo, False)
        End Try

    End Function


#End Region

End Class
