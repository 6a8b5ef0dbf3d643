' Holds one symbol's bar series in parallel arrays (dates, close dates, open, high, low, close,
' volume, open interest, TBO) and guards them with the moDataLock reader/writer lock. Record
' accessors read one index under the reader lock. ProcessDP takes the writer lock to re-check
' dates through moTradePeriodPC and to drop invalid and out-of-order bars by shifting every array
' down, then resizes and calls UpdateCalculations. Copy and CopyLastNumRec snapshot a slice under
' the reader lock, then load it into a new CDP and recalculate it. Close dates are kept only when
' the period is calculated or not time-based.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports EldeLin
Imports OSUtility.CPeriod

Partial Public Class CDP
    Inherits EldeLin.COTDPBase
    Implements IDisposable

    'These properties used by all classes;
    'Contains data about the period;
    'Contains data about the trade periods;

    'used by all data providers
    'This collection is by the calculation object to store calculation specific data;

    'For options

    'for pairs

    Public Overrides ReadOnly Property OpenInt(ByVal nRec As Integer) As Single
        Get
            ' Passed into the FilterNativeException call in the Catch filter and appended to the
            ' logged stack text; every public member below repeats this pattern.
            Dim sStackTrace As String = String.Empty

            ' The Catch handles an exception only when FilterNativeException returns True;
            ' otherwise it passes to the caller. When one is handled and logged, the getter falls
            ' off the end and returns 0.
            Try
                moDataLock.AcquireReaderLock(TIMEOUT)
                Try
                    ' nRec is not range-checked, so an index outside the array raises an exception
                    ' that goes to the filter. Releasing in Finally keeps the reader lock from
                    ' staying held when the read throws.
                    Return mafOpenInt(nRec)
                Finally
                    moDataLock.ReleaseReaderLock()
                End Try
            Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sStackTrace)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)
            End Try

        End Get
    End Property

    Public Overrides ReadOnly Property [Date](ByVal nRec As Integer) As Date
        Get
            Dim sStackTrace As String = String.Empty

            Try
                ' Same locked single-record read as OpenInt. A handled exception makes the getter
                ' return the default Date, which equals Date.MinValue, the marker ProcessDP uses
                ' for invalid bars.
                moDataLock.AcquireReaderLock(TIMEOUT)
                Try
                    Return madDate(nRec)
                Finally
                    moDataLock.ReleaseReaderLock()
                End Try
            Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sStackTrace)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)
            End Try

        End Get
    End Property

    Public Overrides ReadOnly Property CloseDate(ByVal nRec As Integer) As Date
        Get
            Dim sStackTrace As String = String.Empty

            Try
                ' This is the exact negation of the "Calculated OrElse Not TimeBased" test used in
                ' ProcessDP and Copy, so it rejects exactly the case where madCloseDate is never
                ' written. The throw happens before the lock is taken, and if the filter handles
                ' it the getter returns Date.MinValue.
                If Not moPeriod.Calculated AndAlso moPeriod.TimeBased Then
                    Throw New ApplicationException("CloseDate: Close bar date not valid for time-based timeframes.")
                End If

                moDataLock.AcquireReaderLock(TIMEOUT)
                Try
                    Return madCloseDate(nRec)
                Finally
                    moDataLock.ReleaseReaderLock()
                End Try
            Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sStackTrace)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)
            End Try

        End Get
    End Property

    Public Overrides Property ProfitData() As EldeLin.IProfitData
        Get
            Dim sStackTrace As String = String.Empty

            Try
                ' Returned without taking moDataLock, unlike the per-record accessors above.
                ProfitData = moProfitData
            Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sStackTrace)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)
            End Try

        End Get
        Set(ByVal oProfitData As EldeLin.IProfitData)
            ' Stores the caller's reference as given; Copy and CopyLastNumRec both hand this same
            ' reference to the new CDP.
            moProfitData = oProfitData
        End Set
    End Property

    Public Overrides Property OptionData() As EldeLin.IOptionable
        Get
            Dim sStackTrace As String = String.Empty

            Try
                ' Read without moDataLock; Copy passes this reference to the new CDP, while
                ' CopyLastNumRec does not.
                OptionData = moOptionData
            Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sStackTrace)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)
            End Try

        End Get
        Set(ByVal Value As EldeLin.IOptionable)
            moOptionData = Value
        End Set
    End Property

    Public Overrides ReadOnly Property SupportsOptions() As Boolean
        Get
            Dim sStackTrace As String = String.Empty

            Try
                ' With no option data the answer is False rather than a null-reference failure;
                ' otherwise the option data object decides.
                If moOptionData Is Nothing Then
                    SupportsOptions = False
                    Exit Property
                End If

                SupportsOptions = moOptionData.SupportsOptions
            Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sStackTrace)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)
            End Try

        End Get
    End Property

    Public Overrides ReadOnly Property Periodicity() As EldeLin.enuPeriodicity
        Get
            Dim sStackTrace As String = String.Empty

            Try
                ' Read from moPeriod with no null check; if moPeriod is Nothing the exception goes
                ' to the filter and, when handled, the default enum value is returned.
                Periodicity = moPeriod.Periodicity
            Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sStackTrace)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)
            End Try

        End Get
    End Property

    Public Overrides ReadOnly Property Period() As EldeLin.IPeriod
        Get
            Dim sStackTrace As String = String.Empty

            Try
                ' Hands out the period object itself, the same reference that Copy and
                ' CopyLastNumRec pass to Initialize.
                Period = moPeriod
            Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sStackTrace)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)
            End Try

        End Get
    End Property

    ''' <summary>
    ''' Re-checks and cleans the bar arrays from lStartRec on under one writer lock. With bCalcTBO,
    ''' each date goes through moTradePeriodPC.ValidateDate and its TBO is stored; rejected bars get
    ''' Date.MinValue and force validation. With validation on, invalid leading bars and
    ''' out-of-order bars are removed and the arrays are resized. UpdateCalculations(lStartRec) runs
    ''' in every case. bTraceData only controls logging of rejected dates.
    ''' </summary>
    Public Overrides Sub ProcessDP(ByVal bCalcTBO As Boolean, _
            ByVal bValidate As Boolean, _
            ByVal lStartRec As Integer, _
            ByVal bTraceData As Boolean)

        'make dirty

        Dim sStackTrace As String = String.Empty

        Dim lCnt As Integer
        Dim tDate As Date
        Dim nStart As Integer
        ' Declared once for the whole loop, so its value carries from one record to the next
        ' unless it is reseeded from malTBO.
        Dim nTBO As Integer

        Try
            ' Held for the whole pass so reader-locked accessors wait until dates, shifting and
            ' resizing are finished; CalculateOHLC takes the same lock again from this thread.
            moDataLock.AcquireWriterLock(TIMEOUT)
            Try
                mbDirty = True

                ' Any negative start is treated as 0, which gives a full pass over all records.
                If lStartRec < 0 Then
                    lStartRec = 0
                End If

                ' Only the first pass allocates TBO storage sized to the current count; an
                ' existing array is reused as is.
                If malTBO Is Nothing Then
                    ReDim malTBO(mlNumRec - 1)
                End If

                'if recalc TBO
                If bCalcTBO Then
                    'Go through each record & validate the date;

                    For lCnt = lStartRec To mlNumRec - 1
                        ' For record 0 there is no predecessor, so nTBO keeps its starting value
                        ' of 0; when lStartRec is above 0, the seed comes from the record just
                        ' before the processed range.
                        If lCnt > 0 Then
                            'presume TBO will be one more than previous record.
                            'caught and corrected in ValidateDate if not the case.
                            nTBO = malTBO(lCnt - 1)
                        End If
                        'if Timeseries is valid...
                        If moTradePeriodPC.ValidateDate(madDate(lCnt), lCnt, tDate, nTBO) Then
                            'apply corrected date if valid date
                            madDate(lCnt) = tDate

                            ' madCloseDate is written only when the period is calculated or not
                            ' time-based; in the other case that array is not maintained and
                            ' CloseDate refuses to read it.
                            If Not moPeriod Is Nothing Then
                                If moPeriod.Calculated OrElse Not moPeriod.TimeBased Then
                                    'Make sure the close date is at least the same as the trade date.
                                    If madCloseDate(lCnt) < tDate Then
                                        madCloseDate(lCnt) = tDate
                                    End If
                                End If
                            End If
                            ' Stores the TBO value left in nTBO after ValidateDate, whether it is
                            ' the seed or a corrected value.
                            malTBO(lCnt) = nTBO
                        Else
                            'invalid TS; reset date vals to make sure record not kept
                            'after arrays resized.

                            'Log the issue
                            If bTraceData = True Then
                                modOTError.Log("ProcessDP: " & msSymbol & VB.Format(moPeriod.Periodicity) & "/" & VB.Format(moPeriod.Compression) & ", Received out of session/invalid date (" & VB.Format(madDate(lCnt)) & ")")
                            End If

                            'Make sure to validate if invalid records were found.
                            bValidate = True

                            ' Date.MinValue marks the bar as invalid. The validation pass catches
                            ' it either as a leading bad bar at lStartRec or, because it is
                            ' earlier than any real date, as out of sequence.
                            madDate(lCnt) = Date.MinValue
                            If Not moPeriod Is Nothing Then
                                If moPeriod.Calculated OrElse Not moPeriod.TimeBased Then
                                    madCloseDate(lCnt) = Date.MinValue
                                End If
                            End If
                        End If
                    Next

                    'Update OHLC calculation
                    CalculateOHLC()
                End If

                'Validate the data in the data store;
                If bValidate Then

                    'get rid of leading bad dates
                    While mlNumRec > lStartRec

                        'Only check the start record because the shifting routine
                        'will fix the rest of the records.
                        If madDate(lStartRec) <> Date.MinValue Then
                            ' The loop ends when the bar at lStartRec has a valid date, or when the
                            ' count falls to lStartRec.
                            Exit While
                        End If

                        'shift all records down by one
                        For lCnt = lStartRec To mlNumRec - 2
                            ' Each later record is copied into its predecessor in every array,
                            ' including OpenInt and TBO, so the arrays stay aligned; the last slot
                            ' keeps a stale duplicate that the count decrement excludes. Example:
                            ' dates [Min, Min, d2, d3] with lStartRec 0 become [Min, d2, d3, d3]
                            ' with count 3, then [d2, d3, d3, d3] with count 2, and the loop stops
                            ' because index 0 is valid.
                            madDate(lCnt) = madDate(lCnt + 1)
                            If Not moPeriod Is Nothing Then
                                If moPeriod.Calculated OrElse Not moPeriod.TimeBased Then
                                    madCloseDate(lCnt) = madCloseDate(lCnt + 1)
                                End If
                            End If
                            mafOpen(lCnt) = mafOpen(lCnt + 1)
                            mafHigh(lCnt) = mafHigh(lCnt + 1)
                            mafLow(lCnt) = mafLow(lCnt + 1)
                            mafClose(lCnt) = mafClose(lCnt + 1)
                            mafVolume(lCnt) = mafVolume(lCnt + 1)
                            malTBO(lCnt) = malTBO(lCnt + 1)
                            mafOpenInt(lCnt) = mafOpenInt(lCnt + 1)
                        Next

                        'Make sure the end record is removed.
                        mlNumRec = mlNumRec - 1
                    End While

                    'Remove out of sequence records.
                    nStart = IIf(lStartRec > 0, lStartRec, 1)
                    ' nStart begins at lStartRec, or at 1 when starting from 0 because record 0
                    ' has no predecessor. The sequence check runs only when IsTimeBased accepts
                    ' the periodicity; for other periodicities no ordering pass is made here.
                    If IsTimeBased(moPeriod.Periodicity) Then
                        While nStart < mlNumRec
                            'Only check next date after previous date because the above
                            'ensures that the previous date is good.
                            If madDate(nStart) <= madDate(nStart - 1) Then
                                ' Dates must strictly increase. A bar equal to or earlier than its
                                ' predecessor, including a Date.MinValue bar, is removed by
                                ' shifting the rest of every array down one slot.
                                For lCnt = nStart To mlNumRec - 2
                                    madDate(lCnt) = madDate(lCnt + 1)
                                    If Not moPeriod Is Nothing Then
                                        If moPeriod.Calculated OrElse Not moPeriod.TimeBased Then
                                            madCloseDate(lCnt) = madCloseDate(lCnt + 1)
                                        End If
                                    End If
                                    mafOpen(lCnt) = mafOpen(lCnt + 1)
                                    mafHigh(lCnt) = mafHigh(lCnt + 1)
                                    mafLow(lCnt) = mafLow(lCnt + 1)
                                    mafClose(lCnt) = mafClose(lCnt + 1)
                                    mafVolume(lCnt) = mafVolume(lCnt + 1)
                                    malTBO(lCnt) = malTBO(lCnt + 1)
                                    mafOpenInt(lCnt) = mafOpenInt(lCnt + 1)
                                Next

                                'Make sure the end record is removed.
                                mlNumRec = mlNumRec - 1
                                ' Stepping back cancels the increment below, so the same index,
                                ' which now holds the next bar, is compared again. Example: dates
                                ' [1, 2, 2, 3] become [1, 2, 3] after one removal at index 2, and
                                ' index 2 is then rechecked and passes against 2.
                                nStart = nStart - 1
                            End If
                            nStart = nStart + 1
                        End While
                    End If

                    If Not moPeriod Is Nothing Then
                        ' Same negated test as CloseDate, so FilterData runs only for
                        ' non-calculated time-based periods, the case where no close dates are
                        ' kept.
                        If Not moPeriod.Calculated AndAlso moPeriod.TimeBased Then
                            FilterData(lStartRec)
                        End If
                    End If

                    ' Receives the count left after all removals, so the arrays can be cut to the
                    ' surviving records and the stale tail slots from shifting are not kept.
                    ResizeArrays(True, mlNumRec)

                End If

                ' Runs whether or not anything was recomputed or removed, still under the writer
                ' lock, starting from lStartRec.
                UpdateCalculations(lStartRec)
            Finally
                moDataLock.ReleaseWriterLock()
            End Try
        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sStackTrace)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)
        End Try

    End Sub

    ''' <summary>
    ''' Sets mbOHLC from the share of flat bars (open = high = low = close); it is True only when
    ''' fewer than 95% of bars are flat. Example: 100 bars with 96 flat gives 0.96, so mbOHLC is
    ''' False; 10 flat gives 0.10 and True. With no records, 0/0 is NaN, the comparison is False,
    ''' and mbOHLC is False.
    ''' </summary>
    Private Sub CalculateOHLC()
        ' ProcessDP already holds the writer lock when it calls this, so the lock is taken a
        ' second time on the same thread and released once in Finally.
        moDataLock.AcquireWriterLock(TIMEOUT)

        Dim nDup As Integer

        Try
            Dim cnt As Integer

            For cnt = 0 To mlNumRec - 1
                If mafOpen(cnt) = mafHigh(cnt) AndAlso mafOpen(cnt) = mafLow(cnt) AndAlso mafOpen(cnt) = mafClose(cnt) Then
                    'Open = High = Low = close;
                    nDup = nDup + 1
                End If
            Next
            ' The / operator divides as Double, so the ratio is not truncated to a whole number
            ' before the comparison.
            mbOHLC = ((nDup / mlNumRec) < 0.95)
            mbOHLCCalculated = True
        Finally
            moDataLock.ReleaseWriterLock()
        End Try
    End Sub

    ''' <summary>
    ''' Reads mlNumRec under the reader lock and keeps that lock for the whole nested call, so
    ''' writers cannot change the count while the full-length copy is made.
    ''' </summary>
    Public Overrides Function Copy() As EldeLin.IOTDP
        Dim sStackTrace As String = String.Empty

        Try
            moDataLock.AcquireReaderLock(TIMEOUT)
            Try
                Return Copy(mlNumRec)
            Finally
                moDataLock.ReleaseReaderLock()
            End Try
        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sStackTrace)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)
        End Try

    End Function

    ''' <summary>
    ''' Builds a new CDP holding the first nNumRec records. Source state is copied into fresh arrays
    ''' under the reader lock, and the lock is released before those arrays are loaded into the new
    ''' object and its calculations are rebuilt. Requests above the record count are clamped to it.
    ''' </summary>
    Public Overrides Function Copy(ByVal nNumRec As Integer) As EldeLin.IOTDP
        Dim sStackTrace As String = String.Empty

        Dim odp As CDP
        Dim adDate() As Date, adCloseDate() As Date

        Try
            odp = New CDP

            moDataLock.AcquireReaderLock(TIMEOUT)

            Dim anTBO() As Integer
            Dim afOpen() As Single
            Dim afHigh() As Single
            Dim afLow() As Single
            Dim afClose() As Single
            Dim afVolume() As Single
            Dim afOpenInt() As Single
            Dim afRatio() As Single

            Try
                ' Runs under the reader lock before the option sort fields below are copied to the
                ' new object.
                SortOptionChain(False)

                ' Passes this object's symbol settings and references (period, trade period,
                ' manager, COT and seasonality data) to the new instance; the last argument is
                ' False here and True in CopyLastNumRec.
                odp.Initialize(msSymbol, msCountry, msExchange, mnSymbolType, _
                  mdTickSize, moPeriod, moTradePeriodPC, moDPMgr, moCOTCmdtyData, _
                  moSeasonalityData, False)
                odp.InitialSize = mnInitialSize

                odp.ProfitData = moProfitData
                odp.OptionData = moOptionData
                odp.mdLastOptionChainSorted = mdLastOptionChainSorted
                odp.mfLastOptionSortPrice = mfLastOptionSortPrice
                odp.mfOptionStrikeIncrement = mfOptionStrikeIncrement

                ' Clamp to the available count. With nNumRec of 0, the ReDim calls below create
                ' empty arrays.
                If nNumRec > mlNumRec Then nNumRec = mlNumRec

                ReDim adDate(nNumRec - 1)
                If Not moPeriod Is Nothing Then
                    If moPeriod.Calculated OrElse Not moPeriod.TimeBased Then
                        ReDim adCloseDate(nNumRec - 1)
                    End If
                End If
                ReDim anTBO(nNumRec - 1)
                ReDim afOpen(nNumRec - 1)
                ReDim afHigh(nNumRec - 1)
                ReDim afLow(nNumRec - 1)
                ReDim afClose(nNumRec - 1)
                ReDim afVolume(nNumRec - 1)
                ReDim afOpenInt(nNumRec - 1)
                ReDim afRatio(nNumRec - 1)

                ' The copies happen only when every checked source array exists; otherwise the new
                ' arrays keep their default values (zeros and Date.MinValue) for nNumRec records.
                If Not madDate Is Nothing Then
                    If Not malTBO Is Nothing Then
                        If Not mafOpen Is Nothing Then
                            If Not mafHigh Is Nothing Then
                                If Not mafLow Is Nothing Then
                                    If Not mafClose Is Nothing Then
                                        If Not mafVolume Is Nothing Then
                                            If Not mafOpenInt Is Nothing Then
                                                ' Array.Copy takes records 0 to nNumRec - 1, the
                                                ' start of the series; CopyLastNumRec takes the end
                                                ' instead.
                                                System.Array.Copy(madDate, 0, adDate, 0, nNumRec)
                                                If Not moPeriod Is Nothing Then
                                                    If moPeriod.Calculated OrElse Not moPeriod.TimeBased Then
                                                        System.Array.Copy(madCloseDate, 0, adCloseDate, 0, nNumRec)
                                                    End If
                                                End If
                                                System.Array.Copy(malTBO, 0, anTBO, 0, nNumRec)
                                                System.Array.Copy(mafOpen, 0, afOpen, 0, nNumRec)
                                                System.Array.Copy(mafHigh, 0, afHigh, 0, nNumRec)
                                                System.Array.Copy(mafLow, 0, afLow, 0, nNumRec)
                                                System.Array.Copy(mafClose, 0, afClose, 0, nNumRec)
                                                System.Array.Copy(mafVolume, 0, afVolume, 0, nNumRec)
                                                System.Array.Copy(mafOpenInt, 0, afOpenInt, 0, nNumRec)
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

                ' For stock spread symbols, the pair sources, right-edge weights and spread
                ' settings are carried over by reference, and the pair ratios are copied for the
                ' same nNumRec records when present.
                If mnSymbolType = EldeLin.enuSymbolType.enuSymbolTypeStockSpread OrElse _
                        mnSymbolType = EldeLin.enuSymbolType.enuSymbolTypeStockSpread Then
                    odp.PairDP1 = moDp1
                    odp.PairDP2 = moDP2
                    odp.RightEdgePairWeight1 = mfPairWt1
                    odp.RightEdgePairWeight2 = mfPairWt2
                    odp.IsPairTrader = mbPairTrader
                    odp.SpreadOperation = mnSpreadoperator
                    If Not mafRatios Is Nothing Then
                        System.Array.Copy(mafRatios, 0, afRatio, 0, nNumRec)
                        odp.SetArrPairRatio(afRatio)
                    End If
                End If
            Finally
                moDataLock.ReleaseReaderLock()
            End Try

            ' The last-sort date copied from the source is saved before SetPriceArr and written
            ' back after it, so the source's value is what remains on the copy.
            Dim dLastOptionChainSorted As Date = odp.mdLastOptionChainSorted
            ' Runs after the reader lock is released; it works only on the new object and the
            ' local arrays.
            odp.SetPriceArr(nNumRec, afOpen, afHigh, afLow, afClose, afVolume, adDate, afOpenInt)
            odp.mdLastOptionChainSorted = dLastOptionChainSorted

            If Not moPeriod Is Nothing Then
                If moPeriod.Calculated OrElse Not moPeriod.TimeBased Then
                    ' Assigned directly to the new object's private field, under the same
                    ' condition that decided whether adCloseDate was allocated and filled.
                    odp.madCloseDate = adCloseDate
                End If
            End If
            ' SetArrTBO keeps the array reference it is given, so anTBO becomes the copy's own TBO
            ' storage.
            odp.SetArrTBO(anTBO)
            ' Recalculates from record 0 so every record of the copy is covered.
            odp.UpdateCalculations(0)

            Copy = odp
        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sStackTrace)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)
        End Try

    End Function

    ''' <summary>
    ''' Same snapshot as Copy(nNumRec), but takes the newest records. The source offset is mlNumRec
    ''' - nNumRec, so with 500 records and a request of 100, indices 400 to 499 land at 0 to 99.
    ''' Apart from the Initialize arguments, only ProfitData is carried over; option data, option
    ''' sort state and pair settings are not.
    ''' </summary>
    Public Function CopyLastNumRec(ByVal nNumRec As Integer) As EldeLin.IOTDP
        Dim sStackTrace As String = String.Empty

        Dim odp As CDP
        Dim adDate() As Date, adCloseDate() As Date

        Try
            odp = New CDP

            moDataLock.AcquireReaderLock(TIMEOUT)

            Dim anTBO() As Integer
            Dim afOpen() As Single
            Dim afHigh() As Single
            Dim afLow() As Single
            Dim afClose() As Single
            Dim afVolume() As Single
            Dim afOpenInt() As Single

            Try
                odp.Initialize(msSymbol, msCountry, msExchange, mnSymbolType, _
                    mdTickSize, moPeriod, moTradePeriodPC, moDPMgr, moCOTCmdtyData, _
                    moSeasonalityData, True)
                odp.InitialSize = mnInitialSize

                odp.ProfitData = moProfitData

                ' Clamping keeps the source offset mlNumRec - nNumRec at 0 or above.
                If nNumRec > mlNumRec Then nNumRec = mlNumRec

                ReDim adDate(nNumRec - 1)
                If Not moPeriod Is Nothing Then
                    If moPeriod.Calculated OrElse Not moPeriod.TimeBased Then
                        ReDim adCloseDate(nNumRec - 1)
                    End If
                End If
                ReDim anTBO(nNumRec - 1)
                ReDim afOpen(nNumRec - 1)
                ReDim afHigh(nNumRec - 1)
                ReDim afLow(nNumRec - 1)
                ReDim afClose(nNumRec - 1)
                ReDim afVolume(nNumRec - 1)
                ReDim afOpenInt(nNumRec - 1)

                If Not madDate Is Nothing Then
                    If Not malTBO Is Nothing Then
                        If Not mafOpen Is Nothing Then
                            If Not mafHigh Is Nothing Then
                                If Not mafLow Is Nothing Then
                                    If Not mafClose Is Nothing Then
                                        If Not mafVolume Is Nothing Then
                                            If Not mafOpenInt Is Nothing Then
                                                System.Array.Copy(madDate, mlNumRec - nNumRec, adDate, 0, nNumRec)
                                                If Not moPeriod Is Nothing Then
                                                    If moPeriod.Calculated OrElse Not moPeriod.TimeBased Then
                                                        System.Array.Copy(madCloseDate, mlNumRec - nNumRec, adCloseDate, 0, nNumRec)
                                                    End If
                                                End If
                                                System.Array.Copy(malTBO, mlNumRec - nNumRec, anTBO, 0, nNumRec)
                                                System.Array.Copy(mafOpen, mlNumRec - nNumRec, afOpen, 0, nNumRec)
                                                System.Array.Copy(mafHigh, mlNumRec - nNumRec, afHigh, 0, nNumRec)
                                                System.Array.Copy(mafLow, mlNumRec - nNumRec, afLow, 0, nNumRec)
                                                System.Array.Copy(mafClose, mlNumRec - nNumRec, afClose, 0, nNumRec)
                                                System.Array.Copy(mafVolume, mlNumRec - nNumRec, afVolume, 0, nNumRec)
                                                System.Array.Copy(mafOpenInt, mlNumRec - nNumRec, afOpenInt, 0, nNumRec)
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            Finally
                moDataLock.ReleaseReaderLock()
            End Try

            Dim dLastOptionChainSorted As Date = odp.mdLastOptionChainSorted
            odp.SetPriceArr(nNumRec, afOpen, afHigh, afLow, afClose, afVolume, adDate, afOpenInt)
            odp.mdLastOptionChainSorted = dLastOptionChainSorted

            If Not moPeriod Is Nothing Then
                If moPeriod.Calculated OrElse Not moPeriod.TimeBased Then
                    odp.madCloseDate = adCloseDate
                End If
            End If
            odp.SetArrTBO(anTBO)
            odp.UpdateCalculations(0)

            CopyLastNumRec = odp
        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sStackTrace)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)
        End Try

    End Function

    Public Overrides Function COTCmdtyData() As EldeLin.CCOTCommodityDataBase
        Dim sStackTrace As String = String.Empty

        Try
            ' Plain read of the stored reference, without moDataLock.
            COTCmdtyData = moCOTCmdtyData
        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sStackTrace)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)
        End Try

    End Function

    Public Sub SetCOTCmdtyData(ByVal oData As EldeLin.CCOTCommodityDataBase)
        Dim sStackTrace As String = String.Empty

        Try
            ' Replaces the reference without taking moDataLock.
            moCOTCmdtyData = oData
        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sStackTrace)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)
        End Try

    End Sub

    Public Overrides Sub RemoveCalculation(ByVal oCalculation As EldeLin.CCalculationsBase)
        Dim sStackTrace As String = String.Empty

        Try
            moDataLock.AcquireWriterLock(TIMEOUT)
            Try
                ' Removes by the calculation's UniqueID key under the writer lock, so removal
                ' cannot overlap with the UpdateCalculations call ProcessDP makes under the same
                ' lock.
                mcolCalculations.Remove(oCalculation.UniqueID)
            Finally
                moDataLock.ReleaseWriterLock()
            End Try
        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sStackTrace)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)
        End Try

    End Sub

    Public Overrides Function SeasonalityData() As EldeLin.CSeasonalityBase
        Dim sStackTrace As String = String.Empty

        Try
            SeasonalityData = moSeasonalityData
        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sStackTrace)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)
        End Try

    End Function

    Public Sub SetSeasonalityData(ByVal oData As EldeLin.IOTSeasonalityData)
        Dim sStackTrace As String = String.Empty

        Try
            ' Stores the given object as is, without moDataLock.
            moSeasonalityData = oData
        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sStackTrace)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)
        End Try

    End Sub

    ''' <summary>
    ''' Stores the caller's array reference rather than a copy, so later changes the caller makes to
    ''' alTBO show through. It also marks the data dirty and stamps mdLastUpdated with the current
    ''' time.
    ''' </summary>
    Public Overrides Sub SetArrTBO(ByRef alTBO() As Integer)
        Dim sStackTrace As String = String.Empty

        Try
            moDataLock.AcquireWriterLock(TIMEOUT)
            Try
                malTBO = alTBO
                mbDirty = True
                mdLastUpdated = Date.Now
            Finally
                moDataLock.ReleaseWriterLock()
            End Try
        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sStackTrace)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)
        End Try

    End Sub

End Class
