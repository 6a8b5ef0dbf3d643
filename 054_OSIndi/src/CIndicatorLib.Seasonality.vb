' Computes seasonal patterns from closing prices. Per-bar percentage changes are averaged by their
' position within a calendar year or within floating segments, optionally net of a reference
' series, and the resulting profile is spread back over the data records. SeasonalityPerDay builds
' one averaged value per trading-day slot of a year, and Seasonality replays those slots over
' every year after the first. Seasonality2 instead calls BuildSeasonalitySegments, which cuts the
' data into segments and gets each segment's per-record changes from SeasonalityPerDay2;
' AverageSeasonalitySegments then averages earlier segments and the result is written over later
' ones. Every public entry returns False on unusable input and logs exceptions that pass the
' native-exception filter.
Imports System.Windows.Forms
Imports EldeLin
Imports EldeLin.modGlobals
Imports EldeLin.modIndicators
Imports EldeLin.modOTError
Imports EldeLin.modSymbols
Imports EldeLin.modTradePeriods
Imports OSUtility.modFormats
Imports OSUtility.modUtility.enuDateInterval
Imports EldeLin.modSettings
Imports EldeLin.modADF

Partial Public Class CIndicatorLib
    Inherits EldeLin.CIndicatorLibBase

#Region "OSIndicators Indicators"

