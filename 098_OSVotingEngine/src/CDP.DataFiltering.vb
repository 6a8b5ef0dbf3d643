' Derives higher-timeframe and aligned copies of a price series, finds bars by time-bar offset or
' by date, and repairs or removes bad OHLC records. The data lives in parallel arrays (open, high,
' low, close, volume, date, TBO, open interest) that share one index and the count mlNumRec, so
' each change must touch all of them together. Child series are new CDP instances filled with
' cloned copies of these arrays under a different trade period, optionally with re-stamped dates.
' CreateAlignedDP builds one child per alignment offset and copies their prices back onto a copy
' of this series. Lookups and filtering hold moDataLock, and filtering ends by trimming the arrays
' through ResizeArrays.
Option Strict On
Option Explicit On

Imports EldeLin
Imports OSUtility
Imports System.Runtime.InteropServices

Partial Public Class CDP
  Inherits COTDPBase

#Region " Local Variables "


#End Region

#Region " Child Data Periods "

  ''' <summary>
  ''' Builds a copy of this series that reports the upper periodicity and compression and uses a
  ''' trade period shifted by nOffset. When bDatesToUpperInterval is set, it also moves every date
  ''' forward to the end of the upper interval that contains it. If FilterNativeException accepts an
  ''' exception, the exception is logged and the function ends without a Return, so the caller gets
  ''' Nothing.
  ''' </summary>
  Public Overrides Function CreateChildDP(ByVal nUpperPeriodicity As enuPeriodicity, ByVal nUpperCompression As Short, ByVal nUpperBasePeriodicity As enuPeriodicity, ByVal nUpperBaseCompression As Short, ByVal nOffset As Integer, ByVal bDatesToUpperInterval As Boolean) As CNSDPBase

    Dim sNativeInfo As String = String.Empty

    Try
      Dim oChildDP As New CDP

      ' A negative offset is treated as no shift, so the trade-period lookup below always gets a
      ' value of zero or more.
      If nOffset < 0 Then
        nOffset = 0
      End If

      ' This trade period is keyed on the upper base periodicity and the offset, and it is handed
      ' to the child as its own session calendar.
      Dim oTradePeriod As INSTradePeriodPC = modUtilityMain.goTradePeriodMgr.GetReferenceEx(msSymbol, moTradePeriodPC.Country, moTradePeriodPC.Exchange, nUpperBasePeriodicity, nUpperBaseCompression, nUpperBasePeriodicity, nUpperBaseCompression, enuNSTimeZone.enuTZSystem, nOffset, moPeriod.BasePeriodicity, False, Nothing)

      oChildDP.Initialize(msSymbol, msCountry, msExchange, mnSymbolType, mdTickSize, CType(New CPeriod(nUpperPeriodicity, nUpperCompression), IPeriod), oTradePeriod, moDPMgr, moCOTCmdtyData, moSeasonalityData, True)
      oChildDP.ProfitData = ProfitData
      oChildDP.OptionData = OptionData

      Dim oAlignTradePeriod As INSTradePeriodPC
      Dim nAlignOffset As Integer
      Dim nBasePeriodicity As enuPeriodicity
      Dim nBaseCompression As Short

      ' Each array is cloned, so the child gets new arrays and later edits or filtering on either
      ' series do not change the other.
      oChildDP.AddBarsToDP(mlNumRec, DirectCast(mafOpen.Clone(), Single()), DirectCast(mafHigh.Clone(), Single()), DirectCast(mafLow.Clone(), Single()), _
                           DirectCast(mafClose.Clone(), Single()), DirectCast(mafVolume.Clone(), Single()), DirectCast(madDate.Clone(), Date()), _
                           DirectCast(mafOpenInt.Clone(), Single()), mbAdjustDailyData, False)
      ' Trims the child's arrays to the number of bars it actually holds.
      oChildDP.ResizeArrays(True, oChildDP.NumRec)

      If bDatesToUpperInterval Then
        ' Time-based periods other than minutes align on their own periodicity and compression;
        ' minute and non-time-based periods use their base values.
        nBasePeriodicity = If(moPeriod.TimeBased AndAlso moPeriod.Periodicity <> enuPeriodicity.enuPeriodMinutes, moPeriod.Periodicity, moPeriod.BasePeriodicity)
        nBaseCompression = If(moPeriod.TimeBased AndAlso moPeriod.Periodicity <> enuPeriodicity.enuPeriodMinutes, moPeriod.Compression, moPeriod.BaseCompression)

        ' Weekly upper over daily base: the offset counts days, and -1 wraps to 4, the last of
        ' five trading days. Example: offset 0 gives -1, which becomes 4.
        If nUpperBasePeriodicity = enuPeriodicity.enuPeriodWeekly AndAlso nUpperBaseCompression = 1 AndAlso nBasePeriodicity = enuPeriodicity.enuPeriodDaily AndAlso nBaseCompression = 1 Then
          nAlignOffset = nOffset - 1
          If nAlignOffset < 0 Then
            nAlignOffset = 4
          End If

        ElseIf nUpperBasePeriodicity = nBasePeriodicity Then
          ' Same periodicity: the offset steps back by one base bar and wraps within the upper
          ' compression. Example: upper compression 60, base 5, offset 0 gives -5, which becomes
          ' 55.
          nAlignOffset = nOffset - nBaseCompression
          If nAlignOffset < 0 Then
            nAlignOffset = nUpperBaseCompression - nBaseCompression
          End If

        Else
          nAlignOffset = nOffset - nBaseCompression
          If nAlignOffset < 0 Then
            ' Different periodicities: the wrap is taken from the number of base bars in the gap
            ' after the child's last bar. Example: 6 bars between the last date and the next trade
            ' date at compression 1 gives 6*1-1 = 5.
            Dim dLastDate As Date = oChildDP.Date(oChildDP.NumRec - 1)
            Dim dNextDate As Date = oTradePeriod.NextTradeDate(dLastDate)
            nAlignOffset = moTradePeriodPC.NumTradeBarsBetween(dLastDate, dNextDate) * nBaseCompression - nBaseCompression
          End If
        End If

        ' This second trade period is offset so that NextTradeDate returns the close of the upper
        ' interval each date falls in.
        oAlignTradePeriod = modUtilityMain.goTradePeriodMgr.GetReferenceEx(msSymbol, moTradePeriodPC.Country, moTradePeriodPC.Exchange, nUpperBasePeriodicity, nUpperBaseCompression, nUpperBasePeriodicity, nUpperBaseCompression, enuNSTimeZone.enuTZSystem, nAlignOffset, nBasePeriodicity, False, Nothing)

        ' Dates are rewritten in place; the prices keep the values copied from this series.
        For nRec As Integer = 0 To oChildDP.NumRec - 1
          oChildDP.SetDate(nRec, oAlignTradePeriod.NextTradeDate(oChildDP.Date(nRec)))
        Next
      End If

      Return oChildDP

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      ' The native stack text collected by the exception filter is added to the managed trace.
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try

  End Function

  ''' <summary>
  ''' Groups daily bars into weekly bars. A week ends on the weekday of dAlignToDate, or earlier
  ''' when the next bar is at least seven days after the week's first bar. It returns Nothing unless
  ''' this series is daily and the request is weekly.
  ''' </summary>
  Private Function CreateChildDPWeekly(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dAlignToDate As Date) As CDP

    Dim oChildDP As CDP
    Dim oTradePeriod As INSTradePeriodPC
    Dim tsWeek As TimeSpan
    Dim fOpen As Single = Single.NaN
    Dim fHigh As Single
    Dim fLow As Single
    Dim fClose As Single
    Dim fVolume As Single
    Dim i As Integer
    Dim nWeekStart As Integer = -1

    If moPeriod.Periodicity <> enuPeriodicity.enuPeriodDaily OrElse nPeriodicity <> enuPeriodicity.enuPeriodWeekly Then
      Return Nothing
    End If

    tsWeek = New TimeSpan(7, 0, 0, 0)
    oChildDP = New CDP
    oTradePeriod = moDPMgr.GetTradePeriod(msSymbol, msCountry, msExchange, nPeriodicity, nCompression)
    oChildDP.Initialize(msSymbol, msCountry, msExchange, mnSymbolType, mdTickSize, CType(New CPeriod(nPeriodicity, nCompression), IPeriod), oTradePeriod, moDPMgr, moCOTCmdtyData, moSeasonalityData, True)
    oChildDP.ProfitData = ProfitData
    oChildDP.OptionData = OptionData

    ' fOpen set to NaN means no week is open; the first bar after a close starts the next week and
    ' records its index in nWeekStart.
    For i = 0 To mlNumRec - 1
      If Single.IsNaN(fOpen) Then
        fOpen = mafOpen(i)
        fHigh = mafHigh(i)
        fLow = mafLow(i)
        fVolume = mafVolume(i)
        nWeekStart = i
      Else
        If mafHigh(i) > fHigh Then
          fHigh = mafHigh(i)
        End If
        If mafLow(i) < fLow Then
          fLow = mafLow(i)
        End If
        fVolume += mafVolume(i)
      End If

      fClose = mafClose(i)

      ' Example with alignment on Friday: Monday to Friday closes on Friday. If Friday is a
      ' holiday, the next Monday is 7 days after the first Monday, so the week closes on Thursday.
      ' Each weekly bar takes the date and TBO of its last day, and its open interest is 0.
      If madDate(i).DayOfWeek = dAlignToDate.DayOfWeek OrElse (i < mlNumRec - 1 AndAlso madDate(i + 1) >= madDate(nWeekStart) + tsWeek) Then
        oChildDP.AddBar(madDate(i), malTBO(i), fOpen, fHigh, fLow, fClose, fVolume, 0, False)
        fOpen = Single.NaN
        nWeekStart = -1
      End If
    Next

    ' After the loop, i equals mlNumRec, so i - 1 is the last daily bar, and an unfinished week is
    ' still added. With no records, fOpen stays NaN and nothing is added.
    If Not Single.IsNaN(fOpen) Then
      oChildDP.AddBar(madDate(i - 1), malTBO(i - 1), fOpen, fHigh, fLow, fClose, fVolume, 0, False)
    End If

    oChildDP.ResizeArrays(True, oChildDP.NumRec)

    Return oChildDP

  End Function

  ''' <summary>
  ''' With any method other than enuAlign, this delegates to CreateChildDP with offset 0, and dates
  ''' are moved to the upper interval only for enuUseCurrentBar. With enuAlign, it returns a series
  ''' at this series' own resolution whose prices come from upper-timeframe bars built at each bar's
  ''' own alignment offset.
  ''' </summary>
  Public Overrides Function CreateAlignedDP(ByVal nUpperPeriodicity As enuPeriodicity, ByVal nUpperCompression As Short, ByVal nUpperBasePeriodicity As enuPeriodicity, ByVal nUpperBaseCompression As Short, ByVal nTimeframeMethod As enuHigherTimeframesMethod) As CNSDPBase

    Dim nPosition As Integer
    Dim sNativeInfo As String = String.Empty

    Try
      If nTimeframeMethod <> enuHigherTimeframesMethod.enuAlign Then
        Return CType(CreateChildDP(nUpperPeriodicity, nUpperCompression, nUpperBasePeriodicity, nUpperBaseCompression, 0, nTimeframeMethod = enuHigherTimeframesMethod.enuUseCurrentBar), COTDPBase)
      End If

      Dim nAlignOffset As Integer
      Dim oPeriod As CPeriod
      Dim oAlignedDP As CDP
      Dim oChildDP As CDP = Nothing
      Dim oChildDPs As New Dictionary(Of Integer, CDP)

      oPeriod = New CPeriod(nUpperBasePeriodicity, nUpperBaseCompression, nUpperBasePeriodicity, nUpperBaseCompression, String.Empty)

      ' Each distinct offset gets one child, kept in the dictionary, so a long series builds only
      ' as many children as there are different offsets rather than one per bar.
      For i As Integer = 0 To mlNumRec - 1
        nAlignOffset = CStrategyBlockUtils.CalcAlignedDateOffset(Me, madDate(i), oPeriod, False, nPosition, Nothing)
        If Not oChildDPs.ContainsKey(nAlignOffset) Then
          oChildDP = CType(CreateChildDP(nUpperPeriodicity, nUpperCompression, nUpperBasePeriodicity, nUpperBaseCompression, nAlignOffset, False), CDP)
          oChildDPs.Add(nAlignOffset, oChildDP)
        End If
      Next

      ' Copy at this series' own period with no offset and no date change; its prices are
      ' overwritten below.
      oAlignedDP = CType(CreateChildDP(moPeriod.Periodicity, moPeriod.Compression, moPeriod.BasePeriodicity, moPeriod.BaseCompression, 0, False), CDP)

      For i As Integer = 0 To oAlignedDP.NumRec - 1
        nAlignOffset = CStrategyBlockUtils.CalcAlignedDateOffset(Me, oAlignedDP.Date(i), oPeriod, False, nPosition, Nothing)
        ' The offset is computed again for each bar of the copy to pick the matching child. Bars
        ' whose child has no record at that date keep their own prices.
        If oChildDPs.TryGetValue(nAlignOffset, oChildDP) Then
          Dim nRec As Integer = oChildDP.FindRecordByDate(oAlignedDP.Date(i))
          If nRec >= 0 AndAlso nRec < oChildDP.NumRec Then
            oAlignedDP.SetPrice(i, oChildDP.Open(nRec), oChildDP.High(nRec), oChildDP.Low(nRec), oChildDP.Close(nRec), oChildDP.Volume(nRec), oChildDP.OpenInt(nRec))
          End If
        End If
      Next

      Return oAlignedDP

    Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try

  End Function

  ''' <summary>
  ''' Builds a text key of the form offset;periodicity;compression. Example: offset 3 with
  ''' compression 2 gives "3;&lt;periodicity as integer&gt;;2".
  ''' </summary>
  Private Function PCKey(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nOffset As Integer) As String
    Return nOffset.ToString() & ";" & CInt(nPeriodicity).ToString() & ";" & nCompression.ToString()
  End Function

