' Runs the history and subscriptions update for each requested symbol type, with a worker thread
' doing the data work while the UI thread waits and keeps the progress form responsive.
' UpdateHistory loops over the installed symbol types and calls UpdateHistoryForSymbolType for
' each one. That method runs critical updates, then starts the worker through BeginUpdateHistory,
' and EndUpdateHistory blocks until the worker signals. The worker, UpdateHistoryDatabaseThread,
' applies symbol lists, fundamentals, subscriptions and history updates, with optional compaction.
' The threads share state through instance fields: moFrm, moUpdateHistState, moUpdateHistThread,
' the mb* result flags, mnCurProcess and gbOmniScanEntitled. AbortUpdateHistory cancels the worker
' and closes the form.
#If TARGET_DB <> "ACCESS" Then
Imports System.Runtime.InteropServices
Imports RaltaTra.CBatchDownload.CASyncStateHistUpdate
Imports EldeLin.modGlobal
Imports EldeLin.modLocalize
Imports EldeLin.modOTError
Imports OSUtility.modAppUtils
Imports OSUtility.modDBUtils

''' <include file='XMLDoc.src' path='docs/doc[@for="CBatchDownload"]/*' />
Partial Public Class CBatchDownload
    Implements EldeLin.IOmniDataBatchDownload

#Region "Main entry point from Client"
    ''' <include file='XMLDoc.src' path='docs/doc[@for="CBatchDownload.UpdateHistory"]/*' />
    Public Sub UpdateHistory(anSymbolType() As EldeLin.enuSymbolType, ByVal abData() As Boolean, _
                             ByVal abOmniScan() As Boolean, ByVal bSelectedScansOnly As Boolean, _
                             ByVal nNumSymbolTypes As Integer, ByVal bSilent As Boolean, _
                             ByVal bForceUpdate As Boolean, ByVal bMaintenanceMode As Boolean) _

        CThreadPool.LastErrNumber = 0
        ' A slot holding -1 is not installed and is skipped. For example, {Stock, -1, X} with
        ' nNumSymbolTypes = 3 counts 2 installed types, so each type later gets a progress share
        ' of 100 / 2 = 50.
        manSymbolType = anSymbolType
        mnNumSymbolTypes = nNumSymbolTypes
        mnNumSymbolTypesInstalled = 0
        Dim i As Integer
        For i = 0 To mnNumSymbolTypes - 1
            If manSymbolType(i) <> -1 Then mnNumSymbolTypesInstalled += 1
        Next i
        ' Returns before any form is created when no type is installed.
        If mnNumSymbolTypesInstalled = 0 Then Exit Sub
        mbSilent = bSilent
        ' With mbGuessUpdate set, the worker decides by itself whether to compact history, either
        ' from mbForceUpdate or from MustCompactHistory.
        mbGuessUpdate = True
        mbForceUpdate = bForceUpdate
        mbMaintenance = bMaintenanceMode
        ' The form is created even in silent mode, because the loop below and BeginUpdateHistory
        ' call moFrm without checking bSilent.
        moFrm = New frmBatchDownload
        moFrm.Silent = bSilent

        Try
            If bSilent = False Then
                moFrm.StartPosition = FormStartPosition.CenterScreen
                ' The title and message come from abData(0) only, before the per-type loop gives
                ' each type its own title. Cancel is routed to AbortDownloadDalriza until
                ' BeginUpdateHistory re-initializes the form.
                moFrm.Initialize(TL(IIf(abData(0), "OmniData Update", "Subscriptions Update")), New frmBatchDownload.DelegateCancel(AddressOf AbortDownloadDalriza))
                moFrm.Show()
                moFrm.Refresh()
                moFrm.SetStatusMessage(TL(IIf(abData(0), "Updating OmniData...", "Updating Subscriptions...")))
                ' Initialize the net status quo for this operation as downloading a file list
                goDBCD.InitializeStatus(AddressOf OnFileStatus, _
                                        AddressOf OnFileProgress, _
                                        AddressOf ProcessIsCancelled)
            End If
            For i = 0 To mnNumSymbolTypes - 1
                If manSymbolType(i) <> -1 Then
                    moFrm.Text = TL(IIf(abData(i), "OmniData Update", "Subscriptions Update."))
                    moFrm.SetStatusMessage(TL(IIf(abData(i), "Updating OmniData...", "Updating Subscriptions...")))
                    ' LanraFen and the goOneHistoryFile status callbacks are set up only for
                    ' OmniScan types outside maintenance whose database is not set for partial
                    ' batch download. The Finally block below tests the same condition before it
                    ' resets them.
                    If abOmniScan(i) AndAlso Not bMaintenanceMode AndAlso Not goDBCD.IsDatabaseSetForPartialBatchDownload("US", manSymbolType(i)) Then
                        InitializeLanraFen(manSymbolType(i), True, False, False)
                        goOneHistoryFile.InitializeStatus(AddressOf OnFileStatus, _
                                               AddressOf OnFileProgress, _
                                               AddressOf ProcessIsCancelled, _
                                               AddressOf EnableCancel)
                    End If

                    Try
                        ' Each type gets 100 / installed types as its share of the progress,
                        ' computed in floating point. For example, 3 installed types give 33.33
                        ' each. The type's last updated date is passed as the update start point.
                        UpdateHistoryForSymbolType("US", manSymbolType(i), abData(i), abOmniScan(i), True, bSelectedScansOnly, 100 / mnNumSymbolTypesInstalled, goDBCD.LastUpdatedDate("US", manSymbolType(i)))
                    Finally
                        If abOmniScan(i) AndAlso Not bMaintenanceMode AndAlso Not goDBCD.IsDatabaseSetForPartialBatchDownload("US", manSymbolType(i)) Then
                            goOneHistoryFile.ResetUserStatus()
                        End If
                    End Try
                End If
            Next i

            ' Closes the form on the success path.
            If Not moFrm Is Nothing Then
                moFrm.Terminate()
                moFrm = Nothing
            End If

        Catch ex As Exception
            ' A user abort is only logged and is not rethrown. Any other CNSException is reported,
            ' its error number is recorded, and it is rethrown wrapped, so callers still see a
            ' CNSException.
            If TypeOf ex Is CNSException Then
                If CNSException.IsNSException(ex, enuNSError.enuUserAbort) Then
                    EldeLin.modOTError.Log("Update history interrupted. User aborted the process.")
                Else
                    HistUpdateStatusNotify(enuHistoryUpdateStatus.enuError, TL("Update history failed: %1", ex.Message))
                    CThreadPool.LastErrNumber = Err.Number
                    Throw New CNSException("Update history failed.", ex)
                End If
            ElseIf TypeOf ex Is Threading.ThreadAbortException Then
                'Do nothing. Our quick cancel.
            Else
                HistUpdateStatusNotify(enuHistoryUpdateStatus.enuError, TL("Update history failed: %1", ex.Message))
                CThreadPool.LastErrNumber = Err.Number
                Throw New Exception("Update history failed.", ex)
            End If

            ' Reached only in the user-abort and ThreadAbortException branches, because the other
            ' branches throw first.
            If Not moFrm Is Nothing Then
                moFrm.Terminate()
                moFrm = Nothing
            End If
        End Try
    End Sub

    Private Sub UpdateHistoryForSymbolType(ByVal sCountry As String, ByVal nSymbolType As EldeLin.enuSymbolType, _
                                           ByVal bData As Boolean, ByVal bOmniScan As Boolean, _
                                           ByVal bAnalyzeSymbolLists As Boolean, ByVal bSelectedScansOnly As Boolean, _
                                           ByVal dProgressFraction As Double, ByVal dUpdateDate As Date)
        ' The global entitlement flag is swapped for this type's bOmniScan, so the worker thread
        ' reads the per-type value. It is restored in the Finally block.
        Dim bTmp As Boolean = gbOmniScanEntitled
        gbOmniScanEntitled = bOmniScan
        Try
            Dim lStart As Long = DateTime.Now.Ticks
            '-------------------------------------------------------------
            'Check to see if any critical updates must be run...
            '-------------------------------------------------------------
            ProcessCriticalUpdates(sCountry, nSymbolType)

            CThreadPool.LastErrNumber = 0
            ' mnCurProcess indexes madProcessPercent. The worker advances it step by step, and it
            ' starts at 0 for each symbol type.
            mnCurProcess = 0
            ' Returns as soon as the worker is registered. The actual wait happens in
            ' EndUpdateHistory.
            moUpdateHistState = BeginUpdateHistory(AddressOf CallBackUpdateHistory, _
                                                   Nothing, _
                                                   sCountry, nSymbolType, _
                                                   bData, _
                                                   dProgressFraction, dUpdateDate)
            ' The progress share is read back from the state object so that the post-processing
            ' below uses the same value the worker used.
            dProgressFraction = moUpdateHistState.ProgressFraction
            EndUpdateHistory(moUpdateHistState, sCountry, nSymbolType)

            ' List reloads, field events and symbol-list analysis happen only for stock outside
            ' maintenance mode.
            If Not mbMaintenance AndAlso nSymbolType = enuSymbolType.enuSymbolTypeStock Then
                ' When the symbol list manager is ready, only the changed parts are reloaded.
                ' Otherwise LanraFen is initialized again, under the same condition used in
                ' UpdateHistory.
                If Not goSymbolListManager Is Nothing AndAlso goSymbolListManager.IsInitialized Then
                    If mbListsUpdated Then goSymbolListManager.LoadAllLists()
                    If mbFieldsUpdated Then goFundamentalScans.RaiseFieldsUpdatedEvent()
                Else
                    If bOmniScan AndAlso Not goDBCD.IsDatabaseSetForPartialBatchDownload(sCountry, nSymbolType) Then
                        InitializeLanraFen(nSymbolType, True, False, False)
                        goOneHistoryFile.InitializeStatus(AddressOf OnFileStatus, _
                                               AddressOf OnFileProgress, _
                                               AddressOf ProcessIsCancelled, _
                                               AddressOf EnableCancel)
                    End If
                End If
                'The history update must have added some new fundamental fields or added a new lists.
                'Update the LanraFen with the new fundamental fields...
                If mbFundamentalsUpdated Or mbListsUpdated Or mbSubscriptionsUpdated OrElse mcolFieldsUpdated.Count > 0 Then
                    ' When fundamentals or lists changed, the collected field set is cleared
                    ' before the analysis. When only subscriptions changed, the fields gathered by
                    ' the subscription steps are passed on as they are.
                    If mbFundamentalsUpdated Or mbListsUpdated Then mcolFieldsUpdated.Clear()
                    If bAnalyzeSymbolLists Then
                        CLanraFen.AnalyzeSymbolLists(nSymbolType, bSelectedScansOnly, True, False, True, _
                                                      True, mcolFieldsUpdated, _
                                                      dProgressFraction * madProcessPercent(mnCurProcess), moFrm)
                    End If
                End If

                ' The LanraFen control is reloaded only when lists or fields changed.
                If mbListsUpdated Or mbFieldsUpdated Then
                    If Not gctlLanraFen Is Nothing Then gctlLanraFen.Reload()
                End If
            End If
            ' Logs the elapsed time measured from lStart for this symbol type.
            Timing(lStart, String.Format("{0}: Update history took ", SymbolTypeDisplayName(nSymbolType)))

        Finally
            gbOmniScanEntitled = bTmp
        End Try
    End Sub

