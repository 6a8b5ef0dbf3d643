' Runs the batch data or subscription update for every configured US symbol type and removes
' stored history for a single symbol. DownloadBatch copies its input arrays into members that the
' other class methods share, shows a progress form, and takes the update mutex. It then connects
' to the gateway and runs DownloadOmniData for each symbol type, writing the resulting dates and
' subscriptions back through goDBCD. After that it updates local history for each type, and its
' Finally block always releases the mutex and any open connection. The delete methods turn the
' symbol into its vendor form, clear cached and stored history (whole or from a date), and queue a
' history file request so the data can be fetched again.
Option Compare Text
Option Explicit On

Imports EldeLin
Imports EldeLin.modOTError
Imports EldeLin.modLocalize
Imports System
Imports System.Threading
Imports System.IO
Imports System.Collections
Imports System.Collections.Specialized
Imports System.Runtime.InteropServices

Imports ICSharpCode

Imports OSUtility.modUtilityMain
Imports OSUtility.modAppUtils

Partial Public Class CBatchDownload
    Implements IOmniDataBatchDownload

    'This method checks to see if we can update the data now
    Public Function DownloadBatch(ByVal nWndParent As IntPtr, _
                                  ByVal sUserID As String, ByVal sPassWord As String, _
                                  ByRef anSymbolType() As enuSymbolType, ByVal nNumSymbolTypes As Integer, ByVal nNumSymbolTypesInstalled As Integer, _
                                  ByVal adLastCompleteDate() As Date, _
                                  ByVal adLastUpdatedDate() As Date, _
                                  ByVal adFundamentalsDate() As Date, _
                                  ByVal adFundamentalsLastUpdated() As Date, _
                                  ByVal adFundamentalsHistoryLastUpdated() As Date, _
                                  ByVal aoSubscriptions() As CSubscriptionCollection, _
                                  ByRef abSymbolsDBUpdated() As Boolean, _
                                  ByRef abFieldsListUpdated() As Boolean, _
                                  ByVal bUpdateHistory As Boolean, ByVal bSilent As Boolean, _
                                  ByVal bData As Boolean, ByVal bAnalyzeSymbolLists As Boolean, _
                                  ByVal sSubscriptionsToUpdate As String, ByVal bSelectesScansOnly As Boolean, ByVal bMoveToLeftOfFL As Boolean) As Boolean
        ' Both connections are closed in the normal flow. The Finally block closes them again only
        ' while bConnected is still True, which covers an exception thrown after Connect
        ' succeeded.
        Dim oGateway As New CGatewayConn
        Dim oDistribution As New CDistributionConn
        Dim nSymbolType As Integer
        Dim oLoginResult As CGatewayConn.CLoginResult
        Dim bResult As Boolean
        ' Filled by CalculateOverallProgressFractions and indexed by symbol-type position. The
        ' first array feeds DownloadOmniData and the second feeds UpdateHistoryForSymbolType.
        Dim anProgressFraction() As Double
        Dim anSecondsRemainingFraction() As Double
        Dim nConnectionTimeoutSeconds As Integer
        Dim aoInstructionSets() As TypeFileInfo
        Dim nNumInstructionSets As Integer
        Dim oHistoryCache As SortedList
        Dim nCurrExtensionFileIndex As Integer ' Represents Extension file we are processing currently
        Dim bVersionSupported As Boolean
        Dim oUpdateMutex As Mutex
        Dim bUpdateInProgress As Boolean
        ' Holds the exception from the last symbol type whose download failed. It is rethrown only
        ' if no type downloaded without one.
        Dim oUpdateException As Exception = Nothing
        Dim abSubscriptionsDownloadedSymbols() As StringCollection
        Dim oUpdateHistoryException As Exception = Nothing
        Dim dEarningsStart As Date
        Dim bConnected As Boolean

        ' Becomes True as soon as any symbol type's DownloadOmniData call leaves
        ' oUpdateHistoryException as Nothing. This suppresses the rethrow of oUpdateException.
        Dim bGatewaySupplyingHistory As Boolean
        ' The status file types whose newest instruction set is backed up before each type's
        ' download and checked afterwards. The three arrays below are parallel to this one, so
        ' index 0 is always the quote file, 1 corrections, 2 splits and 3 dividends.
        Dim enuStatusFileTypes() As enuFileType = {enuFileType.enuQuote, enuFileType.enuCorrections, enuFileType.enuSplits, enuFileType.enuDividends}
        Dim abDataGatewayDistData(enuStatusFileTypes.Length - 1) As Boolean
        Dim asStatusFilePath(enuStatusFileTypes.Length - 1) As String
        Dim aoStatusFile(enuStatusFileTypes.Length - 1) As TypeFileInfo

        Log("DownloadBatch: Beginning Download")

        ' This parses as (GlobalCountry() = "US") = False, so it runs for any non-US country. The
        ' output arrays are resized so the caller still gets one False entry per symbol type.
        If GlobalCountry() = "US" = False Then
            ReDim abSymbolsDBUpdated(nNumSymbolTypes - 1)
            ReDim abFieldsListUpdated(nNumSymbolTypes - 1)

            Log("DownloadBatch1: Batch update disabled, non-US data.")

            DownloadBatch = False
            Exit Function
        End If

        CThreadPool.LastErrNumber = CThreadPool.enuThreadError.enuErrSuccess

        ' Cleared before the run so an abort flag left from an earlier call does not stop this
        ' one.
        mbUserAbort = False

        ' Only the user id is checked here. The wording of the message depends on
        ' goGlobals.BatchDownload, and an empty password is not caught here.
        If sUserID Is Nothing OrElse sUserID.Trim.Length = 0 Then
            If goGlobals.BatchDownload Then
                MsgBox(TL("OmniData user id and/or password not set. Please set the OmniData user id and password properly into your data settings, and try again."), MsgBoxStyle.Exclamation, TL("OmniData Settings Error"))
            Else
                MsgBox(TL("Dalriza id and/or password not set. Please set the Dalriza id and password properly into your registration settings, and try again."), MsgBoxStyle.Exclamation, TL("Dalriza User Settings Error"))
            End If

            DownloadBatch = False
            Exit Function
        End If

        ' Arrays are reference types, so these members share the caller's arrays. Marking an entry
        ' of manSymbolType invalid later also changes the caller's anSymbolType, which is why the
        ' loops that read anSymbolType see the same values.
        manSymbolType = anSymbolType
        madLastCompleteDate = adLastCompleteDate
        madLastUpdatedDate = adLastUpdatedDate
        madFundamentalsDate = adFundamentalsDate
        madFundamentalsLastUpdated = adFundamentalsLastUpdated
        madFundamentalsHistoryLastUpdated = adFundamentalsHistoryLastUpdated
        maoSubscriptions = aoSubscriptions

        Me.mnNumSymbolTypes = nNumSymbolTypes
        Me.mnNumSymbolTypesInstalled = nNumSymbolTypesInstalled

        'Default timeout when connecting to gateway server
        nConnectionTimeoutSeconds = 120

        ' A form left over from an earlier call is disposed before a new one is built.
        If moFrm IsNot Nothing Then
            moFrm.Dispose()
            moFrm = Nothing
        End If

        ' The form is created even in silent mode, because the progress and status calls always go
        ' through moFrm.
        moFrm = New frmBatchDownload
        mbSilent = bSilent
        moFrm.Silent = bSilent

        moFrm.SetCancelable(True)
        moFrm.SetCancelVisible(True)

        If bSilent = False Then
            TraceInfo("Initializing the status message form...")

            ' The form is parented to the caller's window and then centred over it. The title and
            ' cancel delegate are set before the form is shown.
            SetParent(moFrm.Handle, nWndParent)
            moFrm.Initialize(TL(IIf(bData = True, "OmniData Update", "Subscriptions Update")), New frmBatchDownload.DelegateCancel(AddressOf AbortDownloadDalriza))
            CenterWindow(moFrm.Handle, nWndParent, True)
            If bMoveToLeftOfFL Then
                MoveToLeftOfFL(gnFLAppWindow, moFrm.Handle)
            End If

            moFrm.Show()
            moFrm.Refresh()

            TraceInfo("Initialize the status message form complete.")

            moFrm.SetStatusMessage(TL(IIf(bData = True, "Updating OmniData...", "Updating Subscriptions...")))
        End If

        ' Returns early when the mutex check fails or another update is already running. The form
        ' is terminated only in the second case.
        If CheckConcurrentUpdate(oUpdateMutex, bUpdateInProgress) = False Or bUpdateInProgress = True Then
            If moFrm IsNot Nothing And bUpdateInProgress = True Then
                moFrm.Terminate()
                moFrm = Nothing
            End If

            DownloadBatch = False
            Exit Function
        End If

        ' Try without Catch: exceptions reach the caller, and the Finally still releases the mutex
        ' and closes open connections.
        Try

            If bData = True Then

                ' Check to see if any database is set for the update trough CAS only
                Dim bOneDBIsSetForCASOnly As Boolean = False

                ' One slot per symbol type. Only types set for partial (CAS) download have their
                ' slot filled by AddSymbolHistoryRequestsforProfile, and only those slots are read
                ' after the download.
                ReDim abSubscriptionsDownloadedSymbols(Me.mnNumSymbolTypes - 1)

                ' Sorts each type into one of three cases. A partial-download type keeps its entry
                ' and queues history requests. A type whose database is not installed is marked
                ' invalid so every later loop skips it. An installed type is kept. Despite its
                ' name, bOneDBIsSetForCASOnly ends True whenever any type survives.
                For nSymbolType = 0 To Me.mnNumSymbolTypes - 1
                    If manSymbolType(nSymbolType) <> enuSymbolType.enuSymbolTypeInvalid Then
                        If goDBCD.IsDatabaseSetForPartialBatchDownload("US", manSymbolType(nSymbolType)) Then
                            bOneDBIsSetForCASOnly = True
                            AddSymbolHistoryRequestsforProfile("US", manSymbolType(nSymbolType), abSubscriptionsDownloadedSymbols(nSymbolType))
                        ElseIf goDBCD.IsDatabaseInstalled("US", manSymbolType(nSymbolType), True) = False Then
                            manSymbolType(nSymbolType) = enuSymbolType.enuSymbolTypeInvalid
                        Else
                            bOneDBIsSetForCASOnly = True
                        End If
                    End If
                Next

                ' If no database is present will exit the process now
                If Not bOneDBIsSetForCASOnly Then
                    TraceInfo("OmniData is not installed.")
                    If bSilent = False AndAlso Not moFrm Is Nothing Then
                        ' The auto-close timer lets the error form close without user action.
                        moFrm.EnableAutoCloseTimer(True)
                        Call DownloadStatusNotify(enuDownloadStatus.enuError, _
                                                  TL("OmniData is not installed or installation is corrupted."))
                    End If

                    DownloadBatch = False
                    Exit Function
                End If
            End If

            DownloadStatusNotify(enuDownloadStatus.enuMessage, TL("Connecting to the gateway server..."))
            ' bConnected is set only after Connect returns. If the connection fails, the Finally
            ' does not try to disconnect.
            oGateway.Connect(enuDataMode.enuEODBatch, sUserID, sPassWord, TimeSpan.FromSeconds(nConnectionTimeoutSeconds), True, oLoginResult)
            bConnected = True

            'Set the status message notification procedures in the shared prilaVik library for database update
            goDBCD.InitializeStatus(AddressOf OnFileStatus, AddressOf OnFileProgress, AddressOf ProcessIsCancelled)

            ' The admin message is copied into globals, shown, and then marked as displayed on the
            ' login result.
            If oLoginResult.MustDisplayMsg Then
                TraceInfo("Displaying admin message to the user...")

                gsAdminMessageTitle = oLoginResult.sAdminMsgTitle
                gsAdminMessageText = oLoginResult.sAdminMsgText
                gnAdminMessageId = oLoginResult.nMessageId

                With New frmAdminMessage
                    .DisplayMessage(gsAdminMessageTitle, gsAdminMessageText)
                    .Dispose()
                End With

                oLoginResult.SetMessageDisplayed()

                TraceInfo("Display admin message complete.")
            End If

            ' OmniScan entitlement requires both the local install flag and the gateway's LanraFen
            ' entitlement for US stocks.
            gbOmniScanEntitled = gbOmniScanInstalled AndAlso oLoginResult.IsEntitledForLanraFen("US", enuSymbolType.enuSymbolTypeStock)

            mbGuessUpdate = CalculateOverallProgressFractions(anProgressFraction, anSecondsRemainingFraction)

            ' In subscription mode the earnings calendar is downloaded once, before any symbol
            ' type is processed.
            If bData = False Then
                DownloadEarningsCalendar(False, "")
            End If

            ' When msDebugSymbol is set, the whole per-type download and the distribution
            ' disconnect are skipped, and control goes straight to the gateway disconnect.
            If msDebugSymbol.Length = 0 Then
                For nSymbolType = 0 To Me.mnNumSymbolTypes - 1
                    Log("DownloadBatch: Start Symbol Type " & anSymbolType(nSymbolType))

                    ' Option types are skipped entirely when the user has turned off options
                    ' modeling data.
                    If anSymbolType(nSymbolType) = enuSymbolType.enuSymbolTypeOption OrElse anSymbolType(nSymbolType) = enuSymbolType.enuSymbolTypeOption Then
                        If Not goGlobals.DownloadOptionsModelingData Then
                            Log("DownloadBatch: Options modeling data download skipped, user option.")
                            Continue For
                        End If
                    End If

                    ' Types marked invalid are skipped but are still logged as completed.
                    If manSymbolType(nSymbolType) <> enuSymbolType.enuSymbolTypeInvalid Then
                        If bData = True Then
                            ' Backs up each status file before the download. The query from
                            ' Date.MinValue returns all instruction sets, and the last one
                            ' returned is copied to "<name>.bak". Any existing .bak is deleted
                            ' first because File.Copy without overwrite throws when the target
                            ' exists.
                            For nCurrExtensionFileIndex = 0 To enuStatusFileTypes.Length - 1
                                goDBUpdates.GetFileInfo(enuStatusFileTypes(nCurrExtensionFileIndex), "US", manSymbolType(nSymbolType), Date.MinValue, False, aoInstructionSets, nNumInstructionSets)

                                abDataGatewayDistData(nCurrExtensionFileIndex) = (nNumInstructionSets > 0)

                                If abDataGatewayDistData(nCurrExtensionFileIndex) Then
                                    aoStatusFile(nCurrExtensionFileIndex) = aoInstructionSets(nNumInstructionSets - 1)
                                    asStatusFilePath(nCurrExtensionFileIndex) = aoStatusFile(nCurrExtensionFileIndex).sFileName & ".bak"

                                    If System.IO.File.Exists(asStatusFilePath(nCurrExtensionFileIndex)) Then
                                        System.IO.File.Delete(asStatusFilePath(nCurrExtensionFileIndex))
                                    End If

                                    System.IO.File.Copy(aoInstructionSets(nNumInstructionSets - 1).sFileName, asStatusFilePath(nCurrExtensionFileIndex))
                                End If
                            Next
                        End If

                        ' Earnings start defaults to Date.MinValue. It becomes 1990-01-01 only
                        ' when the database has just been switched to partial batch download.
                        dEarningsStart = Date.MinValue

                        If goDBCD.JustSetForPartialBatchDownload("US", manSymbolType(nSymbolType)) Then
                            dEarningsStart = New Date(1990, 1, 1)
                        End If

                        ' The results are combined with Or, so bResult ends True if any type's
                        ' download returned True. It starts False.
                        bResult = bResult Or DownloadOmniData(nSymbolType, sUserID, oLoginResult, oGateway, oDistribution, nConnectionTimeoutSeconds, anProgressFraction(nSymbolType), dEarningsStart, bData, sSubscriptionsToUpdate, oUpdateHistoryException)

                        If Not oUpdateHistoryException Is Nothing Then
                            oUpdateException = oUpdateHistoryException
                        Else
                            bGatewaySupplyingHistory = True
                        End If

                        ' In data mode the complete and updated dates held in the member arrays
                        ' are written back. For stocks, gdStocksLastCompleteDate also receives the
                        ' complete date with its time part removed.
                        If bData = True Then
                            goDBCD.LastCompleteDate("US", manSymbolType(nSymbolType)) = madLastCompleteDate(nSymbolType)
                            If manSymbolType(nSymbolType) = enuSymbolType.enuSymbolTypeStock Then
                                gdStocksLastCompleteDate = madLastCompleteDate(nSymbolType).Date
                            End If
                            goDBCD.LastUpdatedDate("US", manSymbolType(nSymbolType)) = madLastUpdatedDate(nSymbolType)
                        Else
                            ' In subscription mode the fundamentals dates are stored only when the
                            ' matching user options allow it. The current dates also require
                            ' OmniScan entitlement.
                            If gbOmniScanEntitled AndAlso goGlobals.DownloadCurrentFundamentals Then
                                goDBCD.FundamentalsDate("US", manSymbolType(nSymbolType)) = madFundamentalsDate(nSymbolType)
                                goDBCD.FundamentalsLastUpdated("US", manSymbolType(nSymbolType)) = madFundamentalsLastUpdated(nSymbolType)
                                goDBCD.LastOmniScanEntitledDate("US", manSymbolType(nSymbolType)) = madLastUpdatedDate(nSymbolType)
                            End If

                            If goGlobals.DownloadHistoricalFundamentals Then
                                goDBCD.FundamentalsHistoryLastUpdated("US", manSymbolType(nSymbolType)) = madFundamentalsHistoryLastUpdated(nSymbolType)
                            End If
                        End If

                        ' Subscriptions are always saved in data mode, but in subscription mode
                        ' only when premium subscriptions are enabled. Each save goes into that
                        ' type's symbols database settings.
                        If bData OrElse goGlobals.DownloadPremiumSubscriptions Then
                            goDBCD.SubscriptionsLastUpdated("US", manSymbolType(nSymbolType), bData) = madLastUpdatedDate(nSymbolType)
                            goDBCD.SubscriptionsLastUpdatedLocalTime("US", manSymbolType(nSymbolType)) = Now
                            maoSubscriptions(nSymbolType).Save(goDBCD.GetSymbolsDatabase("US", manSymbolType(nSymbolType)).Settings, bData)
                        End If

                        ' Checks each backed-up status file after the download. The query starts
                        ' one minute before the backup's file date so that date falls inside the
                        ' window. For a backup dated D at 00:00, the query starts at D minus 1
                        ' minute.
                        If bData = True Then
                            For nCurrExtensionFileIndex = 0 To enuStatusFileTypes.Length - 1
                                If abDataGatewayDistData(nCurrExtensionFileIndex) Then
                                    goDBUpdates.GetFileInfo(enuStatusFileTypes(nCurrExtensionFileIndex), "US", manSymbolType(nSymbolType), aoStatusFile(nCurrExtensionFileIndex).dFileDate.AddMinutes(-1), False, aoInstructionSets, nNumInstructionSets)

                                    ' Acts only when the newest entry has the same file date as
                                    ' the backup but a different last-updated stamp. In that case
                                    ' the file is loaded into oHistoryCache, the on-disk file is
                                    ' replaced by the .bak copy, and UpdateData is applied with
                                    ' that cache.
                                    If nNumInstructionSets > 0 AndAlso Date.Compare(aoInstructionSets(nNumInstructionSets - 1).dFileDate, aoStatusFile(nCurrExtensionFileIndex).dFileDate) = 0 AndAlso Date.Compare(aoInstructionSets(nNumInstructionSets - 1).dLastUpdated, aoStatusFile(nCurrExtensionFileIndex).dLastUpdated) <> 0 Then
                                        If goDBUpdates.LoadData(enuStatusFileTypes(nCurrExtensionFileIndex), "US", manSymbolType(nSymbolType), aoStatusFile(nCurrExtensionFileIndex).dFileDate, False, bVersionSupported, oHistoryCache) Then
                                            System.IO.File.Delete(aoInstructionSets(nNumInstructionSets - 1).sFileName)
                                            RenameFile(asStatusFilePath(nCurrExtensionFileIndex), aoInstructionSets(nNumInstructionSets - 1).sFileName, 3)
                                            goDBUpdates.UpdateData(enuStatusFileTypes(nCurrExtensionFileIndex), "US", manSymbolType(nSymbolType), aoStatusFile(nCurrExtensionFileIndex).dFileDate, aoStatusFile(nCurrExtensionFileIndex).bArchive, bVersionSupported, oHistoryCache)
                                        Else
                                            ' In every other outcome the .bak copy is removed, so
                                            ' no backup outlives this type's pass.
                                            System.IO.File.Delete(asStatusFilePath(nCurrExtensionFileIndex))
                                        End If
                                    Else
                                        System.IO.File.Delete(asStatusFilePath(nCurrExtensionFileIndex))
                                    End If
                                End If
                            Next
                        End If
                    End If

                    Log("DownloadBatch: Completed Symbol Type " & anSymbolType(nSymbolType))
                Next

                ' The distribution server is disconnected here only in the non-debug path,
                ' matching the same condition in the Finally block.
                TraceInfo("Disconnecting from the distribution server...")
                oDistribution.Disconnect(True)
                TraceInfo("Disconnect from the distribution server completed.")
            End If

            TraceInfo("Disconnecting from the gateway server...")
            ' Clearing bConnected keeps the Finally block from disconnecting a second time.
            oGateway.Disconnect()
            bConnected = False
            TraceInfo("Disconnect from the gateway server completed.")


            ' The download failure surfaces only if no type succeeded. A not-entitled error keeps
            ' the CNSException type so callers can tell it apart from other failures.
            If bGatewaySupplyingHistory = False AndAlso oUpdateException IsNot Nothing Then
                If CNSException.IsNSException(oUpdateException, enuNSError.enuNotEntitled) Then
                    Throw New CNSException(enuNSError.enuNotEntitled, TL("Download failed: ") & oUpdateException.Message)
                Else
                    Throw New ApplicationException(TL("Download failed: ") & oUpdateException.Message)
                End If
            End If

            ' For partial-download databases, every symbol collected before the download is
            ' recorded as downloaded, using the current time for both timestamps.
            If bData = True Then
                ' Check the symbols downloaded oon CAS only and set list
                For nSymbolType = 0 To Me.mnNumSymbolTypes - 1
                    If manSymbolType(nSymbolType) <> enuSymbolType.enuSymbolTypeInvalid AndAlso goDBCD.IsDatabaseSetForPartialBatchDownload("US", manSymbolType(nSymbolType)) Then
                        Dim oClientDBUS As CClientDatabase = goDBCD.GetSymbolsDatabase("US", manSymbolType(nSymbolType))
                        If Not oClientDBUS Is Nothing Then
                            ' Add the symbols to the local database on CAS only mode
                            For Each sSymbol As String In abSubscriptionsDownloadedSymbols(nSymbolType)
                                oClientDBUS.AddDownloadedSymbol(sSymbol, Now, Now)
                            Next

                        End If
                    End If
                Next
            End If

            ' History update phase. Cancellation is checked before the loop and at the start of
            ' each type. A cancel therefore stops the remaining types but not the one already
            ' running.
            If bUpdateHistory And Not ProcessIsCancelled() Then
                For nSymbolType = 0 To Me.mnNumSymbolTypes - 1

                    If ProcessIsCancelled() Then
                        Exit For
                    End If

                    If anSymbolType(nSymbolType) = enuSymbolType.enuSymbolTypeOption OrElse anSymbolType(nSymbolType) = enuSymbolType.enuSymbolTypeOption Then
                        If Not goGlobals.DownloadOptionsModelingData Then
                            Log("DownloadBatch: Options modeling data update skipped, user option.")
                            Continue For
                        End If
                    End If

                    If manSymbolType(nSymbolType) <> enuSymbolType.enuSymbolTypeInvalid Then
                        ' Stocks with OmniScan entitlement on a full (non-partial) database get
                        ' extra setup. In subscription mode the fundamentals dates are stored,
                        ' then LanraFen is initialized and the history file status callbacks are
                        ' hooked.
                        If manSymbolType(nSymbolType) = enuSymbolType.enuSymbolTypeStock Then
                            If gbOmniScanEntitled AndAlso Not goDBCD.IsDatabaseSetForPartialBatchDownload("US", manSymbolType(nSymbolType)) Then

                                If bData = False Then
                                    If goGlobals.DownloadCurrentFundamentals Then
                                        goDBCD.FundamentalsDate("US", manSymbolType(nSymbolType)) = madFundamentalsDate(nSymbolType)
                                        goDBCD.FundamentalsLastUpdated("US", manSymbolType(nSymbolType)) = madFundamentalsLastUpdated(nSymbolType)
                                    End If

                                    If goGlobals.DownloadHistoricalFundamentals Then
                                        goDBCD.FundamentalsHistoryLastUpdated("US", manSymbolType(nSymbolType)) = madFundamentalsHistoryLastUpdated(nSymbolType)
                                    End If
                                End If

                                TraceInfo("Initializing LanraFen, Forced=False...")
                                InitializeLanraFen(manSymbolType(nSymbolType), True, False, False)
                                TraceInfo("Initialize LanraFen complete.")

                                TraceInfo("Initializing the cache file message status support...")

                                'Set the status message notification procedures in the shared nsStorage library
                                goOneHistoryFile.InitializeStatus(AddressOf OnFileStatus, AddressOf OnFileProgress, AddressOf ProcessIsCancelled, AddressOf EnableCancel)

                                TraceInfo("Initialize the cache file message status support done.")
                            End If

                            ' The Finally unhooks the history file status callbacks under the same
                            ' condition that hooked them, even if UpdateHistoryForSymbolType
                            ' throws. The entitlement flag is stored only after a successful
                            ' update.
                            Try
                                TraceInfo("Updating history for {0}, LanraFen={1}...", manSymbolType(nSymbolType).ToString, gbOmniScanEntitled)
                                UpdateHistoryForSymbolType("US", manSymbolType(nSymbolType), bData, bAnalyzeSymbolLists, bSelectesScansOnly, gbOmniScanEntitled, anSecondsRemainingFraction(nSymbolType), madLastUpdatedDate(nSymbolType))
                                TraceInfo("Update history for {0} complete.", manSymbolType(nSymbolType).ToString)

                                goDBCD.IsEntitledForOmniScan(GetOmniScanProductName, "US", manSymbolType(nSymbolType)) = gbOmniScanEntitled
                            Finally
                                If gbOmniScanEntitled AndAlso Not goDBCD.IsDatabaseSetForPartialBatchDownload("US", manSymbolType(nSymbolType)) Then
                                    goOneHistoryFile.ResetUserStatus()
                                End If
                            End Try
                        Else
                            ' Non-stock types always update history with OmniScan entitlement
                            ' passed as False.
                            TraceInfo("Updating history for {0}, LanraFen={1}...", manSymbolType(nSymbolType).ToString, gbOmniScanEntitled)
                            UpdateHistoryForSymbolType("US", manSymbolType(nSymbolType), bData, bAnalyzeSymbolLists, bSelectesScansOnly, False, anSecondsRemainingFraction(nSymbolType), madLastUpdatedDate(nSymbolType))
                            TraceInfo("Update history for {0} complete.", manSymbolType(nSymbolType).ToString)
                        End If

                        ' Copies the member flags set during this type's history update into the
                        ' caller's arrays. The caller must have sized these arrays to at least
                        ' mnNumSymbolTypes.
                        abSymbolsDBUpdated(nSymbolType) = mbSymbolsDBUpdated
                        abFieldsListUpdated(nSymbolType) = mbFieldsUpdated
                    End If

                Next

            End If

            ' On normal completion both progress bars are set to 100 before the form closes.
            If Not moFrm Is Nothing Then
                moFrm.SetProgressFile(100)
                moFrm.SetProgressOverall(100)
                moFrm.Terminate()
                moFrm = Nothing
            End If

        Finally
            ' Runs on every path out of the Try, including the early exit when no database is
            ' installed and any exception.
            If Not oUpdateMutex Is Nothing Then
                ' Release the Mutex.
                oUpdateMutex.ReleaseMutex()
            End If

            ' Disconnects only when an exception left the connections open, using the same
            ' debug-symbol condition as the normal path for the distribution server.
            If bConnected Then
                bConnected = False
                If msDebugSymbol.Length = 0 Then
                    oDistribution.Disconnect(True)
                End If
                oGateway.Disconnect()
            End If
        End Try

        ' True only if at least one symbol type's DownloadOmniData returned True.
        DownloadBatch = bResult
    End Function

    ''' <summary>
    ''' Removes all stored history for one symbol and queues a request to fetch its history file
    ''' again. It returns True only when every step completes. It returns False when the database is
    ''' missing, or when an exception passes the Catch filter.
    ''' </summary>
    Public Function DeleteSymbolData(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean Implements IOmniDataBatchDownload.DeleteSymbolData

        Dim sContext As String = ""

        ' An exception is caught only when FilterNativeException accepts it; otherwise it
        ' propagates to the caller. sContext starts empty and is appended to the logged stack.
        Try
            If Not mbInitialized Then
                Throw New CNSException(enuNSError.enuNotInitialized, "Batch Download Component Not Initialized.")
            End If

            ' The install check always uses "US", whatever sCountry is passed. The jump to
            ' Finished simply reaches End Function with the result False.
            If goDBCD.IsDatabaseInstalled("US", nSymbolType, False) = False Then
                DeleteSymbolData = False
                GoTo Finished
            End If

            ' The symbol is converted to its vendor form first, so every delete below and the
            ' history file name use that form.
            sSymbol = VendorSymbol(sSymbol, sCountry, sExchange, nSymbolType)
            Dim oSymbol As TypeSymbol = New TypeSymbol(sSymbol, sCountry, sExchange, nSymbolType)
            ' Deletion order: cached data, then goDBUpdates history, then goDBCD history, and
            ' finally the file request tagged "User Delete Data".
            Call DeleteCachedData(oSymbol)
            Call goDBUpdates.DeleteHistory(oSymbol, False, False)

            ' We will create a miss file request for this delete action
            goDBCD.DeleteHistory(oSymbol, True, False)
            goDBCD.AddFileRequest(sCountry, nSymbolType, enuFileType.enuHistory, goDBUpdates.GetHistoryFileName(oSymbol), "User Delete Data")

            DeleteSymbolData = True

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sContext)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sContext, False)
        End Try

Finished:

    End Function

    ''' <summary>
    ''' Removes a symbol's history after a given date, backing the history up before the delete, and
    ''' queues the history file for download again.
    ''' </summary>
    Public Function DeleteSymbolDataByDate(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dDeleteAfterDate As Date) As Boolean Implements IOmniDataBatchDownload.DeleteSymbolDataByDate

        Dim sContext As String = ""

        Try
            ' The range starts one day after dDeleteAfterDate and ends today. If dDeleteAfterDate
            ' is the 10th, the range passed is the 11th through today.
            Dim dEndDate As Date = dDeleteAfterDate.AddDays(1)

            If Not mbInitialized Then
                Throw New CNSException(enuNSError.enuNotInitialized, "Batch Download Component Not Initialized.")
            End If

            If goDBCD.IsDatabaseInstalled("US", nSymbolType, False) = False Then
                DeleteSymbolDataByDate = False
                GoTo Finished
            End If

            sSymbol = VendorSymbol(sSymbol, sCountry, sExchange, nSymbolType)
            Dim oSymbol As TypeSymbol = New TypeSymbol(sSymbol, sCountry, sExchange, nSymbolType)
            Call DeleteCachedData(oSymbol, dEndDate, Date.Today)
            Call goDBUpdates.DeleteHistory(oSymbol, dEndDate, Date.Today)

            ' We will create a file miss for this delete action and will backup the history 
            ' (by deleting from the end date)
            goDBCD.BackupHistory(oSymbol, False)
            goDBCD.DeleteHistory(oSymbol, dEndDate, Date.Today)
            goDBCD.AddFileRequest(sCountry, nSymbolType, enuFileType.enuHistory, goDBUpdates.GetHistoryFileName(oSymbol), "User Delete Data")

            DeleteSymbolDataByDate = True

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sContext)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sContext, False)
        End Try

Finished:

    End Function

    ''' <summary>
    ''' Deletes the most recent nNumBarsToDelete bars of a symbol's history, using the same backup,
    ''' delete and request sequence as the by-date method.
    ''' </summary>
    Public Function DeleteSymbolDataByBars(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nNumBarsToDelete As Integer) As Boolean Implements IOmniDataBatchDownload.DeleteSymbolDataByBars

        Dim sContext As String = ""
        Dim dDeleteAfterDate As Date

        Try
            If Not mbInitialized Then
                Throw New CNSException(enuNSError.enuNotInitialized, "Batch Download Component Not Initialized.")
            End If

            If goDBCD.IsDatabaseInstalled("US", nSymbolType, False) = False Then
                DeleteSymbolDataByBars = False
                GoTo Finished
            End If

            sSymbol = VendorSymbol(sSymbol, sCountry, sExchange, nSymbolType)
            Dim oSymbol As TypeSymbol = New TypeSymbol(sSymbol, sCountry, sExchange, nSymbolType)

            ' The date from GetDateNBarsAgo is passed unchanged as the range start. Unlike the
            ' by-date method, no day is added to it.
            dDeleteAfterDate = GetDateNBarsAgo(oSymbol, nNumBarsToDelete)
            Call DeleteCachedData(oSymbol, dDeleteAfterDate, Date.Today)
            Call goDBUpdates.DeleteHistory(oSymbol, dDeleteAfterDate, Date.Today)

            ' We will create a file miss for this delete action and will backup the history 
            ' (by deleting from today, minus the last number of bars specified
            goDBCD.BackupHistory(oSymbol, False)
            goDBCD.DeleteHistory(oSymbol, dDeleteAfterDate, Date.Today)
            goDBCD.AddFileRequest(sCountry, nSymbolType, enuFileType.enuHistory, goDBUpdates.GetHistoryFileName(oSymbol), "User Delete Data")


            DeleteSymbolDataByBars = True

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sContext)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sContext, False)
        End Try

Finished:
    End Function

    'Returns the LastCompleteDate of an entire symbol list type
    Public Function QuotesLastUpdated(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType) As Date Implements IOmniDataBatchDownload.QuotesLastUpdated

        Dim sContext As String = ""
        Dim dTemp As Date

        Try
            ' OrElse keeps IsDatabaseInstalled from running when goDBCD is Nothing. Both that case
            ' and a missing database return the 1900-01-01 sentinel.
            If goDBCD Is Nothing OrElse goDBCD.IsDatabaseInstalled(sCountry, nSymbolType, True) = False Then
                QuotesLastUpdated = New Date(1900, 1, 1)
                GoTo Finished
            End If

            dTemp = goDBCD.LastUpdatedDate(sCountry, nSymbolType)
            QuotesLastUpdated = dTemp

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sContext)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sContext, False)
        End Try

Finished:

    End Function

End Class
