' Serves OmniData for the batch downloader: it reads the installed symbol databases held by
' goDBCD, exports bar history to MetaStock files, repairs symbols flagged as corrupted in the
' OmniScan cache, and downloads quote files from distribution servers. A download runs from
' DownloadOmniData to BeginDownload, which starts an asynchronous transfer on the distribution
' connection and keeps its sync state in moActiveDownload, and then to EndDownload, which copies
' the transfer's dates, subscriptions and file count into the per-type arrays and clears
' moActiveDownload. CallBackBatchDownload runs when the transfer completes and only reports
' status. Between Begin and End, AbortDownloadDalriza can reach the same transfer through
' moActiveDownload. The public methods share one error pattern: an exception filter over the
' native exception pointers decides which exceptions are caught and logged, and a caught exception
' leaves the function returning its type's default.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Threading
Imports System.Runtime.InteropServices

Imports EldeLin
Imports OSUtility

Partial Public Class CBatchDownload : Implements IOmniDataBatchDownload

#Region " DOWNLOAD OBJECTS AND FUNCTIONS "

    ''' <summary>
    ''' Returns the date on which the subscriptions of one country and symbol type were last
    ''' updated, as goDBCD records it, with bData passed through to pick the subscription set. When
    ''' goDBCD is missing or the database is not installed, the function returns the fixed date
    ''' 1/1/1900, so callers can read that date as "never updated".
    ''' </summary>
    Public Function SubscriptionsLastUpdated(ByVal sCountry As String, ByVal nSymbolType As EldeLin.enuSymbolType, ByVal bData As Boolean) As Date Implements IOmniDataBatchDownload.SubscriptionsLastUpdated

        Dim sProcName As String = String.Empty

        Try

            ' OrElse matters here: goDBCD is dereferenced only when it is not Nothing.
            If (goDBCD Is Nothing) OrElse (Not goDBCD.IsDatabaseInstalled(sCountry, nSymbolType, True)) Then
                SubscriptionsLastUpdated = #1/1/1900#
                Exit Function
            End If

            SubscriptionsLastUpdated = goDBCD.SubscriptionsLastUpdatedDate(sCountry, nSymbolType, bData)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sProcName, False)
        End Try

    End Function

    ''' <summary>
    ''' Builds a subscription collection for one country and symbol type. On the normal paths the
    ''' collection is never Nothing: an uninstalled or missing symbols database gives an empty
    ''' collection, and otherwise Load fills it from the database settings, with bData choosing what
    ''' is read. A logged exception returns Nothing.
    ''' </summary>
    Public Function GetSubscriptions(ByVal sCountry As String, ByVal nSymbolType As EldeLin.enuSymbolType, ByVal bData As Boolean) As CSubscriptionCollection

        Dim sProcName As String = String.Empty

        Try

            Dim colSubscriptions As New CSubscriptionCollection

            If (goDBCD Is Nothing) OrElse (Not goDBCD.IsDatabaseInstalled(sCountry, nSymbolType, True)) Then
                GetSubscriptions = colSubscriptions
                Exit Function
            End If

            Dim oSymbolsDatabase As CClientDatabase = goDBCD.GetSymbolsDatabase(sCountry, nSymbolType)

            If Not oSymbolsDatabase Is Nothing Then
                Call colSubscriptions.Load(oSymbolsDatabase.Settings, bData)
            End If

            GetSubscriptions = colSubscriptions

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sProcName, False)
        End Try

    End Function

    ''' <summary>
    ''' Fills asSymbols and asNames with the Symbol and Name of every Symbols row whose Type equals
    ''' the numeric symbol type, and returns how many rows were read. The arrays grow in blocks and
    ''' are never trimmed, so they are usually longer than the count; only the first N entries,
    ''' where N is the return value, are valid.
    ''' </summary>
    Public Function GetSymbolNames(ByVal sCountry As String, ByVal nSymbolType As EldeLin.enuSymbolType, ByRef asSymbols() As String, ByRef asNames() As String) As Integer

        Dim sProcName As String = String.Empty
        Dim nNumSymbols As Integer

        Try

            ' goDBCD is used below without a Nothing check, so the data globals are initialised
            ' first.
            InitializeDataGlobals(False, False)

            Dim oSymbolsDatabase As CClientDatabase = goDBCD.GetSymbolsDatabase(sCountry, nSymbolType)

            ' With no symbols database, the ByRef arrays are left exactly as the caller passed
            ' them, so the 0 return is the only dependable signal.
            If oSymbolsDatabase Is Nothing Then
                GetSymbolNames = 0
                Exit Function
            End If

            ' ReDim to -1 gives zero-length arrays, so the first row read triggers the growth step
            ' below.
            ReDim asSymbols(-1)
            ReDim asNames(-1)

            ' The type is formatted as its integer value, so the query text gets only the digits
            ' of the enum.
            Dim sSQL As String = String.Format("SELECT [Symbol], [Name] FROM [Symbols] WHERE [Type]={0}", CInt(nSymbolType))

            Dim oReader As System.Data.Common.DbDataReader = oSymbolsDatabase.GetDataReaderEx(sSQL)

            Try
                Dim nSymbolCol As Integer = oReader.GetOrdinal("Symbol")
                Dim nNameCol As Integer = oReader.GetOrdinal("Name")
                While oReader.Read()
                    ' Example of growth: with length 0 and count 0, both arrays become 598 long
                    ' (upper bound 597); when the count reaches 598 they grow to 1196. Both arrays
                    ' grow together so that index i always pairs a symbol with its name.
                    If nNumSymbols >= asSymbols.Length Then
                        ReDim Preserve asSymbols(nNumSymbols + 597)
                        ReDim Preserve asNames(nNumSymbols + 597)
                    End If

                    asSymbols(nNumSymbols) = oReader.GetString(nSymbolCol)
                    asNames(nNumSymbols) = oReader.GetString(nNameCol)
                    nNumSymbols = nNumSymbols + 1
                End While

            Finally
                ' Closing in Finally releases the reader even when GetString throws, for example
                ' on a NULL Name value.
                oReader.Close()
            End Try

            GetSymbolNames = nNumSymbols

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sProcName, False)
        End Try

    End Function

    Public Sub DownloadEarningsCalendar(ByVal bForce As Boolean, ByVal sSymbol As String) Implements IOmniDataBatchDownload.DownloadEarningsCalendar

        Dim sProcName As String = String.Empty

    End Sub

    ''' <summary>
    ''' Writes daily bar history to MetaStock files under sMetaStockPath while a progress form,
    ''' parented to hWndParent, is shown. With bAll, the list is every filtered US symbol of the
    ''' first nNumSymbolTypes types in anSymbolType, and atSymbols is ignored. Otherwise the first
    ''' nNumSymbols entries of atSymbols are converted. Symbols with no loadable history are skipped
    ''' but still count toward progress.
    ''' </summary>
    Public Sub ExportDataToMetastock(ByVal hWndParent As IntPtr, ByVal sMetaStockPath As String, ByVal nProfileMode As EldeLin.enuProfileMode, ByVal anSymbolType() As EldeLin.enuSymbolType, ByVal nNumSymbolTypes As Integer, ByVal bAll As Boolean, ByVal atSymbols() As EldeLin.tSymbol, ByVal nNumSymbols As Integer)

        Dim sProcName As String = String.Empty
        Dim oINSLoadSave As EldeLin.INSLoadSave
        Dim nSymbolTypeIndex As Integer
        Dim nSymbolIndex As Integer

        Try

            ' No form is shown and nothing is exported until the class has been initialised.
            If Not mbInitialized Then
                Exit Sub
            End If

            Dim tSymbol As TypeSymbol
            Dim tSelectedSymbols() As TypeHistoryInfo = Nothing
            Dim nNumSelectedSymbols As Integer
            Dim tFilteredSymbols() As TypeSymbol = Nothing
            Dim nNumFilteredSymbolsTotal As Integer
            Dim tBars() As TypeBar = Nothing
            Dim nNumBars As Integer
            Dim adEvalDates() As Date
            Dim anOpens() As Single
            Dim anHighs() As Single
            Dim anLows() As Single
            Dim anCloses() As Single
            Dim anVolumes() As Single
            Dim anOpenInterests() As Single
            Dim nBaseFileDate As Integer

            Dim frm As frmBatchDownload = New frmBatchDownload
            Dim nSymbolIndex2 As Integer

            Try

                ' The form is reparented and centred on the caller's window before Show, so it
                ' first appears in place.
                Call SetParent(frm.Handle, hWndParent)

                Call frm.Initialize("OmniData Downloader", Nothing)

                Call CenterWindow(frm.Handle, hWndParent, True)

                frm.ProgressFileEnabled = False

                frm.Show()

                If bAll Then

                    frm.SetStatusMessage(TL("Building the symbol list to export..."))

                    ' DoEvents lets the form paint the status text before the list building, which
                    ' may take a while.
                    System.Windows.Forms.Application.DoEvents()

                    For nSymbolTypeIndex = 0 To nNumSymbolTypes - 1
                        ' Each call refills tSelectedSymbols, and its first nNumSelectedSymbols
                        ' entries are appended to tFilteredSymbols with ReDim Preserve. For
                        ' example, 40 symbols of the first type and then 10 of the second fill
                        ' entries 0–39 and then 40–49. A type that returns no symbols leaves the
                        ' array unchanged.
                        Call goDBCD.GetFilteredSymbolList("US", anSymbolType(nSymbolTypeIndex), False, 0, 0, tSelectedSymbols, nNumSelectedSymbols)
                        If nNumSelectedSymbols <> 0 Then
                            ReDim Preserve tFilteredSymbols(0 To nNumFilteredSymbolsTotal + nNumSelectedSymbols - 1)
                            For nSymbolIndex = 0 To nNumSelectedSymbols - 1
                                tFilteredSymbols(nNumFilteredSymbolsTotal + nSymbolIndex) = tSelectedSymbols(nSymbolIndex).tSymbol
                            Next nSymbolIndex
                            nNumFilteredSymbolsTotal = nNumFilteredSymbolsTotal + nNumSelectedSymbols
                        End If
                    Next nSymbolTypeIndex

                Else

                    ' With nNumSymbols = 0 this makes an empty array, and the export loop below
                    ' runs zero times.
                    ReDim tFilteredSymbols(0 To nNumSymbols - 1)
                    For nSymbolIndex = 0 To nNumSymbols - 1
                        tFilteredSymbols(nSymbolIndex).FromOTSymbol(atSymbols(nSymbolIndex))
                    Next nSymbolIndex
                    nNumFilteredSymbolsTotal = nNumSymbols

                End If

                frm.SetStatusMessage(TL("Exporting data into MetaStock format..."))

                For nSymbolIndex2 = 0 To nNumFilteredSymbolsTotal - 1

                    tSymbol = tFilteredSymbols(nSymbolIndex2)
                    ' The largest Date and Integer values are passed as LoadHistory's limits. A
                    ' False return skips the symbol without writing a file.
                    If LoadHistory(tSymbol, Date.MaxValue, Integer.MaxValue, tBars, nNumBars) Then

                        ' The file name comes from CFileDatabase.SymbolToPath and is joined to the
                        ' target folder with a backslash.
                        Dim sFilename As String = sMetaStockPath + "\" + CFileDatabase.SymbolToPath(tSymbol.sSymbol)

                        ' SaveData takes parallel per-field arrays rather than bars, so the bars
                        ' are split first. The data is then written as daily periodicity with
                        ' nNumBars entries.
                        Call ConvertBarsToArrays(tBars, nNumBars, adEvalDates, anOpens, anHighs, anLows, anCloses, anVolumes, anOpenInterests)
                        Call oINSLoadSave.SaveData(tFilteredSymbols(nSymbolIndex2).sSymbol, tFilteredSymbols(nSymbolIndex2).sCountry, tFilteredSymbols(nSymbolIndex2).sExchange, tFilteredSymbols(nSymbolIndex2).nType, tFilteredSymbols(nSymbolIndex2).sName, sFilename, nProfileMode, EldeLin.enuPeriodicity.enuPeriodDaily, 1, False, nNumBars, adEvalDates, anOpens, anHighs, anLows, anCloses, anVolumes, anOpenInterests, nBaseFileDate, #1/1/1900#)

                    End If

                    ' Progress is the share of symbols processed so far; for example, 3 symbols
                    ' give 33, 67 and 100, since the division is done in floating point before
                    ' CInt rounds. The loop only runs when the total is non-zero, so the divisor
                    ' is never zero here.
                    frm.SetProgressOverall(CInt((nSymbolIndex2 + 1) / nNumFilteredSymbolsTotal * 100))

                    System.Windows.Forms.Application.DoEvents()

                Next nSymbolIndex2

            Finally
                ' The form is disposed whether the export finishes or throws.
                Call frm.Dispose()
            End Try

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sProcName, False)
        End Try
    End Sub

    ''' <summary>
    ''' Rewrites each symbol that goDBCD has flagged as corrupted in the OmniScan cache, then clears
    ''' its flag. Returns -1 when OmniScan is not entitled, when the database is set for partial
    ''' batch download, or when it is not installed. Returns 0 when nothing is flagged, and
    ''' otherwise the number of flagged symbols found, even if the run was cancelled part way.
    ''' </summary>
    Public Function FixOmniScanCache(ByVal sCountry As String, ByVal nSymbolType As EldeLin.enuSymbolType) As Integer

        Dim atHistDate() As Date
        Dim atSymbol() As TypeSymbol
        Dim anCorruptedData() As modPrilaVikStorage.enuCorruptedData
        Dim asReason() As String

        Dim sProcName As String = String.Empty

        Try

            If (Not gbOmniScanEntitled) OrElse (goDBCD.IsDatabaseSetForPartialBatchDownload(sCountry, nSymbolType)) Then
                FixOmnisCanCache = -1
                Exit Function
            End If

            If Not goDBCD.IsDatabaseInstalled(sCountry, nSymbolType, True) Then
                Log("FixOmniScanCache: OmniData not installed for {0}:{1}. Exiting now.", sCountry, nSymbolType)
                FixOmnisCanCache = -1
                Exit Function
            End If

            Dim nFiles As Integer = goDBCD.GetSymbolCorruptedRecords(sCountry, nSymbolType, atHistDate, atSymbol, anCorruptedData, asReason)

            If nFiles = 0 Then
                FixOmnisCanCache = 0
                Exit Function
            End If

            Log("Detected OmniScan Cache Corrupted Data ({0} symbols):", nFiles)

            Dim nIndex As Integer
            Dim lStart As Long = Now.Ticks
            ' One writer is opened for the whole batch and closed in Finally, so every
            ' UpdateSymbolData call goes through the same writer.
            Dim oWriter As BinaryWriter = goOneHistoryFile.BeginWrite()

            Try
                For nIndex = 0 To nFiles - 1
                    ' Cancellation is checked before each symbol; symbols already rewritten stay
                    ' rewritten.
                    If ProcessIsCancelled() Then
                        Exit For
                    End If
                    Log("Fixing {0},{1},{2},{3}...", atSymbol(nIndex).ToString(), atHistDate(nIndex), anCorruptedData(nIndex).ToString(), asReason(nIndex))
                    goOneHistoryFile.UpdateSymbolData(atSymbol(nIndex), True, True, True, oWriter)
                    ' A record is deleted only after its update returns. A symbol whose update
                    ' throws, or one the loop never reached, keeps its record and is found again
                    ' by the next call.
                    goDBCD.DeleteSymbolCorruptedRecord(atSymbol(nIndex))
                Next
            Finally
                goOneHistoryFile.EndWrite(oWriter)
            End Try

            ' The timing is logged even when the run was cancelled.
            Call TraceTiming(lStart, "Fixing " & nFiles.ToString() & " corrupted symbols took ")

            If ProcessIsCancelled() Then
                Log("Fixing OmniScan Cache Corrupted Data process aborted.")
            Else
                Log("OmniScan Cache Corrupted Data fixed.")
            End If

            FixOmnisCanCache = nFiles

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sProcName, False)
        End Try

    End Function

#End Region

#Region " DOWNLOAD "

    ''' <summary>
    ''' Downloads OmniData files for the symbol type at nTypeIndex, trying the distribution servers
    ''' from the login result in order until one attempt finishes. Returns True only when a finished
    ''' download reports files (nNumFiles &gt; 0 after EndDownload). Returns False on cancel, on a
    ''' not-entitled error, or when no files came. Other failures on the last server are rethrown,
    ''' and ex keeps the last exception caught even if a later server succeeds.
    ''' </summary>
    Private Function DownloadOmniData(ByVal nTypeIndex As Integer, ByVal sUserId As String, ByVal oLoginRes As CGatewayConn.CLoginResult, ByVal oGateConn As CGatewayConn, ByVal oDistrConn As CDistributionConn, ByVal nTimeOut As Integer, ByVal dProgressFraction As Double, _
        ByVal dDownloadSplitsDate As Date, ByVal bData As Boolean, ByVal sSubscriptionsToUpdate As String, ByRef ex As Exception) As Boolean

        Dim atDateRecorded() As Date = Nothing
        Dim asFilenames() As String = Nothing
        Dim anFileTypes() As modPrilaVikStorage.enuFileType = Nothing
        Dim asReasons() As String = Nothing
        Dim nProgressOverall As Integer
        Dim nProgressFile As Integer

        ex = Nothing
        Dim sSymbolTypeDisplayName As String = modPrilaVikStorage.SymbolTypeDisplayName(manSymbolType(nTypeIndex))
        Dim nNumFiles As Integer
        Dim oSymbolsDatabase As CClientDatabase = goDBCD.GetSymbolsDatabase("US", manSymbolType(nTypeIndex))
        Dim nDistrServerIndex As Integer

        ' The update folders for quotes and fundamentals are created up front so the transfer has
        ' a place to write.
        Dim sQuotePath As String = CFileDatabase.GetQuotesPath(msDataPath & "Updates", "US", manSymbolType(nTypeIndex))

        If Not DirectoryExists(sQuotePath) Then
            MkDir(sQuotePath)
        End If

        Dim sFundamentalsPath As String = CFileDatabase.GetFundamentalsPath(msDataPath & "Updates", "US", manSymbolType(nTypeIndex))

        If Not DirectoryExists(sFundamentalsPath) Then
            MkDir(sFundamentalsPath)
        End If

        Dim bMaintenance As Boolean
        ' The timeout grows by 30 s for each month behind beyond the first. For example, a last
        ' complete date 95 days ago gives CInt(3.17) = 3 months, so a 120 s timeout becomes 180 s.
        ' CInt rounds half to even, so 45 days (1.5) counts as 2 months.
        Dim nBehindByMonths As Integer = CInt(Now.Date.Subtract(madLastCompleteDate(nTypeIndex)).TotalDays / 30)
        If nBehindByMonths > 1 Then
            Log("DownloadOmniData", "Increased the download timeout from " & nTimeOut & " sec to " & (nTimeOut + (nBehindByMonths - 1) * 30) & " sec.")
            nTimeOut += (nBehindByMonths - 1) * 30
        End If

        For nDistrServerIndex = 0 To oLoginRes.asDistrServers.Length - 1
            Try
                If ProcessIsCancelled() Then
                    Exit For
                End If
                ' Progress is saved before each attempt so that a failed server's partial progress
                ' can be rolled back before the next server is tried.
                nProgressOverall = moFrm.ProgressOverall
                nProgressFile = moFrm.ProgressFile
                DownloadStatusNotify(enuDownloadStatus.enuMessage, TL("Connecting to the distribution server..."))
                Call oDistrConn.Connect(oLoginRes.asDistrServers(nDistrServerIndex), oLoginRes.anDistrPorts(nDistrServerIndex), modCommDataFeed.enuDataMode.enuEODBatch, sUserId, System.TimeSpan.FromSeconds(nTimeOut), oLoginRes.anDistrCookies(nDistrServerIndex), True)
                If ProcessIsCancelled() Then
                    Exit For
                End If
                moFrm.SetStatusMessageMinor(TL("Downloading Data for %1...", sSymbolTypeDisplayName))
                Dim lSymbolTickStartTime As Long = Date.Now.Ticks
                ' Pending file requests are read fresh for every attempt and sent along with the
                ' download.
                nNumFiles = goDBCD.GetFileRequests("US", manSymbolType(nTypeIndex), atDateRecorded, asFilenames, anFileTypes, asReasons)
                ' BeginDownload returns the sync state itself, so this cast holds. Storing the
                ' state in moActiveDownload is what lets AbortDownloadDalriza reach the transfer.
                moActiveDownload = DirectCast(BeginDownload("US", manSymbolType(nTypeIndex), oGateConn, oDistrConn, bData, _
                                                            madLastCompleteDate(nTypeIndex), _
                                                            madLastUpdatedDate(nTypeIndex), _
                                                            madFundamentalsDate(nTypeIndex), _
                                                            madFundamentalsLastUpdated(nTypeIndex), _
                                                            madFundamentalsHistoryLastUpdated(nTypeIndex), _
                                                            dDownloadSplitsDate, _
                                                            maoSubscriptions(nTypeIndex), _
                                                            nNumFiles, _
                                                            atDateRecorded, _
                                                            asFilenames, _
                                                            anFileTypes, _
                                                            asReasons, _
                                                            sQuotePath, _
                                                            oSymbolsDatabase.DatabaseVersion.ToString(), _
                                                            oSymbolsDatabase.OmniScanVersion.ToString(), _
                                                            oSymbolsDatabase.LastHistDate, _
                                                            goDBCD.IsDatabaseInstalled("US", manSymbolType(nTypeIndex), True), _
                                                            mbOmniDataFeedCurrent, _
                                                            nTimeOut, _
                                                            goGlobals.DownloadPremiumSubscriptions, _
                                                            goGlobals.DownloadCurrentFundamentals, _
                                                            goGlobals.DownloadHistoricalFundamentals, _
                                                            goGlobals.DownloadOptionsModelingData AndAlso Not oSymbolsDatabase.IsSetForPartialBatchDownload, _
                                                            sSubscriptionsToUpdate, _
                                                            dProgressFraction, _
                                                            AddressOf CallBackBatchDownload, Nothing), CASyncStateDownloadDalriza)
                ' Cancellation is sampled once the transfer has been started. When it is set,
                ' EndDownload copies no results, so the per-type dates, subscriptions and file
                ' count keep their previous values.
                bMaintenance = (ProcessIsCancelled())
                ' EndDownload updates the per-type arrays and nNumFiles through ByRef, and the
                ' return value below reads that nNumFiles.
                Call EndDownload(moActiveDownload, bMaintenance, madLastCompleteDate(nTypeIndex), madLastUpdatedDate(nTypeIndex), madFundamentalsDate(nTypeIndex), madFundamentalsLastUpdated(nTypeIndex), madFundamentalsHistoryLastUpdated(nTypeIndex), maoSubscriptions(nTypeIndex), nNumFiles)
                If bMaintenance Then
                    Exit For
                Else
                    ' File requests are cleared and the partial-download flag reset only after a
                    ' finished, non-cancelled download, so a failed attempt keeps them for the
                    ' next try.
                    Call goDBCD.DeleteFileRequests("US", manSymbolType(nTypeIndex))
                    goDBCD.JustSetForPartialBatchDownload("US", manSymbolType(nTypeIndex)) = False
                End If
                Call Timing(lSymbolTickStartTime, sSymbolTypeDisplayName & ": Download quotes took ")

                Return (nNumFiles > 0)

            Catch e As Exception
                ex = e
                Log("Download from " & oLoginRes.asDistrServers(nDistrServerIndex) & " failed: " & e.Message)
                ' A user abort is rethrown instead of moving on to the next server, and a
                ' not-entitled error ends the method with False without trying any other server.
                If CNSException.IsNSException(e, enuNSError.enuUserAbort) Then
                    Throw New CNSException(e.Message, e)
                ElseIf CNSException.IsNSException(e, enuNSError.enuNotEntitled) Then
                    Return False
                End If
                DownloadStatusNotify(enuDownloadStatus.enuError, TL("Download failed: ") + e.Message)
                ' Before the next server, the progress bars are restored to their saved values and
                ' the connection is dropped, with one-second pauses around the status change.
                If nDistrServerIndex < oLoginRes.asDistrServers.Length - 1 Then
                    Log("Trying the next distribution server: " & oLoginRes.asDistrServers(nDistrServerIndex + 1))
                    Call Thread.Sleep(1000)
                    DownloadStatusNotify(enuDownloadStatus.enuMessage, TL("Trying the next distribution server..."))
                    moFrm.SetProgressOverall(nProgressOverall)
                    moFrm.SetProgressFile(nProgressFile)
                    Call Thread.Sleep(1000)
                    oDistrConn.Disconnect(True)
                Else
                    ' On the last server, a too-many-symbols error also clears the file requests,
                    ' so the same oversized request is not sent again on the next run.
                    If CNSException.IsNSException(e, enuNSError.enuTooManySymbols) Then
                        Call goDBCD.DeleteFileRequests("US", manSymbolType(nTypeIndex))
                    End If
                    Throw New CException(Err.Number, e.Message, e)
                End If
            End Try
        Next nDistrServerIndex

        ' Reached when the server list is empty or the loop is left through cancellation.
        Return False

    End Function

    ''' <summary>
    ''' Completion callback for the transfer. Its AsyncState is the sync state passed to
    ''' BeginDownloadQuoteFiles, so the status and symbol type it reports belong to this download.
    ''' It only reports status; the results are collected in EndDownload.
    ''' </summary>
    Private Sub CallBackBatchDownload(ByVal oAsyncResult As System.IAsyncResult)

        Dim oSyncState As CASyncStateDownloadDalriza = DirectCast(oAsyncResult.AsyncState, CASyncStateDownloadDalriza)

        TransferStatusNotify(oSyncState.Status)

        DownloadStatusNotify(enuDownloadStatus.enuDownloadComplete, "")

        moFrm.SetStatusMessageMinor(TL("%1: Download completed.", SymbolTypeDisplayName(oSyncState.mnSymbolType)))

    End Sub

    Private Function BeginDownload(ByVal sCountry As String, ByVal nType As EldeLin.enuSymbolType, _
        ByVal oGateConn As CGatewayConn, _
        ByVal oDistrConn As CDistributionConn, _
        ByVal bData As Boolean, _
        ByVal dLastCompleteDate As Date, _
        ByVal dLastUpdateDate As Date, _
        ByVal dFundamentalsDate As Date, _
        ByVal dFundamentalsLastUpdated As Date, _
        ByVal dFundamentalsHistoryLastUpdated As Date, _
        ByVal dSplitsDownloadDate As Date, _
        ByVal colSubscriptions As CSubscriptionCollection, _
        ByVal nNumFilesRequest As Integer, _
        ByVal adDateRecorded() As Date, _
        ByVal asFileNamesRequest() As String, _
        ByVal anFileTypesRequest() As modPrilaVikStorage.enuFileType, _
        ByVal asReasonsRequest() As String, _
        ByVal sDownloadPath As String, _
        ByVal sDBVersion As String, _
        ByVal sOSVersion As String, _
        ByVal dDataCDDate As Date, _
        ByVal bOmniDataCDInstalled As Boolean, _
        ByVal bOmniDataFeedSelected As Boolean, _
        ByVal nTimeOut As Integer, _
        ByVal bDownloadPremiumSubscriptions As Boolean, _
        ByVal bDownloadCurrentFundamentals As Boolean, _
        ByVal bDownloadHistoricalFundamentals As Boolean, _
        ByVal bDownloadOptionsModelingData As Boolean, _
        ByVal sSubscriptionsToUpdate As String, _
        ByVal dProgressFraction As Double, _
        ByVal oCallback As System.AsyncCallback, _
        ByVal oState As Object) As System.IAsyncResult

        ' The sync state records both connections, the progress fraction and the overall progress
        ' at the start, and carries the caller's callback and state object.
        Dim oSyncState As New CASyncStateDownloadDalriza(nType, oGateConn, oDistrConn, dProgressFraction, moFrm.ProgressOverall, oCallback, oState)

        ' bData picks the message: data, or subscriptions data only.
        DownloadStatusNotify(enuDownloadStatus.enuMessage, TL(IIf(bData, "%1: Downloading data...", "%1: Downloading subscriptions data..."), SymbolTypeDisplayName(oSyncState.mnSymbolType)))

        ' While the transfer runs, its progress events go to DalrizaTransferProgress.
        AddHandler oDistrConn.TransferProgress, New CDistributionConn.TransferProgressEventHandler(AddressOf DalrizaTransferProgress)

        Dim oResult As System.IAsyncResult = oDistrConn.BeginDownloadQuoteFiles(sCountry, nType, bData, dLastCompleteDate, dLastUpdateDate, dFundamentalsDate, dFundamentalsLastUpdated, dFundamentalsHistoryLastUpdated, dSplitsDownloadDate, colSubscriptions, nNumFilesRequest, adDateRecorded, asFileNamesRequest, anFileTypesRequest, _
            asReasonsRequest, sDownloadPath, sDBVersion, sOSVersion, dDataCDDate, bOmniDataCDInstalled, bOmniDataFeedSelected, System.TimeSpan.FromSeconds(nTimeOut), bDownloadPremiumSubscriptions, bDownloadCurrentFundamentals, bDownloadHistoricalFundamentals, bDownloadOptionsModelingData, sSubscriptionsToUpdate, oCallback, oSyncState)

        ' The result is kept on the sync state so that EndDownload and AbortDownloadDalriza can
        ' reach the same transfer.
        oSyncState.Result = DirectCast(oResult, CDistributionConn.CDownloadQuoteFilesResult)

        ' The sync state is returned instead of the raw transfer result, and callers cast it back
        ' to reach both.
        BeginDownload = oSyncState
    End Function

    ''' <summary>
    ''' Cancels the batch download by setting mbUserAbort. If a transfer is active, it aborts that
    ''' transfer, disconnects the gateway and distribution connections, and completes the stored
    ''' result with a user-abort exception. The form is terminated and released only when it still
    ''' exists and bFormClosed is False.
    ''' </summary>
    Friend Sub AbortDownloadDalriza(ByVal bFormClosed As Boolean)

        mbUserAbort = True

        If Not moActiveDownload Is Nothing Then
            Call moActiveDownload.DistrConn.AbortDownloadQuoteFiles()
            Call moActiveDownload.GateConn.Disconnect()
            Call moActiveDownload.DistrConn.Disconnect(True)
            If Not moActiveDownload.Result Is Nothing Then
                ' The exception is set before SignalCompletion, so anything that observes the
                ' completion finds the abort reason already in place.
                moActiveDownload.Result.Exception = New CNSException(enuNSError.enuUserAbort)
                Call moActiveDownload.Result.SignalCompletion()
            End If
        End If

        If Not moFrm Is Nothing And Not bFormClosed Then
            DownloadStatusNotify(enuDownloadStatus.enuDownloadCancelled, TL("User initiated cancel"))
            Call moFrm.Terminate()
            moFrm = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Collects the outcome of a transfer started by BeginDownload; oAsyncResult must be the sync
    ''' state that BeginDownload returned. When bDownloadCanceled is False, the quote and
    ''' fundamentals dates, the subscriptions and the file count are copied into the ByRef
    ''' arguments. When it is True, they are left unchanged.
    ''' </summary>
    Private Sub EndDownload(ByVal oAsyncResult As IAsyncResult, ByVal bDownloadCanceled As Boolean, ByRef dLastCompleteDate As Date, ByRef dLastUpdateDate As Date, ByRef dFundamentalsDate As Date, ByRef dFundamentalsLastUpdated As Date, ByRef dFundamentalsHistoryLastUpdated As Date, ByRef colSubscriptions As CSubscriptionCollection, ByRef nNumFiles As Integer)

        Try
            Dim oSyncState As CASyncStateDownloadDalriza = DirectCast(oAsyncResult, CASyncStateDownloadDalriza)
            Try
                ' EndDownloadQuoteFiles is called even on cancel, so the transfer is ended before
                ' the state is disposed.
                Call moActiveDownload.DistrConn.EndDownloadQuoteFiles(oSyncState.Result, oSyncState.Result)
                If Not bDownloadCanceled Then
                    dLastCompleteDate = oSyncState.Result.dQuotesCompleteDate
                    dLastUpdateDate = oSyncState.Result.dQuotesLastUpdated
                    dFundamentalsDate = oSyncState.Result.dFundamentalsDate
                    dFundamentalsLastUpdated = oSyncState.Result.dFundamentalsLastUpdated
                    dFundamentalsHistoryLastUpdated = oSyncState.Result.dFundamentalsHistoryLastUpdated
                    colSubscriptions = oSyncState.Result.colSubscriptions
                    nNumFiles = oSyncState.Result.nNumFiles
                End If
            Finally
                ' The sync state is disposed even if EndDownloadQuoteFiles throws, and that
                ' exception still reaches DownloadOmniData's handler.
                oSyncState.Dispose()
            End Try
        Finally
            ' Clearing moActiveDownload in the outer Finally means a later AbortDownloadDalriza
            ' finds no transfer, whether this call succeeded or threw. mbMaintenance is reset on
            ' every path as well.
            moActiveDownload = Nothing
            mbMaintenance = False
        End Try

    End Sub

#End Region

End Class
