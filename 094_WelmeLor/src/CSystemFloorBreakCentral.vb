''' <summary>
''' Generates long and short signals, and optionally draws pivot lines, from the floor pivot levels
''' of each previous session on time-based data. RunSignals walks the data session by session.
''' FindLastOpen or FindSessionOpen picks the first session start, and FindSessionEnd bounds each
''' session. GetRange gathers the previous session's high, low and last close, and FloorPivotLevels
''' turns them into pivot P, bottom B and top T. When Use Percent is set, bars are scanned only in
''' sessions whose T−B spread shrank by more than Percent percent. mnPrevOpenBar carries each
''' session's first bar into the next iteration, so GetRange depends on RunSignals resetting and
''' updating it in order.
''' </summary>
Public Class CSystemFloorBreakCentral
    Inherits EldeLin.CSystemBase

    ''' <summary>
    ''' Names the system, its lines and its parameters for the host, in the order the code reads
    ''' manLine*(0..6) and mafParamValue(0..1).
    ''' </summary>
    Public Sub New()
        InitializeSystem(enuSystemClass.enuSystemClassTrend)
        InitializeDescription("Floor Pivot Central Break", "FPBC", "Breaks of the central pivot range of the previous session")
        InitializeDisplaySettings(7, New String() {"S1", "S2", "R1", "R2", "P", "B", "T"})
        ' RunSignals reads index 0 as a percentage and converts index 1 to Boolean, so the default
        ' 0 means Use Percent is off and every eligible session is scanned.
        InitializeParameters(2, New String() {"Percent", "Use Percent"}, _
            New enuParamType() {enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeBoolean}, _
            New Single() {0, 0})
    End Sub
    ''' <summary>
    ''' First bar of the previous session, or -1 before any session has been visited; GetRange takes
    ''' the range from here up to the bar before the current open.
    ''' </summary>
    Private mnPrevOpenBar As Integer

    Public Overrides Sub CreatePlot(ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase)
        Dim sNativeError As String = String.Empty

        Try
            ' Runs over the whole series with plotting on; the P, B and T lines use entries 4 to 6
            ' of the line colour, style and width arrays.
            RunSignals(0, oDP.NumRec, oDP, ParameterValue(0), Convert.ToBoolean(ParameterValue(1)), oSignals, oIndicators, oPlot, True, manLineColor, manLineStyle, manLineWidth)

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeError)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, False)
        End Try
    End Sub

    Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase)
        Dim sNativeError As String = String.Empty

        Try
            ' Passes Nothing for the plot and False for bPlot, so only signals are produced for
            ' the requested record range.
            RunSignals(nStartRec, nEndRec, oDP, ParameterValue(0), Convert.ToBoolean(ParameterValue(1)), oSignals, oIndicators, Nothing, False, manLineColor, manLineStyle, manLineWidth)

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeError)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, False)
        End Try
    End Sub

    Public Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer
        Dim sNativeError As String = String.Empty

        Try
            ' A fixed warm-up of 500 bars.
            Return 500

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeError)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, False)
        End Try
    End Function


    Private Sub RunSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As EldeLin.CNSDPBase, ByVal Percent As Single, ByVal UsePercent As Boolean, _
                    ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase, ByVal bPlot As Boolean, _
                    ByVal anColor() As Integer, ByVal anStyle() As EldeLin.enuLineStyle, ByVal anWidth() As Short)
        Dim fR1 As Single, fR2 As Single, fS1 As Single, fS2 As Single, fP As Single, fB As Single, fT As Single, fPrevSpread As Single, fSpread As Single
        Dim fHighestHigh As Single, fLowestLow As Single, fClose As Single, nSessionOpen As Integer, nSessionEnd As Integer

        ' If a yearly periodicity or nonTime based data periodicity, can't do PivotPoint Central
        If oDP.Periodicity = EldeLin.enuPeriodicity.enuPeriodYearly OrElse oDP.Period.TimeBased = False Then Exit Sub

        ' Need to get the highest high and lowest low during the previous open period to determine
        ' today's pivot
        mnPrevOpenBar = -1  ' initially, set this back to -1

        nSessionOpen = FindLastOpen(oDP, nStartRec)
        ' A result of 0 means no usable open before nStartRec, so the start of the following
        ' session is used instead.
        If nSessionOpen = 0 Then nSessionOpen = FindSessionOpen(oDP, nStartRec)
        Do
            nSessionEnd = FindSessionEnd(oDP, nSessionOpen)
            If GetRange(oDP, nSessionOpen, fHighestHigh, fLowestLow, fClose) Then
                FloorPivotLevels(fHighestHigh, fLowestLow, fClose, fR1, fR2, fS1, fS2, fP, fB, fT)
                If bPlot Then
                    oPlot.PlotPriceLineEx(nSessionOpen, fP, EldeLin.enuBarPos.enuBarPosLeft, nSessionEnd, fP, EldeLin.enuBarPos.enuBarPosRight, anColor(4), anStyle(4), anWidth(4))
                    oPlot.PlotPriceLineEx(nSessionOpen, fB, EldeLin.enuBarPos.enuBarPosLeft, nSessionEnd, fB, EldeLin.enuBarPos.enuBarPosRight, anColor(5), anStyle(5), anWidth(5))
                    oPlot.PlotPriceLineEx(nSessionOpen, fT, EldeLin.enuBarPos.enuBarPosLeft, nSessionEnd, fT, EldeLin.enuBarPos.enuBarPosRight, anColor(6), anStyle(6), anWidth(6))
                End If
                ' Clamping happens after plotting, so lines span the whole session while signals
                ' stay inside the requested range.
                If nSessionOpen < nStartRec Then nSessionOpen = nStartRec
                If nSessionEnd > nEndRec Then nSessionEnd = nEndRec

                If fB > fT Then
                    Dim fTemp As Single = fT
                    fT = fB
                    fB = fTemp
                End If
                ' fSpread starts at 0, so the first session with levels only records its spread
                ' and emits no signals. If a later spread is exactly 0 (the close equals the
                ' high–low midpoint, so P = B = T), the next session is treated the same way.
                If fSpread = 0 Then
                    fSpread = fT - fB
                Else
                    fPrevSpread = fSpread
                    fSpread = fT - fB
                    ' Example: previous spread 2.0 and Percent 25 give a threshold of 2.0 − 0.5 =
                    ' 1.5, so a spread of 1.4 is scanned and 1.6 is not.
                    If UsePercent = False OrElse fSpread < fPrevSpread - (fPrevSpread / 100 * Percent) Then
                        For i As Integer = nSessionOpen To nSessionEnd
                            ' Rules are tried in order and the first match wins, so each bar gets
                            ' at most one signal. The first two rules catch a single bar that
                            ' probes past P but closes beyond the band.
                            If oDP.Low(i) < fP And oDP.Close(i) > fT Then
                                oSignals.AddSignal(EldeLin.enuSignals.enuSignalsLong, i)
                            ElseIf oDP.High(i) > fP And oDP.Close(i) < fB Then
                                oSignals.AddSignal(EldeLin.enuSignals.enuSignalsShort, i)
                            ElseIf (i > nSessionOpen) And (oDP.Close(i - 1) < fB And oDP.Close(i) > fT) Then
                                oSignals.AddSignal(EldeLin.enuSignals.enuSignalsLong, i)
                            ElseIf (i > nSessionOpen) And (oDP.Close(i - 1) > fT And oDP.Close(i) < fB) Then
                                oSignals.AddSignal(EldeLin.enuSignals.enuSignalsShort, i)
                            End If
                        Next
                    End If
                End If
            End If
            mnPrevOpenBar = nSessionOpen
            ' FindSessionEnd returns the last record when no later session exists, so the next
            ' open becomes NumRec and the loop ends.
            nSessionOpen = nSessionEnd + 1
        Loop Until nSessionOpen >= nEndRec
    End Sub

    ''' <summary>
    ''' Returns the index of the first record of the session after the one holding nStartRec. It
    ''' returns 0 when there is no such session or there are one or fewer records.
    ''' </summary>
    Private Function FindSessionOpen(ByVal oDP As EldeLin.CNSDPBase, ByVal nStartRec As Integer) As Integer
        Dim dStart As Date, dEnd As Date, nEndRec As Integer

        ' Handle special cases (0 or 1 rec data)
        If oDP.NumRec <= 1 Then Return 0
        If nStartRec < 0 Then
            nStartRec = 0
        ElseIf nStartRec >= oDP.NumRec Then
            Return oDP.NumRec - 1
        End If

        dStart = oDP.Date(nStartRec)

        ' Get end of whatever period the record is located in.
        Select Case oDP.Periodicity
            Case EldeLin.enuPeriodicity.enuPeriodMinutes        ' Intraday
                ' For intraday data, the period's close date is the reference point.
                dStart = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).MakeCloseDate(dStart)
            Case EldeLin.enuPeriodicity.enuPeriodMonthly
                dStart = dStart.Date
                ' Example: a bar on the 15th moves to the 1st, then to the 1st of the next month,
                ' then back one second, which gives the last second of its month.
                dStart = dStart.AddDays(-(dStart.Day - 1))
                dStart = dStart.AddMonths(1)
                dStart = dStart.AddSeconds(-1)
            Case EldeLin.enuPeriodicity.enuPeriodYearly
                dStart = dStart.Date
                dStart = dStart.AddDays(-(dStart.DayOfYear - 1))
                dStart = dStart.AddYears(1)
                dStart = dStart.AddSeconds(-1)
        End Select

        dEnd = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).NextTradeDate(dStart)
        nEndRec = oDP.FindRecordByDate(dEnd)
        ' FindRecordByDate may land before dEnd; the next record is then the new session's open,
        ' except at the last record, where 0 signals that none follows.
        If oDP.Date(nEndRec) < dEnd Then
            If nEndRec = oDP.NumRec - 1 Then
                nEndRec = 0
            Else
                nEndRec += 1   ' Next record after the session end
            End If
        End If

        FindSessionOpen = nEndRec
    End Function


    ''' <summary>
    ''' Returns the index of the first record at or after the open of the session containing
    ''' nStartRec, or 0 when nStartRec is at or before the start.
    ''' </summary>
    Private Function FindLastOpen(ByVal oDP As EldeLin.CNSDPBase, ByVal nStartRec As Integer) As Integer
        Dim dtEndDate As Date, nEndRec As Integer

        ' Handle special cases (0 or 1 rec data)
        If oDP.NumRec <= 1 Then Return 0
        If nStartRec <= 0 Then Return 0
        If nStartRec >= oDP.NumRec Then nStartRec = oDP.NumRec - 1

        dtEndDate = oDP.Date(nStartRec)

        Select Case oDP.Periodicity
            Case EldeLin.enuPeriodicity.enuPeriodMonthly        ' Monthly
                ' Monthly data moves back to the first day of the month and keeps the time of day;
                ' yearly data moves back to the first day of the year.
                dtEndDate = dtEndDate.AddDays(-(dtEndDate.Day - 1))
            Case EldeLin.enuPeriodicity.enuPeriodYearly        ' Yearly
                dtEndDate = dtEndDate.AddDays(-(dtEndDate.DayOfYear - 1))
        End Select

        ' Find the open date of whatever session is currently active here
        dtEndDate = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).MakeOpenDate(dtEndDate)
        Call oDP.TradePeriod(oDP.Periodicity, oDP.Compression).PrevTradeDate(dtEndDate)

        nEndRec = oDP.FindRecordByDate(dtEndDate)
        ' OrElse stops Date from being read with a negative index; a record earlier than the open
        ' means the open lies on the next record.
        If nEndRec < 0 OrElse dtEndDate > oDP.Date(nEndRec) Then nEndRec += 1

        FindLastOpen = nEndRec
    End Function


    ''' <summary>
    ''' Example: a next session opening at record 40 gives an end of 39. A 0 from FindSessionOpen
    ''' means no later session, so the session runs to the last record.
    ''' </summary>
    Private Function FindSessionEnd(ByVal oDP As EldeLin.CNSDPBase, ByVal nStartRec As Integer) As Integer
        Dim nSessionEnd As Integer
        nSessionEnd = FindSessionOpen(oDP, nStartRec)
        If nSessionEnd = 0 Then
            nSessionEnd = oDP.NumRec - 1
        Else
            nSessionEnd -= 1
        End If
        Return nSessionEnd
    End Function


    Private Function GetRange(ByVal oDP As EldeLin.CNSDPBase, ByVal nStartBar As Integer, ByRef fHighestHigh As Single, ByRef fLowestLow As Single, ByRef fClose As Single) As Boolean
        Dim fHighs() As Single, fLows() As Single

        ' The bar before this session's open is the last bar of the previous session and supplies
        ' the close.
        nStartBar -= 1
        If nStartBar < 0 Then Return False
        If mnPrevOpenBar < 0 Then Return False
        fClose = oDP.Close(nStartBar)

        ' The upper bound is inclusive. Example: previous open 20 and current open 40 give
        ' nStartBar 39 and 20 elements, covering bars 20 to 39. When the open equals the previous
        ' open, the bound is -1 and the arrays are empty.
        ReDim fHighs(nStartBar - mnPrevOpenBar), fLows(nStartBar - mnPrevOpenBar)
        Array.Copy(oDP.ArrHigh, mnPrevOpenBar, fHighs, 0, fHighs.Length)
        Array.Copy(oDP.ArrLow, mnPrevOpenBar, fLows, 0, fLows.Length)
        ' After sorting, the last high is the session maximum and the first low is the minimum.
        Array.Sort(fHighs)
        Array.Sort(fLows)

        If fHighs.Length = 0 Then Return False
        fHighestHigh = fHighs(fHighs.Length - 1)
        fLowestLow = fLows(0)

        Return True
    End Function


    ''' <summary>
    ''' Returns R1 to R4, S1 to S4 and P, B, T using the formulas traced in the last overload.
    ''' </summary>
    Private Sub FloorPivotLevels(ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, _
                ByRef fR1 As Single, ByRef fR2 As Single, ByRef fR3 As Single, ByRef fR4 As Single, _
                ByRef fS1 As Single, ByRef fS2 As Single, ByRef fS3 As Single, ByRef fS4 As Single, _
                ByRef fP As Single, ByRef fB As Single, ByRef fT As Single)

        fP = (fHigh + fLow + fClose) / 3
        fB = (fHigh + fLow) / 2
        fT = (fP - fB) + fP
        If fB > fT Then
            Dim fTemp As Single = fT
            fT = fB
            fB = fTemp
        End If

        fR1 = (2 * fP) - fLow
        fS1 = (2 * fP) - fHigh
        fR2 = (fP - fS1) + fR1
        fS2 = (fP - (fR1 - fS1))
        fR3 = (2 * (fP - fLow)) + fHigh
        fS3 = fLow - (2 * (fHigh - fP))

        fR4 = (fR2 - fR1) + fR3
        fS4 = (fS3 - (fS1 - fS2))
    End Sub

    ''' <summary>
    ''' Returns R1 to R3 and S1 to S3; P, B and T stay local and serve only to derive them.
    ''' </summary>
    Private Sub FloorPivotLevels(ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByRef fR1 As Single, ByRef fR2 As Single, ByRef fR3 As Single, ByRef fS1 As Single, ByRef fS2 As Single, ByRef fS3 As Single)
        Dim fP As Single = (fHigh + fLow + fClose) / 3
        Dim fB As Single = (fHigh + fLow) / 2
        Dim fT As Single = (fP - fB) + fP
        If fB > fT Then
            Dim fTemp As Single = fT
            fT = fB
            fB = fTemp
        End If

        fR1 = (2 * fP) - fLow
        fS1 = (2 * fP) - fHigh
        fR2 = (fP - fS1) + fR1
        fS2 = (fP - (fR1 - fS1))
        fR3 = (2 * (fP - fLow)) + fHigh
        fS3 = fLow - (2 * (fHigh - fP))
    End Sub

    ''' <summary>
    ''' Returns R1 to R4 and S1 to S4. R4 is R3 plus the R1–R2 gap, and S4 is S3 minus the S1–S2
    ''' gap.
    ''' </summary>
    Private Sub FloorPivotLevels(ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByRef fR1 As Single, ByRef fR2 As Single, ByRef fR3 As Single, ByRef fR4 As Single, ByRef fS1 As Single, ByRef fS2 As Single, ByRef fS3 As Single, ByRef fS4 As Single)
        Dim fP As Single = (fHigh + fLow + fClose) / 3
        Dim fB As Single = (fHigh + fLow) / 2
        Dim fT As Single = (fP - fB) + fP
        If fB > fT Then
            Dim fTemp As Single = fT
            fT = fB
            fB = fTemp
        End If

        fR1 = (2 * fP) - fLow
        fS1 = (2 * fP) - fHigh
        fR2 = (fP - fS1) + fR1
        fS2 = (fP - (fR1 - fS1))
        fR3 = (2 * (fP - fLow)) + fHigh
        fS3 = fLow - (2 * (fHigh - fP))

        fR4 = (fR2 - fR1) + fR3
        fS4 = (fS3 - (fS1 - fS2))
    End Sub

    ''' <summary>
    ''' This is the overload RunSignals calls. Example: H 110, L 90, C 106 give P 102, B 100, T 104,
    ''' R1 114, S1 94, R2 122, S2 82.
    ''' </summary>
    Private Sub FloorPivotLevels(ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, _
                ByRef fR1 As Single, ByRef fR2 As Single, ByRef fS1 As Single, ByRef fS2 As Single, _
                ByRef fP As Single, ByRef fB As Single, ByRef fT As Single)

        fP = (fHigh + fLow + fClose) / 3
        fB = (fHigh + fLow) / 2
        ' T mirrors B about P (2P − B); with C 94 instead, P is 98 and T is 96, so the swap makes
        ' B 96 and T 100.
        fT = (fP - fB) + fP
        If fB > fT Then
            Dim fTemp As Single = fT
            fT = fB
            fB = fTemp
        End If

        fR1 = (2 * fP) - fLow
        fS1 = (2 * fP) - fHigh
        fR2 = (fP - fS1) + fR1
        fS2 = (fP - (fR1 - fS1))
        Dim fR3 As Single = (2 * (fP - fLow)) + fHigh
        Dim fS3 As Single = fLow - (2 * (fHigh - fP))
    End Sub

End Class
