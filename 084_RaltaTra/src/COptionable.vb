' Holds, for one underlying, a live option chain, a separate historical or modeled chain, and a
' date-ordered array of daily history records, and answers queries over them. Live contracts come
' in through AddContract, UpdateContract or Load and sit in symbol-keyed lists. From those lists
' Sort builds ordered arrays, and GetSortedChainGroupedByDate builds cached per-expiration groups
' that GetContractsByInTheMoney and GetFairValue read. History records arrive through
' BeginAddHistory, AddHistoryRecord and EndAddHistory, in that order; the volume, open interest,
' volatility and pricing methods then use the last record dated on or before a requested date.
' Three lock objects guard the state: moCallChain for the live chain and everything derived from
' it, moHistCallChain for the historical chain, and matHistory for the history and the double
' parameter sets.
Imports System.Collections.Generic
Imports System.Runtime.InteropServices.Marshal


Imports System.Xml
Imports System.IO

Imports System.Text

Imports OSUtility.modXmlUtils
Imports OSUtility.modOptionsUtils
Imports OSUtility.CRegression
Imports OSUtility.COptionContractDateStrikeComparer
Imports OSUtility.COptionContractITMComparer

Imports OSUtility.modUtilityMain
Imports OSUtility.modUtility

Imports OSUtility.modDBUtils
Imports System.Text.RegularExpressions
Imports System.Math
Imports OSUtility

Imports EldeLin.enuMode
Imports EldeLin.IOptionable.enuMoneyOffset

Imports EldeLin.modOTError


Imports System.Collections


Imports EldeLin
Imports EldeLin.IOptionable.enuSortingField


Public Class COptionable
    Implements IOptionable
#Region "Private variables declarations"
    ''' <summary>
    ''' Underlying symbol, set by the constructor or by Load. IsValidOption compares contract
    ''' underlyings against it, and Save writes it as the Symbol attribute of the Info element.
    ''' </summary>
    Private msSymbol As String
    Private msCountry As String
    Private msExchange As String

    Public Sub New()
    End Sub

    Public Sub New(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String)
        msSymbol = sSymbol
        msCountry = sCountry
        msExchange = sExchange
    End Sub
    Private mbSupportOptions As Boolean
    ''' <summary>
    ''' Becomes True as soon as any contract passed to AddContract, UpdateContract or Load is
    ''' weekly, and stays True until ClearChain resets it.
    ''' </summary>
    Private mbHasWeeklyOptions As Boolean

    ''' <summary>
    ''' Daily history records in ascending date order, which is what lets Array.BinarySearch find a
    ''' date. While loading, the array has spare capacity, so mnNumRecords rather than Length is the
    ''' record count until EndAddHistory trims it. The array object is also the lock for the history
    ''' and for the call and put parameter sets.
    ''' </summary>
    Private matHistory() As TypeOptionableHistoryRecord = New TypeOptionableHistoryRecord() {}
    Private mnNumRecords As Integer
    ''' <summary>
    ''' Set by EndAddHistory. While it is False, VolumeSum, OpenInterestSum and
    ''' ImpliedVolatilityUnderlier ask COptionsTelvoDexager to load the history first.
    ''' </summary>
    Private mbHistoryLoaded As Boolean

    ''' <summary>
    ''' Double-precision volatility parameters set through CallParams and PutParams. OptionPriceEx
    ''' prefers them to the history record whenever the matching side's VolSum is nonzero.
    ''' </summary>
    Private mtCallParams As TypeIVParamsDouble
    Private mtPutParams As TypeIVParamsDouble

    ''' <summary>
    ''' Live contracts keyed by option symbol, so enumerating Values yields symbol order.
    ''' moCallChain is also the lock for both live chains, the sorted arrays, the per-date groups
    ''' and the contract cache.
    ''' </summary>
    Private moCallChain As New SortedList(Of String, IOptionContract)
    Private moPutChain As New SortedList(Of String, IOptionContract)
    'Data realted to the underlying
    Private mfUnderlyingPrice As Single
    ''' <summary>
    ''' Together with mfUnderlyingPrice, replaces the passed stock price and the history interest
    ''' rate in OptionPriceEx, but only when both are nonzero.
    ''' </summary>
    Private mfInterestRate As Single

    Private mdUpdated As Date
    Private mdMostRecentQuoteTime As Date

    'Sorted order
    Private moSortedCall() As IOptionContract
    ''' <summary>
    ''' Copies of the live chains made by Sort and then ordered by a comparer. Chain hands them out
    ''' only while their length equals the chain count.
    ''' </summary>
    Private moSortedPut() As IOptionContract

    ''' <summary>
    ''' Per-expiration groups built from the sorted arrays on the first GetSortedChainGroupedByDate
    ''' call for each side. They are reused until ClearChain sets them to Nothing. GetFairValue
    ''' reads them but never builds them.
    ''' </summary>
    Private moSortedCallByDate As SortedList(Of Date, IOptionContract())
    Private moSortedPutByDate As SortedList(Of Date, IOptionContract())

    'Dictionary for contracts (with key being a string fully representing the contract request parameters).
    Private mcolContracts As Dictionary(Of String, IOptionContract)

    'Current sort order
    Private mnSortField As IOptionable.enuSortingField
    ''' <summary>
    ''' The last explicit comparer passed to Sort, used to skip sorting again with the same one;
    ''' cleared when the comparer for the sort field sorts the arrays.
    ''' </summary>
    Private moComparer As IComparer
    ''' <summary>
    ''' True when Sort has just rebuilt the arrays or SortField has changed. It tells Sort to
    ''' reorder the arrays even when bForceSort is False.
    ''' </summary>
    Private mbResort As Boolean

    'Historical chain
    Private moHistCallChain As New SortedList(Of String, IOptionContract)
    ''' <summary>
    ''' Historical or modeled contracts, kept apart from the live chain. moHistCallChain is the lock
    ''' for both of these maps and for the two sorted historical arrays.
    ''' </summary>
    Private moHistPutChain As New SortedList(Of String, IOptionContract)
    Private moHistSortedCall() As IOptionContract
    Private moHistSortedPut() As IOptionContract

    'Track the number of monitors which query GetContracts
    Friend RefCount As Integer
