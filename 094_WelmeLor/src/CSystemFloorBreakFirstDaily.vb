#Region " IMPORTS "

' This namespace holds all of the financial objects
Imports EldeLin
Imports System.Runtime.InteropServices


#End Region

#Region " ---> WelmeLor <---- "

' System stubs are coded in the WelmeLor namespace.
#Region " OSSystem "

' WelmeLor hold a Strategy.  The following strategy calculates the floor pivots of the prior
' month from the daily data.  In each session, we compare the range between the pivot levels B
' and T with the range of the previous session, and if it has narrowed by more than the passed
' Percent parameter (or always, when the percent test is switched off), we wait for a close
' below S1 to sell short or a close above R1 to buy.
'
' A breakout signal is issued at the end of the bar that had the breakout.

' A developer should create his own classes that inherit from CSystemBase.
Public Class CSystemFloorBreakFirstDaily
    Inherits CSystemBase

    ''' <summary>
    ''' Names the system, its lines and its parameters for the host, in the order the code reads
    ''' manLine*(0..6) and mafParamValue(0..1).
    ''' </summary>
    Public Sub New()
        InitializeSystem(enuSystemClass.enuSystemClassTrend)
        InitializeDescription("Floor Pivot First Break Daily", "FPB1D", "Breaks of the first support and resistance of the previous day")
        InitializeDisplaySettings(7, New String() {"S1", "S2", "R1", "R2", "P", "B", "T"})
        InitializeParameters(2, New String() {"Percent", "Use Percent"}, _
            New enuParamType() {enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeBoolean}, _
            New Single() {0, 0})
    End Sub

    ' ----- DECLARATIONS FOR STRATEGY CFloorBreak -------
    Protected mnPrevOpenBar As Integer     ' hold the previous session open date
    ''' <summary>
    ''' Reset to -1 at the start of each run and set to each session's open as the loop
    ''' advances.
    ''' </summary>
    Private mnPrevOpenBarDaily As Integer ' hold the previous session open date

    ' Create the plot and the signals specific to the FloorPivots for the current data set
    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, _
     ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)

        Dim sNativeStack As String = String.Empty

        ' Only exceptions the filter accepts are caught and logged; others reach the caller.
        ' Exception pointers are read in the When filter, before the stack unwinds.
        Try
            ' ParameterValue(0) is the narrowing percent and ParameterValue(1), through CBool,
            ' switches the percent test on or off. Plotting covers every record.
            RunSignals(0, oDP.NumRec, oDP, ParameterValue(0), CBool(ParameterValue(1)), oSignals, oIndicators, _
              oPlot, True, manLineColor, manLineStyle, manLineWidth)
        Catch exception As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(exception, Err.Number, Err.Description, exception.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeStack, False)
        End Try

    End Sub


    ' Create the signals specific to the FloorPivots for the current data set
    Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)

        Dim sNativeStack As String = String.Empty

        Try
            ' With bPlot False the plot object is never touched, so Nothing is passed for it.
            RunSignals(nStartRec, nEndRec, oDP, ParameterValue(0), CBool(ParameterValue(1)), oSignals, oIndicators, _
              Nothing, False, manLineColor, manLineStyle, manLineWidth)
        Catch exception As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(exception, Err.Number, Err.Description, exception.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeStack, False)
        End Try

    End Sub

    ' The Warmup period is the number of records needed before the system can be calculated.
    Public Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer

        Dim nWarmupPeriod As Integer
        Dim sNativeStack As String = String.Empty

        Try
            '// start calculating from the 500th record
            nWarmupPeriod = 500
        Catch exception As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(exception, Err.Number, Err.Description, exception.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeStack, False)
        End Try

        Return nWarmupPeriod

    End Function


    ' Run the plot and/or the signals
    Private Sub RunSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByVal Percent As Single, ByVal UsePercent As Boolean, ByVal oSignals As CSignalsBase, _
                           ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean, _
                           ByVal anColor() As Integer, ByVal anStyle() As enuLineStyle, ByVal anWidth() As Short)

        '****************
        ' Plot the pivot levels only between SessionStarts and SessionEnds
        '****************
        ' VARIABLES
        Dim fR1 As Single
        Dim fR2 As Single
        Dim fS1 As Single
        Dim fS2 As Single
        Dim fP As Single
        Dim fB As Single
        Dim fT As Single
        Dim fHigh As Single
        Dim fLow As Single
        Dim fClose As Single
        Dim nEndBar As Integer
        Dim nOpenBar As Integer

        Dim fRange As Single
        Dim fPrevRange As Single

        ' Weekly data produces nothing, and periods that are not time-based exit before any
        ' work.
        If oDP.Periodicity <> enuPeriodicity.enuPeriodWeekly Then
            If oDP.Period.TimeBased = False Then Exit Sub

            '// reset variable
            mnPrevOpenBarDaily = -1

            ' A result of 0 is read as no earlier open. The search then moves to the first
            ' record of the month after nStartRec's month, or to 0 if there is none.
            nOpenBar = Me.FindLastOpenDaily(oDP, nStartRec)
            If nOpenBar = 0 Then
                nOpenBar = Me.FindSessionOpenDaily(oDP, nStartRec)
            End If

            Do
                ' Ends at the last record of the month that holds nOpenBar.
                nEndBar = FindSessionEndDaily(oDP, nOpenBar)

                ' When the prior month's range is unavailable, this session gets no levels or
                ' signals, but the loop still advances. The previous width is kept, so the
                ' next comparison spans the skipped session.
                If GetRangeDaily(oDP, nOpenBar, fHigh, fLow, fClose) Then
                    ' Calculate the floor pivots for the current session
                    FloorPivotLevels(fHigh, fLow, fClose, fR1, fR2, fS1, fS2, fP, fB, fT)

                    ' Lines are drawn before the open and end bars are clamped, so each level
                    ' spans its whole session even where it reaches past the requested range.
                    ' S1 uses style slot 0 and R1 uses slot 2, so the color, style and width
                    ' arrays need at least three entries.
                    If bPlot Then
                        ' plot lines
                        oPlot.PlotPriceLineEx(nOpenBar, fS1, enuBarPos.enuBarPosLeft, nEndBar, fS1, enuBarPos.enuBarPosRight, anColor(0), anStyle(0), anWidth(0))

                        oPlot.PlotPriceLineEx(nOpenBar, fR1, enuBarPos.enuBarPosLeft, nEndBar, fR1, enuBarPos.enuBarPosRight, anColor(2), anStyle(2), anWidth(2))
                    End If

                    ' Make sure the nOpenBar and nEndBar variables are within the bounds of nStartRec and nEndRec
                    If nOpenBar < nStartRec Then nOpenBar = nStartRec
                    If nEndBar > nEndRec Then nEndBar = nEndRec

                    ' Keeps fT - fB non-negative so the width comparisons below work on a
                    ' size.
                    If fB > fT Then
                        Dim fswap As Single
                        fswap = fT
                        fT = fB
                        fB = fswap
                    End If

                    ' A zero previous range means no session has been measured yet, so the
                    ' first session with valid levels only stores its T - B width and never
                    ' signals. A session whose T - B is exactly 0 (close at the midpoint of
                    ' high and low) also resets the comparison this way.
                    If fPrevRange = 0 Then
                        fPrevRange = fT - fB
                    Else
                        ' fRange takes the previous session's width and fPrevRange is
                        ' overwritten with the current one. The test below therefore asks
                        ' whether the current width is narrower than the previous one by more
                        ' than Percent. Example: previous width 4 and Percent 25 give a
                        ' threshold of 4 - 1 = 3, so signals need a current width below 3.
                        fRange = fPrevRange
                        fPrevRange = fT - fB

                        '//   ADD SIGNALS ONLY IF PRICE IS NOT MOVING A LOT
                        ' Add the signals on each bar so that we can test the close above R1 / below S1 in each session
                        If UsePercent = False OrElse fPrevRange < fRange - ((fRange / 100) * Percent) Then
                            For J As Integer = nOpenBar + 1 To nEndBar
                                ' Signals fire on a crossing, the prior close on or beyond the
                                ' level and this close past it. J starts at nOpenBar + 1, so
                                ' the first bar of a session is never compared with the last
                                ' bar of the previous session. S1 is never above R1, so one
                                ' close cannot trigger both branches.
                                If oDP.Close(J - 1) >= fS1 And oDP.Close(J) < fS1 Then
                                    '' sell short on this day by issuing a short signal at the end of this day
                                    oSignals.AddSignal(enuSignals.enuSignalsShort, J)
                                ElseIf oDP.Close(J - 1) <= fR1 And oDP.Close(J) > fR1 Then
                                    '' buy on this day by issuing a buy signal at the end of this day
                                    oSignals.AddSignal(enuSignals.enuSignalsLong, J)
                                End If
                            Next
                        End If

                    End If

                End If ' GetRangeDaily

                ' Move onto the next session
                mnPrevOpenBarDaily = nOpenBar
                ' The next session begins one past this end. Because nEndBar was capped at
                ' nEndRec, the loop stops once the requested range is covered.
                nOpenBar = nEndBar + 1
            Loop While nOpenBar < nEndRec

        End If ' If oDP.Periodicity <> enuPeriodicity.enuPeriodWeekly Then
    End Sub

