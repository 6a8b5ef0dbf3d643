' Caches one symbol's open, high, low, close or volume series after it has been resampled onto the
' bar dates of a quote data provider. The cache has three levels: the quote provider's symbol
' identity, then the requested symbol with periodicity and compression, then the first-to-last bar
' date range. GetData first checks for a fresh entry under a read lock. On a miss it fetches the
' source provider with GetDPExEx, takes the write lock, checks again, creates missing entries, and
' builds the series with AlignFloatData. It then stores the array with a local timestamp and the
' provider's LastUpdated; CacheDisabled skips every lookup and store but still computes the
' series.
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Linq
Imports EldeLin
Imports System.Threading
Imports EldeLin.CNSDPBase
Imports OSUtility.CStrategyBlockUtils
Imports System.Windows.Forms
Imports System.ServiceModel.Description
Imports System.Runtime.InteropServices

Public Class CCustomDataCache

    ''' <summary>
    ''' Maximum age of a cached array, measured as Date.Now minus the local time it was stored;
    ''' older arrays are rechecked against the source.
    ''' </summary>
    Private DATA_CACHE_TIMEOUT As TimeSpan

    ''' <summary>
    ''' Bit-flag values, but only Open, High, Low, Close/Last and Volume have arrays, and Last
    ''' shares Close's array; enuFieldAll sets the 31 low bits.
    ''' </summary>
    Public Enum enuField
        enuFieldOpen = &H1
        enuFieldHigh = &H2
        enuFieldLow = &H4
        enuFieldLast = &H8
        enuFieldPrevClose = &H10
        enuFieldBid = &H20
        enuFieldAsk = &H40
        enuFieldVolume = &H80
        enuFieldOpenInt = &H100
        enuFieldTradeSize = &H200
        enuFieldBidSize = &H400
        enuFieldAskSize = &H800
        enuFieldBidExchange = &H1000
        enuFieldAskExchange = &H2000
        enuFieldTradeTime = &H4000
        enuField52WeekHigh = &H8000
        enuField52WeekLow = &H10000
        enuFieldNet = &H20000
        enuFieldNetPct = &H40000
        enuFieldBidIndicator = &H80000
        enuFieldSymbolType = &H100000
        enuFieldExLast = &H200000
        enuFieldClose = &H400000
        enuFieldBidTime = &H800000
        enuFieldAskTime = &H1000000
        enuFieldAll = &H7FFFFFFF
    End Enum


    Private mbCacheDisabled As Boolean

    ''' <summary>
    ''' Read on every GetData call; when True, GetData builds no keys, creates no entries and stores
    ''' nothing, so each call recomputes the series.
    ''' </summary>
    Public Property CacheDisabled As Boolean
        Get
            Dim sPD As String = ""
            Try
                Return mbCacheDisabled

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sPD)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sPD, False)
            End Try
        End Get
        Set(value As Boolean)
            mbCacheDisabled = value
        End Set
    End Property

    ''' <summary>
    ''' Outer key is the quote provider's symbol-country-exchange-type. Inner key is the requested
    ''' symbol, country, exchange and type plus the quote provider's periodicity and compression.
    ''' The DataArraysPC inside is keyed by date range.
    ''' </summary>
    Private mcolDataArrays As SortedList(Of String, SortedList(Of String, DataArraysPC))

    ''' <summary>
    ''' Milliseconds to wait for either lock; on a timeout GetData throws an ApplicationException
    ''' that names the symbol.
    ''' </summary>
    Private Const TIMEOUT As Integer = 10000

    ''' <summary>
    ''' Guards mcolDataArrays: lookups share the read lock, while creating entries, reading the
    ''' source and storing results run under the write lock.
    ''' </summary>
    Private moDataLock As ReaderWriterLockSlim

    ''' <summary>
    ''' One DataArrays per date range of the quote provider; GetData allows a third range to be
    ''' added and clears the collection on the next write-path visit.
    ''' </summary>
    Private Class DataArraysPC
        Public Data As Dictionary(Of String, DataArrays)
        Public Sub New()
            ' Case-insensitive comparer, although the keys placed here are tick-number pairs.
            Data = New Dictionary(Of String, DataArrays)(StringComparer.CurrentCultureIgnoreCase)
        End Sub
    End Class

    ''' <summary>
    ''' Each field keeps two timestamps: ...Updated is the local time the array was stored and is
    ''' checked against DATA_CACHE_TIMEOUT; ...DPUpdated is the source provider's LastUpdated at
    ''' that time and lets a stale entry be reused when the source has not changed.
    ''' </summary>
    Private Class DataArrays
        Friend afClose() As Single
        Friend dCloseUpdated As Date
        Friend dCloseDPUpdated As Date
        Friend afHigh() As Single
        Friend dHighUpdated As Date
        Friend dHighDPUpdated As Date
        Friend afLow() As Single
        Friend dLowUpdated As Date
        Friend dLowDPUpdated As Date
        Friend afOpen() As Single
        Friend dOpenUpdated As Date
        Friend dOpenDPUpdated As Date
        Friend afVolume() As Single
        Friend dVolumeUpdated As Date
        Friend dVolumeDPUpdated As Date
        Public Function GetDataArray(ByVal nField As enuField) As Single()
            Select Case nField
                Case enuField.enuFieldOpen
                    GetDataArray = afOpen
                Case enuField.enuFieldHigh
                    GetDataArray = afHigh
                Case enuField.enuFieldLow
                    GetDataArray = afLow
                Case enuField.enuFieldClose, enuField.enuFieldLast
                    GetDataArray = afClose
                Case enuField.enuFieldVolume
                    GetDataArray = afVolume
                Case Else
                    GetDataArray = Nothing
            End Select
        End Function

        ''' <summary>
        ''' Fields without an array return Nothing, which is Date.MinValue, so their age counts from
        ''' year 1 and they are treated as stale.
        ''' </summary>
        Public Function GetDataArrayLastUpdated(ByVal nField As enuField) As Date
            Select Case nField
                Case enuField.enuFieldOpen
                    GetDataArrayLastUpdated = dOpenUpdated
                Case enuField.enuFieldHigh
                    GetDataArrayLastUpdated = dHighUpdated
                Case enuField.enuFieldLow
                    GetDataArrayLastUpdated = dLowUpdated
                Case enuField.enuFieldClose, enuField.enuFieldLast
                    GetDataArrayLastUpdated = dCloseUpdated
                Case enuField.enuFieldVolume
                    GetDataArrayLastUpdated = dVolumeUpdated
                Case Else
                    GetDataArrayLastUpdated = Nothing
            End Select
        End Function
        Public Function GetDataArrayDPLastUpdated(ByVal nField As enuField) As Date
            Select Case nField
                Case enuField.enuFieldOpen
                    GetDataArrayDPLastUpdated = dOpenDPUpdated
                Case enuField.enuFieldHigh
                    GetDataArrayDPLastUpdated = dHighDPUpdated
                Case enuField.enuFieldLow
                    GetDataArrayDPLastUpdated = dLowDPUpdated
                Case enuField.enuFieldClose, enuField.enuFieldLast
                    GetDataArrayDPLastUpdated = dCloseDPUpdated
                Case enuField.enuFieldVolume
                    GetDataArrayDPLastUpdated = dVolumeDPUpdated
                Case Else
                    GetDataArrayDPLastUpdated = Nothing
            End Select
        End Function


        ''' <summary>
        ''' Keeps the caller's array reference rather than a copy, so the array GetData returns is
        ''' the cached instance itself; fields without an array are ignored.
        ''' </summary>
        Public Sub SetDataArray(ByVal nField As enuField, ByRef afData() As Single, ByVal dDPUpdated As Date)
            Select Case nField
                Case enuField.enuFieldOpen
                    afOpen = afData
                    dOpenUpdated = Date.Now
                    dOpenDPUpdated = dDPUpdated
                Case enuField.enuFieldHigh
                    afHigh = afData
                    dHighUpdated = Date.Now
                    dHighDPUpdated = dDPUpdated
                Case enuField.enuFieldLow
                    afLow = afData
                    dLowUpdated = Date.Now
                    dLowDPUpdated = dDPUpdated
                Case enuField.enuFieldClose, enuField.enuFieldLast
                    afClose = afData
                    dCloseUpdated = Date.Now
                    dCloseDPUpdated = dDPUpdated
                Case enuField.enuFieldVolume
                    afVolume = afData
                    dVolumeUpdated = Date.Now
                    dVolumeDPUpdated = dDPUpdated
            End Select
        End Sub

    End Class

    ''' <summary>
    ''' Returns nField for the given symbol, aligned so that element i matches bar i of oDP. On an
    ''' empty provider it returns an empty array, and it returns Nothing when a filtered exception
    ''' is logged.
    ''' </summary>
    Public Function GetData(ByVal oDP As CNSDPBase, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nField As enuField) As Single()

        Dim sPD As String = ""
        Try
            'find the data provider based on the countryexchangetype
            Dim oDPMainSymbol As COTDPBase
            Dim oDPQuoteSymbol As CNSDPBase
            Dim colDSSymbols As SortedList(Of String, DataArraysPC) = Nothing
            Dim oDataArrays As DataArrays = Nothing
            Dim oDASymbol As DataArraysPC = Nothing
            Dim afData() As Single
            Dim afResampledData() As Single
            Dim bNewDataRead As Boolean = False
            oDPQuoteSymbol = oDP
            ' An empty quote provider gives an empty array without taking a lock or touching the
            ' cache.
            If (oDPQuoteSymbol.NumRec = 0) Then
                GetData = New Single() {}
                Exit Function

            End If
            Dim sDataKey1 As String = ""
            Dim sDataKey2 As String = ""
            Dim sDataKey3 As String = ""
            Dim dLastUpdated As Date
            If Not mbCacheDisabled Then
                If Not moDataLock.TryEnterReadLock(TIMEOUT) Then Throw New ApplicationException(sSymbol & ": Data Cache Read Lock Timeout.")
                Try
                    ' Keys are built only when caching is on; sDataKey3 joins the ticks of the
                    ' first and last bar dates, so any new bar produces a new key, and the
                    ' superseded range is cleared later once three ranges exist.
                    sDataKey1 = oDPQuoteSymbol.Symbol & "-" & oDPQuoteSymbol.Country & "-" & oDPQuoteSymbol.Exchange & "-" & oDPQuoteSymbol.SymbolType
                    sDataKey2 = sSymbol & "-" & sCountry & "-" & sExchange & "-" & nSymbolType & "-" & oDPQuoteSymbol.Periodicity & "-" & oDPQuoteSymbol.Compression
                    dLastUpdated = oDPQuoteSymbol.Date(0)
                    sDataKey3 = dLastUpdated.Ticks & "-" & oDPQuoteSymbol.Date(oDPQuoteSymbol.NumRec - 1).Ticks

                    If mcolDataArrays.TryGetValue(sDataKey1, colDSSymbols) Then
                        If colDSSymbols.TryGetValue(sDataKey2, oDASymbol) Then
                            If oDASymbol.Data.TryGetValue(sDataKey3, oDataArrays) Then
                                ' A read-path hit needs an age within the timeout and a length
                                ' equal to NumRec; anything else falls through to the write path.
                                If Date.Now.Subtract(oDataArrays.GetDataArrayLastUpdated(nField)) <= DATA_CACHE_TIMEOUT Then
                                    afData = oDataArrays.GetDataArray(nField)
                                    If afData IsNot Nothing AndAlso afData.Length = oDPQuoteSymbol.NumRec Then
                                        GetData = afData
                                        Exit Function
                                    End If
                                End If
                            End If
                        End If
                    End If
                Finally
                    moDataLock.ExitReadLock()
                End Try
            End If

            ' Fetched before the write lock, so this runs on every miss, even when another thread
            ' fills the entry meanwhile.
            oDPMainSymbol = oDPQuoteSymbol.GetDPExEx(sSymbol, sCountry, sExchange, nSymbolType, oDPQuoteSymbol.Periodicity, oDPQuoteSymbol.Compression, True)
            If Not moDataLock.TryEnterWriteLock(TIMEOUT) Then Throw New ApplicationException(sSymbol & ": Data Cache Write Lock Timeout.")
            Try
                If Not mbCacheDisabled Then
                    ' Checked again under the write lock because another thread may have added or
                    ' refreshed the entry after the read lock was released.
                    If mcolDataArrays.TryGetValue(sDataKey1, colDSSymbols) Then
                        If colDSSymbols.TryGetValue(sDataKey2, oDASymbol) Then
                            ' Example: with ranges A, B and C stored, any further write-path call
                            ' clears all three, even if its key is one of them, and keeps only its
                            ' own range.
                            If oDASymbol.Data.Count > 2 Then
                                oDASymbol.Data.Clear()
                                oDataArrays = New DataArrays
                                oDASymbol.Data.Add(sDataKey3, oDataArrays)
                            Else
                                If oDASymbol.Data.TryGetValue(sDataKey3, oDataArrays) Then
                                    If Date.Now.Subtract(oDataArrays.GetDataArrayLastUpdated(nField)) > DATA_CACHE_TIMEOUT Then
                                        bNewDataRead = True
                                        GoTo ContinueWithGet
                                    End If
                                    afData = oDataArrays.GetDataArray(nField)
                                    ' A missing array or a length mismatch recomputes into the
                                    ' existing DataArrays instead of returning.
                                    If afData Is Nothing OrElse afData.Length <> oDPQuoteSymbol.NumRec Then
                                        GoTo ContinueWithGet
                                    End If
                                    GetData = afData
                                    Exit Function
                                Else
                                    oDataArrays = New DataArrays
                                    oDASymbol.Data.Add(sDataKey3, oDataArrays)
                                End If
                            End If
                        Else
                            oDASymbol = New DataArraysPC
                            oDataArrays = New DataArrays
                            oDASymbol.Data.Add(sDataKey3, oDataArrays)
                            colDSSymbols.Add(sDataKey2, oDASymbol)
                        End If
                    Else
                        colDSSymbols = New SortedList(Of String, DataArraysPC)
                        oDASymbol = New DataArraysPC
                        oDataArrays = New DataArrays
                        oDASymbol.Data.Add(sDataKey3, oDataArrays)
                        colDSSymbols.Add(sDataKey2, oDASymbol)
                        mcolDataArrays.Add(sDataKey1, colDSSymbols)
                    End If
                End If
ContinueWithGet:
                If oDPMainSymbol IsNot Nothing AndAlso oDPMainSymbol.NumRec <> 0 Then

                    ' Stale but unchanged at the source: the old array is returned without calling
                    ' SetDataArray, so its local timestamp stays old and later calls repeat this
                    ' check.
                    If bNewDataRead AndAlso oDPMainSymbol.LastUpdated = oDataArrays.GetDataArrayDPLastUpdated(nField) Then
                        afData = oDataArrays.GetDataArray(nField)
                        If afData IsNot Nothing AndAlso afData.Length = oDPQuoteSymbol.NumRec Then
                            GetData = afData
                            Exit Function
                        End If
                    End If
                    Select Case nField
                        Case enuField.enuFieldOpen
                            afData = oDPMainSymbol.ArrOpen()
                        Case enuField.enuFieldHigh
                            afData = oDPMainSymbol.ArrHigh()
                        Case enuField.enuFieldLow
                            afData = oDPMainSymbol.ArrLow()
                        Case enuField.enuFieldClose, enuField.enuFieldLast
                            afData = oDPMainSymbol.ArrClose()
                        Case enuField.enuFieldVolume
                            afData = oDPMainSymbol.ArrVolume()
                        Case Else
                            ' Fields without a source array give zeros of the quote length, and
                            ' these still pass through alignment.
                            ReDim afData(oDPQuoteSymbol.NumRec - 1)
                    End Select
                    ' The quote provider goes first because it defines the output timeline; the
                    ' fetched provider supplies the values.
                    afResampledData = AlignFloatData(oDPQuoteSymbol, oDPMainSymbol, afData)
                Else
                    ' No source provider, or one with no records, gives an all-zero array of the
                    ' quote length.
                    ReDim afResampledData(oDPQuoteSymbol.NumRec - 1)
                End If

                If Not mbCacheDisabled Then
                    ' 1/1/1900 is recorded when no provider was fetched; oDataArrays is set on
                    ' every path that reaches here with caching on.
                    oDataArrays.SetDataArray(nField, afResampledData, If(oDPMainSymbol Is Nothing, #1/1/1900#, oDPMainSymbol.LastUpdated))
                End If
            Finally
                moDataLock.ExitWriteLock()
            End Try
            ' Assigned after the write lock is released; the array is shared with the cache when
            ' caching is on.
            GetData = afResampledData
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sPD)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sPD, False)
        End Try
    End Function



    ''' <summary>
    ''' Builds an array with one element per bar of the first provider, taking each value from the
    ''' matching index of afData, which follows the second provider's bars.
    ''' </summary>
    Private Function AlignFloatData(ByVal oDPMainSymbol As CNSDPBase, ByVal oDPSymbol As CNSDPBase, ByVal afData() As Single) As Single()
        ' The same two providers typed as COTDPBase, for access to Date and ArrDate.
        Dim oDPIntra As COTDPBase = oDPMainSymbol
        Dim oDPInter As COTDPBase = oDPSymbol
        Dim adIntraDate() As Date = Nothing
        ' Binary search by date is used only when both providers share base periodicity and
        ' compression; otherwise each index goes through ConvertRecord.
        Dim bCheckDate As Boolean = oDPMainSymbol.Period.BasePeriodicity = oDPSymbol.Period.BasePeriodicity AndAlso _
                                    oDPMainSymbol.Period.BaseCompression = oDPSymbol.Period.BaseCompression

        Dim arrAlignedData() As Single
        ReDim arrAlignedData(oDPMainSymbol.NumRec - 1)
        ' A source with no records leaves every aligned value at 0.
        If oDPSymbol.NumRec = 0 Then
            AlignFloatData = arrAlignedData
            Exit Function
        End If

        If bCheckDate Then
            adIntraDate = oDPInter.ArrDate
            If adIntraDate.Length <> oDPSymbol.NumRec Then
                ' Makes the searched date array match the source's NumRec.
                ReDim Preserve adIntraDate(oDPSymbol.NumRec - 1)
            End If
        End If
        Dim lInterIdx As Integer
        Dim lIntraIdx As Integer
        For lIntraIdx = 0 To oDPMainSymbol.NumRec - 1
            ' Fast path: same index and same date in both providers, which covers identical
            ' timelines without searching.
            If lIntraIdx < oDPSymbol.NumRec AndAlso oDPIntra.Date(lIntraIdx) = oDPInter.Date(lIntraIdx) Then
                lInterIdx = lIntraIdx
            ElseIf bCheckDate Then
                lInterIdx = Array.BinarySearch(adIntraDate, 0, adIntraDate.Length, oDPIntra.Date(lIntraIdx))
                ' A missed search returns the complement of the next larger index; Not of it,
                ' minus 1, selects the last earlier bar. Example: dates d1, d3, d5 and target d4
                ' give -3, then 2, then 1, the d3 bar. A target before d1 gives -1.
                If lInterIdx < 0 Then lInterIdx = (Not lInterIdx) - 1
            Else
                lInterIdx = ConvertRecord(oDPIntra, oDPInter, lIntraIdx, True, False)
            End If
            ' Out-of-range indexes repeat the previous aligned value; index 0 stays 0 when it has
            ' no match.
            If lInterIdx >= 0 AndAlso lInterIdx < afData.Length Then
                arrAlignedData(lIntraIdx) = afData(lInterIdx)
            ElseIf lIntraIdx > 0 Then
                arrAlignedData(lIntraIdx) = arrAlignedData(lIntraIdx - 1)
            End If
        Next
        AlignFloatData = arrAlignedData
    End Function
End Class