#End Region

  ''' <summary>
  ''' The manager receives this series' symbol, country, exchange and type and fills in the
  ''' confirming symbol's values through the ByRef parameters.
  ''' </summary>
  Private Sub GetConfirmingSymbolOT(ByVal nType As enuDPConfirmation, ByRef sSymbol As String, ByRef sCountry As String, ByRef sExchange As String, ByRef nSymbolType As enuSymbolType)
    moDPMgr.GetConfirmingSymbolOT(nType, msSymbol, msCountry, msExchange, mnSymbolType, sSymbol, sCountry, sExchange, nSymbolType)
  End Sub

#Region " Private Properties & Methods "

  ' Find the record with the specified timebar offset.  Returns the array index
  ' value for the record.
  Private Function FindTBO(ByVal lTBO As Integer) As Integer

    ' Static inside an instance method, so each CDP keeps its own last-found index between calls.
    ' A run of sequential lookups then hits the cache instead of searching. The writer lock is
    ' taken because the call updates this cache.
    Static lFoundIndex As Integer

    moDataLock.AcquireWriterLock(TIMEOUT)
    Try

      ' The cache is used only when it is above zero and within the current record count.
      If lFoundIndex > 0 And lFoundIndex <= mlNumRec - 1 Then
        If malTBO(lFoundIndex) = lTBO Then
          Return lFoundIndex
        End If
      End If

      ' The next index is tried as well, for callers that step forward one bar at a time.
      If lFoundIndex > 0 And (lFoundIndex + 1) <= (mlNumRec - 1) Then
        If malTBO(lFoundIndex + 1) = lTBO Then
          lFoundIndex += 1
          Return lFoundIndex
        End If
      End If

      ' Called with bExactMatch False: when there is no exact match, the result is the index of
      ' the last TBO below the target, or -1 when the target is below every entry. That result is
      ' also stored as the new cache.
      lFoundIndex = FindTBOBinarySearch(lTBO, 0, mlNumRec - 1, False)

      Return lFoundIndex

    Finally
      moDataLock.ReleaseWriterLock()

    End Try

  End Function

  'Binary search a TBO Array for an exact match.
  Private Function FindTBOBinarySearch(ByVal lTBO As Integer, ByVal nStart As Integer, ByVal nEnd As Integer, ByVal bExactMatch As Boolean) As Integer

    Dim nMid As Integer

    moDataLock.AcquireReaderLock(TIMEOUT)
    Try

      ' The range is empty, so nStart is the insertion point. Example: for TBOs [10,20,30],
      ' searching 25 narrows to start 2, end 1 and returns 1; searching 5 returns -1.
      If nEnd < nStart Then
        Return CType(IIf(bExactMatch, -1, nStart - 1), Integer)
      End If

      ' The / operator gives a Double and CType rounds half to even, so (0+3)/2 = 1.5 becomes 2
      ' and (0+1)/2 = 0.5 becomes 0. The midpoint always stays within the range.
      nMid = CType((nEnd + nStart) / 2, Integer)

      If lTBO < malTBO(nMid) Then
        Return FindTBOBinarySearch(lTBO, nStart, nMid - 1, bExactMatch)

      ElseIf lTBO > malTBO(nMid) Then
        Return FindTBOBinarySearch(lTBO, nMid + 1, nEnd, bExactMatch)

      Else '(lTBO = ma_lTBO(Mid))
        Return nMid

      End If

    Finally
      moDataLock.ReleaseReaderLock()
    End Try

  End Function


  Private Function FindDateBinarySearch(ByVal adDate() As Date, ByVal dDate As Date, _
                                        ByVal lStart As Integer, ByVal lEnd As Integer, _
                                        ByVal bExactMatch As Boolean) As Integer

    Dim lMid As Integer

    moDataLock.AcquireReaderLock(TIMEOUT)
    Try
      If lEnd < lStart Then
        Return CType(IIf(bExactMatch, -1, lStart - 1), Integer)
      End If

      lMid = CType((lEnd + lStart) / 2, Integer)

      ' Dates count as equal when their OLE Automation day values differ by less than
      ' DATE_EPSILON. This absorbs tiny time differences that the < and > comparisons would
      ' otherwise treat as different dates.
      If (Math.Abs(dDate.ToOADate() - adDate(lMid).ToOADate()) < DATE_EPSILON) Then
        Return lMid

      ElseIf dDate < adDate(lMid) Then
        Return FindDateBinarySearch(adDate, dDate, lStart, lMid - 1, bExactMatch)

      ElseIf dDate > adDate(lMid) Then
        Return FindDateBinarySearch(adDate, dDate, lMid + 1, lEnd, bExactMatch)

      Else
        Debug.Assert(False, "I don't expect this to ever happen.")

      End If
    Finally
      moDataLock.ReleaseReaderLock()

    End Try
  End Function

  'Check two chache entries to see if this is the record, else decend into a binary search
  Private Function FindDate(ByVal adDate() As Date, ByVal dDate As Date) As Integer

    ' Uses the same cache pattern as FindTBO, with its own Static index per instance. The cache
    ' checks compare dates exactly, while the fallback search allows the epsilon.
    Static lFoundIndex As Integer

    moDataLock.AcquireWriterLock(TIMEOUT)
    Try

      ' The cached index is checked against whichever array is passed in, so the cache assumes
      ' calls keep using the same date array.
      If lFoundIndex > 0 And lFoundIndex <= mlNumRec - 1 Then
        If adDate(lFoundIndex) = dDate Then
          Return lFoundIndex
        End If
      End If

      If lFoundIndex > 0 And (lFoundIndex + 1) <= (mlNumRec - 1) Then
        If adDate(lFoundIndex + 1) = dDate Then
          lFoundIndex += 1
          Return lFoundIndex
        End If
      End If

      ' The search runs with inexact matching, so a date between bars returns the index of the bar
      ' before it, and a date before the first bar returns -1.
      lFoundIndex = FindDateBinarySearch(adDate, dDate, 0, mlNumRec - 1, False)

      Return lFoundIndex

    Finally
      moDataLock.ReleaseWriterLock()

    End Try

  End Function

