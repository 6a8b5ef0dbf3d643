' Generates long and short signals when the close crosses the second resistance (R2) or second
' support (S2) floor level built from the previous session, and can plot those two levels across
' each session. RunSignals walks the data one session at a time. FindLastOpen or FindSessionOpen
' picks the first session start, and FindSessionEnd bounds each session. GetRange reads the prior
' session's high, low and last close through mnPrevOpenBar, and FloorPivotLevels turns them into
' levels. CreatePlot and CreateSignals both go through RunSignals; they differ only in the record
' range and whether plotting is on.
Option Strict On
Option Explicit On 
Option Infer Off

Imports EldeLin
Imports EldeLin.enuPeriodicity
Imports EldeLin.enuSignals
Imports System.Collections.Generic
Imports System.Runtime.InteropServices
Imports EldeLin.modOTError


Imports System

Public Class CSystemFloorBreakSecond : Inherits CSystemBase

    ''' <summary>
    ''' Names the system, its lines and its parameters for the host, in the order the code reads
    ''' manLine*(0..6) and mafParamValue(0..1).
    ''' </summary>
    Public Sub New()
        InitializeSystem(enuSystemClass.enuSystemClassTrend)
        InitializeDescription("Floor Pivot Second Break", "FPB2", "Breaks of the second support and resistance of the previous session")
        ' Seven display lines, indexed 0 to 6 in manLineColor, manLineStyle and manLineWidth;
        ' RunSignals draws only index 1 (S2) and index 3 (R2).
        InitializeDisplaySettings(7, New String() {"S1", "S2", "R1", "R2", "P", "B", "T"})
        ' Both defaults are 0, so the percent filter starts switched off. The second value reaches
        ' RunSignals through CBool, so any non-zero value turns it on.
        InitializeParameters(2, New String() {"Percent", "Use Percent"}, _
            New enuParamType() {enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeBoolean}, _
            New Single() {0, 0})
    End Sub

    ''' <summary>
    ''' First bar of the session before the one being processed. It is -1 until RunSignals has
    ''' handled one session, so GetRange reports no range for the first session. RunSignals resets
    ''' it on every run, and GetRange reads it.
    ''' </summary>
    Private mnPrevOpenBar As Integer
    Public Overrides Sub CreatePlot(ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase)

        Dim sNativeErrorInfo As String = String.Empty

        Try

            ' Plotting pass over the whole series; nEndRec is NumRec, so the end clamp in
            ' RunSignals never shortens a session here.
            RunSignals(0, oDP.NumRec, oDP, ParameterValue(0), CBool(ParameterValue(1)), oSignals, oIndicators, oPlot, True, manLineColor, manLineStyle, manLineWidth)
            

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeErrorInfo)
            ' Only exceptions that FilterNativeException accepts reach this handler; it also fills
            ' sNativeErrorInfo, which is appended to the logged stack trace. Any other exception
            ' propagates to the caller.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo, False)
        End Try


    End Sub

    Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase)

        Dim sNativeErrorInfo As String = String.Empty
        Try

            ' Signal-only pass over the range the host asks for; oPlot is Nothing, which is safe
            ' only because bPlot is False.
            RunSignals(nStartRec, nEndRec, oDP, ParameterValue(0), CBool(ParameterValue(1)), oSignals, oIndicators, Nothing, False, manLineColor, manLineStyle, manLineWidth)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeErrorInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo, False)
        End Try

    End Sub
    Public Overrides Function WarmupPeriod(ByRef afMaxParam As Single()) As Integer

        Dim sNativeErrorInfo As String = String.Empty
        Try

            ' Fixed warm-up of 500 records, whatever afMaxParam holds. If the handler below runs,
            ' the function falls through and returns 0.
            Return 500

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeErrorInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Steps session by session from the session containing nStartRec until a session start reaches
    ''' nEndRec. It derives S2 and R2 from the prior session, plots them if asked, and records
    ''' crosses of them inside the current session.
    ''' </summary>
    Private Sub RunSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As EldeLin.CNSDPBase, ByVal Percent As Single, ByVal UsePercent As Boolean, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase, ByVal bPlot As Boolean, ByVal anColor() As Int32, ByVal anStyle() As EldeLin.enuLineStyle, ByVal anWidth() As Int16)

        Dim fR1 As Single
        Dim fR2 As Single
        Dim fS1 As Single
        Dim fS2 As Single
        Dim fP As Single
        Dim fB As Single
        Dim fT As Single

        Dim nCurBar As Integer
        Dim nEndBar As Integer

        Dim fHighestHigh As Single
        Dim fLowestClose As Single
        Dim fLowestLow As Single
        Dim fClose As Single

        Dim i As Integer

        Dim fPreviousH1L2 As Single


        'no trades on a yearly basis
        If oDP.Periodicity = enuPeriodicity.enuPeriodYearly Then Exit Sub

        'No time based periods
        If Not oDP.Period.TimeBased Then Exit Sub

        ' Marks that no previous session is known yet; GetRange depends on this to skip the first
        ' session.
        mnPrevOpenBar = -1

        'Get start of the next open bar
        nCurBar = FindLastOpen(oDP, nStartRec)

        ' A return of 0 means either no earlier open was found or nStartRec was at or before the
        ' first record; the code then uses the next session start.
        If nCurBar = 0 Then

            'No time based open - start after midnight is the best I can do
            nCurBar = FindSessionOpen(oDP, nStartRec)

        End If

        ' Each pass handles bars nCurBar through nEndBar, then moves nCurBar to the bar after
        ' nEndBar.
        Do

            'Setout EndBar, else EndBar default to NumRec
            nEndBar = FindSessionEnd(oDP, nCurBar)

            'Keep going until End
            If GetRange(oDP, nCurBar, fHighestHigh, fLowestLow, fClose) Then

                'Get new levels off the last bar
                FloorPivotLevels(fHighestHigh, fLowestLow, fClose, fR1, fR2, _
                                 fS1, fS2, fP, fB, fT)

                'Plot the Traditional Pivot levels
                If bPlot Then
                    ' Both lines span the whole session from its first to last bar, at the level
                    ' computed from the previous session.
                    Call oPlot.PlotPriceLineEx(nCurBar, fS2, enuBarPos.enuBarPosLeft, _
                                          nEndBar, fS2, enuBarPos.enuBarPosRight, _
                                          anColor(1), anStyle(1), anWidth(1))

                    Call oPlot.PlotPriceLineEx(nCurBar, fR2, enuBarPos.enuBarPosLeft, _
                                          nEndBar, fR2, enuBarPos.enuBarPosRight, _
                      anColor(3), anStyle(3), anWidth(3))

                End If

                'Correct output values if out of bounds
                If nCurBar < nStartRec Then nCurBar = nStartRec
                ' The clamped nCurBar is the value stored in mnPrevOpenBar below, so the next
                ' GetRange starts from it.
                If nEndBar > nEndRec Then nEndBar = nEndRec

                ' Orders the pair so fT - fB is never negative; FloorPivotLevels already returns
                ' them in that order.
                If fB > fT Then
                    Dim dTemp As Single
                    dTemp = fT
                    fT = fB
                    fB = dTemp
                End If

                'EndofSession
                If fLowestClose = 0 Then

                    ' fLowestClose holds the previous session's band width, not a price. While it
                    ' is 0 (first usable session, or a zero width earlier), the width is only
                    ' stored and no signals are checked. The width is fT - fB = |2C - H - L| / 3,
                    ' so a close exactly mid-range gives 0 and restarts this warm-up.
                    fLowestClose = fT - fB


                Else

                    'Midsession
                    'Track Range

                    fPreviousH1L2 = fLowestClose
                    ' Example: H=110, L=90, C=106 gives P=102, B=100, T=104, so the width is 4.
                    fLowestClose = fT - fB



                    ' The percent filter passes only when the band narrows by more than Percent
                    ' percent. With a previous width of 2.0 and Percent 10, the threshold is 2.0 -
                    ' 0.2 = 1.8; a width of 1.5 passes and 1.9 does not. With UsePercent off,
                    ' every session after the first usable one is checked.
                    If UsePercent = False OrElse fLowestClose < fPreviousH1L2 - fPreviousH1L2 / 100 * Percent Then



                        'Check for crosgs
                        For i = nCurBar + 1 To nEndBar

                            'Check for crosses
                            If oDP.Close(i - 1) >= fS2 And oDP.Close(i) < fS2 Then

                                'Bearedness
                                oSignals.AddSignal(enuSignals.enuSignalsShort, i)

                            ElseIf oDP.Close(i - 1) <= fR2 And oDP.Close(i) > fR2 Then

                                'Bullishness
                                oSignals.AddSignal(enuSignals.enuSignalsLong, i)
                            End If

                        Next

                    End If

                End If


            End If

            ' The current open becomes the previous open for the next session's range.
            mnPrevOpenBar = nCurBar

            ' Moves to the next session. The loop stops once the start reaches nEndRec, so a
            ' session starting exactly at nEndRec is not processed.
            nCurBar = nEndBar + 1

        Loop While nCurBar < nEndRec


    End Sub

    ''' <summary>
    ''' Returns the first record of the session after the one holding nStartRec, or 0 when no later
    ''' record exists. FindSessionEnd reads that 0 as "runs to the last record".
    ''' </summary>
    Private Function FindSessionOpen(ByVal oDP As EldeLin.CNSDPBase, ByVal nStartRec As Integer) As Integer

        Dim nNextSession As Integer

        Dim dtLast As Date
        Dim dtNext As Date

        ' A series with one record or none has no next session.
        If oDP.NumRec <= 1 Then
            Return 0
        End If

        If nStartRec < 0 Then

            nStartRec = 0

        ElseIf nStartRec >= oDP.NumRec Then

            ' A start past the data returns the last index instead of searching.
            Return oDP.NumRec - 1

        End If

        dtLast = oDP.Date(nStartRec)


        Select Case oDP.Periodicity

            Case enuPeriodicity.enuPeriodMinutes

                ' For intraday bars the search starts from the close of the bar's trading period,
                ' so the next trade date falls after the current session.
                dtLast = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).MakeCloseDate(dtLast)


            ' Moves to the last second of the month. Example: 14 Mar at 10:00 becomes 1 Mar, then
            ' 1 Apr, then 31 Mar 23:59:59.
            Case enuPeriodicity.enuPeriodMonthly

                dtLast = dtLast.Date
                dtLast = dtLast.AddDays(-(dtLast.Day - 1))
                dtLast = dtLast.AddMonths(1)
                dtLast = dtLast.AddSeconds(-1)


            ' Moves to the last second of the calendar year in the same way.
            Case enuPeriodicity.enuPeriodYearly

                dtLast = dtLast.Date
                dtLast = dtLast.AddDays(-(dtLast.DayOfYear - 1))
                dtLast = dtLast.AddYears(1)
                dtLast = dtLast.AddSeconds(-1)

        End Select

        dtNext = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).NextTradeDate(dtLast)

        nNextSession = oDP.FindRecordByDate(dtNext)

        ' The record found can sit before dtNext; the next record is then the first one at or
        ' after it. At the last record there is no next one, so the result becomes 0.
        If oDP.Date(nNextSession) < dtNext Then
            If nNextSession = oDP.NumRec - 1 Then
                nNextSession = 0
            Else
                nNextSession += 1
            End If
        End If

        Return nNextSession

    End Function

    ''' <summary>
    ''' Returns the first record of the session that contains nStartRec, based on its period open
    ''' date. It returns 0 for tiny series or a start at or before the first record.
    ''' </summary>
    Private Function FindLastOpen(ByVal oDP As EldeLin.CNSDPBase, ByVal nStartRec As Integer) As Integer


        If oDP.NumRec <= 1 Then Return 0
        If nStartRec <= 0 Then Return 0
        ' A start past the end is pulled back to the last record.
        If nStartRec >= oDP.NumRec Then nStartRec = oDP.NumRec - 1

        Dim dt As Date = oDP.Date(nStartRec)

        Select Case oDP.Periodicity

            Case enuPeriodicity.enuPeriodMonthly
                ' Month and year periods use their first day before the open date is formed.
                dt = dt.AddDays(-(dt.Day - 1))

            Case enuPeriodicity.enuPeriodYearly
                dt = dt.AddDays(-(dt.DayOfYear - 1))

        End Select

        dt = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).MakeOpenDate(dt)

        oDP.TradePeriod(oDP.Periodicity, oDP.Compression).PrevTradeDate(dt)

        'convert into rec#
        Dim nLastOpen As Integer
        'Either the Record starts at that point
        'or else the Record preceeds that point
        nLastOpen = oDP.FindRecordByDate(dt)

        ' FindRecordByDate can return a record before dt or a negative index; stepping forward by
        ' one gives the first record at or after the open.
        If nLastOpen < 0 OrElse dt > oDP.Date(nLastOpen) Then nLastOpen += 1

        Return nLastOpen
    End Function

    ''' <summary>
    ''' Returns the last bar of the session starting at nStartRec: one before the next session's
    ''' open. When no next session exists (0), it returns the last record.
    ''' </summary>
    Private Function FindSessionEnd(ByVal oDP As EldeLin.CNSDPBase, ByVal nStartRec As Integer) As Integer

        FindSessionEnd = FindSessionOpen(oDP, nStartRec)

        If FindSessionEnd = 0 Then
            'Special Case when beyond end
            FindSessionEnd = oDP.NumRec - 1
        Else
            FindSessionEnd -= 1

        End If
    End Function

    ''' <summary>
    ''' Fills the high, low and close of the session from mnPrevOpenBar up to the bar before
    ''' nStartBar. It returns False when there is no previous bar, no previous open, or an empty
    ''' range.
    ''' </summary>
    Private Function GetRange(ByVal oDP As EldeLin.CNSDPBase, ByVal nStartBar As Integer, ByRef fHighestHigh As Single, ByRef fLowestLow As Single, ByRef fClose As Single) As Boolean

        Dim afHigh() As Single
        Dim afLow() As Single


        ' The reference close is the bar just before the current session's open.
        nStartBar -= 1

        If nStartBar < 0 Then
            Return False
        End If

        If mnPrevOpenBar < 0 Then
            Return False
        End If

        'Set reference point
        fClose = oDP.Close(nStartBar)

        'size the Array
        ReDim afHigh(nStartBar - mnPrevOpenBar)
        ' ReDim takes an upper bound, so these arrays hold nStartBar - mnPrevOpenBar + 1 bars,
        ' both ends included.
        ReDim afLow(nStartBar - mnPrevOpenBar)

        'High range from current forward
        Array.Copy(oDP.ArrHigh, mnPrevOpenBar, afHigh, 0, afHigh.Length)
        Array.Copy(oDP.ArrLow, mnPrevOpenBar, afLow, 0, afLow.Length)

        Array.Sort(afHigh)
        ' After sorting, the last high is the maximum and the first low is the minimum.
        Array.Sort(afLow)

        If afHigh.Length = 0 Then
            Return False
        End If

        fHighestHigh = afHigh(afHigh.Length - 1)
        fLowestLow = afLow(0)
        Return True

    End Function

    ''' <summary>
    ''' Full set from P = (H+L+C)/3. R1 = 2P-L and S1 = 2P-H; R2 and S2 are P plus or minus (H-L).
    ''' R3 = H+2(P-L) and S3 = L-2(H-P); R4 and S4 extend R3 and S3 by the R2-R1 and S1-S2 step. B
    ''' is the range midpoint, T = 2P-B, and the two are swapped so B &lt;= T.
    ''' </summary>
    Private Sub FloorPivotLevels(ByVal fHigh As Single, _
                                  ByVal fLow As Single, _
                                  ByVal fClose As Single, _
                                  ByRef fR1 As Single, _
                                  ByRef fR2 As Single, _
                                  ByRef fR3 As Single, _
                                  ByRef fR4 As Single, _
                                  ByRef fS1 As Single, _
                                  ByRef fS2 As Single, _
                                  ByRef fS3 As Single, _
                                  ByRef fS4 As Single, _
                                  ByRef fP As Single, _
                                  ByRef fB As Single, _
                                  ByRef fT As Single)

        ' Example: H=110, L=90, C=106 gives P=102, R1=114, S1=94, R2=122, S2=82.
        fP = (fHigh + fLow + fClose) / 3

        fB = (fHigh + fLow) / 2
        fT = fP - fB + fP

        If fB > fT Then
            Dim fTemp As Single
            fTemp = fT
            fT = fB
            fB = fTemp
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

    ''' <summary>
    ''' Same formulas as the fuller overload, returning only R1 to R3 and S1 to S3; P, B and T stay
    ''' local.
    ''' </summary>
    Private Sub FloorPivotLevels(ByVal fHigh As Single, _
                                 ByVal fLow As Single, _
                                 ByVal fClose As Single, _
                                 ByRef fR1 As Single, _
                                 ByRef fR2 As Single, _
                                 ByRef fR3 As Single, _
                                 ByRef fS1 As Single, _
                                 ByRef fS2 As Single, _
 ByRef fS3 As Single)



        Dim fP As Single
        Dim fB As Single
        Dim fT As Single
        fP = (fHigh + fLow + fClose) / 3

        fB = (fHigh + fLow) / 2
        fT = fP - fB + fP

        If fB > fT Then
            Dim fTemp As Single
            fTemp = fT
            fT = fB
            fB = fTemp
        End If

        fR1 = 2 * fP - fLow
        fS1 = 2 * fP - fHigh
        fR2 = fP - fS1 + fR1
        fS2 = fP - (fR1 - fS1)
        fR3 = 2 * (fP - fLow) + fHigh

        fS3 = fLow - 2 * (fHigh - fP)

    End Sub

    ''' <summary>
    ''' Same formulas, returning R1 to R4 and S1 to S4 without P, B or T.
    ''' </summary>
    Private Sub FloorPivotLevels(ByVal fHigh As Single, _
                    ByVal fLow As Single, _
                    ByVal fClose As Single, _
                    ByRef fR1 As Single, _
                    ByRef fR2 As Single, _
                    ByRef fR3 As Single, _
                    ByRef fR4 As Single, _
                    ByRef fS1 As Single, _
                    ByRef fS2 As Single, _
                   ByRef fS3 As Single, _
                   ByRef fS4 As Single)



        Dim fP As Single
        Dim fB As Single
        Dim fT As Single
        fP = (fHigh + fLow + fClose) / 3

        fB = (fHigh + fLow) / 2
        fT = fP - fB + fP

        If fB > fT Then
            Dim fTemp As Single
            fTemp = fT
            fT = fB
            fB = fTemp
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

    ''' <summary>
    ''' The overload RunSignals calls. It returns R1, R2, S1, S2 and the P, B and T values used for
    ''' the band width, with B &lt;= T.
    ''' </summary>
    Private Sub FloorPivotLevels(ByVal fHigh As Single, _
                               ByVal fLow As Single, _
                               ByVal fClose As Single, _
                               ByRef fR1 As Single, _
                               ByRef fR2 As Single, _
                               ByRef fS1 As Single, _
                               ByRef fS2 As Single, _
                               ByRef fP As Single, _
                               ByRef fB As Single, _
                               ByRef fT As Single)

        fP = (fHigh + fLow + fClose) / 3

        fB = (fHigh + fLow) / 2
        fT = fP - fB + fP

        If fB > fT Then
            Dim fTemp As Single
            fTemp = fT
            fT = fB
            fB = fTemp
        End If

        fR1 = 2 * fP - fLow
        fS1 = 2 * fP - fHigh
        fR2 = fP - fS1 + fR1
        ' R1 - S1 equals H - L, so S2 = P - (H - L) and R2 = P + (H - L); the band between S2 and
        ' R2 is twice the prior range wide.
        fS2 = fP - (fR1 - fS1)
        Dim fR3 As Single = 2 * (fP - fLow) + fHigh

        Dim fS3 As Single = fLow - 2 * (fHigh - fP)

    End Sub


End Class