#End Region

#Region "BeginUpdateHistory/EndUpdateHistory"
    ' Allows for execution of the separate thread
    Private Function BeginUpdateHistory(ByVal oCallback As AsyncCallback, _
                                        ByVal oState As Object, _
                                        ByVal sCountry As String, ByVal nSymbolType As EldeLin.enuSymbolType, _
                                        ByVal bData As Boolean, ByVal dProgressFraction As Double, _
                                        ByVal dUpdateDate As Date) As IAsyncResult
        ' This delegate lets AbortUpdateHistory close the form on the form's own thread.
        ' EndUpdateHistory sets it back to Nothing.
        mdelAbortCloseForm = New CBatchDownload.DelegateAbortCloseForm(AddressOf AbortCloseForm)
        ' Re-initializing the form routes its Cancel button to AbortUpdateHistory for the duration
        ' of this type's update.
        moFrm.Initialize(TL(IIf(bData, "OmniData Update", "Subscriptions Update.")), New frmBatchDownload.DelegateCancel(AddressOf AbortUpdateHistory))
        If bData Then
            moFrm.SetStatusMessageMinor(TL("%1: Updating History Data...", SymbolTypeDisplayName(nSymbolType)))
        Else
            moFrm.SetStatusMessageMinor(TL("%1: Updating Subscriptions...", SymbolTypeDisplayName(nSymbolType)))
        End If

        ' The worker reads its parameters from moUpdateHistState. That is why the field is
        ' assigned before the thread is handed to CThreadPool.
        moUpdateHistState = New CBatchDownload.CASyncStateHistUpdate(oState, oCallback, nSymbolType, bData, dProgressFraction, dUpdateDate)
        moUpdateHistThread = New CThread("", "UpdateHistoryDatabase", AddressOf UpdateHistoryDatabaseThread, True)
        CThreadPool.AddThread(moUpdateHistThread)
        Return moUpdateHistState
    End Function

    ' Getting all the status back from the thread
    Private Sub EndUpdateHistory(ByVal oAsyncResult As IAsyncResult, _
                                 ByVal sCountry As String, ByVal nSymbolType As EldeLin.enuSymbolType)
        ' Converts the IAsyncResult back to the concrete state type so its Exception can be read.
        Dim state As CASyncStateHistUpdate = oAsyncResult
        Dim bComplete As Boolean

        Try
            TraceVerbose("Entering EndUpdateHistory...")
            ' Polls the wait handle every 10 ms and pumps window messages between polls. This
            ' keeps the form painting and lets its Cancel button reach AbortUpdateHistory while
            ' this thread waits.
            Do Until bComplete
                System.Windows.Forms.Application.DoEvents()
                bComplete = oAsyncResult.AsyncWaitHandle.WaitOne(10, False)
            Loop
            TraceVerbose("EndUpdateHistory: exiting the waiting loop with complete={0}", bComplete)

            ' The worker's exception is rethrown here, on the calling thread. A CNSException is
            ' rewrapped as a CNSException so the caller's CNSException branch still handles it.
            If Not state.Exception Is Nothing Then
                TraceVerbose("EndUpdateHistory: State has an exception: {0}", state.Exception.ToString)
                If TypeOf state.Exception Is CNSException Then
                    Throw New CNSException(state.Exception.Message, state.Exception)
                Else
                    Throw New Exception(state.Exception.Message, state.Exception)
                End If
            End If

        Finally
            ' Runs even when the worker failed. The symbols database is compacted if NeedToCompact
            ' reports that it is needed.
            Dim db As CClientDatabase = goDBCD.GetSymbolsDatabase(sCountry, nSymbolType)
            If NeedToCompact(db.Settings, db.DBPath, 2) Then
                'Force compact of symbols DB if needed.
                CompactSymbolsDatabase(sCountry, nSymbolType)
            End If

            ' mbSymbolsDBUpdated collects changes from UpdateSymbolList, RenameSymbols and
            ' ProcessSQLCommands.
            If mbSymbolsDBUpdated Then
                TraceVerbose("RefreshSymbolInfo")
                goDBCD.RefreshSymbolInfo(sCountry, nSymbolType)
            End If
            mdelAbortCloseForm = Nothing
            state.Dispose()
            Dim oThread As CThread = moUpdateHistThread
            ' After a cancel, AbortUpdateHistory stops and clears the thread itself. On success
            ' the worker has already set the field to Nothing, so this branch runs only when a
            ' thread object is still held and the update was not cancelled.
            If Not ProcessIsCancelled() AndAlso Not oThread Is Nothing Then
                TraceVerbose("EndUpdateHistory: Stopping moUpdateHistThread...")
                oThread.StopThread()
                TraceVerbose("EndUpdateHistory: moUpdateHistThread stopped successfully.")
                moUpdateHistThread = Nothing
            End If
            moUpdateHistState = Nothing
        End Try
    End Sub
