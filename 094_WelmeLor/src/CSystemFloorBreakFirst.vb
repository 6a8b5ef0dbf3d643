' Generates trade signals from floor-pivot levels. Each session's pivots come from the previous
' session's high, low and last close, and a close crossing below S1 gives a short signal while a
' close crossing above R1 gives a long one. RunSignals walks the data one session at a time, using
' FindLastOpen, FindSessionOpen and FindSessionEnd to find the boundaries and GetRange to collect
' the prior session's prices. The field mnPrevOpenBar carries each session's start into the next
' pass of the loop. A session only produces signals once an earlier session has set a pivot range,
' and, when the percent filter is on, only if its range is narrower than that earlier one by more
' than Percent percent.
Option Strict On

Imports EldeLin

Public Class CSystemFloorBreakFirst
    Inherits CSystemBase

    ''' <summary>
    ''' Names the system, its lines and its parameters for the host, in the order the code reads
    ''' manLine*(0..6) and mafParamValue(0..1).
    ''' </summary>
    Public Sub New()
        InitializeSystem(enuSystemClass.enuSystemClassTrend)
        InitializeDescription("Floor Pivot First Break", "FPB1", "Breaks of the first support and resistance of the previous session")
        InitializeDisplaySettings(7, New String() {"S1", "S2", "R1", "R2", "P", "B", "T"})
        ' Both parameters default to 0. With UsePercent false, every session after the one that
        ' seeds the range is scanned for breaks.
        InitializeParameters(2, New String() {"Percent", "Use Percent"}, _
            New enuParamType() {enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeBoolean}, _
            New Single() {0, 0})
    End Sub

#Region " Member Variables "
    ''' <summary>
    ''' The start bar of the session processed on the previous pass. RunSignals sets it to -1 before
    ''' its loop, so GetRange has no prior session on the first pass.
    ''' </summary>
    Private mnPrevOpenBar As Integer
#End Region

#Region " Overrides "
    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
        Const FUNC_NAME As String = "CSystemFloorBreakFirst.CreatePlot()"

        Dim sNatExcStack As String = String.Empty

        Try
            ' Covers the whole series and draws the S1 and R1 lines as well as adding signals.
            RunSignals(0, oDP.NumRec, oDP, CSng(ParameterValue(0)), _
                 CBool(ParameterValue(1)), oSignals, _
                 oIndicators, oPlot, True, manLineColor, manLineStyle, manLineWidth)

        Catch exc As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNatExcStack)
            ' Only exceptions the native filter accepts reach this handler; the filter also fills
            ' sNatExcStack, which is added to the log. Other exceptions propagate to the caller.
            modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNatExcStack, False)
        End Try
    End Sub

    Public Overrides Sub CreateSignals( _
            ByVal nStartRec As Integer, _
            ByVal nEndRec As Integer, _
            ByVal oDP As CNSDPBase, _
            ByVal oSignals As CSignalsBase, _
            ByVal oIndicators As CIndicatorLibBase)
        Const FUNC_NAME As String = "CSystemFloorBreakFirst.CreateSignals()"

        Dim sNatExcStack As String = String.Empty

        Try
            ' Passes no plot object and bPlot False, so only signals are added for the requested
            ' record range.
            RunSignals(nStartRec, nEndRec, oDP, CSng(ParameterValue(0)), _
                 CBool(ParameterValue(1)), oSignals, _
                 oIndicators, Nothing, False, manLineColor, manLineStyle, manLineWidth)

        Catch exc As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNatExcStack)
            modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNatExcStack, False)
        End Try
    End Sub

    Public Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer
        Const FUNC_NAME As String = "CSystemFloorBreakFirst.WarmupPeriod()"

        Dim sNatExcStack As String = String.Empty

        Try
            ' A fixed 500 bars, whatever afMaxParam holds.
            Return 500

        Catch exc As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNatExcStack)
            modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNatExcStack, False)
        End Try
    End Function

#End Region

