' Stores and reshapes a record-indexed price series: a date plus open, high, low, close, volume
' and open-interest values per record, with per-record TBO values, symbol details and child
' containers keyed by period. The members that change the arrays or the record count take
' moDataLock's writer lock and stamp mdLastUpdated, and several also set mbDirty.
' UpdateCalculations runs the registered calculation objects against this instance in their update
' order. The end-date and start-date reductions find a cut point with FindRecordByDate before
' shrinking the series. Exceptions accepted by FilterNativeException are logged with the native
' details it writes into sEstr, and functions and properties then return their type's default
' value.
Option Strict On

Imports System.Threading
Imports System.Runtime.InteropServices
Imports EldeLin.modOTError
Imports OSUtility.CPeriod

Partial Public Class CDP
    Inherits EldeLin.COTDPBase
    Implements IDisposable


    'Number of records in arrays

    'Main price data

    Public Overrides Sub SetDate(ByVal nRec As Integer, ByRef dDate As Date)
        Dim sEstr As String = String.Empty
        Try
            ' The writer lock serialises this store with readers such as the TBO getter, which
            ' take the reader lock on the same object.
            moDataLock.AcquireWriterLock(TIMEOUT)
            Try
                madDate(nRec) = dDate
                ' Flagging the data as dirty after a single-record change matches what the other
                ' setters do after they change prices.
                mbDirty = True
                mdLastUpdated = DateTime.Now
            Finally
                moDataLock.ReleaseWriterLock()
            End Try
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sEstr)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEstr, False)
        End Try
    End Sub
    Public Overrides Sub SetNumRec(ByVal lNumRec As Integer)
        Dim sEstr As String = String.Empty
        Try
            moDataLock.AcquireWriterLock(TIMEOUT)
            Try
                ' The count is lowered before the resize, so mlNumRec never exceeds the new length
                ' while ResizeArrays runs; growth is only applied after the resize.
                If lNumRec < mlNumRec Then
                    mlNumRec = lNumRec
                End If
                Call ResizeArrays(True, lNumRec)
                mlNumRec = lNumRec
                mdLastUpdated = DateTime.Now
            Finally
                moDataLock.ReleaseWriterLock()
            End Try
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sEstr)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEstr, False)
        End Try
    End Sub
    Public Overrides Sub SetPrice(ByVal nRec As Integer, ByVal fOpen As Single, ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByVal fVolume As Single, _
                ByVal fOpenInt As Single)
        Dim sEstr As String = String.Empty
        Try
            moDataLock.AcquireWriterLock(TIMEOUT)
            Try
                ' The fields are written one by one under a single writer lock, so a reader taking
                ' the reader lock never sees a half-updated bar.
                mafOpenInt(nRec) = fOpenInt
                mafHigh(nRec) = fHigh
                mafOpen(nRec) = fOpen
                mafLow(nRec) = fLow
                mafClose(nRec) = fClose
                mafVolume(nRec) = fVolume

                mbDirty = True
                mdLastUpdated = DateTime.Now
            Finally
                moDataLock.ReleaseWriterLock()
            End Try
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sEstr)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEstr, False)
        End Try
    End Sub
    Public Overrides Sub SetPriceArr(ByVal lNumRec As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, _
                ByRef adDate() As Date, ByRef afOpenInt() As Single)
        Dim sEstr As String = String.Empty
        Try
            ' Validation runs only when records are claimed, so a call with lNumRec = 0 may pass
            ' Nothing arrays. A missing array with a positive count raises ArgumentException
            ' inside the Try.
            If lNumRec > 0 AndAlso (afOpen Is Nothing Or afHigh Is Nothing Or afLow Is Nothing Or afClose Is Nothing Or afVolume Is Nothing _
                        Or adDate Is Nothing Or afOpenInt Is Nothing) Then
                Throw New ArgumentException("SetPriceArr: arrays cannot be Nothing!")
            End If
            moDataLock.AcquireWriterLock(TIMEOUT)
            Try
                If lNumRec < mlNumRec Then
                    mlNumRec = lNumRec
                End If
                ' The fields take the caller's array references rather than copies, so later
                ' writes by the caller to these arrays change this series too.
                mafClose = afClose
                mafOpen = afOpen
                mafHigh = afHigh
                mafLow = afLow
                mafVolume = afVolume
                madDate = adDate
                mafOpenInt = afOpenInt
                ' The per-record TBO values are dropped because they described the old series.
                malTBO = Nothing
                mlNumRec = lNumRec
                mdLastUpdated = DateTime.Now
                ' The option-chain sort timestamp is reset to its minimum together with the new
                ' data.
                mdLastOptionChainSorted = DateTime.MinValue
                'initialize dirty flag to force recalc first time
                mbDirty = True
            Finally
                moDataLock.ReleaseWriterLock()
            End Try
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sEstr)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEstr, False)
        End Try
    End Sub

    Public Overrides ReadOnly Property Symbol() As String
        Get
            Dim sEstr As String = String.Empty
            Try
                ' The Try wrapper only matters for logging; a plain field read like this one
                ' returns msSymbol directly.
                Return msSymbol
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sEstr)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEstr, False)
            End Try
        End Get
    End Property
    Public Overrides ReadOnly Property SymbolType() As EldeLin.enuSymbolType
        Get
            Dim sEstr As String = String.Empty
            Try
                Return mnSymbolType
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sEstr)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEstr, False)
            End Try
        End Get
    End Property

    Public Overrides Property MarketDate() As Date
        Get
            Dim sEstr As String = String.Empty
            Try
                MarketDate = mdMarketDate
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sEstr)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEstr, False)
            End Try
        End Get
        Set(ByVal Value As Date)
            ' The setter stores the value without taking moDataLock, unlike the array setters.
            mdMarketDate = Value
        End Set
    End Property


    Public Overrides Property TBO(ByVal nRec As Integer) As Integer
        Get
            Dim sEstr As String = String.Empty
            Try
                ' A reader lock is enough here because the getter only reads malTBO; concurrent
                ' getters can proceed together.
                moDataLock.AcquireReaderLock(TIMEOUT)
                Try
                    TBO = malTBO(nRec)
                Finally
                    moDataLock.ReleaseReaderLock()
                End Try
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sEstr)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEstr, False)
            End Try
        End Get
        Set(ByVal Value As Integer)
            ' The setter marks the series dirty, so a TBO change is treated like a price change.
            moDataLock.AcquireWriterLock(TIMEOUT)
            Try
                malTBO(nRec) = Value
                mbDirty = True
                mdLastUpdated = DateTime.Now
            Finally
                moDataLock.ReleaseWriterLock()
            End Try
        End Set
    End Property


    Public Overrides ReadOnly Property TradePeriodPC() As EldeLin.INSTradePeriodPC
        Get
            Dim sEstr As String = String.Empty
            Try
                Return moTradePeriodPC
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sEstr)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEstr, False)
            End Try
        End Get
    End Property

    Public Overrides Sub UpdateCalculations(ByVal lStartRec As Integer)
        Dim sEstr As String = String.Empty
        Try
            ' The writer lock is held for the whole pass, so no record can change while any
            ' calculation is running.
            moDataLock.AcquireWriterLock(TIMEOUT)
            Try
                Dim oCalculation As EldeLin.CCalculationsBase
                Dim l As Integer

                'Create a sorted list to setup the correct calculation update order and sequence
                Dim colCalculations As New SortedList
                For l = 0 To mcolCalculations.Count - 1
                    oCalculation = CType(mcolCalculations.GetByIndex(l), EldeLin.CCalculationsBase)
                    ' The key is a string, so the SortedList orders by text, not by number. An
                    ' UpdateOrder of 10 gives "10_…", which sorts before "2_…". Appending UniqueID
                    ' keeps two calculations with the same UpdateOrder from colliding on Add,
                    ' which throws on a duplicate key.
                    colCalculations.Add(oCalculation.UpdateOrder & "_" & oCalculation.UniqueID, oCalculation)
                Next l

                'Update calculations in ascending order
                For Each oCalculation In colCalculations.Values
                    ' Each calculation receives this instance and the start record. Earlier
                    ' entries in the sorted order have already run when later ones compute.
                    oCalculation.Calculate(Me, lStartRec)
                Next

                ' Sorting runs after the calculations and still inside the writer lock, with False
                ' as its argument.
                Call SortOptionChain(False) 'ensure option chain is sorted, if any options are present
            Finally
                moDataLock.ReleaseWriterLock()
            End Try
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sEstr)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEstr, False)
        End Try
    End Sub
    Public Overrides Function GetSymbolObject() As EldeLin.INSSymbol
        Dim sEstr As String = String.Empty
        Try
            ' The lookup is handed to the manager together with this instance rather than resolved
            ' locally.
            GetSymbolObject = moDPMgr.GetSymbolObject(Me)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sEstr)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEstr, False)
        End Try
    End Function
    Public Overrides Sub SetSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As EldeLin.enuSymbolType)
        Dim sEstr As String = String.Empty
        Try
            'only update the trade period calendar if necessary
            If moTradePeriodPC Is Nothing OrElse _
                    String.Compare(sCountry, msCountry, True) <> 0 OrElse _
                    String.Compare(sExchange, msExchange, True) <> 0 OrElse _
                    (IsNonTimeBased(moPeriod.Periodicity) AndAlso String.Compare(sSymbol, msSymbol, True) <> 0) Then 'non-time based business hours need to be applied per symbol
                moTradePeriodPC = moDPMgr.GetTradePeriod(sSymbol, sCountry, sExchange, moPeriod.Periodicity, moPeriod.Compression)
            End If
            ' The fields are updated after the comparison above, because that test reads the old
            ' msSymbol, msCountry and msExchange.
            msSymbol = sSymbol
            msCountry = sCountry
            msExchange = sExchange
            mnSymbolType = nSymbolType
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sEstr)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEstr, False)
        End Try
    End Sub
    Public Overrides Function GetDPMgr() As EldeLin.IOTDPMgr
        Dim sEstr As String = String.Empty
        Try
            GetDPMgr = moDPMgr
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sEstr)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEstr, False)
        End Try
    End Function

    Public Overrides Function GetPivotPointForDate(ByVal dMarketDate As Date, ByVal nPivotPointType As EldeLin.enuPivotPointType) As Integer
        Dim sEstr As String = String.Empty
        Try
            ' A one-element closes buffer is handed to GetDPCalculation on the latest-bar path.
            Dim afClosesIn(0) As Single
            ' A writer lock rather than a reader lock is taken because the historical path below
            ' temporarily rewrites mlNumRec.
            moDataLock.AcquireWriterLock(TIMEOUT)
            Try
                If mlNumRec = 0 Then Return -1
                'if dMarketDate is the latest date, then it's much more efficient to create a concurrent DPZigZags calculation object and retrieve
                'the value for bar -1 (latest bar)
                Dim nRecIndex As Integer
                Dim objZigZags As EldeLin.CCalculationsBase
                ' Checking the last bar first avoids a date search in the common case of asking
                ' about the latest date.
                If madDate(mlNumRec - 1).CompareTo(dMarketDate) = 0 Then
                    nRecIndex = mlNumRec - 1
                Else 'must find the record index for the date
                    nRecIndex = FindRecordByDate(dMarketDate)
                End If
                ' A negative index from FindRecordByDate means the date was not found, reported as
                ' -1, the same value as for an empty series.
                If nRecIndex < 0 Then Return -1
                If nRecIndex = mlNumRec - 1 Then
                    ' For the latest bar, the existing short-term trend-lines calculation is used
                    ' instead of building a new one.
                    objZigZags = Me.GetDPCalculation(EldeLin.enuDPCalculationType.enuDPCalculationTypeTrendLines, EldeLin.enuTerm.enuTermShort, afClosesIn)
                Else
                    objZigZags = New OSIndi.CCalc_DPZigZags
                    Dim lNumRec As Integer = mlNumRec
                    ' The record count is truncated so the fresh zig-zag calculation sees only
                    ' bars up to the requested date. With 100 records and a match at index 40,
                    ' mlNumRec becomes 41 during Calculate and is restored to 100 in the Finally
                    ' block, even if Calculate throws.
                    mlNumRec = nRecIndex + 1
                    Try
                        objZigZags.Calculate(Me, 0)
                    Finally
                        mlNumRec = lNumRec
                    End Try
                End If
                Dim lPivotPoint As Integer
                If nPivotPointType = EldeLin.enuPivotPointType.enuPeak Then
                    ' Row 0 of IntegerData is read for peaks and row 1 for valleys. Any other
                    ' pivot type takes the larger of the two at that record.
                    lPivotPoint = objZigZags.IntegerData(0, nRecIndex)
                ElseIf nPivotPointType = EldeLin.enuPivotPointType.enuValley Then
                    lPivotPoint = objZigZags.IntegerData(1, nRecIndex)
                Else
                    lPivotPoint = Math.Max(objZigZags.IntegerData(0, nRecIndex), objZigZags.IntegerData(1, nRecIndex))
                End If
                Return lPivotPoint
            Finally
                moDataLock.ReleaseWriterLock()
            End Try
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sEstr)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEstr, False)
        End Try
    End Function

    Public Overrides Sub AdjustDPDataWithPriceModifier(ByVal fPriceModifier As Single)
        Dim sEstr As String = String.Empty
        Try
            moDataLock.AcquireWriterLock(TIMEOUT)
            Try
                If mlNumRec = 0 Then Exit Sub
                Dim lRec As Integer
                ' Only open, high, low and close are scaled; volume and open interest are left
                ' unchanged. A modifier of 0.5 turns a close of 20 into 10.
                For lRec = 0 To mlNumRec - 1
                    mafClose(lRec) *= fPriceModifier
                    mafHigh(lRec) *= fPriceModifier
                    mafLow(lRec) *= fPriceModifier
                    mafOpen(lRec) *= fPriceModifier
                Next lRec
                mbDirty = True
                mdLastUpdated = DateTime.Now
                ' The option-chain sort timestamp is reset after rescaling, as SetPriceArr does
                ' after replacing the data.
                mdLastOptionChainSorted = DateTime.MinValue
            Finally
                moDataLock.ReleaseWriterLock()
            End Try
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sEstr)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEstr, False)
        End Try
    End Sub

    Public Overrides Function ReduceDataByEndDate(ByVal dEndDate As System.DateTime) As Boolean
        Dim sEstr As String = String.Empty
        Try
            moDataLock.AcquireWriterLock(TIMEOUT)
            Try
                If mlNumRec = 0 Then Return False
                ' There is nothing to trim when the last bar is already earlier than dEndDate.
                If madDate(mlNumRec - 1) < dEndDate Then Return False
                Dim nRecIndex As Integer = FindRecordByDate(dEndDate)
                ' Index 0 also returns False, so this path never reduces the series to a single
                ' record.
                If nRecIndex <= 0 Then Return False
                ' If the end date already falls on the last bar, the call succeeds without
                ' resizing.
                If mlNumRec = (nRecIndex + 1) Then
                    Return True
                End If
                ' The record matching dEndDate is kept: with 10 records and a match at index 6,
                ' the series becomes 7 records.
                mlNumRec = nRecIndex + 1
                Call ResizeArrays(True, mlNumRec)
                Return True
            Finally
                moDataLock.ReleaseWriterLock()
            End Try
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sEstr)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEstr, False)
        End Try
    End Function

    Public Overrides Function ReduceDataByStartDate(ByVal dStartDate As System.DateTime) As Boolean
        Dim sEstr As String = String.Empty
        Try
            moDataLock.AcquireWriterLock(TIMEOUT)
            Try
                If mlNumRec = 0 Then Return False
                ' There is nothing to trim when the first bar is already later than dStartDate.
                If madDate(0) > dStartDate Then Return False
                Dim nRecIndex As Integer = FindRecordByDate(dStartDate)
                ' Index 0 means the series already starts on that date, so False is returned.
                If nRecIndex <= 0 Then Return False
                ' ReduceData receives the number of records from the match to the end: with 10
                ' records and a match at index 3 it is called with 7.
                Return ReduceData(mlNumRec - nRecIndex)
            Finally
                moDataLock.ReleaseWriterLock()
            End Try
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sEstr)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEstr, False)
        End Try
    End Function


    Public Function TryGetChildDP(ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short, ByVal nOffset As Integer, ByRef oChildDP As CDP) As Boolean
        Dim sEstr As String = String.Empty
        Try
            ' Child containers are keyed by PCKey of periodicity, compression and offset; a miss
            ' returns False and leaves oChildDP as Nothing or unchanged.
            Return mcolChildDPs.TryGetValue(PCKey(nPeriodicity, nCompression, nOffset), oChildDP)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sEstr)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEstr, False)
        End Try
    End Function
    Public Function ContainsChildDP(ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short, ByVal nOffset As Integer) As Boolean
        Dim sEstr As String = String.Empty
        Try
            Return mcolChildDPs.ContainsKey(PCKey(nPeriodicity, nCompression, nOffset))
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sEstr)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEstr, False)
        End Try
    End Function
    Public Function AddChildDP(ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short, ByVal nOffset As Integer, ByVal bLabelUpperInterval As Boolean) As CDP
        Dim sEstr As String = String.Empty
        Try
            Dim sKey As String = PCKey(nPeriodicity, nCompression, nOffset)
            ' The child is created before the old entry is touched, and periodicity and
            ' compression are passed twice to CreateChildDP.
            Dim oChildDP As CDP = CType(CreateChildDP(nPeriodicity, nCompression, nPeriodicity, nCompression, nOffset, bLabelUpperInterval), CDP)
            ' An existing child under the same key is replaced. If creation returned Nothing, the
            ' key is left empty rather than keeping the old child.
            If mcolChildDPs.ContainsKey(sKey) Then
                mcolChildDPs.Remove(sKey)
            End If
            If Not oChildDP Is Nothing Then
                mcolChildDPs.Add(sKey, oChildDP)
            End If
            Return oChildDP
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sEstr)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEstr, False)
        End Try
    End Function
    Public Sub RemoveChildDP(ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short, ByVal nOffset As Integer)
        Dim sEstr As String = String.Empty
        Try
            Dim sKey As String = PCKey(nPeriodicity, nCompression, nOffset)
            ' The ContainsKey check makes removing an absent key a silent no-op.
            If mcolChildDPs.ContainsKey(sKey) Then
                mcolChildDPs.Remove(sKey)
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sEstr)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEstr, False)
        End Try
    End Sub
End Class
