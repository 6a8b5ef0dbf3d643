' Keeps an in-memory, reference-counted cache of per-symbol optionable data (option chains plus
' modeled implied-volatility history) and refreshes it from a download connection and from local
' history stores. LoadOptionable fills an entry from disk and the symbols database.
' UnloadOptionable drops it when its count reaches zero, and every access to the shared dictionary
' goes through one reader-writer lock taken in write mode. Updates run either synchronously
' through UpdateOptionable, which refuses to overlap, or through BeginUpdateOptionable, which
' merges identical pending requests onto one thread-pool worker and signals each waiter
' afterwards. Both paths download into a fresh object, then merge it into the cached entry on the
' thread that owns moThreadSynch, and can save the chain and an optionable flag.
Option Strict Off
Option Explicit On
Imports System.Threading
Imports EldeLin
Imports System.IO
Imports OSUtility

Public Class COptionsTelvoDexager
    Implements IOptionsTelvoDexager

    ''' <summary>
    ''' Cache of optionable data keyed by symbol alone, so the same symbol on two countries or
    ''' exchanges shares one entry. Entries carry a RefCount maintained by LoadOptionable and
    ''' UnloadOptionable. GetOptionable and the cache-merge step can also add entries.
    ''' </summary>
    Private maoOptionData As Dictionary(Of String, COptionable)

    ''' <summary>
    ''' Guards maoOptionData. Every method here enters it in write mode, even for pure reads, so all
    ''' cache access is fully serialized.
    ''' </summary>
    Private moOptionDataLock As ReaderWriterLockSlim

    ''' <summary>
    ''' Signature matches UpdateOptionableInCache, so that method can be passed to Control.Invoke
    ''' together with its arguments.
    ''' </summary>
    Private Delegate Sub DelegateUpdateOptionable(ByVal tSymbol As TypeSymbol, ByVal oOptionable As COptionable, ByVal bChain As Boolean, ByVal bSaveChain As Boolean, ByVal bHistory As Boolean, ByVal bForceUpdate As Boolean)

    ''' <summary>
    ''' Set only while UpdateOptionable runs and reported by the Busy property. Background updates
    ''' started by BeginUpdateOptionable do not change it.
    ''' </summary>
    Private mbBusy As Boolean

    ''' <summary>
    ''' Held by UpdateOptionable for its whole run. It is polled with a zero timeout, so a second
    ''' caller gets False at once instead of waiting.
    ''' </summary>
    Private moSemaphore As Semaphore
    ''' <summary>
    ''' Taken by each background worker, with a 30-second timeout, before it calls
    ''' UpdateOptionableInternal, which limits how many background downloads run together.
    ''' </summary>
    Private moThreadSemaphore As Semaphore

    Private moDbVersionPrevVolume As Version
    ''' <summary>
    ''' Lowest database version that IsValidOptionableV2DB accepts as having the UnderlyingSymbols
    ''' schema.
    ''' </summary>
    Private moDbVersionUnderlying As Version
    ''' <summary>
    ''' Version that Initialize compares the installed options database against; a mismatch is only
    ''' logged.
    ''' </summary>
    Private moDbVersionRequired As Version

    ''' <summary>
    ''' Set after a batch modeled-data download finishes, whether it succeeded or not. Later
    ''' UpdateOptionsData calls then return False unless forced.
    ''' </summary>
    Private mbModeledDataUpdated As Boolean
    ''' <summary>
    ''' Re-entrance flag for UpdateOptionsData, cleared in its Finally block.
    ''' </summary>
    Private mbModeledDataUpdating As Boolean

    ''' <summary>
    ''' Control whose owning thread performs cache merges. InvokeRequired tells a worker when it has
    ''' to marshal the merge through Invoke.
    ''' </summary>
    Private moThreadSynch As System.Windows.Forms.UserControl

    ''' <summary>
    ''' Delegate bound to UpdateOptionableInCache and used as the Invoke target from worker threads.
    ''' </summary>
    Private moUpdateOptionableInCache As DelegateUpdateOptionable

    ''' <summary>
    ''' Collects every async result waiting on one pending background update, so that a single
    ''' download completes all of them. Lock on the instance before touching AsyncResults.
    ''' </summary>
    Private Class OptionableRequestInfo
        Public AsyncResults As List(Of CUpdateOptionableAsyncResult)
        Public Sub New()
            AsyncResults = New List(Of CUpdateOptionableAsyncResult)
        End Sub
    End Class

    ''' <summary>
    ''' Pending background updates keyed by Key(...), with the dictionary itself as the SyncLock
    ''' object. An entry lives from the first BeginUpdateOptionable for a key until its worker
    ''' finishes.
    ''' </summary>
    Private moQueuedRequests As Dictionary(Of String, OptionableRequestInfo)

    ''' <summary>
    ''' Only checks and logs; nothing is stored. It returns at once without either options
    ''' authorization or without the database catalog. With the V2 module it reports a missing or
    ''' older V2 database; otherwise it compares the options database with moDbVersionRequired.
    ''' </summary>
    Public Sub Initialize(ByVal sDatabasePath As String)
        Dim sMsg As String = String.Empty
        Try
            'sDatabasePath is not needed for the implementation

            'check options db version if installed
            If goSecurity Is Nothing OrElse (Not goSecurity.AuthorizedOptionsModule() And Not goSecurity.AuthorizedOptionsModule2) Then Exit Sub
            If goDBCD Is Nothing Then Exit Sub
            Dim oDB As CClientDatabase
            If goSecurity.AuthorizedOptionsModule2 Then
                oDB = goDBCD.GetSymbolsDatabase("US", enuSymbolType.enuSymbolTypeOptionableEquityV2)
                If oDB Is Nothing Then
                    modOTError.Log("Optionable V2 database not installed")
                ElseIf oDB.DatabaseVersion < moDbVersionRequired Then
                    modOTError.Log("Incorrent version for Optionable V2 database: installed={0}, required={1}", oDB.DatabaseVersion.ToString, moDbVersionRequired.ToString)
                End If
            Else
                oDB = goDBCD.GetSymbolsDatabase("US", enuSymbolType.enuSymbolTypeOption)
                If oDB.DatabaseVersion < moDbVersionRequired Then
                    modOTError.Log("Incorrent version for options database: installed={0}, required={1}", oDB.DatabaseVersion.ToString, moDbVersionRequired.ToString)
                End If
            End If

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sMsg)
            ' The When filter decides whether the exception is handled here. When
            ' FilterNativeException returns False, the exception propagates to the caller. When it
            ' is handled, sMsg carries the native details that are appended to the log entry.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sMsg)
        End Try
    End Sub

    ''' <summary>
    ''' Disposes and clears the synchronization control. Cached data and the semaphores are left as
    ''' they are.
    ''' </summary>
    Public Sub Terminate()
        Dim sMsg As String = String.Empty
        Try
            If Me.moThreadSynch IsNot Nothing Then
                Me.moThreadSynch.Dispose()
                Me.moThreadSynch = Nothing
            End If
        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sMsg)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sMsg)
        End Try
    End Sub

    Public ReadOnly Property Busy() As Boolean Implements IOptionsTelvoDexager.Busy
        Get
            Dim sMsg As String = String.Empty
            Dim theBusy As Boolean
            Try
                theBusy = mbBusy
            Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sMsg)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sMsg)
            End Try
            Return theBusy
        End Get
    End Property

    ''' <summary>
    ''' Checks the cache first and, on a hit, adds one reference and returns the shared entry. On a
    ''' miss it builds a new entry outside the lock (database lookup, chain file, history), then
    ''' checks again before inserting. Example: two callers load ABC and get the same object with
    ''' RefCount 2; the first UnloadOptionable returns 1, and the second returns 0 and removes the
    ''' entry. Without entitlement or the database catalog, a fresh, uncached object is returned.
    ''' </summary>
    Public Function LoadOptionable(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As IOptionable Implements IOptionsTelvoDexager.LoadOptionable
        Dim sMsg As String = String.Empty
        Try
            'This function returns a refcounted reference on success
            'The caller must invoke UnloadOptionable when no longer using it

            If IsEntitledForOptions() = False Then Return New COptionable(sSymbol, sCountry, sExchange)
            If goDBCD Is Nothing Then Return New COptionable(sSymbol, sCountry, sExchange)

            Dim oOptionable As COptionable
            ' The lock is released before the disk and database work, so other callers are not
            ' blocked during the slow load.
            moOptionDataLock.EnterWriteLock()
            Try
                If maoOptionData.TryGetValue(sSymbol, oOptionable) = True Then
                    oOptionable.RefCount += 1
                    Return oOptionable
                End If
            Finally
                moOptionDataLock.ExitWriteLock()
            End Try

            oOptionable = New COptionable(sSymbol, sCountry, sExchange)
            'first reference
            oOptionable.RefCount = 1

            Dim oDB As CClientDatabase
            Dim tSymbol As TypeSymbol
            ' With the V2 module, the US V2 database is tried first. The country's options
            ' database is the fallback when the V2 one lacks the required version or table.
            If goSecurity.AuthorizedOptionsModule2 Then
                oDB = goDBCD.GetSymbolsDatabase("US", enuSymbolType.enuSymbolTypeOptionableEquityV2)
                If Me.IsValidOptionableV2DB(oDB) = False Then
                    oDB = goDBCD.GetSymbolsDatabase(sCountry, enuSymbolType.enuSymbolTypeOption)
                End If
            Else
                oDB = goDBCD.GetSymbolsDatabase(sCountry, enuSymbolType.enuSymbolTypeOption)
            End If
            ' The optionable flag is queried only when the chosen database has the
            ' UnderlyingSymbols schema. Otherwise SupportsOptions keeps the constructor's value
            ' until the data-based check below.
            If IsValidOptionableV2DB(oDB) Then
                oOptionable.SupportsOptions = Me.IsOptionableSymbol(oDB, sSymbol, sCountry, sExchange, nSymbolType)
            End If

            ' The symbol type chosen here decides which history path LoadOptionableChain reads
            ' from.
            tSymbol = New TypeSymbol(sSymbol, sCountry, sExchange, IIf(goSecurity.AuthorizedOptionsModule2, enuSymbolType.enuSymbolTypeOptionableEquityV2, enuSymbolType.enuSymbolTypeOptionableEquity))

            Me.LoadOptionableChain(oOptionable, tSymbol)
            ' LoadOptionableHistory is Shared and reads the V2 history whichever module is
            ' authorized.
            Me.LoadOptionableHistory(oOptionable)

            'This overwrittes the above only if it is currently false and if there any data to back it up.
            'This is to maintain backwards compatibitity.
            If oOptionable.SupportsOptions = False Then
                oOptionable.SupportsOptions = oOptionable.HasChain OrElse oOptionable.HistoryStartDate <> DateTime.MinValue
            End If

            moOptionDataLock.EnterWriteLock()
            Try
                ' A background update may have added the symbol during the disk load; its entry
                ' is then taken as above and this one dropped.
                Dim oCachedOptionable As COptionable = Nothing
                If maoOptionData.TryGetValue(sSymbol, oCachedOptionable) = True Then
                    oCachedOptionable.RefCount += 1
                    Return oCachedOptionable
                End If
                maoOptionData.Add(sSymbol, oOptionable)
            Finally
                moOptionDataLock.ExitWriteLock()
            End Try

            Return oOptionable

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sMsg)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sMsg)
        End Try
    End Function

    ''' <summary>
    ''' Returns the remaining count. The decrement happens before the lock is taken; only the
    ''' removal at zero is locked. Any count at or below zero removes the entry by symbol and
    ''' returns 0. The argument must be a COptionable, or DirectCast throws.
    ''' </summary>
    Public Function UnloadOptionable(ByVal oOptionable As IOptionable) As Integer Implements IOptionsTelvoDexager.UnloadOptionable
        Dim sMsg As String = String.Empty
        Try
            Dim oRef As COptionable = DirectCast(oOptionable, COptionable)
            oRef.RefCount -= 1
            If oRef.RefCount > 0 Then Return oRef.RefCount
            'removeref taken to 0, remove it from the refcounted collection
            moOptionDataLock.EnterWriteLock()
            Try
                If maoOptionData.ContainsKey(oRef.Symbol) Then maoOptionData.Remove(oRef.Symbol)
            Finally
                moOptionDataLock.ExitWriteLock()
            End Try
            'RefCount is at 0, can be safely released now
            Return 0
        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sMsg)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sMsg)
        End Try
    End Function

    ''' <summary>
    ''' Synchronous update entry point. It returns False without waiting if another synchronous
    ''' update holds moSemaphore. Otherwise it forwards to UpdateOptionableInternal, and the Finally
    ''' block always releases the semaphore and clears mbBusy, even when the inner call throws.
    ''' </summary>
    Public Function UpdateOptionable(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bChain As Boolean, ByVal bModeledData As Boolean, ByVal bForce As Boolean) As Boolean Implements IOptionsTelvoDexager.UpdateOptionable
        'Force or option interval check for chain, cached check on what data to download,
        'download the data and save it all.
        Dim sMsg As String = String.Empty
        Try
            'should not reenter this function
            If Me.moSemaphore.WaitOne(0, True) = False Then
                goOptionsDataTracing.TraceVerbose("{0}: Option chain not updated, found an existing update in progress.", sSymbol)
                Return False
            End If
            mbBusy = True
            Try
                Return UpdateOptionableInternal(sSymbol, sCountry, sExchange, nSymbolType, bChain, bModeledData, bForce)
            Finally
                Me.moSemaphore.Release()
                mbBusy = False
            End Try
        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sMsg)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sMsg)
        End Try
    End Function

    Public Function UpdateOptionablePartial(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oRefContracts As List(Of IOption), ByVal nMinusStrikes As Integer, ByVal nPlusStrikes As Integer, ByVal nMinusMonths As Integer, ByVal nPlusMonths As Integer, ByVal bIncludeWeekly As Boolean, ByVal bForce As Boolean) As Boolean Implements IOptionsTelvoDexager.UpdateOptionablePartial
        Dim sMsg As String = String.Empty
        Try
            Throw New NotImplementedException("UpdateOptionablePartial is not implemented")
        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sMsg)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sMsg)
        End Try
    End Function

    ''' <summary>
    ''' Returns the cached entry for the symbol, adding an empty one when none exists. Unlike
    ''' LoadOptionable, it neither loads data nor changes RefCount. Returns Nothing without
    ''' entitlement or the database catalog.
    ''' </summary>
    Friend Function GetOptionable(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As IOptionable
        If IsEntitledForOptions() = False Then Return Nothing
        If goDBCD Is Nothing Then Return Nothing

        moOptionDataLock.EnterWriteLock()
        Try
            Dim oOptionable As COptionable
            If maoOptionData.TryGetValue(sSymbol, oOptionable) = False Then
                oOptionable = New COptionable(sSymbol, sCountry, sExchange)
                maoOptionData.Add(sSymbol, oOptionable)
            End If
            Return oOptionable
        Finally
            moOptionDataLock.ExitWriteLock()
        End Try
    End Function

    ''' <summary>
    ''' Shared by the synchronous and background paths. It downloads into a new COptionable, so the
    ''' cached object is not touched during the network call, then merges the result through
    ''' UpdateOptionableInCache. Returns False without entitlement or when the chain download gives
    ''' Nothing. Returns True when the cache is still fresh, when the server sends an empty chain,
    ''' or after a merge.
    ''' </summary>
    Private Function UpdateOptionableInternal(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bChain As Boolean, ByVal bModeledData As Boolean, ByVal bForce As Boolean) As Boolean
        Dim bSymbolCached As Boolean
        Dim oConnection As IOmniDataDownload
        Dim tSymbol As TypeSymbol

        Dim oTimer As Stopwatch

        If IsEntitledForOptions() = False Then Return False

        Dim oOptionable As COptionable
        Dim oCachedOptionable As COptionable

        Dim mostRecentQuoteTime As Date
        Dim callParams As TypeIVParamsDouble
        Dim putParams As TypeIVParamsDouble
        Dim underlyingPrice As Single
        Dim irate As Single

        moOptionDataLock.EnterWriteLock()
        Try
            ' There are three outcomes. With no cached entry, a full download follows. With an
            ' entry updated earlier on the same day-of-year, the call skips the download if still
            ' within the interval and not forced, or else requests only quotes newer than the
            ' entry's MostRecentQuoteTime. With an entry from another day, bSymbolCached is set,
            ' which later clears the cached chain before merging.
            If maoOptionData.TryGetValue(sSymbol, oCachedOptionable) = True Then
                If Now.DayOfYear = oCachedOptionable.LastUpdated.DayOfYear Then
                    ' Example: with an interval of 600 seconds and a last update 240 seconds ago,
                    ' an unforced call logs and returns True without downloading. At 700 seconds
                    ' it goes on to download.
                    If Not bForce AndAlso Now.Subtract(oCachedOptionable.LastUpdated).TotalSeconds < goGlobals.OptionChainUpdateInterval Then
                        goOptionsDataTracing.TraceVerbose("{0}: Option chain not updated, already updated at {1}.", sSymbol, oCachedOptionable.LastUpdated)
                        Return True
                    End If
                    ' Only in the same-day case is mostRecentQuoteTime passed to the download;
                    ' otherwise it keeps its default Date value.
                    mostRecentQuoteTime = oCachedOptionable.MostRecentQuoteTime
                Else
                    bSymbolCached = True
                End If
            End If
        Finally
            moOptionDataLock.ExitWriteLock()
        End Try

        oConnection = goOmniDataDownload
        oTimer = Stopwatch.StartNew()

        oOptionable = New COptionable(sSymbol, sCountry, sExchange)

        tSymbol = New TypeSymbol(sSymbol, sCountry, sExchange, IIf(goSecurity.AuthorizedOptionsModule2, enuSymbolType.enuSymbolTypeOptionableEquityV2, enuSymbolType.enuSymbolTypeOptionableEquity))

        If bChain = True Then
            oTimer.Restart()
            ' callParams, putParams, underlyingPrice, irate and mostRecentQuoteTime are output
            ' arguments filled by the download.
            Dim oChain As IList(Of IOptionContract) = oConnection.DownloadOptionChain(sSymbol, sCountry, sExchange, tSymbol.nType, Now.Date, mostRecentQuoteTime, callParams, putParams, underlyingPrice, irate)
            If oChain Is Nothing Then
                goOptionsDataTracing.TraceVerbose("{0}: DownloadOptionChain returned nothing.", sSymbol)
                Return False
            End If
            oTimer.Stop()
            goOptionsDataTracing.TraceVerbose("{0}: DownloadOptionChain from the server took {1} ms.", sSymbol, oTimer.ElapsedMilliseconds)

            moOptionDataLock.EnterWriteLock()
            Try
                ' The cached entry's LastUpdated is stamped before any merge, so an empty chain
                ' also counts as an update for the interval check. TryGetValue sets
                ' oCachedOptionable to Nothing when the symbol is no longer cached.
                If maoOptionData.TryGetValue(oOptionable.Symbol, oCachedOptionable) = True Then
                    oCachedOptionable.LastUpdated = Now
                End If
            Finally
                moOptionDataLock.ExitWriteLock()
            End Try

            If oChain.Count = 0 Then
                'server side invalidly returned the symbol as optionable
                'or this is counted as "no chain returned"

                If oCachedOptionable IsNot Nothing Then
                    ' Re-saves the cached entry as it stands. The freshly built object is
                    ' discarded, and no history is downloaded in this case.
                    SaveOptionableChain(oCachedOptionable, tSymbol)
                End If

                Return True
            End If

            oTimer.Restart()
            ' For Each casts each element to COptionContract, so the list must hold that class.
            ' The option type is recomputed from the expiration date before IsValidOption filters
            ' the contract.
            For Each oContract As COptionContract In oChain
                oContract.Contract.Type = DetermineOptionType(oContract.Contract.ExpirationDate)
                If oOptionable.IsValidOption(oContract.Contract) Then
                    oOptionable.AddContract(oContract)
                End If
            Next
            oTimer.Stop()

            goOptionsDataTracing.TraceVerbose("{0}: Updating Optionable took {1} ms.", sSymbol, oTimer.ElapsedMilliseconds)
            If goOptionsDataTracing.TraceVerboseEnabled Then
                goOptionsDataTracing.TraceVerbose("{0}: Option chain updated, {1} calls, {2} puts.", sSymbol, oOptionable.Chain(True).Count, oOptionable.Chain(False).Count)
            End If

            ' The quote time and pricing parameters travel on the new object so that
            ' UpdateOptionableInCache can copy them to the cached entry.
            oOptionable.MostRecentQuoteTime = mostRecentQuoteTime

            oOptionable.CallParams = callParams
            oOptionable.PutParams = putParams
            oOptionable.UnderlyingPrice = underlyingPrice
            oOptionable.InterestRate = irate

        End If

        If bModeledData Then
            oTimer.Restart()
            ' A failed history download only clears bModeledData, so the chain update still goes
            ' ahead. Because the same flag is passed for bSaveChain and bHistory, no history is
            ' merged and nothing is saved to disk.
            If Me.DownloadOptionableHistory(oConnection, tSymbol) = False Then
                oTimer.Stop()
                goOptionsDataTracing.TraceVerbose("{0}: DownloadOptionableHistory failed.", tSymbol.sSymbol)
                bModeledData = False
            Else
                oTimer.Stop()
                goOptionsDataTracing.TraceVerbose("{0}:DownloadOptionableHistory took {1} ms.", tSymbol.sSymbol, oTimer.ElapsedMilliseconds)
                oTimer.Restart()
                ' Reads the history just written back from the stores into the new object.
                Me.LoadOptionableHistory(oOptionable)
                oTimer.Stop()
                goOptionsDataTracing.TraceVerbose("{0}:LoadOptionableHistory took {1} ms.", tSymbol.sSymbol, oTimer.ElapsedMilliseconds)
            End If
        End If

        oTimer.Restart()

        ' The merge must run on the thread that owns moThreadSynch. Invoke blocks this worker
        ' until the merge finishes, so the logged time includes that wait. bSymbolCached is passed
        ' as bForceUpdate.
        If moThreadSynch.InvokeRequired Then
            moThreadSynch.Invoke(moUpdateOptionableInCache, tSymbol, oOptionable, bChain, bModeledData, bModeledData, bSymbolCached)
            oTimer.Stop()
            goOptionsDataTracing.TraceVerbose("{0}: Updating Option Chain Data in cache INVOKE took {1} ms.", tSymbol.sSymbol, oTimer.ElapsedMilliseconds)
        Else
            UpdateOptionableInCache(tSymbol, oOptionable, bChain, bModeledData, bModeledData, bSymbolCached)
            oTimer.Stop()
            goOptionsDataTracing.TraceVerbose("{0}: Updating Option Chain Data in cache DIRECT took {1} ms.", tSymbol.sSymbol, oTimer.ElapsedMilliseconds)
        End If

        Return True

    End Function

    ''' <summary>
    ''' Merges a freshly downloaded object into the cache. With an existing entry, contracts are
    ''' applied through UpdateContract, the later quote time is kept, pricing parameters are
    ''' overwritten, and history is copied when bHistory is set. Without an entry, the new object
    ''' itself is cached. After unlocking, a chain update restamps LastUpdated and derives
    ''' SupportsOptions from HasChain; with bSaveChain it also writes the database flag and the
    ''' chain file.
    ''' </summary>
    Private Sub UpdateOptionableInCache(ByVal tSymbol As TypeSymbol, ByVal oOptionable As COptionable, ByVal bChain As Boolean, ByVal bSaveChain As Boolean, ByVal bHistory As Boolean, ByVal bForceUpdate As Boolean)
        Dim oCachedOptionable As COptionable

        moOptionDataLock.EnterWriteLock()
        Try
            If maoOptionData.TryGetValue(oOptionable.Symbol, oCachedOptionable) = True Then
                If bChain Then
                    ' When the cached entry dates from another day, its chain is cleared first, so
                    ' the merge starts from an empty chain.
                    If bForceUpdate Then oCachedOptionable.ClearChain()
                    Dim oTimer As Stopwatch = Stopwatch.StartNew
                    For Each oContract As IOptionContract In oOptionable.Chain(True)
                        oCachedOptionable.UpdateContract(oContract)
                    Next
                    For Each oContract As IOptionContract In oOptionable.Chain(False)
                        oCachedOptionable.UpdateContract(oContract)
                    Next
                    ' Keeps the later of the two quote times, so a download returning older quotes
                    ' cannot move it back.
                    If oOptionable.MostRecentQuoteTime > oCachedOptionable.MostRecentQuoteTime Then oCachedOptionable.MostRecentQuoteTime = oOptionable.MostRecentQuoteTime

                    oCachedOptionable.CallParams = oOptionable.CallParams
                    oCachedOptionable.PutParams = oOptionable.PutParams
                    oCachedOptionable.UnderlyingPrice = oOptionable.UnderlyingPrice
                    oCachedOptionable.InterestRate = oOptionable.InterestRate
                End If
                If bHistory Then
                    oOptionable.CopyHistoryTo(oCachedOptionable)
                End If
            Else
                maoOptionData.Add(oOptionable.Symbol, oOptionable)
                oCachedOptionable = oOptionable
            End If
        Finally
            moOptionDataLock.ExitWriteLock()
        End Try

        ' These writes to the merged entry happen after the lock has been released.
        If bChain Then
            oCachedOptionable.LastUpdated = Now
            ' SupportsOptions now follows the chain alone, replacing the value from the database
            ' lookup in LoadOptionable.
            oCachedOptionable.SupportsOptions = oCachedOptionable.HasChain
            If goOptionsDataTracing.TraceVerboseEnabled Then
                goOptionsDataTracing.TraceVerbose("{0}: Option chain CACHE updated, {1} calls, {2} puts.", oCachedOptionable.Symbol, oCachedOptionable.Chain(True).Count, oCachedOptionable.Chain(False).Count)
            End If
            If bSaveChain Then
                Dim oDB As CClientDatabase
                ' Same database selection as in LoadOptionable, except that the V2 database is
                ' looked up by the symbol's country rather than US.
                If goSecurity.AuthorizedOptionsModule2 Then
                    oDB = goDBCD.GetSymbolsDatabase(tSymbol.sCountry, enuSymbolType.enuSymbolTypeOptionableEquityV2)
                    If IsValidOptionableV2DB(oDB) = False Then
                        oDB = goDBCD.GetSymbolsDatabase(tSymbol.sCountry, enuSymbolType.enuSymbolTypeOption)
                    End If
                Else
                    oDB = goDBCD.GetSymbolsDatabase(tSymbol.sCountry, enuSymbolType.enuSymbolTypeOption)
                End If
                If IsValidOptionableV2DB(oDB) Then
                    ' The flag is written only to a database with the UnderlyingSymbols schema,
                    ' while the chain file is saved either way.
                    Me.UpdateOptionableFlag(oDB, tSymbol.sSymbol, tSymbol.sCountry, tSymbol.sExchange, tSymbol.nType, oCachedOptionable.SupportsOptions)
                End If
                Me.SaveOptionableChain(oCachedOptionable, tSymbol)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the cached entry's LastUpdated, or the default Date value when the symbol is not
    ''' cached.
    ''' </summary>
    Public Function OptionableLastUpdated(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Date Implements IOptionsTelvoDexager.OptionableLastUpdated
        Dim sMsg As String = String.Empty
        Try
            moOptionDataLock.EnterWriteLock()

            Try
                Dim oRefOptionable As COptionable = Nothing
                If maoOptionData.TryGetValue(sSymbol, oRefOptionable) Then Return oRefOptionable.LastUpdated
                Return Nothing
            Finally
                moOptionDataLock.ExitWriteLock()
            End Try
        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sMsg)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sMsg)
        End Try
    End Function

    ''' <summary>
    ''' Starts or joins a background update for the symbol, country, exchange and type key. The
    ''' first request creates the queue entry and a thread-pool worker; later requests for the same
    ''' key only add their result object and are completed by that worker. Returns Nothing without
    ''' entitlement. Background updates always pass bForce as True, so the interval check is
    ''' skipped.
    ''' </summary>
    Public Function BeginUpdateOptionable(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bChain As Boolean, ByVal bModeledData As Boolean, ByVal oState As Object, ByVal oCallback As IOptionsTelvoDexager.UpdateOptionableAsyncCallback) As CUpdateOptionableAsyncResult Implements IOptionsTelvoDexager.BeginUpdateOptionable
        Dim sMsg As String = String.Empty
        Try
            If IsEntitledForOptions() = False Then Return Nothing

            Dim oResult As CUpdateOptionableAsyncResult
            Dim sKey As String
            Dim oRequestInfo As OptionableRequestInfo
            Dim oAlreadyQueued As Boolean

            ' The lookup, the add and the decision to start a worker share one lock, so two
            ' callers cannot both start a worker for the same key.
            SyncLock moQueuedRequests
                sKey = Key(sSymbol, sCountry, sExchange, nSymbolType)
                If Not moQueuedRequests.TryGetValue(sKey, oRequestInfo) Then
                    oRequestInfo = New OptionableRequestInfo
                    moQueuedRequests.Add(sKey, oRequestInfo)
                Else
                    oAlreadyQueued = True
                End If

                oResult = New CUpdateOptionableAsyncResult(sSymbol, sCountry, sExchange, nSymbolType, oState, oCallback)
                SyncLock oRequestInfo
                    oRequestInfo.AsyncResults.Add(oResult)
                End SyncLock

                If Not oAlreadyQueued Then
                    ' The element order here must match the unpacking in UpdateOptionableThread.
                    Dim oParams As Object() = New Object() {oRequestInfo, sSymbol, sCountry, sExchange, nSymbolType, bChain, bModeledData, True}
                    Threading.ThreadPool.QueueUserWorkItem(AddressOf UpdateOptionableThread, oParams)
                End If
            End SyncLock

            Return oResult
        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sMsg)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sMsg)
        End Try
    End Function

    ''' <summary>
    ''' Blocks until the result is signaled. A failure stays in the result's Exception and is not
    ''' rethrown here.
    ''' </summary>
    Public Sub EndUpdateOptionable(ByVal oResult As System.IAsyncResult) Implements IOptionsTelvoDexager.EndUpdateOptionable
        Dim sMsg As String = String.Empty
        Try
            If oResult.IsCompleted Then Return
            oResult.AsyncWaitHandle.WaitOne()
        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sMsg)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sMsg)
        End Try
    End Sub

    ''' <summary>
    ''' Worker body. Any failure, including a semaphore timeout or a False return, is recorded on
    ''' every waiting result. The queue entry is removed before the results are signaled. A request
    ''' arriving after the removal starts a new worker, while one that joined before it is completed
    ''' with this run's outcome.
    ''' </summary>
    Private Sub UpdateOptionableThread(ByVal oState As Object)
        Dim oParams As Object() = DirectCast(oState, Object())
        Dim oRequestInfo As OptionableRequestInfo = oParams(0)
        Dim sSymbol As String = oParams(1)
        Dim sCountry As String = oParams(2)
        Dim sExchange As String = oParams(3)
        Dim nSymbolType As enuSymbolType = oParams(4)
        Dim bChain As Boolean = oParams(5)
        Dim bModeledData As Boolean = oParams(6)
        Dim bForce As Boolean = oParams(7)

        Try
            Try
                ' Waits up to 30000 ms for a slot before giving up with a timeout error.
                If Not moThreadSemaphore.WaitOne(30000, True) Then
                    Throw New ApplicationException(sSymbol & ": failed to update the optionable data: Timeout.")
                End If
                If Not UpdateOptionableInternal(sSymbol, sCountry, sExchange, nSymbolType, bChain, bModeledData, bForce) Then
                    Throw New ApplicationException(sSymbol & ": failed to update the optionable data. Unknown error.")
                End If
            Catch ex As Exception
                goOptionsDataTracing.TraceError(sSymbol & ": Update option data error - " & ex.Message)
                SyncLock oRequestInfo
                    For Each oAsyncResult As CUpdateOptionableAsyncResult In oRequestInfo.AsyncResults
                        oAsyncResult.Exception = ex
                    Next
                End SyncLock
            Finally
                moThreadSemaphore.Release()
            End Try

            SyncLock moQueuedRequests
                Dim sKey As String = Key(sSymbol, sCountry, sExchange, nSymbolType)
                If moQueuedRequests.ContainsKey(sKey) Then moQueuedRequests.Remove(sKey)
            End SyncLock
            SyncLock oRequestInfo
                For Each oAsyncResult As CUpdateOptionableAsyncResult In oRequestInfo.AsyncResults
                    ' Each result is signaled before its callback runs, so a callback that calls
                    ' EndUpdateOptionable returns at once.
                    oAsyncResult.SignalCompletion()
                    oAsyncResult.InvokeCallback()
                Next
            End SyncLock
        Catch ex As Exception
            goOptionsDataTracing.TraceError(sSymbol & ": Update option data thread exception - " & ex.Message)
            LogException(ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' Sorts the cached entry while holding the lock, and does nothing when the symbol is not
    ''' cached.
    ''' </summary>
    Public Sub Sort(ByVal sSymbol As String, ByVal fStock As Single, ByVal oComparer As System.Collections.IComparer, ByVal bForceSort As Boolean) Implements IOptionsTelvoDexager.Sort
        Dim sMsg As String = String.Empty
        Try

            moOptionDataLock.EnterWriteLock()

            Try
                Dim oOptionable As COptionable = Nothing
                If maoOptionData.TryGetValue(sSymbol, oOptionable) Then oOptionable.Sort(fStock, oComparer, bForceSort)
            Finally
                moOptionDataLock.ExitWriteLock()
            End Try
        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sMsg)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sMsg)
        End Try
    End Sub

    ''' <summary>
    ''' Runs a batch download of modeled data for the single authorized optionable type, then
    ''' reloads history into every cached entry. Returns False when already running, when
    ''' unauthorized, when already done in this instance without bForce, or when that data type is
    ''' not installed; otherwise it returns the batch result.
    ''' </summary>
    Public Function UpdateOptionsData(ByVal hWndParent As Integer, ByVal bShowProgress As Boolean, ByVal bForce As Boolean) As Boolean Implements IOptionsTelvoDexager.UpdateOptionsData
        Dim sMsg As String = String.Empty
        Try
            If mbModeledDataUpdating = True Then Return False
            mbModeledDataUpdating = True
            Try
                If goSecurity.AuthorizedOptionsModule() = False And goSecurity.AuthorizedOptionsModule2() = False Then Return False
                If mbModeledDataUpdated = True And bForce = False Then Return False

                ' Dim x(0) gives one-element arrays: a single symbol type, plus its connected and
                ' messaged output slots.
                Dim aTypes(0) As enuSymbolType
                Dim oConnected(0) As Boolean
                Dim oMessaged(0) As Boolean

                If goSecurity.AuthorizedOptionsModule2 Then
                    aTypes(0) = enuSymbolType.enuSymbolTypeOptionableEquityV2
                Else
                    aTypes(0) = enuSymbolType.enuSymbolTypeOptionableEquity
                End If

                If goGlobals.goLSNSData.IsInstalled(aTypes(0), False) = False Then Return False

                goProcess.ProcessIsCancelable = True
                goProcess.ProcessMajor = TL("Downloading options modeled data...")

                goLanbeTro.GetWebINIFile(True)

                Dim bRslt As Boolean = goGlobals.goOmniDataBatchDownload.DownloadBatch(hWndParent, Not bShowProgress, aTypes, 1, True, String.Empty, True, True, True, oConnected, oMessaged)

                goProcess.ProcessMajor = TL("Reloading cached data...")
                ' Cached entries are refreshed from disk so they see the batch data without a new
                ' LoadOptionable.
                Me.ReloadHistory()

                goProcess.ProcessMajor = TL("Options modeled data update done.")

                ' Set whatever bRslt is, so a failed batch also blocks unforced retries.
                mbModeledDataUpdated = True

                Return bRslt
            Finally
                goProcess.ProcessIsCancelable = False
                mbModeledDataUpdating = False
            End Try
        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sMsg)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sMsg)
        End Try
    End Function

    ''' <summary>
    ''' Returns False and leaves the object unchanged when the symbol's history directory does not
    ''' exist. Otherwise it loads the chain from the info file for that symbol.
    ''' </summary>
    Private Function LoadOptionableChain(ByVal oOptionable As COptionable, ByVal tSymbol As TypeSymbol) As Boolean
        If IsEntitledForOptions() = False Then Return False
        If goDBUpdates Is Nothing Then Return False
        Dim sOptionHistoryPath As String = goDBUpdates.GetHistoryPath(tSymbol)

        If Directory.Exists(sOptionHistoryPath) = False Then Return False

        oOptionable.Load(goDBUpdates.GetInfoFileName(tSymbol))

        Return True
    End Function

    ''' <summary>
    ''' Creates the history directory on first save, then writes the chain to the same info file
    ''' that LoadOptionableChain reads.
    ''' </summary>
    Private Function SaveOptionableChain(ByVal oOptionable As COptionable, ByVal tSymbol As TypeSymbol) As Boolean
        If IsEntitledForOptions() = False Then Return False
        If goDBUpdates Is Nothing Then Return False
        Dim sOptionHistoryPath As String = goDBUpdates.GetHistoryPath(tSymbol)

        If Directory.Exists(sOptionHistoryPath) = False Then
            Directory.CreateDirectory(sOptionHistoryPath)
        End If

        oOptionable.Save(goDBUpdates.GetInfoFileName(tSymbol))

        Return True
    End Function

    ''' <summary>
    ''' Shared, so it uses no instance state. It always reads history under
    ''' enuSymbolType.enuSymbolTypeOptionableEquityV2, whichever options module is authorized. Date.MaxValue and
    ''' Integer.MaxValue request every stored bar.
    ''' </summary>
    Friend Shared Function LoadOptionableHistory(ByVal oOptionable As COptionable) As Boolean
        Dim tSymbol As TypeSymbol
        tSymbol = New TypeSymbol(oOptionable.Symbol, oOptionable.Country, oOptionable.Exchange, enuSymbolType.enuSymbolTypeOptionableEquityV2)

        Dim oBars() As TypeBar
        Dim nNumBars As Integer
        ' Returns False and leaves the object unchanged when no history loads. Otherwise, each
        ' bar's interest rate and call and put IV parameters are copied field by field into one
        ' reused record.
        If LoadHistory(tSymbol, Date.MaxValue, Integer.MaxValue, oBars, nNumBars) = False Then Return False
        ' BeginAddHistory and EndAddHistory bracket the appends; EndAddHistory is reached only
        ' when the loop completes.
        oOptionable.BeginAddHistory()
        Dim tHistoryRecord As TypeOptionableHistoryRecord

        For i As Integer = 0 To nNumBars - 1
            tHistoryRecord.Date = oBars(i).dDate
            tHistoryRecord.fInterestRate = oBars(i).tQuote.fIR
            tHistoryRecord.tParamsCalls.IVA = oBars(i).tQuote.tIVCalls.fIVA
            tHistoryRecord.tParamsCalls.IVB = oBars(i).tQuote.tIVCalls.fIVB
            tHistoryRecord.tParamsCalls.IVC = oBars(i).tQuote.tIVCalls.fIVC
            tHistoryRecord.tParamsCalls.IVD = oBars(i).tQuote.tIVCalls.fIVD
            tHistoryRecord.tParamsCalls.IVE = oBars(i).tQuote.tIVCalls.fIVE
            tHistoryRecord.tParamsCalls.IVAvg = oBars(i).tQuote.tIVCalls.fIVAvg
            tHistoryRecord.tParamsCalls.VolSum = oBars(i).tQuote.tIVCalls.fVolSum
            tHistoryRecord.tParamsCalls.OISum = oBars(i).tQuote.tIVCalls.fOISum
            tHistoryRecord.tParamsPuts.IVA = oBars(i).tQuote.tIVPuts.fIVA
            tHistoryRecord.tParamsPuts.IVB = oBars(i).tQuote.tIVPuts.fIVB
            tHistoryRecord.tParamsPuts.IVC = oBars(i).tQuote.tIVPuts.fIVC
            tHistoryRecord.tParamsPuts.IVD = oBars(i).tQuote.tIVPuts.fIVD
            tHistoryRecord.tParamsPuts.IVE = oBars(i).tQuote.tIVPuts.fIVE
            tHistoryRecord.tParamsPuts.IVAvg = oBars(i).tQuote.tIVPuts.fIVAvg
            tHistoryRecord.tParamsPuts.VolSum = oBars(i).tQuote.tIVPuts.fVolSum
            tHistoryRecord.tParamsPuts.OISum = oBars(i).tQuote.tIVPuts.fOISum
            oOptionable.AddHistoryRecord(tHistoryRecord)
        Next
        oOptionable.EndAddHistory()
        Return True
    End Function

    ''' <summary>
    ''' Downloads history from the last stored date up to now, converts the records to bars, and
    ''' stores them, as a new history when nothing was stored and as an update otherwise. Cached
    ''' quotes and corrections are then refreshed, and the catalog's file request for the symbol is
    ''' deleted. Returns False if the end date cannot be determined or the download fails.
    ''' </summary>
    Private Function DownloadOptionableHistory(ByVal oConnection As IOmniDataDownload, ByVal tSymbol As TypeSymbol) As Boolean
        Dim dEndDate As Date
        Dim tNewBars() As TypeOptionableHistoryRecord
        Dim nNumBars As Integer
        Dim bstSymbolCached As Boolean

        If goDBCD.HistoryExists(tSymbol) = False AndAlso goDBUpdates.HistoryExists(tSymbol) = False Then
            ' 1900-01-01 marks that no local history exists. It requests everything and later
            ' selects SaveNewHistory over UpdateHistory.
            dEndDate = New DateTime(1900, 1, 1)
        Else
            If DetermineSymbolEndDate(tSymbol, dEndDate, bstSymbolCached) = False Then Return False
        End If

        If oConnection.DownloadOptionableHistory(tSymbol.sSymbol, tSymbol.sCountry, tSymbol.sExchange, tSymbol.nType, dEndDate, Now, nNumBars, tNewBars) = False Then Return False

        ' With nNumBars at 0, Dim tBars(-1) creates an empty array and the loop does not run.
        Dim tBars(nNumBars - 1) As TypeBar
        For i As Integer = 0 To nNumBars - 1
            tBars(i).dDate = tNewBars(i).Date
            tBars(i).tQuote.fIR = tNewBars(i).fInterestRate
            tBars(i).tQuote.tIVCalls.fIVA = tNewBars(i).tParamsCalls.IVA
            tBars(i).tQuote.tIVCalls.fIVB = tNewBars(i).tParamsCalls.IVB
            tBars(i).tQuote.tIVCalls.fIVC = tNewBars(i).tParamsCalls.IVC
            tBars(i).tQuote.tIVCalls.fIVD = tNewBars(i).tParamsCalls.IVD
            tBars(i).tQuote.tIVCalls.fIVE = tNewBars(i).tParamsCalls.IVE
            tBars(i).tQuote.tIVCalls.fIVAvg = tNewBars(i).tParamsCalls.IVAvg
            tBars(i).tQuote.tIVCalls.fVolSum = tNewBars(i).tParamsCalls.VolSum
            tBars(i).tQuote.tIVCalls.fOISum = tNewBars(i).tParamsCalls.OISum
            tBars(i).tQuote.tIVPuts.fIVA = tNewBars(i).tParamsPuts.IVA
            tBars(i).tQuote.tIVPuts.fIVB = tNewBars(i).tParamsPuts.IVB
            tBars(i).tQuote.tIVPuts.fIVC = tNewBars(i).tParamsPuts.IVC
            tBars(i).tQuote.tIVPuts.fIVD = tNewBars(i).tParamsPuts.IVD
            tBars(i).tQuote.tIVPuts.fIVE = tNewBars(i).tParamsPuts.IVE
            tBars(i).tQuote.tIVPuts.fIVAvg = tNewBars(i).tParamsPuts.IVAvg
            tBars(i).tQuote.tIVPuts.fVolSum = tNewBars(i).tParamsPuts.VolSum
            tBars(i).tQuote.tIVPuts.fOISum = tNewBars(i).tParamsPuts.OISum
        Next
        If dEndDate = New DateTime(1900, 1, 1) Then
            SaveNewHistory(tSymbol, tBars, nNumBars, False)
        Else
            goDBUpdates.UpdateHistory(tSymbol, tBars, nNumBars, False)
        End If
        UpdateCachedQuotes(tSymbol, tBars, nNumBars)
        UpdateCachedCorrections(tSymbol, False, tBars, nNumBars)

        goDBCD.DeleteFileRequest(tSymbol)

        Return True
    End Function

    ''' <summary>
    ''' Holds the write lock for the whole pass, so every other cache access waits while each entry
    ''' reloads its history from disk.
    ''' </summary>
    Private Sub ReloadHistory()
        'reload all data
        moOptionDataLock.EnterWriteLock()
        Try
            For Each oOptionable As COptionable In maoOptionData.Values
                LoadOptionableHistory(oOptionable)
            Next
        Finally
            moOptionDataLock.ExitWriteLock()
        End Try
    End Sub

    ''' <summary>
    ''' Finds the date of the last stored bar, trying cached history, then the updates store, then
    ''' the catalog store. With none it yields DateTime.MinValue and still returns True. Decoding
    ''' failures go to HandleDecodingException and return False, which aborts the history download.
    ''' bSymbolCached is True only when the date came from cached history.
    ''' </summary>
    Private Function DetermineSymbolEndDate(ByRef tSymbol As TypeSymbol, ByRef dEndDate As Date, ByRef bSymbolCached As Boolean) As Boolean
        bSymbolCached = False

        Dim tBars() As TypeBar
        Dim nNumBars As Integer

        ' Each source is asked for one bar ending at Date.MaxValue, and the last returned element
        ' supplies the date.
        If LoadCachedHistory(tSymbol, Date.MaxValue, 1, tBars, nNumBars) Then
            dEndDate = tBars(nNumBars - 1).dDate
            bSymbolCached = True
        Else
            Try
                If goDBUpdates.LoadHistory(tSymbol, Date.MaxValue, 1, tBars, nNumBars) Then
                    ' Only the updates store's result is sorted before its last element is taken.
                    Array.Sort(tBars)
                    dEndDate = tBars(nNumBars - 1).dDate
                ElseIf goDBCD.LoadHistory(tSymbol, Date.MaxValue, 1, tBars, nNumBars) Then
                    dEndDate = tBars(nNumBars - 1).dDate
                Else
                    dEndDate = DateTime.MinValue
                End If
            Catch ex As Exception
                Dim sMsg As String = goDBUpdates.GetHistoryFileName(tSymbol)
                goDBCD.HandleDecodingException("CBatchDownload.DownloadSymbol", ex, tSymbol.sCountry, tSymbol.nType, sMsg, enuFileType.enuHistory)
                Return False
            End Try
        End If

        Return True
    End Function

    ''' <summary>
    ''' True only when UnderlyingSymbols has a row for the symbol with Optionable = True. Country,
    ''' exchange and type do not take part in the query.
    ''' </summary>
    Private Function IsOptionableSymbol(ByVal oDB As CClientDatabase, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
        'no support for Optionable V1 db currently
        If IsValidOptionableV2DB(oDB) = False Then Return False

        Dim sSQL As String
        Dim oValue As Object

        ' SQLFixup is applied to the symbol before it is placed inside the quoted literal.
        sSQL = String.Format("SELECT [Symbol] FROM [UnderlyingSymbols] WHERE [Symbol] = '{0}' AND [Optionable] = True", modDBUtils.SQLFixup(sSymbol))
        oValue = oDB.ExecuteScalar(sSQL)

        Return oValue IsNot Nothing AndAlso Not IsDBNull(oValue)
    End Function

    ''' <summary>
    ''' Brings the row's Optionable column in line with bOptionable using at most one statement. An
    ''' existing row with a different value gets an UPDATE, and an existing row with the same value
    ''' gets nothing. With no row, an INSERT runs only when bOptionable is True. Example: no row and
    ''' bOptionable False leaves the table untouched.
    ''' </summary>
    Private Sub UpdateOptionableFlag(ByVal oDB As CClientDatabase, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bOptionable As Boolean)
        'no support for Optionable V1 db currently
        Dim sSQL As String = String.Empty

        If IsValidOptionableV2DB(oDB) Then
            sSQL = String.Format("SELECT [Optionable] FROM [UnderlyingSymbols] WHERE [Symbol] = '{0}'", modDBUtils.SQLFixup(sSymbol))
            Dim oValue As Object = oDB.ExecuteScalar(sSQL)

            sSQL = String.Empty
            If oValue IsNot Nothing AndAlso Not IsDBNull(oValue) Then
                If bOptionable <> CBool(oValue) Then
                    sSQL = String.Format("UPDATE [UnderlyingSymbols] SET [Optionable] = {0} WHERE [Symbol] = '{1}'", IIf(bOptionable, "True", "False"), modDBUtils.SQLFixup(sSymbol))
                End If
            ElseIf bOptionable Then
                sSQL = String.Format("INSERT INTO [UnderlyingSymbols] ([Symbol],[Country],[Exchange],[Type],[Optionable]) VALUES('{0}','{1}','{2}',{3},True)", modDBUtils.SQLFixup(sSymbol), modDBUtils.SQLFixup(sCountry), modDBUtils.SQLFixup(sExchange), CInt(nSymbolType))
            End If

            If sSQL <> String.Empty Then
                oDB.ExecuteNonQuery(sSQL)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Builds the queue key. For example, symbol ABC, country US and exchange XYZ give
    ''' "ABC;US;XYZ;" followed by the type, so the same symbol on different exchanges or types
    ''' queues separately.
    ''' </summary>
    Private Function Key(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As String
        Return sSymbol & ";" & sCountry & ";" & sExchange & ";" & nSymbolType
    End Function

    ''' <summary>
    ''' Schema check used for every database probe here: Nothing, a version below
    ''' moDbVersionUnderlying, or a missing UnderlyingSymbols table all give False.
    ''' </summary>
    Private Function IsValidOptionableV2DB(ByVal oDB As CClientDatabase) As Boolean
        If oDB Is Nothing OrElse oDB.DatabaseVersion < moDbVersionUnderlying OrElse oDB.TableExists("UnderlyingSymbols") = False Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Reads the global entitlement flag under the shared goCheckEntitlementsLock, taken in write
    ''' mode, so it waits for any current holder of that lock.
    ''' </summary>
    Private Function IsEntitledForOptions() As Boolean
        goCheckEntitlementsLock.EnterWriteLock()
        Try
            Return goGlobals.EntitledForOptions
        Finally
            goCheckEntitlementsLock.ExitWriteLock()
        End Try
    End Function

End Class
