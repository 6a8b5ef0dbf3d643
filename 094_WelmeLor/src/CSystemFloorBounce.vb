' Draws floor pivot support and resistance levels for each trading session and signals bounces off
' them. RunSignals walks the data one session at a time. FindLastOpen or FindSessionOpen locates
' the first session, FindSessionEnd finds its last bar, and GetRange measures the previous
' session's high, low and final close. The 11-argument FloorPivotLevels turns those three values
' into S1 to S4 and R1 to R4, which are drawn across the session when plotting and tested against
' each bar in the requested range. The field mnPrevOpenBar carries the previous session's opening
' bar from one loop pass to GetRange on the next, so RunSignals must reset it before its loop.
Imports EldeLin

Public Class CSystemFloorBounce
    Inherits EldeLin.CSystemBase

    ''' <summary>
    ''' Names the system and its lines for the host, in the order the code reads manLine*(0..7); it has no parameters.
    ''' </summary>
    Public Sub New()
        InitializeSystem(enuSystemClass.enuSystemClassTrend)
        InitializeDescription("Floor Pivot Bounce", "FPB", "Bounces off the floor pivot levels of the previous session")
        InitializeDisplaySettings(8, New String() {"S1", "S2", "S3", "S4", "R1", "R2", "R3", "R4"})
        InitializeParameters(0, New String() {}, New enuParamType() {}, New Single() {})
    End Sub
    ''' <summary>
    ''' Holds the opening bar of the previous session, or -1 when none is known. RunSignals sets it
    ''' and GetRange reads it as the first bar of the range to measure.
    ''' </summary>
    Private mnPrevOpenBar As Integer

    Public Overrides Sub CreatePlot(ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase)
        Dim sNativeInfo As String = String.Empty

        Try
            ' The plot pass starts at record 0 and hands RunSignals the line colors, styles and
            ' widths set up for the eight levels.
            RunSignals(0, oDP.NumRec, oDP, oSignals, oIndicators, oPlot, True, manLineColor, manLineStyle, manLineWidth)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As EldeLin.CNSDPBase, _
                ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase)
        Dim sNativeInfo As String = String.Empty

        Try
            ' This is the signal-only pass. With no plot object and bPlot False, oPlot is never
            ' used.
            RunSignals(nStartRec, nEndRec, oDP, oSignals, oIndicators, Nothing, False, manLineColor, manLineStyle, manLineWidth)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer
        Dim sNativeInfo As String = String.Empty

        Try
            ' The warmup is a fixed 500 records; afMaxParam is not read, as the system declares no
            ' parameters.
            WarmupPeriod = 500
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Private Sub RunSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As EldeLin.CNSDPBase, _
        ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, _
        ByVal oPlot As EldeLin.CSystemPlotBase, ByVal bPlot As Boolean, ByVal anColor() As Integer, _
        ByVal anStyle() As enuLineStyle, ByVal anWidth() As Short)

        Dim nRec As Integer
        Dim f_R1 As Single
        Dim f_R2 As Single
        Dim f_R3 As Single
        Dim f_R4 As Single
        Dim f_S1 As Single
        Dim f_S2 As Single
        Dim f_S3 As Single
        Dim f_S4 As Single
        Dim nSessionClose As Integer
        Dim fHighestHigh As Single
        Dim fLowestLow As Single
        Dim fClose As Single

        Dim nRecNum As Integer

        ' Yearly bars and data whose period is not time based produce neither lines nor signals.
        If oDP.Periodicity = enuPeriodicity.enuPeriodYearly Then Return
        If oDP.Period.TimeBased = False Then Return

        ' The reset means the first session found has no previous session. GetRange then returns
        ' False, and that session gets no lines and no signals.
        mnPrevOpenBar = -1
        ' FindLastOpen returns 0 for a start at or before record 0 and for data with one record or
        ' fewer. In either case FindSessionOpen picks the starting session instead.
        nRec = FindLastOpen(oDP, nStartRec)
        If nRec = 0 Then
            nRec = FindSessionOpen(oDP, nStartRec)
        End If

        'Overall code logic step 1
        Do
            ' The session runs from nRec to the bar before the next session open, or to the last
            ' record when no later open exists.
            nSessionClose = FindSessionEnd(oDP, nRec) 'Overall system - end of session
            'Determine open and close dates of the session.

            If GetRange(oDP, nRec, fHighestHigh, fLowestLow, fClose) = True Then
                ' Levels come from the previous session's range and are applied to the current
                ' session.
                FloorPivotLevels(fHighestHigh, fLowestLow, fClose, f_R1, f_R2, f_R3, f_R4, f_S1, f_S2, f_S3, f_S4) 'Overall system - end of session
                'Calculate Floor Pivot Levels from open to close and draw lines.

                If bPlot Then
                    ' Each level is drawn as a flat line from the left edge of the session's first
                    ' bar to the right edge of its last bar. Line settings 0 to 3 are the supports
                    ' and 4 to 7 the resistances, matching the constructor's names.
                    oPlot.PlotPriceLineEx((nRec), f_S1, enuBarPos.enuBarPosLeft, (nSessionClose), f_S1, enuBarPos.enuBarPosRight, anColor(0), anStyle(0), anWidth(0))
                    oPlot.PlotPriceLineEx((nRec), f_S2, enuBarPos.enuBarPosLeft, (nSessionClose), f_S2, enuBarPos.enuBarPosRight, anColor(1), anStyle(1), anWidth(1))
                    oPlot.PlotPriceLineEx((nRec), f_S3, enuBarPos.enuBarPosLeft, (nSessionClose), f_S3, enuBarPos.enuBarPosRight, anColor(2), anStyle(2), anWidth(2))
                    oPlot.PlotPriceLineEx((nRec), f_S4, enuBarPos.enuBarPosLeft, (nSessionClose), f_S4, enuBarPos.enuBarPosRight, anColor(3), anStyle(3), anWidth(3))
                    oPlot.PlotPriceLineEx((nRec), f_R1, enuBarPos.enuBarPosLeft, (nSessionClose), f_R1, enuBarPos.enuBarPosRight, anColor(4), anStyle(4), anWidth(4))
                    oPlot.PlotPriceLineEx((nRec), f_R2, enuBarPos.enuBarPosLeft, (nSessionClose), f_R2, enuBarPos.enuBarPosRight, anColor(5), anStyle(5), anWidth(5))
                    oPlot.PlotPriceLineEx((nRec), f_R3, enuBarPos.enuBarPosLeft, (nSessionClose), f_R3, enuBarPos.enuBarPosRight, anColor(6), anStyle(6), anWidth(6))
                    oPlot.PlotPriceLineEx((nRec), f_R4, enuBarPos.enuBarPosLeft, (nSessionClose), f_R4, enuBarPos.enuBarPosRight, anColor(7), anStyle(7), anWidth(7))
                End If

                ' The lines span the full session, but the signal scan is clipped to nStartRec
                ' through nEndRec.
                If nRec < nStartRec Then nRec = nStartRec
                If nSessionClose > nEndRec Then nSessionClose = nEndRec

                For nRecNum = nRec To nSessionClose
                    ' Resistances are tested before supports, and inner levels before outer ones.
                    ' A bar therefore adds at most one signal, and a short wins when a bar
                    ' qualifies both ways. A high of 112 with a close of 108 against an R1 of 110
                    ' adds a short.
                    If oDP.High(nRecNum) > f_R1 And oDP.Close(nRecNum) < f_R1 Then 'Overall system - sell
                        oSignals.AddSignal(enuSignals.enuSignalsShort, nRecNum)
                    ElseIf oDP.High(nRecNum) > f_R2 And oDP.Close(nRecNum) < f_R2 Then  'Overall system - sell
                        oSignals.AddSignal(enuSignals.enuSignalsShort, nRecNum)
                    ElseIf oDP.High(nRecNum) > f_R3 And oDP.Close(nRecNum) < f_R3 Then  'Overall system - sell
                        oSignals.AddSignal(enuSignals.enuSignalsShort, nRecNum)
                    ElseIf oDP.High(nRecNum) > f_R4 And oDP.Close(nRecNum) < f_R4 Then  'Overall system - sell
                        oSignals.AddSignal(enuSignals.enuSignalsShort, nRecNum)
                    ElseIf oDP.Low(nRecNum) < f_S1 And oDP.Close(nRecNum) > f_S1 Then  'Overall system - buy

                        ' A long needs the low below a support and the close back above it, such
                        ' as a low of 88 and a close of 91 against an S1 of 90.
                        oSignals.AddSignal(enuSignals.enuSignalsLong, nRecNum)
                    ElseIf oDP.Low(nRecNum) < f_S2 And oDP.Close(nRecNum) > f_S2 Then  'Overall system - buy

                        oSignals.AddSignal(enuSignals.enuSignalsLong, nRecNum)
                    ElseIf oDP.Low(nRecNum) < f_S3 And oDP.Close(nRecNum) > f_S3 Then  'Overall system - buy
                        oSignals.AddSignal(enuSignals.enuSignalsLong, nRecNum)
                    ElseIf oDP.Low(nRecNum) < f_S4 And oDP.Close(nRecNum) > f_S4 Then  'Overall system - buy

                        oSignals.AddSignal(enuSignals.enuSignalsLong, nRecNum)
                    End If
                Next nRecNum
            End If
            ' The next pass measures the previous session from this bar, which is the session
            ' open, or nStartRec if the clamp above raised it.
            mnPrevOpenBar = nRec

            ' The next session starts right after this one's last bar, and the loop repeats while
            ' that start is below nEndRec.
            nRec = nSessionClose + 1
        Loop While nRec < nEndRec

    End Sub


    Private Function FindSessionOpen(ByVal oDP As EldeLin.CNSDPBase, ByVal nStartRec As Integer) As Integer
        Dim dtTime As Date
        Dim dtNext As Date
        Dim nRecNum As Integer

        'trackability -- check preconditions

        If oDP.NumRec <= 1 Then
            Return 0
        End If

        'adjust start rec if needed
        If nStartRec < 0 Then
            nStartRec = 0
        ElseIf nStartRec >= oDP.NumRec Then
            ' A start past the data returns the last record index.
            Return oDP.NumRec - 1
        End If

        'get time portion of date
        dtTime = oDP.Date(nStartRec)

        'Overall code logic step 2
        Select Case oDP.Periodicity
            Case enuPeriodicity.enuPeriodMinutes
                dtTime = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).MakeCloseDate(dtTime) 'Overall system - at beginning just find max start point so it is always the current days open session whether it is the first session or not.

            Case enuPeriodicity.enuPeriodMonthly
                ' Monthly bars move the marker to the last second of their month: first to
                ' midnight on the month's first day, then one month on, then one second back.
                dtTime = dtTime.Date
                dtTime = dtTime.AddDays(-(dtTime.Day - 1))
                dtTime = dtTime.AddMonths(1)
                dtTime = dtTime.AddSeconds(-1)

            Case enuPeriodicity.enuPeriodYearly
                ' Yearly bars take the last second of their year the same way, through the first
                ' day of the year.
                dtTime = dtTime.Date
                dtTime = dtTime.AddDays(-(dtTime.DayOfYear - 1))
                dtTime = dtTime.AddYears(1)
                dtTime = dtTime.AddSeconds(-1)
        End Select

        'get next open date after time marker
        dtNext = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).NextTradeDate(dtTime)
        nRecNum = oDP.FindRecordByDate(dtNext)
        'make sure this is for the beginning of the session
        If oDP.Date(nRecNum) < dtNext Then
            If nRecNum = (oDP.NumRec - 1) Then
                'the end of the data this is likely a new day that has the open 
                'at the next day open
                nRecNum = 0
            Else
                nRecNum = nRecNum + 1
            End If
        End If

        Return nRecNum

    End Function

    Private Function FindLastOpen(ByVal oDP As EldeLin.CNSDPBase, ByVal nStartRec As Integer) As Integer
        Dim dtTime As Date
        Dim nRecNum As Integer

        'trackability -- check preconditions

        If oDP.NumRec <= 1 Then
            Return 0
        End If

        ' A start at or before record 0 returns 0, which makes RunSignals fall back to
        ' FindSessionOpen.
        If nStartRec <= 0 Then
            Return 0
        End If

        If nStartRec >= oDP.NumRec Then
            nStartRec = oDP.NumRec - 1
        End If

        'get time portion of date
        dtTime = oDP.Date(nStartRec)

        Select Case oDP.Periodicity

            ' Monthly and yearly dates move back to the first day of their month or year, keeping
            ' the time of day, before MakeOpenDate is applied.
            Case enuPeriodicity.enuPeriodMonthly
                dtTime = dtTime.AddDays(-(dtTime.Day - 1))
            Case enuPeriodicity.enuPeriodYearly
                dtTime = dtTime.AddDays(-(dtTime.DayOfYear - 1))
        End Select

        dtTime = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).MakeOpenDate(dtTime)
        oDP.TradePeriod(oDP.Periodicity, oDP.Compression).PrevTradeDate(dtTime)
        nRecNum = oDP.FindRecordByDate(dtTime)
        ' A negative result, or a record dated before the open, steps forward one record, so -1
        ' becomes 0.
        If (nRecNum < 0) OrElse (dtTime > oDP.Date(nRecNum)) Then
            nRecNum = nRecNum + 1
        End If

        Return nRecNum

    End Function

    Private Function FindSessionEnd(ByVal oDP As EldeLin.CNSDPBase, ByVal nStartRec As Integer) As Integer
        ' The session ends one record before the next session open, so an open at 40 gives 39. A 0
        ' from FindSessionOpen means no later open was found, and the session then runs to the
        ' last record.
        FindSessionEnd = FindSessionOpen(oDP, nStartRec)
        If FindSessionEnd = 0 Then
            FindSessionEnd = oDP.NumRec - 1
        Else
            FindSessionEnd = FindSessionEnd - 1
        End If
    End Function

    Private Function GetRange(ByVal oDP As EldeLin.CNSDPBase, ByVal nStartBar As Integer, _
        ByRef fHighestHigh As Single, ByRef fLowestLow As Single, ByRef fClose As Single) As Boolean

        ' The range ends on the bar before the current session opens. A session opening at record
        ' 0 has nothing before it to measure.
        nStartBar = nStartBar - 1
        If nStartBar < 0 Then
            Return False
        End If
        If mnPrevOpenBar < 0 Then
            Return False
        End If

        ' The close is that last bar's close only, while high and low cover the whole previous
        ' session.
        fClose = oDP.Close(nStartBar)
        Dim afHigh() As Single
        Dim afLow() As Single
        ' ReDim takes an upper bound, so the arrays hold nStartBar - mnPrevOpenBar + 1 records. A
        ' previous open of 20 and a current open of 40 give records 20 to 39, which is 20
        ' elements.
        ReDim afHigh(nStartBar - mnPrevOpenBar)
        ReDim afLow(nStartBar - mnPrevOpenBar)

        Array.Copy(oDP.ArrHigh, mnPrevOpenBar, afHigh, 0, afHigh.Length)
        Array.Copy(oDP.ArrLow, mnPrevOpenBar, afLow, 0, afLow.Length)
        ' Sorting the local copies puts the highest high last and the lowest low first.
        Array.Sort(afHigh)
        Array.Sort(afLow)

        ' When mnPrevOpenBar is one past nStartBar, the upper bound of -1 leaves the arrays empty
        ' and the range is reported as missing.
        If afHigh.Length = 0 Then
            Return False
        End If

        fHighestHigh = afHigh(afHigh.Length - 1)
        fLowestLow = afLow(0)

        Return True

    End Function

    ''' <summary>
    ''' Gives the same eight levels as the overload RunSignals calls. It also returns the pivot fP,
    ''' the midpoint fB, and fT, which is the pivot reflected about fB. The swap keeps fB no greater
    ''' than fT.
    ''' </summary>
    Private Sub FloorPivotLevels(ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, _
        ByRef fR1 As Single, ByRef fR2 As Single, ByRef fR3 As Single, ByRef fR4 As Single, _
        ByRef fS1 As Single, ByRef fS2 As Single, ByRef fS3 As Single, ByRef fS4 As Single, _
        ByRef fP As Single, ByRef fB As Single, ByRef fT As Single)
        Dim fTempTopCentral As Single

        fP = (fHigh + fLow + fClose) / 3  'Overall system - 1 of 8
        fB = (fHigh + fLow) / 2  'Overall system - 1 of 8
        fT = (fP - fB) + fP  'Overall system - 1 of 8

        If (fB > fT) Then
            fTempTopCentral = fT
            fT = fB
            fB = fTempTopCentral
        End If
        fR1 = (2 * fP) - fLow  'Overall system - 1 of 8
        fS1 = (2 * fP) - fHigh  'Overall system - 1 of 8
        fR2 = (fP - fS1) + fR1  'Overall system - 1 of 8
        fS2 = fP - (fR1 - fS1)  'Overall system - 1 of 8
        fR3 = (2 * (fP - fLow)) + fHigh  'Overall system - 1 of 8
        fS3 = fLow - (2 * (fHigh - fP))  'Overall system - 1 of 8
        fR4 = (fR2 - fR1) + fR3  'Overall system - 1 of 8
        fS4 = fS3 - (fS1 - fS2)  'Overall system - 1 of 8

    End Sub

    ''' <summary>
    ''' Returns only R1 to R3 and S1 to S3, from the same formulas as the other overloads.
    ''' </summary>
    Private Sub FloorPivotLevels(ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByRef fR1 As Single, ByRef fR2 As Single, ByRef fR3 As Single, ByRef fS1 As Single, ByRef fS2 As Single, ByRef fS3 As Single)
        Dim fPivot As Single
        Dim fBottomCentral As Single
        Dim fTopCentral As Single
        Dim fTempTopCentral As Single

        fPivot = (fHigh + fLow + fClose) / 3
        fBottomCentral = (fHigh + fLow) / 2
        fTopCentral = (fPivot - fBottomCentral) + fPivot

        If (fBottomCentral > fTopCentral) Then
            fTempTopCentral = fTopCentral
            fTopCentral = fBottomCentral
            fBottomCentral = fTempTopCentral
        End If
        fR1 = (2 * fPivot) - fLow
        fS1 = (2 * fPivot) - fHigh
        fR2 = (fPivot - fS1) + fR1
        fS2 = fPivot - (fR1 - fS1)
        fR3 = (2 * (fPivot - fLow)) + fHigh
        fS3 = fLow - (2 * (fHigh - fPivot))
    End Sub

    ''' <summary>
    ''' This is the overload RunSignals calls, the only one taking eleven arguments.
    ''' </summary>
    Private Sub FloorPivotLevels(ByVal fHigh As Single, ByVal fLow As Single, _
        ByVal fClose As Single, ByRef fR1 As Single, ByRef fR2 As Single, ByRef fR3 As Single, _
        ByRef fR4 As Single, ByRef fS1 As Single, ByRef fS2 As Single, ByRef fS3 As Single, _
        ByRef fS4 As Single)
        Dim fPivot As Single
        Dim fBottomCentral As Single
        Dim fTopCentral As Single
        Dim fTempTopCentral As Single

        ' With a high of 110, a low of 90 and a close of 100, the pivot is 100, R1 is 110, S1 is
        ' 90, R2 is 120, S2 is 80, R3 is 130, S3 is 70, R4 is 140 and S4 is 60.
        fPivot = (fHigh + fLow + fClose) / 3
        fBottomCentral = (fHigh + fLow) / 2
        fTopCentral = (fPivot - fBottomCentral) + fPivot

        If (fBottomCentral > fTopCentral) Then
            fTempTopCentral = fTopCentral
            fTopCentral = fBottomCentral
            fBottomCentral = fTempTopCentral
        End If
        fR1 = (2 * fPivot) - fLow
        fS1 = (2 * fPivot) - fHigh
        fR2 = (fPivot - fS1) + fR1
        fS2 = fPivot - (fR1 - fS1)
        fR3 = (2 * (fPivot - fLow)) + fHigh
        fS3 = fLow - (2 * (fHigh - fPivot))
        ' Each outer level steps further out. R4 adds the R1-to-R2 step to R3, and S4 subtracts
        ' the S1-to-S2 step from S3.
        fR4 = (fR2 - fR1) + fR3
        fS4 = fS3 - (fS1 - fS2)
    End Sub


    ''' <summary>
    ''' Returns R1, R2, S1 and S2, plus the central values fP, fB and fT, with fB kept no greater
    ''' than fT.
    ''' </summary>
    Private Sub FloorPivotLevels(ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByRef fR1 As Single, ByRef _
                                 fR2 As Single, ByRef fS1 As Single, ByRef fS2 As Single, ByRef fP As Single, ByRef fB As Single, ByRef fT _
                                  As Single)
        Dim fTempTopCentral As Single
        Dim fR3 As Single
        Dim fS3 As Single

        fP = (fHigh + fLow + fClose) / 3
        fB = (fHigh + fLow) / 2
        fT = (fP - fB) + fP

        If (fB > fT) Then
            fTempTopCentral = fT
            fT = fB
            fB = fTempTopCentral
        End If
        fR1 = (2 * fP) - fLow
        fS1 = (2 * fP) - fHigh
        fR2 = (fP - fS1) + fR1
        fS2 = fP - (fR1 - fS1)
        fR3 = (2 * (fP - fLow)) + fHigh
        fS3 = fLow - (2 * (fHigh - fP))
    End Sub

End Class
