' Builds market-profile price ladders over a record range, picks that range by date boundaries and
' lookback, and also derives return, drawdown, Calmar and segment statistics from plain series.
' indDetermineMoneyZoneRecordRange2 chooses the start and end records, and indMoneyZoneScale turns
' the high/low extremes of that range into an evenly spaced price scale. CalculateMarketProfile
' and CalculateVolumeProfile read the cell height from the first two scale entries, so the scale
' must be built first. CalculateValueArea then takes the TPO counts and point-of-control index
' that CalculateMarketProfile produced. CalculateProfileCenter and DiscretizePriceValue snap
' prices to multiples of the cell height for all of these routines.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports EldeLin
Imports EldeLin.modOTError
Imports EldeLin.modConstants
Imports EldeLin.modIndicators
Imports EldeLin.modCollections
Imports EldeLin.modTradesys
Imports EldeLin.enuPeriodicity
Imports EldeLin.enuSortOrder
Imports OSUtility
Imports System.ComponentModel

Partial Public Class CIndicatorLib
    Inherits CIndicatorLibBase

    ''' <summary>
    ''' The ladder is returned through afTPOPriceScale with True. Every early Return Nothing yields
    ''' False and leaves the caller's array as it was.
    ''' </summary>
    Public Overrides Function indMoneyZoneScale(ByVal oDP As CNSDPBase, _
                                                ByVal nStartRec As Integer, _
                                                ByVal nEndRec As Integer, _
                                                ByVal fTPOIncrement As Single, _
                                                ByVal nUnit As enuMoneyZoneUnit, _
                                                ByRef afTPOPriceScale() As Single) As Boolean
        Dim nIndex, nLastBar, nNumBars As Integer
        Dim afHigh(), afLow(), afClose() As Single
        Dim fTPOSize As Single
        Dim fMinPriceValue, fMaxPriceValue As Single
        Dim fPriceRange As Single
        Dim fProfileCenter As Single
        Dim sNativeInfo As String = String.Empty

        Const cPROCEDURE As String = "indMoneyZoneScale"

        Try
            ' The range must be non-empty and non-negative. This also keeps CalculateProfileCenter
            ' from scanning an empty range, which would leave its minimum at +infinity and its
            ' maximum at -infinity.
            If nStartRec < 0 OrElse nEndRec < 0 OrElse nStartRec > nEndRec Then
                Return Nothing
            End If

            If oDP Is Nothing OrElse oDP.NumRec <= 0 Then
                Return Nothing
            End If

            afHigh = oDP.ArrHigh
            afLow = oDP.ArrLow
            afClose = oDP.ArrClose

            ' In increments mode fTPOIncrement is a count of cells rather than a size, so fTPOSize
            ' stays 0 until the range is known.
            If nUnit <> enuMoneyZoneUnit.enuMoneyZoneUnitIncrements Then
                fTPOSize = CalculateTPOSize(oDP, nStartRec, fTPOIncrement, nUnit)

                If fTPOSize <= 0 Then
                    Return Nothing
                End If
            End If

            ' Returns the extremes snapped to multiples of fTPOSize through the ByRef arguments.
            ' With fTPOSize still 0 in increments mode, DiscretizePriceValue passes the raw
            ' extremes through unchanged.
            fProfileCenter = CalculateProfileCenter(afLow, afHigh, nStartRec, nEndRec, fTPOSize, fMinPriceValue, fMaxPriceValue)

            fPriceRange = fMaxPriceValue - fMinPriceValue

            If nUnit <> enuMoneyZoneUnit.enuMoneyZoneUnitIncrements Then
                ' Caps the scale at 1000 cells and stretches the cell size to match. For example,
                ' a range of 50 with size 0.01 gives 5000 cells, so nNumBars becomes 1000 and the
                ' size becomes 50/1001, about 0.04995.
                If fPriceRange / fTPOSize > 1000 Then
                    nNumBars = 1000
                    fTPOSize = fPriceRange / (nNumBars + 1)
                Else
                    ' CInt rounds to the nearest integer. A range of 10 with size 0.25 gives 40,
                    ' so the scale holds 41 prices from min to max.
                    nNumBars = CInt(fPriceRange / fTPOSize)
                End If
            Else
                ' A requested count of 20 gives nNumBars 19 and a size of range/20. The 20
                ' resulting entries run from min up to one step below max.
                nNumBars = CInt(fTPOIncrement) - 1

                If nNumBars > 1000 Then
                    nNumBars = 1000
                End If

                fTPOSize = fPriceRange / (nNumBars + 1)
            End If

            ' A negative count arises only in increments mode, when fTPOIncrement is below 1. A
            ' zero count is raised to 1 so the scale has two entries and a usable cell height.
            If nNumBars < 0 Then
                Return Nothing
            ElseIf nNumBars = 0 Then
                nNumBars = 1
            End If

            ' ReDim allocates nNumBars + 1 elements, indexed 0 through nNumBars.
            ReDim afTPOPriceScale(nNumBars)

            For nIndex = 0 To nNumBars
                afTPOPriceScale(nIndex) = fMinPriceValue + (fTPOSize * nIndex)
            Next

            Return True
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Delegates with the default boundary grouping, so the bucket is the calendar day for minute
    ''' data and the calendar month otherwise.
    ''' </summary>
    Public Overrides Sub indDetermineMoneyZoneRecordRange(ByVal oDP As COTDPBase, _
                                                     ByVal nLookback As Integer, _
                                                     ByVal nHistorical As enuMoneyZoneHistorical, _
                                                     ByVal nNumRec As Integer, _
                                                     ByRef nStartRec As Integer, _
                                                     ByRef nEndRec As Integer)

        Const cPROCEDURE As String = "indDetermineMoneyZoneRecordRange"

        Dim sNativeInfo As String = String.Empty

        Try
            indDetermineMoneyZoneRecordRange2(oDP, nLookback, nHistorical, nNumRec, enuMoneyZoneBoundaries.enuDefault, nStartRec, nEndRec)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Both outputs are record indices into oDP. The casts to CNSDPBase require oDP to be of that
    ''' type.
    ''' </summary>
    Public Overrides Sub indDetermineMoneyZoneRecordRange2(ByVal oDP As COTDPBase, _
                                                     ByVal nLookback As Integer, _
                                                     ByVal nHistorical As enuMoneyZoneHistorical, _
                                                     ByVal nNumRec As Integer, _
                                                     ByVal nBoundary As enuMoneyZoneBoundaries, _
                                                     ByRef nStartRec As Integer, _
                                                     ByRef nEndRec As Integer)

        Const cPROCEDURE As String = "indDetermineMoneyZoneRecordRange"

        Dim adDates() As Date
        Dim nEndDailyRec As Integer
        Dim sNativeInfo As String = String.Empty

        Try
            adDates = CType(oDP, CNSDPBase).ArrDate

            ' Gets the record where the last period begins: the first record on or after the start
            ' of the day or month that holds the last bar.
            nEndDailyRec = DetermineMoneyZoneEndRec(oDP.TradePeriodPC, adDates, nNumRec, True, nBoundary)

            If nHistorical = enuMoneyZoneHistorical.enuHistorical Then
                ' Historical mode starts one record after that period start. Its end is computed
                ' below with bComplete False, so it runs to the last record.
                nStartRec = nEndDailyRec + 1
            Else
                ' Otherwise the start lies nLookback daily bars back from the period-start record,
                ' measured on a daily trade period.
                nStartRec = DetermineMoneyZoneStartRec(CType(oDP, CNSDPBase).TradePeriod(enuPeriodicity.enuPeriodDaily, 1), adDates, nEndDailyRec, nLookback)
            End If

            ' Only enuCurrent stops the range at the period-start record. Every other mode runs to
            ' record nNumRec - 1.
            nEndRec = DetermineMoneyZoneEndRec(oDP.TradePeriodPC, adDates, nNumRec, (nHistorical = enuMoneyZoneHistorical.enuCurrent), nBoundary)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns a record index within 0 to nNumRec - 1. adDates must be sorted ascending for the
    ''' binary search to be meaningful.
    ''' </summary>
    Private Function DetermineMoneyZoneEndRec(ByVal oTP As INSTradePeriodPC, _
                                              ByVal adDates() As Date, _
                                              ByVal nNumRec As Integer, _
                                              ByVal bComplete As Boolean, _
                                              ByVal nBoundary As enuMoneyZoneBoundaries) As Integer

        Dim nRecord As Integer
        Dim dLastDate As Date

        ' Select the end record. This will be the beginning of the current period if the period is incomplete
        ' or the last period otherwise.
        If bComplete Then
            ' bComplete requires nNumRec >= 1, because the date of the last record is read
            ' directly.
            dLastDate = adDates(nNumRec - 1)

            If nBoundary = enuMoneyZoneBoundaries.enuDefault Then
                ' use the default grouping according to the data
                If oTP.Periodicity = enuPeriodicity.enuPeriodMinutes Then
                    ' For minute data the last bar's time is dropped, so a bar at 14:30 maps to
                    ' midnight of the same day.
                    dLastDate = dLastDate.Date
                Else
                    dLastDate = New Date(dLastDate.Year, dLastDate.Month, 1)
                End If
            Else
                ' the boundary is explicitly specified 
                ' scan for the next higher one and then adjust
                Select Case nBoundary
                    Case enuMoneyZoneBoundaries.enuMonthly, _
                         enuMoneyZoneBoundaries.enuQuartly
                        ' Monthly and quarterly boundaries both truncate to the first day of the
                        ' month. Any other explicit boundary keeps the last bar's own date.
                        dLastDate = New Date(dLastDate.Year, dLastDate.Month, 1)
                End Select
            End If

            ' The boundary date is normalized by the trade period before it is searched for.
            dLastDate = oTP.MakeTradeDate(dLastDate)

            ' The search covers only the first nNumRec dates.
            nRecord = Array.BinarySearch(adDates, 0, nNumRec, dLastDate)
            ' A miss returns the complement of the insertion point, and Xor with all bits set
            ' restores it. For example, -6 becomes 5, the first record dated after the boundary.
            If nRecord < 0 Then nRecord = nRecord Xor &HFFFFFFFF
            ' An insertion point past the end, or an empty search, is clamped into 0 to nNumRec -
            ' 1.
            If nRecord > nNumRec - 1 Then nRecord = nNumRec - 1
            If nRecord < 0 Then nRecord = 0
        Else
            ' Without bComplete the end is simply the last record.
            nRecord = nNumRec - 1
        End If

        Return nRecord
    End Function

    ''' <summary>
    ''' Steps back from the date of record nEndRec by whole daily bars and returns the first record
    ''' at or after the resulting date.
    ''' </summary>
    Private Function DetermineMoneyZoneStartRec(ByVal oTPDaily As INSTradePeriodPC, _
                                                ByVal adDates() As Date, _
                                                ByVal nEndRec As Integer, _
                                                ByVal nLookBack As Integer) As Integer

        Dim nStartRec As Integer
        Dim dStartDate As Date

        ' 1. Find the start record based on the startdate (convert daily data to the next Periodicity/Compression)
        dStartDate = adDates(nEndRec)
        dStartDate = oTPDaily.MakeTradeDate(dStartDate)
        ' A lookback of 5 moves back 4 bars, so the end day counts as one of the five.
        dStartDate = oTPDaily.DateBarsAfter(dStartDate, -(nLookBack - 1))

        ' This search covers the whole array, unlike the end-record search. A miss gives the
        ' insertion point.
        nStartRec = Array.BinarySearch(adDates, dStartDate)
        If nStartRec < 0 Then nStartRec = nStartRec Xor &HFFFFFFFF
        ' The start is clamped so it never passes nEndRec.
        If nStartRec > nEndRec Then nStartRec = nEndRec

        Return nStartRec
    End Function

    ''' <summary>
    ''' Converts the user increment into a price-cell size, for example 4 with a tick size of 0.25
    ''' gives 1.0 in points-per-increment mode.
    ''' </summary>
    Private Function CalculateTPOSize(ByVal oDP As CNSDPBase, _
                                      ByVal nStartRec As Integer, _
                                      ByVal fTPOIncrement As Single, _
                                      ByVal nUnit As enuMoneyZoneUnit) As Single

        Dim fTPOSize As Single

        Const cPROCEDURE As String = "CalculateTPOSize"

        Select Case nUnit
            Case enuMoneyZoneUnit.enuMoneyZoneUnitTicksPerIncrement
                ' The ticks-per-increment unit uses the increment directly as the size.
                fTPOSize = fTPOIncrement

            Case enuMoneyZoneUnit.enuMoneyZoneUnitPointsPerIncrement
                fTPOSize = CSng(fTPOIncrement * oDP.TickSize)

            Case enuMoneyZoneUnit.enuMoneyZoneUnitIncrements
                ' Do nothing
        End Select

        ' Any non-positive result, including the increments unit that leaves the size at 0,
        ' becomes a tiny positive size. The caller then divides by it without producing
        ' infinities.
        If fTPOSize <= 0 Then
            'Trap for div by zero.
            fTPOSize = 0.0000000001!
        End If

        Return fTPOSize
    End Function

    ''' <summary>
    ''' For each bar in the range, adds one count to every scale cell between its snapped low and
    ''' snapped high. It then picks the fullest cell as the point of control.
    ''' </summary>
    Private Function CalculateMarketProfile(ByVal oDP As CNSDPBase, _
                                            ByVal nStartRec As Integer, _
                                            ByVal nEndRec As Integer, _
                                            ByVal afPriceScale() As Single, _
                                            ByRef fPointOfControl As Single, _
                                            ByRef afTPOCount() As Single, _
                                            ByRef nPOCIndex As Integer, _
                                            ByRef nTPOSum As Integer) As Boolean

        Dim nIndex As Integer
        Dim nPriceIndex As Integer
        Dim nTempPOCIndex As Integer
        Dim nMinIndex As Integer
        Dim nMaxIndex As Integer
        ' nTPOSum is only ever added to, so the caller must pass it in as zero to get the range's
        ' total.
        Dim nSum As Integer
        Dim afHigh() As Single
        Dim afLow() As Single
        Dim afClose() As Single
        Dim fProfileCenter As Single
        Dim fMinPriceValue As Single
        Dim fMaxPriceValue As Single
        Dim fOffset As Single
        Dim fCellHeight As Single
        Dim fMaxVal As Single
        Dim nMaxValIndex As Integer

        Const cPROCEDURE As String = "CalculateMarketProfile"

        nPOCIndex = 0

        If afPriceScale Is Nothing Then
            Return Nothing
        End If

        nMaxIndex = afPriceScale.Length - 1
        ReDim afTPOCount(nMaxIndex)

        ' With a single-entry scale every bar lands in that one cell, so its count is the number
        ' of bars in the range.
        If (nMaxIndex = 0) Then
            fPointOfControl = afPriceScale(0)
            afTPOCount(0) = nEndRec - nStartRec + 1
            nPOCIndex = 0
            nTPOSum = CInt(afTPOCount(0))
            Return True
        End If

        afHigh = oDP.ArrHigh
        afLow = oDP.ArrLow
        afClose = oDP.ArrClose
        fMinPriceValue = afPriceScale(0)
        ' The cell height is taken from the first two entries, which relies on the even spacing
        ' that indMoneyZoneScale builds.
        fCellHeight = afPriceScale(1) - afPriceScale(0)

        If fCellHeight <= 0 Then Return Nothing

        ' Only the returned center is used here. The snapped extremes go into locals that are not
        ' read again.
        fProfileCenter = CalculateProfileCenter(afLow, afHigh, nStartRec, nEndRec, fCellHeight, fOffset, fMaxVal)

        For nIndex = nStartRec To nEndRec
            ' Snaps the offset from the scale's bottom price and divides by the height to get a
            ' cell index. With bottom 100, height 0.5 and a low of 101.3, the offset 1.3 snaps to
            ' 1.5, which gives index 3.
            nMinIndex = CInt(DiscretizePriceValue(afLow(nIndex) - fMinPriceValue, fCellHeight) / fCellHeight)
            nMaxIndex = CInt(DiscretizePriceValue(afHigh(nIndex) - fMinPriceValue, fCellHeight) / fCellHeight)

            ' Clamping to the scale keeps bars that extend beyond it counting only in the edge
            ' cells.
            For nPriceIndex = Math.Max(0, nMinIndex) To Math.Min(nMaxIndex, afPriceScale.Length - 1)
                afTPOCount(nPriceIndex) += 1
                nTPOSum += 1
            Next
        Next

        ' find the highest occurring vol and lowest occuring vol price.
        If afPriceScale.Length - 1 <= 0 Then Return Nothing

        ' nMaxValIndex holds the best count found so far. A higher count wins, and an equal count
        ' wins only if its price is nearer the profile center than the current point of control.
        ' With 5 counts at cells 3 and 7 and a center at cell 6, cell 7 is chosen.
        For nTempPOCIndex = 0 To afPriceScale.Length - 1
            If afTPOCount(nTempPOCIndex) > nMaxValIndex OrElse _
                afTPOCount(nTempPOCIndex) = nMaxValIndex AndAlso _
                Math.Abs(fPointOfControl - fProfileCenter) > Math.Abs(afPriceScale(nTempPOCIndex) - fProfileCenter) Then
                fPointOfControl = afPriceScale(nTempPOCIndex)
                nMaxValIndex = CInt(afTPOCount(nTempPOCIndex))
                nPOCIndex = nTempPOCIndex
            End If
        Next

        Return True
    End Function

    ''' <summary>
    ''' Spreads each bar's volume evenly over the cells between its snapped low and high, and tracks
    ''' the cell holding the most volume as the sums grow.
    ''' </summary>
    Private Function CalculateVolumeProfile(ByVal oDP As CNSDPBase, _
                                            ByVal nStartRec As Integer, _
                                            ByVal nEndRec As Integer, _
                                            ByVal afPriceScale() As Single, _
                                            ByRef fMaxVolumePrice As Single, _
                                            ByRef afTPOVolume() As Single, _
                                            ByRef nMVPIndex As Integer, _
                                            ByRef fMaxVolume As Single) As Boolean

        Dim nIndex As Integer
        Dim nPriceIndex As Integer
        Dim nMinIndex As Integer
        Dim nMaxIndex As Integer
        Dim afHigh() As Single
        Dim afLow() As Single
        Dim afClose() As Single
        Dim afVolume() As Single
        Dim fMinPriceValue As Single
        Dim fCellHeight As Single

        Const cPROCEDURE As String = "CalculateVolumeProfile"

        If afPriceScale Is Nothing Then Return Nothing

        nMaxIndex = afPriceScale.Length - 1
        ReDim afTPOVolume(nMaxIndex)

        afVolume = oDP.ArrVolume()

        ' With a single-entry scale all volume in the range is summed into cell 0.
        If nMaxIndex = 0 Then
            fMaxVolumePrice = afPriceScale(0)

            For nIndex = nStartRec To nEndRec
                afTPOVolume(0) += afVolume(nIndex)
            Next
            nMVPIndex = 0

            Return True
        End If

        afHigh = oDP.ArrHigh
        afLow = oDP.ArrLow
        afClose = oDP.ArrClose
        fMinPriceValue = afPriceScale(0)
        fCellHeight = afPriceScale(1) - afPriceScale(0)
        ' The running maximum starts at zero, so a range whose volume is all zero leaves
        ' fMaxVolumePrice and nMVPIndex as they were passed in.
        fMaxVolume = 0

        For nIndex = nStartRec To nEndRec
            nMinIndex = CInt(DiscretizePriceValue(afLow(nIndex) - fMinPriceValue, fCellHeight) / fCellHeight)
            nMaxIndex = CInt(DiscretizePriceValue(afHigh(nIndex) - fMinPriceValue, fCellHeight) / fCellHeight)

            ' nNumberOfCells Between max price afh and low Price
            For nPriceIndex = Math.Max(0, nMinIndex) To Math.Min(nMaxIndex, afPriceScale.Length - 1)
                ' The divisor is the unclamped cell span. A bar of 900 covering cells 2 to 4 adds
                ' 300 to each, and any share for a cell outside the scale is not added anywhere.
                afTPOVolume(nPriceIndex) += afVolume(nIndex) / (nMaxIndex - nMinIndex + 1)

                ' i'm finding the price scale, at which max vol traded
                If afTPOVolume(nPriceIndex) > fMaxVolume Then
                    fMaxVolume = afTPOVolume(nPriceIndex)
                    fMaxVolumePrice = afPriceScale(nPriceIndex)
                    nMVPIndex = nPriceIndex
                End If
            Next
        Next
        Return True
    End Function

    ''' <summary>
    ''' Grows a band outward from the point of control until it holds at least 70% of nTPOSum, then
    ''' returns its edge prices and indices.
    ''' </summary>
    Private Sub CalculateValueArea(ByVal afPriceScale() As Single, _
                                   ByVal afTPOCount() As Single, _
                                   ByVal nPOCIndex As Integer, _
                                   ByVal nTPOSum As Integer, _
                                   ByRef fValueAreaLow As Single, _
                                   ByRef fValueAreaHigh As Single, _
                                   ByRef nValueAreaLowIndex As Integer, _
                                   ByRef nValueAreaHighIndex As Integer)

        Dim nTPOTotal As Integer
        Dim nTopNum, nBotNum As Integer
        Dim nMaxIndex As Integer
        Const cPROCEDURE As String = "CalculateValueArea"

        nTPOTotal = CInt(afTPOCount(nPOCIndex))
        nMaxIndex = afTPOCount.Length - 1
        nValueAreaHighIndex = nPOCIndex
        nValueAreaLowIndex = nPOCIndex

        ' For example, with a sum of 100 and a POC count of 20, the loop runs until the total
        ' reaches 70.
        Do While (nTPOTotal < nTPOSum * 0.7)
            nTopNum = 0

            ' Each step looks at the next two cells above and the next two below, counting only
            ' cells that exist.
            If Not (nValueAreaHighIndex + 1 > nMaxIndex) Then
                nTopNum = CInt(afTPOCount(nValueAreaHighIndex + 1))
            End If

            If Not (nValueAreaHighIndex + 2 > nMaxIndex) Then
                nTopNum += CInt(afTPOCount(nValueAreaHighIndex + 2))
            End If

            nBotNum = 0

            If Not (nValueAreaLowIndex < 1) Then
                nBotNum = CInt(afTPOCount(nValueAreaLowIndex - 1))
            End If

            If Not (nValueAreaLowIndex < 2) Then
                nBotNum += CInt(afTPOCount(nValueAreaLowIndex - 2))
            End If

            ' The side with the larger pair wins, and ties go up. Both cells of the pair are
            ' added, and the edge advances by two, or by one at the array end. If the pair above
            ' is 15+10 and the pair below is 12+8, the upper side is taken and the total rises by
            ' 25.
            If nTopNum >= nBotNum AndAlso Not (nValueAreaHighIndex + 1 > nMaxIndex) Then
                nTPOTotal += nTopNum
                nValueAreaHighIndex += 1
                If Not (nValueAreaHighIndex + 1 > nMaxIndex) Then nValueAreaHighIndex += 1
            ElseIf Not (nValueAreaLowIndex < 1) Then
                nTPOTotal += nBotNum
                nValueAreaLowIndex -= 1
                If Not (nValueAreaLowIndex < 1) Then nValueAreaLowIndex -= 1
            Else
                ' Neither side can grow any further, so the band is final.
                Exit Do
            End If

            If nValueAreaHighIndex >= nMaxIndex AndAlso nValueAreaLowIndex <= 0 Then
                Exit Do
            End If
        Loop

        ' An empty edge cell is pulled in by one so the band does not start or end on a price with
        ' no counts. Only one cell is trimmed on each side.
        If nValueAreaLowIndex >= 0 AndAlso nValueAreaLowIndex < nMaxIndex AndAlso afTPOCount(nValueAreaLowIndex) = 0 Then

            nValueAreaLowIndex += 1
        End If
        If nValueAreaHighIndex > 0 AndAlso nValueAreaHighIndex <= nMaxIndex AndAlso afTPOCount(nValueAreaHighIndex) = 0 Then
            nValueAreaHighIndex -= 1
        End If

        fValueAreaLow = afPriceScale(nValueAreaLowIndex)
        fValueAreaHigh = afPriceScale(nValueAreaHighIndex)
    End Sub

    ''' <summary>
    ''' Returns the midpoint of the raw extremes over the range, and through fMin and fMax returns
    ''' those extremes snapped to the cell grid.
    ''' </summary>
    Private Function CalculateProfileCenter(ByVal afLow() As Single, _
                                            ByVal afHigh() As Single, _
                                            ByVal nStartRec As Integer, _
                                            ByVal nEndRec As Integer, _
                                            ByVal fCellHeight As Single, _
                                            ByRef fMin As Single, _
                                            ByRef fMax As Single) As Single

        Dim nIndex As Integer
        Dim fCenterOfArea As Single

        ' Get the min and max values using the provided record range.
        fMax = Single.NegativeInfinity
        fMin = Single.PositiveInfinity

        For nIndex = nStartRec To nEndRec
            fMax = Math.Max(fMax, afHigh(nIndex))
            fMin = Math.Min(fMin, afLow(nIndex))
        Next

        ' Get the center of price area
        fCenterOfArea = (fMin + fMax) / 2.0!

        fMin = DiscretizePriceValue(fMin, fCellHeight)
        fMax = DiscretizePriceValue(fMax, fCellHeight)

        Return fCenterOfArea
    End Function

    ''' <summary>
    ''' Rounds to the nearest multiple of fCellHeight measured from zero, not from the scale's
    ''' bottom.
    ''' </summary>
    Private Function DiscretizePriceValue(ByVal fValue As Single, ByVal fCellHeight As Single) As Single
        If fCellHeight <= 0 Then Return fValue
        ' Math.Round uses banker's rounding by default, so an exact half cell rounds to the even
        ' multiple: 2.5 cells becomes 2 cells.
        Return CSng(Math.Round(fValue / fCellHeight, 0) * fCellHeight)
    End Function

    ''' <summary>
    ''' Writes annualized growth from afData(lStartRec) to each later record, assuming 252 records
    ''' per year. Entry lStartRec itself is not written.
    ''' </summary>
    Public Overrides Function indCAR(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afData() As Single, ByRef afCAR() As Single) As Boolean
        Const cPROCEDURE As String = "indCAR"

        Dim lIndex As Integer
        Dim fDiffOnPeriod As Single
        Dim nYearsElapsed As Double
        Dim sNativeInfo As String = String.Empty

        Try
            If lNumRec <= 0 Then Return Nothing
            ' A range that runs past the data returns the default False without resizing afCAR.
            If lStartRec + lNumRec > afData.Length Then
                Exit Function
            End If

            ' ReDim Preserve keeps any values already present below the range.
            ReDim Preserve afCAR(lStartRec + lNumRec - 1)

            For lIndex = lStartRec + 1 To lStartRec + lNumRec - 1
                fDiffOnPeriod = (afData(lIndex) - afData(lStartRec)) / afData(lStartRec)
                nYearsElapsed = (lIndex - lStartRec) / 252
                ' For example, a start of 100 and 110 after 126 records gives a growth of 0.1 over
                ' 0.5 years, so the result is 1.1^2 - 1 = 0.21.
                afCAR(lIndex) = CSng(((1.0! + fDiffOnPeriod) ^ (1.0# / nYearsElapsed) - 1.0#))
            Next lIndex

            Return True
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Writes, for each record, the largest peak-to-trough fall seen so far, as a fraction of the
    ''' peak.
    ''' </summary>
    Public Overrides Function indMaxDrawDown(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afData() As Single, ByRef afMaxDrawDown() As Single) As Boolean
        Const cPROCEDURE As String = "indMaxDrawDown"

        Dim lIndex As Integer
        Dim fMaxValueSoFar As Double
        Dim fCurrentDrawdown As Double
        Dim fCurMaxDrawdDown As Single
        Dim sNativeInfo As String = String.Empty

        Try
            If lNumRec <= 0 Then Return Nothing
            If lStartRec + lNumRec > afData.Length Then
                Exit Function
            End If

            ReDim Preserve afMaxDrawDown(lStartRec + lNumRec - 1)

            fMaxValueSoFar = 0.0#
            fCurMaxDrawdDown = 0.0#

            For lIndex = lStartRec To lStartRec + lNumRec - 1
                ' Any non-positive value stops the calculation with False. Entries already written
                ' stay in place.
                If afData(lIndex) <= 0 Then Return Nothing

                If afData(lIndex) > fMaxValueSoFar Then
                    fMaxValueSoFar = afData(lIndex)
                Else
                    ' A peak of 120 followed by a value of 90 gives (120-90)/120 = 0.25. A value
                    ' equal to the peak gives 0.
                    fCurrentDrawdown = (fMaxValueSoFar - afData(lIndex)) / fMaxValueSoFar
                    If fCurrentDrawdown > fCurMaxDrawdDown Then fCurMaxDrawdDown = CSng(fCurrentDrawdown)
                End If

                afMaxDrawDown(lIndex) = fCurMaxDrawdDown
            Next lIndex

            Return True
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Combines the same annualized growth and running maximum drawdown as indCAR and
    ''' indMaxDrawDown into their ratio for each record.
    ''' </summary>
    Public Overrides Function indCalmar(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afData() As Single, ByRef afCalmar() As Single) As Boolean
        Const cPROCEDURE As String = "indCalmar"

        Dim lIndex As Integer
        Dim fMaxValueSoFar As Double
        Dim fCurrentDrawdown As Double
        Dim fMaxDrawdown As Single
        Dim fDiffOnPeriod As Single
        Dim nYearsElapsed As Double
        Dim fCAR As Single
        Dim sNativeInfo As String = String.Empty

        Try
            If lNumRec <= 0 Then Return Nothing
            If lStartRec + lNumRec > afData.Length Then
                Return Nothing
            End If

            ReDim Preserve afCalmar(lStartRec + lNumRec - 1)

            fMaxValueSoFar = 0.0#
            fMaxDrawdown = 0.0#

            For lIndex = lStartRec To lStartRec + lNumRec - 1
                If afData(lIndex) <= 0 Then Return Nothing

                fDiffOnPeriod = (afData(lIndex) - afData(lStartRec)) / afData(lStartRec)
                nYearsElapsed = (lIndex - lStartRec) / 252
                fCAR = CSng(((1.0! + fDiffOnPeriod) ^ (1.0# / nYearsElapsed) - 1.0#))

                If afData(lIndex) > fMaxValueSoFar Then
                    fMaxValueSoFar = afData(lIndex)
                Else
                    fCurrentDrawdown = (fMaxValueSoFar - afData(lIndex)) / fMaxValueSoFar
                    If fCurrentDrawdown > fMaxDrawdown Then fMaxDrawdown = CSng(fCurrentDrawdown)
                End If

                ' Entries are written only once some drawdown has occurred. Earlier entries keep
                ' whatever the array held. A growth of 0.21 over a drawdown of 0.1 gives 2.1.
                If fMaxDrawdown <> 0 Then
                    afCalmar(lIndex) = fCAR / fMaxDrawdown
                End If
            Next lIndex

            Return True
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' For each record of afData, computes a statistic over a window of segments measured on
    ''' another timeframe, optionally rescaled to 0-100. The result is written to afTSI.
    ''' </summary>
    Public Overrides Function indTSA(ByVal oDP As CNSDPBase, ByVal afData() As Single, ByVal nPeriodicity As Integer, ByVal nSegments As Integer, ByVal nMethod As Integer, ByVal bAutomaticScaling As Boolean, ByVal nAutomaticBars As Integer, ByVal fMinimumScale As Single, ByVal fMaximumScale As Single, ByVal nSegmentsBack As Integer, ByRef afTSI() As Single) As Boolean
        Const cPROCEDURE As String = "indTSA"

        Dim nStartIndex As Integer
        Dim nSegmentStart As Integer
        Dim nSegmentEnd As Integer
        Dim nInnerIndex As Integer
        Dim nCalcRecord As Integer
        Dim nDataEndRec As Integer
        Dim fTotal As Single
        Dim fUpper As Single
        Dim fLower As Single
        Dim afLowestLow() As Single
        Dim afHighestHigh() As Single
        Dim afRange() As Single
        Dim afDataForScaling() As Single
        Dim afValues() As Single
        Dim oDPCalcTimeframe As CNSDPBase
        Dim nCalcSegmentIndex As Integer
        Dim bTSAToAcceleratedScale As Boolean
        Dim nDataForAutomaticScalingNumBars As Integer
        Dim sNativeInfo As String = String.Empty

        Try
            ' The function returns False unless goSecurity grants ProfitView authorization.
            If goSecurity.AuthorizedProfitView = False Then
                Return Nothing
            End If

            ' Rescaling to 0-100 happens only when both fMinimumScale and fMaximumScale are
            ' non-zero, even when bAutomaticScaling is set. Otherwise raw values are written.
            bTSAToAcceleratedScale = fMinimumScale <> 0 AndAlso fMaximumScale <> 0

            If nMethod > 3 Then
                Return Nothing
            End If

            If nSegments <= 0 Then Return Nothing
            If nSegmentsBack < 0 Then Return Nothing
            If nPeriodicity < 0 Then Return Nothing

            ' Timeframe 0 with no symbol reuses oDP itself. Other values map to a relative or
            ' fixed period in GetDTSymbolAndTimeframe.
            oDPCalcTimeframe = GetDTSymbolAndTimeframe(oDP, "", nPeriodicity)
            If oDPCalcTimeframe Is Nothing Then
                Return Nothing
            End If

            nDataForAutomaticScalingNumBars = nAutomaticBars
            If nDataForAutomaticScalingNumBars <= 0 Then
                Return Nothing
            End If

            ' check the mode of scaling and the requested method of TSA
            If bAutomaticScaling Then
                ' Method 1 measures change, so its bounds come from first differences of the data,
                ' with element 0 left at 0.
                If nMethod = 1 Then
                    ' create a temp vector for difference between consecutive points 
                    ReDim afDataForScaling(afData.Length - 1)

                    For nCalcSegmentIndex = 1 To afDataForScaling.Length - 1
                        afDataForScaling(nCalcSegmentIndex) = afData(nCalcSegmentIndex) - afData(nCalcSegmentIndex - 1)
                    Next
                Else
                    ' segments are the input data themself
                    afDataForScaling = afData
                End If

                ' lowest low
                If Not indLowestLow(0, afDataForScaling.Length, afDataForScaling, nDataForAutomaticScalingNumBars, afLowestLow) Then
                    Return Nothing
                End If

                ' highest high
                If Not indHighestHigh(0, afDataForScaling.Length, afDataForScaling, nDataForAutomaticScalingNumBars, afHighestHigh) Then
                    Return Nothing
                End If
            Else
                fLower = fMinimumScale
                fUpper = fMaximumScale
            End If

            nStartIndex = afData.Length
            If nStartIndex < 0 Then
                Return Nothing
            End If

            ReDim afTSI(afData.Length - 1)

            For nCalcSegmentIndex = 0 To nStartIndex - 1
                If bAutomaticScaling Then
                    ' Automatic scale, get the max and min value.
                    If nCalcSegmentIndex < afLowestLow.Length Then
                        fLower = afLowestLow(nCalcSegmentIndex)
                    End If
                    If nCalcSegmentIndex < afHighestHigh.Length Then
                        fUpper = afHighestHigh(nCalcSegmentIndex)
                    End If
                Else
                    fLower = fMinimumScale
                    fUpper = fMaximumScale
                End If

                fTotal = 0
                nDataEndRec = -1
                nSegmentEnd = nCalcSegmentIndex
                ' Maps the record to its bar on the calculation timeframe, then steps back
                ' nSegmentsBack + nSegments - 1 bars. With 3 segments and none back, the window
                ' starts two calculation bars earlier.
                nSegmentStart = oDPCalcTimeframe.FindRecordByDate(oDP.Date(nSegmentEnd)) - nSegmentsBack - (nSegments - 1)

                If nSegmentStart >= 0 Then
                    ' The start is mapped back to an oDP record by date. A negative start stays
                    ' negative and makes methods 1 to 3 yield 0.
                    nSegmentStart = oDP.FindRecordByDate(oDPCalcTimeframe.Date(nSegmentStart))
                End If

                If nSegmentsBack > 0 AndAlso nPeriodicity <> 0 Then
                    ' Shifting back by segments ends the window at the oDP record just before the
                    ' date of the shifted calculation bar.
                    nSegmentEnd = oDPCalcTimeframe.FindRecordByDate(oDP.Date(nSegmentEnd)) - (nSegmentsBack - 1)

                    If nSegmentEnd > 0 Then
                        nSegmentEnd = oDP.FindRecordByDate(oDPCalcTimeframe.Date(nSegmentEnd)) - 1
                    End If
                End If

                ' Method 0 takes the value at the window end, 1 the change per record across the
                ' window, 2 the mean, and 3 the median.
                Select Case nMethod

                    Case 0
                        nDataEndRec = nSegmentEnd

                        If nDataEndRec >= 0 AndAlso nDataEndRec < afData.Length Then
                            fTotal = afData(nDataEndRec)
                        End If

                    Case 3
                        If nSegmentEnd >= 0 AndAlso nSegmentStart >= 0 AndAlso nSegmentEnd >= nSegmentStart Then
                            ReDim afValues(nSegmentEnd - nSegmentStart)

                            For nInnerIndex = nSegmentStart To nSegmentEnd
                                afValues(nInnerIndex - nSegmentStart) = afData(nInnerIndex)
                            Next
                            Array.Sort(afValues)
                            fTotal = afValues(afValues.Length \ 2)

                            If afValues.Length Mod 2 = 0 Then
                                ' An even count averages the two middle values. Sorted values 1,
                                ' 3, 5 and 7 give (5+3)/2 = 4.
                                fTotal = (fTotal + afValues((CInt(afValues.Length / 2)) - 1)) / 2
                            End If
                        End If

                    Case 1
                        If nSegmentEnd >= 0 AndAlso nSegmentStart >= 0 AndAlso nSegmentEnd >= nSegmentStart Then
                            fTotal = (afData(nSegmentEnd) - afData(nSegmentStart)) / (nSegmentEnd - nSegmentStart + 1)
                        End If

                    Case 2
                        If nSegmentEnd >= 0 AndAlso nSegmentStart >= 0 AndAlso nSegmentEnd >= nSegmentStart Then
                            For nInnerIndex = nSegmentStart To nSegmentEnd
                                fTotal += (afData(nInnerIndex)) / (nSegmentEnd - nSegmentStart + 1)
                            Next
                        End If
                End Select

                ' Equal bounds would divide by zero, so the entry is left at 0 from the ReDim.
                If fUpper = fLower AndAlso bTSAToAcceleratedScale Then
                ElseIf bTSAToAcceleratedScale Then
                    ' Gives the position between the bounds as a percentage, rounded by CInt and
                    ' clamped. Bounds of 10 and 30 with a value of 25 give 75.
                    fTotal = CInt(((fTotal - fLower) / (fUpper - fLower)) * 100)
                    fTotal = Math.Max(fTotal, 0)
                    fTotal = Math.Min(fTotal, 100)

                    afTSI(nCalcSegmentIndex) = fTotal
                Else
                    afTSI(nCalcSegmentIndex) = fTotal
                End If
            Next

            Return True
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns data for the requested symbol and timeframe, falling back to oDP's own symbol and
    ''' period where they are not given.
    ''' </summary>
    Private Function GetDTSymbolAndTimeframe(ByVal oDP As CNSDPBase, ByVal sSymbol As String, ByVal nTimeframe As Integer) As CNSDPBase
        Dim nPeriodicity As enuPeriodicity
        Dim nCompression As Short
        Dim nIndex As Integer
        Dim nCurrentPeriodIndex As Integer
        Dim nNewPeriodIndex As Integer
        Dim oNewInstrumentPeriod As CPeriod

        nCurrentPeriodIndex = -1

        ' An empty symbol with timeframe 0 returns the same data object without a lookup.
        If sSymbol = "" AndAlso nTimeframe = 0 Then
            Return oDP
        End If

        sSymbol = CStr(IIf(sSymbol.Length > 0, sSymbol, oDP.Symbol))
        nPeriodicity = oDP.Periodicity
        nCompression = oDP.Compression

        If nTimeframe <> 0 Then
            If nTimeframe > 3 Then
                ' Codes 4 to 9 select fixed periods. Any code above 9 matches no case and keeps
                ' oDP's own period.
                Select Case nTimeframe
                    Case 4
                        oNewInstrumentPeriod = New CPeriod(enuPeriodicity.enuPeriodMinutes, 5)
                    Case 5
                        oNewInstrumentPeriod = New CPeriod(enuPeriodicity.enuPeriodMinutes, 15)
                    Case 6
                        oNewInstrumentPeriod = New CPeriod(enuPeriodicity.enuPeriodMinutes, 30)
                    Case 7
                        oNewInstrumentPeriod = New CPeriod(enuPeriodicity.enuPeriodMinutes, 60)
                    Case 8
                        oNewInstrumentPeriod = New CPeriod(enuPeriodicity.enuPeriodDaily, 1)
                    Case 9
                        oNewInstrumentPeriod = New CPeriod(enuPeriodicity.enuPeriodWeekly, 1)
                End Select
            Else
                ' Codes 3 and below are steps through goVote's period list, starting from the
                ' entry that matches oDP's periodicity and compression.
                For nIndex = 0 To goVote.NumPeriods - 1
                    If oDP.Periodicity = goVote.Period(nIndex).Periodicity AndAlso _
                        oDP.Compression = goVote.Period(nIndex).Compression Then
                        nCurrentPeriodIndex = nIndex
                        Exit For
                    End If
                Next nIndex

                If nCurrentPeriodIndex < 0 Then
                    ' explicit DP period is specified and  cannot be determned
                    ' so we fail!
                    Return Nothing
                End If

                ' For example, if oDP matches entry 2, a code of 1 selects entry 3. A step outside
                ' the list fails with Nothing.
                nNewPeriodIndex = nCurrentPeriodIndex + nTimeframe

                If nNewPeriodIndex < 0 Or nNewPeriodIndex >= goVote.NumPeriods Then
                    Return Nothing
                Else
                    oNewInstrumentPeriod = goVote.Period(nNewPeriodIndex)
                End If
            End If

            ' if any program flow above found the new period to be used - switch to it
            If Not oNewInstrumentPeriod Is Nothing Then
                nPeriodicity = oNewInstrumentPeriod.Periodicity
                nCompression = oNewInstrumentPeriod.Compression
            End If
        End If

        ' The data is fetched again with the chosen symbol, periodicity and compression.
        oDP = oDP.GetDPEx(sSymbol, Nothing, Nothing, -1, nPeriodicity, nCompression)

        Return oDP
    End Function
End Class