#End Region

    Public Property SupportsOptions() As Boolean Implements IOptionable.SupportsOptions
        Get
            Const sPROCEDURE As String = "SupportsOptions.Get"
            Dim sSource As String = String.Empty
            Try

                SupportsOptions = mbSupportOptions

            Catch ex As Exception When modOTError.FilterNativeException(GetExceptionPointers(), sSource)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbSupportOptions = Value
        End Set
    End Property

    Public ReadOnly Property HasWeeklyOptions() As Boolean Implements IOptionable.HasWeeklyOptions
        Get
            Const sPROCEDURE As String = "HasWeeklyOptions.Get"
            Dim sSource As String = String.Empty
            Try

                HasWeeklyOptions = mbHasWeeklyOptions

            Catch ex As Exception When modOTError.FilterNativeException(GetExceptionPointers(), sSource)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Returns the comparer-ordered array only when it holds as many contracts as the list.
    ''' Otherwise it returns the list's symbol-ordered Values, so after a contract is added the
    ''' chain comes back in symbol order until Sort runs again.
    ''' </summary>
    Public ReadOnly Property Chain(ByVal bCall As Boolean) As System.Collections.Generic.IList(Of EldeLin.IOptionContract) Implements IOptionable.Chain
        Get
            Const sPROCEDURE As String = "Chain.Get"
            Dim sSource As String = String.Empty
            Try
                SyncLock moCallChain
                    If bCall Then
                        If Not moSortedCall Is Nothing AndAlso moSortedCall.Length = moCallChain.Count Then
                            Chain = moSortedCall
                        Else
                            Chain = moCallChain.Values
                        End If
                    Else
                        If Not moSortedCall Is Nothing AndAlso moSortedPut.Length = moPutChain.Count Then
                            Chain = moSortedPut
                        Else
                            Chain = moPutChain.Values
                        End If
                    End If
                End SyncLock
            Catch ex As Exception When modOTError.FilterNativeException(GetExceptionPointers(), sSource)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Returns one value per requested date, taken from the last history record dated on or before
    ''' that date. A date before the first record gives 0. An empty history gives an all-zero array
    ''' with the same length as adDates.
    ''' </summary>
    Public Function VolumeSum(ByVal bCall As Boolean, ByVal adDates() As Date) As Single() Implements IOptionable.VolumeSum
        Const sPROCEDURE As String = "VolumeSum"
        Dim sSource As String = String.Empty
        Try
            ' History is loaded on demand only when goSecurity.AuthorizedOptionsModule2 is True;
            ' otherwise the method uses whatever records are already present.
            If modPrilaVikMain.goSecurity.AuthorizedOptionsModule2 AndAlso Not mbHistoryLoaded Then COptionsTelvoDexager.LoadOptionableHistory(Me)
            SyncLock matHistory
                Dim afSums((adDates.Length - 1)) As Single
                Dim n As Integer
                Dim i As Integer
                If mnNumRecords = 0 Then
                    Return afSums
                End If
                For i = 0 To adDates.Length - 1
                    n = Array.BinarySearch(matHistory, adDates(i))
                    ' When BinarySearch finds no exact match, it returns the complement of the
                    ' next larger record's index, and subtracting one gives the record just
                    ' before. With records for days 2, 3 and 5, a search for day 4 returns -3; Not
                    ' -3 is 2, minus 1 is index 1, the day 3 record. A search for day 1 returns
                    ' -1, which becomes index -1, so the sum is 0.
                    If n < 0 Then n = (Not n) - 1
                    If n < 0 Then
                        afSums(i) = 0.0
                    Else
                        If bCall Then
                            afSums(i) = matHistory(n).tParamsCalls.VolSum
                        Else
                            afSums(i) = matHistory(n).tParamsPuts.VolSum
                        End If
                    End If
                Next i
                Return afSums
            End SyncLock
        Catch ex As Exception When modOTError.FilterNativeException(GetExceptionPointers(), sSource)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Function

    ''' <summary>
    ''' Same date lookup as VolumeSum, but it reads OISum from the call or put parameters instead of
    ''' VolSum.
    ''' </summary>
    Public Function OpenInterestSum(ByVal bCall As Boolean, ByVal adDates() As Date) As Single() Implements IOptionable.OpenInterestSum
        Const sPROCEDURE As String = "OpenInterestSum"
        Dim sSource As String = String.Empty
        Try
            If modPrilaVikMain.goSecurity.AuthorizedOptionsModule2 AndAlso Not mbHistoryLoaded Then COptionsTelvoDexager.LoadOptionableHistory(Me)
            SyncLock matHistory
                Dim afSums((adDates.Length - 1)) As Single
                Dim n As Integer
                Dim i As Integer

                If mnNumRecords = 0 Then
                    Return afSums
                End If
                For i = 0 To adDates.Length - 1
                    n = Array.BinarySearch(matHistory, adDates(i))
                    If n < 0 Then n = (Not n) - 1
                    If n < 0 Then
                        afSums(i) = 0.0
                    Else
                        If bCall Then
                            afSums(i) = matHistory(n).tParamsCalls.OISum
                        Else
                            afSums(i) = matHistory(n).tParamsPuts.OISum
                        End If
                    End If
                Next i
                Return afSums
            End SyncLock
        Catch ex As Exception When modOTError.FilterNativeException(GetExceptionPointers(), sSource)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Function

    ''' <summary>
    ''' The first record is the earliest, because records are kept in ascending order. With no
    ''' records the property returns the default Date value.
    ''' </summary>
    Public ReadOnly Property HistoryStartDate() As Date Implements IOptionable.HistoryStartDate
        Get
            Const sPROCEDURE As String = "HistoryStartDate.Get"
            Dim sSource As String = String.Empty
            Try
                SyncLock matHistory
                    If mnNumRecords <= 0 Then
                        Return Nothing
                    End If
                    Return matHistory(0).Date
                End SyncLock
            Catch ex As Exception When modOTError.FilterNativeException(GetExceptionPointers(), sSource)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
            End Try
        End Get
    End Property

    Public Property SortField() As IOptionable.enuSortingField Implements IOptionable.SortField
        Get
            Const sPROCEDURE As String = "SortField.Get"
            Dim sSource As String = String.Empty
            Try
                SortField = mnSortField
            Catch ex As Exception When modOTError.FilterNativeException(GetExceptionPointers(), sSource)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
            End Try
        End Get
        Set(ByVal value As IOptionable.enuSortingField)
            ' A resort is flagged only when the value really changes. Assigning the current value
            ' clears the flag, even if an earlier Sort left it set because no comparer existed for
            ' the old field.
            If mnSortField <> value Then
                mbResort = True
            Else
                mbResort = False
            End If
            mnSortField = value
        End Set
    End Property

    ''' <summary>
    ''' Copies the record in effect on dDate into tModeledData and returns True. It returns False,
    ''' leaving tModeledData untouched, when no record applies.
    ''' </summary>
    Public Function GetModeledDataRecord(ByVal dDate As Date, ByRef tModeledData As TypeOptionableHistoryRecord) As Boolean Implements IOptionable.GetModeledDataRecord
        Const sPROCEDURE As String = "GetModeledDataRecord"
        Dim sSource As String = String.Empty
        Try
            Dim nIndex As Integer
            SyncLock matHistory
                ' A default (empty) date selects the latest record, index mnNumRecords - 1. With
                ' no records that index is -1, so the bounds check below returns False.
                If dDate = Nothing Then
                    nIndex = mnNumRecords - 1
                Else
                    nIndex = Array.BinarySearch(matHistory, dDate)
                    If nIndex < 0 Then nIndex = (Not nIndex) - 1
                End If
                If nIndex < 0 OrElse nIndex >= mnNumRecords Then
                    Return False
                End If
                tModeledData = matHistory(nIndex)
                Return True
            End SyncLock
        Catch ex As Exception When modOTError.FilterNativeException(GetExceptionPointers(), sSource)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Function

    ''' <summary>
    ''' The returned index is a position in the symbol-keyed list, not in the sorted arrays or the
    ''' per-date groups. It is -1 when no contract matches.
    ''' </summary>
    Public Function GetIndexOf(ByVal fStrike As Single, ByVal dExpDate As Date, ByVal bCall As Boolean) As Integer Implements IOptionable.GetIndexOf
        Const sPROCEDURE As String = "GetIndexOf"
        Dim sSource As String = String.Empty
        Try
            SyncLock moCallChain
                If bCall Then
                    Return GetIndexOfInChain(moCallChain, fStrike, dExpDate, bCall)
                Else
                    Return GetIndexOfInChain(moPutChain, fStrike, dExpDate, bCall)
                End If
            End SyncLock
        Catch ex As Exception When modOTError.FilterNativeException(GetExceptionPointers(), sSource)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Function

    ''' <summary>
    ''' Linear scan of the list in key order. It returns the first contract whose strike, side and
    ''' expiration day all match.
    ''' </summary>
    Private Function GetIndexOfInChain(ByVal oChain As SortedList(Of String, IOptionContract), ByVal fStrike As Single, ByVal dExpDate As Date, ByVal bCall As Boolean) As Integer
        Const sPROCEDURE As String = "GetIndexOfInChain"
        If oChain Is Nothing Then
            Return -1
        End If
        Dim i As Integer
        With oChain
            For i = 0 To .Count - 1
                With .Item(.Keys.Item(i))
                    ' Strikes are compared as exact Single values. Expirations are compared by
                    ' calendar day only, so a time of day on either date is ignored.
                    If .Contract.StrikePrice = fStrike AndAlso .Contract.Call = bCall Then
                        If .Contract.ExpirationDate.Date = dExpDate.Date Then
                            Return i
                        End If
                    End If
                End With
            Next i
        End With
        Return -1
    End Function

    ''' <summary>
    ''' Builds a historical contract purely from what ParseOptionSymbol extracts from the symbol.
    ''' When parsing fails, the method returns Nothing and stores nothing.
    ''' </summary>
    Public Function BuildHistContractFromOptionSymbol(ByVal sOptionSymbol As String) As EldeLin.IOptionContract Implements IOptionable.BuildHistContractFromOptionSymbol
        Const sPROCEDURE As String = "BuildContractFromOptionSymbol"
        Dim sSource As String = String.Empty
        Try
            Dim oContract As COptionContract
            oContract = New COptionContract
            Dim bIsCall As Boolean
            Dim sUnderlyingSymbol As String
            Dim dExpiration As Date
            Dim fStrikePrice As Single
            If ParseOptionSymbol(sOptionSymbol, bIsCall, sUnderlyingSymbol, dExpiration, fStrikePrice) Then
                With oContract.Contract
                    .Call = bIsCall
                    .Symbol = sOptionSymbol
                    .StrikePrice = fStrikePrice
                    .ExpirationDate = dExpiration
                    .UnderlyingSymbol = sUnderlyingSymbol
                    ' The unit is fixed at 100 and the contract is marked as not from the real
                    ' chain. If the historical chain already has an entry with this symbol, that
                    ' entry is kept, but the new object is still returned.
                    .Unit = 100
                    .IsFromRealChain = False
                End With
                AddHistContract(oContract)
            Else
                oContract = Nothing
            End If
            BuildHistContractFromOptionSymbol = oContract
        Catch ex As Exception When modOTError.FilterNativeException(GetExceptionPointers(), sSource)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Function

    ''' <summary>
    ''' Memoizing front end for GetContractsByInTheMoneyEx. Results are keyed by a text rendering of
    ''' the request parameters and stored in mcolContracts under the moCallChain lock.
    ''' </summary>
    Private Function GetContractsByInTheMoney(ByVal fAmount As Single, ByVal bITM As Boolean, ByVal nMoneyOffsetUnit As IOptionable.enuMoneyOffset, ByVal nOffsetToCurrentExpDate As Integer, ByVal nMonthIncrement As Integer, ByVal bCall As Boolean, ByVal fStockPrice As Single, ByVal dDate As Date, ByVal sUnderlyerSymbol As String, ByVal bUseWeeklyOptions As Boolean, ByVal bRightEdge As Boolean, ByVal bForceModeledData As Boolean) As EldeLin.IOptionContract Implements IOptionable.GetContractsByInTheMoney
        Dim osb As New System.Text.StringBuilder(50)
        SyncLock moCallChain

            ' The cache is dropped once it holds more than five entries per live contract. With 40
            ' calls and 40 puts, it is discarded when it exceeds 400 entries and a fresh one is
            ' started.
            If Not mcolContracts Is Nothing AndAlso mcolContracts.Count > 5 * (moPutChain.Count + moCallChain.Count) Then mcolContracts = Nothing
            ' Keys are compared case-insensitively under the current culture, so a symbol's letter
            ' case does not create separate entries.
            If mcolContracts Is Nothing Then mcolContracts = New Dictionary(Of String, IOptionContract)(StringComparer.CurrentCultureIgnoreCase)
            With osb
                .Append(bCall)
                .Append("; ")
                .Append(nMonthIncrement)
                .Append("; ")
                .Append(bITM)
                .Append("; ")
                .Append(fAmount)
                .Append("; ")
                .Append(nMoneyOffsetUnit)
                .Append("; ")
                .Append(nOffsetToCurrentExpDate)
                .Append("; ")
                .Append(fStockPrice)
                .Append("; ")
                .Append(dDate)
                .Append("; ")
                ' Whether the date falls before today is part of the key, because the lookup takes
                ' the historical branch for past dates.
                .Append(dDate.Date < Now.Date)
                .Append("; ")
                .Append(sUnderlyerSymbol)
                .Append("; ")
                .Append(bUseWeeklyOptions)
            End With
            ' bRightEdge and bForceModeledData are not part of the key, so requests that differ
            ' only in those two share one cached result.
            Dim sKey As String = osb.ToString
            Dim oContract As IOptionContract
            If mcolContracts.TryGetValue(sKey, oContract) Then
                Return oContract
            End If
            oContract = GetContractsByInTheMoneyEx(fAmount, bITM, nMoneyOffsetUnit, nOffsetToCurrentExpDate, nMonthIncrement, bCall, fStockPrice, dDate, sUnderlyerSymbol, bUseWeeklyOptions, bRightEdge, bForceModeledData)
            ' Nothing results are cached as well, so a failed request is not recomputed until the
            ' cache is cleared by ClearChain, ClearTempCache or the size check above.
            mcolContracts.Add(sKey, oContract)
            Return oContract
        End SyncLock
    End Function

    ''' <summary>
    ''' Resolves one contract a given distance from the money. Past dates, forced modeling, and
    ''' simulation or lab mode build a modeled contract. Otherwise it picks an expiration group from
    ''' the live chain, finds the base strike nearest the stock price, and steps nOffset strikes
    ''' from it.
    ''' </summary>
    Private Function GetContractsByInTheMoneyEx(ByVal fAmount As Single, ByVal bITM As Boolean, ByVal nMoneyOffsetUnit As IOptionable.enuMoneyOffset, ByVal nOffsetToCurrentExpDate As Integer, ByVal nMonthIncrement As Integer, ByVal bCall As Boolean, ByVal fStockPrice As Single, ByVal dDate As Date, ByVal sUnderlyerSymbol As String, ByVal bUseWeeklyOptions As Boolean, ByVal bRightEdge As Boolean, ByVal bForceModeledData As Boolean) As EldeLin.IOptionContract
        Dim oChainForDate() As IOptionContract
        Dim oContract As IOptionContract
        Dim n As Integer = 0
        Dim bWasBase As Boolean
        Dim nMonthCount As Integer
        Dim nOffset As Integer
        Dim oChain As SortedList(Of Date, IOptionContract())
        Dim oContracts As New List(Of IOptionContract)
        ' With enuStrike, fAmount is a count of strikes to step: positive toward in-the-money,
        ' negative toward out-of-the-money.
        If nMoneyOffsetUnit = enuStrike Then
            ' With enuStrike, fAmount 2 gives nOffset 2 when bITM is True and -2 when it is False.
            ' The stock price is not changed.
            nOffset = CInt(TIIf(bITM, fAmount, -fAmount))
        ElseIf nMoneyOffsetUnit = enuATR OrElse nMoneyOffsetUnit = enuPoints Then
            ' With ATR or point units, the distance is applied to the stock price instead, and
            ' then the code steps one strike beyond the base. For example, an in-the-money call
            ' with fAmount 5 and stock price 100 searches around 95, and a put searches around
            ' 105. For any other unit, nOffset stays 0.
            fStockPrice += TIIf(bCall, -1, 1) * CInt(TIIf(bITM, fAmount, -fAmount))
            nOffset = TIIf(bITM, 1, -1)
        End If
        'Next, determine if we should retrieve historical data
        If bForceModeledData OrElse (dDate.Date < Now.Date) OrElse goGlobals.Mode = enuMode.SIMULATION_MODE OrElse goGlobals.Mode = enuMode.LAB_MODE Then
            oContract = New COptionContract
            If BuildHistoricalContract(bCall, bITM, nOffsetToCurrentExpDate, nOffset, nMonthIncrement, fStockPrice, dDate, sUnderlyerSymbol, oContract) Then
                AddHistContract(oContract)
                oContract.Contract.IsFromRealChain = False
                Return oContract
            Else
                Return Nothing
            End If
        End If

        ' The live path needs both calls and puts to be present.
        If Not HasChain Then Return Nothing

        'GET THE SORTED ARRAY OF OPTION BY CONTRACT
        If mnSortField <> IOptionable.enuSortingField.InTheMoney AndAlso mnSortField <> IOptionable.enuSortingField.Default Then Return Nothing
        ' dDate only decides which expirations are included the first time the groups are built;
        ' after that, the cached groups are returned whatever dDate is.
        oChain = GetSortedChainGroupedByDate(bCall, dDate)
        If oChain Is Nothing OrElse oChain.Count = 0 Then Return Nothing

        'NOW that we have the whole chain sorted and grouped by date, in a 'Strike-platform'-way,
        'store in n, which represents the row number, where the expdate is greater or equal
        'to today + nOffsetToCurrentExpDate
        If bRightEdge Then
            ' Skips expirations that are nOffsetToCurrentExpDate days or fewer from today. With an
            ' offset of 7 and groups 3 and 10 days out, n ends at 1.
            n = 0
            Do While n < oChain.Count AndAlso (oChain.Keys.Item(n) - Now.Date).Days <= nOffsetToCurrentExpDate
                n += 1
            Loop
            If Not bUseWeeklyOptions Then
                Do While n < oChain.Count
                    oChainForDate = oChain.Values.Item(n)
                    ' When weeklies are not wanted, any leading groups whose first contract is
                    ' weekly are skipped as well.
                    If oChainForDate Is Nothing OrElse oChainForDate.Length = 0 OrElse Not oChainForDate(0).Contract.IsWeekly Then Exit Do
                    n += 1
                Loop
            End If

            ' With weeklies allowed, nMonthIncrement counts every expiration group. Past the last
            ' group, the result is Nothing.
            If n + nMonthIncrement < oChain.Count Then
                If bUseWeeklyOptions Then
                    If mnSortField = IOptionable.enuSortingField.Default AndAlso Not bCall Then
                        'Must clone, as it will be reversed.
                        ReDim oChainForDate(0 To oChain.Values.Item(n + nMonthIncrement).Length - 1)
                        ' The group arrays are the cached per-date lists shared with later calls
                        ' and with GetFairValue, so a copy is reversed rather than the original.
                        ' The Default comparer orders strikes ascending; reversed puts run
                        ' descending, so for both sides a higher index means further out of the
                        ' money.
                        Array.Copy(oChain.Values.Item(n + nMonthIncrement), oChainForDate, oChainForDate.Length)
                        Array.Reverse(oChainForDate)
                    Else
                        oChainForDate = oChain.Values.Item(n + nMonthIncrement)
                    End If
                Else
                    ' Counts regular expirations and stops on the first one past nMonthIncrement,
                    ' leaving that group in oChainForDate. With nMonthIncrement 1 and groups
                    ' regular, weekly, regular, the count reaches 2 on the third group, which is
                    ' chosen. If the groups run out first, the last group examined is used.
                    Do While n < oChain.Count

                        If mnSortField = IOptionable.enuSortingField.Default AndAlso Not bCall Then
                            'Must clone, as it will be reversed.
                            ReDim oChainForDate(0 To oChain.Values.Item(n).Length - 1)
                            Array.Copy(oChain.Values.Item(n), oChainForDate, oChainForDate.Length)
                            Array.Reverse(oChainForDate)
                        Else
                            oChainForDate = oChain.Values.Item(n)
                        End If

                        If oChainForDate Is Nothing OrElse oChainForDate.Length = 0 Then Exit Do

                        If oChainForDate(0).Contract.IsRegular Then
                            nMonthCount += 1
                            If nMonthCount > nMonthIncrement Then Exit Do
                        End If
                        n += 1

                        If oChainForDate Is Nothing OrElse oChainForDate.Length <= 0 Then Exit Do
                    Loop
                End If
            Else
                Return Nothing
            End If
        Else

            ' Without bRightEdge, nMonthIncrement indexes the groups directly. It counts every
            ' expiration from the earliest one on or after the date, weeklies included.
            If nMonthIncrement < oChain.Count Then
                'SAME AS ABOVE
                If mnSortField = IOptionable.enuSortingField.Default AndAlso Not bCall Then
                    ReDim oChainForDate(0 To oChain.Values.Item(nMonthIncrement).Length - 1)
                    Array.Copy(oChain.Values.Item(nMonthIncrement), oChainForDate, oChainForDate.Length)
                    Array.Reverse(oChainForDate)
                Else
                    oChainForDate = oChain.Values.Item(nMonthIncrement)
                End If
            Else
                Return Nothing
            End If
        End If

        'FIND THE BASE PRICE (CONTRACT)
        n = FindBaseContractIndex(oChainForDate, bITM, fStockPrice, bWasBase)

        ' Positive offsets move toward lower indexes, which is into the money given the ordering
        ' above. A base at index 3 with nOffset 2 selects index 1. An index outside the group,
        ' including a base of -1, gives Nothing.
        If n - nOffset < 0 OrElse n - nOffset > oChainForDate.Length - 1 Then Return Nothing

        oContract = oChainForDate(n - nOffset)
        ' The result is looked up again by symbol, so in real mode the caller gets the live
        ' chain's own object.
        Return GetOptionContract(oContract.Contract.Symbol)
    End Function

    ''' <summary>
    ''' Public access to the per-expiration groups of the live chain. Each side is built once and
    ''' then cached.
    ''' </summary>
    Public Function GetSortedChainGroupedByDate(ByVal bCall As Boolean, ByVal dCurrentDate As Date) As SortedList(Of Date, IOptionContract()) Implements IOptionable.GetSortedChainGroupedByDate
        Const sPROCEDURE As String = "GetSortedChainGroupedByDate"
        Dim sSource As String = String.Empty
        Try
            SyncLock moCallChain
                ' An unsorted chain is sorted here with stock price 0, which is the price the
                ' IOptionable.enuSortingField.InTheMoney comparer then uses.
                If moSortedCall Is Nothing OrElse moSortedCall.Length = 0 Then Sort(0.0, Nothing, True)
                If bCall Then
                    ' The groups are cached after the first build, so a later call with a
                    ' different date returns the earlier grouping until ClearChain resets it.
                    If moSortedCallByDate Is Nothing Then moSortedCallByDate = GetSortedChainGroupedByDate(moSortedCall, dCurrentDate)
                    Return moSortedCallByDate
                Else
                    If moSortedPutByDate Is Nothing Then moSortedPutByDate = GetSortedChainGroupedByDate(moSortedPut, dCurrentDate)
                    Return moSortedPutByDate
                End If
            End SyncLock
        Catch ex As Exception When modOTError.FilterNativeException(GetExceptionPointers(), sSource)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Function

    ''' <summary>
    ''' Unlike the live version, this rebuilds the grouping on every call. It sorts the historical
    ''' arrays first when the call array is empty.
    ''' </summary>
    Public Function GetSortedHistChainGroupedByDate(ByVal bCall As Boolean, ByVal dNow As Date) As SortedList(Of Date, IOptionContract()) Implements IOptionable.GetSortedHistChainGroupedByDate
        Const sPROCEDURE As String = "GetSortedHistChainGroupedByDate"
        Dim sSource As String = String.Empty
        Try
            SyncLock moHistCallChain
                ' ClearHistChain leaves empty arrays rather than Nothing, so the first call after
                ' a clear triggers a new sort.
                If moHistSortedCall Is Nothing OrElse moHistSortedCall.Length = 0 Then SortHistorical()
                If bCall Then
                    Return Me.GetSortedChainGroupedByDate(moHistSortedCall, dNow)
                Else
                    Return Me.GetSortedChainGroupedByDate(moHistSortedPut, dNow)
                End If
            End SyncLock
        Catch ex As Exception When modOTError.FilterNativeException(GetExceptionPointers(), sSource)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Function

    ''' <summary>
    ''' Real mode searches the live calls, then the live puts. Lab and simulation modes go to the
    ''' historical chain. Any other mode, or a symbol not found, returns Nothing.
    ''' </summary>
    Public Function GetOptionContract(ByVal sOptionContractSymbol As String) As EldeLin.IOptionContract Implements IOptionable.GetOptionContract
        Const sPROCEDURE As String = "GetOptionContract"
        Dim sSource As String = String.Empty
        Try
            If goGlobals.Mode = enuMode.REAL_MODE Then
                SyncLock moCallChain
                    If moCallChain.ContainsKey(sOptionContractSymbol) Then
                        Return moCallChain.Item(sOptionContractSymbol)
                    ElseIf moPutChain.ContainsKey(sOptionContractSymbol) Then
                        Return moPutChain.Item(sOptionContractSymbol)
                    End If
                End SyncLock
            ElseIf goGlobals.Mode = enuMode.LAB_MODE OrElse goGlobals.Mode = enuMode.SIMULATION_MODE Then
                Return Me.GetHistOptionContract(sOptionContractSymbol)
            End If
            Return Nothing
        Catch ex As Exception When modOTError.FilterNativeException(GetExceptionPointers(), sSource)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Function

    ''' <summary>
    ''' A stored historical contract is re-flagged as not from the real chain before it is returned.
    ''' An unknown symbol falls through to BuildHistContractFromOptionSymbol, which also stores the
    ''' new contract, so later calls with the same parseable symbol find the stored one.
    ''' </summary>
    Public Function GetHistOptionContract(ByVal sOptionContractSymbol As String) As EldeLin.IOptionContract Implements IOptionable.GetHistOptionContract
        Const sPROCEDURE As String = "GetHistOptionContract"
        Dim sSource As String = String.Empty
        Try
            SyncLock moHistCallChain
                If Not moHistCallChain Is Nothing AndAlso moHistCallChain.ContainsKey(sOptionContractSymbol) Then
                    With moHistCallChain.Item(sOptionContractSymbol)
                        .Contract.IsFromRealChain = False
                        Return moHistCallChain.Item(sOptionContractSymbol)
                    End With
                ElseIf Not moHistPutChain Is Nothing AndAlso moHistPutChain.ContainsKey(sOptionContractSymbol) Then
                    With moHistPutChain.Item(sOptionContractSymbol)
                        .Contract.IsFromRealChain = False
                        Return moHistPutChain.Item(sOptionContractSymbol)
                    End With
                End If
            End SyncLock
            Return BuildHistContractFromOptionSymbol(sOptionContractSymbol)
        Catch ex As Exception When modOTError.FilterNativeException(GetExceptionPointers(), sSource)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Function

    'function that uses the corresponding chain (by date and call/put) of the contract
    'to approximate the fair value of it, using a quadratic regression (using the
    'last, ask or bid of each previous (below or higher in strike order) two, ending with the
    'main contract the user wants to value.
    Public Function GetFairValue(ByVal oContract As EldeLin.IOptionContract, ByVal bLong As Boolean) As Double Implements IOptionable.GetFairValue
        ' The neighbours come from the cached per-date groups, so GetSortedChainGroupedByDate must
        ' already have run for the contract's side; otherwise the result is 0. The expiration must
        ' also match a group key exactly, time of day included.
        Const sPROCEDURE As String = "GetFairValue"
        Dim sSource As String = String.Empty
        Dim nCount As Integer
        Try
            Dim afValues() As Single
            Dim afStrikes() As Single
            Dim i As Integer, nIdx As Integer, nEndIdx As Integer, nStartIdx As Integer
            Dim aoContracts As EldeLin.IOptionContract()

            With oContract.Contract

                If .Call Then
                    If moSortedCallByDate Is Nothing Then Return 0.0
                    If Not moSortedCallByDate.ContainsKey(.ExpirationDate) Then Return 0.0
                    aoContracts = moSortedCallByDate.Item(.ExpirationDate)
                Else
                    If moSortedPutByDate Is Nothing Then Return 0.0
                    If Not moSortedPutByDate.ContainsKey(.ExpirationDate) Then Return 0.0
                    aoContracts = moSortedPutByDate.Item(.ExpirationDate)
                End If

                'Fix the index
                For i = 0 To aoContracts.Length - 1
                    ' Locates the first contract in the group with the same strike. If none
                    ' exists, the loop ends at Length and the method returns 0.
                    If aoContracts(i).Contract.StrikePrice = .StrikePrice Then
                        Exit For
                    End If
                Next i
                If i >= aoContracts.Length Then Return 0.0

                'Assemble the rest of prices and strikes.
                nEndIdx = Min(i + 2, aoContracts.Length - 1)
                nStartIdx = Max(0, i - 2)
                ' At least three neighbouring points are required, and the arrays are sized to
                ' exactly the number of neighbours, because the contract's own strike is skipped.
                If nEndIdx - nStartIdx <= 2 Then Return 0.0
                ReDim afStrikes(nEndIdx - nStartIdx - 1)
                ReDim afValues(nEndIdx - nStartIdx - 1)
                'We will be including up to two previous contract points, preferably in the
                'ITM direction (if available). 
                For nIdx = nStartIdx To nEndIdx
                    If aoContracts(nIdx).Contract.StrikePrice = .StrikePrice Then
                        Continue For
                    End If
                    afStrikes(nCount) = aoContracts(nIdx).Contract.StrikePrice
                    If bLong Then
                        ' A buyer is valued on asks and a seller on bids. A zero quote falls back
                        ' to the last trade price.
                        afValues(nCount) = aoContracts(nIdx).Ask
                    Else
                        afValues(nCount) = aoContracts(nIdx).Bid
                    End If
                    If afValues(nCount) = 0.0 Then
                        afValues(nCount) = aoContracts(nIdx).Last
                    End If

                    nCount += 1
                Next nIdx

            End With

            Dim oReg As New CRegression
            With oReg
                ' The neighbour strikes and prices go to CRegression with 2 as its last argument.
                ' The fitted output at the contract's own strike becomes the fair value.
                .Initialize(afStrikes, afValues, 2)
                .CalculateRegression()
                GetFairValue = .Output(oContract.Contract.StrikePrice)
            End With
            ' A zero or negative fitted value is reported as 0.
            If GetFairValue <= 0.0 Then Return 0.0
        Catch ex As Exception When modOTError.FilterNativeException(GetExceptionPointers(), sSource)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Function

    ''' <summary>
    ''' Keeps moSortedCall and moSortedPut in step with the chains and ordered by either an explicit
    ''' comparer or the comparer for the current sort field. A changed chain size is detected by
    ''' count alone and triggers a full rebuild.
    ''' </summary>
    Public Sub Sort(ByVal fStockPrice As Single, ByVal oComparer As IComparer, ByVal bForceSort As Boolean) Implements IOptionable.Sort
        Const sPROCEDURE As String = "Sort"
        Dim sSource As String = String.Empty
        Try
            SyncLock moCallChain
                ' The array is refilled from the list whenever its length differs from the
                ' contract count. The copy comes out in symbol order and is marked for resorting.
                ' An empty chain gives an empty array.
                If (moSortedCall Is Nothing OrElse moSortedCall.Length = 0 OrElse moSortedCall.Length <> moCallChain.Count) Then
                    ReDim moSortedCall(moCallChain.Count - 1)
                    Dim i As Integer = 0
                    Dim oContract As IOptionContract
                    For Each oContract In moCallChain.Values
                        moSortedCall(i) = oContract
                        i += 1
                    Next
                    mbResort = True
                End If
                If (moSortedPut Is Nothing OrElse moSortedPut.Length = 0 OrElse moSortedPut.Length <> moPutChain.Count) Then
                    ReDim moSortedPut(moPutChain.Count - 1)
                    Dim i As Integer = 0
                    Dim oContract As IOptionContract
                    For Each oContract In moPutChain.Values
                        moSortedPut(i) = oContract
                        i += 1
                    Next
                    mbResort = True
                End If
                ' An explicit comparer sorts when a resort is pending (the arrays were rebuilt) or
                ' it differs from the last one used, by Equals. Otherwise the comparer for
                ' mnSortField is used when a resort is pending or forced.
                If Not oComparer Is Nothing Then
                    If mbResort OrElse moComparer Is Nothing OrElse Not moComparer.Equals(oComparer) Then
                        Array.Sort(moSortedCall, oComparer)
                        Array.Sort(moSortedPut, oComparer)
                        moComparer = oComparer
                        mbResort = False
                    End If
                ElseIf mbResort OrElse bForceSort Then
                    ' GetComparer returns Nothing for sort fields other than Default and
                    ' InTheMoney. In that case the arrays stay in symbol order and mbResort stays
                    ' True.
                    Dim oComparerTemp As IComparer = GetComparer(fStockPrice)
                    If Not oComparerTemp Is Nothing Then
                        Array.Sort(moSortedCall, oComparerTemp)
                        Array.Sort(moSortedPut, oComparerTemp)
                        moComparer = Nothing
                        mbResort = False
                    End If
                End If
            End SyncLock
        Catch ex As Exception When modOTError.FilterNativeException(GetExceptionPointers(), sSource)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the historical arrays only when their lengths differ from the map counts, and sorts
    ''' by date and then strike only after such a rebuild. A side with no contracts is neither
    ''' rebuilt nor sorted.
    ''' </summary>
    Public Sub SortHistorical() Implements IOptionable.SortHistorical
        Const sPROCEDURE As String = "SortHistorical"
        Dim sSource As String = String.Empty
        Try
            SyncLock moHistCallChain
                With moHistCallChain
                    Dim bUpdated As Boolean
                    If .Count > 0 Then
                        If moHistSortedCall Is Nothing OrElse _
                            moHistSortedCall.Length = 0 OrElse _
                            moHistSortedCall.Length <> moHistCallChain.Count Then
                            ReDim moHistSortedCall(moHistCallChain.Count - 1)
                            Dim i As Integer = 0
                            Dim oContract As IOptionContract
                            For Each oContract In moHistCallChain.Values
                                moHistSortedCall(i) = oContract
                                i += 1
                            Next
                            bUpdated = True
                        End If
                    End If
                    With moHistPutChain
                        If .Count > 0 Then
                            If moHistSortedPut Is Nothing OrElse _
                            moHistSortedPut.Length = 0 OrElse _
                            moHistSortedPut.Length <> moHistPutChain.Count Then
                                ReDim moHistSortedPut(moHistPutChain.Count - 1)
                                Dim i As Integer = 0
                                Dim oContract As IOptionContract
                                For Each oContract In moHistPutChain.Values
                                    moHistSortedPut(i) = oContract
                                    i += 1
                                Next
                                bUpdated = True
                            End If
                        End If
                    End With
                    If bUpdated Then
                        Dim oComparerTemp As IComparer
                        'Use a date/asc, strike/asc comparer
                        oComparerTemp = New OSUtility.COptionContractDateStrikeComparer
                        If Not oComparerTemp Is Nothing Then
                            If moHistSortedCall Is Nothing OrElse _
                                Not moHistSortedCall.Count() > 0 Then
                            Else
                                Array.Sort(moHistSortedCall, oComparerTemp)
                            End If
                            If moHistSortedPut Is Nothing OrElse _
                                Not moHistSortedPut.Count() > 0 Then
                            Else
                                Array.Sort(moHistSortedPut, oComparerTemp)
                            End If
                        End If
                    End If
                End With
            End SyncLock
        Catch ex As Exception When modOTError.FilterNativeException(GetExceptionPointers(), sSource)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Sub

    ''' <summary>
    ''' Maps the current sort field to a new comparer. The in-the-money comparer is given the stock
    ''' price it orders contracts around.
    ''' </summary>
    Private Function GetComparer(ByVal fStock As Single) As IComparer
        Select Case mnSortField
            Case IOptionable.enuSortingField.Default
                Return New COptionContractDateStrikeComparer
            Case IOptionable.enuSortingField.InTheMoney
                Return New COptionContractITMComparer(fStock)
            Case Else
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Loads history whenever it is not yet loaded, with no authorization check, and does so while
    ''' holding the history lock.
    ''' </summary>
    Public Function ImpliedVolatilityUnderlier(ByVal dOnDate As Date) As Single Implements IOptionable.ImpliedVolatilityUnderlier
        Const sPROCEDURE As String = "ImpliedVolatilityUnderlier"
        Dim sSource As String = String.Empty
        Try
            SyncLock matHistory
                If Not mbHistoryLoaded Then COptionsTelvoDexager.LoadOptionableHistory(Me)
                Dim nRec As Integer
                nRec = Array.BinarySearch(matHistory, dOnDate)
                If nRec < 0 Then
                    nRec = (Not nRec) - 1
                    If nRec < 0 Then Return 0.0
                End If
                ' Averages the IVC field of the call and put parameters in the record in effect on
                ' the date.
                Return (matHistory(nRec).tParamsCalls.IVC + matHistory(nRec).tParamsPuts.IVC) / 2
            End SyncLock
        Catch ex As Exception When modOTError.FilterNativeException(GetExceptionPointers(), sSource)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Function

    Public Function ImpliedVolatility(ByVal dOnDate As Date, ByVal bCall As Boolean, ByVal fStrikePrice As Single, ByVal dExpirationDate As Date, ByVal fStockPrice As Single) As Single Implements IOptionable.ImpliedVolatility
        Const sPROCEDURE As String = "ImpliedVolatility"
        Dim sSource As String = String.Empty
        Try
            Dim nIndex As Integer
            Dim nNumDaysToExp As Integer
            Dim dblTimeSpan As TimeSpan
            ' With no history at all, the method returns 0 before any date arithmetic.
            If mnNumRecords = 0 Then Return 0.0

            dblTimeSpan = dExpirationDate.Subtract(dOnDate)
            ' The dates keep their time of day here, so a fractional day count is converted to a
            ' whole number when assigned to the Integer. An expiration less than a whole day away
            ' can therefore give 0 and return 0.
            nNumDaysToExp = dblTimeSpan.TotalDays
            If nNumDaysToExp <= 0.0 Then Return 0.0
            SyncLock matHistory
                nIndex = Array.BinarySearch(matHistory, dOnDate)
                If nIndex < 0 Then
                    nIndex = (Not nIndex) - 1
                    If nIndex < 0 Then Return 0.0
                End If
                ' Evaluates the record's volatility parameters for the strike, days to expiry and
                ' stock price.
                Return ImpliedVolatility(bCall, fStrikePrice, nNumDaysToExp, fStockPrice, matHistory(nIndex))
            End SyncLock
        Catch ex As Exception When modOTError.FilterNativeException(GetExceptionPointers(), sSource)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Function

    Public Function OptionPrice(ByVal dOnDate As Date, ByVal bCall As Boolean, ByVal fStrikePrice As Single, ByVal dExpirationDate As Date, ByVal fStockPrice As Single) As Single Implements IOptionable.OptionPrice
        Const sPROCEDURE As String = "OptionPrice"
        Dim sSource As String = String.Empty
        Try
            Dim fResult As Single
            Dim fIV As Single
            Dim nIndex As Integer
            Dim nNumDaysToExp As Integer
            Dim dblTimeSpan As TimeSpan
            '****IMPORTANT, BECAUSE dExpirationDate COULD INCLUDE TIME, WHICH WE DO NOT CARE ABOUT
            '****WE SET IT TO BE EQUAL TO THE DATE ITSELF
            dExpirationDate = dExpirationDate.Date
            dOnDate = dOnDate.Date
            dblTimeSpan = dExpirationDate.Subtract(dOnDate)
            nNumDaysToExp = dblTimeSpan.TotalDays
            ' Both dates were truncated to midnight first, so an option expiring on dOnDate or
            ' earlier prices at 0.
            If nNumDaysToExp <= 0.0 Then Return 0.0
            SyncLock matHistory
                nIndex = Array.BinarySearch(matHistory, dOnDate)
                If nIndex < 0 Then
                    nIndex = (Not nIndex) - 1
                    If nIndex < 0 Then Return 0.0
                End If
                fIV = ImpliedVolatility(bCall, fStrikePrice, nNumDaysToExp, fStockPrice, matHistory(nIndex))
                ' A zero volatility, or a failed calculation in CalculateOptionValue, yields 0
                ' rather than an error.
                If fIV = 0.0 Then Return 0.0
                If Not OSUtility.modOptionsUtils.CalculateOptionValue(bCall, fStockPrice, fStrikePrice, matHistory(nIndex).fInterestRate, fIV, nNumDaysToExp, fResult) Then Return 0.0
                ' The calculated value is rounded to four decimal places before being returned as
                ' Single.
                Return Round(fResult, 4)
            End SyncLock
        Catch ex As Exception When modOTError.FilterNativeException(GetExceptionPointers(), sSource)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Function

    ''' <summary>
    ''' Like OptionPrice, but it prefers live inputs. The live underlying price and interest rate
    ''' replace the passed price and the history rate when both are nonzero, and the double
    ''' parameter set replaces the history record's parameters when its VolSum is nonzero.
    ''' </summary>
    Public Function OptionPriceEx(ByVal dOnDate As Date, ByVal bCall As Boolean, ByVal fStrikePrice As Single, ByVal dExpirationDate As Date, ByVal fStockPrice As Single) As Single Implements IOptionable.OptionPriceEx
        Const sPROCEDURE As String = "OptionPrice"
        Dim sSource As String = String.Empty
        Try
            Dim fResult As Single
            Dim dIV As Double
            Dim nIndex As Integer
            Dim nNumDaysToExp As Integer
            Dim dblTimeSpan As TimeSpan
            Dim tParams As TypeIVParamsDouble
            Dim bUseDoubles As Boolean
            Dim dResult As Double
            '****IMPORTANT, BECAUSE dExpirationDate COULD INCLUDE TIME, WHICH WE DO NOT CARE ABOUT
            '****WE SET IT TO BE EQUAL TO THE DATE ITSELF
            dExpirationDate = dExpirationDate.Date
            dOnDate = dOnDate.Date
            dblTimeSpan = dExpirationDate.Subtract(dOnDate)
            nNumDaysToExp = dblTimeSpan.TotalDays
            If nNumDaysToExp <= 0.0 Then Return 0.0
            SyncLock matHistory
                ' When the live values are used, no history lookup is made and nIndex stays 0.
                If mfUnderlyingPrice <> 0 AndAlso mfInterestRate <> 0 Then
                    fStockPrice = mfUnderlyingPrice
                    ' fResult first carries the interest rate into the pricing call, and in the
                    ' Single branch it also receives the computed price.
                    fResult = mfInterestRate
                Else
                    '** First, find the appropriate row in the historical array of data
                    nIndex = Array.BinarySearch(matHistory, dOnDate)
                    If nIndex < 0 Then
                        nIndex = (Not nIndex) - 1
                        If nIndex < 0 Then Return 0.0
                    End If
                    fResult = matHistory(nIndex).fInterestRate
                End If
                'Double IV information is only available in live mode. If on live, use it.
                If bCall Then
                    ' A nonzero VolSum is taken as the sign that the double parameters have been
                    ' filled in.
                    If mtCallParams.VolSum <> 0 Then
                        tParams = mtCallParams
                        bUseDoubles = True
                    End If
                Else
                    If mtPutParams.VolSum <> 0 Then
                        tParams = mtPutParams
                        bUseDoubles = True
                    End If
                End If
                If bUseDoubles Then
                    dIV = ImpliedVolatilityDouble(bCall, fStrikePrice, nNumDaysToExp, fStockPrice, tParams)
                    If dIV = 0.0 Then Return 0.0
                    If Not OSUtility.modOptionsUtils.CalculateOptionValueDouble(bCall, fStockPrice, fStrikePrice, fResult, dIV, nNumDaysToExp, dResult) Then Return 0.0
                    Return Round(dResult, 4)
                Else
                    dIV = ImpliedVolatility(bCall, fStrikePrice, nNumDaysToExp, fStockPrice, matHistory(nIndex))
                    If dIV = 0.0 Then Return 0.0
                    If Not OSUtility.modOptionsUtils.CalculateOptionValue(bCall, fStockPrice, fStrikePrice, fResult, dIV, nNumDaysToExp, fResult) Then Return 0.0
                    Return Round(fResult, 4)
                End If
            End SyncLock
        Catch ex As Exception When modOTError.FilterNativeException(GetExceptionPointers(), sSource)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Function


    ''' <summary>
    ''' Chooses the call or put parameter set of the record and passes its six fields, together with
    ''' the option terms, to modOptionsUtils.ImpliedVolatility.
    ''' </summary>
    Private Function ImpliedVolatility(ByVal bCall As Boolean, ByVal fStrikePrice As Single, ByVal nNumDaysToExp As Integer, ByVal fStockPrice As Single, ByVal tRec As TypeOptionableHistoryRecord) As Single
        If bCall Then
            Return OSUtility.modOptionsUtils.ImpliedVolatility(bCall, fStrikePrice, nNumDaysToExp, fStockPrice, tRec.tParamsCalls.IVA, tRec.tParamsCalls.IVB, tRec.tParamsCalls.IVC, tRec.tParamsCalls.IVD, tRec.tParamsCalls.IVE, tRec.tParamsCalls.IVAvg)
        Else
            Return OSUtility.modOptionsUtils.ImpliedVolatility(bCall, fStrikePrice, nNumDaysToExp, fStockPrice, tRec.tParamsPuts.IVA, tRec.tParamsPuts.IVB, tRec.tParamsPuts.IVC, tRec.tParamsPuts.IVD, tRec.tParamsPuts.IVE, tRec.tParamsPuts.IVAvg)
        End If
    End Function

    ''' <summary>
    ''' Double-precision counterpart that takes its parameters from a TypeIVParamsDouble rather than
    ''' from a history record.
    ''' </summary>
    Private Function ImpliedVolatilityDouble(ByVal bCall As Boolean, ByVal fStrikePrice As Double, ByVal nNumDaysToExp As Integer, ByVal fStockPrice As Double, ByVal tParams As TypeIVParamsDouble) As Double
        Return OSUtility.modOptionsUtils.ImpliedVolatilityDouble(bCall, fStrikePrice, nNumDaysToExp, fStockPrice, tParams.IVA, tParams.IVB, tParams.IVC, tParams.IVD, tParams.IVE, tParams.IVAvg)
    End Function

    ''' <summary>
    ''' Fills fInterestRate and fImpliedVolatility from the record in effect on dForDate. It returns
    ''' False, leaving both untouched, when there is no history, the option has already expired, or
    ''' the date precedes the first record.
    ''' </summary>
    Private Function GetOptionStats(ByVal dForDate As Date, ByVal bCall As Boolean, ByVal fStrikePrice As Single, ByVal dExpirationDate As Date, ByVal fStockPrice As Single, ByRef fInterestRate As Single, ByRef fImpliedVolatility As Single) As Boolean Implements IOptionable.GetOptionStats
        Dim nIndex As Integer
        Dim nNumDaysToExp As Integer
        Dim dblTimeSpan As TimeSpan
        If mnNumRecords = 0 Then Return False
        '****IMPORTANT, BECAUSE dExpirationDate COULD INCLUDE TIME, WHICH WE DO NOT CARE ABOUT
        '****WE SET IT TO BE EQUAL TO THE DATE ITSELF
        dExpirationDate = dExpirationDate.Date
        dForDate = dForDate.Date
        dblTimeSpan = dExpirationDate.Subtract(dForDate)
        nNumDaysToExp = dblTimeSpan.TotalDays
        If nNumDaysToExp <= 0.0 Then Return False
        '** First, find the appropriate row in the historical array of data
        SyncLock matHistory
            nIndex = Array.BinarySearch(matHistory, dForDate)
            If nIndex < 0 Then
                nIndex = (Not nIndex) - 1
                If nIndex < 0 Then Return False
            End If
            fInterestRate = matHistory(nIndex).fInterestRate
            fImpliedVolatility = ImpliedVolatility(bCall, fStrikePrice, nNumDaysToExp, fStockPrice, matHistory(nIndex))
        End SyncLock
        Return True
    End Function

    ''' <summary>
    ''' Replaces the historical chain with the given options, wrapping each non-null one in a new
    ''' COptionContract. The date keys of the input lists are ignored, and when two options share a
    ''' symbol the first one wins.
    ''' </summary>
    Public Sub LoadHistChain(ByVal oHistCall As SortedList(Of Date, EldeLin.IOption()), ByVal oHistPut As SortedList(Of Date, EldeLin.IOption())) Implements IOptionable.LoadHistChain
        Const sPROCEDURE As String = "LoadHistChain"
        Dim sSource As String = String.Empty
        Try
            ClearHistChain()
            For Each aoDateGroup As EldeLin.IOption() In oHistCall.Values
                Dim i As Integer
                For i = 0 To aoDateGroup.Length - 1
                    If Not aoDateGroup(i) Is Nothing Then
                        Dim ioc As EldeLin.IOptionContract
                        ioc = New COptionContract
                        ioc.Contract = aoDateGroup(i)
                        AddHistContract(ioc)
                    End If
                Next
            Next
            For Each aoDateGroup As EldeLin.IOption() In oHistPut.Values
                Dim i As Integer
                For i = 0 To aoDateGroup.Length - 1
                    If Not aoDateGroup(i) Is Nothing Then
                        Dim ioc As EldeLin.IOptionContract
                        ioc = New COptionContract
                        ioc.Contract = aoDateGroup(i)
                        AddHistContract(ioc)
                    End If
                Next
            Next
        Catch ex As Exception When modOTError.FilterNativeException(GetExceptionPointers(), sSource)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Sub

    Public ReadOnly Property Symbol() As String
        Get
            Const sPROCEDURE As String = "Symbol.Get"
            Dim sSource As String = String.Empty
            Try

                Symbol = msSymbol

            Catch ex As Exception When modOTError.FilterNativeException(GetExceptionPointers(), sSource)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property Country() As String
        Get
            Const sPROCEDURE As String = "Country.Get"
            Dim sSource As String = String.Empty
            Try

                Country = msCountry

            Catch ex As Exception When modOTError.FilterNativeException(GetExceptionPointers(), sSource)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property Exchange() As String
        Get
            Const sPROCEDURE As String = "Exchange.Get"
            Dim sSource As String = String.Empty
            Try

                Exchange = msExchange

            Catch ex As Exception When modOTError.FilterNativeException(GetExceptionPointers(), sSource)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
            End Try
        End Get
    End Property

    Public Property MostRecentQuoteTime() As Date Implements IOptionable.MostRecentQuoteTime
        Get
            Const sPROCEDURE As String = "MostRecentQuoteTime.Get"
            Dim sSource As String = String.Empty
            Try

                MostRecentQuoteTime = mdMostRecentQuoteTime

            Catch ex As Exception When modOTError.FilterNativeException(GetExceptionPointers(), sSource)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
            End Try
        End Get
        Set(ByVal Value As Date)
            mdMostRecentQuoteTime = Value
        End Set
    End Property

    Public Property LastUpdated() As Date Implements IOptionable.LastUpdated
        Get
            Const sPROCEDURE As String = "LastUpdated.Get"
            Dim sSource As String = String.Empty
            Try

                LastUpdated = mdUpdated

            Catch ex As Exception When modOTError.FilterNativeException(GetExceptionPointers(), sSource)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
            End Try
        End Get
        Set(ByVal value As Date)
            mdUpdated = value
        End Set
    End Property


    ''' <summary>
    ''' Guarded by the history lock, so OptionPriceEx reads a whole parameter set and never a partly
    ''' assigned one.
    ''' </summary>
    Public Property CallParams() As EldeLin.TypeIVParamsDouble
        Get
            Const sPROCEDURE As String = "CallParams.Get"
            Dim sSource As String = String.Empty
            Try
                SyncLock matHistory
                    CallParams = mtCallParams
                End SyncLock
            Catch ex As Exception When modOTError.FilterNativeException(GetExceptionPointers(), sSource)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
            End Try
        End Get
        Set(ByVal value As EldeLin.TypeIVParamsDouble)
            SyncLock matHistory
                mtCallParams = value
            End SyncLock
        End Set
    End Property

    Public Property PutParams() As EldeLin.TypeIVParamsDouble
        Get
            Const sPROCEDURE As String = "PutParams.Get"
            Dim sSource As String = String.Empty
            Try
                SyncLock matHistory
                    PutParams = mtPutParams
                End SyncLock
            Catch ex As Exception When modOTError.FilterNativeException(GetExceptionPointers(), sSource)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
            End Try
        End Get
        Set(ByVal value As EldeLin.TypeIVParamsDouble)
            SyncLock matHistory
                mtPutParams = value
            End SyncLock
        End Set
    End Property


    ''' <summary>
    ''' A value of zero means no live price is known. OptionPriceEx then falls back to the passed
    ''' price and the history interest rate.
    ''' </summary>
    Public Property UnderlyingPrice() As Single
        Get
            Const sPROCEDURE As String = "UnderlyingPrice.Get"
            Dim sSource As String = String.Empty
            Try

                UnderlyingPrice = mfUnderlyingPrice

            Catch ex As Exception When modOTError.FilterNativeException(GetExceptionPointers(), sSource)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
            End Try
        End Get
        Set(ByVal Value As Single)
            mfUnderlyingPrice = Value
        End Set
    End Property

    Public Property InterestRate() As Single
        Get
            Const sPROCEDURE As String = "InterestRate.Get"
            Dim sSource As String = String.Empty
            Try

                InterestRate = mfInterestRate

            Catch ex As Exception When modOTError.FilterNativeException(GetExceptionPointers(), sSource)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
            End Try
        End Get
        Set(ByVal Value As Single)
            mfInterestRate = Value
        End Set
    End Property


    ''' <summary>
    ''' Drops the live contracts and every structure derived from them, so the next Sort, grouping
    ''' or cached lookup starts fresh. It also resets the weekly flag.
    ''' </summary>
    Public Sub ClearChain()
        Const sPROCEDURE As String = "ClearChain"
        Dim sSource As String = String.Empty
        Try
            SyncLock moCallChain
                moCallChain.Clear()
                moPutChain.Clear()
                moSortedCall = Nothing
                moSortedPut = Nothing
                moSortedCallByDate = Nothing
                moSortedPutByDate = Nothing
                mcolContracts = Nothing
                mbHasWeeklyOptions = False
            End SyncLock
        Catch ex As Exception When modOTError.FilterNativeException(GetExceptionPointers(), sSource)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Sub

    ''' <summary>
    ''' Leaves the sorted historical arrays empty rather than Nothing, which is what makes the next
    ''' grouping call sort again.
    ''' </summary>
    Public Sub ClearHistChain() Implements IOptionable.ClearHistChain
        Const sPROCEDURE As String = "ClearHistChain"
        Dim sSource As String = String.Empty
        Try
            SyncLock moHistCallChain
                moHistCallChain.Clear()
                ReDim moHistSortedCall(-1)
                moHistPutChain.Clear()
                ReDim moHistSortedPut(-1)
            End SyncLock
        Catch ex As Exception When modOTError.FilterNativeException(GetExceptionPointers(), sSource)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Sub

    ''' <summary>
    ''' Unless forced, the method does nothing while RefCount shows callers still using contracts.
    ''' When it runs, it empties the historical chain and the cached GetContractsByInTheMoney
    ''' results, but leaves the live chain in place.
    ''' </summary>
    Public Sub ClearTempCache(ByVal bForce As Boolean) Implements IOptionable.ClearTempCache
        Const sPROCEDURE As String = "ClearTempCache"
        Dim sSource As String = String.Empty
        Try
            If Not bForce AndAlso RefCount > 0 Then Return
            Me.ClearHistChain()
            SyncLock moCallChain
                If Not mcolContracts Is Nothing Then mcolContracts.Clear()
            End SyncLock
        Catch ex As Exception When modOTError.FilterNativeException(GetExceptionPointers(), sSource)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Sub

    ''' <summary>
    ''' Routes the contract to the call or put list by its Call flag. SortedList.Add throws
    ''' ArgumentException for a symbol already present. The sorted arrays are not touched here; Sort
    ''' later notices the changed count.
    ''' </summary>
    Public Sub AddContract(ByVal oContract As EldeLin.IOptionContract)
        Const sPROCEDURE As String = "AddContract"
        Dim sSource As String = String.Empty
        Try
            SyncLock moCallChain
                mbHasWeeklyOptions = mbHasWeeklyOptions OrElse oContract.Contract.IsWeekly
                With oContract.Contract
                    If .Call Then
                        moCallChain.Add(.Symbol, oContract)
                    Else
                        moPutChain.Add(.Symbol, oContract)
                    End If
                End With
            End SyncLock
        Catch ex As Exception When modOTError.FilterNativeException(GetExceptionPointers(), sSource)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Sub

    ''' <summary>
    ''' Adds a contract the chain does not yet hold. For a symbol already present, it copies the
    ''' quote and greek values into the existing object instead, so references already held in the
    ''' sorted arrays, the groups and the cache see the new values. The existing entry must be a
    ''' COptionContract for the cast.
    ''' </summary>
    Public Sub UpdateContract(ByVal oUpdatedContract As EldeLin.IOptionContract)
        Const sPROCEDURE As String = "UpdateContract"
        Dim sSource As String = String.Empty
        Try
            SyncLock moCallChain
                mbHasWeeklyOptions = mbHasWeeklyOptions OrElse oUpdatedContract.Contract.IsWeekly
                Dim oContract As IOptionContract
                With oUpdatedContract.Contract
                    If .Call Then
                        If Not moCallChain.TryGetValue(.Symbol, oContract) Then
                            moCallChain.Add(.Symbol, oUpdatedContract)
                            Return
                        End If
                    Else
                        If Not moPutChain.TryGetValue(.Symbol, oContract) Then
                            moPutChain.Add(.Symbol, oUpdatedContract)
                            Return
                        End If
                    End If
                End With

                CType(oContract, COptionContract).SetData(oUpdatedContract.Contract.Unit, oUpdatedContract.Bid, oUpdatedContract.Ask, oUpdatedContract.Open, oUpdatedContract.High, oUpdatedContract.Low, oUpdatedContract.Last, oUpdatedContract.PrevClose, oUpdatedContract.Volume, oUpdatedContract.PrevClose, oUpdatedContract.OpenInterest, oUpdatedContract.IV, oUpdatedContract.Delta, oUpdatedContract.Gamma, oUpdatedContract.Theta, oUpdatedContract.Vega, oUpdatedContract.Date)

            End SyncLock
        Catch ex As Exception When modOTError.FilterNativeException(GetExceptionPointers(), sSource)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Sub

    ''' <summary>
    ''' Accepts an option only if it expired no more than seven days before now, its symbol parses,
    ''' and the parsed underlying matches this object's symbol.
    ''' </summary>
    Public Function IsValidOption(ByVal oOption As EldeLin.IOption) As Boolean
        Const sPROCEDURE As String = "IsValidOption"
        Dim sSource As String = String.Empty
        Try
            Dim sTestSymbol As String = FixUnderlyingSymbol(msSymbol)
            'Helper function to filter out contracts that are not with the given underlying symbol.
            If goGlobals Is Nothing Then
                ' Uses the application's clock, goGlobals.OT_Now, when it exists, and the system
                ' clock otherwise. An option that expired eight days ago is rejected; one that
                ' expired six days ago is kept.
                If oOption.ExpirationDate < Now.AddDays(-7) Then Return False
            Else
                If oOption.ExpirationDate < goGlobals.OT_Now.AddDays(-7) Then Return False
            End If
            Dim bIsCall As Boolean
            Dim sUnderlyingSymbol As String
            Dim dExpiration As Date
            Dim fStrikePrice As Single
            If Not ParseOptionSymbol(oOption.Symbol, bIsCall, sUnderlyingSymbol, dExpiration, fStrikePrice) Then
                Return False
            End If
            ' The comparison ignores case, and it is made against the symbol as changed by
            ' FixUnderlyingSymbol.
            If String.Compare(sTestSymbol, sUnderlyingSymbol, True) <> 0 Then Return False
            Return True
        Catch ex As Exception When modOTError.FilterNativeException(GetExceptionPointers(), sSource)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Function

    ''' <summary>
    ''' Stores the contract in the historical call or put map and ignores a symbol that is already
    ''' present. The contract is marked as not from the real chain even when it is not stored.
    ''' </summary>
    Public Sub AddHistContract(ByVal oContract As EldeLin.IOptionContract)
        Const sPROCEDURE As String = "AddHistContract"
        Dim sSource As String = String.Empty
        Try
            SyncLock moHistCallChain
                oContract.Contract.IsFromRealChain = False
                With oContract.Contract
                    If .Call Then
                        If Not moHistCallChain.ContainsKey(.Symbol) Then
                            moHistCallChain.Add(.Symbol, oContract)
                        End If
                    Else
                        If Not moHistPutChain.ContainsKey(.Symbol) Then
                            moHistPutChain.Add(.Symbol, oContract)
                        End If
                    End If
                End With
            End SyncLock
        Catch ex As Exception When modOTError.FilterNativeException(GetExceptionPointers(), sSource)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Sub

    ''' <summary>
    ''' Searches calls, then puts. On a miss, TryGetValue sets oContract to Nothing and the method
    ''' returns False.
    ''' </summary>
    Public Function TryGetContract(ByVal sSymbol As String, ByRef oContract As EldeLin.IOptionContract) As Boolean
        Const sPROCEDURE As String = "TryGetContract"
        Dim sSource As String = String.Empty
        Try
            SyncLock moCallChain
                If moCallChain.TryGetValue(sSymbol, oContract) Then
                    Return True
                End If

                Return moPutChain.TryGetValue(sSymbol, oContract)
            End SyncLock
        Catch ex As Exception When modOTError.FilterNativeException(GetExceptionPointers(), sSource)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Function

    ''' <summary>
    ''' Starts a history load. The caller must then add records in ascending date order through
    ''' AddHistoryRecord and finish with EndAddHistory. Any existing records are discarded and 101
    ''' empty slots are allocated.
    ''' </summary>
    Public Sub BeginAddHistory()
        Const sPROCEDURE As String = "BeginAddHistory"
        Dim sSource As String = String.Empty
        Try
            SyncLock matHistory
                mnNumRecords = 0
                ReDim matHistory(100)
            End SyncLock
        Catch ex As Exception When modOTError.FilterNativeException(GetExceptionPointers(), sSource)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Sub

    Public Sub AddHistoryRecord(ByVal tRecord As TypeOptionableHistoryRecord)
        Const sPROCEDURE As String = "AddHistoryRecord"
        Dim sSource As String = String.Empty
        Try
            SyncLock matHistory
                ' Grows the array by 100 slots whenever it is full. Loading 250 records grows it
                ' from 101 to 202 and then to 303 slots, and EndAddHistory trims it to 250.
                If mnNumRecords >= matHistory.Length Then ReDim Preserve matHistory(mnNumRecords + 100)
                matHistory(mnNumRecords) = tRecord
                mnNumRecords += 1
            End SyncLock
        Catch ex As Exception When modOTError.FilterNativeException(GetExceptionPointers(), sSource)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Sub

    Public Sub EndAddHistory()
        Const sPROCEDURE As String = "EndAddHistory"
        Dim sSource As String = String.Empty
        Try
            SyncLock matHistory
                ' Shrinks the array to the records actually added, so Length becomes the count.
                ' With no records, this leaves an empty array. It then marks the history as
                ' loaded.
                ReDim Preserve matHistory(mnNumRecords - 1)
                mbHistoryLoaded = True
            End SyncLock
        Catch ex As Exception When modOTError.FilterNativeException(GetExceptionPointers(), sSource)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Sub

    ''' <summary>
    ''' Starts a chain refresh by clearing the live chain and all of its derived caches.
    ''' </summary>
    Public Sub BeginChainUpdate()
        Const sPROCEDURE As String = "BeginChainUpdate"
        Dim sSource As String = String.Empty
        Try
            ClearChain()
        Catch ex As Exception When modOTError.FilterNativeException(GetExceptionPointers(), sSource)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Sub

    Public Sub EndChainUpdate()
        Const sPROCEDURE As String = "EndChainUpdate"
        Dim sSource As String = String.Empty
        Try

        Catch ex As Exception When modOTError.FilterNativeException(GetExceptionPointers(), sSource)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Sub

    ''' <summary>
    ''' True only when both the call and put lists hold at least one contract. The live lookup in
    ''' GetContractsByInTheMoneyEx and the decision in Save both rely on it.
    ''' </summary>
    Public ReadOnly Property HasChain() As Boolean Implements IOptionable.HasChain
        Get
            Const sPROCEDURE As String = "HasChain.Get"
            Dim sSource As String = String.Empty
            Try
                SyncLock moCallChain
                    HasChain = moPutChain.Count > 0 AndAlso moCallChain.Count > 0
                End SyncLock
            Catch ex As Exception When modOTError.FilterNativeException(GetExceptionPointers(), sSource)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Clears the destination and passes every live contract to its AddContract, then copies the
    ''' most recent quote time. The source's lock is held throughout, and each AddContract takes the
    ''' destination's lock in turn.
    ''' </summary>
    Public Sub CopyChainTo(ByVal oDestination As COptionable)
        Const sPROCEDURE As String = "CopyChainTo"
        Dim sSource As String = String.Empty
        Try
            oDestination.ClearChain()

            SyncLock moCallChain
                For Each oContract As IOptionContract In moCallChain.Values
                    oDestination.AddContract(oContract)
                Next
                For Each oContract As IOptionContract In moPutChain.Values
                    oDestination.AddContract(oContract)
                Next
                oDestination.mdMostRecentQuoteTime = mdMostRecentQuoteTime
            End SyncLock
        Catch ex As Exception When modOTError.FilterNativeException(GetExceptionPointers(), sSource)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Sub

    ''' <summary>
    ''' Replays every record through the destination's load sequence. It iterates the full array,
    ''' which matches the record count once EndAddHistory has trimmed it.
    ''' </summary>
    Public Sub CopyHistoryTo(ByVal oDestination As COptionable)
        Const sPROCEDURE As String = "CopyHistoryTo"
        Dim sSource As String = String.Empty
        Try
            SyncLock matHistory
                Dim j As Integer
                oDestination.BeginAddHistory()
                For j = 0 To matHistory.Length - 1
                    oDestination.AddHistoryRecord(matHistory(j))
                Next j
                oDestination.EndAddHistory()
            End SyncLock
        Catch ex As Exception When modOTError.FilterNativeException(GetExceptionPointers(), sSource)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the index of the base strike in a group ordered so that a higher index is further
    ''' out of the money. That is the strike equal to the stock price, otherwise the last
    ''' in-the-money strike when bITM is True or the first out-of-the-money strike when it is False.
    ''' It returns -1 when the scan finds no such strike.
    ''' </summary>
    Private Function FindBaseContractIndex(ByVal oChain() As EldeLin.IOptionContract, ByVal bITM As Boolean, ByVal fStockPrice As Single, ByRef bAtMoney As Boolean) As Integer
        Dim i As Integer
        Dim n As Integer = -1
        'Store in bAtMoney whether or not the strike stock price was available for that expiration date
        bAtMoney = False
        For i = 0 To oChain.Length - 1
            With oChain(i)
                'STEP2: Find fStockPrice's index, where the strike price is either equal to fStockPrice,
                'OR where the ITM option is just above fStockPrice (for calls) or just below (for puts)
                '(if the exact fStockPrice was not found then)
                If .Contract.StrikePrice = fStockPrice Then
                    bAtMoney = True
                    Return i
                ElseIf bITM Then
                    If .Contract.Call Then
                        If fStockPrice - .Contract.StrikePrice < 0 Then
                            ' n represents the auxiliary index that will give an index ToContract makign sure
                            'that is at least one unit less than the ITM contract
                            n = i - 1
                            Exit For
                        End If
                    Else
                        If fStockPrice - .Contract.StrikePrice > 0 Then
                            n = i - 1
                            Exit For
                        End If
                    End If
                Else
                    If .Contract.Call Then
                        If fStockPrice - .Contract.StrikePrice < 0 Then
                            n = i
                            Exit For
                        End If
                    Else
                        If fStockPrice - .Contract.StrikePrice > 0 Then
                            n = i
                            Exit For
                        End If
                    End If
                End If
            End With
        Next i

        Return n
    End Function

    ''' <summary>
    ''' Groups the contracts expiring on or after dCurrentDate by expiration, keeping their incoming
    ''' order within each group. The SortedList returns the groups in ascending date order. It
    ''' returns Nothing when the input is empty or nothing qualifies.
    ''' </summary>
    Private Function GetSortedChainGroupedByDate(ByVal oChain() As EldeLin.IOptionContract, ByVal dCurrentDate As Date) As SortedList(Of Date, IOptionContract())
        Dim i As Integer
        Dim dlist As New SortedList(Of Date, ArrayList)
        Dim ChainForDate As ArrayList
        Dim sorted_chain_by_exp_date As New SortedList(Of Date, IOptionContract())

        'Check if chain is not null
        If oChain Is Nothing OrElse oChain.Length = 0 Then
            Return Nothing
        End If

        'Check the valid time period
        For i = 0 To oChain.Length - 1
            With oChain(i)
                ' The filter compares calendar days, but the grouping key is the full expiration
                ' value. Two expirations on the same day with different times therefore form
                ' separate groups.
                If .Contract.ExpirationDate.Date >= dCurrentDate.Date Then
                    'Get the group by expiration date
                    If dlist.ContainsKey(.Contract.ExpirationDate) Then
                        ChainForDate = dlist.Item(.Contract.ExpirationDate)
                        ChainForDate.Add(oChain(i))
                    Else
                        ChainForDate = New ArrayList
                        ChainForDate.Add(oChain(i))
                        dlist.Add(.Contract.ExpirationDate, ChainForDate)
                    End If
                End If
            End With
        Next i

        If dlist.Count = 0 Then
            Return Nothing
        End If

        'Store the values in the sorted by date array
        For i = 0 To dlist.Count - 1
            ' ToArray with the interface type gives each group a typed IOptionContract array
            ' rather than an object array.
            Dim aoChain() As IOptionContract = dlist.Values(i).ToArray(GetType(IOptionContract))
            sorted_chain_by_exp_date.Add(dlist.Keys(i), aoChain)
        Next i


        'Return the sorted list
        Return sorted_chain_by_exp_date
    End Function