#Region " Private Methods "
    Private Sub RunSignals(
            ByVal nStartRec As Integer, _
            ByVal nEndRec As Integer, _
            ByVal oDP As CNSDPBase, _
            ByVal Percent As Single, _
            ByVal UsePercent As Boolean, _
            ByVal oSignals As CSignalsBase, _
            ByVal oIndicators As CIndicatorLibBase, _
            ByVal oPlot As CSystemPlotBase, _
            ByVal bPlot As Boolean, _
            ByVal anColor() As Integer, _
            ByVal anStyle() As enuLineStyle, _
            ByVal anWidth() As Short)

        Dim nBar As Integer
        Dim fR1 As Single
        Dim fR2 As Single
        Dim fS1 As Single
        Dim fS2 As Single
        Dim fP As Single
        Dim fB As Single
        Dim fT As Single

        Dim nEnd As Integer
        Dim fHigh As Single
        Dim fLow As Single
        Dim fClose As Single
        Dim fOldRange As Single
        Dim fRange As Single

        ' Monthly data and non-time-based periods produce nothing: no plot and no signals.
        If oDP.Periodicity <> enuPeriodicity.enuPeriodMonthly AndAlso _
               oDP.Period.TimeBased = True Then

            mnPrevOpenBar = -1

            ' Find bar for first pivot calculation
            nBar = FindLastOpen(oDP, nStartRec)
            ' A return of 0 means "not found", so the search falls back to the next session open
            ' at or after nStartRec.
            If nBar = 0 Then
                nBar = FindSessionOpen(oDP, nStartRec)
            End If

            Do
                ' Find session end
                nEnd = FindSessionEnd(oDP, nBar)
                ' This is False on the first pass (mnPrevOpenBar is still -1), so the first
                ' session only records its start bar.
                If GetRange(oDP, nBar, fHigh, fLow, fClose) = True Then
                    ' Pivots
                    FloorPivotLevels(fHigh, fLow, fClose, fR1, fR2, _
                        fS1, fS2, fP, fB, fT)

                    ' Plot pivots?
                    If bPlot = True Then
                        ' Index 0 and index 2 of the line settings match the "S1" and "R1" display
                        ' names given in the constructor.
                        oPlot.PlotPriceLineEx(nBar, fS1, enuBarPos.enuBarPosLeft, _
                            nEnd, fS1, enuBarPos.enuBarPosRight, _
                            anColor(0), anStyle(0), anWidth(0))
                        oPlot.PlotPriceLineEx(nBar, fR1, enuBarPos.enuBarPosLeft, _
                            nEnd, fR1, enuBarPos.enuBarPosRight,
                            anColor(2), anStyle(2), anWidth(2))
                    End If

                    ' Range is bounded by session
                    If nBar < nStartRec Then
                        nBar = nStartRec
                    End If
                    ' Clamping keeps the break scan inside the requested records. Once nEnd is
                    ' clamped to nEndRec, nBar becomes nEndRec + 1 and the loop stops.
                    If nEnd > nEndRec Then
                        nEnd = nEndRec
                    End If

                    ' Keeps fT at or above fB, so fRange is never negative.
                    If fB > fT Then
                        Dim fSwap As Single

                        fSwap = fT
                        fT = fB
                        fB = fSwap
                    End If

                    ' Are we too small?
                    If fRange = 0 Then
                        ' The first session that has a range only seeds fRange and produces no
                        ' signals. A later range of exactly zero also lands here and re-seeds it.
                        fRange = fT - fB
                    Else
                        fOldRange = fRange
                        fRange = fT - fB
                        ' Example with an old range of 10 and Percent 20: the threshold is 10 -
                        ' 10/100*20 = 8, so a new range of 7 scans for breaks and a range of 9
                        ' does not.
                        If (UsePercent = False) OrElse (fRange < fOldRange - (fOldRange / 100 * Percent)) Then
                            ' Checking for breaks through the levels
                            For nIndex As Integer = nBar + 1 To nEnd
                                ' Because of ElseIf, a bar gets at most one signal, and a cross
                                ' below S1 is tested first.
                                If (oDP.Close(nIndex - 1) >= fS1 And _
                                        oDP.Close(nIndex) < fS1) Then
                                    oSignals.AddSignal(enuSignals.enuSignalsShort, _
                                        nIndex)
                                ElseIf (oDP.Close(nIndex - 1) <= fR1 And _
                                        oDP.Close(nIndex) > fR1) Then
                                    oSignals.AddSignal(enuSignals.enuSignalsLong, nIndex)
                                End If
                            Next
                        End If
                    End If
                End If

                ' The next pass's GetRange reads from this bar. After clamping, this can be
                ' nStartRec rather than the true session open.
                mnPrevOpenBar = nBar
                ' The loop continues with the first bar after this session.
                nBar = nEnd + 1
            Loop While nBar < nEndRec
        End If
    End Sub

    Private Function FindSessionOpen(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer) As Integer
        Dim dtTemp As Date

        ' With one record or none there is no next session, so 0 is returned, which callers read
        ' as "none".
        If oDP.NumRec <= 1 Then
            Return 0
        End If

        ' Validate the bar
        If nStartRec < 0 Then
            nStartRec = 0
        ElseIf nStartRec >= oDP.NumRec Then
            ' A start beyond the data returns the last index without any date search.
            Return oDP.NumRec - 1
        End If

        ' First round the date to the lastest Open date
        ' and then search for the end of the session for the day
        dtTemp = oDP.Date(nStartRec)
        Select Case oDP.Periodicity
            Case enuPeriodicity.enuPeriodMinutes
                ' Intraday data is rounded to the close of its trading day, so the search target
                ' is the next day's open.
                dtTemp = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).MakeCloseDate(dtTemp)
            Case enuPeriodicity.enuPeriodDaily
                ' Daily bars treat a month as the session. The date moves back to day 1, forward
                ' one month, then back one second, giving the last second of the bar's month.
                dtTemp = dtTemp.Date
                dtTemp = dtTemp.AddDays(-(dtTemp.Day - 1))
                dtTemp = dtTemp.AddMonths(1)
                dtTemp = dtTemp.AddSeconds(-1)
            Case enuPeriodicity.enuPeriodMonthly
                ' The same rounding applied to a year, giving its last second.
                dtTemp = dtTemp.Date
                dtTemp = dtTemp.AddDays(-(dtTemp.DayOfYear - 1))
                dtTemp = dtTemp.AddYears(1)
                dtTemp = dtTemp.AddSeconds(-1)
        End Select

        ' Moves from the session's end to the next trade date.
        dtTemp = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).NextTradeDate(dtTemp)

        nStartRec = oDP.FindRecordByDate(dtTemp)
        ' If the found record is earlier than the target date, the next record is the open. When
        ' it is already the last record there is no next session, and 0 is returned.
        If oDP.Date(nStartRec) < dtTemp Then
            If nStartRec = oDP.NumRec - 1 Then
                nStartRec = 0
            Else
                nStartRec += 1
            End If
        End If

        Return nStartRec

    End Function

    Private Function FindLastOpen(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer) As Integer
        Dim dtTemp As Date
        Dim nBar As Integer

        If oDP.NumRec <= 1 Then
            Return 0
        End If

        ' Validate the bar
        If nStartRec <= 0 Then
            ' A start at or before record 0 returns 0, which RunSignals reads as "not found".
            Return 0
        ElseIf nStartRec >= oDP.NumRec Then
            nStartRec = oDP.NumRec - 1
        End If

        dtTemp = oDP.Date(nStartRec)

        Select Case oDP.Periodicity
            Case enuPeriodicity.enuPeriodDaily
                ' Moves back to the first day of the month, keeping the time of day, to match the
                ' monthly sessions used for daily data in FindSessionOpen.
                dtTemp = dtTemp.AddDays(-(dtTemp.Day - 1))
            Case enuPeriodicity.enuPeriodMonthly
                dtTemp = dtTemp.AddDays(-(dtTemp.DayOfYear - 1))
        End Select

        ' Rounds to the opening time of the session that contains the start bar.
        dtTemp = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).MakeOpenDate(dtTemp)
        oDP.TradePeriod(oDP.Periodicity, oDP.Compression).PrevTradeDate(dtTemp)

        nBar = oDP.FindRecordByDate(dtTemp)

        ' Need to correct the index?
        If nBar < 0 OrElse dtTemp > oDP.Date(nBar) Then
            ' When the search lands before the target date, or returns -1, the next record is the
            ' first bar of the session.
            nBar = nBar + 1
        End If

        Return nBar
    End Function

    Private Function FindSessionEnd(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer) As Integer
        ' A session ends one bar before the next session's open. When there is no next open (0),
        ' the session runs to the last record.
        FindSessionEnd = FindSessionOpen(oDP, nStartRec)

        If FindSessionEnd = 0 Then
            FindSessionEnd = oDP.NumRec - 1
        Else
            FindSessionEnd = FindSessionEnd - 1
        End If
    End Function

    Private Function GetRange( _
             ByVal oDP As CNSDPBase, _
             ByVal nStartBar As Integer, _
             ByRef fHighestHigh As Single, _
             ByRef fLowestLow As Single, _
             ByRef fClose As Single) As Boolean

        Dim fHighs() As Single
        Dim fLows() As Single

        ' Offset one bar from the pivot open
        nStartBar = nStartBar - 1

        ' The session starting at bar 0 has no earlier bar to take a close from.
        If nStartBar < 0 Then
            ' No prices to get
            Return False
        End If

        If mnPrevOpenBar < 0 Then
            ' No prices to get
            Return False
        End If

        ' Get the close on the day
        fClose = oDP.Close(nStartBar)

        ' Retrieve high/low data for this trading session
        ReDim fHighs(nStartBar - mnPrevOpenBar)
        ' The arrays cover bars mnPrevOpenBar through nStartBar inclusive. For example, 10 to 19
        ' gives 10 elements. If nStartBar is exactly one less than mnPrevOpenBar, both arrays are
        ' empty.
        ReDim fLows(nStartBar - mnPrevOpenBar)

        ' Copies are taken so that sorting cannot reorder the data provider's arrays.
        System.Array.Copy(oDP.ArrHigh(), mnPrevOpenBar, fHighs, 0, fHighs.Length)
        System.Array.Copy(oDP.ArrLow(), mnPrevOpenBar, fLows, 0, fLows.Length)

        ' After sorting, the last high is the session maximum and the first low is the session
        ' minimum.
        System.Array.Sort(fHighs)
        System.Array.Sort(fLows)

        ' An empty slice gives no range, so no pivots are computed.
        If fHighs.Length = 0 Then
            Return False
        Else
            fHighestHigh = fHighs(fHighs.Length - 1)
            fLowestLow = fLows(0)
            Return True
        End If

    End Function

    Private Sub FloorPivotLevels(ByVal fHigh As Single, ByVal fLow As Single, _
                                 ByVal fClose As Single, ByRef fR1 As Single, _
                                 ByRef fR2 As Single, ByRef fR3 As Single, _
                                 ByRef fR4 As Single, ByRef fS1 As Single, _
                                 ByRef fS2 As Single, ByRef fS3 As Single, _
                                 ByRef fS4 As Single, ByRef fP As Single, _
                                 ByRef fB As Single, ByRef fT As Single)
        ' Worked example with H=110, L=90, C=106: P=102, B=100 and T=104. The B-to-T band is what
        ' RunSignals measures as the range (4).
        fP = (fHigh + fLow + fClose) / 3
        fB = (fHigh + fLow) / 2
        ' T mirrors B around P, so P always sits midway between B and T. The swap that follows
        ' puts the lower of the two in B.
        fT = fP - fB + fP
        If fB > fT Then
            Dim fSwap As Single
            fSwap = fT
            fT = fB
            fB = fSwap
        End If
        ' With the example values, R1 = 204 - 90 = 114 and S1 = 204 - 110 = 94.
        fR1 = 2 * fP - fLow
        fS1 = 2 * fP - fHigh
        ' R2 and S2 sit a full high-low range from P. With the example values, R2 = 102 + 20 = 122
        ' and S2 = 102 - 20 = 82.
        fR2 = fP - fS1 + fR1
        fS2 = fP - (fR1 - fS1)
        ' With the example values, R3 = 110 + 24 = 134 and S3 = 90 - 16 = 74.
        fR3 = 2 * (fP - fLow) + fHigh
        fS3 = fLow - 2 * (fHigh - fP)
        ' R4 and S4 extend R3 and S3 by the gaps R2-R1 and S1-S2. With the example values, R4 =
        ' 142 and S4 = 62.
        fR4 = fR2 - fR1 + fR3
        fS4 = fS3 - (fS1 - fS2)
    End Sub


    Private Sub FloorPivotLevels(ByVal fHigh As Single, ByVal fLow As Single, _
                                 ByVal fClose As Single, ByRef fR1 As Single, _
                                 ByRef fR2 As Single, ByRef fR3 As Single, _
                                 ByRef fS1 As Single, ByRef fS2 As Single, _
                                 ByRef fS3 As Single)
        Dim fP As Single
        Dim fB As Single
        Dim fT As Single

        ' The same arithmetic as above, with P, B and T kept in locals and only levels 1 to 3
        ' returned.
        fP = (fHigh + fLow + fClose) / 3
        fB = (fHigh + fLow) / 2
        fT = fP - fB + fP
        If fB > fT Then
            Dim fSwap As Single
            fSwap = fT
            fT = fB
            fB = fSwap
        End If

        fR1 = 2 * fP - fLow
        fS1 = 2 * fP - fHigh
        fR2 = fP - fS1 + fR1
        fS2 = fP - (fR1 - fS1)
        fR3 = 2 * (fP - fLow) + fHigh
        fS3 = fLow - 2 * (fHigh - fP)
    End Sub


    Private Sub FloorPivotLevels(ByVal fHigh As Single, ByVal fLow As Single, _
                                 ByVal fClose As Single, ByRef fR1 As Single, _
                                 ByRef fR2 As Single, ByRef fR3 As Single, _
                                 ByRef fR4 As Single, ByRef fS1 As Single, _
                                 ByRef fS2 As Single, ByRef fS3 As Single, _
                                 ByRef fS4 As Single)
        Dim fP As Single
        Dim fB As Single
        Dim fT As Single

        ' The same arithmetic, returning levels 1 to 4 and keeping P, B and T in locals.
        fP = (fHigh + fLow + fClose) / 3
        fB = (fHigh + fLow) / 2
        fT = fP - fB + fP
        If fB > fT Then
            Dim fSwap As Single
            fSwap = fT
            fT = fB
            fB = fSwap
        End If

        fR1 = 2 * fP - fLow
        fS1 = 2 * fP - fHigh
        fR2 = fP - fS1 + fR1
        fS2 = fP - (fR1 - fS1)
        fR3 = 2 * (fP - fLow) + fHigh
        fS3 = fLow - 2 * (fHigh - fP)
        fR4 = fR2 - fR1 + fR3
        fS4 = fS3 - (fS1 - fS2)
    End Sub

    Private Sub FloorPivotLevels(ByVal fHigh As Single, ByVal fLow As Single, _
                                 ByVal fClose As Single, ByRef fR1 As Single, _
                                 ByRef fR2 As Single, ByRef fS1 As Single, _
                                 ByRef fS2 As Single, ByRef fP As Single, _
                                 ByRef fB As Single, ByRef fT As Single)

        ' RunSignals calls this overload. It returns S1, S2, R1, R2 and the P, B and T band used
        ' for the range filter.
        fP = (fHigh + fLow + fClose) / 3
        fB = (fHigh + fLow) / 2
        fT = fP - fB + fP
        If fB > fT Then
            Dim fSwap As Single
            fSwap = fT
            fT = fB
            fB = fSwap
        End If

        fR1 = 2 * fP - fLow
        fS1 = 2 * fP - fHigh
        fR2 = fP - fS1 + fR1
        fS2 = fP - (fR1 - fS1)
        ' R3 and S3 are computed into locals here and are not returned to the caller.
        Dim fR3 As Single = 2 * (fP - fLow) + fHigh
        Dim fS3 As Single = fLow - 2 * (fHigh - fP)
    End Sub
#End Region

End Class
