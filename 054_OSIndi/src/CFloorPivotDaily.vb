' Draws floor-trader pivot levels (a central pivot, bottom and top central pivots, and four
' resistance and four support levels) from the high, low and close of the preceding calendar
' period. It also supplies one chosen level per bar as entry-filter data. Plot and
' GetEntryFilterData both walk the chart one session at a time: a session-open finder picks the
' first bar, FindSessionEndDaily picks the last, GetRangeDaily reads the previous period's range
' from a daily series obtained through oDP.GetDP, and FloorPivotLevels turns that range into
' levels. Parameter 0 picks the level (6 for all), parameter 1 set to -1 starts Plot from the
' latest session, and parameter 2 picks the period (1 daily, 2 weekly, 3 monthly, 4 quarterly, 5
' yearly, 0 following the chart periodicity). The walkers keep bar indexes in mnPrevOpenBar and
' mnPrevOpenBarDaily; GetRange takes its range start from mnPrevOpenBar, so that field must be set
' before it is called.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices
Imports EldeLin

''' <summary>
''' Price-based indicator that needs a time-based chart with data; without one, both Plot and
''' GetEntryFilterData return before producing output.
''' </summary>
Public Class CFloorPivotDaily
    Inherits CIndicatorBase

    Public Sub New()
        MyBase.New()
        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypePriceBased)
        Call InitializeDescription("Floor Pivot Daily", "FLOOR_PIVD", "Floor trader pivot, resistance and support levels of the previous period")
        ' The order of the eleven names (R1 to R4, S1 to S4, Pivot, Bottom, Top) fixes the index
        ' Plot uses for each line's colour, style and width, so the names, colours and Plot calls
        ' must be changed together.
        Call InitializeDisplaySettings(11, New String() {"R1", "R2", "R3", "R4", "S1", "S2", "S3", "S4", "Pivot", "Bottom", "Top"}, New Color() {Color.Red, Color.Red, Color.Red, Color.Red, Color.Green, Color.Green, Color.Green, Color.Green, Color.Blue, Color.Gray, Color.Gray})
        ' Three integer parameters with defaults Show Level 6 (every level), Lagging 0 and Period
        ' 0; Show Level values are the enuFloorPivotLevel numbers.
        Call InitializeParameters(3, New String() {"Show Level", "Lagging", "Period"}, New enuParamType() {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger}, New Single() {6, 0, 0})
        ' Display ranges are Show Level -5 to 6, Lagging -1 to 0 and Period 0 to 5;
        ' ValidParameters checks only the first of these.
        Call InitializeParameterDisplaySettings(New Single() {-5, -1, 0}, New Single() {6, 0, 5})
        ' Optimization reuses the same lower and upper bounds, with a step of 1 for each
        ' parameter.
        Call InitializeOptimization(New Single() {-5, -1, 0}, New Single() {6, 0, 5}, New Single() {1, 1, 1}, New Boolean() {False, False, True})
    End Sub

    ' 1.0.1 Totally rewrote the API (Added DP confirmation logic, Supports dynamic vs. stepwise data, and can support weekly/monthly/quarterly/yearly pivots)

    Protected mnPrevOpenBar As Integer

    ''' <summary>
    ''' Set to the opening bar of each session as the Plot and GetEntryFilterData loops move
    ''' forward; Plot resets it to -1 before walking.
    ''' </summary>
    Private mnPrevOpenBarDaily As Integer

    'pivots could be calculated using 3 different methods/lines (L=lagging, A=Adaptive, D=Dynamic/leading)
    '   L: Use previous bar data for pivots (more signals)
    '   A: Use running data for pivots for the bars within this session-- may result in backpaint (even though not repainting)
    '   D: Use data available when we think it would have been available as live data (IF we were trading throughout the session --'blink, at the open'
    '       Again less signals, but most reliable since the pivots are not inparctical for trading. ****** most robust indicator (and default) ******


    Protected Enum enuFloorPivotLevel
        ''' <summary>
        ''' Numbering follows the Show Level parameter: 0 and plus or minus 1 are the central
        ''' pivots, positive values from 2 are resistance levels, negative values from -2 are
        ''' support levels, and 6 selects all of them.
        ''' </summary>
        AllLevels = 6
        CenterPivot = 0
        BottomPivot = -1
        TopPivot = 1
        ResistLevel1 = 2
        ResistLevel2 = 3
        ResistLevel3 = 4
        ResistLevel4 = 5
        SupportLevel1 = -2
        SupportLevel2 = -3
        SupportLevel3 = -4
        SupportLevel4 = -5
    End Enum


    ''' <summary>
    ''' Fails only when Show Level lies outside -5 to 6, in which case it fills sErrorDescription.
    ''' Otherwise it returns True only if the caller passed an empty or Nothing description, so any
    ''' text already in that argument makes validation fail.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        Dim sTrace As String = String.Empty

        Try
            If (mafParamValue(0) < -5 Or mafParamValue(0) > 6) Then
                sErrorDescription = "'Show Level' Field must be in:" & vbNewLine & vbTab & _
                                    "(0=Center Pivot, -1=Bottom Pivot, 1=Top Pivot" & vbNewLine & vbTab & _
                                    " 2=Resist1, 3=Resist2, 4=Resist3, 5=Resist4" & vbNewLine & vbTab & _
                                    "-2=Support1, -3=Support2, -4=Support3, -5=Support4)"
                ' Leaves the function's default result of False.
                Exit Function
            End If

            ValidParameters = (sErrorDescription Is Nothing OrElse sErrorDescription = "")
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sTrace)
            ' The When filter decides which exceptions are caught; a caught one is logged with
            ' sTrace appended, and the result stays False.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)
        End Try
    End Function

    ''' <summary>
    ''' Draws each selected level as a flat line at one price, from the left edge of a session's
    ''' first bar to the right edge of its last bar, using levels computed from the previous period,
    ''' until the sessions run past the last bar.
    ''' </summary>
    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
        Dim sTrace As String = String.Empty

        Dim eShowLvl As enuFloorPivotLevel
        Dim nBar As Integer
        Dim nEndBar As Integer
        Dim fHigh As Single
        Dim fLow As Single
        Dim fClose As Single
        Dim fR1 As Single
        Dim fR2 As Single
        Dim fR3 As Single
        Dim fR4 As Single
        Dim fS1 As Single
        Dim fS2 As Single
        Dim fS3 As Single
        Dim fS4 As Single
        Dim fP As Single
        Dim fB As Single
        Dim fT As Single

        Try
            ' The parameter's numeric value is cast straight to the enum, so a value of 6 becomes
            ' AllLevels.
            eShowLvl = CType(Me.ParameterValue(0), enuFloorPivotLevel)

            ' Session boundaries come from bar dates, so an empty series or a chart without
            ' time-based bars leaves nothing to draw.
            If oDP.NumRec = 0 Then Exit Sub
            If Not oDP.Period.TimeBased Then Exit Sub

            ' Reset so the walk begins with no recorded previous session.
            mnPrevOpenBarDaily = -1

            If Me.ParameterValue(1) = -1 Then
                'lagging pivots use levels from their previous bar (last bar of prior session)
                'Determine the previous time window (ie 5/27-5/28 if today is TuTr and the window is daily, --
                '5/27 if today is Fri and the window is daily 5/20-5/27 if it is now the 2nd week of the month and window is monthly
                'Except for the open-then-closed days (sat, sun) which are INSIDE of the 5/20-5/27 week's TW)

                nBar = FindLastOpenDaily(oDP, oDP.NumRec)
                ' Opening bar of the period before the latest one, stored in the field GetRange
                ' uses as its range start; FindLastOpenDaily returns 0 when its start index is 0
                ' or below.
                mnPrevOpenBar = FindLastOpenDaily(oDP, nBar - 1)
            Else
                ' Starting from bar 0 gives the open of the period after the one that holds bar 0,
                ' so that first period, which has no earlier period on the chart, gets no lines.
                nBar = FindSessionOpenDaily(oDP, 0)
            End If

            Do
                ' The session ends at the bar before the next open, or at the last bar when no
                ' later open exists.
                nEndBar = FindSessionEndDaily(oDP, nBar)

                ' When the prior period's range can't be read, for instance because the daily
                ' history is too short, this session stays blank but the walk still moves on.
                If GetRangeDaily(oDP, nBar, fHigh, fLow, fClose) Then
                    Call FloorPivotLevels(fHigh, fLow, fClose, fR1, fR2, fR3, fR4, fS1, fS2, fS3, fS4, fP, fB, fT)

                    ' CheckFloorLevel passes every line for AllLevels and otherwise only the
                    ' matching one; index 0 here is R1 as registered in the constructor.
                    If CheckFloorLevel(eShowLvl, enuFloorPivotLevel.ResistLevel1) Then
                        oPlot.PlotPriceLineEx(nBar, fR1, enuBarPos.enuBarPosLeft, nEndBar, fR1, enuBarPos.enuBarPosRight, manLineColor(0), Me.LineStyle(0), Me.LineWidth(0))
                    End If

                    If CheckFloorLevel(eShowLvl, enuFloorPivotLevel.ResistLevel2) Then
                        oPlot.PlotPriceLineEx(nBar, fR2, enuBarPos.enuBarPosLeft, nEndBar, fR2, enuBarPos.enuBarPosRight, manLineColor(1), Me.LineStyle(1), Me.LineWidth(1))
                    End If

                    If CheckFloorLevel(eShowLvl, enuFloorPivotLevel.ResistLevel3) Then
                        oPlot.PlotPriceLineEx(nBar, fR3, enuBarPos.enuBarPosLeft, nEndBar, fR3, enuBarPos.enuBarPosRight, manLineColor(2), Me.LineStyle(2), Me.LineWidth(2))
                    End If

                    If CheckFloorLevel(eShowLvl, enuFloorPivotLevel.ResistLevel4) Then
                        oPlot.PlotPriceLineEx(nBar, fR4, enuBarPos.enuBarPosLeft, nEndBar, fR4, enuBarPos.enuBarPosRight, manLineColor(3), Me.LineStyle(3), Me.LineWidth(3))
                    End If

                    If CheckFloorLevel(eShowLvl, enuFloorPivotLevel.SupportLevel1) Then
                        oPlot.PlotPriceLineEx(nBar, fS1, enuBarPos.enuBarPosLeft, nEndBar, fS1, enuBarPos.enuBarPosRight, manLineColor(4), Me.LineStyle(4), Me.LineWidth(4))
                    End If

                    If CheckFloorLevel(eShowLvl, enuFloorPivotLevel.SupportLevel2) Then
                        oPlot.PlotPriceLineEx(nBar, fS2, enuBarPos.enuBarPosLeft, nEndBar, fS2, enuBarPos.enuBarPosRight, manLineColor(5), Me.LineStyle(5), Me.LineWidth(5))
                    End If

                    If CheckFloorLevel(eShowLvl, enuFloorPivotLevel.SupportLevel3) Then
                        oPlot.PlotPriceLineEx(nBar, fS3, enuBarPos.enuBarPosLeft, nEndBar, fS3, enuBarPos.enuBarPosRight, manLineColor(6), Me.LineStyle(6), Me.LineWidth(6))
                    End If

                    If CheckFloorLevel(eShowLvl, enuFloorPivotLevel.SupportLevel4) Then
                        oPlot.PlotPriceLineEx(nBar, fS4, enuBarPos.enuBarPosLeft, nEndBar, fS4, enuBarPos.enuBarPosRight, manLineColor(7), Me.LineStyle(7), Me.LineWidth(7))
                    End If

                    If CheckFloorLevel(eShowLvl, enuFloorPivotLevel.CenterPivot) Then
                        oPlot.PlotPriceLineEx(nBar, fP, enuBarPos.enuBarPosLeft, nEndBar, fP, enuBarPos.enuBarPosRight, manLineColor(8), Me.LineStyle(8), Me.LineWidth(8))
                    End If

                    If CheckFloorLevel(eShowLvl, enuFloorPivotLevel.BottomPivot) Then
                        oPlot.PlotPriceLineEx(nBar, fB, enuBarPos.enuBarPosLeft, nEndBar, fB, enuBarPos.enuBarPosRight, manLineColor(9), Me.LineStyle(9), Me.LineWidth(9))
                    End If

                    If CheckFloorLevel(eShowLvl, enuFloorPivotLevel.TopPivot) Then
                        oPlot.PlotPriceLineEx(nBar, fT, enuBarPos.enuBarPosLeft, nEndBar, fT, enuBarPos.enuBarPosRight, manLineColor(10), Me.LineStyle(10), Me.LineWidth(10))
                    End If
                End If

                ' The next session starts right after this end bar, and the loop stops once that
                ' index passes the last bar.
                mnPrevOpenBarDaily = nBar
                nBar = nEndBar + 1
            Loop While nBar < oDP.NumRec
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sTrace)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)
        End Try
    End Sub


    ''' <summary>
    ''' Fills both arrays with the same per-bar value, the chosen level for the bar's session, and
    ''' sets bSeperateArrays False to say so. Returns True only when the walk finishes.
    ''' </summary>
    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        Dim sTrace As String = String.Empty

        Dim eShowLvl As enuFloorPivotLevel
        Dim nStartBar As Integer
        Dim lBar As Integer
        Dim lEndBar As Integer
        Dim fHigh As Single
        Dim fLow As Single
        Dim fClose As Single
        Dim fR1 As Single
        Dim fR2 As Single
        Dim fR3 As Single
        Dim fR4 As Single
        Dim fS1 As Single
        Dim fS2 As Single
        Dim fS3 As Single
        Dim fS4 As Single
        Dim fP As Single
        Dim fB As Single
        Dim fT As Single
        Dim fToUse As Single

        Try
            eShowLvl = CType(Me.ParameterValue(0), enuFloorPivotLevel)

            If oDP.NumRec = 0 Then Exit Function
            If Not oDP.Period.TimeBased Then Exit Function

            bSeperateArrays = False
            ' The arrays cover every bar; bars before the first session open, and sessions whose
            ' range can't be read, keep 0.
            ReDim afLongIndicator(oDP.NumRec - 1)
            ReDim afShortIndicator(oDP.NumRec - 1)

            ' Reset so no previous-session open is assumed.
            mnPrevOpenBar = -1

            ' Starts at the open of the period after the one holding bar 0, like the non-lagging
            ' path in Plot, but calls FindSessionOpen, which has no exception handler of its own.
            lBar = FindSessionOpen(oDP, 0)


            Do
                lEndBar = FindSessionEndDaily(oDP, lBar)

                If GetRangeDaily(oDP, lBar, fHigh, fLow, fClose) Then
                    Call FloorPivotLevels(fHigh, fLow, fClose, fR1, fR2, fR3, fR4, fS1, fS2, fS3, fS4, fP, fB, fT)

                    ' Every bar from the session open through its end bar gets the same level.
                    For nStartBar = lBar To lEndBar
                        Select Case eShowLvl
                            ' A filter takes one value per bar, so AllLevels falls back to the
                            ' centre pivot, as does any value not listed.
                            Case enuFloorPivotLevel.AllLevels
                                fToUse = fP
                            Case enuFloorPivotLevel.CenterPivot
                                fToUse = fP
                            Case enuFloorPivotLevel.BottomPivot
                                fToUse = fB
                            Case enuFloorPivotLevel.TopPivot
                                fToUse = fT
                            Case enuFloorPivotLevel.ResistLevel1
                                fToUse = fR1
                            Case enuFloorPivotLevel.ResistLevel2
                                fToUse = fR2
                            Case enuFloorPivotLevel.ResistLevel3
                                fToUse = fR3
                            Case enuFloorPivotLevel.ResistLevel4
                                fToUse = fR4
                            Case enuFloorPivotLevel.SupportLevel1
                                fToUse = fS1
                            Case enuFloorPivotLevel.SupportLevel2
                                fToUse = fS2
                            Case enuFloorPivotLevel.SupportLevel3
                                fToUse = fS3
                            Case enuFloorPivotLevel.SupportLevel4
                                fToUse = fS4
                            Case Else
                                fToUse = fP
                        End Select
                        afShortIndicator(nStartBar) = fToUse
                        afLongIndicator(nStartBar) = fToUse

                    Next nStartBar
                End If

                mnPrevOpenBarDaily = lBar
                lBar = lEndBar + 1
            Loop While lBar < oDP.NumRec


            ' Reached only when the walk completes; the early exits above leave the default False.
            GetEntryFilterData = True
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sTrace)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns False, so the indicator reports no timeframe support; the market vision and heatmap
    ''' properties below return False in the same way.
    ''' </summary>
    Public Overrides ReadOnly Property SupportsTimeframe() As Boolean
        Get
            Dim sTrace As String = String.Empty

            Try
                SupportsTimeframe = False  ' 1.0.13
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sTrace)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property SupportsMarketVision() As Boolean
        Get
            Dim sTrace As String = String.Empty

            Try
                SupportsMarketVision = False
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sTrace)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property SupportsHeatmap() As Boolean
        Get
            Dim sTrace As String = String.Empty

            Try
                SupportsHeatmap = False
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sTrace)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Finds the first bar of the period after the one holding nStartRec. It pushes the start bar's
    ''' date to the last instant of its period, moves to the next trade date and looks up that
    ''' record. Returns 0 for one or no bars and when no later session exists, and NumRec-1 when
    ''' nStartRec is past the end.
    ''' </summary>
    Protected Function FindSessionOpen(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer) As Integer
        Dim dOpen As Date
        Dim nPos As Integer

        If oDP.NumRec <= 1 Then Return 0

        If nStartRec < 0 Then
            ' Negative starts are clamped to the first bar.
            nStartRec = 0
        Else
            If nStartRec >= oDP.NumRec Then
                Return oDP.NumRec - 1
            End If
        End If

        dOpen = oDP.Date(nStartRec)
        Select Case CInt(Me.ParameterValue(2))
            Case 1
                ' Period 1 uses the close of the chart's own trade period that contains the bar.
                dOpen = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).MakeCloseDate(dOpen)
            Case 2
                dOpen = dOpen.Date
                ' Backs up to Monday, then adds a week less one second to reach the last second of
                ' that week. Because DayOfWeek gives Sunday 0, a Sunday first moves forward a day
                ' to the next Monday.
                dOpen = dOpen.AddDays(-(dOpen.DayOfWeek - DayOfWeek.Monday))
                dOpen = dOpen.AddDays(7)
                dOpen = dOpen.AddSeconds(-1)
            Case 3
                dOpen = dOpen.Date
                ' First day of the month, plus one month, less one second, gives the last second
                ' of the month.
                dOpen = dOpen.AddDays(-(dOpen.Day - 1))
                dOpen = dOpen.AddMonths(1)
                dOpen = dOpen.AddSeconds(-1)
            Case 4
                dOpen = dOpen.Date
                dOpen = dOpen.AddDays(-(dOpen.Day - 1))
                ' Moves back to the first month of the quarter: for month 8, (8-1) Mod 3 = 1 gives
                ' month 7, and adding 3 months less a second gives the end of month 9.
                dOpen = dOpen.AddMonths(-((dOpen.Month - 1) Mod 3))
                dOpen = dOpen.AddMonths(3)
                dOpen = dOpen.AddSeconds(-1)
            Case 5
                dOpen = dOpen.Date
                ' First day of the year, moved to the last second of that year.
                dOpen = dOpen.AddDays(-(dOpen.DayOfYear - 1))
                dOpen = dOpen.AddYears(1)
                dOpen = dOpen.AddSeconds(-1)
            Case Else
                ' Period 0 follows the chart: minute bars use their trade period's close, daily
                ' bars the month end and weekly bars the year end; other periodicities keep the
                ' bar's own date.
                Select Case oDP.Periodicity ' Check for PERIOD_MINUTE, PERIOD_DAY, and PERIOD_WEEK settings
                    Case enuPeriodicity.enuPeriodMinutes
                        dOpen = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).MakeCloseDate(dOpen)
                    Case enuPeriodicity.enuPeriodDaily
                        dOpen = dOpen.Date
                        dOpen = dOpen.AddDays(-(dOpen.Day - 1))
                        dOpen = dOpen.AddMonths(1)
                        dOpen = dOpen.AddSeconds(-1)
                    Case enuPeriodicity.enuPeriodWeekly
                        dOpen = dOpen.Date
                        dOpen = dOpen.AddDays(-(dOpen.DayOfYear - 1))
                        dOpen = dOpen.AddYears(1)
                        dOpen = dOpen.AddSeconds(-1)
                End Select
        End Select
        ' The next trade date after the period's last instant is the first moment of the following
        ' period.
        dOpen = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).NextTradeDate(dOpen)
        nPos = oDP.FindRecordByDate(dOpen)
        ' A negative index, or a record dated before the open, means the open falls after that
        ' record; at the final record there is no next bar, and 0 stands for no later session.
        If nPos < 0 OrElse oDP.Date(nPos) < dOpen Then
            ' Time after close so move to next bar
            If nPos = oDP.NumRec - 1 Then
                ' Next start a previous
                nPos = 0
            Else
                nPos = nPos + 1
            End If
        End If

        Return nPos
    End Function

    ''' <summary>
    ''' Finds the opening bar of the period holding nStartRec, with nStartRec clamped to the last
    ''' bar. For daily charts that period is the month, for weekly charts the year, and otherwise
    ''' the chart's trade period. Returns 0 when there is at most one bar or nStartRec is 0 or less.
    ''' </summary>
    Protected Function FindLastOpen(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer) As Integer
        Dim dOriginal As Date
        Dim dOpen As Date
        Dim dPrev As Date
        Dim nPos As Integer

        If oDP.NumRec <= 1 Then Return 0

        If nStartRec <= 0 Then Return 0

        If nStartRec >= oDP.NumRec Then
            nStartRec = oDP.NumRec - 1
        End If

        dOriginal = oDP.Date(nStartRec)
        Select Case oDP.Periodicity
            Case enuPeriodicity.enuPeriodDaily
                ' Moves to the 1st of the month with the time of day kept; MakeOpenDate then sets
                ' the open time.
                dOriginal = dOriginal.AddDays(-(dOriginal.Day - 1))
            Case enuPeriodicity.enuPeriodWeekly
                dOriginal = dOriginal.AddDays(-(dOriginal.DayOfYear - 1))
        End Select
        dOpen = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).MakeOpenDate(dOriginal)
        dPrev = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).PrevTradeDate(dOpen)
        nPos = oDP.FindRecordByDate(dOpen)
        ' A record dated before the open, or a negative index, means the open lies after it, so
        ' the following bar is taken.
        If nPos < 0 OrElse dOpen > oDP.Date(nPos) Then
            ' Time after close so move to next bar
            nPos = nPos + 1
        End If

        Return nPos
    End Function

    ''' <summary>
    ''' Last bar of the session holding nStartRec: one before the next open, or the final bar when
    ''' FindSessionOpen reports no later session by returning 0.
    ''' </summary>
    Protected Function FindSessionEnd(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer) As Integer
        Dim nNextRec As Integer

        nNextRec = FindSessionOpen(oDP, nStartRec)
        If nNextRec = 0 Then
            Return oDP.NumRec - 1
        Else
            Return nNextRec - 1
        End If
    End Function

    ''' <summary>
    ''' Reads the previous session's range from the chart itself: bars mnPrevOpenBar through the bar
    ''' before nStartBar, whose close is also used. For example, mnPrevOpenBar 10 and nStartBar 20
    ''' copy bars 10 to 19, ten values. Returns False at bar 0 or while mnPrevOpenBar is -1.
    ''' </summary>
    Protected Function GetRange(ByVal oDP As CNSDPBase, ByVal nStartBar As Integer, _
                            ByRef fHighestHigh As Single, ByRef fLowestLow As Single, ByRef fClose As Single) As Boolean
        Dim fHighest() As Single
        Dim fLowest() As Single

        nStartBar = nStartBar - 1
        If nStartBar < 0 Then Return False

        ' We dont have previous session data, so can't calculate.
        If mnPrevOpenBar < 0 Then Return False

        fClose = oDP.Close(nStartBar)

        ReDim fHighest(nStartBar - mnPrevOpenBar)
        ReDim fLowest(nStartBar - mnPrevOpenBar)

        Array.Copy(oDP.ArrHigh, mnPrevOpenBar, fHighest, 0, fHighest.Length)
        Array.Copy(oDP.ArrLow, mnPrevOpenBar, fLowest, 0, fLowest.Length)

        ' Sorting the copies puts the highest high last and the lowest low first; the chart arrays
        ' themselves are not reordered.
        Array.Sort(fHighest)
        Array.Sort(fLowest)

        fHighestHigh = fHighest(fHighest.Length - 1)
        fLowestLow = fLowest(0)

        GetRange = True
    End Function

    ''' <summary>
    ''' Uses the same period arithmetic as FindSessionOpen inside the error filter; when an
    ''' exception is caught and logged, the function returns the default 0.
    ''' </summary>
    Public Function FindSessionOpenDaily(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer) As Integer
        Dim sTrace As String = String.Empty

        Dim dOpen As Date
        Dim nPos As Integer

        Try
            If oDP.NumRec <= 1 Then Return 0

            If nStartRec < 0 Then
                nStartRec = 0
            Else
                If nStartRec >= oDP.NumRec Then
                    Return oDP.NumRec - 1
                End If
            End If

            dOpen = oDP.Date(nStartRec)

            Select Case CInt(Me.ParameterValue(2))
                Case 1
                    dOpen = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).MakeCloseDate(dOpen)
                Case 2
                    dOpen = dOpen.Date
                    dOpen = dOpen.AddDays(-(dOpen.DayOfWeek - DayOfWeek.Monday))
                    dOpen = dOpen.AddDays(7)
                    dOpen = dOpen.AddSeconds(-1)
                Case 3
                    dOpen = dOpen.Date
                    dOpen = dOpen.AddDays(-(dOpen.Day - 1))
                    dOpen = dOpen.AddMonths(1)
                    dOpen = dOpen.AddSeconds(-1)
                Case 4
                    dOpen = dOpen.Date
                    dOpen = dOpen.AddDays(-(dOpen.Day - 1))
                    dOpen = dOpen.AddMonths(-((dOpen.Month - 1) Mod 3))
                    dOpen = dOpen.AddMonths(3)
                    dOpen = dOpen.AddSeconds(-1)
                Case 5
                    dOpen = dOpen.Date
                    dOpen = dOpen.AddDays(-(dOpen.DayOfYear - 1))
                    dOpen = dOpen.AddYears(1)
                    dOpen = dOpen.AddSeconds(-1)
                Case Else
                    Select Case oDP.Periodicity ' Check for PERIOD_MINUTE, PERIOD_DAY, and PERIOD_WEEK settings
                        Case enuPeriodicity.enuPeriodMinutes
                            dOpen = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).MakeCloseDate(dOpen)
                        Case enuPeriodicity.enuPeriodDaily
                            dOpen = dOpen.Date
                            dOpen = dOpen.AddDays(-(dOpen.Day - 1))
                            dOpen = dOpen.AddMonths(1)
                            dOpen = dOpen.AddSeconds(-1)
                        Case enuPeriodicity.enuPeriodWeekly
                            dOpen = dOpen.Date
                            dOpen = dOpen.AddDays(-(dOpen.DayOfYear - 1))
                            dOpen = dOpen.AddYears(1)
                            dOpen = dOpen.AddSeconds(-1)
                    End Select
            End Select

            dOpen = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).NextTradeDate(dOpen)
            nPos = oDP.FindRecordByDate(dOpen)
            If nPos < 0 OrElse oDP.Date(nPos) < dOpen Then
                ' Time after close so move to next bar

                ' 1.0.9 Check for out of range condition
                If nPos = oDP.NumRec - 1 Then
                    ' Next start a previous
                    nPos = 0
                Else
                    nPos = nPos + 1
                End If
            End If

            Return nPos
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sTrace)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)
        End Try
    End Function

    ''' <summary>
    ''' Same lookup as FindLastOpen; Plot calls it with NumRec, which is clamped to the last bar, to
    ''' get the latest period's open, and then with the bar before that open to get the previous
    ''' period's open.
    ''' </summary>
    Friend Function FindLastOpenDaily(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer) As Integer
        Dim dOriginal As Date
        Dim dOpen As Date
        Dim dPrev As Date
        Dim nPos As Integer

        If oDP.NumRec <= 1 Then Return 0

        If nStartRec <= 0 Then Return 0

        If nStartRec >= oDP.NumRec Then
            nStartRec = oDP.NumRec - 1
        End If

        dOriginal = oDP.Date(nStartRec)
        Select Case oDP.Periodicity
            Case enuPeriodicity.enuPeriodDaily
                dOriginal = dOriginal.AddDays(-(dOriginal.Day - 1))
            Case enuPeriodicity.enuPeriodWeekly
                dOriginal = dOriginal.AddDays(-(dOriginal.DayOfYear - 1))
        End Select
        dOpen = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).MakeOpenDate(dOriginal)
        dPrev = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).PrevTradeDate(dOpen)

        nPos = oDP.FindRecordByDate(dOpen)
        If nPos < 0 OrElse dOpen > oDP.Date(nPos) Then
            ' Time after close so move to next bar
            nPos = nPos + 1
        End If

        Return nPos
    End Function

    ''' <summary>
    ''' Like FindSessionEnd, except that a next open landing on the final bar keeps that bar as this
    ''' session's end instead of starting a one-bar session, which also ends the callers' loops
    ''' there.
    ''' </summary>
    Public Function FindSessionEndDaily(ByVal oDP As CNSDPBase, ByVal nStartBar As Integer) As Integer
        Dim sTrace As String = String.Empty

        Dim nNextRec As Integer

        Try
            nNextRec = FindSessionOpen(oDP, nStartBar)
            If nNextRec = 0 Then
                nNextRec = oDP.NumRec - 1
            ElseIf nNextRec = oDP.NumRec - 1 Then
                ' keep nNextRec as numrec-1 so endbar is the last bar
            Else
                nNextRec = nNextRec - 1
            End If

            FindSessionEndDaily = nNextRec
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sTrace)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)
        End Try
    End Function

    ''' <summary>
    ''' Finds the high, low and close of the period before the one holding nStartBar, using a daily
    ''' series taken from oDP. Each period start is set back one second so the record lookup lands
    ''' on the last day before that boundary. FindSessionOpen on the daily series then yields nBar,
    ''' taken as the last daily bar of the previous period, and nSessionOpen, its first bar. Returns
    ''' False when data is missing or the history is too short.
    ''' </summary>
    Public Function GetRangeDaily(ByVal oDP As CNSDPBase, ByVal nStartBar As Integer, _
                            ByRef fHighestHigh As Single, ByRef fLowestLow As Single, ByRef fClose As Single) As Boolean
        Dim sTrace As String = String.Empty
        Dim nBar As Integer
        Dim fHighest() As Single
        Dim fLowest() As Single
        Dim dPrevSessionOpen As Date
        Dim dSessionOpen As Date
        Dim nSessionOpen As Integer

        Dim oDPx As CNSDPBase

        Try
            ' Daily bars at compression 1 with time-frame confirmation, whatever the chart's own
            ' bar size.
            oDPx = oDP.GetDP(enuDPConfirmation.enuDPConfirmationTimeFrame, enuPeriodicity.enuPeriodDaily, 1)

            If nStartBar < 0 Then nStartBar = 0
            Dim currentDateTime As Date = oDP.Date(nStartBar)   ' startBar datetime

            dSessionOpen = (currentDateTime).Date
            ' A Date equals Nothing only at its minimum value.
            If dSessionOpen = Nothing OrElse oDPx Is Nothing Then Return False

            ' Period 1 looks back one day, 2 one week from Monday, 4 one quarter from its first
            ' month and 5 one year, while 3, 0 and other values use calendar months; for a bar in
            ' month 8 with period 4, the current start is the 1st of month 7 and the previous
            ' start the 1st of month 4.
            Select Case CInt(Me.ParameterValue(2))
                Case 1
                    dPrevSessionOpen = dSessionOpen.AddDays(-1)
                Case 2
                    dSessionOpen = dSessionOpen.AddDays(-(dSessionOpen.DayOfWeek - DayOfWeek.Monday))
                    dPrevSessionOpen = dSessionOpen.AddDays(-7)
                Case 4
                    dSessionOpen = dSessionOpen.AddDays(-(dSessionOpen.Day - 1))
                    dSessionOpen = dSessionOpen.AddMonths(-((dSessionOpen.Month - 1) Mod 3))
                    dPrevSessionOpen = dSessionOpen.AddMonths(-3)
                Case 5
                    dSessionOpen = dSessionOpen.AddDays(-(dSessionOpen.DayOfYear - 1))
                    dPrevSessionOpen = dSessionOpen.AddYears(-1)
                Case Else
                    dSessionOpen = dSessionOpen.AddDays(-(dSessionOpen.Day - 1))
                    dPrevSessionOpen = dSessionOpen.AddMonths(-1)
            End Select

            ' Tweak times to a bit before so we get the last bar of the time period
            dSessionOpen = dSessionOpen.AddSeconds(-1) ' current span
            dPrevSessionOpen = dPrevSessionOpen.AddSeconds(-1) ' previous span

            nBar = oDPx.FindRecordByDate(dSessionOpen)
            ' Uses the bar just before the next period open found from the current boundary's
            ' record; a 0 result from FindSessionOpen makes this -1, so no range is returned.
            nBar = FindSessionOpen(oDPx, nBar) - 1
            If nBar < 0 Then Return False

            nSessionOpen = oDPx.FindRecordByDate(dPrevSessionOpen)
            ' No daily record at the earlier boundary means the history doesn't reach back far
            ' enough.
            If nSessionOpen < 0 Then Return False
            nSessionOpen = FindSessionOpen(oDPx, nSessionOpen)
            ' The clamp keeps the copy length at one bar or more.
            If nSessionOpen > nBar Then nSessionOpen = nBar ' Handle group of days all having same weekday, etc.

            ' The previous period's close is the close of its last daily bar.
            fClose = oDPx.Close(nBar)
            If nSessionOpen > nBar Then
                Return False  ' Very old data, can't calcualte pivots.
            End If

            ' With nSessionOpen 40 and nBar 60, for example, the arrays hold 21 daily bars.
            ReDim fHighest(nBar - nSessionOpen)
            ReDim fLowest(nBar - nSessionOpen)

            Array.Copy(oDPx.ArrHigh, nSessionOpen, fHighest, 0, fHighest.Length)
            Array.Copy(oDPx.ArrLow, nSessionOpen, fLowest, 0, fLowest.Length)

            Array.Sort(fHighest)
            Array.Sort(fLowest)

            fHighestHigh = fHighest(fHighest.Length - 1)
            fLowestLow = fLowest(0)

            GetRangeDaily = True
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sTrace)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)
        End Try
    End Function


    ''' <summary>
    ''' Computes every level from one high, low and close; the other overloads call this one and
    ''' drop the outputs they don't return. For H=110, L=90, C=105 it gives P=101.67, B=100,
    ''' T=103.33, R1=113.33, S1=93.33, R2=121.67, S2=81.67, R3=133.33, S3=73.33, R4=141.67 and
    ''' S4=61.67.
    ''' </summary>
    Protected Sub FloorPivotLevels(ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, _
                                ByRef fR1 As Single, ByRef fR2 As Single, ByRef fR3 As Single, ByRef fR4 As Single, _
                                ByRef fS1 As Single, ByRef fS2 As Single, ByRef fS3 As Single, ByRef fS4 As Single, _
                                ByRef fP As Single, ByRef fB As Single, ByRef fT As Single)
        ' Calculate Base and Top Central Pivots
        fP = ((fHigh + fLow + fClose) / 3)
        fB = ((fHigh + fLow) / 2)
        ' T mirrors B about P (T = 2P - B), so the two central pivots lie on either side of the
        ' pivot.
        fT = fP - fB + fP
        ' A close below the midpoint makes B exceed T, and the swap keeps B as the lower band;
        ' H=110, L=90, C=95 gives P=98.33, so B=100 and T=96.67 become B=96.67 and T=100.
        If fB > fT Then
            Dim fTemp As Single = fT
            fT = fB
            fB = fTemp
        End If
        ' Calculate First Resistance and Support
        fR1 = 2 * fP - fLow
        fS1 = 2 * fP - fHigh
        ' Calculate Second Resistance and Support
        fR2 = fP - fS1 + fR1
        ' Together with R2 this places the second levels at P plus and minus the range, since R1 -
        ' S1 equals H - L.
        fS2 = fP - (fR1 - fS1)
        ' Calculate Third Resistance and Support
        fR3 = 2 * (fP - fLow) + fHigh
        ' R3 and S3 reach beyond the extremes, at H + 2(P - L) and L - 2(H - P).
        fS3 = fLow - 2 * (fHigh - fP)
        ' Calculate Fourth Resistance and Support
        fR4 = fR2 - fR1 + fR3
        ' R4 adds R2 - R1, which equals H - P, to R3, and S4 takes S1 - S2, which equals P - L,
        ' away from S3.
        fS4 = fS3 - (fS1 - fS2)
    End Sub

    ''' <summary>
    ''' Returns only R1 to R3 and S1 to S3.
    ''' </summary>
    Protected Sub FloorPivotLevels(ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, _
                                   ByRef fR1 As Single, ByRef fR2 As Single, ByRef fR3 As Single, _
                                   ByRef fS1 As Single, ByRef fS2 As Single, ByRef fS3 As Single)
        Dim fR4 As Single
        Dim fS4 As Single
        Dim fP As Single
        Dim fB As Single
        Dim fT As Single

        Call FloorPivotLevels(fHigh, fLow, fClose, fR1, fR2, fR3, fR4, fS1, fS2, fS3, fS4, fP, fB, fT)
    End Sub

    ''' <summary>
    ''' Returns the four resistance and four support levels without the pivots.
    ''' </summary>
    Protected Sub FloorPivotLevels(ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, _
                                   ByRef fR1 As Single, ByRef fR2 As Single, ByRef fR3 As Single, ByRef fR4 As Single, _
                                   ByRef fS1 As Single, ByRef fS2 As Single, ByRef fS3 As Single, ByRef fS4 As Single)
        Dim fP As Single
        Dim fB As Single
        Dim fT As Single

        Call FloorPivotLevels(fHigh, fLow, fClose, fR1, fR2, fR3, fR4, fS1, fS2, fS3, fS4, fP, fB, fT)
    End Sub

    ''' <summary>
    ''' Returns the first two resistance and support levels together with the three pivots.
    ''' </summary>
    Protected Sub FloorPivotLevels(ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, _
                                ByRef fR1 As Single, ByRef fR2 As Single, _
                                ByRef fS1 As Single, ByRef fS2 As Single, _
                                ByRef fP As Single, ByRef fB As Single, ByRef fT As Single)
        Dim fR3 As Single
        Dim fR4 As Single
        Dim fS3 As Single
        Dim fS4 As Single

        Call FloorPivotLevels(fHigh, fLow, fClose, fR1, fR2, fR3, fR4, fS1, fS2, fS3, fS4, fP, fB, fT)
    End Sub

    ''' <summary>
    ''' True when every level is shown (AllLevels) or when the level being drawn is the selected
    ''' one.
    ''' </summary>
    Protected Function CheckFloorLevel(ByVal nCurrLevel As enuFloorPivotLevel, ByVal nCheckLevel As enuFloorPivotLevel) As Boolean
        Return nCurrLevel = enuFloorPivotLevel.AllLevels OrElse nCurrLevel = nCheckLevel
    End Function
End Class
