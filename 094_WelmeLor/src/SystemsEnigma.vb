' Two trading systems for the host's CSystemBase framework each turn a price series into long and
' short signals and, when plotting, draw the levels they test. CSystemFloorBreakSecondDaily walks
' the series one session at a time. For each session it takes the previous month's high, low and
' close from a monthly series, derives floor-pivot levels from them, and signals when a close
' crosses the second support or resistance, optionally only when the pivot band has narrowed by a
' given percent since the previous session. CSystemGAPB compares each bar with the one before and
' signals when the gap between them is at least a percent of the earlier bar's price or a multiple
' of a Wilder average true range. In both classes CreatePlot and CreateSignals funnel into a
' private RunSignals that differs only in record range and plot use, and public entries log
' exceptions that pass the host's native-exception filter.
Option Strict On

Imports EldeLin
Imports OSUtility
Imports System.Convert
Imports System.Math
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic
Imports System

''' <summary>
''' Floor-pivot breakout system. Its session helpers come in pairs (FindSessionOpen and
''' FindSessionOpenDaily, FindLastOpen and FindLastOpenDaily, FindSessionEnd and
''' FindSessionEndDaily) whose bodies compute the same indices; RunSignals calls the Daily forms.
''' </summary>
Public Class CSystemFloorBreakSecondDaily
    Inherits CSystemBase

    ''' <summary>
    ''' Names the system, its lines and its parameters for the host, in the order the code reads
    ''' manLine*(0..6) and mafParamValue(0..1).
    ''' </summary>
    Public Sub New()
        InitializeSystem(enuSystemClass.enuSystemClassTrend)
        InitializeDescription("Floor Pivot Second Break Daily", "FPB2D", "Breaks of the second support and resistance of the previous month")
        InitializeDisplaySettings(7, New String() {"S1", "S2", "R1", "R2", "P", "B", "T"})
        ' Defaults are Percent 0 and Use Percent off, so by default every session after the first
        ' is scanned. Use Percent is stored as a Single and read back through Convert.ToBoolean,
        ' so any nonzero value turns the narrowing filter on.
        InitializeParameters(2, New String() {"Percent", "Use Percent"}, _
            New enuParamType() {enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeBoolean}, _
            New Single() {0, 0})
    End Sub

    ''' <summary>
    ''' Start bar of the previous session for GetRange; a negative value makes GetRange report no
    ''' range.
    ''' </summary>
    Protected mnPrevOpenBar As Integer
    ''' <summary>
    ''' RunSignals sets this to -1 before its loop and then to each processed session's start bar,
    ''' after any clamping.
    ''' </summary>
    Private mnPrevOpenBarDaily As Integer

    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
        Dim sStackInfo As String = String.Empty

        Try
            ' Runs the whole series with plotting on, so the plot pass also adds signals. The end
            ' index is NumRec, but on their normal paths the session ends from FindSessionEndDaily
            ' never exceed NumRec - 1.
            RunSignals(0, oDP.NumRec, oDP, ParameterValue(0), ToBoolean(ParameterValue(1)), oSignals, oIndicators, oPlot, True, manLineColor, manLineStyle, manLineWidth)

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sStackInfo)
            ' The When filter decides whether an exception is caught and fills sStackInfo with
            ' native stack details that are appended to the managed trace here; exceptions it
            ' rejects propagate to the host.
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackInfo, False)

        End Try

    End Sub

    Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
        Dim sStackInfo As String = String.Empty

        Try
            ' Signal-only pass over the host's requested range; bPlot False keeps RunSignals from
            ' touching the Nothing plot object.
            RunSignals(nStartRec, nEndRec, oDP, ParameterValue(0), ToBoolean(ParameterValue(1)), oSignals, oIndicators, Nothing, False, manLineColor, manLineStyle, manLineWidth)

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sStackInfo)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackInfo, False)

        End Try
    End Sub

    Public Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer
        Dim sStackInfo As String = String.Empty
        Try
            ' Fixed 500 bars, whatever afMaxParam holds.
            Return 500
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sStackInfo)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Walks sessions from the one containing nStartRec until a session start reaches nEndRec. For
    ''' each session with a prior-month range it plots S2 and R2 when bPlot, then compares the pivot
    ''' band width (T - B) with the previous session's. The first session with a nonzero band only
    ''' seeds Range; later sessions add signals for closes that cross S2 downward (short) or R2
    ''' upward (long).
    ''' </summary>
    Private Sub RunSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByVal Percent As Single, ByVal UsePercent As Boolean, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean, ByVal anColor() As Integer, ByVal anStyle() As enuLineStyle, ByVal anWidth() As Short)
        Dim Range As Single = 0
        Dim nLastStartBar, nSessionEnd As Integer


        ' Yearly or non-time-based periods produce neither signals nor plot lines.
        If oDP.Periodicity <> enuPeriodicity.enuPeriodYearly AndAlso oDP.Period.TimeBased Then
            Dim nStartBar As Integer
            Dim nYesterdayHigh, nYesterdayLow, nYesterdayClose As Single
            Dim nPivot, nPivotLow, nPivotHigh As Single
            Dim nR1, nR2, nS1, nS2 As Single

            Dim nLastRange As Single

            mnPrevOpenBarDaily = -1

            nLastStartBar = FindLastOpenDaily(oDP, nStartRec)

            ' A 0 result, from a start at the first record, a one-record series or an open found
            ' at index 0, falls back to the next session's open.
            If nLastStartBar = 0 Then
                nLastStartBar = FindSessionOpenDaily(oDP, nStartRec)
            End If

            Do

                ' The session ends on the bar before the next session's open, or on the last
                ' record when there is no next session.
                nSessionEnd = FindSessionEndDaily(oDP, nLastStartBar)

                ' Levels come from the previous calendar month's monthly data, not from this
                ' series; a session without such data gets no lines or signals and leaves Range
                ' unchanged.
                If GetRangeDaily(oDP, nLastStartBar, nYesterdayHigh, nYesterdayLow, nYesterdayClose) Then
                    ' Here nPivotLow and nPivotHigh receive B and T; see FloorPivotLevels for a
                    ' worked example.
                    Call FloorPivotLevels(nYesterdayHigh, nYesterdayLow, nYesterdayClose, nR1, nR2, _
                    nS1, nS2, nPivot, nPivotLow, nPivotHigh)

                    If bPlot = True Then
                        ' Lines are drawn before the clamping below, so they span the full session
                        ' even when part of it lies outside nStartRec..nEndRec. Indices 1 and 3
                        ' select the "S2" and "R2" display settings.
                        oPlot.PlotPriceLineEx(nLastStartBar, nS2, enuBarPos.enuBarPosLeft, nSessionEnd, nS2, enuBarPos.enuBarPosRight, anColor(1), anStyle(1), anWidth(1))
                        oPlot.PlotPriceLineEx(nLastStartBar, nR2, enuBarPos.enuBarPosLeft, nSessionEnd, nR2, enuBarPos.enuBarPosRight, anColor(3), anStyle(3), anWidth(3))
                    End If

                    If nLastStartBar < nStartRec Then
                        ' Clamping keeps the crossing loop's first read, Close(nLastStartBar),
                        ' from falling before nStartRec.
                        nLastStartBar = nStartRec
                    End If
                    If nSessionEnd > nEndRec Then
                        nSessionEnd = nEndRec
                    End If

                    ' Keeps nPivotLow at or below nPivotHigh so Range is never negative;
                    ' FloorPivotLevels already returns B at or below T.
                    If nPivotLow > nPivotHigh Then
                        Dim K As Single = nPivotHigh
                        nPivotHigh = nPivotLow
                        nPivotLow = K
                    End If

                    ' A zero Range counts as no previous band. A session whose band is exactly
                    ' zero therefore makes the next session seed again without scanning for
                    ' signals.
                    If Range = 0 Then
                        Range = nPivotHigh - nPivotLow
                    Else
                        nLastRange = Range
                        Range = nPivotHigh - nPivotLow
                        ' Example: a last range of 2.0 and Percent 10 give a threshold of 2.0 -
                        ' 0.2 = 1.8. A new range of 1.7 scans the session; 1.9 does not.
                        If UsePercent = False OrElse Range < (nLastRange - ((nLastRange / 100) * Percent)) Then
                            ' Pairs begin with the session's first two bars, so a cross between
                            ' the previous session's last bar and this session's first bar is not
                            ' checked.
                            For nStartBar = nLastStartBar + 1 To nSessionEnd
                                ' The short test wins over the long one through ElseIf, and And
                                ' evaluates both comparisons. Example: with S2 81.667, closes of
                                ' 82 then 81 give a short at the second bar.
                                If oDP.Close(nStartBar - 1) >= nS2 And oDP.Close(nStartBar) < nS2 Then
                                    oSignals.AddSignal(enuSignals.enuSignalsShort, nStartBar)
                                ElseIf oDP.Close(nStartBar - 1) <= nR2 And oDP.Close(nStartBar) > nR2 Then
                                    oSignals.AddSignal(enuSignals.enuSignalsLong, nStartBar)
                                End If
                            Next
                        End If
                    End If
                End If

                mnPrevOpenBarDaily = nLastStartBar
                ' The next session starts one past this session's end, after clamping; the loop
                ' stops once that start reaches nEndRec.
                nLastStartBar = nSessionEnd + 1
            Loop While nLastStartBar < nEndRec
        End If
    End Sub


    ''' <summary>
    ''' Returns the index of the first record of the period after the one holding nStartRec, or 0
    ''' when there is no such record; callers read 0 as no next session. A series of at most one
    ''' record yields 0, and a start past the end yields NumRec - 1.
    ''' </summary>
    Protected Function FindSessionOpen(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer) As Integer
        Dim dtFindDate As Date
        Dim dtNext As Date
        Dim nNextRec As Integer
        Dim nSessionOpen As Integer

        If oDP.NumRec <= 1 Then
            nSessionOpen = 0
        Else
            If nStartRec < 0 Then
                nStartRec = 0
            ElseIf nStartRec >= oDP.NumRec Then
                Return oDP.NumRec - 1
            End If

            'The next session open must be after all bars in the current session
            dtFindDate = oDP.Date(nStartRec)
            ' Each case moves dtFindDate to the end of its period so NextTradeDate lands in the
            ' following period; other periodicities use the bar's own date. Example: a monthly bar
            ' dated the 14th becomes the 1st, then the 1st of the next month, then one second
            ' earlier, the last second of the bar's own month.
            Select Case oDP.Periodicity
                Case enuPeriodicity.enuPeriodWeekly
                    dtFindDate = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).MakeCloseDate(dtFindDate)
                Case enuPeriodicity.enuPeriodMonthly
                    dtFindDate = dtFindDate.Date
                    dtFindDate = dtFindDate.AddDays(-(dtFindDate.Day - 1))
                    dtFindDate = dtFindDate.AddMonths(1)
                    dtFindDate = dtFindDate.AddSeconds(-1)
                Case enuPeriodicity.enuPeriodYearly
                    dtFindDate = dtFindDate.Date
                    dtFindDate = dtFindDate.AddDays(-(dtFindDate.DayOfYear - 1))
                    dtFindDate = dtFindDate.AddYears(1)
                    dtFindDate = dtFindDate.AddSeconds(-1)
            End Select


            dtNext = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).NextTradeDate(dtFindDate)
            nNextRec = oDP.FindRecordByDate(dtNext)

            ' When the record found precedes dtNext, the next index is taken. If that record is
            ' already the last, there is none and 0 is returned.
            If oDP.Date(nNextRec) < dtNext Then
                If nNextRec = oDP.NumRec - 1 Then
                    nNextRec = 0
                Else
                    nNextRec += 1
                End If
            End If

            nSessionOpen = nNextRec
        End If
        Return nSessionOpen
    End Function

    ''' <summary>
    ''' Returns the index of the first record at or after the open of the period containing
    ''' nStartRec; monthly and yearly dates are first moved back to the 1st of the month or year. A
    ''' start at or below 0 returns 0, and a start past the end is clamped to the last record.
    ''' </summary>
    Protected Function FindLastOpen(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer) As Integer
        Dim dtOpen As Date
        Dim dtClose As Date
        Dim nFoundIn As Integer
        Dim nSessionOpen As Integer

        If oDP.NumRec <= 1 Then
            nSessionOpen = 0
        Else
            If nStartRec <= 0 Then
                Return 0
            ElseIf nStartRec >= oDP.NumRec Then
                nStartRec = oDP.NumRec - 1
            End If

            'Make a date for the start of the session
            dtOpen = oDP.Date(nStartRec)

            'Date should be on the first day of the month or year
            Select Case oDP.Periodicity
                Case enuPeriodicity.enuPeriodMonthly
                    dtOpen = dtOpen.AddDays(-(dtOpen.Day - 1))
                Case enuPeriodicity.enuPeriodYearly
                    dtOpen = dtOpen.AddDays(-(dtOpen.DayOfYear - 1))
            End Select

            dtOpen = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).MakeOpenDate(dtOpen)
            dtClose = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).PrevTradeDate(dtOpen)

            nFoundIn = oDP.FindRecordByDate(dtOpen)
            ' Steps forward when the search lands before the open date; a negative result becomes
            ' index 0 (-1 + 1).
            If nFoundIn < 0 OrElse dtOpen > oDP.Date(nFoundIn) Then
                nFoundIn += 1
            End If

            nSessionOpen = nFoundIn
        End If
        Return nSessionOpen
    End Function

    ''' <summary>
    ''' The session's last record is one before the next session's open. A 0 from FindSessionOpen
    ''' means there is no next session, so the session runs to NumRec - 1.
    ''' </summary>
    Protected Function FindSessionEnd(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer) As Integer
        Dim nSessionOpen As Integer
        Dim nSessionEnd As Integer

        nSessionOpen = FindSessionOpen(oDP, nStartRec)

        If nSessionOpen = 0 Then
            nSessionEnd = oDP.NumRec - 1
        Else
            nSessionEnd = nSessionOpen - 1
        End If

        Return nSessionEnd
    End Function

    ''' <summary>
    ''' Fills in the highest high and lowest low of records mnPrevOpenBar through nStartBar - 1 and
    ''' the close of nStartBar - 1. It returns False when there is no earlier record, no previous
    ''' start or an empty window. Example: nStartBar 50 and mnPrevOpenBar 30 scan 20 records, 30
    ''' through 49.
    ''' </summary>
    Protected Function GetRange(ByVal oDP As CNSDPBase, ByVal nStartBar As Integer, ByRef fHighestHigh As Single, ByRef fLowestLow As Single, ByRef fClose As Single) As Boolean
        Dim afHigh() As Single
        Dim afLow() As Single
        nStartBar = nStartBar - 1

        If nStartBar < 0 Then
            GetRange = False
        ElseIf mnPrevOpenBar < 0 Then
            GetRange = False
        Else
            fClose = oDP.Close(nStartBar)
            ' If mnPrevOpenBar equals nStartBar the upper bound is -1 and the array is empty,
            ' which the Length test below turns into False.
            ReDim afHigh(0 To nStartBar - mnPrevOpenBar)
            ReDim afLow(0 To nStartBar - mnPrevOpenBar)
            Array.Copy(oDP.ArrHigh, mnPrevOpenBar, afHigh, 0, afHigh.Length)
            Array.Copy(oDP.ArrLow, mnPrevOpenBar, afLow, 0, afLow.Length)
            ' Sorting the copies puts the maximum last and the minimum first; the series arrays
            ' keep their order.
            Array.Sort(afHigh)
            Array.Sort(afLow)
            If afHigh.Length = 0 Then
                GetRange = False
            Else
                fHighestHigh = afHigh(afHigh.Length - 1)
                fLowestLow = afLow(0)
                GetRange = True
            End If
        End If
    End Function

    ''' <summary>
    ''' Applies the same index rules as FindSessionOpen inside the logging Try. A caught exception
    ''' returns 0, since nSessionOpen is assigned only as the Try's last step.
    ''' </summary>
    Public Function FindSessionOpenDaily(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer) As Integer
        Dim dtFindDate As Date
        Dim dtNext As Date
        Dim nNextRec As Integer
        Dim nSessionOpen As Integer
        Dim sStackInfo As String = String.Empty

        Try
            If oDP.NumRec <= 1 Then
                nSessionOpen = 0
                ' Exit Function returns the function's default value, 0, without reaching the
                ' Return below.
                Exit Function
            End If

            If nStartRec < 0 Then
                nStartRec = 0
            ElseIf nStartRec >= oDP.NumRec Then
                Return oDP.NumRec - 1
            End If

            'The next session open must be after all bars in the current session
            dtFindDate = oDP.Date(nStartRec)
            Select Case oDP.Periodicity
                Case enuPeriodicity.enuPeriodWeekly
                    dtFindDate = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).MakeCloseDate(dtFindDate)
                Case enuPeriodicity.enuPeriodMonthly
                    dtFindDate = dtFindDate.Date
                    dtFindDate = dtFindDate.AddDays(-(dtFindDate.Day - 1))
                    dtFindDate = dtFindDate.AddMonths(1)
                    dtFindDate = dtFindDate.AddSeconds(-1)
                Case enuPeriodicity.enuPeriodYearly
                    dtFindDate = dtFindDate.Date
                    dtFindDate = dtFindDate.AddDays(-(dtFindDate.DayOfYear - 1))
                    dtFindDate = dtFindDate.AddYears(1)
                    dtFindDate = dtFindDate.AddSeconds(-1)
            End Select


            dtNext = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).NextTradeDate(dtFindDate)
            nNextRec = oDP.FindRecordByDate(dtNext)

            If oDP.Date(nNextRec) < dtNext Then
                If nNextRec = oDP.NumRec - 1 Then
                    nNextRec = 0
                Else
                    nNextRec += 1
                End If
            End If

            nSessionOpen = nNextRec

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sStackInfo)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackInfo, False)
        End Try
        Return nSessionOpen
    End Function

    ''' <summary>
    ''' Applies the same index rules as FindLastOpen; RunSignals uses it to find the start of the
    ''' session holding nStartRec.
    ''' </summary>
    Friend Function FindLastOpenDaily(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer) As Integer
        Dim dtOpen As Date
        Dim dtClose As Date
        Dim nFoundIn As Integer
        Dim nSessionOpen As Integer

        If oDP.NumRec <= 1 Then
            nSessionOpen = 0
        Else
            If nStartRec <= 0 Then
                Return 0
            ElseIf nStartRec >= oDP.NumRec Then
                nStartRec = oDP.NumRec - 1
            End If

            'Make a date for the start of the session
            dtOpen = oDP.Date(nStartRec)

            'Date should be on the first day of the month or year
            Select Case oDP.Periodicity
                Case enuPeriodicity.enuPeriodMonthly
                    dtOpen = dtOpen.AddDays(CDbl(-(dtOpen.Day - 1)))
                Case enuPeriodicity.enuPeriodYearly
                    dtOpen = dtOpen.AddDays(CDbl(-(dtOpen.DayOfYear - 1)))
            End Select

            dtOpen = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).MakeOpenDate(dtOpen)
            dtClose = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).PrevTradeDate(dtOpen)

            nFoundIn = oDP.FindRecordByDate(dtOpen)
            If nFoundIn < 0 OrElse dtOpen > oDP.Date(nFoundIn) Then
                nFoundIn += 1
            End If

            nSessionOpen = nFoundIn
        End If
        Return nSessionOpen
    End Function

    ''' <summary>
    ''' Applies the same rule as FindSessionEnd, built on FindSessionOpen. After a logged exception,
    ''' control falls off the end and 0 is returned.
    ''' </summary>
    Public Function FindSessionEndDaily(ByVal oDP As CNSDPBase, ByVal nStartBar As Integer) As Integer

        Dim nSessionOpen As Integer
        Dim nSessionEnd As Integer
        Dim sStackInfo As String = String.Empty

        Try
            nSessionOpen = FindSessionOpen(oDP, nStartBar)

            ' 0 means the session runs to the last record.
            If nSessionOpen = 0 Then
                nSessionEnd = oDP.NumRec - 1
            Else
                nSessionEnd = nSessionOpen - 1
            End If

            Return nSessionEnd

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sStackInfo)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackInfo, False)
        End Try
    End Function


    ''' <summary>
    ''' Takes the previous calendar month's high, low and close from a one-unit monthly series
    ''' derived from oDP, whatever oDP's own periodicity. It returns False when that series is
    ''' unavailable, the bar's date is the minimum date or no complete month precedes the bar; a
    ''' caught exception also returns False.
    ''' </summary>
    Public Function GetRangeDaily(ByVal oDP As CNSDPBase, ByVal nStartBar As Integer, ByRef fHighestHigh As Single, ByRef fLowestLow As Single, ByRef fClose As Single) As Boolean

        Dim afHigh(), afLow() As Single
        Dim dtYesterday, dtStart, dtFirstDay As Date
        Dim oDP2 As CNSDPBase
        Dim sStackInfo As String = String.Empty
        Dim nFirstBar As Integer

        Try

            oDP2 = oDP.GetDP(enuDPConfirmation.enuDPConfirmationTimeFrame, enuPeriodicity.enuPeriodMonthly, 1)
            dtYesterday = oDP.Date(nStartBar)
            dtStart = dtYesterday.Date

            'Make sure that there will not be an overflow by setting this (incase the user specifies 01/01/100 in
            'their formula)
            If dtStart = Date.MinValue OrElse oDP2 Is Nothing Then Return False
            ' Example: a bar on the 14th moves to the 1st of its month, and dtFirstDay becomes the
            ' 1st of the previous month. Subtracting one second makes dtStart the last second of
            ' the previous month and dtFirstDay the last second of the month before that.
            dtStart = dtStart.AddDays(-(dtStart.Day - 1))
            dtFirstDay = dtStart.AddMonths(-1)
            dtStart = dtStart.AddSeconds(-1)
            dtFirstDay = dtFirstDay.AddSeconds(-1)

            ' nStartBar becomes the record just before the next session after the record found at
            ' dtStart; a 0 from FindSessionOpen (no next session) gives -1 and a False result.
            nStartBar = oDP2.FindRecordByDate(dtStart)
            nStartBar = FindSessionOpen(oDP2, nStartBar) - 1


            If nStartBar < 0 Then
                Return False
            Else
                ' When the records found are the bars of the two preceding months, nFirstBar and
                ' nStartBar both land on the previous month's bar and the window holds that one
                ' bar.
                nFirstBar = oDP2.FindRecordByDate(dtFirstDay)
                If nFirstBar < 0 Then
                    Return False
                Else
                    nFirstBar = FindSessionOpen(oDP2, nFirstBar)
                End If

                fClose = oDP2.Close(nStartBar)

                ' If nFirstBar equals nStartBar + 1, the arrays are empty and the Length test
                ' returns False.
                ReDim afHigh(0 To nStartBar - nFirstBar)
                ReDim afLow(0 To nStartBar - nFirstBar)
                Array.Copy(oDP2.ArrHigh(), nFirstBar, afHigh, 0, afHigh.Length)
                Array.Copy(oDP2.ArrLow(), nFirstBar, afLow, 0, afLow.Length)

                Array.Sort(afHigh)
                Array.Sort(afLow)
                If afHigh.Length = 0 Then
                    Return False
                Else
                    fHighestHigh = afHigh(afHigh.Length - 1)
                    fLowestLow = afLow(0)
                    Return True
                End If
            End If
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sStackInfo)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' P is the mean of high, low and close, B the high/low midpoint and T its mirror 2P - B,
    ''' swapped so B is at or below T. R2 and S2 lie one high-low range above and below P. Example:
    ''' H 110, L 90, C 105 give P 101.667, B 100, T 103.333, R1 113.333, S1 93.333, R2 121.667, S2
    ''' 81.667, R3 133.333, S3 73.333, R4 141.667, S4 61.667.
    ''' </summary>
    Protected Sub FloorPivotLevels(ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByRef fR1 As Single, ByRef fR2 As Single, ByRef fR3 As Single, ByRef fR4 As Single, ByRef fS1 As Single, ByRef fS2 As Single, ByRef fS3 As Single, ByRef fS4 As Single, ByRef fP As Single, ByRef fB As Single, ByRef fT As Single)
        '***** BEGIN a more useful set of support/resistance levels *****
        fP = (fHigh + fLow + fClose) / 3
        fB = (fHigh + fLow) / 2
        ' After the swap T - B equals 2 times the distance between P and B, the band width
        ' RunSignals compares; in the example, 3.333.
        fT = (fP - fB) + fP
        If fB > fT Then
            Dim K As Single = fT
            fT = fB
            fB = K
        End If

        fR1 = (2 * fP) - fLow
        fS1 = (2 * fP) - fHigh

        fR2 = (fP - fS1) + fR1
        fS2 = fP - (fR1 - fS1)

        fR3 = (2 * (fP - fLow)) + fHigh
        fS3 = fLow - (2 * (fHigh - fP))

        fR4 = fR2 - fR1 + fR3
        fS4 = fS3 - (fS1 - fS2)
    End Sub

    ''' <summary>
    ''' Same formulas as the full overload, returning only R1 to R3 and S1 to S3; P, B and T stay
    ''' local.
    ''' </summary>
    Protected Sub FloorPivotLevels(ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByRef fR1 As Single, ByRef fR2 As Single, ByRef fR3 As Single, ByRef fS1 As Single, ByRef fS2 As Single, ByRef fS3 As Single)
        '***** BEGIN a more useful set of support/resistance levels *****
        Dim fP, fB, fT As Single
        fP = (fHigh + fLow + fClose) / 3
        fB = (fHigh + fLow) / 2
        fT = (fP - fB) + fP
        If fB > fT Then
            Dim K As Single = fT
            fT = fB
            fB = K
        End If

        fR1 = (2 * fP) - fLow
        fS1 = (2 * fP) - fHigh

        fR2 = (fP - fS1) + fR1
        fS2 = fP - (fR1 - fS1)

        fR3 = (2 * (fP - fLow)) + fHigh
        fS3 = fLow - (2 * (fHigh - fP))

    End Sub

    ''' <summary>
    ''' Same formulas, returning R1 to R4 and S1 to S4 without P, B or T.
    ''' </summary>
    Protected Sub FloorPivotLevels(ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByRef fR1 As Single, ByRef fR2 As Single, ByRef fR3 As Single, ByRef fR4 As Single, ByRef fS1 As Single, ByRef fS2 As Single, ByRef fS3 As Single, ByRef fS4 As Single)
        '***** BEGIN a more useful set of support/resistance levels *****
        Dim fP, fB, fT As Single
        fP = (fHigh + fLow + fClose) / 3
        fB = (fHigh + fLow) / 2
        fT = (fP - fB) + fP
        If fB > fT Then
            Dim K As Single = fT
            fT = fB
            fB = K
        End If

        fR1 = (2 * fP) - fLow
        fS1 = (2 * fP) - fHigh

        fR2 = (fP - fS1) + fR1
        fS2 = fP - (fR1 - fS1)

        fR3 = (2 * (fP - fLow)) + fHigh
        fS3 = fLow - (2 * (fHigh - fP))

        fR4 = fR2 - fR1 + fR3
        fS4 = fS3 - (fS1 - fS2)

    End Sub

    ''' <summary>
    ''' RunSignals calls this overload. It returns R1, R2, S1, S2 and the P, B, T band; R3 and S3 go
    ''' only into locals.
    ''' </summary>
    Protected Sub FloorPivotLevels(ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByRef fR1 As Single, ByRef fR2 As Single, ByRef fS1 As Single, ByRef fS2 As Single, ByRef fP As Single, ByRef fB As Single, ByRef fT As Single)
        '***** BEGIN a more useful set of support/resistance levels *****
        Dim fR3, fS3 As Single
        fP = (fHigh + fLow + fClose) / 3
        fB = (fHigh + fLow) / 2
        fT = (fP - fB) + fP
        If fB > fT Then
            Dim K As Single = fT
            fT = fB
            fB = K
        End If

        fR1 = (2 * fP) - fLow
        fS1 = (2 * fP) - fHigh

        fR2 = (fP - fS1) + fR1
        fS2 = fP - (fR1 - fS1)

        fR3 = (2 * (fP - fLow)) + fHigh
        fS3 = fLow - (2 * (fHigh - fP))

    End Sub

End Class

''' <summary>
''' Gap breakout system: a bar gives a long signal when its low sits above the previous bar's high
''' by a threshold, and a short signal when its high sits below the previous bar's low.
''' </summary>
Public Class CSystemGAPB
    Inherits CSystemBase

    ''' <summary>
    ''' Names the system, its lines and its parameters for the host, in the order the code reads
    ''' manLine*(0..0) and mafParamValue(0..2).
    ''' </summary>
    Public Sub New()
        InitializeSystem(enuSystemClass.enuSystemClassTrend)
        InitializeDescription("Gap Breakout", "GAPB", "Gaps measured against the average true range")
        InitializeDisplaySettings(1, New String() {"Gap"})
        ' Percent is divided by 100 before use, so the default 1 means 1% of the previous bar's
        ' price; Average Days is the Wilder true-range period.
        InitializeParameters(3, New String() {"Percent", "ATR Multiple", "Average Days"}, _
            New enuParamType() {enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeInteger}, _
            New Single() {1, 1, 14})
    End Sub
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        Dim sStackInfo As String = String.Empty
        Try
            ' Warmup is the largest Average Days value the host passes in afMaxParm; CInt rounds a
            ' fractional value.
            Return CInt(afMaxParm(2))
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sStackInfo)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackInfo, False)
        End Try
    End Function
    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
        Dim sStackInfo As String = String.Empty
        Try
            RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sStackInfo)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackInfo, False)
        End Try
    End Sub
    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
        Dim sStackInfo As String = String.Empty
        Try
            ' Plots over the whole series; the same pass also adds signals.
            RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sStackInfo)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackInfo, False)
        End Try
    End Sub
    Private Sub RunSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean)

        Dim fPercent, fATRMult As Single
        Dim lDaysToAVG As Integer
        Dim nCount As Integer
        Dim afAvgTR() As Single

        ' Nothing runs for an empty range, a period below 1 or fewer bars than the period. A
        ' failed indicator call also ends without signals.
        If nEndRec < nStartRec Then Exit Sub
        fPercent = mafParamValue(0)
        fATRMult = mafParamValue(1)
        lDaysToAVG = CInt(mafParamValue(2))
        nCount = nEndRec - nStartRec + 1
        If nCount <= 0 Or lDaysToAVG < 1 Or nCount < lDaysToAVG Then Exit Sub
        If Not oIndicators.indWildersVolatility(nStartRec, nCount, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, lDaysToAVG, afAvgTR) Then Exit Sub
        ' afAvgTR is read in GenerateSignalsGAP with the same bar index as the price arrays.
        Call GenerateSignalsGAP(lDaysToAVG, nStartRec, nEndRec, (fPercent / 100), fATRMult, oDP.ArrHigh, oDP.ArrLow, afAvgTR, oSignals, oPlot, bPlot, manLineColor, manLineStyle, manLineWidth)
    End Sub
    ''' <summary>
    ''' Checks each bar in order: up gap by percent, up gap by ATR multiple, down gap by percent,
    ''' then down gap by ATR multiple. The first test that holds adds one signal and, when plotting,
    ''' a rectangle across the gap.
    ''' </summary>
    Private Shared Sub GenerateSignalsGAP(ByVal lDaysToAVG As Integer, ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal fPercent As Single, ByVal fATRMult As Single, ByVal afArrHigh() As Single, ByVal afArrLow() As Single, ByVal afAvgTR() As Single, ByVal oSignals As CSignalsBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean, ByVal anLineColor() As Integer, ByVal anLineStyle() As enuLineStyle, ByVal anLineWidth() As Short)

        Dim nCnt As Integer
        ' The first lDaysToAVG bars after lStartRec are skipped; a start of 0 with period 14
        ' begins at bar 14. The previous bar a test reads therefore lies inside the range.
        For nCnt = lStartRec + lDaysToAVG To lEndRec
            ' Example: a previous high of 100 and fPercent 0.01 need a low of at least 101. With
            ' fPercent 0, a low that merely touches the previous high already counts.
            If (afArrLow(nCnt) - afArrHigh(nCnt - 1) >= (fPercent * afArrHigh(nCnt - 1))) = True Then
                oSignals.AddSignal(enuSignals.enuSignalsLong, nCnt)
                If bPlot Then
                    ' The rectangle spans the previous and current bars, between the current high
                    ' and the previous low.
                    oPlot.PlotPriceEngulfRect(nCnt - 1, nCnt, afArrHigh(nCnt), afArrLow(nCnt - 1), anLineColor(0), anLineStyle(0), anLineWidth(0))
                End If

            ElseIf ((afArrLow(nCnt) - afArrHigh(nCnt - 1)) >= (fATRMult * afAvgTR(nCnt))) = True Then
                ' The ATR test uses the average true range at the current bar. With ATR 1.5 and
                ' multiple 1, a gap of 2 passes even when it misses the percent test.
                oSignals.AddSignal(enuSignals.enuSignalsLong, nCnt)
                If bPlot = True Then
                    oPlot.PlotPriceEngulfRect(nCnt - 1, nCnt, afArrHigh(nCnt), afArrLow(nCnt - 1), anLineColor(0), anLineStyle(0), anLineWidth(0))
                End If

            ElseIf (afArrLow(nCnt - 1) - afArrHigh(nCnt) >= (fPercent * afArrLow(nCnt - 1))) = True Then
                ' A down gap is measured against the previous low: a previous low of 100 and
                ' fPercent 0.01 need a high of at most 99.
                oSignals.AddSignal(enuSignals.enuSignalsShort, nCnt)
                If bPlot Then
                    ' The rectangle mirrors the long case, from the previous high down to the
                    ' current low.
                    oPlot.PlotPriceEngulfRect(nCnt - 1, nCnt, afArrHigh(nCnt - 1), afArrLow(nCnt), anLineColor(0), anLineStyle(0), anLineWidth(0))
                End If
            ElseIf ((afArrLow(nCnt - 1) - afArrHigh(nCnt)) >= (fATRMult * afAvgTR(nCnt))) = True Then
                oSignals.AddSignal(enuSignals.enuSignalsShort, nCnt)
                If bPlot = True Then
                    oPlot.PlotPriceEngulfRect(nCnt - 1, nCnt, afArrHigh(nCnt - 1), afArrLow(nCnt), anLineColor(0), anLineStyle(0), anLineWidth(0))
                End If
            End If
        Next
    End Sub
End Class