#End Region

#Region "AbortUpdateHistory called when cancelling the form"
    ''' <include file='XMLDoc.src' path='docs/doc[@for="CBatchDownload.AbortUpdateHistory"]/*' />
    Public Sub AbortUpdateHistory(ByVal bFormClosed As Boolean)
        ' sErrors is filled by FilterNativeException for the log entry.
        Dim sErrors As String = String.Empty
        Try
            ' Sets the user-abort flag before the worker is cancelled.
            mbUserAbort = True
            If Not moUpdateHistThread Is Nothing Then
                moUpdateHistThread.Cancel()
                Dim dStart As Date, dNow As Date
                dStart = Now()
                ' The wait pumps messages for at most 60 seconds. The field is checked again on
                ' each pass because the worker clears it when it finishes.
                While Not moUpdateHistThread Is Nothing AndAlso moUpdateHistThread.Thread.IsAlive
                    dNow = Now()
                    If dNow.Subtract(dStart) > TimeSpan.FromSeconds(60) Then
                        Log("AbortUpdateHistory: Timeout")
                        Exit While
                    End If
                    System.Windows.Forms.Application.DoEvents()
                End While
                ' A thread still alive after the timeout is stopped forcibly.
                If Not moUpdateHistThread Is Nothing AndAlso moUpdateHistThread.Thread.IsAlive Then Call moUpdateHistThread.StopThread()
                moUpdateHistThread = Nothing
            End If
            ' When the form itself is closing, it is not closed again. Otherwise the close is
            ' marshalled onto the form's thread when called from another thread.
            If Not moFrm Is Nothing And Not bFormClosed Then
                If moFrm.InvokeRequired Then
                    moFrm.Invoke(mdelAbortCloseForm)
                Else
                    mdelAbortCloseForm.Invoke()
                End If
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sErrors)
            ' Reached only when FilterNativeException accepts the exception. Other exceptions
            ' propagate to the caller.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + _
                "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sErrors)
        End Try
    End Sub

    ''' <summary>
    ''' Checks moFrm first, so a second call after the form is gone does nothing.
    ''' </summary>
    Public Sub AbortCloseForm()
        Dim sErrors As String = String.Empty
        Try
            If Not moFrm Is Nothing Then
                ' Reports the cancel before the form is terminated.
                HistUpdateStatusNotify(enuHistoryUpdateStatus.enuCancelled, TL("User initiated cancel"))
                moFrm.Terminate()
                moFrm = Nothing
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sErrors)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + _
                "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sErrors)
        End Try
    End Sub