#Region " Session Open/End Routines "

    ' Find an appropriate session open bar for nStartRec according to each period
    Protected Function FindSessionOpen(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer) As Integer
        Dim dt As Date
        Dim dtN As Date
        Dim nOpen As Integer

        '****************
        ' NOTE:
        ' Return the index of the record that holds the session open for the passed record.
        '****************
        Select Case True
            ' Select Case True runs only the first matching case. A negative start is moved to
            ' 0, and a start past the data returns the last record.
            Case oDP.NumRec <= 1
                Return 0
            Case nStartRec < 0
                nStartRec = 0
            Case nStartRec >= oDP.NumRec
                Return oDP.NumRec - 1
        End Select

        ' find the datetime of the bar open for nStartRec
        dt = oDP.Date(nStartRec)
        Select Case oDP.Periodicity
            Case enuPeriodicity.enuPeriodMinutes
                dt = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).MakeCloseDate(dt)
            Case enuPeriodicity.enuPeriodDaily
                dt = dt.Date
                ' Daily data: this becomes the last second of the month holding the bar, so
                ' the next trade date after it is the first session of the following month.
                ' The function therefore returns the first record of the next period, not of
                ' the bar's own period.
                dt = dt.AddDays(-(dt.Day - 1))
                dt = dt.AddMonths(1)
                dt = dt.AddSeconds(-1)
            Case enuPeriodicity.enuPeriodWeekly
                dt = dt.Date
                ' Weekly data: this becomes the last second of the year holding the bar.
                dt = dt.AddDays(-(dt.DayOfYear - 1))
                dt = dt.AddYears(1)
                dt = dt.AddSeconds(-1)
        End Select

        dtN = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).NextTradeDate(dt)

        ' find the most recent record on or after the desired datetime
        nOpen = oDP.FindRecordByDate(dtN)

        ' If the matched record lies before the next session's date, move to the following
        ' record, or back to the first record if it is the last one.
        If oDP.Date(nOpen) < dtN Then
            ' When no record exists at or after the next trade date, 0 is returned as a "no
            ' next session" value. Callers treat 0 that way, so a real open at record 0 cannot
            ' be told apart from it.
            If nOpen = oDP.NumRec - 1 Then
                nOpen = 0
            Else
                nOpen += 1
            End If
        End If

        Return nOpen
    End Function

    ' Find an appropriate session open bar for nStartRec according to each period
    Protected Function FindLastOpen(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer) As Integer
        Dim dt As Date
        Dim dtP As Date
        Dim nOpen As Integer

        '****************
        ' NOTE:
        ' Return the index of the record that holds the session open for the passed record.
        '****************
        Select Case True
            Case oDP.NumRec <= 1
                Return 0
            ' A start at or before record 0 returns 0, which RunSignals takes as the cue to
            ' search forward with FindSessionOpenDaily.
            Case nStartRec <= 0
                Return 0
            Case nStartRec >= oDP.NumRec
                nStartRec = oDP.NumRec - 1
        End Select

        ' find the datetime of the bar open for nStartRec
        dt = oDP.Date(nStartRec)
        Select Case oDP.Periodicity
            Case enuPeriodicity.enuPeriodDaily
                ' Moves to the first day of the month and keeps the time of day.
                dt = dt.AddDays(-(dt.Day - 1))
            Case enuPeriodicity.enuPeriodWeekly
                dt = dt.AddDays(-(dt.DayOfYear - 1))
        End Select

        ' Get the last open date for this dataset
        dt = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).MakeOpenDate(dt)
        dtP = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).PrevTradeDate(dt)

        ' find the most recent record on or after the desired datetime
        nOpen = oDP.FindRecordByDate(dt)

        ' If no record was found, or the matched record lies before the open date,
        ' move to the next record to get a record in session nStartRec.
        If nOpen < 0 OrElse dt > oDP.Date(nOpen) Then
            ' A missing record (-1) becomes record 0, and a record before the open date moves
            ' to the next one.
            nOpen += 1
        End If

        Return nOpen
    End Function

    ' Return the record that ends the session with RecOpen for the passed period
    Protected Function FindSessionEnd(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer) As Integer
        '****************
        ' NOTE:
        ' Return the index of the record that holds the session close for the passed record.
        '****************
        Dim nRecOpen As Integer, nRecEnd As Integer

        ' Get the record that begins the session for nStartRec
        nRecOpen = FindSessionOpen(oDP, nStartRec)
        ' A next-session open of 0 means no later period exists, so the session runs to the
        ' last record.
        If nRecOpen = 0 Then
            nRecEnd = oDP.NumRec - 1
        Else
            ' Return the record before the open record
            nRecEnd = nRecOpen - 1
        End If

        Return nRecEnd
    End Function


    ' Return the highest high and lowest low from the previous session open to the previous bar, together with the close
    Protected Function GetRange(ByVal oDP As CNSDPBase, ByVal nStartBar As Integer, ByRef fHighestHigh As Single, ByRef fLowestLow As Single, ByRef fClose As Single) As Boolean
        ' Adjust to previous bar
        nStartBar -= 1

        '// get the data range for the days after session start until today
        If nStartBar < 0 Then
            ' enough data has not been accumulated before this session
            Return False
        End If


        ' A negative value marks the previous session open as not yet found.
        If mnPrevOpenBar < 0 Then
            ' our prev session open bar was not found
            Return False
        End If

        ' from session open bar until today high lowest low
        fClose = oDP.Close(nStartBar)

        ' The upper bound is inclusive, so mnPrevOpenBar 40 and nStartBar 59 give 20 bars. The
        ' array is empty only when nStartBar is mnPrevOpenBar - 1.
        Dim aHigh(nStartBar - mnPrevOpenBar) As Single
        Dim aLow(nStartBar - mnPrevOpenBar) As Single

        Array.Copy(oDP.ArrHigh, mnPrevOpenBar, aHigh, 0, aHigh.Length)
        Array.Copy(oDP.ArrLow, mnPrevOpenBar, aLow, 0, aLow.Length)

        Array.Sort(aHigh)
        Array.Sort(aLow)
        If aHigh.Length = 0 Then
            ' happens when only 1 bar in the current session 
            Return False
        End If

        fHighestHigh = aHigh(aHigh.Length - 1)
        fLowestLow = aLow(0)
        Return True
    End Function

    ' Find an appropriate session open bar for nStartRec according to each period
    Public Function FindSessionOpenDaily(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer) As Integer
        Dim dt As Date
        Dim dtN As Date
        Dim nOpen As Integer
        Dim sNativeStack As String = String.Empty

        Try

            '****************
            ' NOTE:
            ' Return the index of the record that holds the session open for the passed record.
            '****************
            Select Case True
                Case oDP.NumRec <= 1
                    Return 0
                Case nStartRec < 0
                    nStartRec = 0
                Case nStartRec >= oDP.NumRec
                    Return oDP.NumRec - 1
            End Select

            ' find the datetime of the bar open for nStartRec
            dt = oDP.Date(nStartRec)
            Select Case oDP.Periodicity
                Case enuPeriodicity.enuPeriodMinutes
                    dt = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).MakeCloseDate(dt)
                Case enuPeriodicity.enuPeriodDaily
                    dt = dt.Date
                    dt = dt.AddDays(-(dt.Day - 1))
                    dt = dt.AddMonths(1)
                    dt = dt.AddSeconds(-1)
                Case enuPeriodicity.enuPeriodWeekly
                    dt = dt.Date
                    dt = dt.AddDays(-(dt.DayOfYear - 1))
                    dt = dt.AddYears(1)
                    dt = dt.AddSeconds(-1)
            End Select

            dtN = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).NextTradeDate(dt)

            ' find the most recent record on or after the desired datetime
            nOpen = oDP.FindRecordByDate(dtN)

            ' If the matched record lies before the next session's date, move to the following
            ' record, or back to the first record if it is the last one.
            If oDP.Date(nOpen) < dtN Then
                If nOpen = oDP.NumRec - 1 Then
                    nOpen = 0
                Else
                    nOpen += 1
                End If
            End If

            Return nOpen

        Catch exception As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            ' After logging, the function returns 0, the same value used for "no next
            ' session".
            LogError(exception, Err.Number, Err.Description, exception.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeStack, False)
        End Try
    End Function

    ' Find an appropriate session open bar for nStartRec according to each period
    Friend Function FindLastOpenDaily(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer) As Integer
        Dim dt As Date
        Dim dtP As Date
        Dim nOpen As Integer

        '****************
        ' NOTE:
        ' Return the index of the record that holds the session open for the passed record.
        '****************
        Select Case True
            Case oDP.NumRec <= 1
                Return 0
            Case nStartRec <= 0
                Return 0
            Case nStartRec >= oDP.NumRec
                nStartRec = oDP.NumRec - 1
        End Select

        ' find the datetime of the bar open for nStartRec
        dt = oDP.Date(nStartRec)
        Select Case oDP.Periodicity
            Case enuPeriodicity.enuPeriodDaily
                dt = dt.AddDays(-(dt.Day - 1))
            Case enuPeriodicity.enuPeriodWeekly
                dt = dt.AddDays(-(dt.DayOfYear - 1))
        End Select

        ' Get the last open date for this dataset
        dt = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).MakeOpenDate(dt)
        dtP = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).PrevTradeDate(dt)

        ' find the most recent record on or after the desired datetime
        nOpen = oDP.FindRecordByDate(dt)

        ' If no record was found, or the matched record lies before the open date,
        ' move to the next record to get a record in session nStartRec.
        If nOpen < 0 OrElse dt > oDP.Date(nOpen) Then
            nOpen += 1
        End If

        Return nOpen
    End Function


    ' Return the record that ends the session that holds nStartBar
    Public Function FindSessionEndDaily(ByVal oDP As CNSDPBase, ByVal nStartBar As Integer) As Integer
        Dim sNativeStack As String = String.Empty

        Try

            Dim nRecOpen As Integer
            Dim nRecEnd As Integer
            ' Get the record that begins the session for nStartBar
            nRecOpen = FindSessionOpen(oDP, nStartBar)
            If nRecOpen = 0 Then
                nRecEnd = oDP.NumRec - 1
            Else
                ' Return the record before the open record
                nRecEnd = nRecOpen - 1
            End If
            Return nRecEnd

        Catch exception As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            ' After logging, the function returns 0, ending the session at record 0.
            LogError(exception, Err.Number, Err.Description, exception.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeStack, False)
        End Try
    End Function


    ' Return the highest high and lowest low of the prior month on the daily data, together with its close
    Public Function GetRangeDaily(ByVal oDP As CNSDPBase, ByVal nStartBar As Integer, ByRef fHighestHigh As Single, ByRef fLowestLow As Single, ByRef fClose As Single) As Boolean
        Dim sNativeStack As String = String.Empty

        Try

            Dim oDPDaily As CNSDPBase
            Dim dt As Date
            Dim dtMonthStart As Date
            Dim dtOneMonthBack As Date
            ' Get the daily dataset for the current symbol
            oDPDaily = oDP.GetDP(enuDPConfirmation.enuDPConfirmationTimeFrame, enuPeriodicity.enuPeriodDaily, 1)
            dt = oDP.Date(nStartBar)
            dtMonthStart = dt.Date
            ' A default Date is rejected before the month arithmetic, which would otherwise
            ' step below the earliest representable date and throw.
            If dtMonthStart = Nothing Then Return False
            If oDPDaily Is Nothing Then Return False
            ' Both dates step back to the last second of a month. dtMonthStart becomes the end
            ' of the prior month and dtOneMonthBack the end of the month before that.
            dtMonthStart = dtMonthStart.AddDays(-(dtMonthStart.Day - 1))
            dtOneMonthBack = dtMonthStart.AddMonths(-1)
            dtMonthStart = dtMonthStart.AddSeconds(-1)
            dtOneMonthBack = dtOneMonthBack.AddSeconds(-1)
            ' Get the last daily bar of the prior month
            nStartBar = oDPDaily.FindRecordByDate(dtMonthStart)
            ' FindSessionOpen on a bar of the prior month returns the first daily record of
            ' the current month, and one less is the prior month's last bar. A 0 result
            ' (current month not yet in the daily data) becomes -1 and is rejected below.
            nStartBar = FindSessionOpen(oDPDaily, nStartBar) - 1

            If nStartBar < 0 Then
                ' enough data has not been accumulated before this session
                Return False
            End If

            ' Look for the first daily bar of the prior month
            Dim nOpen As Integer
            nOpen = oDPDaily.FindRecordByDate(dtOneMonthBack)

            If nOpen < 0 Then
                ' our prev session open bar was not found, no historical data on this month yet
                Return False
            End If

            ' This lifts the record from two months back to the first daily record of the
            ' prior month, so the range covers exactly the prior month.
            nOpen = FindSessionOpen(oDPDaily, nOpen)

            ' from session open bar until the end of the session high lowest low
            fClose = oDPDaily.Close(nStartBar)

            ' VB array bounds are inclusive, so this holds nStartBar - nOpen + 1 bars.
            ' Example: a prior month at records 100 to 120 gives 21 elements.
            Dim aHigh(nStartBar - nOpen) As Single
            Dim aLow(nStartBar - nOpen) As Single

            Array.Copy(oDPDaily.ArrHigh, nOpen, aHigh, 0, aHigh.Length)
            Array.Copy(oDPDaily.ArrLow, nOpen, aLow, 0, aLow.Length)

            Array.Sort(aHigh)
            ' After an ascending sort the highest high is the last element and the lowest low
            ' is the first.
            Array.Sort(aLow)
            If aHigh.Length = 0 Then
                ' happens when only 1 bar in the current session 
                Return False
            End If

            fHighestHigh = aHigh(aHigh.Length - 1)
            fLowestLow = aLow(0)
            Return True
        Catch exception As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            ' After logging, the function returns False, so the session is skipped.
            LogError(exception, Err.Number, Err.Description, exception.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeStack, False)
        End Try


    End Function