#Region "Cycles"

    ' ***********************************************************************************************************
    ' PUBLIC FUNCTION: SeasonalityPerDay
    '
    ' Parameters:
    ' afSeasonalityPerDay -       Seasonality result values
    '
    ' Return Value: Returns true if successfull, false otherwise.
    ' ***********************************************************************************************************
    Public Function SeasonalityPerDay(ByVal oDP As EldeLin.CNSDPBase, ByVal nStartYear As Integer, ByVal nEndYear As Integer, ByRef afSeasonalityPerDay() As Single) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            Dim afData() As Single
            ' bCumul is fixed to False, so the slots below hold arithmetic means; the True
            ' branches would compound into a geometric mean instead.
            Dim bCumul As Boolean = False
            ' At least two records are needed, because the first record has no previous close to
            ' measure a change from.
            If oDP.NumRec <= 1 Then
                SeasonalityPerDay = False
                Exit Function
            End If
            ' Only daily bars with compression 1 are accepted, so each record is one trading day
            ' and slot k of a year means the k-th trading day.
            If (oDP.Periodicity <> enuPeriodicity.enuPeriodDaily Or oDP.Compression <> 1) Then
                SeasonalityPerDay = False
                Exit Function
            End If
            ' afData receives the one-bar rate of change of the closes, which the arithmetic below
            ' treats as a percentage (divided by 100).
            If indPriceRateOfChange(0, oDP.NumRec, oDP.ArrClose, 1, afData) = False Then
                SeasonalityPerDay = False
                Exit Function
            End If

            CleanData(afData, False)
            Dim arrRecPerDay() As Single
            Dim arrDPDates() As Date
            Dim nStartRec As Integer
            Dim nEndRec As Integer
            Dim n As Integer
            Dim nDistinctDays As Integer
            ' The requested years are clamped to the years the data covers; a range lying wholly
            ' outside the data leaves start after end and the function fails.
            If nStartYear < oDP.Date(0).Year Then nStartYear = oDP.Date(0).Year
            If nEndYear > oDP.Date(oDP.NumRec - 1).Year Then nEndYear = oDP.Date(oDP.NumRec - 1).Year
            If nStartYear > nEndYear Then
                SeasonalityPerDay = False
                Exit Function
            End If

            'Number of distinct days that we model
            nDistinctDays = oDP.TradePeriodPC.ConvertDateToTBO(New Date(Now.Year + 1, 1, 1)) - oDP.TradePeriodPC.ConvertDateToTBO(New Date(Now.Year, 1, 1))

            ' nDistinctDays, above, is the difference in ConvertDateToTBO values between January 1
            ' of next year and of this year in the data's trade period; both arrays get one slot
            ' per such step.
            ReDim afSeasonalityPerDay(nDistinctDays - 1)
            ReDim arrRecPerDay(nDistinctDays - 1)

            ' The first record has no earlier close, so its change is forced to zero.
            afData(0) = 0
            arrDPDates = oDP.ArrDate
            For n = nStartYear To nEndYear
                ' BinarySearch returns the complement of the next larger index when the date is
                ' absent, so Not gives the first record on or after January 1 of year n.
                nStartRec = Array.BinarySearch(arrDPDates, New Date(n, 1, 1))
                If nStartRec < 0 Then nStartRec = Not nStartRec
                ' A year whose first record is index 0 is skipped, so the opening year contributes
                ' nothing when it begins at the first record.
                If nStartRec > 0 Then
                    ' The end search looks for the last instant of that year; when absent, (Not x)
                    ' - 1 is the last record before it, e.g. an insertion point of 260 gives
                    ' record 259.
                    nEndRec = Array.BinarySearch(arrDPDates, New Date(arrDPDates(nStartRec).Year, 12, 31, 23, 59, 59))
                    If nEndRec < 0 Then nEndRec = (Not nEndRec) - 1
                    If nEndRec >= oDP.NumRec Then nEndRec = oDP.NumRec - 1

                    For i As Integer = nStartRec To nEndRec
                        ' Records equal to FLT_FLOOR count as zero change and still add to that
                        ' slot's record count.
                        If (afData(i) = FLT_FLOOR) Then
                            afData(i) = 0
                        End If
                        ' i - nStartRec is the trading-day position within the year, so the k-th
                        ' trading day of every year accumulates into slot k; positions at or
                        ' beyond nDistinctDays are dropped.
                        If i - nStartRec < nDistinctDays Then
                            If bCumul Then
                                If afSeasonalityPerDay(i - nStartRec) = 0 Then afSeasonalityPerDay(i - nStartRec) = 1
                                afSeasonalityPerDay(i - nStartRec) *= (1 + afData(i) / 100)
                            Else
                                afSeasonalityPerDay(i - nStartRec) += afData(i)
                            End If
                            arrRecPerDay(i - nStartRec) += 1
                        End If
                    Next
                End If

            Next
            'set averages
            For n = 0 To nDistinctDays - 1
                ' Example: slot 5 summing 0.6 over 3 years becomes 0.2; slots that received no
                ' records are set to 0.
                If arrRecPerDay(n) > 0 Then
                    If bCumul Then
                        ' Geometric mean of the compounded factors: factors 1.02 and 1.0 over 2
                        ' years give 100 * (sqrt(1.02) - 1), about 0.995.
                        afSeasonalityPerDay(n) = 100 * (CSng(afSeasonalityPerDay(n) ^ (1 / arrRecPerDay(n))) - 1)
                    Else
                        afSeasonalityPerDay(n) /= arrRecPerDay(n)
                    End If
                Else
                    afSeasonalityPerDay(n) = 0
                End If
            Next
            SeasonalityPerDay = True
            Exit Function
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            ' After a filtered exception is logged, the function returns its default value, False.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Runs the full Seasonality with no reference series, so values are the symbol's own rather
    ''' than relative to another series.
    ''' </summary>
    Public Function Seasonality(ByVal oDP As EldeLin.CNSDPBase, ByVal nStartYear As Integer, ByVal nEndYear As Integer, ByVal bResetEachYear As Boolean, ByVal bCumul As Boolean, ByRef afSeasonality() As Single) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            'Call Seasonality with oDPReference = Nothing
            Seasonality = Seasonality(oDP, Nothing, nStartYear, nEndYear, bResetEachYear, bCumul, afSeasonality)
            Exit Function
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Maps the per-day slots back onto every record: for each year after the first, the k-th
    ''' record of the year takes slot k, either directly or compounded through the year.
    ''' </summary>
    Public Function Seasonality(ByVal oDP As EldeLin.CNSDPBase, ByVal oDPReference As EldeLin.CNSDPBase, ByVal nStartYear As Integer, ByVal nEndYear As Integer, ByVal bResetEachYear As Boolean, ByVal bCumul As Boolean, ByRef afSeasonality() As Single) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try

            Dim fValue As Single
            Dim arrDPDates() As Date
            Dim nStartRec As Integer
            Dim nEndRec As Integer
            Dim n As Integer
            Dim fPrice As Single
            Dim afSeasonalityPerDay() As Single

            ' Sized before the record check, so the ByRef array holds NumRec zeros even on early
            ' failure; records not written below stay 0.
            ReDim afSeasonality(oDP.NumRec - 1)

            If oDP.NumRec <= 1 Then
                Seasonality = False
                Exit Function
            End If

            ' Without a reference the slots are the symbol's own averages; with one, the overload
            ' taking oDPReference supplies them.
            If oDPReference Is Nothing Then
                If SeasonalityPerDay(oDP, nStartYear, nEndYear, afSeasonalityPerDay) = False Then
                    Seasonality = False
                    Exit Function
                End If
            Else
                If SeasonalityPerDay(oDP, oDPReference, nStartYear, nEndYear, afSeasonalityPerDay) = False Then
                    Seasonality = False
                    Exit Function
                End If
            End If


            arrDPDates = oDP.ArrDate
            ' fPrice starts at 1 and is reset per year only when bResetEachYear is True; otherwise
            ' compounding carries across years.
            fPrice = 1

            ' The loop starts one year after the first data year, so that year is never written.
            For n = arrDPDates(0).Year + 1 To arrDPDates(oDP.NumRec - 1).Year
                If bResetEachYear = True Then fPrice = 1
                nStartRec = Array.BinarySearch(arrDPDates, New Date(n, 1, 1))
                If nStartRec < 0 Then nStartRec = Not nStartRec
                nEndRec = Array.BinarySearch(arrDPDates, New Date(arrDPDates(nStartRec).Year, 12, 31, 23, 59, 59))
                If nEndRec < 0 Then nEndRec = (Not nEndRec) - 1

                If nEndRec >= oDP.NumRec Then nEndRec = oDP.NumRec - 1
                For i As Integer = nStartRec To nEndRec
                    ' Records past the last slot keep fValue from the previous record, since the
                    ' Else branch is empty.
                    If i - nStartRec < afSeasonalityPerDay.Length Then
                        If bCumul Then
                            ' Example: slots of 1 and 2 percent give fPrice 1.01 then 1.0302,
                            ' written as 1 and 3.02.
                            fPrice *= (1 + afSeasonalityPerDay(i - nStartRec) / 100)
                            fValue = 100 * (fPrice - 1)
                        Else
                            fValue = afSeasonalityPerDay(i - nStartRec)
                        End If
                    Else
                    End If
                    afSeasonality(i) = fValue
                Next
            Next
            Seasonality = True
            Exit Function
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Runs the full Seasonality2 with no reference series; bResetEachPeriod is passed into its
    ''' bResetEachYear parameter.
    ''' </summary>
    Public Function Seasonality2(ByVal oDP As EldeLin.CNSDPBase, ByVal nPeriod As enuSeasonalityFloatingPeriod, ByVal nAlignPeriod As enuPeriodicity, ByVal nAlignCompression As Short, ByVal nFloatingPeriodsSize As Integer, ByVal dStart As Date, ByVal dEnd As Date, ByVal bResetEachPeriod As Boolean, ByVal bCumul As Boolean, ByRef afSeasonality() As Single) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            Seasonality2 = Seasonality2(oDP, Nothing, nPeriod, nAlignPeriod, nAlignCompression, nFloatingPeriodsSize, dStart, dEnd, bResetEachPeriod, bCumul, afSeasonality)

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Builds segments of the floating period, then for each segment writes the average of earlier
    ''' segments onto that segment's records, so each segment shows a profile drawn only from
    ''' segments before it.
    ''' </summary>
    Public Function Seasonality2(ByVal oDP As EldeLin.CNSDPBase, ByVal oDPReference As EldeLin.CNSDPBase, ByVal nPeriod As enuSeasonalityFloatingPeriod, ByVal nAlignPeriod As enuPeriodicity, ByVal nAlignCompression As Short, ByVal nFloatingSize As Integer, ByVal dStart As Date, ByVal dEnd As Date, ByVal bResetEachYear As Boolean, ByVal bCumul As Boolean, ByRef afSeasonality() As Single) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            Dim colSeasonality As SortedList(Of Date, Single())
            Dim oAlignTP As EldeLin.INSTradePeriodPC

            ' Segments need time-based periods; NumRec < 0 is rejected here, and
            ' BuildSeasonalitySegments also rejects fewer than two records.
            If oDP.Period.TimeBased = False Then
                Seasonality2 = False
                Exit Function
            ElseIf oDP.NumRec < 0 Then
                Seasonality2 = False
                Exit Function
            End If

            Dim arrCycles() As Single
            Dim arrAvg() As Single
            Dim fTemp As Single
            Dim nStartIndex As Integer
            Dim nDPIndex As Integer

            ' Alignment applies only to weekly periods; otherwise oAlignTP stays Nothing and
            ' segment values are stored by record position rather than by weekday position.
            If nAlignPeriod = enuPeriodicity.enuPeriodWeekly Then
                oAlignTP = oDP.TradePeriod(nAlignPeriod, nAlignCompression)
            End If

            ' Segments are built with per-segment reset on and compounding off, so each holds raw
            ' per-record changes; a negative nFloatingSize makes the build stop at the first
            ' segment that runs past dEnd.
            If BuildSeasonalitySegments(oDP, oDPReference, nPeriod, oAlignTP, dStart, dEnd, True, False, nFloatingSize < 0, colSeasonality) = False Then
                Seasonality2 = False
                Exit Function
            End If


            '-2. Calculate cycles based on the selected options
            ReDim arrCycles(oDP.NumRec - 1)
            ' Fails when there are no segments or when a positive window is larger than the
            ' segment count, e.g. a window of 4 with only 3 segments.
            If colSeasonality.Count = 0 OrElse (nFloatingSize > 0 AndAlso colSeasonality.Count < nFloatingSize) Then
                Seasonality2 = False
                Exit Function
            ElseIf nFloatingSize < 0 Then
                'Calculate the average of all cycles and plot it only on the last cycle
                AverageSeasonalitySegments(colSeasonality, 0, colSeasonality.Count - 1, arrAvg)
                ' A negative nFloatingSize averages all segments and writes the result from the
                ' last segment's start record onward, cut off at the end of the data.
                nDPIndex = oDP.FindRecordByDate(colSeasonality.Keys(colSeasonality.Count - 1))
                If nDPIndex < 0 OrElse nDPIndex > oDP.NumRec - 1 Then
                    Seasonality2 = False
                    Exit Function
                End If
                For i As Integer = 0 To arrAvg.Length - 1
                    If nDPIndex + i >= arrCycles.Length Then
                        Exit For
                    End If
                    arrCycles(nDPIndex + i) = arrAvg(i)
                Next
                afSeasonality = arrCycles
                Seasonality2 = True
                Exit Function
            Else
                'Calculate the average of each cycle
                Dim nLast As Integer = colSeasonality.Count - 1
                ' Segment 0 never receives values, since no segment comes before it.
                For n As Integer = 1 To nLast
                    If nFloatingSize = 0 Then
                        nStartIndex = 0
                    Else
                        ' Window example: with nFloatingSize 3, n = 5 averages segments 2 to 4,
                        ' and n = 2 gives a start of -1 and is skipped; a size of 0 averages
                        ' segments 0 to n - 1.
                        nStartIndex = n - nFloatingSize
                        If nStartIndex < 0 Then Continue For
                    End If
                    AverageSeasonalitySegments(colSeasonality, nStartIndex, n - 1, arrAvg)

                    ' Segment keys are their start dates; a key with no matching record is
                    ' skipped.
                    nDPIndex = oDP.FindRecordByDate(colSeasonality.Keys(n))
                    If nDPIndex < 0 OrElse nDPIndex > oDP.NumRec - 1 Then
                        Continue For
                    End If
                    For i As Integer = 0 To arrAvg.Length - 1
                        If nDPIndex + i >= arrCycles.Length Then
                            Exit For
                        End If
                        arrCycles(nDPIndex + i) = arrAvg(i)
                    Next
                Next
            End If

            If bCumul = True Then
                ReDim afSeasonality(arrCycles.Length - 1)
                fTemp = 1
                For n As Integer = 0 To afSeasonality.Length - 1
                    ' Zero or NaN entries carry the previous value forward instead of compounding,
                    ' so gaps between segments plot flat.
                    If arrCycles(n) = 0 OrElse Single.IsNaN(arrCycles(n)) Then
                        If n > 0 Then
                            afSeasonality(n) = afSeasonality(n - 1)
                        Else
                            afSeasonality(n) = 0
                        End If
                    Else
                        ' This branch stores the compound factor itself, e.g. 1 and 2 percent give
                        ' 1.01 and 1.0302, not 100 * (factor - 1) as Seasonality does.
                        fTemp *= (1 + arrCycles(n) / 100)
                        afSeasonality(n) = fTemp
                    End If
                Next
            Else
                afSeasonality = arrCycles
            End If
            Seasonality2 = True
            Exit Function
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function
    ''' <summary>
    ''' Splits the records from dStart onward into segments of the floating period and stores each
    ''' segment's per-record values in colSeasonality, keyed by segment start date.
    ''' </summary>
    Private Function BuildSeasonalitySegments(ByVal oDP As EldeLin.CNSDPBase, ByVal oDPReference As EldeLin.CNSDPBase, ByVal nPeriod As enuSeasonalityFloatingPeriod, ByVal oAlignTP As EldeLin.INSTradePeriodPC, ByVal dStart As Date, ByVal dEnd As Date, ByVal bResetEachYear As Boolean, ByVal bCumul As Boolean, ByVal bExitOnEnd As Boolean, ByRef colSeasonality As SortedList(Of Date, Single())) As Boolean
        Dim arrDPDates() As Date
        Dim arrSeasonality() As Single
        Dim dPageStartDate As Date
        Dim dPageEndDate As Date
        Dim nStartDPIndex As Integer
        Dim nEndDPIndex As Integer
        Dim oNewTP As EldeLin.INSTradePeriodPC

        ' Created before any early return, so callers always get a list, which is empty on
        ' failure.
        colSeasonality = New SortedList(Of Date, Single())

        Dim fPrice As Single
        Dim fVal As Single

        If oDP.NumRec <= 1 Then Return False
        If oDP.Period.TimeBased = False Then Return False

        ' oNewTP is the trade period of the floating segment length at compression 1; its
        ' MakeTradeDate and NextTradeDate set the segment boundaries.
        oNewTP = oDP.TradePeriod(GetSeasonalityFloatingPeriod(nPeriod), 1)

        arrDPDates = oDP.ArrDate()

        fPrice = 1
        For n As Integer = 0 To oDP.NumRec - 1
            If arrDPDates(n) < dStart Then Continue For
            If bResetEachYear Then fPrice = 1
            'Get the start of the particular segment
            dPageStartDate = oNewTP.MakeTradeDate(arrDPDates(n))
            ' A record whose segment starts before dStart belongs to a partial segment and is
            ' skipped until the first segment that starts on or after dStart.
            If dPageStartDate < dStart Then Continue For
            nStartDPIndex = Array.BinarySearch(arrDPDates, dPageStartDate)
            If nStartDPIndex < 0 Then nStartDPIndex = Not nStartDPIndex
            ' The segment end is the data's trade date just before the next segment's start, i.e.
            ' the last trading date inside the segment.
            dPageEndDate = oDP.TradePeriodPC.PrevTradeDate(oNewTP.NextTradeDate(dPageStartDate))
            ' When bExitOnEnd is set, a segment reaching beyond dEnd is dropped and the build
            ' stops; otherwise the segment is cut at dEnd.
            If dPageEndDate > dEnd Then
                If bExitOnEnd Then
                    Exit For
                Else
                    dPageEndDate = dEnd
                End If
            End If
            nEndDPIndex = Array.BinarySearch(arrDPDates, dPageEndDate)
            If nEndDPIndex < 0 Then nEndDPIndex = (Not nEndDPIndex) - 1
            If nEndDPIndex >= oDP.NumRec Then nEndDPIndex = oDP.NumRec - 1

            'Get the seasonality of the current segment
            If oDPReference Is Nothing Then
                ' SeasonalityPerDay2 yields one value per record in the segment range: the
                ' record's own change, or its difference from the reference.
                If Not SeasonalityPerDay2(oDP, nStartDPIndex, nEndDPIndex, arrSeasonality) Then Return False
            Else
                If Not SeasonalityPerDay2(oDP, oDPReference, nStartDPIndex, nEndDPIndex, arrSeasonality) Then Return False
            End If

            Dim colData(nEndDPIndex - nStartDPIndex) As Single
            Dim nDPIndex As Integer = -1
            Dim nDPIndexAligned As Integer
            Dim dColDPDate As Date

            ' With weekly alignment, dColDPDate is the trade-week date that MakeTradeDate gives
            ' for the segment's first record, and positions are measured from it.
            If Not oAlignTP Is Nothing Then
                dColDPDate = oAlignTP.MakeTradeDate(oDP.Date(nStartDPIndex))
                nDPIndexAligned = oDP.FindRecordByDate(dColDPDate)
            End If

            For i As Integer = nStartDPIndex To nEndDPIndex
                ' fPrice is reset per segment only when bResetEachYear is True; Seasonality2
                ' passes True with bCumul False, so its segments hold raw changes.
                If bCumul Then
                    fPrice *= 1 + arrSeasonality(i - nStartDPIndex) / 100
                    fVal = 100 * (fPrice - 1)
                Else
                    fVal = arrSeasonality(i - nStartDPIndex)
                End If

                If oAlignTP Is Nothing Then
                    nDPIndex = i - nStartDPIndex
                Else
                    ' Aligned positions follow weekdays across weeks, so they can exceed the
                    ' record count when days are missing; the array then grows, with 10 spare
                    ' slots.
                    nDPIndex = GetIndexInSegment(dColDPDate, arrDPDates(i), oAlignTP.Periodicity)
                    If nDPIndex >= colData.Length Then
                        ReDim Preserve colData(nDPIndex + 10)
                    End If
                End If
                colData(nDPIndex) = fVal
            Next
            ' Shrinks the array so it ends at the last position written, dropping spare slots
            ' added above.
            If nDPIndex <> colData.Length - 1 Then
                ReDim Preserve colData(nDPIndex)
            End If
            ' SortedList.Add throws on a duplicate key, so each segment start must be distinct;
            ' advancing n past the segment keeps the keys distinct.
            colSeasonality.Add(dPageStartDate, colData)

            If arrDPDates(n) >= dEnd Then Exit For
            ' Setting n to the segment's last record makes the For loop's Next move to the first
            ' record of the following segment.
            n = nEndDPIndex
        Next
        Return True
    End Function
    ''' <summary>
    ''' Maps a date to a position with five slots per week, counted from the alignment week: Monday
    ''' of the first week is 0, Friday is 4, and Monday of the second week is 5. Any periodicity
    ''' other than weekly throws.
    ''' </summary>
    Private Shared Function GetIndexInSegment(ByVal dAlignDate As Date, ByVal dDate As Date, ByVal nAlignPeriod As enuPeriodicity) As Integer
        If nAlignPeriod <> enuPeriodicity.enuPeriodWeekly Then Throw New ApplicationException("GetIndexInSegment only supported for Weekly alignment")
        Dim nWeekIndex As Integer = NumWeeksBetweenDates(dAlignDate, dDate) - 1
        ' Example: with dAlignDate a Wednesday and dDate the following Tuesday, the week count is
        ' 2, so the position is (2 - 1) * 5 + 2 - 1 = 6.
        Return nWeekIndex * 5 + dDate.DayOfWeek - 1
    End Function

    ''' <summary>
    ''' Counts the weeks touched from dDate1 to dDate2: one for a partial starting week that begins
    ''' Tuesday to Friday, plus one for each Monday reached. Returns 0 when dDate1 is later than
    ''' dDate2.
    ''' </summary>
    Private Shared Function NumWeeksBetweenDates(ByVal dDate1 As Date, ByVal dDate2 As Date) As Integer
        If dDate1 > dDate2 Then Return 0
        ' Example: a Monday to the Wednesday of the same week gives 1; a Wednesday to the next
        ' Tuesday gives 1 for the partial week plus 1 for the Monday, total 2.
        Dim nWeeks As Integer = OSUtility.modUtility.TIIf(dDate1.DayOfWeek > DayOfWeek.Monday AndAlso dDate1.DayOfWeek <= DayOfWeek.Friday, 1, 0)
        Do While dDate1 <= dDate2
            If dDate1.DayOfWeek = DayOfWeek.Monday Then
                nWeeks += 1
                ' Once a Monday is reached, the walk jumps a week at a time, so only Mondays are
                ' visited after that.
                dDate1 = dDate1.AddDays(7)
            Else
                dDate1 = dDate1.AddDays(1)
            End If
        Loop

        Return nWeeks
    End Function

    ''' <summary>
    ''' Computes per-record changes for both series over the same record indices and subtracts the
    ''' reference's from the symbol's, so the values show relative performance. Both series must be
    ''' indexed alike for their records to correspond.
    ''' </summary>
    Public Function SeasonalityPerDay2(ByVal oDP As EldeLin.CNSDPBase, ByVal oDPReference As EldeLin.CNSDPBase, ByVal nRecStart As Integer, ByVal nRecEnd As Integer, ByRef afSeasonalityPerDay() As Single) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            Dim arrReference() As Single
            Dim nLength As Integer

            If oDP.NumRec <= 1 Then
                SeasonalityPerDay2 = False
                Exit Function

            ElseIf oDPReference.NumRec <= 1 Then
                SeasonalityPerDay2 = False
                Exit Function
            End If
            Dim bResult As Boolean = SeasonalityPerDay2(oDP, nRecStart, nRecEnd, afSeasonalityPerDay) AndAlso SeasonalityPerDay2(oDPReference, nRecStart, nRecEnd, arrReference)
            ' Only the overlap of the two arrays is subtracted; the return value still reports
            ' whether both inner calls succeeded.
            nLength = Math.Min(afSeasonalityPerDay.Length, arrReference.Length) - 1
            For i As Integer = 0 To nLength
                afSeasonalityPerDay(i) -= arrReference(i)
            Next
            SeasonalityPerDay2 = bResult
            Exit Function
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns the per-record changes for the records nRecStart to nRecEnd, with slot k holding
    ''' record nRecStart + k.
    ''' </summary>
    Public Function SeasonalityPerDay2(ByVal oDP As EldeLin.CNSDPBase, ByVal nRecStart As Integer, ByVal nRecEnd As Integer, ByRef afSeasonalityPerDay() As Single) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            Dim afData() As Single
            Dim bCumul As Boolean = False
            If oDP.NumRec <= 1 Then
                SeasonalityPerDay2 = False
                Exit Function
            End If
            ' The rate of change is recomputed over the whole series on every call, which happens
            ' once per segment from BuildSeasonalitySegments.
            If indPriceRateOfChange(0, oDP.NumRec, oDP.ArrClose, 1, afData) = False Then
                SeasonalityPerDay2 = False
                Exit Function
            End If

            CleanData(afData, False)
            Dim arrRecPerDay() As Single
            Dim arrDPDates() As Date
            'Calculate the average movement per day of the segment
            Dim nDistinctDays As Integer  'Number of distinct days that we model
            ' Each slot receives exactly one record, so the averaging below leaves each value
            ' equal to that record's change, with FLT_FLOOR turned into 0.
            nDistinctDays = nRecEnd - nRecStart + 1
            ReDim afSeasonalityPerDay(nDistinctDays - 1)
            ReDim arrRecPerDay(nDistinctDays - 1)

            ' Record 0 has no earlier close, so its change is zero.
            afData(0) = 0
            arrDPDates = oDP.ArrDate
            For n As Integer = nRecStart To nRecEnd
                If (afData(n) = FLT_FLOOR) Then
                    afData(n) = 0
                End If
                If n - nRecStart < nDistinctDays Then
                    If bCumul Then
                        If afSeasonalityPerDay(n - nRecStart) = 0 Then afSeasonalityPerDay(n - nRecStart) = 1
                        afSeasonalityPerDay(n - nRecStart) *= (1 + afData(n) / 100)
                    Else
                        afSeasonalityPerDay(n - nRecStart) += afData(n)
                    End If
                    arrRecPerDay(n - nRecStart) += 1
                End If
            Next

            'Calculate the average return for each day
            For n As Integer = 0 To nDistinctDays - 1
                If arrRecPerDay(n) > 0 Then
                    If bCumul Then
                        afSeasonalityPerDay(n) = 100 * (CSng(afSeasonalityPerDay(n) ^ (1 / arrRecPerDay(n))) - 1)
                    Else
                        afSeasonalityPerDay(n) /= arrRecPerDay(n)
                    End If
                Else
                    afSeasonalityPerDay(n) = 0
                End If
            Next

            SeasonalityPerDay2 = True
            Exit Function
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Averages segments nStart to nEnd position by position and counts only nonzero values, so
    ''' zero is treated as no data: values 1, 0 and 3 at one position give 2.
    ''' </summary>
    Private Function AverageSeasonalitySegments(ByVal colSegments As SortedList(Of Date, Single()), ByVal nStart As Integer, ByVal nEnd As Integer, ByRef afAvg() As Single) As Boolean
        Dim nTotal As Integer()
        ' The starting sizes come from the first segment in the list, even when nStart is later; a
        ' longer segment grows both arrays.
        ReDim nTotal(colSegments.Values(0).Length)
        ReDim afAvg(colSegments.Values(0).Length - 1)
        Dim afTemp() As Single
        For n As Integer = nStart To nEnd
            afTemp = colSegments.Values(n)
            If afTemp.Length > afAvg.Length Then
                ReDim Preserve afAvg(afTemp.Length - 1)
                ReDim Preserve nTotal(afTemp.Length - 1)
            End If
            For i As Integer = 0 To afTemp.Length - 1
                If afTemp(i) <> 0 Then
                    afAvg(i) += afTemp(i)
                    nTotal(i) += 1
                End If
            Next
        Next
        For i As Integer = 0 To afAvg.Length - 1
            ' nTotal(i) is converted to Boolean, so a position with no nonzero values keeps 0
            ' instead of being divided by zero.
            If nTotal(i) Then afAvg(i) /= nTotal(i)
        Next
        Return True
    End Function

#End Region

#End Region 'OSIndicators Indicators

End Class