#End Region

#Region "UpdateHistoryDatabaseThread"

    ' Empty callback
    Private Sub CallBackUpdateHistory(ByVal oAsyncResult As System.IAsyncResult)
        ' Runs on the worker thread through InvokeCallback, only after a successful run. It sets
        ' the final minor status for data or subscriptions.
        Dim state As CASyncStateHistUpdate = oAsyncResult
        moFrm.SetStatusMessageMinor(TL(IIf(state.Data, "%1: Update History Database Completed.", "%1: Update Subscriptions Completed."), SymbolTypeDisplayName(state.SymbolType)))
    End Sub

    ' Working thread. Runs in its own thread
    Private Sub UpdateHistoryDatabaseThread()
        TraceVerbose("Entering UpdateHistoryThread...")
        ' The worker always uses the "US" symbols database. BeginThreadUpdate here is paired with
        ' EndThreadUpdate in the Finally block.
        Dim dbSymbols As CClientDatabase = goDBCD.GetSymbolsDatabase("US", moUpdateHistState.SymbolType)
        dbSymbols.BeginThreadUpdate()

        Dim bMustCompactHistory As Boolean
        Dim rnRenames() As TypeRenameRec
        Dim nNumRenames As Integer
        Dim bDatabaseCompacted As Boolean
        Dim bCacheReloaded As Boolean
        Try
            ' The result flags are instance fields shared across symbol types, so they are reset
            ' at the start of each run.
            mbListsUpdated = False
            mbFieldsUpdated = False
            mbFundamentalsUpdated = False
            mcolFieldsUpdated.Clear()

            If mbGuessUpdate Then
                TraceVerbose("Guess update...")
                'If update is too old we need to compress the History database
                If mbForceUpdate Then
                    bMustCompactHistory = True
                Else
                    ' Maintenance mode passes a margin of 0. Otherwise NUM_QUOTE_FILES_MARGIN is
                    ' passed.
                    bMustCompactHistory = MustCompactHistory("US", moUpdateHistState.SymbolType, _
                                                             IIf(mbMaintenance, 0, NUM_QUOTE_FILES_MARGIN))
                End If
            End If

            ' Find the places that add the percentage to the string
            TraceVerbose("SetPercentageStatusValues")
            ' Called before any step reads madProcessPercent. Its three arguments are the same
            ' conditions that decide which steps run below.
            SetPercentageStatusValues(gbOmniScanEntitled, mbMaintenance, bMustCompactHistory)

            'Get updated Symbol lists
            TraceVerbose("UpdateSymbolList")
            ' Renames collected here are applied only later, in RenameSymbols, after the history
            ' updates.
            mbSymbolsDBUpdated = UpdateSymbolList(moUpdateHistState.SymbolType, moUpdateHistState.UpdateDate, _
                                                  moUpdateHistState.ProgressFraction * madProcessPercent(mnCurProcess), _
                                                  rnRenames, nNumRenames)
            mnCurProcess += 1

            'Create a cache file for the new data...
            If gbOmniScanEntitled Then
                TraceVerbose("CreateCacheFile")
                CreateCacheFile("US", moUpdateHistState.SymbolType)
            End If

            'Next get Fundamentals data
            If Not mbMaintenance AndAlso msDebugSymbol.Length = 0 Then
                CheckHistUpdateCanceled()
                TraceVerbose("UpdateFundamentalCriteriaInfo")
                mbFieldsUpdated = UpdateFundamentalCriteriaInfo(moUpdateHistState.SymbolType, 0)

                CheckHistUpdateCanceled()
                TraceVerbose("UpdateIndustryGroupInfo")
                UpdateIndustryGroupInfo(moUpdateHistState.SymbolType, 0)

                CheckHistUpdateCanceled()
                TraceVerbose("UpdateFoldersInfo")
                UpdateFoldersInfo(moUpdateHistState.SymbolType, 0)

                CheckHistUpdateCanceled()
                TraceVerbose("UpdateListsInfo")
                mbListsUpdated = UpdateListsInfo(moUpdateHistState.SymbolType, 0)

                If gbOmniScanEntitled Then
                    CheckHistUpdateCanceled()
                    TraceVerbose("UpdateFundamentalInfo")
                    mbFundamentalsUpdated = UpdateFundamentalInfo(moUpdateHistState.SymbolType, _
                                            moUpdateHistState.ProgressFraction * madProcessPercent(mnCurProcess))

                    ' The progress index advances here and again at the line below. With
                    ' entitlement outside maintenance, UpdateSymbolList uses slot 0, the two
                    ' fundamentals steps use slots 1 and 2, and subscriptions start at slot 3.
                    ' Otherwise subscriptions start at slot 2.
                    mnCurProcess += 1
                    TraceVerbose("UpdateFundamentalHistory")
                    mbFundamentalsUpdated = mbFundamentalsUpdated Or _
                                            UpdateFundamentalHistory(moUpdateHistState.SymbolType, _
                                            moUpdateHistState.ProgressFraction * madProcessPercent(mnCurProcess))
                End If
            End If

            mnCurProcess += 1


            CheckHistUpdateCanceled()
            TraceVerbose("UpdateSubscriptionsData")
            ' The two subscription passes differ only in the first argument. Both add to
            ' mcolFieldsUpdated, and their results are ORed together.
            mbSubscriptionsUpdated = UpdateSubscriptionsData(False, moUpdateHistState.SymbolType, _
                                    moUpdateHistState.ProgressFraction * madProcessPercent(mnCurProcess), mcolFieldsUpdated)
            mnCurProcess += 1

            TraceVerbose("UpdateSubscriptionsDataV2")

            mbSubscriptionsUpdated = mbSubscriptionsUpdated Or _
                                        UpdateSubscriptionsData(True, moUpdateHistState.SymbolType, _
                                        moUpdateHistState.ProgressFraction * madProcessPercent(mnCurProcess), mcolFieldsUpdated)
            mnCurProcess += 1

            ' True only when compaction was required at the start and MustCompactHistory with the
            ' normal margin no longer reports it after the steps above.
            bDatabaseCompacted = gbOmniScanEntitled AndAlso bMustCompactHistory AndAlso Not MustCompactHistory("US", moUpdateHistState.SymbolType, NUM_QUOTE_FILES_MARGIN)
            ' The cache is loaded before the history updates are applied when the database was
            ' compacted or cache-correction files exist. bCacheReloaded prevents a second load in
            ' the non-compacting branch.
            If bDatabaseCompacted OrElse goDBUpdates.GetFileInfo(enuFileType.enuCacheCorrections, "US", moUpdateHistState.SymbolType, #1/1/1970#, True, Nothing, 0) Then
                TraceVerbose("SetStatusMessageMinor")
                moFrm.SetStatusMessageMinor(TL("Loading the data files into memory..."))
                TraceVerbose("RefreshCache1")
                RefreshCache(moUpdateHistState.SymbolType, _
                             gbOmniScanEntitled)
                bCacheReloaded = True
            End If

            CheckHistUpdateCanceled()
            TraceVerbose("ApplyHistoryUpdates")
            ApplyHistoryUpdates(moUpdateHistState.SymbolType, _
                                moUpdateHistState.ProgressFraction * madProcessPercent(mnCurProcess))
            mnCurProcess += 1

            ' The cache memory is released before the quotes are saved. The inner Finally forces a
            ' GC and refreshes the cache even if saving fails.
            If bMustCompactHistory Then 'We are compacting the History Database
                If bDatabaseCompacted AndAlso msDebugSymbol.Length = 0 Then
                    TraceVerbose("UpdateCacheFile")
                    UpdateCacheFile("US", moUpdateHistState.SymbolType)
                End If

                'Release the cache database
                TraceVerbose("ReleaseCacheMemory")
                ReleaseCacheMemory("US", moUpdateHistState.SymbolType)

                Try
                    CheckHistUpdateCanceled()
                    TraceVerbose("SaveQuotes")
                    SaveQuotes(moUpdateHistState.SymbolType, _
                               moUpdateHistState.ProgressFraction * madProcessPercent(mnCurProcess))
                    mnCurProcess += 1

                    TraceVerbose("ApplyCorrections")
                    ApplyCorrections(moUpdateHistState.SymbolType, _
                                     moUpdateHistState.ProgressFraction * madProcessPercent(mnCurProcess))
                    mnCurProcess += 1

                    TraceVerbose("CompactSplitFiles (splits)")
                    CompactSplitFiles(moUpdateHistState.SymbolType, False, _
                                     moUpdateHistState.ProgressFraction * madProcessPercent(mnCurProcess))
                    TraceVerbose("CompactSplitFiles (dividends)")
                    ' Need a new progress region
                    CompactSplitFiles(moUpdateHistState.SymbolType, True, _
                                     moUpdateHistState.ProgressFraction * madProcessPercent(mnCurProcess))
                    mnCurProcess += 1

                    'Indicates the data has been compacted...
                    goDBCD.LastHistUpdateDate("US", moUpdateHistState.SymbolType) = goDBCD.LastCompleteDate("US", moUpdateHistState.SymbolType)
                    ForceGC()
                    If gbOmniScanEntitled AndAlso Not bDatabaseCompacted AndAlso msDebugSymbol.Length = 0 Then
                        TraceVerbose("UpdateCacheFileComplete")
                        UpdateCacheFileComplete("US", moUpdateHistState.SymbolType)
                    End If
                Finally
                    TraceVerbose("ForceGC")
                    ForceGC()
                    TraceVerbose("RefreshCache2")
                    RefreshCache(moUpdateHistState.SymbolType, True)
                End Try

                '------------------------------------------------------------------------------------------
                ' If the whole database is being compressed, and it is the de-encrypted version then
                ' the cache file is no longer needed. Delete the section entry that indicates on of these.
                ' upon subsequent app start the cache file will not attempt to be loaded.
                TraceVerbose("GetSymbolsDatabase")
                ' Removes the CacheFile section from the symbols database settings.
                goDBCD.GetSymbolsDatabase("US", moUpdateHistState.SymbolType).Settings.DeleteSection("CacheFile")
            Else
                If Not bCacheReloaded Then
                    TraceVerbose("RefreshCache3")
                    RefreshCache(moUpdateHistState.SymbolType, gbOmniScanEntitled)
                End If
                ' Skips the three progress slots used by the compaction steps, so RenameSymbols
                ' reads the same slot on both paths. For example, after ApplyHistoryUpdates at
                ' slot 5 the index becomes 6 and then 9.
                mnCurProcess += 3
            End If
            ' Do all the renames on all the database
            TraceVerbose("RenameSymbols")
            ' Accumulates with Or, so an earlier symbols-database change is not lost.
            mbSymbolsDBUpdated = mbSymbolsDBUpdated Or _
                                RenameSymbols(moUpdateHistState.SymbolType, _
                                                moUpdateHistState.ProgressFraction * madProcessPercent(mnCurProcess), _
                                                rnRenames, nNumRenames)

            TraceVerbose("DeleteFiles")
            ' For now just delete the old versions of the symbol info.
            goDBUpdates.DeleteFiles("US", moUpdateHistState.SymbolType, enuFileType.enuSymbolInfoV2)

            mnCurProcess += 1

            ' Do all the manual SQL commands at the very end
            TraceVerbose("ProcessSQLCommands")
            ' The SQL commands run last, after the renames and the file deletion.
            mbSymbolsDBUpdated = mbSymbolsDBUpdated Or ProcessSQLCommands("US", moUpdateHistState.SymbolType, _
                                                        moUpdateHistState.ProgressFraction * madProcessPercent(mnCurProcess))
            mnCurProcess += 1

        Catch ex As System.Threading.ThreadAbortException
            ' Set Completion events and callbacks
            Dim oAbortedThread As CThread = moUpdateHistThread
            ' A thread abort is recorded as a user-abort CNSException on both the thread and the
            ' state. Completion is signalled so EndUpdateHistory stops waiting. The callback is
            ' not invoked.
            If Not oAbortedThread Is Nothing Then oAbortedThread.Exception = New CNSException(enuNSError.enuUserAbort)
            moUpdateHistState.Exception = New CNSException(enuNSError.enuUserAbort)
            moUpdateHistState.SignalCompletion()
            TraceVerbose("UpdateHistoryThread thread aborted.")

        Catch ex As Exception
            ' Log exception
            TraceVerbose("UpdateHistoryThread thread error: {0}", ex.ToString)
            ' Stores the exception on the thread and the state, then signals completion. Exit Sub
            ' skips the callback, and the Finally block still ends the thread update.
            CThreadPool.LastErrNumber = Err.Number
            ' Store the exception AND signal completion
            If Not moUpdateHistThread Is Nothing Then moUpdateHistThread.Exception = ex
            If Not moUpdateHistState Is Nothing Then
                moUpdateHistState.Exception = ex
                moUpdateHistState.SignalCompletion()
            End If
            Exit Sub
        Finally
            dbSymbols.EndThreadUpdate()
        End Try
        TraceVerbose("InvokeCallback")
        ' The callback runs before SignalCompletion, so its status message is set before
        ' EndUpdateHistory wakes.
        moUpdateHistState.InvokeCallback()

        ' Set Completion events and callbacks
        TraceVerbose("SignalCompletion")
        moUpdateHistState.SignalCompletion()
        ' Clearing the field lets the Finally block in EndUpdateHistory skip StopThread.
        moUpdateHistThread = Nothing

        TraceVerbose("Exiting UpdateHistoryThread with success")
    End Sub

    Private Sub ReleaseCacheMemory(ByVal sCountry As String, ByVal nSymbolType As EldeLin.enuSymbolType)
        ' goOneHistoryFile is unloaded only under the conditions in which it was initialized. The
        ' cache is then terminated and a GC is forced.
        If gbOmniScanEntitled AndAlso Not goOneHistoryFile Is Nothing AndAlso _
            Not goDBCD.IsDatabaseSetForPartialBatchDownload(sCountry, nSymbolType) Then goOneHistoryFile.Unload()
        TerminateCache(nSymbolType)
        ForceGC()
    End Sub

    Private Sub ProcessCriticalUpdates(ByVal sCountry As String, ByVal nSymbolType As EldeLin.enuSymbolType)
        Dim bUpdateDefinition As Boolean, bFileCommands As Boolean
        Dim atFiles() As TypeFileInfo = Nothing
        Dim nNumFiles As Integer

        ' Database update files are always looked up for "US", while file commands use sCountry.
        goDBUpdates.GetFileInfo(enuFileType.enuDatabaseUpdate, "US", nSymbolType, #1/1/1970#, False, atFiles, nNumFiles)
        ' UpdateDBDefinition is first called with True, and only when update files exist. The
        ' definition update at the end runs only if that call returned True.
        bUpdateDefinition = nNumFiles > 0 AndAlso UpdateDBDefinition(nSymbolType, True)
        bFileCommands = goDBUpdates.GetFileInfo(enuFileType.enuFileCommands, sCountry, nSymbolType, #1/1/1970#, False, Nothing, 0)

        ' When there is neither a definition update nor file commands, the database update files
        ' found are deleted and nothing else runs.
        If Not (bUpdateDefinition Or bFileCommands) Then
            Dim i As Integer
            For i = 0 To nNumFiles - 1
                System.IO.File.Delete(atFiles(i).sFileName)
            Next i
            Exit Sub
        End If

        ' The database is released while file commands and the definition update run, and cancel
        ' is disabled. The Finally block restores cancel and re-acquires the database even on
        ' failure.
        ReleaseDatabase(sCountry, nSymbolType, True, True, False)
        Try
            moFrm.SetCancelable(False)
            If bFileCommands Then ProcessFileCommands(sCountry, nSymbolType)
            If bUpdateDefinition Then UpdateDBDefinition(nSymbolType, False)
        Finally
            moFrm.SetCancelable(True)
            AcquireDatabase(sCountry, nSymbolType, True, True, False)
        End Try
    End Sub

#End Region

End Class
#End If
