' Logs a client into a gateway server picked from an INI list, either on the caller's thread
' through Connect or on a pooled worker thread through BeginConnect and EndConnect, and keeps the
' socket for pings and logout. ConnectInternal tries untried servers in random order until Login
' succeeds. Login sends encrypted credentials, fills a CLoginResult with server lists, admin
' message data and entitlements, and also writes several entitlement flags to goGlobals.
' BeginConnect stores its arguments in fields because the thread entry receives only the result
' object, and moSyncLock serializes every change to the connect thread. After login,
' CheckConnection pings the server and Disconnect stops any pending attempt and then logs out with
' the session cookie.
Option Strict On
Option Explicit On

Imports System.Net
Imports OSUtility.modUtilityMain
Imports System.Threading
Imports System.IO
Imports EldeLin
Imports EldeLin.modOTError
Imports OSUtility
Imports OSUtility.modAppUtils
Imports OSUtility.modSymbolBuild
Imports OSUtility.modDBUtils
Imports OSUtility.modGeneral
Imports OSUtility.modSQLUtils
Imports OSUtility.modDatabase
Imports OSUtility.modSecurity
Imports OSUtility.modConversions

Public Class CGatewayConn
    ''' <summary>
    ''' Completion object for a login attempt that also carries everything the gateway returned;
    ''' Login fills its public fields, and the entitlement helpers below evaluate the entitlement
    ''' list stored in it.
    ''' </summary>
    Public Class CLoginResult
        Inherits CNSAsyncResult

        Public asDistrServers() As String
        Public anDistrPorts() As Integer
        Public anDistrCookies() As Integer
        Public asRTScanServers() As String
        Public anRTScanPorts() As Integer
        Public anRTScanCookies() As Integer
        Public nMessageId As Integer
        Public sAdminMsgTitle As String
        Public sAdminMsgText As String
        Public nMessageFrequency As enuMessageFrequency
        ''' <summary>
        ''' Comma-separated items of the gateway's entitlement string; each item is passed to
        ''' IsEntitledForSubscription or ParseEntitlements, which interpret its format.
        ''' </summary>
        Public asEntitlements() As String
        Public bDisplayAdminMsg As Boolean
        ''' <summary>
        ''' Zero when the login reply carried no customer number.
        ''' </summary>
        Public nCustomerNumber As Integer

        Public Sub New(ByVal oState As Object, ByVal oCallback As AsyncCallback)
            MyBase.New(oState, oCallback)
        End Sub

        ''' <summary>
        ''' Decides whether the admin message should be shown now. An INI switch of 0 suppresses it
        ''' entirely, and so do a cleared display flag or empty text; otherwise the frequency picks
        ''' the test. Always and unknown frequencies compare against the process-wide
        ''' gnAdminMessageId, Once compares against the id last saved by SetMessageDisplayed, and
        ''' Daily or Weekly look only at the saved date, not at the id.
        ''' </summary>
        Public Function MustDisplayMsg() As Boolean
            If LoadIntFromIni(gsDalrizaINI, "Internal", "OmniFeedAdminMsg", 1) = 0 Then Return False
            If bDisplayAdminMsg = False OrElse sAdminMsgText.Length = 0 Then Return False
            Select Case nMessageFrequency
                Case enuMessageFrequency.enuAlways
                    Return (gnAdminMessageId <> nMessageId)
                Case enuMessageFrequency.enuOnce
                    Return (LoadIntFromIni(gsDalrizaINI, "OmniData", "LastAdminMsgId", 0) <> nMessageId)
                Case enuMessageFrequency.enuDaily
                    Dim dPrevMessageDate As Date
                    ' With no saved date, the 1970 default makes the day difference large, so a
                    ' message is shown the first time.
                    dPrevMessageDate = DateStringToUS(LoadStringFromIni(gsDalrizaINI, "OmniData", "LastAdminMsgDate", DateFormatToUS(#1/1/1970#)))
                    Return DateAndTime.DateDiff(DateInterval.Day, dPrevMessageDate, Date.Now.Date, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) >= 1
                Case enuMessageFrequency.enuWeekly
                    Dim dPrevMessageDate As Date
                    dPrevMessageDate = DateStringToUS(LoadStringFromIni(gsDalrizaINI, "OmniData", "LastAdminMsgDate", DateFormatToUS(#1/1/1970#)))
                    ' Counts whole calendar days between two midnights: shown on a Monday, the
                    ' following Sunday gives 6 and returns False, and the Monday after gives 7 and
                    ' returns True.
                    Return DateAndTime.DateDiff(DateInterval.Day, dPrevMessageDate, Date.Now.Date, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) >= 7
                Case Else
                    Return (gnAdminMessageId <> nMessageId)
            End Select
        End Function

        ''' <summary>
        ''' Stores the shown message id and today's date in the INI file, which the Once, Daily and
        ''' Weekly checks read back; gnAdminMessageId, used by the Always check, is not changed
        ''' here.
        ''' </summary>
        Public Sub SetMessageDisplayed()
            SaveStringToIni(gsDalrizaINI, "OmniData", "LastAdminMsgId", nMessageId.ToString)
            SaveStringToIni(gsDalrizaINI, "OmniData", "LastAdminMsgDate", DateFormatToUS(Now.Date))
        End Sub

        ''' <summary>
        ''' Each IsEntitledFor helper asks IsEntitledForSubscription whether the stored entitlement
        ''' list grants the named subscription for the country and symbol type; IsEntitledForOptions
        ''' tries the final flag both ways.
        ''' </summary>
        Public Function IsEntitledForLanraFen(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType) As Boolean
            Return IsEntitledForSubscription(asEntitlements, "OmniScan", Nothing, sCountry, nSymbolType, False)
        End Function

        Public Function IsEntitledForTradeView(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType) As Boolean
            Return IsEntitledForSubscription(asEntitlements, "TradeView", Nothing, sCountry, nSymbolType, False)
        End Function

        Public Function IsEntitledForDalrizaClub(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType) As Boolean
            Return IsEntitledForSubscription(asEntitlements, "DalrizaClub", Nothing, sCountry, nSymbolType, False)
        End Function

        Public Function IsEntitledForStrategyUpload(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType) As Boolean
            Return IsEntitledForSubscription(asEntitlements, "StrategyUpload", Nothing, sCountry, nSymbolType, False)
        End Function

        Public Function IsEntitledForOmniFundsPro(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType) As Boolean
            Return IsEntitledForSubscription(asEntitlements, "OmniFundsPro", Nothing, sCountry, nSymbolType, False)
        End Function


        ''' <summary>
        ''' Grants options access if any of three checks passes: OptionsRT with the final flag
        ''' False, OptionsRT with it True, or OptionsEOD. Evaluation stops at the first success.
        ''' </summary>
        Public Function IsEntitledForOptions(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType) As Boolean
            Return IsEntitledForSubscription(asEntitlements, "OptionsRT", Nothing, sCountry, nSymbolType, False) _
                   OrElse IsEntitledForSubscription(asEntitlements, "OptionsRT", Nothing, sCountry, nSymbolType, True) _
                   OrElse IsEntitledForSubscription(asEntitlements, "OptionsEOD", Nothing, sCountry, nSymbolType, False)
        End Function

        Public Function IsEntitledForOptionsHistory(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType) As Boolean
            Return IsEntitledForSubscription(asEntitlements, "OptionsHistory", Nothing, sCountry, nSymbolType, False)
        End Function

        ''' <summary>
        ''' The US_Stocks check with the final flag set wins over OmniData, so a user holding both
        ''' is not marked for delayed data.
        ''' </summary>
        Public Function IsEntitledForOmniDataDelayed(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType) As Boolean
            'USStocks RT is enough to get data for delayed
            If IsEntitledForSubscription(asEntitlements, "US_Stocks", Nothing, sCountry, nSymbolType, True) Then Return False
            Return IsEntitledForSubscription(asEntitlements, "OmniData", Nothing, sCountry, nSymbolType, False)
        End Function

        ''' <summary>
        ''' Searches every entitlement string for an item that matches the country and symbol type.
        ''' It returns True at the first match and False when nothing matches or the list is empty.
        ''' Funds and indexes are first folded into the stock type, so asking about a fund succeeds
        ''' when a matching stock entitlement exists for that country.
        ''' </summary>
        Public Function IsEntitledForSymbolType(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal bRealTime As Boolean) As Boolean
            Dim nIdx As Integer
            Dim aoItems() As TypeEntitlementItem
            Dim nItemCount As Integer

            bRealTime = False
            If nSymbolType = enuSymbolType.enuSymbolTypeFund OrElse nSymbolType = enuSymbolType.enuSymbolTypeStock OrElse nSymbolType = enuSymbolType.enuSymbolTypeIndex Then nSymbolType = enuSymbolType.enuSymbolTypeStock
            Dim oSearchItem As TypeEntitlementItem = New TypeEntitlementItem(sCountry, nSymbolType, bRealTime)

            For nIdx = 0 To Me.asEntitlements.Length - 1
                Dim sSubscr As String = Nothing, sType As String = Nothing
                Dim bRTOpen As Boolean = False, bSplitRTEOD As Boolean = False
                Dim sExpireDate As String = Nothing

                ' ParseEntitlements splits one entitlement string into its parts and an item
                ' array; only the items and their count are used here.
                Call ParseEntitlements(Me.asEntitlements(nIdx), sSubscr, sType, bRTOpen, bSplitRTEOD, sExpireDate, aoItems, nItemCount)

                If EntitlementExists(aoItems, nItemCount, oSearchItem) = True Then Return True
            Next

            Return False
        End Function
    End Class

    ''' <summary>
    ''' Socket to the current gateway; it is replaced on every connection attempt and set to Nothing
    ''' by Logout.
    ''' </summary>
    Private moConnection As CConnection
    ''' <summary>
    ''' Set True only after a successful login reply; cleared by AbortConnect, by Logout and by any
    ''' failed check in CheckConnection.
    ''' </summary>
    Public mbConnected As Boolean
    ''' <summary>
    ''' Together with the user, password and timeout fields below, holds the arguments that
    ''' BeginConnect stores for ConnectThread, which receives only the result object.
    ''' </summary>
    Private mnEODMode As enuDataMode
    Private msHost As String = ""
    Private msUser As String
    Private msPassword As String
    Private mnTimeout As TimeSpan
    Private mnSymbolType As enuSymbolType
    Private mdLastCompleteDate As Date
    ''' <summary>
    ''' Session cookie from the login reply, sent back in the logout message.
    ''' </summary>
    Private mnCookie As Integer
    Private moConnectThread As CThread
    ''' <summary>
    ''' Guards moConnectThread so that BeginConnect, EndConnect and AbortConnect never start, stop
    ''' or clear it at the same time.
    ''' </summary>
    Private moSyncLock As CNSLock = New CNSLock("", "Gateway Connect Thread Lock", 30000)      'ID 870301
    Private moFileThread As CThread
    Private mdLastUpdate As Date
    ''' <summary>
    ''' Distribution server arrays from the last login. They start empty and are reset to empty
    ''' arrays when a scan-mode login reply omits them.
    ''' </summary>
    Private masDistrServers() As String = New String() {}
    Private manDistrPorts() As Integer = New Integer() {}
    Private manDistrCookies() As Integer = New Integer() {}

    Public ReadOnly Property Host() As String
        Get
            Return msHost
        End Get
    End Property

    ''' <summary>
    ''' Returns the stored array itself, so callers see whatever the latest login assigned.
    ''' </summary>
    Friend ReadOnly Property DistributionServers() As String()  'ID 863305
        Get
            Return masDistrServers
        End Get
    End Property

    Friend ReadOnly Property DistributionServersPorts() As Integer()    'ID 863305
        Get
            Return manDistrPorts
        End Get
    End Property

    Friend ReadOnly Property DistributionServersCookies() As Integer()  'ID 898737
        Get
            Return manDistrCookies
        End Get
    End Property

    ''' <summary>
    ''' Synchronous login on the caller's thread. A fresh result with no state or callback is filled
    ''' by ConnectInternal, and any failure propagates directly to the caller.
    ''' </summary>
    Public Sub Connect(ByVal nEODMode As enuDataMode, ByVal sUser As String, ByVal sPassword As String, ByVal nTimeout As TimeSpan, ByVal bReportErrors As Boolean, ByRef oResult As CLoginResult)
        oResult = New CLoginResult(Nothing, Nothing)
        ConnectInternal(nEODMode, sUser, sPassword, nTimeout, bReportErrors, oResult)
    End Sub

    ''' <summary>
    ''' Starts a login on a pooled thread and returns at once; the caller later passes the result to
    ''' EndConnect. The timeout is fixed at 30 seconds here, whereas Connect takes one from its
    ''' caller.
    ''' </summary>
    Public Function BeginConnect(ByVal nEODMode As enuDataMode, ByVal sUser As String, ByVal sPassword As String, ByVal oCallback As AsyncCallback, ByVal oState As Object) As IAsyncResult
        mnEODMode = nEODMode
        msUser = sUser
        msPassword = sPassword
        mnTimeout = TimeSpan.FromSeconds(30)

        ' Stops any attempt still running, so that only one connect thread exists at a time; this
        ' also clears mbConnected.
        AbortConnect()

        Dim oResult As CLoginResult = New CLoginResult(oState, oCallback)

        moSyncLock.AcquireWriterLock()
        Try
            moConnectThread = New CThread("", "Login Gateway", AddressOf ConnectThread, True)
            ' The result object becomes ConnectThread's state argument, so the worker fills the
            ' same instance the caller holds.
            CThreadPool.AddThread(moConnectThread, oResult)
        Finally
            moSyncLock.ReleaseWriterLock()
        End Try

        Return oResult
    End Function

    ''' <summary>
    ''' Waits for the background login, stops and unregisters its thread, then rethrows any
    ''' exception the worker stored before handing back the filled result.
    ''' </summary>
    Public Sub EndConnect(ByVal oResult As IAsyncResult, ByRef oLoginRes As CLoginResult)

        moSyncLock.AcquireWriterLock()
        Try
            If moConnectThread IsNot Nothing Then
                ' When EndConnect runs on the connect thread itself, for example from the
                ' completion callback, that thread is neither waited on nor stopped, because it is
                ' the caller.
                If moConnectThread.Thread IsNot Thread.CurrentThread Then
                    If oResult.IsCompleted = False Then oResult.AsyncWaitHandle.WaitOne()
                    moConnectThread.StopThread()
                End If
                CThreadPool.RemoveThread(moConnectThread)
                moConnectThread = Nothing
            End If

            ' Rethrows the worker's exception on the caller's thread, so oLoginRes is left
            ' unassigned when the login failed.
            CType(oResult, CNSAsyncResult).CheckForError()
            oLoginRes = CType(oResult, CLoginResult)
        Finally
            moSyncLock.ReleaseWriterLock()
        End Try
    End Sub

    ''' <summary>
    ''' Stops a running connect thread without waiting for it and marks the gateway disconnected;
    ''' only Logout closes the socket.
    ''' </summary>
    Public Sub AbortConnect()
        moSyncLock.AcquireWriterLock()
        Try
            If moConnectThread IsNot Nothing Then
                moConnectThread.StopThread()
                moConnectThread = Nothing
            End If
            mbConnected = False
        Finally
            moSyncLock.ReleaseWriterLock()
        End Try
    End Sub

    ''' <summary>
    ''' The pending attempt is stopped before Logout sends the logout message and closes the socket.
    ''' </summary>
    Public Sub Disconnect()
        AbortConnect()
        Logout()
    End Sub

    ''' <summary>
    ''' Checks a live session by sending a ping stamped with the current time and waiting up to
    ''' nTimeout seconds for the reply. A missing login or a dropped socket throws before anything
    ''' is sent. Inside the Try, a timeout, a send failure or a reply of any type other than the
    ''' logout notification all clear mbConnected and are wrapped in one CNSException.
    ''' </summary>
    Public Sub CheckConnection(ByVal nTimeout As Integer)

        Dim nTimeSpan As TimeSpan = TimeSpan.FromSeconds(nTimeout)

        Dim oData As CBinaryData

        If Not (mbConnected) Then
            Throw GetException(New CNSException(enuNSError.enuNotConnected, "Gateway server not connected."))
        End If

        If Not (moConnection.Connected) Then
            mbConnected = False
            Throw GetException(New CNSException(enuNSError.enuInternetError, "Connection to Gateway server lost."))
        End If

        Dim oOutput As CBinaryData = New CBinaryData
        oOutput.Type = enuBinaryDataType.enuBPing
        oOutput.SetDate(1, Now)
        Try
            moConnection.QueueOutput(oOutput)

            moConnection.ReadInput(nTimeSpan, oData)
            If oData.Type <> enuBinaryDataType.enuBLogoutNotify Then Throw New ApplicationException(String.Format("Unexpected notification ({0}).", oData.Type))

            ' Records the time of the last successful exchange, as Login also does.
            mdLastUpdate = Now
        Catch ex As Exception
            mbConnected = False
            Throw New CNSException("Failed to Communicate with the Gateway Server", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Thread entry for BeginConnect. An abort is swallowed without recording an error; any other
    ''' failure is logged and stored on the result for EndConnect to rethrow. Completion is
    ''' signalled before the callback runs, so a callback that calls EndConnect finds the result
    ''' already completed.
    ''' </summary>
    Protected Sub ConnectThread(ByVal oState As Object)
        Dim oResult As CLoginResult = CType(oState, CLoginResult)

        Try
            ConnectInternal(mnEODMode, msUser, msPassword, mnTimeout, False, oResult)
        Catch ex As Threading.ThreadAbortException
        Catch ex As Exception
            LogException(ex, False)
            oResult.Exception = ex
        End Try

        oResult.SignalCompletion()
        oResult.InvokeCallback()
    End Sub

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Tries gateway servers one at a time in random order until Login succeeds. asGatewayServers
    ''' starts as Nothing and collects every entry already tried, so ReadServerInfoFromINI never
    ''' repeats one and returns False once all are used. A configuration error from an attempt ends
    ''' the loop at once; other failures are logged and the next server is tried. Example: if all
    ''' three listed servers fail, the fourth call finds three tried entries, the loop ends and the
    ''' last failure is thrown with the host prefixed.
    ''' </summary>
    Public Sub ConnectInternal(ByVal nEODMode As enuDataMode, ByVal sUser As String, ByVal sPassword As String, ByVal nTimeout As TimeSpan, ByVal bReportErrors As Boolean, ByRef oResult As CLoginResult)
        Dim asGatewayServers() As String
        Dim nPort As Integer, oLastException As Exception

        ' The loop condition writes the next untried host and port into msHost and nPort; an empty
        ' server list throws a configuration error here, outside the Try.
        Do While ReadServerInfoFromINI(nEODMode, asGatewayServers, msHost, nPort)
            Try
                Dim oAddress As IPAddress
                ' Text that starts with a digit is first parsed as an IP address. If parsing
                ' fails, or the text does not start with a digit, DNS resolution is used and its
                ' first address is taken.
                If Char.IsDigit(msHost.Chars(0)) Then
                    Try
                        oAddress = IPAddress.Parse(msHost)
                    Catch ex As Exception
                        oAddress = (Dns.GetHostEntry(msHost)).AddressList(0)
                    End Try
                Else
                    oAddress = (Dns.GetHostEntry(msHost)).AddressList(0)
                End If
                Dim oServerEndPoint As IPEndPoint = New IPEndPoint(oAddress, nPort)

                moConnection = New CConnection("", oServerEndPoint)
                moConnection.KeepAlive = True
                ' CConnection receives the connect timeout in whole seconds.
                moConnection.ConnectTimeout = CInt(nTimeout.TotalSeconds)
                moConnection.Connect()

                ' Login reads its reply on this new connection; on failure it logs out, which
                ' closes and clears moConnection before the next server is tried.
                Login(nEODMode, sUser, sPassword, nTimeout, oResult)
                Return

            Catch ex As CNSException
                LogException(ex, bReportErrors)
                If ex.ErrorCode = enuNSError.enuConfigError Then
                    Throw
                End If
                oLastException = ex
            Catch ex As Exception
                LogException(ex, bReportErrors)
                oLastException = ex
            End Try
        Loop

        ' No stored exception means no attempt body ever ran.
        If oLastException Is Nothing Then
            Throw GetException(New CNSException(enuNSError.enuConfigError, "Gateway server not available in the configuration file."))
        End If
        Throw GetException(oLastException)
    End Sub

    ''' <summary>
    ''' Sends the login request with triple-DES encrypted credentials and client details, then waits
    ''' for the reply. A reply without an error stores the session cookie, fills oResult with server
    ''' lists, admin message fields and entitlements, writes entitlement flags to goGlobals and
    ''' marks the gateway connected. Any failure, including an error code from the server, is
    ''' logged, the session is logged out and the exception is rethrown.
    ''' </summary>
    Private Sub Login(ByVal nEODMode As enuDataMode, ByVal sUser As String, ByVal sPassword As String, ByVal nTimeout As TimeSpan, ByRef oResult As CLoginResult)
        Dim oInput As CBinaryData
        Dim oError As enuNSError

        Dim oOutput As CBinaryData = New CBinaryData
        oOutput.Type = enuBinaryDataType.enuBLogin

        Dim oMsg As CBinaryData = oOutput
        Call oOutput.SetByteArray(1, modEncryptUtils.EncryptTripleDES(sUser))
        Call oOutput.SetByteArray(2, modEncryptUtils.EncryptTripleDES(sPassword))

        Call oMsg.SetShort(7, 1)
        Call oMsg.SetString(3, GetProductName)                'application
        Call oMsg.SetString(4, GetEXEVersion)                 'version
        Call oMsg.SetString(6, GetAssemblyVersion)            'internal version (different from DLL version to avoid confusion)
        Call oMsg.SetByte(21, CByte(nEODMode))              'EOD = data can be delayed when the market is open
        Call oMsg.SetString(5, OMNIDATA_PROTOCOL_VERSION.ToString())
        Call oMsg.SetString(22, Environment.OSVersion.ToString())
        Call oMsg.SetString(23, gsComputerId)

        ' The request is flushed at once so the wait for the reply below is not held up behind
        ' buffered output.
        moConnection.QueueOutput(oOutput)
        moConnection.FlushOutput()
        Try
            ' moConnectThread is Nothing for a synchronous Connect; GetInput then polls without
            ' putting a thread to sleep.
            GetInput(moConnection, nTimeout, moConnectThread, oInput)

            oError = CType(oInput.GetByte(20), enuNSError)
            If oError = enuNSError.enuNoError Then
                mnCookie = oInput.GetInt(8)

                With oResult
                    ' In real-time scan mode the distribution lists are optional. When the reply
                    ' lacks them, the result fields become Nothing while the instance fields
                    ' become empty arrays.
                    If nEODMode <> enuDataMode.enuRTScans OrElse oInput.ContainsStringArray(9) Then
                        .asDistrServers = oInput.GetStringArray(9)               'IDs 854573, 854667
                        .anDistrPorts = oInput.GetIntArray(11)
                        .anDistrCookies = oInput.GetIntArray(10)
                        masDistrServers = .asDistrServers
                        manDistrPorts = .anDistrPorts
                        manDistrCookies = .anDistrCookies
                    Else
                        .asDistrServers = Nothing
                        .anDistrPorts = Nothing
                        .anDistrCookies = Nothing
                        masDistrServers = New String() {}
                        manDistrPorts = New Integer() {}
                        manDistrCookies = New Integer() {}
                    End If

                    ' Scan server lists are taken whenever the reply contains them, in any mode.
                    If oInput.ContainsStringArray(26) Then
                        .asRTScanServers = oInput.GetStringArray(26)       'ID 861453
                        .anRTScanPorts = oInput.GetIntArray(28)
                        .anRTScanCookies = oInput.GetIntArray(27)          'ID 898737
                    Else
                        .asRTScanServers = Nothing
                        .anRTScanPorts = Nothing
                        .anRTScanCookies = Nothing
                    End If

                    .nMessageId = oInput.GetInt(16)
                    .sAdminMsgTitle = oInput.GetString(15)
                    .sAdminMsgText = oInput.GetString(17)
                    .bDisplayAdminMsg = oInput.GetByte(18) <> 0
                    .nMessageFrequency = CType(oInput.GetByte(19), enuMessageFrequency)

                    Dim sEntitlements As String = oInput.GetString(24)
                    ' Each comma-separated item becomes one entry, which the IsEntitledFor helpers
                    ' just below then check.
                    .asEntitlements = Split(sEntitlements, ",")

                    If oInput.ContainsInteger(29) Then
                        .nCustomerNumber = oInput.GetInt(29)
                    Else
                        .nCustomerNumber = 0
                    End If

                    ' These goGlobals flags are written inside the Try, so an exception from any
                    ' of these checks counts as a failed login and triggers Logout.
                    goGlobals.EntitledForOptions = .IsEntitledForOptions("US", enuSymbolType.enuSymbolTypeOption)
                    goGlobals.EntitledForOptionsHistory = .IsEntitledForOptionsHistory("US", enuSymbolType.enuSymbolTypeOption)

                    ' With OTXpress set, delayed OmniData is never granted, whatever the
                    ' entitlements say.
                    If goGlobals.OTXpress Then
                        goGlobals.EntitledForOmniDataDelayed = False
                    Else
                        goGlobals.EntitledForOmniDataDelayed = .IsEntitledForOmniDataDelayed("US", enuSymbolType.enuSymbolTypeStock)
                    End If
                    goGlobals.TradeViewFeature = .IsEntitledForTradeView("US", enuSymbolType.enuSymbolTypeStock)
                    goGlobals.EntitledForStrategyUpload = .IsEntitledForStrategyUpload("US", enuSymbolType.enuSymbolTypeStock)
                    goGlobals.EntitledForOmniFundsPro = .IsEntitledForOmniFundsPro("US", enuSymbolType.enuSymbolTypeStock)

                End With
                Log("{0}: Successfully connected to the Gateway server ({1}). Entitled for Options={2}, OmniData Delayed={3}", nEODMode, moConnection.RemoteHost, goGlobals.EntitledForOptions, goGlobals.EntitledForOmniDataDelayed)
                mdLastUpdate = Now
                mbConnected = True
            Else
                Log("{0}: Logon into Gateway server ({1}) failed: {2}", nEODMode, moConnection.RemoteHost, CNSException.ErrorCodeToString(oError))
                Throw GetException(New CNSException(oError, CNSException.ErrorCodeToString(oError)))
            End If
        Catch ex As Exception
            Log("{0}: Logon into Gateway server ({1}) failed: {2}", nEODMode, moConnection.RemoteHost, ex.ToString)
            ' Logout sends the logout message, closes the socket and clears mbConnected, so a
            ' failed login leaves no half-open session behind.
            Logout()
            Throw ex     'rethrow ex to display the error message to the user when replace server is used
        End Try
    End Sub

    ''' <summary>
    ''' Sends a logout message carrying the session cookie and pauses 250 ms before closing the
    ''' socket. The Finally block closes and clears the connection and marks it disconnected even
    ''' when sending throws; that exception still propagates afterwards. Does nothing when there is
    ''' no connection.
    ''' </summary>
    Private Sub Logout()
        Dim oOutput As New CBinaryData

        If moConnection IsNot Nothing Then
            Try
                With oOutput
                    .Reset()
                    .Type = enuBinaryDataType.enuBLogout
                    .SetInt(1, mnCookie)
                End With

                moConnection.QueueOutput(oOutput)
                moConnection.FlushOutput()
                System.Threading.Thread.Sleep(250)
            Finally
                If moConnection IsNot Nothing Then moConnection.Disconnect()
                moConnection = Nothing
                mbConnected = False
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Picks a random host:port entry for the given data mode that is not yet in asExceptList,
    ''' appends it there and returns its host and port. Testing set to 0 in the OmniData INI reads
    ''' the list from MSWeb.INI under the user path; any other value reads it from the OmniData INI.
    ''' Returns False once every listed entry has been tried, and throws a configuration error when
    ''' the list is empty.
    ''' </summary>
    Private Function ReadServerInfoFromINI(ByVal nEODMode As modCommDataFeed.enuDataMode, ByRef asExceptList() As String, ByRef sHost As String, ByRef nPort As Integer) As Boolean
        Dim sKey As String
        Dim asGatewayServer() As String

        sKey = Nothing
        If nEODMode = enuDataMode.enuEODSymbol Then
            If LoadIntFromIni(gsOmniDataINI, "Internal", "Testing", 0) = 0 Then
                asGatewayServer = GetStringList(UserAppPath & "\Database\MSWeb.INI", "OmniData", "EODSymbol")
            Else
                asGatewayServer = GetStringList(gsOmniDataINI, "OmniData", "EODSymbol")
            End If
        ElseIf nEODMode = enuDataMode.enuEODBatch Then
            If LoadIntFromIni(gsOmniDataINI, "Internal", "Testing", 0) = 0 Then
                asGatewayServer = GetStringList(UserAppPath & "\Database\MSWeb.INI", "OmniData", "EODBatch")
            Else
                asGatewayServer = GetStringList(gsOmniDataINI, "OmniData", "EODBatch")
            End If
        Else
            If LoadIntFromIni(gsOmniDataINI, "Internal", "Testing", 0) = 0 Then
                asGatewayServer = GetStringList(UserAppPath & "\Database\MSWeb.INI", "OmniData", "Gateway")
            Else
                asGatewayServer = GetStringList(gsOmniDataINI, "OmniData", "Gateway")
            End If
        End If

        If asGatewayServer.Length = 0 Then Throw New CNSException(enuNSError.enuConfigError, "Configuration error: No server's list found or corrupted configuration file.")
        If asExceptList Is Nothing Then
            ' On the first call an empty list is created; ReDim to -1 gives zero elements.
            ReDim asExceptList(-1)
        ElseIf asGatewayServer.Length <= asExceptList.Length Then
            Return False
        End If

        Dim nServer As Integer
        Do
            ' Draws indices until one is found that has not been tried yet; Rnd returns values
            ' below 1, so the index stays within 0 to Length - 1.
            nServer = CInt(Int(asGatewayServer.Length * Rnd()))
        Loop Until Array.IndexOf(asExceptList, asGatewayServer(nServer)) < 0
        sKey = asGatewayServer(nServer)


        ' Grows the list by one element and stores the chosen entry last, so the next call skips
        ' it.
        ReDim Preserve asExceptList(asExceptList.Length)
        asExceptList(asExceptList.Length - 1) = sKey
        ' Each entry must contain a colon. The text before the first colon is the host and the
        ' rest is parsed as the port, so gw1:8000 gives host gw1 and port 8000.
        sHost = sKey.Substring(0, sKey.IndexOf(":"))
        nPort = Integer.Parse(sKey.Substring(sKey.IndexOf(":") + 1))
        Return True
    End Function

    ''' <summary>
    ''' Reads keys named sItemMask1, sItemMask2 and so on until the first missing or empty key, so
    ''' the numbering must have no gaps: with Gateway1, Gateway2 and Gateway4 set, only the first
    ''' two are returned. If no key is found, an empty array is returned.
    ''' </summary>
    Private Function GetStringList(ByVal sFile As String, ByVal sSection As String, ByVal sItemMask As String) As String()
        Dim sItem As String
        Dim nItem As Integer
        Dim asValues() As String
        asValues = New String() {}

        Do
            sItem = LoadStringFromIni(sFile, sSection, sItemMask & (nItem + 1).ToString, "")
            If sItem.Length > 0 Then
                ReDim Preserve asValues(nItem)
                asValues(nItem) = sItem
                nItem = nItem + 1
            End If
        Loop While sItem.Length > 0

        Return asValues
    End Function

    ''' <summary>
    ''' Waits for the next message that is not a logout notification. It polls the connection in
    ''' one-second slices and pumps the UI message loop between polls. It throws if the socket
    ''' drops, or if the total time since entry, counted across all skipped messages, exceeds
    ''' nTimeout.
    ''' </summary>
    Private Sub GetInput(ByVal oConn As CConnection, ByVal nTimeout As TimeSpan, ByVal oThread As CThread, ByRef oInput As CBinaryData)
        Dim nStartTime As DateTime = Now
        oInput = Nothing
        Do While oInput Is Nothing OrElse oInput.Type = enuBinaryDataType.enuBLogoutNotify
            Do While oConn.HasPendingCommData = False
                oConn.AcceptInput(1000)
                If Not (oConn.Connected) Then Throw GetException(New CNSException(enuNSError.enuServerDisconnect, "Disconnected from Gateway server."))
                If nTimeout < DateTime.Now.Subtract(nStartTime) Then Throw GetException(New CNSException(enuNSError.enuTimeout, String.Format("Timeout ({0}):  No data received from the Gateway server.", nTimeout)))
                Application.DoEvents()
                If (oThread IsNot Nothing) Then oThread.Sleep(1)
            Loop
            oConn.GetInput(oInput, True)
        Loop
    End Sub

    ''' <summary>
    ''' Puts the host in front of the message unless the message already contains it, and keeps the
    ''' original as the inner exception. A CNSException is rebuilt with the same class, category,
    ''' source and error code, so callers can still test ErrorCode.
    ''' </summary>
    Private Function GetException(ByVal e As Exception) As Exception
        'Copy from COMMUNICATION, changes: ConnectionId replaced with Host
        Dim oException As Exception
        Dim oNSException As CNSException
        Dim sMessage As String

        If e.Message.Contains(msHost) Then
            sMessage = e.Message
        Else
            sMessage = msHost & ": " & e.Message
        End If

        If TypeOf e Is CNSException Then
            oNSException = CType(e, CNSException)
            oException = New CNSException(oNSException.ExceptionClass, oNSException.Category, oNSException.Source, oNSException.ErrorCode, sMessage, e)
        Else
            oException = New Exception(sMessage, e)
        End If
        Return oException
    End Function

End Class