#Region " Data Filtering Routines "

  ''' <summary>
  ''' Checks and corrects records from lStartRec onward, using the cleaning strategy chosen in the
  ''' global settings. It runs under the writer lock because records may be changed or removed.
  ''' </summary>
  Private Sub FilterData(ByVal lStartRec As Integer)
    Dim lNumRec As Integer

    moDataLock.AcquireWriterLock(TIMEOUT)
    Try
      lNumRec = mlNumRec
      ' The filters compare each bar with the one before it, so record 0 cannot be checked that
      ' way. It is only range-checked by ValidateBar, and the filters then start at 1.
      If lStartRec <= 0 Then
        lStartRec = 1

        If mlNumRec > 0 Then
          ValidateBar(mafOpen(0), mafHigh(0), mafLow(0), mafClose(0))

        End If

      End If

      ' enuDefault and enuVT7 share one routine that differs only in band width. enuOT2008 also
      ' removes records.
      Select Case modUtilityMain.goGlobals.BadTicksFilter
        Case enuBadTicksFilter.enuDefault
          FilterDataDefault(lStartRec, False)

        Case enuBadTicksFilter.enuVT7
          FilterDataDefault(lStartRec, True)

        Case enuBadTicksFilter.enuOT2008
          FilterDataOT2008(lStartRec)

        Case Else
          Debug.Assert(False)

      End Select

      ' If the filter changed mlNumRec, the arrays are trimmed to the new count so that all
      ' parallel arrays keep the same length.
      If mlNumRec <> lNumRec Then
        ResizeArrays(True, mlNumRec)
      End If

    Finally
      moDataLock.ReleaseWriterLock()

    End Try
  End Sub

  ''' <summary>
  ''' Repairs a single bar in place. Any price below 5% or above 20 times the average of its four
  ''' prices is replaced by that average, and high and low are then widened to cover open and close.
  ''' An average of zero leaves the bar as it is. Example: O=10 H=11 L=9 C=1000 gives an average of
  ''' 257.5 and a range of 12.875 to 5150, so O, H and L become 257.5 and then H becomes 1000.
  ''' </summary>
  Private Sub ValidateBar(ByRef fOpen As Single, ByRef fHigh As Single, ByRef fLow As Single, ByRef fClose As Single)

    Dim fAvg As Single
    Dim fMin As Single
    Dim fMax As Single

    fAvg = (fOpen + fHigh + fLow + fClose) / 4

    If fAvg = 0 Then GoTo ExitSub

    ' These limits are derived from the average, so the check scales with the price level of the
    ' symbol.
    fMin = fAvg * 0.05! '5% of avg
    fMax = fAvg * 20

    If (fOpen < fMin) OrElse (fOpen > fMax) Then
      fOpen = fAvg
    End If

    If (fHigh < fMin) OrElse (fHigh > fMax) Then
      fHigh = fAvg
    End If

    If (fLow < fMin) OrElse (fLow > fMax) Then
      fLow = fAvg
    End If

    If (fClose < fMin) OrElse (fClose > fMax) Then
      fClose = fAvg
    End If

    ' Clamping the low first and the high second means the final bar always satisfies low <= open,
    ' close <= high.
    If fOpen < fLow Then fLow = fOpen
    If fClose < fLow Then fLow = fClose
    If fHigh < fLow Then fLow = fHigh

    If fOpen > fHigh Then fHigh = fOpen
    If fClose > fHigh Then fHigh = fClose
    If fLow > fHigh Then fHigh = fLow

  ExitSub:

  End Sub

  ''' <summary>
  ''' For each bar, open and close are first clamped into the bar's own high-low range. When
  ''' bad-tick filtering is on, any price outside a band set by the previous bar is then replaced,
  ''' but only if the next bar's same price lies inside the band. This means a sustained move is
  ''' kept and only a single-bar spike is corrected.
  ''' </summary>
  Private Sub FilterDataDefault(ByVal lStartRec As Integer, ByVal bVT As Boolean)

    Dim fAvgClose As Single
    Dim fLowOpen As Single
    Dim lRecNum As Integer
    Dim fTickBandHigh As Single = 1.5
    Dim fTickBandLow As Single = 0.5
    Dim fHigh As Single         'for logging purposes
    Dim fLow As Single          'for logging purposes
    Dim fOpen As Single         'for logging purposes
    Dim fClose As Single        'for logging purposes
    Dim bDirty As Boolean

    ' The default band runs from half the previous low to 1.5 times the previous high. VT
    ' filtering on non-minute data widens it to 0.02 and 50 times.
    If bVT AndAlso Periodicity <> enuPeriodicity.enuPeriodMinutes Then
      'if VT filtering, then set tickbands to different values
      fTickBandLow = 0.02!
      fTickBandHigh = 50.0!
    End If

    If lStartRec <= 0 Then
      lStartRec = 1
    End If

    'we have to ignore the last record, as open may be > high, close may be price or 0
    For lRecNum = lStartRec To mlNumRec - 2

      fOpen = mafOpen(lRecNum)
      fHigh = mafHigh(lRecNum)
      fLow = mafLow(lRecNum)
      fClose = mafClose(lRecNum)

      bDirty = False

      ' Example: previous high 100 and low 90 give a band of 45 to 150. An open of 200 followed by
      ' a next open of 101 is replaced with the previous close. If the next open were 210, the 200
      ' would be kept.
      fAvgClose = mafHigh(lRecNum - 1) * fTickBandHigh
      fLowOpen = mafLow(lRecNum - 1) * fTickBandLow

      'ENSURE OPEN IS BETWEEN HIGH-LOW boundries
      If (mafOpen(lRecNum) <> 0) AndAlso (mafOpen(lRecNum) > mafHigh(lRecNum)) Then
        mafOpen(lRecNum) = mafHigh(lRecNum)
      End If

      If (mafOpen(lRecNum) <> 0) AndAlso (mafOpen(lRecNum) < mafLow(lRecNum)) Then
        mafOpen(lRecNum) = mafLow(lRecNum)
      End If

      'ENSURE CLOSE IS BETWEEN HIGH-LOW boundries
      If (mafClose(lRecNum) <> 0) AndAlso (mafClose(lRecNum) > mafHigh(lRecNum)) Then
        mafClose(lRecNum) = mafHigh(lRecNum)
      End If
      If mafClose(lRecNum) <> 0 Then
        If (mafClose(lRecNum) < mafLow(lRecNum)) Then
          mafClose(lRecNum) = mafLow(lRecNum)
        End If
      Else
        ' A zero close is replaced with the open, so the band check and the high/low rebuild do
        ' not see a zero price.
        mafClose(lRecNum) = mafOpen(lRecNum)
      End If
      If mbFilterBadTicks Then

        'Ensure the open is not out of the tick boundry, unless the open
        ' is the next tick  (most common for incremental data updates...)

        If mafOpen(lRecNum) > fAvgClose Or mafOpen(lRecNum) < fLowOpen Then
          ' The loop stops at mlNumRec - 2 because this check reads record lRecNum + 1.
          If mafOpen(lRecNum + 1) < fAvgClose And mafOpen(lRecNum + 1) > fLowOpen Then
            mafOpen(lRecNum) = mafClose(lRecNum - 1)
            bDirty = True
          End If
        End If

        'Ensure the high is not out of the tick boundry, unless the high
        ' is the next tick
        If mafHigh(lRecNum) > fAvgClose Or mafHigh(lRecNum) < fLowOpen Then
          If mafHigh(lRecNum + 1) < fAvgClose And mafHigh(lRecNum + 1) > fLowOpen Then
            mafHigh(lRecNum) = mafHigh(lRecNum - 1)
            bDirty = True
          End If
        End If

        'Ensure the low is not out of the tick boundry, unless the low
        ' is the next tick
        If mafLow(lRecNum) > fAvgClose Or mafLow(lRecNum) < fLowOpen Then
          If mafLow(lRecNum + 1) < fAvgClose And mafLow(lRecNum + 1) > fLowOpen Then
            mafLow(lRecNum) = mafLow(lRecNum - 1)
            bDirty = True
          End If
        End If

        'Ensure the close is not out of the tick boundry, unless the close
        ' is the next tick
        If mafClose(lRecNum) > fAvgClose Or mafClose(lRecNum) < fLowOpen Then
          If mafClose(lRecNum + 1) < fAvgClose And mafClose(lRecNum + 1) > fLowOpen Then
            mafClose(lRecNum) = mafOpen(lRecNum)
            bDirty = True
          End If
        End If
      End If

      'make sure high/low not incorrect
      mafHigh(lRecNum) = fMax(mafLow(lRecNum), fMax(mafClose(lRecNum), fMax(mafHigh(lRecNum), mafOpen(lRecNum))))
      ' High and low are rebuilt from all four prices, so any replacement above still leaves a
      ' consistent bar.
      mafLow(lRecNum) = fMin(mafLow(lRecNum), fMin(mafClose(lRecNum), fMin(mafHigh(lRecNum), mafOpen(lRecNum))))

      ' A bar is logged if a band fix happened or if the rebuild moved its high or low; the log
      ' shows the values from before and after.
      If bDirty OrElse _
          mafHigh(lRecNum) <> fHigh OrElse _
          mafLow(lRecNum) <> fLow Then
        TraceVerbose("{0} {1}/{2}, Possible bad tick on {3}, Original=O:{4} H:{5} L:{6} C:{7}, Corrected=O:{8} H:{9} L:{10} C:{11}", _
                     msSymbol, moPeriod.Periodicity, moPeriod.Compression, madDate(lRecNum), fOpen, fHigh, fLow, fClose, _
                     mafOpen(lRecNum), mafHigh(lRecNum), mafLow(lRecNum), mafClose(lRecNum))
      End If
    Next

    ' The last bar skips the band check and is only made consistent, because the newest record may
    ' still be forming.
    If mlNumRec > 0 Then

      lRecNum = mlNumRec - 1

      fOpen = mafOpen(lRecNum)
      fHigh = mafHigh(lRecNum)
      fLow = mafLow(lRecNum)
      fClose = mafClose(lRecNum)
      'make sure high/low not incorrect
      mafHigh(lRecNum) = fMax(mafLow(lRecNum), fMax(mafClose(lRecNum), fMax(mafHigh(lRecNum), mafOpen(lRecNum))))
      mafLow(lRecNum) = fMin(mafLow(lRecNum), fMin(mafClose(lRecNum), fMin(mafHigh(lRecNum), mafOpen(lRecNum))))

      If bDirty OrElse _
          mafHigh(lRecNum) <> fHigh OrElse _
          mafLow(lRecNum) <> fLow Then
        TraceVerbose("{0} {1}/{2}, Possible bad tick on {3}, Original=O:{4} H:{5} L:{6} C:{7}, Corrected=O:{8} H:{9} L:{10} C:{11}", _
                                 msSymbol, moPeriod.Periodicity, moPeriod.Compression, madDate(lRecNum), fOpen, fHigh, fLow, fClose, _
                                 mafOpen(lRecNum), mafHigh(lRecNum), mafLow(lRecNum), mafClose(lRecNum))
      End If

    End If 'NumRec > 0
  End Sub

  ''' <summary>
  ''' Works on local copies of each bar and writes them back only at the end. Records are removed
  ''' through NukeDay when all prices are zero, when two or more are zero and the close is zero,
  ''' when low ends above high, when the date is out of order or before 1900, or when the close
  ''' breaks the percentage band. A removal sets bDirtyDay on some paths, which forces the band to
  ''' be recalculated on the next bar.
  ''' </summary>
  Private Sub FilterDataOT2008(ByVal nStartRec As Integer)
    Dim i As Integer
    Dim bDirtyDay As Boolean = False
    Dim nCntZeroes As Integer
    Dim fMaxPctChangeThresh As Single = 0
    Dim fMinPctChangeThresh As Single = 0
    Dim fOpen As Single              'for logging purposes
    Dim fHigh As Single              'for logging purposes
    Dim fLow As Single               'for logging purposes
    Dim fClose As Single             'for logging purposes
    Dim dPrevCloseDate As Date

    For i = nStartRec To mlNumRec - 1
      ' A VB For loop evaluates its upper bound only once. Because NukeDay can remove records
      ' during the loop, this guard stops the loop at the current mlNumRec.
      If i >= mlNumRec Then Exit For
      fOpen = mafOpen(i)
      fHigh = mafHigh(i)
      fLow = mafLow(i)
      fClose = mafClose(i)

      If i > nStartRec Then
        dPrevCloseDate = madDate(i - 1)
      Else
        dPrevCloseDate = Nothing
      End If

      'translate things that are too small to zero

      Normalize(fOpen)
      ' Normalize can turn near-zero values into exact zero, so zeros are counted only after it
      ' runs.
      Normalize(fHigh)
      Normalize(fLow)
      Normalize(fClose)

      'zero check, since normalizing values to zero
      'eval 4 field zeros
      nCntZeroes = 0

      If fOpen = 0 Then
        nCntZeroes += 1
      End If

      If fHigh = 0 Then
        nCntZeroes += 1
      End If

      If fLow = 0 Then
        nCntZeroes += 1
      End If

      If fClose = 0 Then
        nCntZeroes += 1
      End If

      'eval 4 field zeros
      If nCntZeroes = 4 Then
        ' All four prices are zero. After NukeDay, i is moved back by one so the loop's increment
        ' examines the same index again.
        Log("{0} {1}/{2}, Bad data (zero prices) on {3}, record removed. O:{4} H:{5} L:{6} C:{7}", _
            msSymbol, moPeriod.Periodicity, moPeriod.Compression, madDate(i), mafOpen(i), mafHigh(i), mafLow(i), mafClose(i))

        bDirtyDay = True
        NukeDay(i)
        i = i - 1

        'next day
        Continue For

      ElseIf nCntZeroes > 1 Then
        'more than 1 zero is price, so set ohlc to close if close is non-zero
        If fClose <> 0 Then
          ' Two or three zero prices with a usable close: the bar is flattened to the close, so O
          ' = H = L = C.
          fOpen = fClose
          fHigh = fClose
          fLow = fClose

        Else
          Log("{0} {1}/{2}, Bad data (zome zero prices) on {3}, record removed. O:{4} H:{5} L:{6} C:{7}", _
              msSymbol, moPeriod.Periodicity, moPeriod.Compression, madDate(i), mafOpen(i), mafHigh(i), mafLow(i), mafClose(i))

          bDirtyDay = True
          NukeDay(i)
          i = i - 1

          'next day
          Continue For
        End If
      ElseIf nCntZeroes <> 0 Then
        'only one zero, fix it using known data
        If fOpen = 0 Then
          ' Example: with O=0 H=12 L=9 C=11 and a previous close of 13, open becomes 13 and is
          ' then capped to the high, 12. On record 0 the bar's own close is used instead.
          If i <> 0 Then
            fOpen = mafClose(i - 1)
          Else
            fOpen = fClose
          End If

          If fOpen > fHigh Then
            fOpen = fHigh
          End If

          If fOpen < fLow Then
            fOpen = fLow
          End If

        ElseIf fHigh = 0 Then
          ' A missing high or low is rebuilt from the other three prices. A missing close copies
          ' the open.
          fHigh = System.Math.Max(System.Math.Max(fOpen, fClose), fLow)

        ElseIf fLow = 0 Then
          fLow = System.Math.Min(System.Math.Min(fOpen, fClose), fHigh)

        ElseIf fClose = 0 Then
          fClose = fOpen
        End If
      End If

      'make sure that we havent garbled the OHLC
      If fOpen <> 0 AndAlso fOpen > fHigh Then
        fOpen = fHigh
      End If

      If fOpen <> 0 AndAlso fOpen < fLow Then
        fOpen = fLow
      End If

      If fClose <> 0 AndAlso fClose > fHigh Then
        fClose = fHigh
      End If

      If fClose <> 0 AndAlso fClose < fLow Then
        fClose = fLow
      End If

      ' After clamping, a low still above the high cannot be repaired, so the record is removed.
      If (fLow > fHigh) OrElse (fHigh < fLow) Then
        Log("{0} {1}/{2}, Bad data (bad high-low) on {3}, record removed. O:{4} H:{5} L:{6} C:{7}", _
            msSymbol, moPeriod.Periodicity, moPeriod.Compression, madDate(i), mafOpen(i), mafHigh(i), mafLow(i), mafClose(i))

        bDirtyDay = True
        NukeDay(i)
        i -= 1

        'next day
        Continue For
      End If

      ' Negative volume and open interest are set to zero rather than causing the record to be
      ' removed.
      If mafVolume(i) < 0 Then
        mafVolume(i) = 0
      End If

      If mafOpenInt(i) < 0 Then
        mafOpenInt(i) = 0
      End If

      'Check to see if date is in increasing order, commodity data has had
      'this problem

      If (madDate(i) < dPrevCloseDate) OrElse (madDate(i) < #1/1/1900#) Then
        ' On the first bar dPrevCloseDate is Nothing, which is Date.MinValue, so only the 1900
        ' floor applies there.
        Log("{0} {1}/{2}, Bad data (wrong date order) on {3} (Previous bar = {4})", _
            msSymbol, moPeriod.Periodicity, moPeriod.Compression, madDate(i), dPrevCloseDate)

        NukeDay(i)
        i = i - 1

        'next day
        Continue For
      End If

      ' A gap of 10 or more days since the previous bar also marks the band as stale.
      If (bDirtyDay = False) AndAlso (i > nStartRec) Then
        'if this is a valid datapoint, and the prev datapoint was invalid and the
        '  days gap is more than 10 days, then the prev datapoint was bogus, and we
        ' recalculate fAvgClose based on that supect datapoint, change close, if prevclose >=

        bDirtyDay = madDate(i).Subtract(madDate(i - 1)).TotalDays >= 10
      End If

      'recalc it every 10th record or if empty invalid date or its been a long time
      ' since we determined the banding.
      If ((i Mod 10.0!) = 0) OrElse (i = nStartRec) OrElse bDirtyDay Then
        ' The band is recalculated on every index that is a multiple of 10, on the first bar and
        ' when it is stale. It is built from this bar's close: with a close of 2, the ceiling is
        ' 102 and the floor is -98. For a negative close the signs swap so that the floor stays
        ' below the ceiling.
        If fClose >= 0 Then
          fMaxPctChangeThresh = fClose + fClose * 50
          fMinPctChangeThresh = fClose - fClose * 50

        Else

          fMinPctChangeThresh = fClose + fClose * 50
          fMaxPctChangeThresh = fClose - fClose * 50
        End If

        bDirtyDay = False
      End If

      If (mnSymbolType <> enuSymbolType.enuSymbolTypeFuture) AndAlso _
         (mnSymbolType <> enuSymbolType.enuSymbolTypeIndex) AndAlso _
         (mnSymbolType <> enuSymbolType.enuSymbolTypeStockSpread) Then
        'Had to turn this off for Indices like IUX, GSZ

        If (fClose >= fMaxPctChangeThresh) OrElse (fClose <= fMinPctChangeThresh) Then

          ' Futures, indices and stock spreads skip this check. For other symbol types, a close at
          ' or beyond the band removes the record.
          Log("{0} {1}/{2}, Bad data (high percentage change) on {3}, record removed. O:{4} H:{5} L:{6} C:{7}, Ceiling={8}, Floor={9}", _
              msSymbol, moPeriod.Periodicity, moPeriod.Compression, madDate(i), mafOpen(i), mafHigh(i), mafLow(i), mafClose(i), fMaxPctChangeThresh, fMinPctChangeThresh)

          NukeDay(i)
          i = i - 1
          'next day
          Continue For
        End If

      End If

      ' The log compares the stored array values with the corrected local values before they are
      ' written back.
      If (mafOpen(i) <> fOpen) OrElse (mafHigh(i) <> fHigh) OrElse (mafLow(i) <> fLow) OrElse (mafClose(i) <> fClose) Then
        TraceVerbose("{0} {1}/{2}, Possible bad tick on {3}, Original=O:{4} H:{5} L:{6} C:{7}, Corrected=O:{8} H:{9} L:{10} C:{11}", _
                     msSymbol, moPeriod.Periodicity, moPeriod.Compression, madDate(i), mafOpen(i), mafHigh(i), mafLow(i), mafClose(i), _
                     fOpen, fHigh, fLow, fClose)
      End If

      ' All four prices are written together, and only for records that passed every removal
      ' check.
      mafOpen(i) = fOpen
      mafHigh(i) = fHigh
      mafLow(i) = fLow
      mafClose(i) = fClose
    Next  'lRecNum
  End Sub

#End Region

#End Region

#Region " Private Methods "

  ''' <summary>
  ''' Resizes every parallel array to nSize elements and records that size as mnCapacity. With
  ''' bPreserve, existing values are kept, up to the new size.
  ''' </summary>
  Private Sub ResizeArrays(ByVal bPreserve As Boolean, ByVal nSize As Integer)


    moDataLock.AcquireWriterLock(TIMEOUT)
    Try
      ' With nSize 0 the preserve branch is skipped, and ReDim with an upper bound of -1 leaves
      ' every array empty, so nothing is kept.
      If bPreserve And nSize > 0 Then
        ReDim Preserve mafOpen(nSize - 1)
        ReDim Preserve mafHigh(nSize - 1)
        ReDim Preserve mafLow(nSize - 1)
        ReDim Preserve mafClose(nSize - 1)
        ReDim Preserve mafVolume(nSize - 1)
        ReDim Preserve madDate(nSize - 1)
        ' madCloseDate exists only for calculated or non-time-based periods, so it is resized only
        ' in those cases and only when moPeriod is set.
        If moPeriod IsNot Nothing Then
          If moPeriod.Calculated OrElse Not moPeriod.TimeBased Then
            ReDim Preserve madCloseDate(nSize - 1)
          End If
        End If
        ReDim Preserve malTBO(nSize - 1)
        ReDim Preserve mafOpenInt(nSize - 1)
      Else
        ReDim mafOpen(nSize - 1)
        ReDim mafHigh(nSize - 1)
        ReDim mafLow(nSize - 1)
        ReDim mafClose(nSize - 1)
        ReDim mafVolume(nSize - 1)
        ReDim madDate(nSize - 1)
        If moPeriod IsNot Nothing Then
          If moPeriod.Calculated OrElse Not moPeriod.TimeBased Then
            ReDim madCloseDate(nSize - 1)
          End If
        End If

        ReDim malTBO(nSize - 1)
        ReDim mafOpenInt(nSize - 1)

      End If
      ' mnCapacity always matches the array length just allocated, whichever branch ran.
      mnCapacity = nSize
    Finally
      moDataLock.ReleaseWriterLock()
    End Try
  End Sub

#End Region

End Class