#End Region

#Region " CreateLevels "

    ' Create the basic levels based on the prior session bars High, Low and Close
    Protected Sub FloorPivotLevels(ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, _
     ByRef fR1 As Single, ByRef fR2 As Single, ByRef fR3 As Single, ByRef fR4 As Single, _
     ByRef fS1 As Single, ByRef fS2 As Single, ByRef fS3 As Single, ByRef fS4 As Single, _
     ByRef fP As Single, ByRef fB As Single, ByRef fT As Single)

        'FLOOR TRADERS PIVOT POINT FORMULAE:
        'P = (H + L + C) / 3
        'R1 = (2 * P) - L
        'S1 = (2 * P) - H
        'R2 = P - S1 + R1
        'S2 = P - (R1 - S1)
        'R3 = 2 * (P - L) + H
        'S3 = L - 2 * (H - P)

        fP = (fHigh + fLow + fClose) / 3
        ' T = 2P - B mirrors B around P, so T - B equals |2C - H - L| / 3. Example: H 110, L
        ' 90, C 106 give P 102, B 100, T 104, a width of 4.
        fB = (fHigh + fLow) / 2
        fT = fP - fB + fP
        ' The swap keeps B at or below T whichever side of the midpoint the close lies.
        If fB > fT Then
            Dim f As Single
            f = fT
            fT = fB
            fB = f
        End If
        ' With the same inputs, R1 = 204 - 90 = 114 and S1 = 204 - 110 = 94. R2 is 122, S2 82,
        ' R3 134 and S3 74.
        fR1 = 2 * fP - fLow
        fS1 = 2 * fP - fHigh
        fR2 = fP - fS1 + fR1
        fS2 = fP - (fR1 - fS1)
        fR3 = 2 * (fP - fLow) + fHigh
        fS3 = fLow - 2 * (fHigh - fP)
        ' Continuing the example, R4 = 122 - 114 + 134 = 142 and S4 = 74 - (94 - 82) = 62.
        fR4 = fR2 - fR1 + fR3
        fS4 = fS3 - (fS1 - fS2)

    End Sub


    ' Create the basic levels based on the prior session bars High, Low and Close
    Protected Sub FloorPivotLevels(ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, _
     ByRef fR1 As Single, ByRef fR2 As Single, ByRef fR3 As Single, _
     ByRef fS1 As Single, ByRef fS2 As Single, ByRef fS3 As Single)

        'FLOOR TRADERS PIVOT POINT FORMULAE:
        'P = (H + L + C) / 3
        'R1 = (2 * P) - L
        'S1 = (2 * P) - H
        'R2 = P - S1 + R1
        'S2 = P - (R1 - S1)
        'R3 = 2 * (P - L) + H
        'S3 = L - 2 * (H - P)

        Dim fPivot As Single
        ' In this overload B and T are local only; they are computed but not returned.
        Dim fB As Single
        Dim fT As Single
        fPivot = (fHigh + fLow + fClose) / 3
        fB = (fHigh + fLow) / 2
        fT = fPivot - fB + fPivot
        If fB > fT Then
            Dim f As Single
            f = fT
            fT = fB
            fB = f
        End If
        fR1 = 2 * fPivot - fLow
        fS1 = 2 * fPivot - fHigh
        fR2 = fPivot - fS1 + fR1
        fS2 = fPivot - (fR1 - fS1)
        fR3 = 2 * (fPivot - fLow) + fHigh
        fS3 = fLow - 2 * (fHigh - fPivot)

    End Sub


    ' Create the basic levels based on the prior session bars High, Low and Close
    Protected Sub FloorPivotLevels(ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, _
     ByRef fR1 As Single, ByRef fR2 As Single, ByRef fR3 As Single, ByRef fR4 As Single, _
     ByRef fS1 As Single, ByRef fS2 As Single, ByRef fS3 As Single, ByRef fS4 As Single)

        'FLOOR TRADERS PIVOT POINT FORMULAE:
        'P = (H + L + C) / 3
        'R1 = (2 * P) - L
        'S1 = (2 * P) - H
        'R2 = P - S1 + R1
        'S2 = P - (R1 - S1)
        'R3 = 2 * (P - L) + H
        'S3 = L - 2 * (H - P)

        Dim fPivot As Single
        Dim fB As Single
        Dim fT As Single
        fPivot = (fHigh + fLow + fClose) / 3
        fB = (fHigh + fLow) / 2
        fT = fPivot - fB + fPivot
        If fB > fT Then
            Dim f As Single
            f = fT
            fT = fB
            fB = f
        End If
        fR1 = 2 * fPivot - fLow
        fS1 = 2 * fPivot - fHigh
        fR2 = fPivot - fS1 + fR1
        fS2 = fPivot - (fR1 - fS1)
        fR3 = 2 * (fPivot - fLow) + fHigh
        fS3 = fLow - 2 * (fHigh - fPivot)
        fR4 = fR2 - fR1 + fR3
        fS4 = fS3 - (fS1 - fS2)

    End Sub


    ' Create the basic levels based on the prior session bars High, Low and Close
    Protected Sub FloorPivotLevels(ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, _
     ByRef fR1 As Single, ByRef fR2 As Single, _
     ByRef fS1 As Single, ByRef fS2 As Single, ByRef fP As Single, ByRef fB As Single, ByRef fT As Single)

        'P = (H + L + C) / 3
        'B = (H + L) / 2
        'T = P - B + P
        'R1 = 2 * P - L
        'S1 = 2 * P - H
        'R2 = P - S1 + R1
        'S2 = P - (R1 - S1)
        'R3 = 2 * (P - L) + H
        'S3 = L - 2 * (H - P)

        Dim fR3 As Single
        Dim fS3 As Single

        ' This overload feeds RunSignals, and on return fB is never above fT.
        fP = (fHigh + fLow + fClose) / 3
        fB = (fHigh + fLow) / 2
        fT = fP - fB + fP
        If fB > fT Then
            Dim f As Single
            f = fT
            fT = fB
            fB = f
        End If
        fR1 = 2 * fP - fLow
        fS1 = 2 * fP - fHigh
        fR2 = fP - fS1 + fR1
        fS2 = fP - (fR1 - fS1)
        fR3 = 2 * (fP - fLow) + fHigh
        fS3 = fLow - 2 * (fHigh - fP)

    End Sub

#End Region

End Class

#End Region ' OSSystem

#End Region
