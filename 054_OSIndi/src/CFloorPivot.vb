' Draws floor-trader pivot lines on a time-based chart. Each session's pivot, top, bottom, four
' resistance and four support prices come from the previous session's highest high, lowest low and
' final close. Plot and GetEntryFilterData both walk the data session by session: FindSessionOpen
' and FindSessionEnd bound the current session, GetRange reads the previous one, and
' FloorPivotLevels turns that range into prices. The field mnPrevOpenBar carries the previous
' session's first bar from one pass to the next, so it must be reset to -1 before a walk and
' updated only after GetRange has run. As a result, the first session a walk reaches gets no
' levels.
Imports System
Imports System.Math
Imports System.Runtime.InteropServices
Imports EldeLin
Imports OSUtility


Public Class CFloorPivot
    Inherits CIndicatorBase

    ''' <summary>
    ''' Registers one price-based indicator with eleven output lines and two integer parameters. The
    ''' order of the names and colors here fixes the indexes Plot passes to manLineColor, LineStyle
    ''' and LineWidth: 0-3 resistance, 4-7 support, 8 pivot, 9 bottom, 10 top.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypePriceBased)
        Call InitializeDescription("Floor Pivot", "FLOOR_PIV", "Floor trader pivot, resistance and support levels of the previous session")
        Call InitializeDisplaySettings(11, New String() {"R1", "R2", "R3", "R4", "S1", "S2", "S3", "S4", "Pivot", "Bottom", "Top"}, New Color() {Color.Red, Color.Red, Color.Red, Color.Red, Color.Green, Color.Green, Color.Green, Color.Green, Color.Blue, Color.Gray, Color.Gray})
        ' "Show Level" defaults to 6, which is enuFloorPivotLevel.AllLevels. "Lagging" defaults to
        ' 0, and only -1 changes Plot's behaviour.
        Call InitializeParameters(2, New String() {"Show Level", "Lagging"}, New enuParamType() {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger}, New Single() {6, 0})
        ' Show Level spans -5 to 6 and Lagging spans -1 to 0; optimization below steps each by 1
        ' over the same ranges.
        Call InitializeParameterDisplaySettings(New Single() {-5, -1}, New Single() {6, 0})
        Call InitializeOptimization(New Single() {-5, -1}, New Single() {6, 0}, New Single() {1, 1}, New Boolean() {False, False})
    End Sub

    ''' <summary>
    ''' First bar of the session before the one being processed, or -1 when none is known; GetRange
    ''' refuses to compute a range while it is negative.
    ''' </summary>
    Protected mnPrevOpenBar As Integer

    ''' <summary>
    ''' Values of the "Show Level" parameter: positive values pick resistance lines, negative values
    ''' support lines, 0 and ±1 the pivot, top and bottom, and 6 selects every line.
    ''' </summary>
    Protected Enum enuFloorPivotLevel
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
    ''' Accepts the parameters when "Show Level" lies between -5 and 6 inclusive; the "Lagging"
    ''' value is not range-checked here.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) _
            As Boolean

        Dim sStack As String = String.Empty

        Try
            ' Numeric Validation
            If mafParamValue(0) < -5 Or mafParamValue(0) > 6 Then
                ' Any value outside -5..6, for example 7 or -6, fails with this text.
                sErrorDescription = "'Show Level' Field must be in:" & vbCrLf & _
                        vbTab & "(0=Center Pivot, -1=Bottom Pivot, 1=Top Pivot" & vbCrLf & _
                        vbTab & " 2=Resist1, 3=Resist2, 4=Resist3, 5=Resist4" & vbCrLf & _
                        vbTab & "-2=Support1, -3=Support2, -4=Support3, -5=Support4)"
                Return False
            End If

            ' Success also depends on what the caller passed in: a non-empty sErrorDescription
            ' makes this return False even when the value is in range.
            Return (sErrorDescription Is Nothing OrElse sErrorDescription = "")
        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStack)
            ' Runs only when FilterNativeException accepts the exception; the managed stack trace
            ' and sStack are logged together, and the function then ends returning the Boolean
            ' default False.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
        End Try
    End Function

    ''' <summary>
    ''' Draws each session's selected levels as horizontal lines from the middle of its first bar to
    ''' the right edge of its last bar.
    ''' </summary>
    Public Overrides Sub Plot(ByVal oDP As EldeLin.CNSDPBase, _
                              ByVal oIndicators As EldeLin.CIndicatorLibBase, _
                              ByVal oPlot As EldeLin.CSystemPlotExBase, _
                              ByVal oSignals As EldeLin.CVoteLineBase)

        Dim sStack As String = String.Empty

        Try
            ' CheckFloorLevel compares against this converted value, so a number matching no enum
            ' member draws nothing.
            Dim nCurrLevel As enuFloorPivotLevel = CType(ParameterValue(0), enuFloorPivotLevel)

            Dim nOpenBar As Integer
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

            ' Session boundaries come from trade-period dates, so periods that are not time-based
            ' draw nothing.
            If Not oDP.Period.TimeBased Then Exit Sub

            ' Reset on every call because the field keeps its value from the previous walk.
            mnPrevOpenBar = -1

            ' Lagging = -1: FindLastOpen clamps NumRec to the last record, so nLastOpenBar is the
            ' first bar of the final session. Asking again from the bar before it gives the first
            ' bar of the session before, which becomes the range source. The loop then starts at
            ' the final session.
            If ParameterValue(1) = -1 Then
                Dim nLastOpenBar As Integer = FindLastOpen(oDP, oDP.NumRec)
                mnPrevOpenBar = FindLastOpen(oDP, nLastOpenBar - 1)
                nOpenBar = nLastOpenBar
            Else
                ' Otherwise the walk begins at the first session boundary after bar 0. Because
                ' mnPrevOpenBar is still -1, that session draws nothing and only serves as the
                ' range source for the next one.
                nOpenBar = FindSessionOpen(oDP, 0)
            End If

            Do
                ' Last bar of the current session, or the last record when no later session open
                ' exists.
                nEndBar = FindSessionEnd(oDP, nOpenBar)
                ' The range covers bars mnPrevOpenBar through nOpenBar - 1; a False result skips
                ' drawing for this session, but the walk still advances.
                If GetRange(oDP, nOpenBar, fHigh, fLow, fClose) Then
                    FloorPivotLevels( _
                            fHigh, _
                            fLow, _
                            fClose, _
                            fR1, _
                            fR2, _
                            fR3, _
                            fR4, _
                            fS1, _
                            fS2, _
                            fS3, _
                            fS4, _
                            fP, _
                            fB, _
                            fT)

                    ' Each block draws one level when it is the selected one or when all levels
                    ' are selected; the style index matches the constructor's name order.
                    If CheckFloorLevel(nCurrLevel, enuFloorPivotLevel.ResistLevel1) Then
                        oPlot.PlotPriceLineEx(nOpenBar, fR1, enuBarPos.enuBarPosMiddle, nEndBar, fR1, enuBarPos.enuBarPosRight, manLineColor(0), LineStyle(0), LineWidth(0))
                    End If

                    If CheckFloorLevel(nCurrLevel, enuFloorPivotLevel.ResistLevel2) Then
                        oPlot.PlotPriceLineEx(nOpenBar, fR2, enuBarPos.enuBarPosMiddle, nEndBar, fR2, enuBarPos.enuBarPosRight, manLineColor(1), LineStyle(1), LineWidth(1))
                    End If

                    If CheckFloorLevel(nCurrLevel, enuFloorPivotLevel.ResistLevel3) Then
                        oPlot.PlotPriceLineEx(nOpenBar, fR3, enuBarPos.enuBarPosMiddle, nEndBar, fR3, enuBarPos.enuBarPosRight, manLineColor(2), LineStyle(2), LineWidth(2))
                    End If

                    If CheckFloorLevel(nCurrLevel, enuFloorPivotLevel.ResistLevel4) Then
                        oPlot.PlotPriceLineEx(nOpenBar, fR4, enuBarPos.enuBarPosMiddle, nEndBar, fR4, enuBarPos.enuBarPosRight, manLineColor(3), LineStyle(3), LineWidth(3))
                    End If

                    If CheckFloorLevel(nCurrLevel, enuFloorPivotLevel.SupportLevel1) Then
                        oPlot.PlotPriceLineEx(nOpenBar, fS1, enuBarPos.enuBarPosMiddle, nEndBar, fS1, enuBarPos.enuBarPosRight, manLineColor(4), LineStyle(4), LineWidth(4))
                    End If

                    If CheckFloorLevel(nCurrLevel, enuFloorPivotLevel.SupportLevel2) Then
                        oPlot.PlotPriceLineEx(nOpenBar, fS2, enuBarPos.enuBarPosMiddle, nEndBar, fS2, enuBarPos.enuBarPosRight, manLineColor(5), LineStyle(5), LineWidth(5))
                    End If

                    If CheckFloorLevel(nCurrLevel, enuFloorPivotLevel.SupportLevel3) Then
                        oPlot.PlotPriceLineEx(nOpenBar, fS3, enuBarPos.enuBarPosMiddle, nEndBar, fS3, enuBarPos.enuBarPosRight, manLineColor(6), LineStyle(6), LineWidth(6))
                    End If

                    If CheckFloorLevel(nCurrLevel, enuFloorPivotLevel.SupportLevel4) Then
                        oPlot.PlotPriceLineEx(nOpenBar, fS4, enuBarPos.enuBarPosMiddle, nEndBar, fS4, enuBarPos.enuBarPosRight, manLineColor(7), LineStyle(7), LineWidth(7))
                    End If

                    If CheckFloorLevel(nCurrLevel, enuFloorPivotLevel.CenterPivot) Then
                        oPlot.PlotPriceLineEx(nOpenBar, fP, enuBarPos.enuBarPosMiddle, nEndBar, fP, enuBarPos.enuBarPosRight, manLineColor(8), LineStyle(8), LineWidth(8))
                    End If

                    If CheckFloorLevel(nCurrLevel, enuFloorPivotLevel.BottomPivot) Then
                        oPlot.PlotPriceLineEx(nOpenBar, fB, enuBarPos.enuBarPosMiddle, nEndBar, fB, enuBarPos.enuBarPosRight, manLineColor(9), LineStyle(9), LineWidth(9))
                    End If

                    If CheckFloorLevel(nCurrLevel, enuFloorPivotLevel.TopPivot) Then
                        oPlot.PlotPriceLineEx(nOpenBar, fT, enuBarPos.enuBarPosMiddle, nEndBar, fT, enuBarPos.enuBarPosRight, manLineColor(10), LineStyle(10), LineWidth(10))
                    End If
                End If

                ' Updated after GetRange so the session just drawn becomes the previous session of
                ' the next pass. Setting it before GetRange would give GetRange an empty range,
                ' and nothing would be drawn.
                mnPrevOpenBar = nOpenBar
                ' The next session starts right after this one's last bar; once that passes the
                ' last record the loop ends.
                nOpenBar = nEndBar + 1

            Loop While nOpenBar < oDP.NumRec

        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
        End Try

    End Sub

    ''' <summary>
    ''' Fills one value per bar with the price of the selected level for that bar's session and
    ''' gives the same data to the long and short sides. Returns False for periods that are not
    ''' time-based.
    ''' </summary>
    Public Overrides Function GetEntryFilterData(ByVal oDP As EldeLin.CNSDPBase, _
                    ByVal oIndicators As EldeLin.CIndicatorLibBase, _
                    ByRef afLongIndicator() As Single, _
                    ByRef afShortIndicator() As Single, _
                    ByRef bSeperateArrays As Boolean) As Boolean

        Dim sStack As String = String.Empty

        Try

            ' Lagging is not read here, so the whole history is always walked.
            Dim nCurrLevel As enuFloorPivotLevel = CType(ParameterValue(0), enuFloorPivotLevel)

            Dim nBar As Integer
            Dim nOpenBar As Integer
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

            Dim fLevelPrice As Single

            If Not oDP.Period.TimeBased Then
                GetEntryFilterData = False
                Exit Function
            End If

            ' Both output arrays receive identical values, so a single array is signalled.
            bSeperateArrays = False
            ' One slot per record; bars not covered by a session with a computed range keep the
            ' zero that ReDim gives them.
            ReDim afLongIndicator(oDP.NumRec - 1)
            ReDim afShortIndicator(oDP.NumRec - 1)

            mnPrevOpenBar = -1

            ' Same walk as Plot: the first session found only seeds mnPrevOpenBar.
            nOpenBar = FindSessionOpen(oDP, 0)

            Do
                nEndBar = FindSessionEnd(oDP, nOpenBar)
                If GetRange(oDP, nOpenBar, _
                            fHigh, _
                            fLow, _
                            fClose) Then
                    FloorPivotLevels( _
                            fHigh, _
                            fLow, _
                            fClose, _
                            fR1, _
                            fR2, _
                            fR3, _
                            fR4, _
                            fS1, _
                            fS2, _
                            fS3, _
                            fS4, _
                            fP, _
                            fB, _
                            fT)

                    ' Every bar of the session, first to last inclusive, gets the same price.
                    For nBar = nOpenBar To nEndBar
                        Select Case nCurrLevel

                            ' A filter needs a single value, so "all levels" falls back to the
                            ' central pivot, as does any value outside the enum.
                            Case enuFloorPivotLevel.AllLevels
                                fLevelPrice = fP

                            Case enuFloorPivotLevel.CenterPivot
                                fLevelPrice = fP

                            Case enuFloorPivotLevel.BottomPivot
                                fLevelPrice = fB

                            Case enuFloorPivotLevel.TopPivot
                                fLevelPrice = fT

                            Case enuFloorPivotLevel.ResistLevel1
                                fLevelPrice = fR1

                            Case enuFloorPivotLevel.ResistLevel2
                                fLevelPrice = fR2

                            Case enuFloorPivotLevel.ResistLevel3
                                fLevelPrice = fR3

                            Case enuFloorPivotLevel.ResistLevel4
                                fLevelPrice = fR4

                            Case enuFloorPivotLevel.SupportLevel1
                                fLevelPrice = fS1

                            Case enuFloorPivotLevel.SupportLevel2
                                fLevelPrice = fS2

                            Case enuFloorPivotLevel.SupportLevel3
                                fLevelPrice = fS3

                            Case enuFloorPivotLevel.SupportLevel4
                                fLevelPrice = fS4

                            Case Else
                                fLevelPrice = fP
                        End Select

                        afShortIndicator(nBar) = fLevelPrice
                        afLongIndicator(nBar) = fLevelPrice
                    Next
                End If

                ' Same ordering rule as in Plot: the field is updated only after GetRange has read
                ' the previous session.
                mnPrevOpenBar = nOpenBar
                nOpenBar = nEndBar + 1

            Loop While nOpenBar < oDP.NumRec

            GetEntryFilterData = True

        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStack)
            ' On a logged exception the function falls through and returns False.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
        End Try

    End Function

    ''' <summary>
    ''' True when the selection is AllLevels or equals the level being tested; for example,
    ''' selection 2 matches only ResistLevel1.
    ''' </summary>
    Protected Function CheckFloorLevel( _
                    ByVal nCurrLevel As enuFloorPivotLevel, _
                    ByVal nCheckLevel As enuFloorPivotLevel) _
            As Boolean

        Return (nCurrLevel = enuFloorPivotLevel.AllLevels OrElse _
                nCurrLevel = nCheckLevel)
    End Function

    ''' <summary>
    ''' Always False; the Try around the constant return only routes an exception, should one occur,
    ''' into LogError.
    ''' </summary>
    Public Overrides ReadOnly Property SupportsTimeframe() As Boolean
        Get
            Dim sStack As String = String.Empty

            Try
                Return False
            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property SupportsMarketVision() As Boolean
        Get
            Dim sStack As String = String.Empty

            Try
                Return False
            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property SupportsHeatmap() As Boolean
        Get
            Dim sStack As String = String.Empty

            Try
                Return False
            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Returns the first bar of the session that follows the one containing nStartRec, or 0 when no
    ''' later bar exists; FindSessionEnd relies on that 0.
    ''' </summary>
    Protected Function FindSessionOpen( _
                    ByVal oDP As EldeLin.CNSDPBase, _
                    ByVal nStartRec As Integer) _
            As Integer

        Dim dtSessionDateTimeClose As Date
        Dim dtNextSessionDateTimeClose As Date

        Dim nOpenBar As Integer

        ' With at most one record there is no next session.
        If oDP.NumRec <= 1 Then Return 0

        ' Negative starts clamp to 0; starts past the end return the last index without a date
        ' search.
        If nStartRec < 0 Then
            nStartRec = 0

        ElseIf nStartRec >= oDP.NumRec Then
            Return oDP.NumRec - 1
        End If

        ' Works out the close of the start bar's session. Daily bars use the trade period's close
        ' time, and periodicities not listed keep the bar's own timestamp.
        dtSessionDateTimeClose = oDP.Date(nStartRec)
        Select Case (oDP.Periodicity)
            Case enuPeriodicity.enuPeriodDaily
                dtSessionDateTimeClose = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).MakeCloseDate(dtSessionDateTimeClose)

            ' Monthly: the last second of the bar's month. A bar on day 17 steps back 16 days to
            ' day 1, forward one month, then back one second.
            Case enuPeriodicity.enuPeriodMonthly
                dtSessionDateTimeClose = dtSessionDateTimeClose.Date
                dtSessionDateTimeClose = dtSessionDateTimeClose.AddDays(-(dtSessionDateTimeClose.Day - 1))
                dtSessionDateTimeClose = dtSessionDateTimeClose.AddMonths(1)
                dtSessionDateTimeClose = dtSessionDateTimeClose.AddSeconds(-1)

            ' Yearly: the same steps applied to the day of the year, giving the last second of the
            ' year.
            Case enuPeriodicity.enuPeriodYearly
                dtSessionDateTimeClose = dtSessionDateTimeClose.Date
                dtSessionDateTimeClose = dtSessionDateTimeClose.AddDays(-(dtSessionDateTimeClose.DayOfYear - 1))
                dtSessionDateTimeClose = dtSessionDateTimeClose.AddYears(1)
                dtSessionDateTimeClose = dtSessionDateTimeClose.AddSeconds(-1)
        End Select

        ' The trade period gives the next trading date after that close, and the record
        ' FindRecordByDate returns for it is checked below.
        dtNextSessionDateTimeClose = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).NextTradeDate(dtSessionDateTimeClose)
        nOpenBar = oDP.FindRecordByDate(dtNextSessionDateTimeClose)
        ' A record dated before the target still belongs to the current session, so the open is
        ' the bar after it. If that record is already the last one, no later session exists and 0
        ' is returned.
        If oDP.Date(nOpenBar) < dtNextSessionDateTimeClose Then
            If nOpenBar = (oDP.NumRec - 1) Then
                nOpenBar = 0
            Else
                nOpenBar += 1
            End If
        End If

        Return nOpenBar

    End Function

    ''' <summary>
    ''' Returns the first bar of the session that contains nStartRec, working backward rather than
    ''' forward like FindSessionOpen.
    ''' </summary>
    Protected Function FindLastOpen( _
                    ByVal oDP As EldeLin.CNSDPBase, _
                    ByVal nStartRec As Integer) _
            As Integer

        Dim dtSessionDateTimeClose As Date
        Dim dtPrevSessionDateTimeClose As Date

        Dim nOpenBar As Integer

        ' With one record, or a start at or before bar 0, the answer is bar 0. Starts past the end
        ' are clamped to the last record, which is why Plot can pass NumRec.
        If oDP.NumRec <= 1 Then Return 0

        If nStartRec <= 0 Then
            Return 0

        ElseIf nStartRec > (oDP.NumRec - 1) Then
            nStartRec = oDP.NumRec - 1
        End If

        dtSessionDateTimeClose = oDP.Date(nStartRec)
        ' Monthly and yearly bars move back to day 1 of their month or year, keeping the time of
        ' day; other bars keep their date. MakeOpenDate then gives the session's open time.
        Select Case (oDP.Periodicity)
            Case enuPeriodicity.enuPeriodDaily

            Case enuPeriodicity.enuPeriodMonthly
                dtSessionDateTimeClose = dtSessionDateTimeClose.AddDays(-(dtSessionDateTimeClose.Day - 1))

            Case enuPeriodicity.enuPeriodYearly
                dtSessionDateTimeClose = dtSessionDateTimeClose.AddDays(-(dtSessionDateTimeClose.DayOfYear - 1))
        End Select

        dtSessionDateTimeClose = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).MakeOpenDate(dtSessionDateTimeClose)
        dtPrevSessionDateTimeClose = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).PrevTradeDate(dtSessionDateTimeClose)
        nOpenBar = oDP.FindRecordByDate(dtSessionDateTimeClose)
        ' A negative index or a record dated before the open time means the open is the following
        ' bar; for example, -1 becomes 0.
        If nOpenBar < 0 OrElse _
           dtSessionDateTimeClose > oDP.Date(nOpenBar) Then
            nOpenBar += 1
        End If

        Return nOpenBar

    End Function

    ''' <summary>
    ''' Last bar of the session starting at nStartRec, one before the next session's open. A 0 from
    ''' FindSessionOpen means there is no later session, so the session runs to the last record.
    ''' </summary>
    Protected Function FindSessionEnd( _
                    ByVal oDP As EldeLin.CNSDPBase, _
                    ByVal nStartRec As Integer) _
            As Integer

        Dim nEndBar As Integer

        nEndBar = FindSessionOpen(oDP, nStartRec)

        If nEndBar = 0 Then
            nEndBar = oDP.NumRec - 1
        Else
            nEndBar -= 1
        End If

        Return nEndBar

    End Function

    ''' <summary>
    ''' Gives the highest high and lowest low of bars mnPrevOpenBar through nStartBar - 1, plus the
    ''' close of nStartBar - 1. Returns False when there is no bar before nStartBar or no previous
    ''' open is recorded.
    ''' </summary>
    Protected Function GetRange( _
                    ByVal oDP As EldeLin.CNSDPBase, _
                    ByVal nStartBar As Integer, _
                    ByRef fHighestHigh As Single, _
                    ByRef fLowestLow As Single, _
                    ByRef fClose As Single) _
            As Boolean

        Dim afHighData() As Single
        Dim afLowData() As Single

        ' Step back to the previous session's last bar.
        nStartBar -= 1

        If nStartBar < 0 Then
            Return False

        ElseIf mnPrevOpenBar < 0 Then
            Return False
        End If

        ' The close used is that of the last bar before the current session opens.
        fClose = oDP.Close(nStartBar)

        ' An upper bound of nStartBar - mnPrevOpenBar gives one slot per bar, inclusive: a
        ' previous open of 10 and a current open of 20 give bars 10 to 19, ten values. If
        ' mnPrevOpenBar equals the current open, the bound is -1, the arrays are empty, and the
        ' length checks below return False.
        ReDim afHighData((nStartBar - mnPrevOpenBar))
        ReDim afLowData((nStartBar - mnPrevOpenBar))

        ' Works on copies because Array.Sort below reorders in place.
        Array.Copy(oDP.ArrHigh(), mnPrevOpenBar, afHighData, 0, afHighData.Length)
        Array.Copy(oDP.ArrLow(), mnPrevOpenBar, afLowData, 0, afLowData.Length)

        ' After an ascending sort, the last high is the maximum and the first low is the minimum.
        Array.Sort(afHighData)
        Array.Sort(afLowData)

        If afHighData Is Nothing OrElse afHighData.Length = 0 Then
            Return False

        ElseIf afLowData Is Nothing OrElse afLowData.Length = 0 Then
            Return False
        End If

        fHighestHigh = afHighData(afHighData.Length - 1)
        fLowestLow = afLowData(0)
        Return True
    End Function

    ''' <summary>
    ''' Computes all eleven levels from one high, low and close; this is the form Plot and
    ''' GetEntryFilterData call. For example, H 110, L 90, C 106 gives P 102, B 100, T 104, R1 114,
    ''' S1 94, R2 122, S2 82, R3 134, S3 74, R4 142, S4 62.
    ''' </summary>
    Protected Sub FloorPivotLevels( _
                    ByVal fHigh As Single, _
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

        Dim fTmp As Single

        ' P is the average of high, low and close, B is the midpoint of the range, and T mirrors B
        ' around P (2P - B).
        fP = (fHigh + fLow + fClose) / 3
        fB = (fHigh + fLow) / 2
        fT = fP - fB + fP

        ' When the close is low enough that P falls below B, T comes out below B, so the two are
        ' swapped to keep B <= T. For example, H 110, L 90, C 91 gives P 97, B 100, T 94, stored
        ' as B 94 and T 100.
        If fB > fT Then
            fTmp = fT
            fT = fB
            fB = fTmp
        End If

        ' R1 and S1 reflect the low and high across P; their spread R1 - S1 equals H - L.
        fR1 = (2 * fP) - fLow
        fS1 = (2 * fP) - fHigh

        ' R2 and S2 sit one full range (H - L) above and below P.
        fR2 = fP - fS1 + fR1
        fS2 = fP - (fR1 - fS1)

        ' R3 = H + 2(P - L) and S3 = L - 2(H - P) reach beyond the extremes by twice P's distance
        ' from the opposite extreme.
        fR3 = (2 * (fP - fLow)) + fHigh
        fS3 = fLow - (2 * (fHigh - fP))

        ' R4 adds R2 - R1 (which is H - P) to R3, and S4 subtracts S1 - S2 (which is P - L) from
        ' S3.
        fR4 = fR2 - fR1 + fR3
        fS4 = fS3 - (fS1 - fS2)
    End Sub

    ''' <summary>
    ''' Same arithmetic, but only R1-R3 and S1-S3 reach the caller; the pivot, top, bottom, R4 and
    ''' S4 are locals here.
    ''' </summary>
    Protected Sub FloorPivotLevels( _
                    ByVal fHigh As Single, _
                    ByVal fLow As Single, _
                    ByVal fClose As Single, _
                    ByRef fR1 As Single, _
                    ByRef fR2 As Single, _
                    ByRef fR3 As Single, _
                    ByRef fS1 As Single, _
                    ByRef fS2 As Single, _
                    ByRef fS3 As Single)

        Dim fTmp As Single
        Dim fP As Single
        Dim fB As Single
        Dim fT As Single

        Dim fR4 As Single
        Dim fS4 As Single

        fP = (fHigh + fLow + fClose) / 3
        fB = (fHigh + fLow) / 2
        fT = fP - fB + fP

        If fB > fT Then
            fTmp = fT
            fT = fB
            fB = fTmp
        End If

        fR1 = (2 * fP) - fLow
        fS1 = (2 * fP) - fHigh

        fR2 = fP - fS1 + fR1
        fS2 = fP - (fR1 - fS1)

        fR3 = (2 * (fP - fLow)) + fHigh
        fS3 = fLow - (2 * (fHigh - fP))

        fR4 = fR2 - fR1 + fR3
        fS4 = fS3 - (fS1 - fS2)
    End Sub

    ''' <summary>
    ''' Same arithmetic returning the four resistance and four support levels; the pivot, top and
    ''' bottom stay local.
    ''' </summary>
    Protected Sub FloorPivotLevels( _
                    ByVal fHigh As Single, _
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

        Dim fTmp As Single
        Dim fP As Single
        Dim fB As Single
        Dim fT As Single

        fP = (fHigh + fLow + fClose) / 3
        fB = (fHigh + fLow) / 2
        fT = fP - fB + fP

        If fB > fT Then
            fTmp = fT
            fT = fB
            fB = fTmp
        End If

        fR1 = (2 * fP) - fLow
        fS1 = (2 * fP) - fHigh

        fR2 = fP - fS1 + fR1
        fS2 = fP - (fR1 - fS1)

        fR3 = (2 * (fP - fLow)) + fHigh
        fS3 = fLow - (2 * (fHigh - fP))

        fR4 = fR2 - fR1 + fR3
        fS4 = fS3 - (fS1 - fS2)
    End Sub

    ''' <summary>
    ''' Same arithmetic returning R1, R2, S1, S2 and the pivot, bottom and top; R3, R4, S3 and S4
    ''' are computed into locals only.
    ''' </summary>
    Protected Sub FloorPivotLevels( _
                    ByVal fHigh As Single, _
                    ByVal fLow As Single, _
                    ByVal fClose As Single, _
                    ByRef fR1 As Single, _
                    ByRef fR2 As Single, _
                    ByRef fS1 As Single, _
                    ByRef fS2 As Single, _
                    ByRef fP As Single, _
                    ByRef fB As Single, _
                    ByRef fT As Single)

        Dim fTmp As Single

        fP = (fHigh + fLow + fClose) / 3
        fB = (fHigh + fLow) / 2
        fT = fP - fB + fP

        If fB > fT Then
            fTmp = fT
            fT = fB
            fB = fTmp
        End If

        fR1 = (2 * fP) - fLow
        fS1 = (2 * fP) - fHigh

        fR2 = fP - fS1 + fR1
        fS2 = fP - (fR1 - fS1)

        Dim fR3 As Single = (2 * (fP - fLow)) + fHigh
        Dim fS3 As Single = fLow - (2 * (fHigh - fP))

        Dim fR4 As Single = fR2 - fR1 + fR3
        Dim fS4 As Single = fS3 - (fS1 - fS2)
    End Sub

End Class