#Region "Data Storage Methods"

    ''' <summary>
    ''' Replaces the live lists with the contracts stored in an XML file, keeping only those that
    ''' pass IsValidOption. The sorted arrays, groups and cache are left as they are.
    ''' </summary>
    Public Sub Load(ByVal sFile As String)
        Const sPROCEDURE As String = "Load"
        Dim sSource As String = String.Empty
        Try
            Dim oDoc As New XmlDocument
            Dim oNode As XmlNode
            Dim oList As XmlNodeList
            Try
                SyncLock moCallChain
                    moPutChain.Clear()
                    moCallChain.Clear()
                    ' If the file does not exist, or is empty, the chain stays empty after the
                    ' clears above.
                    If Not File.Exists(sFile) Then Exit Sub
                    oDoc.Load(sFile)
                    If oDoc.InnerXml.Length = 0 Then
                        Exit Sub
                    End If
                    oNode = oDoc.SelectSingleNode("/Info")
                    Dim sVersion As String = modXmlUtils.GetXMLValue(oNode, "@Version")
                    ' A file with no version, or one below 3, is deleted and nothing is loaded.
                    ' Save always writes version 3.
                    If sVersion.Length = 0 OrElse modDBUtils.StringToIntegerUS(sVersion) < 3 Then
                        File.Delete(sFile)
                        Exit Sub
                    End If
                    Dim oContract As COptionContract
                    msSymbol = GetXMLValue(oNode, "@Symbol")
                    mdMostRecentQuoteTime = DateStringToUS(GetXMLValue(oNode, "@MostRecentQuoteTime"))

                    mdUpdated = DateStringToUS(GetXMLValue(oNode, "@LastUpdated"))
                    oList = oDoc.SelectNodes("/Info/Calls/Contract")
                    For Each oNode In oList
                        oContract = New COptionContract
                        If oContract.Load(oNode, msSymbol) Then
                            ' Contracts that fail to load, have expired by more than seven days,
                            ' or belong to another underlying are skipped.
                            If IsValidOption(oContract.Contract) Then
                                mbHasWeeklyOptions = mbHasWeeklyOptions OrElse oContract.Contract.IsWeekly
                                moCallChain.Add(oContract.Contract.Symbol, oContract)
                            End If
                        End If
                    Next oNode
                    oList = oDoc.SelectNodes("/Info/Puts/Contract")

                    For Each oNode In oList
                        oContract = New COptionContract
                        If oContract.Load(oNode, msSymbol) Then
                            If IsValidOption(oContract.Contract) Then
                                mbHasWeeklyOptions = mbHasWeeklyOptions OrElse oContract.Contract.IsWeekly
                                moPutChain.Add(oContract.Contract.Symbol, oContract)
                            End If
                        End If
                    Next
                End SyncLock
            Catch ex As Exception
                ' Any failure inside the load is logged here and not rethrown, so the chain may be
                ' partly filled.
                LogError(ex, Err.Number, Err.Description, True)
            End Try
        Catch ex As Exception When modOTError.FilterNativeException(GetExceptionPointers(), sSource)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the live chain to a temporary file next to the target, then replaces the target with
    ''' it. The result can be read back by Load.
    ''' </summary>
    Public Sub Save(ByVal sFile As String)
        Const sPROCEDURE As String = "Save"
        Dim sSource As String = String.Empty
        Try
            Dim oXML As XmlTextWriter
            Dim sTempFile As String = sFile & "tmp"
            'ONLY SAVE THE DATA IF THE FILE EXISTS OR IF WE ACTUALLY HAVE A CHAIN.
            Dim bFileExists As Boolean = File.Exists(sFile)
            ' Nothing is written when there is no existing file and the chain lacks either calls
            ' or puts. An existing file is still rewritten, even with an empty chain.
            If Not bFileExists AndAlso Not HasChain() Then Exit Sub

            ' The temporary file is the target path with tmp appended, and any leftover copy from
            ' an earlier run is removed first.
            If File.Exists(sTempFile) Then File.Delete(sTempFile)
            oXML = New XmlTextWriter(sTempFile, System.Text.Encoding.UTF8)
            Try
                Try
                    SyncLock moCallChain
                        With oXML
                            .WriteStartDocument()
                            modXmlUtils.XMLNewLine(oXML, 0)
                            .WriteStartElement("Info")
                            .WriteAttributeString("Symbol", msSymbol)
                            .WriteAttributeString("MostRecentQuoteTime", DateFormatToUS(mdMostRecentQuoteTime))
                            .WriteAttributeString("LastUpdated", DateFormatToUS(mdUpdated))
                            ' Load accepts only files whose Version is 3 or higher, so this value
                            ' must stay at least 3 for saved files to be read back.
                            .WriteAttributeString("Version", NumericToUS(3))

                            modXmlUtils.XMLNewLine(oXML, 1)
                            .WriteStartElement("Calls")
                            For Each oItem As IOptionContract In moCallChain.Values
                                CType(oItem, COptionContract).Save(oXML)
                            Next
                            modXmlUtils.XMLNewLine(oXML, 1)
                            .WriteEndElement()

                            modXmlUtils.XMLNewLine(oXML, 1)
                            modXmlUtils.XMLNewLine(oXML, 1)
                            .WriteStartElement("Puts")
                            For Each oItem As IOptionContract In moPutChain.Values
                                CType(oItem, COptionContract).Save(oXML)
                            Next
                            modXmlUtils.XMLNewLine(oXML, 1)
                            .WriteEndElement()
                            modXmlUtils.XMLNewLine(oXML, 0)
                            .WriteEndElement() 'Info
                            .WriteEndDocument()
                        End With
                    End SyncLock
                    ' The writer must be closed before the rename, so the file is complete and not
                    ' in use. After closing, it is set to Nothing so the Finally block does not
                    ' close it again.
                    If File.Exists(sFile) Then File.Delete(sFile)
                    oXML.Close()
                    oXML = Nothing
                    Rename(sTempFile, sFile)
                Catch ex As Exception
                    LogError(ex, Err.Number, Err.Description, True)
                End Try
            Finally
                ' Closes the writer if the rename step was never reached because of an exception.
                If oXML Is Nothing Then
                Else
                    oXML.Close()
                End If
            End Try
        Catch ex As Exception When modOTError.FilterNativeException(GetExceptionPointers(), sSource)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Sub

#End Region

#Region "Helper Methods"

    ''' <summary>
    ''' Strips one leading dollar sign and removes every dot, so "$XY.Z" becomes "XYZ". This brings
    ''' the object's symbol into the same form as the underlying parsed from option symbols before
    ''' they are compared.
    ''' </summary>
    Private Function FixUnderlyingSymbol(ByVal sSymbol As String) As String
        Dim sResult As String
        If sSymbol.StartsWith("$") Then
            sResult = sSymbol.Substring(1)
        Else
            sResult = sSymbol
        End If
        If sResult.Contains(".") Then
            sResult = sResult.Replace(".", "")
        End If
        Return sResult
    End Function

#End Region
End Class
