' Generates long and short trend signals on time-based charts from the central pivot range of the
' previous calendar month, and can draw that range. CreatePlot and CreateSignals both hand off to
' RunSignals, which walks the chart one span at a time. FindLastOpenDaily or FindSessionOpenDaily
' picks the first span and FindSessionEndDaily finds where each span ends. GetRangeDaily pulls the
' prior month's high, low and close from a monthly series, and the FloorPivotLevels overload with
' pivot outputs turns them into levels. The central width is carried from span to span inside
' RunSignals, so spans must be processed in ascending order.
#If Not LINUXBUILD Then
#End If
Imports EldeLin

''' <summary>
''' Signals come from bar prices against the pivot and the bottom and top central levels; of the
''' seven named display lines, only P, B and T (display indexes 4 to 6) are drawn.
''' </summary>
Public Class CSystemFloorBreakCentralDaily
    Inherits CSystemBase

    ''' <summary>
    ''' Names the system, its lines and its parameters for the host, in the order the code reads
    ''' manLine*(0..6) and mafParamValue(0..1).
    ''' </summary>
    Public Sub New()
        InitializeSystem(enuSystemClass.enuSystemClassTrend)
        InitializeDescription("Floor Pivot Central Break Daily", "FPBCD", "Breaks of the central pivot range of the previous month")
        InitializeDisplaySettings(7, New String() {"S1", "S2", "R1", "R2", "P", "B", "T"})
        ' Both parameters default to 0, so Use Percent starts off and every span after the first
        ' one with a range is tested for breaks; Percent is read as a percentage of the previous
        ' central width.
        InitializeParameters(2, New String() {"Percent", "Use Percent"}, _
            New enuParamType() {enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeBoolean}, _
            New Single() {0, 0})
    End Sub

    ''' <summary>
    ''' Start bar of the previous period for GetRange; a negative value makes GetRange return False.
    ''' </summary>
    Protected mnPrevOpenBar As Integer
    ''' <summary>
    ''' Set to -1 at the start of each RunSignals pass, then to each span's clamped open bar after
    ''' that span is processed.
    ''' </summary>
    Private mnPrevOpenBarDaily As Integer


    ''' <summary>
    ''' Runs the whole series with plotting on; nEndRec is NumRec here, so the loop in RunSignals is
    ''' bounded by its NumRec test.
    ''' </summary>
    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
        Dim sNativeStack As String = String.Empty
        Try
            ' Convert.ToBoolean turns a numeric nonzero parameter value into True.
            RunSignals(0, oDP.NumRec, oDP, ParameterValue(0), Convert.ToBoolean(ParameterValue(1)), oSignals, oIndicators, oPlot, True, manLineColor, manLineStyle, manLineWidth)

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            ' Only exceptions the native filter accepts are caught; others propagate to the host.
            ' The log entry appends sNativeStack after the managed stack trace.
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub
    ''' <summary>
    ''' Same pass as CreatePlot over the caller's range; bPlot False keeps RunSignals from touching
    ''' oPlot, which is Nothing here.
    ''' </summary>
    Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase)
        Dim sNativeStack As String = String.Empty
        Try
            RunSignals(nStartRec, nEndRec, oDP, ParameterValue(0), Convert.ToBoolean(ParameterValue(1)), oSignals, oIndicators, Nothing, False, manLineColor, manLineStyle, manLineWidth)

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub
    ''' <summary>
    ''' Asks the host for a fixed 500 bars of history whatever the maximum parameters are.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer
        Dim sNativeStack As String = String.Empty
        Try
            Return 500

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Function


    ''' <summary>
    ''' Adds at most one signal per bar from the span holding nStartRec up to nEndRec or the last
    ''' record. Spans where GetRangeDaily fails are skipped without changing the carried width.
    ''' </summary>
    Private Sub RunSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As EldeLin.CNSDPBase, _
ByVal Percent As Single, ByVal UsePercent As Boolean, _
ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, _
ByVal oPlot As EldeLin.CSystemPlotBase, ByVal bPlot As Boolean, _
ByVal anColor() As Integer, ByVal anStyle() As EldeLin.enuLineStyle, ByVal anWidth() As Short)
        Dim nOpenBar As Integer
        Dim nCloseBar As Integer
        Dim fPrevCloseDif As Single
        Dim fCloseDif As Single

        Dim fPivot As Single
        Dim fBC As Single
        Dim fTC As Single

        Dim fR1 As Single
        Dim fR2 As Single
        Dim fS1 As Single
        Dim fS2 As Single

        Dim fHighestHigh As Single
        Dim fLowestLow As Single
        Dim fClose As Single

        ' Yearly charts and bars that are not time based get no signals or plots, since spans and
        ' monthly lookups are built from dates.
        If oDP.Periodicity = EldeLin.enuPeriodicity.enuPeriodYearly OrElse oDP.Period.TimeBased = False Then
            Exit Sub
        End If

        mnPrevOpenBarDaily = -1

        ' A result of 0, which FindLastOpenDaily gives for nStartRec of 0 or less, makes the loop
        ' start at the next span's open instead, so bars before that open get no signals.
        nOpenBar = FindLastOpenDaily(oDP, nStartRec)
        If nOpenBar = 0 Then
            nOpenBar = FindSessionOpenDaily(oDP, nStartRec)
        End If
        Do
            ' The span ends one bar before the next open found on the chart's own periodicity;
            ' with no next open it runs to the last record.
            nCloseBar = FindSessionEndDaily(oDP, nOpenBar)

            ' The range comes from the month before the span's first bar, so every span in one
            ' calendar month gets the same high, low and close.
            If GetRangeDaily(oDP, nOpenBar, fHighestHigh, fLowestLow, fClose) Then

                ' Example: high 110, low 90, close 106 give P 102, B 100, T 104; with close 94, P
                ' is 98, B 100 and T 96, and the overload swaps them to B 96 and T 100.
                FloorPivotLevels(fHighestHigh, fLowestLow, fClose, fR1, fR2, fS1, fS2, fPivot, fBC, fTC)

                If bPlot Then
                    ' Lines cover the full span before clamping, from the left edge of the open
                    ' bar to the right edge of the close bar.
                    oPlot.PlotPriceLineEx(nOpenBar, fPivot, EldeLin.enuBarPos.enuBarPosLeft, nCloseBar, fPivot, EldeLin.enuBarPos.enuBarPosRight, anColor(4), anStyle(4), anWidth(4))
                    oPlot.PlotPriceLineEx(nOpenBar, fBC, EldeLin.enuBarPos.enuBarPosLeft, nCloseBar, fBC, EldeLin.enuBarPos.enuBarPosRight, anColor(5), anStyle(5), anWidth(5))
                    oPlot.PlotPriceLineEx(nOpenBar, fTC, EldeLin.enuBarPos.enuBarPosLeft, nCloseBar, fTC, EldeLin.enuBarPos.enuBarPosRight, anColor(6), anStyle(6), anWidth(6))
                End If

                ' Clamping applies only to signal generation, so the first and last spans may be
                ' partial.
                If nOpenBar < nStartRec Then nOpenBar = nStartRec
                If nCloseBar > nEndRec Then nCloseBar = nEndRec

                ' Keeps B at or below T so the width below is never negative.
                If fBC > fTC Then
                    Dim fTemp As Single = fTC
                    fTC = fBC
                    fBC = fTemp
                End If
                ' fCloseDif starts at 0, so the first span with a range, or any span after a
                ' zero-width one, only records the width and emits no signals.
                If fCloseDif = 0 Then
                    fCloseDif = (fTC - fBC)
                Else
                    fPrevCloseDif = fCloseDif
                    fCloseDif = fTC - fBC

                    ' With Use Percent on, the width must shrink by more than Percent percent of
                    ' the previous width. Example: previous 4 and Percent 25 give a threshold of
                    ' 3; 2.5 passes, 3 or 3.5 does not. Spans from the same month repeat the
                    ' width, so with Percent 0 or more they never pass.
                    If UsePercent = False OrElse fCloseDif < fPrevCloseDif - (fPrevCloseDif / 100 * Percent) Then
                        ' The first matching branch wins, and the long test comes before the short
                        ' test in each pair.
                        For i As Integer = nOpenBar To nCloseBar
                            ' A bar that dips below the pivot yet closes above the top level is
                            ' long; above the pivot and closing below the bottom is short.
                            If oDP.Low(i) < fPivot And oDP.Close(i) > fTC Then
                                oSignals.AddSignal(EldeLin.enuSignals.enuSignalsLong, i)
                            ElseIf oDP.High(i) > fPivot And oDP.Close(i) < fBC Then
                                oSignals.AddSignal(EldeLin.enuSignals.enuSignalsShort, i)
                            ElseIf i > nOpenBar And (oDP.Close(i - 1) < fBC And oDP.Close(i) > fTC) Then
                                oSignals.AddSignal(EldeLin.enuSignals.enuSignalsLong, i)
                            ElseIf i > nOpenBar And (oDP.Close(i - 1) > fTC And oDP.Close(i) < fBC) Then
                                oSignals.AddSignal(EldeLin.enuSignals.enuSignalsShort, i)
                            End If
                        Next i
                    End If
                End If
            End If

            mnPrevOpenBarDaily = nOpenBar

            ' The next span starts right after this span's clamped end; clamping to nEndRec makes
            ' the next open exceed nEndRec and ends the loop.
            nOpenBar = nCloseBar + 1
        Loop While nOpenBar <= nEndRec AndAlso nOpenBar < oDP.NumRec

    End Sub

    ''' <summary>
    ''' Returns the first record at or after the next trade date following the period holding
    ''' nStartRec, or 0 when that runs past the last record, so 0 means both the first record and no
    ''' next open. Starts below zero become 0; starts at or past the end return the last index at
    ''' once.
    ''' </summary>
    Protected Function FindSessionOpen(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer) As Integer
        If oDP.NumRec <= 1 Then
            Return 0
        End If

        If nStartRec < 0 Then
            nStartRec = 0
        ElseIf nStartRec >= oDP.NumRec Then
            Return oDP.NumRec - 1
        End If

        Dim dtCurrentDate As Date = oDP.Date(nStartRec)

        ' Minute bars move to their period close; monthly and yearly bars move to the last second
        ' of their month or year, so NextTradeDate steps into the following one. Example: any time
        ' on the 15th becomes 23:59:59 on that month's last day.
        Select Case oDP.Periodicity
            Case EldeLin.enuPeriodicity.enuPeriodMinutes
                dtCurrentDate = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).MakeCloseDate(dtCurrentDate)

            Case EldeLin.enuPeriodicity.enuPeriodMonthly

                dtCurrentDate = dtCurrentDate.Date()
                dtCurrentDate = dtCurrentDate.AddDays(-(dtCurrentDate.Day - 1))
                dtCurrentDate = dtCurrentDate.AddMonths(1)
                dtCurrentDate = dtCurrentDate.AddSeconds(-1)

            Case EldeLin.enuPeriodicity.enuPeriodYearly

                dtCurrentDate = dtCurrentDate.Date()
                dtCurrentDate = dtCurrentDate.AddDays(-(dtCurrentDate.DayOfYear - 1))
                dtCurrentDate = dtCurrentDate.AddYears(1)
                dtCurrentDate = dtCurrentDate.AddSeconds(-1)

        End Select

        Dim dtNextOpenBarDate As Date = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).NextTradeDate(dtCurrentDate)
        Dim nNextOpenBar As Integer = oDP.FindRecordByDate(dtNextOpenBarDate)

        ' A lookup landing on an earlier record moves forward one; on the last record there is
        ' none, so it wraps to 0.
        If oDP.Date(nNextOpenBar) < dtNextOpenBarDate Then
            If nNextOpenBar = oDP.NumRec - 1 Then
                nNextOpenBar = 0
            Else
                nNextOpenBar += 1
            End If
        End If

        Return nNextOpenBar
    End Function
    ''' <summary>
    ''' Returns the first record at or after the opening time of the period holding nStartRec;
    ''' starts of 0 or less give 0, starts past the end use the last record.
    ''' </summary>
    Protected Function FindLastOpen(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer) As Integer
        If oDP.NumRec <= 1 Then
            Return 0
        End If

        If nStartRec <= 0 Then
            Return 0
        ElseIf nStartRec >= oDP.NumRec Then
            nStartRec = oDP.NumRec - 1
        End If

        Dim dtCurrentDate As Date = oDP.Date(nStartRec)

        ' Monthly and yearly bars go back to the first day of their month or year, keeping the
        ' time of day, before MakeOpenDate.
        Select Case oDP.Periodicity
            Case EldeLin.enuPeriodicity.enuPeriodMonthly
                dtCurrentDate = dtCurrentDate.AddDays(-(dtCurrentDate.Day - 1))
            Case EldeLin.enuPeriodicity.enuPeriodYearly
                dtCurrentDate = dtCurrentDate.AddDays(-(dtCurrentDate.DayOfYear - 1))
        End Select

        dtCurrentDate = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).MakeOpenDate(dtCurrentDate)
        Dim dtLastOpenBarDate As Date = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).PrevTradeDate(dtCurrentDate)
        Dim nLastOpenBar As Integer = oDP.FindRecordByDate(dtCurrentDate)

        ' A negative index, or a record that opened before the target time, is moved forward one.
        If nLastOpenBar < 0 OrElse dtCurrentDate > oDP.Date(nLastOpenBar) Then
            nLastOpenBar += 1
        End If

        Return nLastOpenBar
    End Function
    ''' <summary>
    ''' A 0 from FindSessionOpen means no next open, so the period runs to the last record.
    ''' </summary>
    Protected Function FindSessionEnd(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer) As Integer
        Dim nNextOpenBar As Integer = FindSessionOpen(oDP, nStartRec)

        If nNextOpenBar = 0 Then Return oDP.NumRec - 1
        Return nNextOpenBar - 1
    End Function
    ''' <summary>
    ''' Range over records mnPrevOpenBar to nStartBar - 1, with that last bar's close. Example:
    ''' mnPrevOpenBar 10 and nStartBar 15 copy records 10 to 14, five values each; sorting puts the
    ''' highest high last and the lowest low first.
    ''' </summary>
    Protected Function GetRange(ByVal oDP As CNSDPBase, ByVal nStartBar As Integer, ByRef fHighestHigh As Single, ByRef fLowestLow As Single, ByRef fClose As Single) As Boolean
        nStartBar -= 1
        If nStartBar < 0 Then Return False
        If mnPrevOpenBar < 0 Then Return False

        fClose = oDP.Close(nStartBar)

        ' Arrays are declared by upper bound, so when nStartBar has fallen to mnPrevOpenBar - 1
        ' the length is 0 and the check below returns False.
        Dim afHigh(nStartBar - mnPrevOpenBar) As Single
        Dim afLow(nStartBar - mnPrevOpenBar) As Single

        Array.Copy(oDP.ArrHigh, mnPrevOpenBar, afHigh, 0, afHigh.Length)
        Array.Copy(oDP.ArrLow, mnPrevOpenBar, afLow, 0, afLow.Length)

        Array.Sort(afHigh)
        Array.Sort(afLow)
        If afHigh.Length = 0 Then
            Return False
        End If

        fHighestHigh = afHigh(afHigh.Length - 1)
        fLowestLow = afLow(0)

        Return True
    End Function

    ''' <summary>
    ''' Same steps and results as FindSessionOpen inside the native-exception handler; after a
    ''' caught exception it returns the default 0, read by callers as no next open.
    ''' </summary>
    Public Function FindSessionOpenDaily(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer) As Integer
        Dim sNativeStack As String = String.Empty
        Try
            If oDP.NumRec <= 1 Then
                Return 0
            End If

            If nStartRec < 0 Then
                nStartRec = 0
            ElseIf nStartRec >= oDP.NumRec Then
                Return oDP.NumRec - 1
            End If

            Dim dtCurrentDate As Date = oDP.Date(nStartRec)

            Select Case oDP.Periodicity
                Case EldeLin.enuPeriodicity.enuPeriodMinutes
                    dtCurrentDate = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).MakeCloseDate(dtCurrentDate)

                Case EldeLin.enuPeriodicity.enuPeriodMonthly

                    dtCurrentDate = dtCurrentDate.Date()
                    dtCurrentDate = dtCurrentDate.AddDays(-(dtCurrentDate.Day - 1))
                    dtCurrentDate = dtCurrentDate.AddMonths(1)
                    dtCurrentDate = dtCurrentDate.AddSeconds(-1)

                Case EldeLin.enuPeriodicity.enuPeriodYearly

                    dtCurrentDate = dtCurrentDate.Date()
                    dtCurrentDate = dtCurrentDate.AddDays(-(dtCurrentDate.DayOfYear - 1))
                    dtCurrentDate = dtCurrentDate.AddYears(1)
                    dtCurrentDate = dtCurrentDate.AddSeconds(-1)

            End Select

            Dim dtNextOpenBarDate As Date = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).NextTradeDate(dtCurrentDate)
            Dim nNextOpenBar As Integer = oDP.FindRecordByDate(dtNextOpenBarDate)

            If oDP.Date(nNextOpenBar) < dtNextOpenBarDate Then
                If nNextOpenBar = oDP.NumRec - 1 Then
                    nNextOpenBar = 0
                Else
                    nNextOpenBar += 1
                End If
            End If

            Return nNextOpenBar
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Function
    ''' <summary>
    ''' Same logic as FindLastOpen, without an exception handler.
    ''' </summary>
    Friend Function FindLastOpenDaily(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer) As Integer
        If oDP.NumRec <= 1 Then
            Return 0
        End If

        If nStartRec <= 0 Then
            Return 0
        ElseIf nStartRec >= oDP.NumRec Then
            nStartRec = oDP.NumRec - 1
        End If

        Dim dtCurrentDate As Date = oDP.Date(nStartRec)

        Select Case oDP.Periodicity
            Case EldeLin.enuPeriodicity.enuPeriodMonthly
                dtCurrentDate = dtCurrentDate.AddDays(-(dtCurrentDate.Day - 1))
            Case EldeLin.enuPeriodicity.enuPeriodYearly
                dtCurrentDate = dtCurrentDate.AddDays(-(dtCurrentDate.DayOfYear - 1))
        End Select

        dtCurrentDate = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).MakeOpenDate(dtCurrentDate)
        Dim dtLastOpenBarDate As Date = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).PrevTradeDate(dtCurrentDate)
        Dim nLastOpenBar As Integer = oDP.FindRecordByDate(dtCurrentDate)

        If nLastOpenBar < 0 OrElse dtCurrentDate > oDP.Date(nLastOpenBar) Then
            nLastOpenBar += 1
        End If

        Return nLastOpenBar
    End Function
    ''' <summary>
    ''' Same result as FindSessionEnd, using FindSessionOpen on the chart's own periodicity; a
    ''' caught exception returns 0.
    ''' </summary>
    Public Function FindSessionEndDaily(ByVal oDP As CNSDPBase, ByVal nStartBar As Integer) As Integer
        Dim sNativeStack As String = String.Empty
        Try
            Dim nNextOpenBar As Integer = FindSessionOpen(oDP, nStartBar)

            If nNextOpenBar = 0 Then
                nNextOpenBar = oDP.NumRec - 1
            Else
                nNextOpenBar = nNextOpenBar - 1
            End If

            Return nNextOpenBar
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Function
    ''' <summary>
    ''' Gives the high, low and close of the month before the one holding nStartBar, read from a
    ''' monthly series of compression 1 obtained from oDP. Returns False when the bar's date is the
    ''' minimum date, no monthly series exists, or either month cannot be located.
    ''' </summary>
    Public Function GetRangeDaily(ByVal oDP As CNSDPBase, ByVal nStartBar As Integer, ByRef fHighestHigh As Single, ByRef fLowestLow As Single, ByRef fClose As Single) As Boolean
        Dim sNativeStack As String = String.Empty
        Try
            'Daily Data
            Dim oDailyDP As EldeLin.CNSDPBase
            oDailyDP = oDP.GetDP(EldeLin.enuDPConfirmation.enuDPConfirmationTimeFrame, EldeLin.enuPeriodicity.enuPeriodMonthly, 1)

            Dim nOpenBarDaily As Integer

            'Get Date from Intra day
            Dim dtCurrentDate As Date = oDP.Date(nStartBar)
            dtCurrentDate = dtCurrentDate.Date()

            If dtCurrentDate = Date.MinValue OrElse oDailyDP Is Nothing Then Return False

            'Find Start date in Intra day
            dtCurrentDate = dtCurrentDate.AddDays(-(dtCurrentDate.Day - 1))
            'Find End date to find Open Bar in Intra day
            Dim dtPrevDate As Date = dtCurrentDate.AddMonths(-1)
            ' Both dates back off one second from the first of a month. Example: a bar in month M
            ' gives the last second of month M-1 and of month M-2.
            dtCurrentDate = dtCurrentDate.AddSeconds(-1)
            dtPrevDate = dtPrevDate.AddSeconds(-1)

            'Find Start date in Intra day
            nStartBar = oDailyDP.FindRecordByDate(dtCurrentDate)
            'Find date previous Month
            nStartBar = FindSessionOpen(oDailyDP, nStartBar) - 1

            ' FindSessionOpen gives the record after month M-1's period, so one less is month
            ' M-1's last record; a 0 there, meaning no later record, gives -1 and fails.
            If nStartBar < 0 Then Return False


            'Find End Date in Previous Daily
            nOpenBarDaily = oDailyDP.FindRecordByDate(dtPrevDate)
            ' A negative lookup for month M-2 fails here.
            If nOpenBarDaily < 0 Then Return False

            'Find Open Bar of Previous Daily
            nOpenBarDaily = FindSessionOpen(oDailyDP, nOpenBarDaily)
            ' nOpenBarDaily now points to the first record after month M-2, so the span up to
            ' nStartBar normally holds the single record of month M-1.
            fClose = oDailyDP.Close(nStartBar)

            ' Length is nStartBar - nOpenBarDaily + 1; it is 0 when nStartBar is one below
            ' nOpenBarDaily, and the check after sorting turns that into False.
            Dim afHigh(nStartBar - nOpenBarDaily) As Single
            Dim afLow(nStartBar - nOpenBarDaily) As Single

            Array.Copy(oDailyDP.ArrHigh, nOpenBarDaily, afHigh, 0, afHigh.Length)
            Array.Copy(oDailyDP.ArrLow, nOpenBarDaily, afLow, 0, afLow.Length)

            Array.Sort(afHigh)
            Array.Sort(afLow)
            If afHigh.Length = 0 Then
                Return False
            End If

            fHighestHigh = afHigh(afHigh.Length - 1)
            fLowestLow = afLow(0)

            Return True
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            ' A caught exception logs and returns the default False, so RunSignals skips the span.
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Function

    ''' <summary>
    ''' Floor pivot levels from one period's high, low and close, with the central range ordered so
    ''' fB is at most fT. Example: high 110, low 90, close 106 give R1 114, S1 94, R2 122, S2 82, R3
    ''' 134, S3 74, R4 142, S4 62.
    ''' </summary>
    Protected Sub FloorPivotLevels(ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByRef fR1 As Single, ByRef fR2 As Single, ByRef fR3 As Single, ByRef fR4 As Single, ByRef fS1 As Single, ByRef fS2 As Single, ByRef fS3 As Single, ByRef fS4 As Single, ByRef fP As Single, ByRef fB As Single, ByRef fT As Single)
        fP = (fHigh + fLow + fClose) / 3
        fB = (fHigh + fLow) / 2 'Bottom Central Pivot
        ' fT is 2P - fB, so the central range is symmetric about P.
        fT = (fP - fB) + fP 'Top Central Pivot

        If fB > fT Then
            Dim fTemp As Single = fT
            fT = fB
            fB = fTemp
        End If

        ' R1 - S1 equals high minus low, so R2 and S2 sit one full range above and below P.
        fR1 = 2 * fP - fLow
        fS1 = 2 * fP - fHigh
        fR2 = fP - fS1 + fR1
        fS2 = fP - (fR1 - fS1)
        ' R3 and S3 add twice the pivot's distance from the low or subtract twice its distance
        ' from the high; R4 and S4 extend them by the R1-to-R2 and S1-to-S2 gaps.
        fR3 = 2 * (fP - fLow) + fHigh
        fS3 = fLow - 2 * (fHigh - fP)
        fR4 = (fR2 - fR1) + fR3
        fS4 = fS3 - (fS1 - fS2)
    End Sub
    ''' <summary>
    ''' Same formulas, returning only R1 to R3 and S1 to S3.
    ''' </summary>
    Protected Sub FloorPivotLevels(ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByRef fR1 As Single, ByRef fR2 As Single, ByRef fR3 As Single, ByRef fS1 As Single, ByRef fS2 As Single, ByRef fS3 As Single)
        Dim fP As Single
        Dim fB As Single
        Dim fT As Single

        fP = (fHigh + fLow + fClose) / 3
        fB = (fHigh + fLow) / 2 'Bottom Central Pivot
        fT = (fP - fB) + fP 'Top Central Pivot

        If fB > fT Then
            Dim fTemp As Single = fT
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
    ''' Same as the first overload without the pivot and central outputs.
    ''' </summary>
    Protected Sub FloorPivotLevels(ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByRef fR1 As Single, ByRef fR2 As Single, ByRef fR3 As Single, ByRef fR4 As Single, ByRef fS1 As Single, ByRef fS2 As Single, ByRef fS3 As Single, ByRef fS4 As Single)
        Dim fP As Single
        Dim fB As Single
        Dim fT As Single

        fP = (fHigh + fLow + fClose) / 3
        fB = (fHigh + fLow) / 2 'Bottom Central Pivot
        fT = (fP - fB) + fP 'Top Central Pivot

        If fB > fT Then
            Dim fTemp As Single = fT
            fT = fB
            fB = fTemp
        End If

        fR1 = 2 * fP - fLow
        fS1 = 2 * fP - fHigh
        fR2 = fP - fS1 + fR1
        fS2 = fP - (fR1 - fS1)
        fR3 = 2 * (fP - fLow) + fHigh
        fS3 = fLow - 2 * (fHigh - fP)
        fR4 = (fR2 - fR1) + fR3
        fS4 = fS3 - (fS1 - fS2)
    End Sub
    ''' <summary>
    ''' The overload RunSignals calls: two levels on each side plus P, B and T, with B and T already
    ''' ordered.
    ''' </summary>
    Protected Sub FloorPivotLevels(ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByRef fR1 As Single, ByRef fR2 As Single, ByRef fS1 As Single, ByRef fS2 As Single, ByRef fP As Single, ByRef fB As Single, ByRef fT As Single)
        Dim fR3 As Single
        Dim fS3 As Single

        fP = (fHigh + fLow + fClose) / 3
        fB = (fHigh + fLow) / 2 'Bottom Central Pivot
        fT = (fP - fB) + fP 'Top Central Pivot

        If fB > fT Then
            Dim fTemp As Single = fT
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
End Class
