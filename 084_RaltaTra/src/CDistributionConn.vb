' Acts as a client for a distribution server over a single CConnection: it logs in, requests price
' history, optionable (implied-volatility) history, multi-symbol quotes and option chains, and
' downloads batches of update files. Each data operation has a synchronous form and, for most, a
' Begin/End/Abort set that runs the same internal routine on a worker thread and passes a
' CNSAsyncResult subclass as the request and reply carrier. All requests build a CBinaryData
' command with numbered fields, queue and flush it, then block in GetInput until a non-alert reply
' arrives. A data semaphore lets one request at a time run through the thread wrappers and the
' synchronous history and quote methods. A writer lock serializes reading the reply stream, and a
' monitor on the connect semaphore guards the connected flag.
Imports System.Net
Imports System.Net.Sockets
Imports System.Windows.Forms
Imports EldeLin
Imports OSUtility
Imports RaltaTra.modPrilaVikStorage
Imports System.IO

Public Class CDistributionConn
    ''' <summary>
    ''' Declared WithEvents so moConnection_FileReceiveProgress can receive file progress while
    ''' DownloadQuoteFilesInternal is inside ReceiveFile.
    ''' </summary>
    Dim WithEvents moConnection As CConnection 'connection to the distribution server
    ''' <summary>
    ''' Set to True only by Login after a successful reply, and cleared by Logout, Disconnect and
    ''' the failure paths of CheckConnection; every write and most reads happen inside SyncLock on
    ''' moConnectSemaphore.
    ''' </summary>
    Dim mbConnected As Boolean

    ''' <summary>
    ''' The host, port, timeout, mode, user and server cookie are kept after connecting so
    ''' DownloadOptionChain can reconnect with the same settings after a failed try.
    ''' </summary>
    Dim msHost As String = ""
    Dim mnPort As Integer
    ''' <summary>
    ''' Stays TimeSpan.Zero until Connect or BeginConnect runs, so a data call made before then gets
    ''' a zero-length semaphore wait and a zero reply timeout.
    ''' </summary>
    Dim mnTimeout As TimeSpan
    ''' <summary>
    ''' Separate timeout for the threaded file download, stored here because
    ''' DownloadQuoteFilesThread takes no state argument.
    ''' </summary>
    Dim mnDownloadTimeout As TimeSpan
    Dim mnEODMode As modCommDataFeed.enuDataMode

    Dim msUser As String
    ''' <summary>
    ''' mnSrvCookie is sent in field 12 of the login command; mnClientCookie is read from field 8 of
    ''' the login reply and sent back in field 1 of the logout command.
    ''' </summary>
    Dim mnSrvCookie As Integer
    Dim mnClientCookie As Integer

    ''' <summary>
    ''' One tracked worker per kind of asynchronous operation; each Begin method stops the previous
    ''' worker of its kind first, and GetInput receives the worker so it can sleep through it while
    ''' waiting.
    ''' </summary>
    Dim moConnectThread As CThread
    Dim moHistThread As CThread
    Dim moOptionableHistThread As CThread
    Dim moQuoteThread As CThread
    ''' <summary>
    ''' Writer lock taken by GetInput for the whole wait-and-read, so two threads never pull replies
    ''' from the connection at once.
    ''' </summary>
    Dim moSyncLock As CNSLock
    Dim moDownloadThread As CThread
    ''' <summary>
    ''' Hands the request to DownloadQuoteFilesThread, which reads this field when it starts;
    ''' EndDownloadQuoteFiles and AbortDownloadQuoteFiles clear it.
    ''' </summary>
    Dim moDownloadResult As CDistributionConn.CDownloadQuoteFilesResult
    ''' <summary>
    ''' Progress counters: the server-reported total, the bytes of files already finished, and the
    ''' byte count of the file in progress as last reported by the connection.
    ''' </summary>
    Dim mlTotalBytes As Long
    Dim mlTotalBytesReceived As Long
    Dim mlNumBytesReceived As Long
    ''' <summary>
    ''' Time of the last successful ping or login.
    ''' </summary>
    Dim mdLastUpdate As Date

    ''' <summary>
    ''' Used only as the object of SyncLock statements; its WaitOne/Release are never called.
    ''' </summary>
    Dim moConnectSemaphore As New Threading.Semaphore(1, 1)
    ''' <summary>
    ''' Admits one data request at a time; synchronous and threaded callers wait on it for up to
    ''' mnTimeout and release it in a Finally.
    ''' </summary>
    Dim moDataSemaphore As New Threading.Semaphore(1, 1)

    ''' <summary>
    ''' Raised during file download with the total byte count of the batch and the cumulative bytes
    ''' received so far.
    ''' </summary>
    Public Event TransferProgress(ByVal oSender As Object, ByVal lTotalBytes As Long, ByVal lNumBytesTransfered As Long)

    ''' <summary>
    ''' Async result for BeginConnect; a failure is carried through the inherited Exception member
    ''' set by ConnectThread.
    ''' </summary>
    Public Class CConnectResult : Inherits CNSAsyncResult
        Public bSuccess As Boolean
        Sub New(ByVal oState As Object, ByVal oCallback As AsyncCallback)
            MyBase.New(oState, oCallback)
        End Sub
    End Class

    ''' <summary>
    ''' Carries a history request (symbol, country, exchange, type, date range) into
    ''' GetHistoryInternal and brings back the record count and the parallel date/OHLC/volume arrays
    ''' from the reply.
    ''' </summary>
    Public Class CHistoryResult : Inherits CNSAsyncResult
        Public sSymbol As String
        Public sCountry As String
        Public sExchange As String
        Public nType As EldeLin.enuSymbolType
        Public dStartDate As Date
        Public dEndDate As Date
        Public bReload As Boolean
        ''' <summary>
        ''' Read from a Short field of the reply, so one reply can report at most 32767 records.
        ''' </summary>
        Public nNumRecs As Short
        Public adDate() As Date
        Public afOpen() As Single
        Public afHigh() As Single
        Public afLow() As Single
        Public afClose() As Single
        Public afVolume() As Single
        Sub New(ByVal oState As Object, ByVal oCallback As AsyncCallback, _
                ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, _
                ByVal nType As EldeLin.enuSymbolType, _
                ByVal dStartDate As Date, ByVal dEndDate As Date)
            MyBase.New(oState, oCallback)
            Me.sSymbol = sSymbol
            Me.sCountry = sCountry
            Me.sExchange = sExchange
            Me.nType = nType
            Me.dStartDate = dStartDate
            Me.dEndDate = dEndDate
        End Sub
    End Class

    ''' <summary>
    ''' Filled by GetOptionableHistoryInternal; atHistory holds one record per returned date, with
    ''' implied-volatility parameters for calls and puts.
    ''' </summary>
    Public Class COptionableHistoryResult : Inherits CNSAsyncResult
        Public bReload As Boolean
        Public nNumRecs As Integer
        Public atHistory() As TypeOptionableHistoryRecord

        Sub New(ByVal oState As Object, ByVal oCallback As AsyncCallback)
            MyBase.New(oState, oCallback)
        End Sub
    End Class

    ''' <summary>
    ''' Carries a batch quote request of nNumSymbols parallel entries and returns per-symbol success
    ''' flags and price arrays.
    ''' </summary>
    Public Class CMultiQuoteResult : Inherits CNSAsyncResult
        Public adQuoteDate() As Date
        Public nNumSymbols As Integer
        Public asSymbol() As String
        Public asCountry() As String
        Public asExchange() As String
        Public anType() As EldeLin.enuSymbolType

        Public afOpen() As Single
        Public afHigh() As Single
        Public afLow() As Single
        Public afClose() As Single
        Public afVolume() As Single
        Public afBid() As Single
        Public afAsk() As Single
        Public abSuccess() As Boolean

        ''' <summary>
        ''' The request arrays are stored by reference, and each must have at least nNumSymbols
        ''' entries because GetMultiQuotes indexes them up to nNumSymbols - 1.
        ''' </summary>
        Sub New(ByVal oState As Object, ByVal oCallback As AsyncCallback, _
                        ByVal adQuoteDate() As Date, _
                        ByVal nNumSymbols As Integer, _
                        ByVal asSymbol() As String, _
                        ByVal asCountry() As String, _
                        ByVal asExchange() As String, _
                        ByVal anType() As EldeLin.enuSymbolType)
            MyBase.New(oState, oCallback)
            Me.adQuoteDate = adQuoteDate
            Me.nNumSymbols = nNumSymbols
            Me.asSymbol = asSymbol
            Me.asCountry = asCountry
            Me.asExchange = asExchange
            Me.anType = anType
            ' Pre-sizing means every result array is valid even before a reply; for example, 3
            ' symbols gives indices 0 to 2, and 0 symbols gives empty arrays. GetMultiQuotes later
            ' replaces the price arrays with the server's arrays and keeps the zero-filled bid/ask
            ' arrays when the reply omits them.
            ReDim abSuccess(nNumSymbols - 1)
            ReDim afOpen(nNumSymbols - 1)
            ReDim afHigh(nNumSymbols - 1)
            ReDim afLow(nNumSymbols - 1)
            ReDim afClose(nNumSymbols - 1)
            ReDim afBid(nNumSymbols - 1)
            ReDim afAsk(nNumSymbols - 1)
            ReDim afVolume(nNumSymbols - 1)
        End Sub
    End Class

    ''' <summary>
    ''' Result of GetQuoteDirect; the caller must pass an existing instance because that method
    ''' writes its fields directly.
    ''' </summary>
    Public Class CSingleQuoteResult : Inherits CNSAsyncResult
        Public bSuccess As Boolean
        Public fOpen As Single
        Public fHigh As Single
        Public fLow As Single
        Public fClose As Single
        Public fVolume As Single
        Public fOpenInt As Single
        Public fBid As Single
        Public fAsk As Single

        Sub New(ByVal oState As Object, ByVal oCallback As AsyncCallback)
            MyBase.New(oState, oCallback)
        End Sub
    End Class

    ''' <summary>
    ''' Holds the full input of a file-update request and, after DownloadQuoteFilesInternal, the
    ''' server's answer: refreshed quote and fundamentals dates, a rebuilt subscription collection
    ''' and the number of files received.
    ''' </summary>
    Public Class CDownloadQuoteFilesResult : Inherits CNSAsyncResult
        Public sCountry As String
        Public nSymbolType As EldeLin.enuSymbolType
        Public bData As Boolean
        Public dQuotesCompleteDate As Date
        Public dQuotesLastUpdated As Date
        Public dFundamentalsDate As Date
        Public dFundamentalsLastUpdated As Date
        Public dFundamentalsHistoryLastUpdated As Date
        Public dSplitsDownloadDate As Date
        ''' <summary>
        ''' This collection is sent to the server and then cleared and refilled from the reply, so
        ''' the caller's own collection object is changed in place.
        ''' </summary>
        Public colSubscriptions As CSubscriptionCollection
        Public nNumFilesRequest As Integer
        Public adDateRecorded() As Date
        Public asFileNamesRequest() As String
        Public anFileTypesRequest() As modPrilaVikStorage.enuFileType
        Public asReasonsRequest() As String
        Public lFileSize As Long
        Public lBytesTransfered As Long
        Public sPath As String
        Public sDBVersion As String
        Public sOSVersion As String
        Public dDataCDDate As Date
        Public bOmniDataInstalled As Boolean
        Public bOmniDataFeedSelected As Boolean
        Public nNumFiles As Integer
        Public asFileName() As String
        Public bDownloadPremiumSubscriptions As Boolean
        Public bDownloadCurrentFundamentals As Boolean
        Public bDownloadHistoricalFundamentals As Boolean
        Public bDownloadOptionsModelingData As Boolean
        Public sSubscriptionsToUpdate As String

        ''' <summary>
        ''' Some parameter names differ from the fields they fill: dLastCompletedDate goes to
        ''' dQuotesCompleteDate, dLastUpdatedDate to dQuotesLastUpdated, asReasonRequest to
        ''' asReasonsRequest and bOmniDataCDInstalled to bOmniDataInstalled.
        ''' </summary>
        Public Sub New(ByVal oState As Object, ByVal oCallback As AsyncCallback, ByVal sCountry As String, ByVal nSymbolType As EldeLin.enuSymbolType, ByVal bData As Boolean, ByVal dLastCompletedDate As Date, ByVal dLastUpdatedDate As Date, ByVal dFundamentalsDate As Date, ByVal dFundamentalsLastUpdated As Date, ByVal dFundamentalsHistoryLastUpdated As Date, ByVal dSplitsDownloadDate As Date, ByVal colSubscriptions As CSubscriptionCollection, ByVal nNumFilesRequest As Integer, ByVal adDateRecorded() As Date, ByVal asFileNamesRequest() As String, ByVal anFileTypesRequest() As modPrilaVikStorage.enuFileType, ByVal asReasonRequest() As String, ByVal sPath As String, ByVal sDBVersion As String, ByVal sOSVersion As String, ByVal dDataCDDate As Date, ByVal bOmniDataCDInstalled As Boolean, ByVal bOmniDataFeedSelected As Boolean, ByVal bDownloadPremiumSubscriptions As Boolean, ByVal bDownloadCurrentFundamentals As Boolean, ByVal bDownloadHistoricalFundamentals As Boolean, ByVal bDownloadOptionsModelingData As Boolean, ByVal sSubscriptionsToUpdate As String)
            MyBase.New(oState, oCallback)

            Me.sCountry = sCountry
            Me.nSymbolType = nSymbolType
            Me.bData = bData
            Me.dQuotesCompleteDate = dLastCompletedDate
            Me.dQuotesLastUpdated = dLastUpdatedDate
            Me.dFundamentalsDate = dFundamentalsDate
            Me.dFundamentalsLastUpdated = dFundamentalsLastUpdated
            Me.dFundamentalsHistoryLastUpdated = dFundamentalsHistoryLastUpdated
            Me.colSubscriptions = colSubscriptions
            Me.nNumFilesRequest = nNumFilesRequest
            Me.adDateRecorded = adDateRecorded
            Me.asFileNamesRequest = asFileNamesRequest
            Me.anFileTypesRequest = anFileTypesRequest
            Me.asReasonsRequest = asReasonRequest
            Me.sPath = sPath
            Me.sDBVersion = sDBVersion
            Me.sOSVersion = sOSVersion
            Me.dDataCDDate = dDataCDDate
            Me.bOmniDataInstalled = bOmniDataCDInstalled
            Me.bOmniDataFeedSelected = bOmniDataFeedSelected
            Me.dSplitsDownloadDate = dSplitsDownloadDate
            Me.bDownloadPremiumSubscriptions = bDownloadPremiumSubscriptions
            Me.bDownloadCurrentFundamentals = bDownloadCurrentFundamentals
            Me.bDownloadHistoricalFundamentals = bDownloadHistoricalFundamentals
            Me.bDownloadOptionsModelingData = bDownloadOptionsModelingData
            Me.sSubscriptionsToUpdate = sSubscriptionsToUpdate
        End Sub
    End Class

    ''' <summary>
    ''' Parallel per-contract arrays plus chain-level call/put volatility parameters, underlying
    ''' price and interest rate, as filled by GetOptionChain. nNumOptions stays 0 when the server
    ''' reports no chain.
    ''' </summary>
    Public Class COptionChainResult : Inherits CNSAsyncResult
        Public nNumOptions As Integer
        Public dMarketDate As Date
        Public dLastUpdated As Date
        Public asSymbols() As String
        Public anUnits() As Short
        Public afBid() As Single
        Public afAsk() As Single
        Public afOpen() As Single
        Public afHigh() As Single
        Public afLow() As Single
        Public afLast() As Single
        Public afPrevClose() As Single
        Public afVolume() As Single
        Public afPrevVolume() As Single
        Public afOpenInt() As Single
        Public afIV() As Single
        Public afDelta() As Single
        Public afGamma() As Single
        Public afTheta() As Single
        Public afVega() As Single
        Public adPriceDate() As Date
        Public CallParams As TypeIVParamsDouble
        Public PutParams As TypeIVParamsDouble
        Public fUnderlyingPrice As Single
        Public fInterestRate As Single

        Public Sub New(ByVal oState As Object, ByVal oCallback As AsyncCallback)
            MyBase.New(oState, oCallback)
        End Sub
    End Class

    Sub New()
        ' The lock is created once per instance and reused by every GetInput call.
        moSyncLock = New CNSLock("", "Distribution Synchronization", 30000)
    End Sub

    ReadOnly Property Host() As String
        Get
            Return msHost
        End Get
    End Property

    ReadOnly Property Connected() As Boolean
        Get
            Return mbConnected
        End Get
    End Property

    ''' <summary>
    ''' Connects synchronously: closes any current session, resolves the endpoint, opens a new
    ''' CConnection and logs in. It returns True only after a successful login; any failure comes
    ''' out as an exception.
    ''' </summary>
    Public Function Connect(ByVal sHost As String, ByVal nPort As Integer, _
    ByVal nEODMode As modCommDataFeed.enuDataMode, _
            ByVal sUser As String, ByVal nTimeout As TimeSpan, ByVal nSrvCookie As Integer, ByVal bAbort As Boolean) As Boolean
        Dim oIPAddress As IPAddress
        Dim oIPEndPoint As IPEndPoint
        Dim sDistLink As String

        ' Tears down an earlier session first; with bAbort set this may also cancel a pending
        ' threaded connect or send a logout.
        Disconnect(bAbort)

        ' Distribution server should always be accessed directly
        sDistLink = modGeneral.LoadStringFromIni(modPrilaVikMain.gsOmniDataINI, "OmniData", "DistrSrv", "")
        If Not sDistLink.Length = 0 Then
            ' For an entry "srv:9000" the host becomes "srv" and the port 9000. An entry without a
            ' colon makes IndexOf return -1, and Substring(0, -1) throws.
            msHost = sDistLink.Substring(0, sDistLink.IndexOf(":"))
            mnPort = Integer.Parse(sDistLink.Substring(sDistLink.IndexOf(":") + 1))
            ' With the INI override, a fixed cookie replaces the caller's nSrvCookie.
            mnSrvCookie = 987654321
        Else
            msHost = sHost
            mnPort = nPort
            mnSrvCookie = nSrvCookie
        End If
        mnTimeout = nTimeout
        msUser = sUser
        mnEODMode = nEODMode

        ' A host that starts with a digit is first parsed as an IP address; if parsing fails (for
        ' a name such as "1host") it falls back to DNS. An empty host throws here because
        ' character 0 does not exist.
        If Char.IsDigit(msHost(0)) Then
            Try
                oIPAddress = IPAddress.Parse(msHost)
            Catch e As System.Exception
                ' Only the first address returned by DNS is tried.
                oIPAddress = System.Net.Dns.GetHostEntry(msHost).AddressList(0)
            End Try
        Else
            oIPAddress = System.Net.Dns.GetHostEntry(msHost).AddressList(0)
        End If
        oIPEndPoint = New IPEndPoint(oIPAddress, mnPort)
        ' Disconnect returns early when mbConnected is False, so a connection object left from a
        ' failed login can still exist here and is closed before it is replaced.
        If Not moConnection Is Nothing Then
            Try
                moConnection.Disconnect()
            Catch e As System.Exception
                modOTError.LogException(e, False)
            End Try
        End If
        moConnection = New CConnection("", oIPEndPoint)

        moConnection.KeepAlive = True

        moConnection.ConnectTimeout = 60
        moConnection.Connect()

        ' Login throws on any error reply, so the Return below is reached only when mbConnected
        ' has been set.
        Login()

        Return True
    End Function

    ''' <summary>
    ''' Ends the session and drops the connection object. Errors are logged rather than thrown, so
    ''' callers such as Connect and GetInput can call it freely.
    ''' </summary>
    Public Sub Disconnect(ByVal bAbort As Boolean)
        Try
            SyncLock moConnectSemaphore
                ' Nothing is done when not connected, including the logout and abort steps below.
                If Not mbConnected Then Exit Sub
            End SyncLock

            ' AbortConnect returns True only when it stopped a pending connect worker, and then no
            ' logout is sent. Otherwise the logout is queued and the thread waits one second so it
            ' can go out before the socket closes. With bAbort False, no logout is sent.
            If bAbort AndAlso Not AbortConnect() Then
                Logout()
                Threading.Thread.Sleep(1000)
            End If

            SyncLock moConnectSemaphore
                ' Clearing the object and the flag under the same lock keeps readers of
                ' mbConnected from seeing a connected state with no connection.
                moConnection.Disconnect()
                moConnection = Nothing
                mbConnected = False
            End SyncLock

        Catch e As System.Exception
            modOTError.LogException(e, False)
        End Try
    End Sub

    ''' <summary>
    ''' Stores the settings with a fixed 30-second timeout and starts ConnectThread on a tracked
    ''' worker. The returned result completes when the connect attempt ends, whether it succeeded or
    ''' failed.
    ''' </summary>
    Public Function BeginConnect(ByVal sHost As String, ByVal nPort As Integer, ByVal nEODMode As modCommDataFeed.enuDataMode, ByVal sUser As String, ByVal nSrvCookie As Integer, ByVal oCallback As AsyncCallback, ByVal oState As Object) As IAsyncResult
        Dim oResult As CConnectResult

        msHost = sHost
        mnPort = nPort
        mnEODMode = nEODMode
        msUser = sUser
        mnSrvCookie = nSrvCookie
        mnTimeout = TimeSpan.FromSeconds(30)
        ' Stops any connect worker still running so only one attempt is tracked in
        ' moConnectThread.
        AbortConnect()
        moConnectThread = New CThread("", "Connect Distribution", AddressOf ConnectThread, True)
        oResult = New CConnectResult(oState, oCallback)
        CThreadPool.AddThread(moConnectThread, oResult)
        Return oResult
    End Function

    ''' <summary>
    ''' Waits for the connect worker unless End is called from that worker itself (for example
    ''' inside its callback), where waiting on its own completion would block forever. The worker is
    ''' then stopped and removed from the pool before the stored outcome is checked.
    ''' </summary>
    Public Sub EndConnect(ByVal oResult As IAsyncResult)
        If Not moConnectThread Is Nothing AndAlso Not moConnectThread.Thread Is Threading.Thread.CurrentThread Then
            If Not oResult.IsCompleted Then oResult.AsyncWaitHandle.WaitOne()
            moConnectThread.StopThread()
        End If
        If Not moConnectThread Is Nothing Then
            CThreadPool.RemoveThread(moConnectThread)
            moConnectThread = Nothing
        End If
        CType(oResult, CNSAsyncResult).CheckForError()
    End Sub

    ''' <summary>
    ''' Returns True only when a connect worker existed and was stopped; otherwise the function
    ''' falls through and returns the default False.
    ''' </summary>
    Public Function AbortConnect() As Boolean
        If Not moConnectThread Is Nothing Then
            moConnectThread.StopThread()
            moConnectThread = Nothing
            Return True
        End If
    End Function

    ''' <summary>
    ''' Synchronous history fetch. A timeout on the data semaphore throws before any request is
    ''' sent. The return value comes from GetHistoryInternal: False for no data or no records, True
    ''' when arrays were loaded.
    ''' </summary>
    Public Function GetHistory(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nType As EldeLin.enuSymbolType, ByVal dStartDate As Date, ByVal dEndDate As Date, ByRef oHistResult As CDistributionConn.CHistoryResult) As Boolean
        If Not moDataSemaphore.WaitOne(mnTimeout, True) Then
            Throw New ApplicationException("Failed to update the history: Timeout.")
        End If
        ' Built with no state or callback, so nothing is invoked on completion; the caller reads
        ' the arrays through oHistResult.
        oHistResult = New CDistributionConn.CHistoryResult(Nothing, Nothing, sSymbol, sCountry, sExchange, nType, dStartDate, dEndDate)
        Try
            Return GetHistoryInternal(oHistResult)
        Finally
            moDataSemaphore.Release()
        End Try
    End Function

    ''' <summary>
    ''' Starts HistoryThread on a tracked worker after stopping any earlier history worker, so only
    ''' the newest history request can finish through EndGetHistory.
    ''' </summary>
    Public Function BeginGetHistory(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nType As EldeLin.enuSymbolType, ByVal dStartDate As Date, ByVal dEndDate As Date, ByVal oCallback As AsyncCallback, ByVal oState As Object) As IAsyncResult
        Dim oHistResult As CHistoryResult

        AbortGetHistory()
        oHistResult = New CHistoryResult(oState, oCallback, sSymbol, sCountry, sExchange, nType, dStartDate, dEndDate)
        moHistThread = New CThread("", "Get History", AddressOf HistoryThread, True)
        CThreadPool.AddThread(moHistThread, oHistResult)
        Return oHistResult
    End Function

    ''' <summary>
    ''' Waits unless called on the history worker itself. CheckForError runs before the result is
    ''' handed back and the worker is removed.
    ''' </summary>
    Public Sub EndGetHistory(ByVal oResult As IAsyncResult, ByRef oHistResult As CHistoryResult)
        If Not moHistThread Is Nothing AndAlso Not moHistThread.Thread Is Threading.Thread.CurrentThread Then
            If Not oResult.IsCompleted Then oResult.AsyncWaitHandle.WaitOne()
            moHistThread.StopThread()
        End If

        CType(oResult, CNSAsyncResult).CheckForError()

        oHistResult = CType(oResult, CHistoryResult)
        If Not moHistThread Is Nothing Then
            CThreadPool.RemoveThread(moHistThread)
            moHistThread = Nothing
        End If
    End Sub

    Public Sub AbortGetHistory()
        If Not moHistThread Is Nothing Then
            moHistThread.StopThread()
            moHistThread = Nothing
        End If
    End Sub

    ''' <summary>
    ''' The result object is created before the semaphore wait, so the ByRef argument is non-null
    ''' even when the wait times out and an exception is thrown.
    ''' </summary>
    Public Function GetOptionableHistory(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nType As EldeLin.enuSymbolType, ByVal dStartDate As Date, ByVal dEndDate As Date, ByRef oHistory As CDistributionConn.COptionableHistoryResult) As Boolean
        oHistory = New CDistributionConn.COptionableHistoryResult(Nothing, Nothing)

        If Not moDataSemaphore.WaitOne(mnTimeout, True) Then
            Throw New ApplicationException("Failed to update the history: Timeout.")
        End If
        Try
            Return GetOptionableHistoryInternal(sSymbol, sCountry, sExchange, nType, dStartDate, dEndDate, oHistory)
        Finally
            moDataSemaphore.Release()
        End Try
    End Function

    Public Function BeginGetOptionableHistory(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nType As EldeLin.enuSymbolType, ByVal dStartDate As Date, ByVal dEndDate As Date, ByVal oCallback As AsyncCallback, ByVal oState As Object) As IAsyncResult
        Dim oHistory As New CDistributionConn.COptionableHistoryResult(oState, oCallback)
        ' OptionableHistoryThread reads the arguments back by position, with the result object at
        ' index 6; the order here must match its unpacking.
        Dim oParams() As Object = New Object() {sSymbol, sCountry, sExchange, nType, dStartDate, dEndDate, oHistory}

        AbortGetOptionableHistory()
        moOptionableHistThread = New CThread("", "Get OptionableHistory", AddressOf OptionableHistoryThread, True)
        CThreadPool.AddThread(moOptionableHistThread, oParams)
        Return oHistory
    End Function

    Public Sub EndGetOptionableHistory(ByVal oResult As IAsyncResult, ByRef oHistResult As COptionableHistoryResult)
        If Not moOptionableHistThread Is Nothing AndAlso Not moOptionableHistThread.Thread Is Threading.Thread.CurrentThread Then
            If Not oResult.IsCompleted Then oResult.AsyncWaitHandle.WaitOne()
            moOptionableHistThread.StopThread()
        End If

        CType(oResult, CNSAsyncResult).CheckForError()

        oHistResult = CType(oResult, CDistributionConn.COptionableHistoryResult)
        If Not moOptionableHistThread Is Nothing Then
            CThreadPool.RemoveThread(moOptionableHistThread)
            moOptionableHistThread = Nothing
        End If
    End Sub

    Public Sub AbortGetOptionableHistory()
        If Not moOptionableHistThread Is Nothing Then
            moOptionableHistThread.StopThread()
            moOptionableHistThread = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Synchronous batch quote; the result arrays are sized from nNumSymbols before the wait. It
    ''' returns True when at least one symbol succeeded (see GetMultiQuotesInternal).
    ''' </summary>
    Public Function GetQuote(ByVal asSymbol() As String, ByVal asCountry() As String, ByVal asExchange() As String, ByVal anType() As EldeLin.enuSymbolType, ByVal nNumSymbols As Integer, ByVal adQuoteDate() As Date, ByRef oQuote As CDistributionConn.CMultiQuoteResult) As Boolean
        oQuote = New CDistributionConn.CMultiQuoteResult(Nothing, Nothing, adQuoteDate, nNumSymbols, asSymbol, asCountry, asExchange, anType)
        If Not moDataSemaphore.WaitOne(mnTimeout, True) Then
            Throw New ApplicationException("Failed to update the history: Timeout.")
        End If
        Try
            Return GetMultiQuotesInternal(oQuote)
        Finally
            moDataSemaphore.Release()
        End Try
    End Function

    ''' <summary>
    ''' Stops any earlier quote worker and runs QuoteThread with a freshly sized result.
    ''' </summary>
    Public Function BeginGetQuote(ByVal asSymbol() As String, ByVal asCountry() As String, ByVal asExchange() As String, ByVal anType() As EldeLin.enuSymbolType, ByVal nNumSymbols As Integer, ByVal adQuoteDate() As Date, ByVal oCallback As AsyncCallback, ByVal oState As Object) As IAsyncResult
        Dim oQuote As CMultiQuoteResult

        AbortGetQuote()
        oQuote = New CMultiQuoteResult(oState, oCallback, adQuoteDate, nNumSymbols, asSymbol, asCountry, asExchange, anType)
        moQuoteThread = New CThread("", "Get Quote", AddressOf QuoteThread, True)
        CThreadPool.AddThread(moQuoteThread, oQuote)
        Return oQuote
    End Function

    ''' <summary>
    ''' Same completion order as EndGetHistory: wait unless on the worker, stop it, check the
    ''' outcome, hand back the result, remove the worker.
    ''' </summary>
    Public Sub EndGetQuote(ByVal oResult As IAsyncResult, ByRef oQuoteResult As CMultiQuoteResult)
        If Not moQuoteThread Is Nothing AndAlso Not moQuoteThread.Thread Is Threading.Thread.CurrentThread Then
            If Not oResult.IsCompleted Then oResult.AsyncWaitHandle.WaitOne()
            moQuoteThread.StopThread()
        End If

        CType(oResult, CNSAsyncResult).CheckForError()

        oQuoteResult = CType(oResult, CMultiQuoteResult)
        If Not moQuoteThread Is Nothing Then
            CThreadPool.RemoveThread(moQuoteThread)
            moQuoteThread = Nothing
        End If
    End Sub

    Public Sub AbortGetQuote()
        If Not moQuoteThread Is Nothing Then
            moQuoteThread.StopThread()
            moQuoteThread = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Fetches a chain with up to three attempts, reconnecting between failures, and turns the
    ''' parallel arrays into COptionContract objects. The ByRef chain-level values are overwritten
    ''' only when at least one option comes back. For example, if try 1 throws, the error is logged,
    ''' the connection is rebuilt and try 2 runs; if try 3 also throws, its exception reaches the
    ''' caller.
    ''' </summary>
    Friend Function DownloadOptionChain(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As EldeLin.enuSymbolType, ByRef dMarketDate As Date, ByRef dLastUpdated As Date, ByRef tCallParams As EldeLin.TypeIVParamsDouble, ByRef tPutParams As EldeLin.TypeIVParamsDouble, ByRef fUnderlyingPrice As Single, ByRef fInterestRate As Single) As IList(Of EldeLin.IOptionContract)
        Dim oOption As COptionContract
        Dim oOptions As List(Of EldeLin.IOptionContract)
        Dim oChainResult As New CDistributionConn.COptionChainResult(Nothing, Nothing)
        ' The request uses the vendor form of the symbol, while the caller's sSymbol is kept for
        ' the contracts' underlying and for log messages.
        Dim sVendorSymbol As String = Me.VendorSymbol(sSymbol, sExchange, nSymbolType)
        Dim nIndex As Integer

        For nCount As Integer = 1 To 3
            Try
                ' Unlike OptionChainThread, this path does not take moDataSemaphore.
                GetOptionChain(sVendorSymbol, sCountry, sExchange, nSymbolType, dMarketDate, dLastUpdated, oChainResult)
            Catch e As System.Exception
                If nCount = 3 Then Throw
                modOTError.Log("{0}: Download chain failed - Trial {1}, Error={2}. Retrying...", sSymbol, nCount, e.Message)
                ' The reconnect reuses the stored settings without abort handling. If the
                ' reconnect throws, that exception leaves the Catch at once and no more attempts
                ' are made.
                Connect(msHost, mnPort, mnEODMode, msUser, mnTimeout, mnSrvCookie, False)
                Continue For
            End Try
            Exit For
        Next

        ' A no-data reply leaves nNumOptions at 0, so an empty list is returned and the ByRef
        ' dates, parameters, price and rate keep the caller's values.
        If oChainResult.nNumOptions = 0 Then
            Return New List(Of EldeLin.IOptionContract)
        End If

        oOptions = New List(Of EldeLin.IOptionContract)(oChainResult.nNumOptions)

        With oChainResult
            tCallParams = oChainResult.CallParams
            tPutParams = oChainResult.PutParams
            dLastUpdated = oChainResult.dLastUpdated
            dMarketDate = oChainResult.dMarketDate
            fInterestRate = oChainResult.fInterestRate
            fUnderlyingPrice = oChainResult.fUnderlyingPrice

            ' Every array from the reply is indexed by the same position, so entry i of each array
            ' belongs to contract i.
            For nIndex = 0 To oChainResult.nNumOptions - 1
                oOption = New COptionContract(.asSymbols(nIndex), sSymbol)
                oOption.SetData(.anUnits(nIndex), _
                    .afBid(nIndex), _
                    .afAsk(nIndex), _
                    .afOpen(nIndex), _
                    .afHigh(nIndex), _
                    .afLow(nIndex), _
                    .afLast(nIndex), _
                    .afPrevClose(nIndex), _
                    .afVolume(nIndex), _
                    .afPrevVolume(nIndex), _
                    .afOpenInt(nIndex), _
                    .afIV(nIndex), _
                    .afDelta(nIndex), _
                    .afGamma(nIndex), _
                    .afTheta(nIndex), _
                    .afVega(nIndex), _
                    .adPriceDate(nIndex))
                oOptions.Add(oOption)
            Next
        End With

        Return oOptions
    End Function

    ''' <summary>
    ''' Thin wrapper over GetOptionableHistory that unpacks the count and records into ByRef
    ''' arguments. It returns False for no data, a wrong reply type or zero records; timeouts and
    ''' server errors are thrown.
    ''' </summary>
    Friend Function DownloadOptionableHistory(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As EldeLin.enuSymbolType, ByVal dStartDate As Date, ByVal dEndDate As Date, ByRef nNumRecs As Integer, ByRef atHistory() As TypeOptionableHistoryRecord) As Boolean
        Dim oHistory As CDistributionConn.COptionableHistoryResult = Nothing ' Return structure

        If Not Me.GetOptionableHistory(sSymbol, sCountry, sExchange, nSymbolType, dStartDate, dEndDate, oHistory) Then Return False

        With oHistory
            nNumRecs = .nNumRecs
            atHistory = .atHistory
        End With

        Return True
    End Function

    ''' <summary>
    ''' Runs OptionChainThread on a framework ThreadPool thread rather than a tracked CThread, so
    ''' there is no abort method and several chain requests can be queued at once; the data
    ''' semaphore then runs them one after another.
    ''' </summary>
    Public Function BeginGetOptionChain(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nType As EldeLin.enuSymbolType, ByVal dMarketDate As Date, ByVal dLastUpdated As Date, ByVal oCallback As AsyncCallback, ByVal oState As Object) As IAsyncResult
        Dim oOptionChainResult As COptionChainResult
        Dim oParams() As Object

        oOptionChainResult = New COptionChainResult(oState, oCallback)
        ' Arguments travel by position, with the result at index 6, matching OptionChainThread's
        ' unpacking.
        oParams = New Object() {sSymbol, sCountry, sExchange, nType, dMarketDate, dLastUpdated, oOptionChainResult}
        Threading.ThreadPool.QueueUserWorkItem(AddressOf OptionChainThread, oParams)
        Return oOptionChainResult
    End Function

    ''' <summary>
    ''' Always waits for completion, since no worker reference is kept to tell whether End is
    ''' running on the worker itself.
    ''' </summary>
    Public Sub EndGetOptionChain(ByVal oResult As IAsyncResult, ByRef oOptionChainResult As COptionChainResult)
        If Not oResult.IsCompleted Then oResult.AsyncWaitHandle.WaitOne()

        CType(oResult, CNSAsyncResult).CheckForError()

        oOptionChainResult = CType(oResult, COptionChainResult)
    End Sub

    ''' <summary>
    ''' Runs the file update on the caller's thread with the country fixed to "US" and without the
    ''' data semaphore; GetInput gets whatever moDownloadThread currently holds.
    ''' </summary>
    Public Sub DownloadQuoteFiles(ByVal nSymbolType As EldeLin.enuSymbolType, ByVal bData As Boolean, ByVal dLastCompleteDate As Date, ByVal dLastUpdatedDate As Date, ByVal dFundamentalsDate As Date, ByVal dFundamentalsLastUpdated As Date, ByVal dFundamentalsHistoryLastUpdated As Date, ByVal dSplitsDownloadDate As Date, ByVal colSubscriptions As CSubscriptionCollection, ByVal nNumFilesRequest As Integer, ByVal adDateRecorded() As Date, ByVal asFileNamesRequest() As String, ByVal anFileTypesRequest() As modPrilaVikStorage.enuFileType, ByVal asReasonsRequest() As String, ByVal sPath As String, ByVal sDBVersion As String, ByVal sOSVersion As String, ByVal dDataCDDate As Date, ByVal bOmniDataCDInstalled As Boolean, ByVal bOmniDataFeedSelected As Boolean, ByVal nTimeout As TimeSpan, ByVal bDownloadPremiumSubscriptions As Boolean, ByVal bDownloadCurrentFundamentals As Boolean, ByVal bDownloadHistoricalFundamentals As Boolean, ByVal bDownloadOptionsModelingData As Boolean, ByVal sSubscriptionsToUpdate As String, ByRef oResult As CDownloadQuoteFilesResult)
        oResult = New CDistributionConn.CDownloadQuoteFilesResult(Nothing, Nothing, "US", nSymbolType, bData, dLastCompleteDate, dLastUpdatedDate, dFundamentalsDate, dFundamentalsLastUpdated, dFundamentalsHistoryLastUpdated, dSplitsDownloadDate, colSubscriptions, nNumFilesRequest, adDateRecorded, asFileNamesRequest, anFileTypesRequest, asReasonsRequest, sPath, sDBVersion, sOSVersion, dDataCDDate, bOmniDataCDInstalled, bOmniDataFeedSelected, bDownloadPremiumSubscriptions, bDownloadCurrentFundamentals, bDownloadHistoricalFundamentals, bDownloadOptionsModelingData, sSubscriptionsToUpdate)

        DownloadQuoteFilesInternal(nTimeout, oResult)
    End Sub

    ''' <summary>
    ''' Stops any earlier download, then stores the timeout and request in fields for
    ''' DownloadQuoteFilesThread, which has no state parameter, and starts it on a tracked worker.
    ''' </summary>
    Public Function BeginDownloadQuoteFiles(ByVal sCountry As String, ByVal nSymbolType As EldeLin.enuSymbolType, ByVal bData As Boolean, ByVal dLastCompleteDate As Date, ByVal dLastUpdatedDate As Date, ByVal dFundamentalsDate As Date, ByVal dFundamentalsLastUpdated As Date, ByVal dFundamentalsHistoryLastUpdated As Date, ByVal dSplitsDownloadDate As Date, ByVal colSubscriptions As CSubscriptionCollection, ByVal nNumFilesRequest As Integer, ByVal adDateRecorded() As Date, ByVal asFileNamesRequest() As String, ByVal anFileTypesRequest() As modPrilaVikStorage.enuFileType, ByVal asReasonsRequest() As String, ByVal sPath As String, ByVal sDBVersion As String, ByVal sOSVersion As String, ByVal dDataCDDate As Date, ByVal bOmniDataCDInstalled As Boolean, ByVal bOmniDataFeedSelected As Boolean, ByVal nTimeout As TimeSpan, ByVal bDownloadPremiumSubscriptions As Boolean, ByVal bDownloadCurrentFundamentals As Boolean, ByVal bDownloadHistoricalFundamentals As Boolean, ByVal bDownloadOptionsModelingData As Boolean, ByVal sSubscriptionsToUpdate As String, ByVal oCallback As AsyncCallback, ByVal oState As Object) As IAsyncResult
        AbortDownloadQuoteFiles()

        mnDownloadTimeout = nTimeout
        moDownloadResult = New CDistributionConn.CDownloadQuoteFilesResult(oState, oCallback, sCountry, nSymbolType, bData, dLastCompleteDate, dLastUpdatedDate, dFundamentalsDate, dFundamentalsLastUpdated, dFundamentalsHistoryLastUpdated, dSplitsDownloadDate, colSubscriptions, nNumFilesRequest, adDateRecorded, asFileNamesRequest, anFileTypesRequest, asReasonsRequest, sPath, sDBVersion, sOSVersion, dDataCDDate, bOmniDataCDInstalled, bOmniDataFeedSelected, bDownloadPremiumSubscriptions, bDownloadCurrentFundamentals, bDownloadHistoricalFundamentals, bDownloadOptionsModelingData, sSubscriptionsToUpdate)
        moDownloadThread = New CThread("", "Download Quote Files", AddressOf DownloadQuoteFilesThread, False)
        CThreadPool.AddThread(moDownloadThread)
        Return moDownloadResult
    End Function

    Public Sub EndDownloadQuoteFiles(ByVal oResult As System.IAsyncResult, ByRef oDownloadResult As CDistributionConn.CDownloadQuoteFilesResult)
        ' To avoid deadlock while calling AsyncWaitHandle.WaitOne
        ' the code should call Application.DoEvents(), so necessary
        ' when calling End* from the main/GUI thread.
        If Not moDownloadThread Is Nothing AndAlso Not moDownloadThread.Thread Is Threading.Thread.CurrentThread Then
            Dim bSignaled As Boolean
            ' Polls every 10 ms and pumps the message loop between polls; the loop ends only when
            ' the handle is signalled, with no overall limit.
            While True
                bSignaled = oResult.AsyncWaitHandle.WaitOne(10, False)
                Application.DoEvents()
                If bSignaled Then Exit While
            End While
        End If

        CType(oResult, CNSAsyncResult).CheckForError()
        oDownloadResult = CType(oResult, CDistributionConn.CDownloadQuoteFilesResult)
        If Not moDownloadThread Is Nothing Then
            CThreadPool.RemoveThread(moDownloadThread)
            moDownloadThread = Nothing
        End If
        ' Cleared so a later thread start cannot pick up a finished request.
        moDownloadResult = Nothing
    End Sub

    ''' <summary>
    ''' Stops the download worker and drops the pending request; a worker stopped here is expected
    ''' to set a user-abort exception in DownloadQuoteFilesThread.
    ''' </summary>
    Public Sub AbortDownloadQuoteFiles()
        If Not moDownloadThread Is Nothing Then
            moDownloadThread.StopThread()
            moDownloadThread = Nothing
        End If
        moDownloadResult = Nothing
    End Sub

    ''' <summary>
    ''' Checks liveness in two stages: the flags under the lock, then a ping round trip. nTimeout is
    ''' in seconds. Any failure leaves mbConnected False and throws.
    ''' </summary>
    Public Sub CheckConnection(ByVal nTimeout As Integer)
        Dim oResponse As CBinaryData
        Dim oCmd As New CBinaryData

        ' Check the connection status.

        SyncLock moConnectSemaphore
            If Not mbConnected Then Throw GetException(New CNSException(enuNSError.enuNotConnected, "Distribution server not connected."))
            ' The object can report a dropped socket while mbConnected is still True; the flag is
            ' corrected here before throwing.
            If Not moConnection.Connected Then
                mbConnected = False
                Throw GetException(New CNSException(enuNSError.enuInternetError, "Connection to distribution server lost."))
            End If
        End SyncLock

        ' Send a ping command and wait for reply.

        oCmd.Type = modCommDataFeed.enuDataCommand.enuPing
        oCmd.SetDate(1, Now)
        Try
            moConnection.QueueOutput(oCmd)
            ' PeekInput does not remove data. The reply is consumed only if it is a ping reply, so
            ' any other pending message stays queued for the next reader.
            moConnection.PeekInput(TimeSpan.FromSeconds(nTimeout), oResponse)
            If Not oResponse Is Nothing AndAlso oResponse.Type = modCommDataFeed.enuDataCommand.enuPingReply Then
                moConnection.Consume(oResponse.Length)
            End If
            ' Set after any exception-free peek, even when no ping reply was seen.
            mdLastUpdate = Now
        Catch e As System.Exception
            ' Every send or receive failure marks the session as disconnected and wraps the
            ' original error.
            SyncLock moConnectSemaphore
                mbConnected = False
            End SyncLock
            Throw New CNSException("Failed to Communicate with the Distribution Server", e)
        End Try
    End Sub

    ''' <summary>
    ''' Worker body for BeginConnect: runs the synchronous Connect, records any ordinary exception
    ''' on the result, then calls the callback and signals completion. A ThreadAbortException is
    ''' neither logged nor stored, and the runtime raises it again at the end of its Catch, so an
    ''' aborted worker does not reach the lines below.
    ''' </summary>
    Protected Sub ConnectThread(ByVal oState As Object)
        Dim oResult As CConnectResult

        oResult = oState
        Try
            Connect(msHost, mnPort, mnEODMode, msUser, mnTimeout, mnSrvCookie, False)
        Catch e As Threading.ThreadAbortException
        Catch e As System.Exception
            modOTError.LogException(e, False)
            oResult.Exception = e
        End Try
        oResult.InvokeCallback()
        oResult.SignalCompletion()
    End Sub

    ''' <summary>
    ''' Sends the login command and checks the error byte of the reply. The user name goes in field
    ''' 1 encrypted with EncryptTripleDES, product and version strings in fields 3, 4 and 6, the
    ''' protocol version in 5, the data mode in byte field 21 and the server cookie in 12.
    ''' </summary>
    Private Sub Login()
        Dim oCmd As New CBinaryData
        Dim oResponse As CBinaryData
        Dim nErrorCode As enuNSError

        oCmd.Type = modCommDataFeed.enuDataCommand.enuLogin
        oCmd.SetInt(12, mnSrvCookie)

        With oCmd
            .SetByteArray(1, modEncryptUtils.EncryptTripleDES(msUser))
            .SetString(3, OSUtility.modAppUtils.GetProductName())
            .SetString(4, OSUtility.modAppUtils.GetEXEVersion())
            .SetString(6, OSUtility.modAppUtils.GetAssemblyVersion())
            .SetByte(21, CByte(mnEODMode))
            .SetString(5, modCommDataFeed.OMNIDATA_PROTOCOL_VERSION.ToString)
        End With

        moConnection.QueueOutput(oCmd)
        ' Waits with the session timeout; the connect worker is passed so the wait can sleep
        ' through it when Connect runs from ConnectThread.
        GetInput(moConnection, mnTimeout, moConnectThread, oResponse)
        nErrorCode = CType(oResponse.GetByte(20), enuNSError)
        If nErrorCode = enuNSError.enuNoError Then
            ' The client cookie from the reply is kept for Logout.
            mnClientCookie = oResponse.GetInt(8)
            modOTError.Log("{0}: Successfully connected to the Distribution server ({1}).", mnEODMode, msHost)
            mdLastUpdate = Now
            SyncLock moConnectSemaphore
                mbConnected = True
            End SyncLock
        Else
            ' Any non-zero error code becomes an exception that includes the numeric mode and the
            ' text for the code; mbConnected stays False.
            Throw GetException(New CNSException(nErrorCode, String.Format("Logon into Distribution server (Mode={0}) failed: {1}", CInt(mnEODMode), CNSException.ErrorCodeToString(nErrorCode))))
        End If
    End Sub

    ''' <summary>
    ''' Only queues the logout command without flushing it, and marks the session disconnected
    ''' straight away; the socket is closed later by Disconnect.
    ''' </summary>
    Private Sub Logout()
        Dim oCmd As New CBinaryData

        oCmd.Type = modCommDataFeed.enuDataCommand.enuLogout
        oCmd.SetInt(1, mnClientCookie)
        SyncLock moConnectSemaphore
            moConnection.QueueOutput(oCmd)
            mbConnected = False
        End SyncLock
    End Sub

    ''' <summary>
    ''' Worker body for BeginGetQuote, with the same pattern as HistoryThread: hold the data
    ''' semaphore around the request, store ordinary exceptions on the result, then call back and
    ''' signal.
    ''' </summary>
    Protected Sub QuoteThread(ByVal oState As Object)
        Dim oResult As CMultiQuoteResult

        oResult = oState
        Try
            If Not moDataSemaphore.WaitOne(mnTimeout, True) Then
                Throw New ApplicationException("Failed to get quotes: Timeout.")
            End If
            Try
                GetMultiQuotesInternal(oResult)
            Finally
                moDataSemaphore.Release()
            End Try
        Catch e As Threading.ThreadAbortException
        Catch e As System.Exception
            modOTError.LogException(e, False)
            oResult.Exception = e
        End Try
        oResult.InvokeCallback()
        oResult.SignalCompletion()
    End Sub

    ''' <summary>
    ''' Returns the OR of all per-symbol success flags: flags {False, True, False} give True, and
    ''' zero symbols give False. Server errors are thrown by GetMultiQuotes.
    ''' </summary>
    Friend Function GetMultiQuotesInternal(ByRef oQuote As CMultiQuoteResult) As Boolean
        Dim nIndex As Integer
        Dim bRetVal As Boolean

        GetMultiQuotes(oQuote)
        For nIndex = 0 To oQuote.nNumSymbols - 1
            bRetVal = bRetVal Or oQuote.abSuccess(nIndex)
        Next

        Return bRetVal
    End Function

    ''' <summary>
    ''' Single-symbol quote without the data semaphore. An invalid-symbol or no-data error returns
    ''' normally with bSuccess False; any other error reply throws. Fields 6 to 10 give open, high,
    ''' low, close and volume, field 12 open interest, and bid/ask come from 13 and 14 when present,
    ''' else 0.
    ''' </summary>
    Public Sub GetQuoteDirect(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As EldeLin.enuSymbolType, ByVal dQuoteDate As Date, ByRef oQuote As CSingleQuoteResult)
        Dim oRequest As New CBinaryData ' Request structure.
        Dim oResponse As CBinaryData    ' Response structure.
        Dim nErrorCode As enuNSError
        Dim sMessage As String
        Dim nIndex As Integer

        oQuote.bSuccess = False
        oRequest.Type = enuDataCommand.enuGetQuote
        oRequest.SetString(1, sSymbol)
        oRequest.SetString(2, sCountry)
        oRequest.SetString(3, sExchange)
        oRequest.SetByte(4, CByte(nSymbolType))
        oRequest.SetDate(5, dQuoteDate)

        moConnection.QueueOutput(oRequest)
        moConnection.FlushOutput()

        ' Sleeps through moQuoteThread while waiting, whether or not a quote worker is active.
        GetInput(moConnection, mnTimeout, moQuoteThread, oResponse)

        If oResponse.Type = enuDataCommand.enuIntErrorReply Then
            nErrorCode = CType(oResponse.GetByte(1), enuNSError)
            sMessage = oResponse.GetString(2)
            If nErrorCode = enuNSError.enuInvalidSymbol Or nErrorCode = enuNSError.enuNoDataAvailable Then
                nIndex = sMessage.IndexOf(":"c)
                If nIndex > 0 Then sMessage.Substring(0, nIndex)
                modOTError.Log("{0}: No quote available - {1}", sSymbol, sMessage)
                oQuote.bSuccess = False
                Exit Sub
            Else
                Throw GetException(New CNSException(nErrorCode, sMessage))
            End If
        End If

        With oQuote
            .bSuccess = True
            .fOpen = oResponse.GetSingle(6)
            .fHigh = oResponse.GetSingle(7)
            .fLow = oResponse.GetSingle(8)
            .fClose = oResponse.GetSingle(9)
            .fVolume = oResponse.GetSingle(10)
            .fOpenInt = oResponse.GetSingle(12)
            If oResponse.ContainsSingle(13) Then .fBid = oResponse.GetSingle(13) Else .fBid = 0
            If oResponse.ContainsSingle(14) Then .fAsk = oResponse.GetSingle(14) Else .fAsk = 0
        End With
    End Sub

    ''' <summary>
    ''' Sends all symbols in one command: count in field 1, parallel string arrays in 2 to 4, types
    ''' as bytes in 5 and dates in 16. The reply's arrays are copied into oQuote.
    ''' </summary>
    Private Sub GetMultiQuotes(ByVal oQuote As CMultiQuoteResult)
        Dim oRequest As New CBinaryData ' Request structure.
        Dim oResponse As CBinaryData    ' Response structure.
        Dim nErrorCode As enuNSError
        Dim sMessage As String
        Dim abSuccess() As Byte
        ' The type enum array is narrowed to bytes for the wire, one byte per symbol.
        Dim anType(oQuote.nNumSymbols - 1) As Byte
        Dim nIndex As Integer

        For nIndex = 0 To oQuote.nNumSymbols - 1
            ' Flags are reset first so an exception below leaves every symbol marked as failed.
            oQuote.abSuccess(nIndex) = False
            anType(nIndex) = CByte(oQuote.anType(nIndex))
        Next

        oRequest.Type = enuDataCommand.enuGetMultiQuotes
        oRequest.SetInt(1, oQuote.nNumSymbols)
        oRequest.SetStringArray(2, oQuote.asSymbol)
        oRequest.SetStringArray(3, oQuote.asCountry)
        oRequest.SetStringArray(4, oQuote.asExchange)
        oRequest.SetByteArray(5, anType)
        oRequest.SetDateArray(16, oQuote.adQuoteDate)

        moConnection.QueueOutput(oRequest)
        moConnection.FlushOutput()

        ' Uses a fixed three-minute reply timeout, independent of mnTimeout.
        GetInput(moConnection, TimeSpan.FromMinutes(3), moQuoteThread, oResponse)

        ' Any error reply fails the whole batch; per-symbol failures show up only in the success
        ' bytes.
        If oResponse.Type = enuDataCommand.enuIntErrorReply Then
            nErrorCode = CType(oResponse.GetByte(1), enuNSError)
            sMessage = oResponse.GetString(2)
            Throw GetException(New CNSException(nErrorCode, sMessage))
        End If

        ' Non-zero bytes become True: bytes {1, 0, 1} give flags {True, False, True}.
        abSuccess = oResponse.GetByteArray(7)
        With oQuote
            For nIndex = 0 To oQuote.nNumSymbols - 1
                .abSuccess(nIndex) = abSuccess(nIndex) <> 0
            Next
            ' These replace the pre-sized arrays with the server's arrays, so their length is
            ' whatever the server sent.
            .afOpen = oResponse.GetSingleArray(8)
            .afHigh = oResponse.GetSingleArray(9)
            .afLow = oResponse.GetSingleArray(10)
            .afClose = oResponse.GetSingleArray(11)
            .afVolume = oResponse.GetSingleArray(12)
            ' Bid and ask are optional; when absent, the zero-filled arrays from the constructor
            ' remain.
            If oResponse.ContainsSingleArray(14) Then .afBid = oResponse.GetSingleArray(14)
            If oResponse.ContainsSingleArray(15) Then .afAsk = oResponse.GetSingleArray(15)
        End With
    End Sub

    ''' <summary>
    ''' Worker body for BeginGetOptionChain. It checks the exit flag both before and after the
    ''' semaphore wait, because that wait can last up to mnTimeout. On exit it completes the result
    ''' without data and without an exception.
    ''' </summary>
    Protected Sub OptionChainThread(ByVal oParams As Object)
        Dim oParameters() As Object
        Dim oResult As COptionChainResult

        oParameters = CType(oParams, Object())
        oResult = CType(oParameters(6), COptionChainResult)
        Try
            If modUtilityMain.goGlobals.gbExit Then
                modOTError.Log("Exiting option chain update thread due to application exit...")
            Else
                If Not moDataSemaphore.WaitOne(mnTimeout, True) Then
                    Throw New ApplicationException("Failed to retried the option's chain: Timeout.")
                End If
                Try
                    If modUtilityMain.goGlobals.gbExit Then
                        modOTError.Log("Exiting option chain update thread due to application exit...")
                    Else
                        GetOptionChain(CType(oParameters(0), String), CType(oParameters(1), String), CType(oParameters(2), String), CType(oParameters(3), enuSymbolType), CType(oParameters(4), Date), CType(oParameters(5), Date), oResult)
                    End If
                Finally
                    moDataSemaphore.Release()
                End Try
            End If
            oResult.InvokeCallback()
            oResult.SignalCompletion()
        Catch e As Threading.ThreadAbortException
        Catch e As System.Exception
            modOTError.LogException(e, False)
            Try
                oResult.Exception = e
                oResult.InvokeCallback()
                oResult.SignalCompletion()
            Catch ex As System.Exception
                modOTError.LogException(ex, False)
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Sends the chain request (dates in fields 5 and 6) and fills oOptionChain only when the reply
    ''' is an option-chain message. Invalid-symbol and no-data errors just log and return; other
    ''' errors throw.
    ''' </summary>
    Private Sub GetOptionChain(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As EldeLin.enuSymbolType, ByVal dChainDate As Date, ByVal dLastUpdated As Date, ByRef oOptionChain As COptionChainResult)
        Dim oRequest As New CBinaryData
        Dim oResponse As CBinaryData
        Dim oParams() As Double
        Dim nErrorCode As enuNSError
        Dim sMessage As String
        Dim nIndex As Integer

        oRequest.Type = enuDataCommand.enuGetOptionChain
        oRequest.SetString(1, sSymbol)
        oRequest.SetString(2, sCountry)
        oRequest.SetString(3, sExchange)
        oRequest.SetByte(4, CByte(nSymbolType))
        oRequest.SetDate(5, dChainDate)
        oRequest.SetDate(6, dLastUpdated)
        moConnection.QueueOutput(oRequest)
        moConnection.FlushOutput()

        ' No worker is passed, so GetInput sleeps the current thread between polls. A Nothing
        ' reply, as GetInput leaves it when the exit flag is set, is turned into an exception.
        GetInput(moConnection, mnTimeout, Nothing, oResponse)
        If oResponse Is Nothing Then Throw New ApplicationException(String.Format("{0}: Failed to download the option chain. The server returned invalid response (null)", sSymbol))

        If oResponse.Type = enuDataCommand.enuIntErrorReply Then
            nErrorCode = CType(oResponse.GetByte(1), enuNSError)
            sMessage = oResponse.GetString(2)
            If nErrorCode = enuNSError.enuInvalidSymbol Or nErrorCode = enuNSError.enuNoDataAvailable Then
                nIndex = sMessage.IndexOf(":"c)
                ' For a message such as "ABC: reason", the text before the colon replaces sSymbol
                ' for the log line; a message without a colon, or one starting with it, keeps the
                ' requested symbol.
                If nIndex > 0 Then sSymbol = sMessage.Substring(0, nIndex)
                modOTError.Log("{0}: No OptionChain available - {1}", sSymbol, sMessage)
                Exit Sub
            Else
                Throw GetException(New CNSException(nErrorCode, sMessage))
            End If
        End If


        ' A reply of any other type returns without touching the result, so a fresh result keeps
        ' nNumOptions at 0.
        If oResponse.Type = enuDataCommand.enuOptionChain Then

            With oOptionChain
                .dLastUpdated = oResponse.GetDate(6)
                .dMarketDate = oResponse.GetDate(5)
                .nNumOptions = oResponse.GetInt(7)
                .asSymbols = oResponse.GetStringArray(8)
                .anUnits = oResponse.GetShortArray(10)
                .afBid = oResponse.GetSingleArray(11)
                .afAsk = oResponse.GetSingleArray(12)

                .afOpen = oResponse.GetSingleArray(13)
                .afHigh = oResponse.GetSingleArray(14)
                .afLow = oResponse.GetSingleArray(15)
                .afLast = oResponse.GetSingleArray(16)
                .afPrevClose = oResponse.GetSingleArray(17)
                .afVolume = oResponse.GetSingleArray(18)
                .afPrevVolume = oResponse.GetSingleArray(27)

                .afOpenInt = oResponse.GetSingleArray(19)
                .afIV = oResponse.GetSingleArray(20)
                .afDelta = oResponse.GetSingleArray(21)
                .afGamma = oResponse.GetSingleArray(22)
                .afTheta = oResponse.GetSingleArray(23)
                .afVega = oResponse.GetSingleArray(24)
                .adPriceDate = oResponse.GetDateArray(26)

                ' Volatility parameters are optional. Field 28 holds eight doubles for calls and
                ' field 29 eight for puts, in the order IVA, IVB, IVC, IVD, IVE, IVAvg, VolSum,
                ' OISum. The underlying price (30) and rate (31) are read only in this branch;
                ' otherwise they keep their default zeros.
                If oResponse.ContainsDoubleArray(28) Then
                    oParams = oResponse.GetDoubleArray(28)
                    .CallParams.IVA = oParams(0)
                    .CallParams.IVB = oParams(1)
                    .CallParams.IVC = oParams(2)
                    .CallParams.IVD = oParams(3)
                    .CallParams.IVE = oParams(4)
                    .CallParams.IVAvg = oParams(5)
                    .CallParams.VolSum = oParams(6)
                    .CallParams.OISum = oParams(7)

                    oParams = oResponse.GetDoubleArray(29)
                    .PutParams.IVA = oParams(0)
                    .PutParams.IVB = oParams(1)
                    .PutParams.IVC = oParams(2)
                    .PutParams.IVD = oParams(3)
                    .PutParams.IVE = oParams(4)
                    .PutParams.IVAvg = oParams(5)
                    .PutParams.VolSum = oParams(6)
                    .PutParams.OISum = oParams(7)

                    .fUnderlyingPrice = oResponse.GetSingle(30)
                    .fInterestRate = oResponse.GetSingle(31)
                End If
            End With
        End If
    End Sub

    ''' <summary>
    ''' Worker body for BeginGetHistory: holds the data semaphore around GetHistoryInternal, stores
    ''' ordinary exceptions on the result, then calls back and signals.
    ''' </summary>
    Protected Sub HistoryThread(ByVal oState As Object)
        Dim oResult As CHistoryResult

        oResult = oState
        Try
            If Not moDataSemaphore.WaitOne(mnTimeout, True) Then
                Throw New ApplicationException("Failed to update the history: Timeout.")
            End If
            Try
                GetHistoryInternal(oResult)
            Finally
                moDataSemaphore.Release()
            End Try
        Catch e As Threading.ThreadAbortException
        Catch e As System.Exception
            modOTError.LogException(e, False)
            oResult.Exception = e
        End Try
        oResult.InvokeCallback()
        oResult.SignalCompletion()
    End Sub

    ''' <summary>
    ''' Sends a history request and loads the reply into oHistory. It returns False for an
    ''' invalid-symbol or no-data error (with nNumRecs set to 0), for a reply of another type, or
    ''' for zero records. It returns True once all six arrays are loaded, and throws on any other
    ''' error.
    ''' </summary>
    Private Function GetHistoryInternal(ByRef oHistory As CHistoryResult) As Boolean
        Dim oRequest As New CBinaryData ' Request structure.
        Dim oResponse As CBinaryData    ' Response structure.
        Dim nErrorCode As enuNSError
        Dim sMessage As String

        ' Define the request structure.

        oRequest.Type = enuDataCommand.enuGetHistory
        oRequest.SetString(1, oHistory.sSymbol)
        oRequest.SetString(2, oHistory.sCountry)
        oRequest.SetString(3, oHistory.sExchange)
        oRequest.SetByte(4, CByte(oHistory.nType))
        ' The date range goes in fields 6 and 7; field 5 is not set in this request.
        oRequest.SetDate(6, oHistory.dStartDate)
        oRequest.SetDate(7, oHistory.dEndDate)

        ' Process the request and wait for the response structure.

        moConnection.QueueOutput(oRequest)
        moConnection.FlushOutput()
        GetInput(moConnection, mnTimeout, moHistThread, oResponse)

        ' Process error reply.

        If oResponse.Type = enuDataCommand.enuIntErrorReply Then
            oHistory.nNumRecs = 0
            nErrorCode = CType(oResponse.GetByte(1), enuNSError)
            If nErrorCode = enuNSError.enuInvalidSymbol Or nErrorCode = enuNSError.enuNoDataAvailable Then
                modOTError.Log("{0}: No historical data available - {1}", oHistory.sSymbol, oResponse.GetString(2))
                Return False        ' No data available.
            Else
                Throw GetException(New CNSException(nErrorCode, oResponse.GetString(2)))
            End If
        End If

        If oResponse.Type <> enuDataCommand.enuHistoryReply Then Return False

        ' The reload indicator is a byte in the reply; any non-zero value converts to True.
        oHistory.bReload = oResponse.GetByte(5)


        ' Get the number of records requested.

        With oHistory
            ' The arrays are read only when the count is non-zero, so on a zero count the array
            ' fields keep their earlier contents.
            .nNumRecs = oResponse.GetShort(8)
            If .nNumRecs = 0 Then Return False  ' No records.

            ' Getting the requested history.

            .adDate = oResponse.GetDateArray(9)
            .afOpen = oResponse.GetSingleArray(10)
            .afHigh = oResponse.GetSingleArray(11)
            .afLow = oResponse.GetSingleArray(12)
            .afClose = oResponse.GetSingleArray(13)
            .afVolume = oResponse.GetSingleArray(14)
        End With

        Return True
    End Function

    ''' <summary>
    ''' Worker body for BeginGetOptionableHistory. The boxed enum at index 3 is unboxed with
    ''' DirectCast, which needs the exact enum type stored by BeginGetOptionableHistory.
    ''' </summary>
    Protected Sub OptionableHistoryThread(ByVal oParams As Object)
        Dim oParameters() As Object
        Dim oResult As COptionableHistoryResult

        oParameters = CType(oParams, Object())
        oResult = CType(oParameters(6), COptionableHistoryResult)
        Try
            If Not moDataSemaphore.WaitOne(mnTimeout, True) Then
                Throw New ApplicationException("Failed to update the optionable history: Timeout.")
            End If
            Try
                GetOptionableHistoryInternal(CType(oParameters(0), String), CType(oParameters(1), String), CType(oParameters(2), String), DirectCast(oParameters(3), enuSymbolType), CType(oParameters(4), Date), CType(oParameters(5), Date), oResult)
            Finally
                moDataSemaphore.Release()
            End Try
            oResult.InvokeCallback()
            oResult.SignalCompletion()

        Catch e As Threading.ThreadAbortException
        Catch e As System.Exception
            modOTError.LogException(e, False)
            Try
                oResult.Exception = e
                oResult.InvokeCallback()
                oResult.SignalCompletion()
            Catch ex As System.Exception
                modOTError.LogException(ex, False)
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Requests optionable history and assembles one record per date from the parallel arrays in
    ''' fields 9 to 22: date, interest rate, then six call and six put volatility values. It returns
    ''' False for no-data errors, a wrong reply type or zero records; other errors throw.
    ''' </summary>
    Private Function GetOptionableHistoryInternal(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As EldeLin.enuSymbolType, ByVal dStartDate As Date, ByVal dEndDate As Date, ByRef oHistory As COptionableHistoryResult) As Boolean
        Dim oRequest As New CBinaryData ' Request structure.
        Dim oResponse As CBinaryData    ' Response structure.
        Dim nErrorCode As enuNSError
        Dim adDate() As Date
        Dim afInterestRate() As Single
        Dim afCallsIVA() As Single
        Dim afCallsIVB() As Single
        Dim afCallsIVC() As Single
        Dim afCallsIVD() As Single
        Dim afCallsIVE() As Single
        Dim afCallsIVAvg() As Single
        Dim afPutsIVA() As Single
        Dim afPutsIVB() As Single
        Dim afPutsIVC() As Single
        Dim afPutsIVD() As Single
        Dim afPutsIVE() As Single
        Dim afPutsIVAvg() As Single
        Dim afCallsVolSum() As Single
        Dim afCallsOISum() As Single
        Dim afPutsVolSum() As Single
        Dim afPutsOISum() As Single

        ' Define the request structure.

        oRequest.Type = enuDataCommand.enuGetOptionableHistory
        oRequest.SetString(1, sSymbol)
        oRequest.SetString(2, sCountry)
        oRequest.SetString(3, sExchange)
        oRequest.SetByte(4, CByte(nSymbolType))
        oRequest.SetDate(6, dStartDate)
        oRequest.SetDate(7, dEndDate)

        ' Process the request and wait for the response structure.

        moConnection.QueueOutput(oRequest)
        moConnection.FlushOutput()
        GetInput(moConnection, mnTimeout, moOptionableHistThread, oResponse)

        ' Process error reply.

        If oResponse.Type = enuDataCommand.enuIntErrorReply Then
            oHistory.nNumRecs = 0
            nErrorCode = CType(oResponse.GetByte(1), enuNSError)
            If nErrorCode = enuNSError.enuInvalidSymbol Or nErrorCode = enuNSError.enuNoDataAvailable Then
                modOTError.Log("{0}: No optionable historical data available - {1}", sSymbol, oResponse.GetString(2))
                Return False        ' No data available.
            Else
                Throw GetException(New CNSException(nErrorCode, oResponse.GetString(2)))
            End If
        End If

        If oResponse.Type <> enuDataCommand.enuOptionableHistoryReply Then Return False

        oHistory.bReload = oResponse.GetByte(5)

        ' Get the number of records requested.

        With oHistory
            ' Unlike GetHistoryInternal, the count here is read as an Integer.
            .nNumRecs = oResponse.GetInt(8)
            If .nNumRecs = 0 Then Return False  ' No records.

            ' Getting the requested history.

            adDate = oResponse.GetDateArray(9)
            afInterestRate = oResponse.GetSingleArray(10)
            afCallsIVA = oResponse.GetSingleArray(11)
            afCallsIVB = oResponse.GetSingleArray(12)
            afCallsIVC = oResponse.GetSingleArray(13)
            afCallsIVD = oResponse.GetSingleArray(14)
            afCallsIVE = oResponse.GetSingleArray(15)
            afCallsIVAvg = oResponse.GetSingleArray(16)
            afPutsIVA = oResponse.GetSingleArray(17)
            afPutsIVB = oResponse.GetSingleArray(18)
            afPutsIVC = oResponse.GetSingleArray(19)
            afPutsIVD = oResponse.GetSingleArray(20)
            afPutsIVE = oResponse.GetSingleArray(21)
            afPutsIVAvg = oResponse.GetSingleArray(22)

            ' Composite symbols also carry volume and open-interest sums. Calls use fields 24 and
            ' 26 and puts use 25 and 27, so volume and open interest are interleaved rather than
            ' grouped by side.
            If nSymbolType = enuSymbolType.enuSymbolTypeComposite Then
                afCallsVolSum = oResponse.GetSingleArray(24)
                afCallsOISum = oResponse.GetSingleArray(26)
                afPutsVolSum = oResponse.GetSingleArray(25)
                afPutsOISum = oResponse.GetSingleArray(27)
            End If

            ' Every array from the reply must hold at least nNumRecs entries, since each is
            ' indexed up to nNumRecs - 1.
            ReDim .atHistory(.nNumRecs - 1)
            For nIndex As Integer = 0 To .nNumRecs - 1
                .atHistory(nIndex).Date = adDate(nIndex)
                .atHistory(nIndex).fInterestRate = afInterestRate(nIndex)
                .atHistory(nIndex).tParamsCalls.IVA = afCallsIVA(nIndex)
                .atHistory(nIndex).tParamsCalls.IVB = afCallsIVB(nIndex)
                .atHistory(nIndex).tParamsCalls.IVC = afCallsIVC(nIndex)
                .atHistory(nIndex).tParamsCalls.IVD = afCallsIVD(nIndex)
                .atHistory(nIndex).tParamsCalls.IVE = afCallsIVE(nIndex)
                .atHistory(nIndex).tParamsCalls.IVAvg = afCallsIVAvg(nIndex)
                .atHistory(nIndex).tParamsPuts.IVA = afPutsIVA(nIndex)
                .atHistory(nIndex).tParamsPuts.IVB = afPutsIVB(nIndex)
                .atHistory(nIndex).tParamsPuts.IVC = afPutsIVC(nIndex)
                .atHistory(nIndex).tParamsPuts.IVD = afPutsIVD(nIndex)
                .atHistory(nIndex).tParamsPuts.IVE = afPutsIVE(nIndex)
                .atHistory(nIndex).tParamsPuts.IVAvg = afPutsIVAvg(nIndex)

                ' For other symbol types VolSum and OISum stay at their default values in each
                ' record.
                If nSymbolType = enuSymbolType.enuSymbolTypeComposite Then
                    .atHistory(nIndex).tParamsCalls.VolSum = afCallsVolSum(nIndex)
                    .atHistory(nIndex).tParamsCalls.OISum = afCallsOISum(nIndex)
                    .atHistory(nIndex).tParamsPuts.VolSum = afPutsVolSum(nIndex)
                    .atHistory(nIndex).tParamsPuts.OISum = afPutsOISum(nIndex)
                End If
            Next
        End With

        Return True
    End Function

    ''' <summary>
    ''' Worker body for BeginDownloadQuoteFiles; it reads its request from moDownloadResult at
    ''' start-up, so the field must be set before the thread starts. An abort is reported as a
    ''' user-abort CNSException.
    ''' </summary>
    Protected Sub DownloadQuoteFilesThread()
        Dim oResult As CDistributionConn.CDownloadQuoteFilesResult = moDownloadResult
        Try
            DownloadQuoteFilesInternal(mnDownloadTimeout, oResult)
        Catch oE As Threading.ThreadAbortException
            oResult.Exception = New CNSException(enuNSError.enuUserAbort)
            oResult.SignalCompletion()
        Catch e As System.Exception
            oResult.Exception = e
        End Try
        oResult.InvokeCallback()
        oResult.SignalCompletion()
    End Sub

    ''' <summary>
    ''' Sends one update command describing what the client already holds and then receives the
    ''' files the server chooses. It first copies the reply's dates and subscription list into
    ''' oResult, then receives nNumFiles files one after another into sPath, unzipping each archive
    ''' in place. Error replies and file names that resolve outside sPath throw.
    ''' </summary>
    Public Sub DownloadQuoteFilesInternal(ByVal nTimeout As TimeSpan, ByRef oResult As CDownloadQuoteFilesResult)
        Dim oRequest As New CBinaryData ' Request structure.
        Dim oResponse As CBinaryData    ' Response structure.
        Dim nErrorCode As enuNSError
        Dim sMessage As String
        Dim nIndex As Integer
        Dim abFileType() As Byte
        Dim bZip As Boolean
        Dim sFileDownloaded As String
        Dim nNumSubscriptions As Integer
        Dim asArtifactName() As String
        Dim adLastDate() As Date
        Dim adLastUpdateDate() As Date
        Dim sSymType As String

        ' The symbol-type text prefixes the start and end log lines.
        sSymType = modPrilaVikStorage.SymbolTypeToListEx(oResult.nSymbolType)
        modOTError.Log(sSymType & ": Start Downloading Updated Files...")

        ' Define the request structure.

        nNumSubscriptions = oResult.colSubscriptions.Count()
        ReDim asArtifactName(nNumSubscriptions - 1)
        ReDim adLastDate(nNumSubscriptions - 1)
        ReDim adLastUpdateDate(nNumSubscriptions - 1)

        For nIndex = 0 To oResult.colSubscriptions.Count - 1
            asArtifactName(nIndex) = oResult.colSubscriptions(nIndex).Name
            adLastDate(nIndex) = oResult.colSubscriptions(nIndex).MarketDate
            adLastUpdateDate(nIndex) = oResult.colSubscriptions(nIndex).LastUpdated
        Next

        With oRequest
            ' bData chooses between a data-update command and a subscriptions-only update.
            .Type = IIf(oResult.bData, enuDataCommand.enuDataUpdate, enuDataCommand.enuSubscriptionsUpdate)
            .SetString(0, oResult.sCountry)
            .SetByte(1, CByte(oResult.nSymbolType))

            ' For options, the sent complete date depends on the clock. A date before today is
            ' sent unchanged. Today's date before 17:15 is sent as yesterday (for example, at
            ' 16:00 the server gets the previous day). Today's date at or after 17:15, or a later
            ' date, is sent unchanged.
            If (oResult.nSymbolType <> enuSymbolType.enuSymbolTypeOption) Then
                ' Send complete date to all distribution servers

                .SetDate(2, oResult.dQuotesCompleteDate)
            Else
                ' Historical data for options comes from history files
                ' Send data complete date for old options requests
                If ((oResult.dQuotesCompleteDate.Date < Now.Date)) Then

                    .SetDate(2, oResult.dQuotesCompleteDate)

                ElseIf ((oResult.dQuotesCompleteDate.Date = Now.Date) AndAlso (Now.TimeOfDay < (New TimeSpan(17, 15, 0)))) Then

                    'Options should be pulled if date is today before 5:15 P.M.
                    .SetDate(2, oResult.dQuotesCompleteDate.AddDays(-1))
                Else

                    .SetDate(2, oResult.dQuotesCompleteDate)

                End If
            End If

            .SetDate(3, oResult.dQuotesLastUpdated)
            .SetDate(13, oResult.dFundamentalsDate)
            .SetDate(14, oResult.dFundamentalsLastUpdated)
            .SetDate(27, oResult.dFundamentalsHistoryLastUpdated)
            ' The count is always sent; the three arrays are added only when there is at least one
            ' subscription.
            .SetShort(20, nNumSubscriptions)
            If nNumSubscriptions <> 0 Then
                .SetStringArray(21, asArtifactName)
                .SetDateArray(22, adLastDate)
                .SetDateArray(23, adLastUpdateDate)
            End If
            .SetDate(17, oResult.dDataCDDate)
            .SetString(15, oResult.sDBVersion)
            .SetString(16, oResult.sOSVersion)
            .SetShort(4, oResult.nNumFilesRequest)

            'Passing currency cross Symbols Information to the distribtion server
            'To avoid currency cross Symbols not being downloaded if user is exchange subscribed per individual security
            If oResult.nNumFilesRequest > 0 Then
                .SetDateArray(5, oResult.adDateRecorded)
                .SetStringArray(6, oResult.asFileNamesRequest)
                .SetStringArray(9, oResult.asReasonsRequest)

                ReDim abFileType(oResult.nNumFilesRequest - 1)
                For nIndex = 0 To oResult.nNumFilesRequest - 1
                    abFileType(nIndex) = CByte(oResult.anFileTypesRequest(nIndex))
                Next
                .SetByteArray(8, abFileType)
            End If
            .SetByte(24, CBool(oResult.bOmniDataInstalled))
            .SetByte(25, CBool(oResult.bOmniDataFeedSelected))
            ' A default (unset) Date leaves field 26 out of the request.
            If oResult.dSplitsDownloadDate <> Nothing Then .SetDate(26, oResult.dSplitsDownloadDate)
            .SetByte(28, oResult.bDownloadPremiumSubscriptions)
            .SetByte(29, oResult.bDownloadCurrentFundamentals)
            .SetByte(30, oResult.bDownloadHistoricalFundamentals)
            .SetByte(31, oResult.bDownloadOptionsModelingData)
            .SetString(32, oResult.sSubscriptionsToUpdate)
        End With

        ' Process the request and wait for the response structure.

        moConnection.QueueOutput(oRequest)
        moConnection.FlushOutput()
        ' Uses the timeout passed in, which is the caller's for the synchronous form and
        ' mnDownloadTimeout for the threaded one.
        GetInput(moConnection, nTimeout, moDownloadThread, oResponse)

        ' Process error reply.

        If oResponse.Type = enuDataCommand.enuIntErrorReply Then
            nErrorCode = CType(oResponse.GetByte(1), enuNSError)
            sMessage = oResponse.GetString(2)
            Throw GetException(New CNSException(nErrorCode, sMessage))
        End If

        ' Field 10 is the number of files that will follow this reply on the connection; field 11
        ' below is their total byte count for progress reporting.
        oResult.nNumFiles = oResponse.GetInt(10)
        If oResult.nNumFiles = 0 Then
            modOTError.Log("No Updated Files to Download.")
        Else
            modOTError.Log("Downloading {0} Updated Files...", oResult.nNumFiles)
        End If

        ' The server's dates overwrite the request dates in oResult, so the caller can store them
        ' as the new state.
        oResult.dQuotesCompleteDate = oResponse.GetDate(2)
        oResult.dQuotesLastUpdated = oResponse.GetDate(3)

        ' When fundamentals dates are absent, defaults are used: the fundamentals date becomes
        ' 1900-01-01, its last-updated date falls back to that fundamentals date, and the history
        ' last-updated date becomes 1900-01-01.
        If oResponse.FindDate(13) Then
            oResult.dFundamentalsDate = oResponse.GetDate(13)
        Else
            oResult.dFundamentalsDate = New Date(1900, 1, 1)
        End If

        If oResponse.FindDate(14) Then
            oResult.dFundamentalsLastUpdated = oResponse.GetDate(14)
        Else
            oResult.dFundamentalsLastUpdated = oResult.dFundamentalsDate
        End If

        If oResponse.FindDate(27) Then
            oResult.dFundamentalsHistoryLastUpdated = oResponse.GetDate(27)
        Else
            oResult.dFundamentalsHistoryLastUpdated = New Date(1900, 1, 1)
        End If


        ' The subscription list is rebuilt from the reply, so subscriptions the server does not
        ' return are dropped from the caller's collection.
        oResult.colSubscriptions.Clear()

        nNumSubscriptions = oResponse.GetShort(20)
        If nNumSubscriptions <> 0 Then

            asArtifactName = oResponse.GetStringArray(21)
            adLastDate = oResponse.GetDateArray(22)
            adLastUpdateDate = oResponse.GetDateArray(23)

            For nIndex = 0 To nNumSubscriptions - 1
                oResult.colSubscriptions.Add(New CSubscription(asArtifactName(nIndex), adLastDate(nIndex), adLastUpdateDate(nIndex)))
            Next
        End If

        ' Totals are reset per batch. mlNumBytesReceived is updated by the progress handler while
        ' ReceiveFile runs, and its final value is added to the running total after each file.
        mlTotalBytes = oResponse.GetInt(11)
        mlTotalBytesReceived = 0
        For nIndex = 0 To oResult.nNumFiles - 1
            modOTError.Log("Downloading file {0}...", nIndex + 1)
            ' ReceiveFile returns the received file's name and whether it is a zip archive.
            moConnection.ReceiveFile(oResult.sPath, nTimeout, sFileDownloaded, bZip)
            ' Rejects names that resolve outside sPath; for example, "..\x.dat" resolves to the
            ' parent folder and throws.
            If Not IsInsideFolder(oResult.sPath, sFileDownloaded) Then
                Throw GetException(New CNSException(enuNSError.enuInternetError, String.Format("Invalid file name received from the Distribution server: {0}", sFileDownloaded)))
            End If
            modOTError.Log("File {0} ({1} bytes) successfully downloaded.", sFileDownloaded, mlNumBytesReceived)
            mlTotalBytesReceived += mlNumBytesReceived
            If bZip Then
                modOTError.Log("Unzipping file {0}...", sFileDownloaded)
                ' The archive is extracted into the same folder and then deleted, so only its
                ' contents remain.
                CZip.UnZip(oResult.sPath & "\" & sFileDownloaded, oResult.sPath)
                File.Delete(oResult.sPath & "\" & sFileDownloaded)
                modOTError.Log("File {0} successfully unzipped.", sFileDownloaded)
            End If
        Next
        modOTError.Log(sSymType & ": Successfully Downloaded {0} Updated Files.", oResult.nNumFiles)
    End Sub

    ''' <summary>
    ''' Waits for and returns the next non-alert message, holding the writer lock throughout. The
    ''' timeout is measured from entry, so time spent waiting for the lock counts toward it. On
    ''' timeout it disconnects and throws; a dropped connection also throws. When the application
    ''' exit flag is set, the loops end and oInput stays Nothing.
    ''' </summary>
    Private Sub GetInput(ByVal oConn As CConnection, ByVal nTimeout As TimeSpan, ByVal oThread As CThread, ByRef oInput As CBinaryData)
        Dim dStart As Date = Now
        oInput = Nothing

        moSyncLock.AcquireWriterLock()

        Try

            While Not modUtilityMain.goGlobals.gbExit
                While Not oConn.HasPendingCommData And Not modUtilityMain.goGlobals.gbExit
                    If Not oConn.Connected Then Throw GetException(New CNSException(enuNSError.enuServerDisconnect, "Disconnected from Distribution server."))
                    ' With a 30-second timeout and no data after 31 seconds, the session is
                    ' disconnected before the timeout exception is thrown, so later calls see
                    ' mbConnected False.
                    If nTimeout < Date.Now.Subtract(dStart) Then
                        Me.Disconnect(False)
                        Throw GetException(New CNSException(enuNSError.enuTimeout, "Timeout:  No data received from the Distribution server."))
                    End If
                    oConn.AcceptInput(1000)
                    ' Pumps the message loop so a GUI thread waiting here stays responsive.
                    Application.DoEvents()

                    ' Sleeps through the given worker when there is one, else through the current
                    ' thread.
                    If Not oThread Is Nothing Then
                        oThread.Sleep(1)
                    Else
                        Threading.Thread.Sleep(1)
                    End If

                End While

                ' Get the input.
                If Not oConn.GetInput(oInput, True) Then Exit Sub

                ' If it's an alert message, get the next input.
                If oInput.Type <> enuDataCommand.enuAlert Then Exit Sub
            End While
        Finally
            moSyncLock.ReleaseWriterLock()
        End Try
    End Sub

    ''' <summary>
    ''' Both paths are normalized with GetFullPath, and the target must be strictly longer than the
    ''' base folder path and start with it, ignoring case. For folder C:\Data, "a.zip" gives
    ''' C:\Data\a.zip and passes; "..\a.zip" gives C:\a.zip and fails; an empty name fails at once.
    ''' </summary>
    Private Shared Function IsInsideFolder(ByVal sFolder As String, ByVal sFile As String) As Boolean
        If String.IsNullOrEmpty(sFile) Then Return False
        Dim sBase As String = Path.GetFullPath(sFolder & "\")
        Dim sTarget As String = Path.GetFullPath(sFolder & "\" & sFile)
        Return sTarget.Length > sBase.Length AndAlso sTarget.StartsWith(sBase, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Prefixes the message with the host. The type is swapped: a CNSException is wrapped in a
    ''' plain Exception, and any other exception is wrapped in a CNSException, with the original
    ''' kept as the inner exception.
    ''' </summary>
    Private Function GetException(ByVal e As System.Exception) As System.Exception
        Dim eRet As System.Exception

        If TypeOf e Is CNSException Then
            eRet = New System.Exception(msHost & ": " & e.Message, e)
        Else
            eRet = New CNSException(msHost & ": " & e.Message, e)
        End If
        Return eRet
    End Function

    ''' <summary>
    ''' Always passes "US" as the country, whatever market the caller is using.
    ''' </summary>
    Function VendorSymbol(ByVal sSymbol As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As String
        Return modGeneral.VendorSymbol(sSymbol, "US", sExchange, nSymbolType)
    End Function

    ''' <summary>
    ''' Reports overall progress as the finished files' bytes plus the current file's bytes: after a
    ''' first file of 1000 bytes, 250 bytes into the second file the event reports 1250 against
    ''' mlTotalBytes.
    ''' </summary>
    Private Sub moConnection_FileReceiveProgress(ByVal oSender As Object, ByVal lTotalBytes As Long, ByVal lNumBytesTransfered As Long) Handles moConnection.FileReceiveProgress
        mlNumBytesReceived = lNumBytesTransfered
        RaiseEvent TransferProgress(Me, mlTotalBytes, mlTotalBytesReceived + lNumBytesTransfered)
    End Sub

End Class
