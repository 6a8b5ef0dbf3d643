Option Strict On
Option Explicit On

Imports System.Threading
Imports System.Runtime.InteropServices
Imports OSUtility.modUtilityMain
Imports EldeLin
Imports OSUtility

''' <summary>
''' These GUIDs identify the class, its COM interface and its event interface to COM clients.
''' Changing any GUID breaks clients registered against the current values.
''' </summary>
<ComClass("CD7106C9-D07D-4E24-834A-A7AAC97575A5", "BF285AFC-E9EB-494E-B72E-74456D9E311D", "393E7179-ED60-4E25-BD77-170DD6218BD0")> _
Public Class CEODNSData
    Implements IOTDownload, IOTProcessV2, IOmniDataDownload

#Region "Member Variables"
    'Gateway connection object
    Private moGateConn As CGatewayConn
    Private mnLastRetries As Integer

    'Distribution connection object
    Private moDistrConn As CDistributionConn

    'Result yielded while attempting gateway and distribution
    'connections
    Private moLoginResult As CGatewayConn.CLoginResult

    'Connect/Disconnect state
    Private mbConnected As Boolean

    'The result of the last process
    Private moProcessResult As Object

    'Whether a process is pending
    Private mbProcessPending As Boolean

    'Whether there is a call canceling the process
    Private mbCanceled As Boolean

    'Textual status message
    Private msStatusMessage As String

    'User Id and Password
    Private msUser As String
    Private msPassword As String

    'Timeout in secs
    Private mnTimeout As TimeSpan

    'Number of times to retry a download on error
    Private mnNumRetries As Integer

    'Number of times to retry getting the quotes 
    Private mnNumGetQuoteTrials As Integer = 5


    'Number of times to retry logging in to the server
    Private mnNumLoginRetries As Integer

    'Indicates whether the initialize method has been called
    Private mbInitialized As Boolean

    'Distribution Servers
    Private masDistrServers() As String
    Private manDistrPorts() As Int32
    Private manDistrCookies() As Int32
#End Region

#Region "Public Interfaces"

    '********************************************************************************
    '* Property:   Busy
    '* Type:       Public Interface
    '* Purpose:    Indicates whether the component is performing a lengthy operation
    '*             and thus cannot take new requests.
    '* Parameters:
    '********************************************************************************
    Public ReadOnly Property Busy() As Boolean Implements IOmniDataDownload.Busy
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' This is the same flag that ProcessIsPending returns.
                Return mbProcessPending

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, _
                                    ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeInfo, False)
            End Try

        End Get
    End Property

    '********************************************************************************
    '* Property:   Connected
    '* Type:       Public Interface
    '* Purpose:    Indicates whether the component is connected
    '* Parameters:
    '********************************************************************************
    Public ReadOnly Property Connected() As Boolean Implements IOTDownload.Connected, IOmniDataDownload.Connected
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return mbConnected

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, _
                                    ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeInfo, False)
            End Try

        End Get
    End Property
    Public ReadOnly Property VendorName() As String Implements IOTDownload.VendorName, IOmniDataDownload.VendorName
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return "OmniData"

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, _
                                    ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeInfo, False)
            End Try

        End Get
    End Property

    Friend ReadOnly Property NumDistributionServers() As Integer
        Get
            Return masDistrServers.Length
        End Get
    End Property
    ''' <summary>
    ''' nIndex selects the same entry in all three parallel arrays, and it must be below
    ''' NumDistributionServers.
    ''' </summary>
    Friend Sub GetDistributionServer(ByVal nIndex As Integer, ByRef sServerAddress As String, ByRef nPort As Integer, _
                                    ByRef nCookie As Integer)
        sServerAddress = masDistrServers(nIndex)
        nPort = manDistrPorts(nIndex)
        nCookie = manDistrCookies(nIndex)
    End Sub
    Public ReadOnly Property QuotesSeperate() As Boolean Implements IOTDownload.QuotesSeperate, IOmniDataDownload.QuotesSeperate
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return True

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, _
                                    ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeInfo, False)
            End Try
        End Get
    End Property
    '********************************************************************************
    '* Method:     Initialize
    '* Type:       Public Interface
    '* Purpose:    Initializes the component. This method must be called prior to all
    '*             others, in most cases immediately after instantiating the object.
    '* Parameters:
    '*    sUser - User Id
    '*    sPassword - Password
    '*    nTimeout - Socket timeout in secs
    '*    nRetries - Number of times to retry a download on error
    '*    nLoginRetries - Number of times to retry logins on connects/reconnects
    '********************************************************************************
    Public Overloads Sub Initialize(ByVal sUser As String, ByVal sPassword As String, _
                                    ByVal nTimeout As Short, ByVal nRetries As Short, _
                                    ByVal nLoginRetries As Short) _
                        Implements IOTDownload.Initialize, _
                                    IOmniDataDownload.Initialize
        Dim sNativeInfo As String = String.Empty
        Try
            InitializeInternal(sUser, sPassword, nTimeout, nRetries, nLoginRetries, True)

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, _
                                ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeInfo, False)
        End Try
    End Sub

    '********************************************************************************
    '* Method:     Connect
    '* Type:       Public Interface
    '* Purpose:    Connects with the gateway and distribution servers
    '* Parameters:
    '********************************************************************************
    Public Overloads Function Connect() As Boolean Implements IOTDownload.Connect, IOmniDataDownload.Connect

        Dim sNativeInfo As String = String.Empty
        Try
            Return ConnectEx(False)

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, _
                                ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeInfo, False)
        End Try
    End Function

    '********************************************************************************
    '* Method:     Disconnect
    '* Type:       Public Interface
    '* Purpose:    Disconnects from gateway and distribution servers
    '* Parameters:
    '********************************************************************************
    Public Sub Disconnect() Implements IOTDownload.Disconnect, IOmniDataDownload.Disconnect

        If mbConnected Then
            Try
                'Disconnect from the distribution server
                moDistrConn.Disconnect(True)
                'Disconnect from the gateway server
                moGateConn.Disconnect()

                ' Reached only when both disconnect calls succeed. Clearing the cancel flag and
                ' the status gives the next operation a clean start.
                mbConnected = False
                mbCanceled = False
                msStatusMessage = ""

            Catch e As Exception
                SetStatusMsg(e.Message)
                ' mbConnected is cleared even when a disconnect call fails, so the next operation
                ' always logs in again. The error text stays as the status message.
                mbConnected = False
                CheckException(e, False, mbGenerateRunTimeErrors, TL("OmniData Disconnect Error"))
            End Try
        End If
    End Sub

    '********************************************************************************
    '* Method:     GetHistory
    '* Type:       Public Interface
    '* Purpose:    Gets the history for the given symbol in the given daterange for
    '*             the given symbol
    '* Parameters:
    '*    sSymbol - Symbol to get history
    '*    sExchange - Exchange code (e.g., N)
    '*    nType - Asset type (e.g., enuStock)
    '*    dStartDate - Start date
    '*    dEndDate - End date
    '*    nNumRecs - Number of records returned
    '*    adDate - Dates returned
    '*    *::Open - Open prices returned
    '*    *::High - High prices returned
    '*    *::Low - Low prices returned
    '*    *::Close - Close prices returned
    '*    *::Volume - Volume prices returned
    '*    *::OpenInt - Open int prices returned
    '********************************************************************************
    Public Function GetHistory(ByVal sSymbol As String, ByVal sExchange As String, _
                        ByVal nType As enuSymbolType, _
                        ByVal dStartDate As Date, ByVal dEndDate As Date, _
                        ByRef nNumRecs As Short, ByRef adDate() As Date, _
                        ByRef afOpen() As Single, ByRef afHigh() As Single, _
                        ByRef afLow() As Single, ByRef afClose() As Single, _
                        ByRef afVolume() As Single, ByRef afOpenInt() As Single) As Boolean _
                    Implements IOTDownload.GetHistory

        Return GetHistoryEx(sSymbol, sExchange, "US", nType, dStartDate, dEndDate, _
                            nNumRecs, adDate, _
                            afOpen, afHigh, afLow, _
                            afClose, afVolume, afOpenInt)
    End Function


    Public Function GetHistoryEx(ByVal sSymbol As String, ByVal sExchange As String, _
                                 ByVal sCountry As String, ByVal nType As enuSymbolType, _
                                 ByVal dStartDate As Date, ByVal dEndDate As Date, ByRef nNumRecs As Short, _
                                 ByRef adDate() As Date, ByRef afOpen() As Single, ByRef afHigh() As Single, _
                                 ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, _
                                 ByRef afOpenInt() As Single) As Boolean Implements IOmniDataDownload.DownloaHistory
        Dim nTimeout As TimeSpan

        nTimeout = mnTimeout

        If Not mbInitialized Then
            Throw New CNSException(enuNSError.enuNotInitialized)
        End If

        ' Set before connecting. The nested ConnectEx clears it in its Finally, and
        ' ResetProcessStatus below sets it again.
        mbProcessPending = True

        Try
            Dim sVendorSymbol As String
            Dim i As Integer

            CheckConnection(10)

            'Connect with gateway and distribution servers
            If Not mbConnected Then
                If Not ConnectEx(True) Then
                    Return False
                End If
            End If

            'Reset May25 - it is possible that an Options Chain operation Would have
            'been run and Would have set these flags to true.
            ResetProcessStatus()

            sVendorSymbol = VendorSymbol(sSymbol, sExchange, nType)

            'Get the history
            For i = 0 To mnNumRetries - 1

                ' Each retry reuses the open connection and gets the full nTimeout.
                ' GetHistoryInternal returns False for ordinary errors. It throws only for a user
                ' abort or when mbGenerateRunTimeErrors is set, and either case leads to the Catch
                ' below.
                If GetHistoryInternal(sVendorSymbol, "US", sExchange, nType, dStartDate, dEndDate, _
                    nNumRecs, adDate, afOpen, afHigh, afLow, afClose, afVolume, afOpenInt, nTimeout) Then
                    moProcessResult = True
                    Return True
                End If

            Next i

        Catch ex As Exception
            modOTError.LogException(ex, True)
            SetStatusMsg(ex.Message)
            moProcessResult = False
            ' An error that escapes the retries drops both connections, so the next call logs in
            ' again.
            Disconnect()
            CheckException(ex, True, mbGenerateRunTimeErrors, TL("OmniData History Error"))
        Finally
            mbProcessPending = False
        End Try

        ' Reached when every retry returned False or CheckException did not rethrow.
        ' moProcessResult is False in both cases.
        Return False
    End Function
    Public Function GetQuotesV1(ByVal nNumSymbols As Short, ByRef asSymbols() As String, _
                                ByRef asExchange() As String, ByRef anSymbolType() As enuSymbolType, _
                                ByVal dQuoteDate As Date, ByRef abSuccess() As Boolean, _
                                ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, _
                                ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afOpenInt() As Single) _
                            As Boolean Implements IOTDownload.GetQuote

        ' Every symbol gets country "US" and the same quote date. With nNumSymbols 0, both arrays
        ' are empty.
        Dim asCountry(nNumSymbols - 1) As String, adQuoteDate(nNumSymbols - 1) As Date
        Dim i As Integer

        For i = 0 To nNumSymbols - 1
            asCountry(i) = "US"
            adQuoteDate(i) = dQuoteDate
        Next

        ' Bid and ask are passed as Nothing. GetQuotes fills only these temporary references, so
        ' callers of this overload receive no bid or ask arrays.
        Return GetQuotesEx(nNumSymbols, asSymbols, asCountry, asExchange, anSymbolType, _
                           adQuoteDate, abSuccess, afOpen, afHigh, afLow, afClose, afVolume, afOpenInt, Nothing, Nothing)
    End Function

    '********************************************************************************
    '* Method:     GetQuotes
    '* Type:       Public Interface
    '* Purpose:    Gets the quote for the given symbol in the given daterange for
    '*             the given symbol
    '* Parameters:
    '*    nNumSymbols - Number of symbols
    '*    asSymbols - Symbols
    '*    asExchange - Exchange Codes (the size of the array may exceed the number
    '*                 of symbols if not all symbols are of the same type. Thus, the
    '*                 meaning of each element in icSymTaken).
    '*    anSymbolType - Asset types (the size of the array may exceed the number
    '*                 of symbols if not all symbols are of the same type. Thus, the
    '*                 meaning of each element in icSymTaken).
    '*    dQuoteDate - Quote dates
    '*    afOpen - Open prices returned by the function
    '*    afHigh - High prices returned by the function
    '*    afLow - Low prices returned by the function
    '*    afClose - Close prices returned by the function
    '*    afVolume - Volume prices returned by the function
    '*    afOpenInt - Open int prices returned by the function
    '********************************************************************************
    Public Function GetQuotesEx(ByVal nNumSymbols As Short, ByRef asSymbols() As String, ByRef asCountry() As String, _
                                ByRef asExchange() As String, ByRef anSymbolType() As enuSymbolType, _
                                ByVal adQuoteDate() As Date, ByRef abSuccess() As Boolean, ByRef afOpen() As Single, _
                                ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, _
                                ByRef afVolume() As Single, ByRef afOpenInt() As Single, ByRef afBid() As Single, _
                                ByRef afAsk() As Single) As Boolean Implements IOmniDataDownload.DownloadQuotes

        Dim nTimeout As TimeSpan, nIndex As Integer
        ' Each quote attempt waits a fixed three minutes, not the configured timeout.
        nTimeout = TimeSpan.FromMinutes(3)

        If Not mbInitialized Then
            Throw New CNSException(enuNSError.enuNotInitialized)
        End If

        CheckConnection(10)

        'connect with gateway and distribution servers
        If Not mbConnected Then
            If Not ConnectEx(True) Then
                Return False

            End If
        End If
        Try
            Dim asVendorSymbols() As String

            ResetProcessStatus()

            ' Both arrays are sized to asSymbols.Length. asCountry is ByRef, so the caller's array
            ' is replaced. Only the first nNumSymbols entries are filled. An nNumSymbols larger
            ' than any input array throws IndexOutOfRangeException in the loop below.
            ReDim asVendorSymbols(asSymbols.Length - 1)
            ReDim asCountry(asSymbols.Length - 1)

            For nIndex = 0 To nNumSymbols - 1
                'Reset May25 - Shifted to top of loop - it could be that a previous
                'get quote operation in this method was unsuccessful for some symbols. The paramteres
                'for such symbols should not be used for this round.
                asCountry(nIndex) = "US"
                asVendorSymbols(nIndex) = VendorSymbol(DirectCast(asSymbols.GetValue(nIndex), String), _
                                                       DirectCast(asExchange.GetValue(nIndex), String), _
                                                       DirectCast(anSymbolType.GetValue(nIndex), _
                                                       enuSymbolType))
            Next

            'Get the quotes
            For nIndex = 0 To mnNumRetries - 1

                ' On success the output arrays are replaced by those of the result. A failed
                ' attempt leaves them as they were.
                If GetQuotes(nNumSymbols, asVendorSymbols, asCountry, asExchange, anSymbolType, _
                             adQuoteDate, abSuccess, afOpen, afHigh, afLow, _
                             afClose, afVolume, afOpenInt, afBid, afAsk, nTimeout) Then
                    moProcessResult = True
                    Return True
                End If

            Next nIndex

        Catch ex As Exception
            modOTError.LogException(ex, True)
            SetStatusMsg(ex.Message)
            moProcessResult = False
            Disconnect()
            CheckException(ex, True, mbGenerateRunTimeErrors, TL("OmniData Quote Error"))
        Finally
            mbProcessPending = False
        End Try

        Return False
    End Function

    Public Function GetQuote(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
                                    ByVal dQuoteDate As Date, ByRef fOpen As Single, ByRef fHigh As Single, _
                                    ByRef fLow As Single, ByRef fClose As Single, ByRef fVolume As Single, _
                                    ByRef fOpenInt As Single, ByRef fBid As Single, ByRef fAsk As Single) As Boolean Implements IOmniDataDownload.DownloadQuote
        Dim nIndex As Integer

        If Not mbInitialized Then
            Throw New CNSException(enuNSError.enuNotInitialized)
        End If

        CheckConnection(10)

        'connect with gateway and distribution servers
        If Not mbConnected Then
            If Not ConnectEx(True) Then
                Return False
            End If
        End If
        Try
            Dim sVendorSymbol As String

            ResetProcessStatus()

            sVendorSymbol = VendorSymbol(sSymbol, sExchange, nSymbolType)

            'Get the quotes
            For nIndex = 0 To mnNumRetries - 1
                ' GetSingleQuoteDirect is synchronous and does not go through WaitResult, so this
                ' class checks neither the timeout nor Cancel while it runs. A quote the server
                ' reports as unsuccessful counts as a failed attempt and is retried.
                If GetSingleQuoteDirect(sVendorSymbol, sCountry, sExchange, nSymbolType, dQuoteDate, fOpen, fHigh, fLow, fClose, _
                        fVolume, fOpenInt, fBid, fAsk) Then
                    moProcessResult = True
                    Return True

                End If
            Next nIndex

        Catch ex As Exception
            modOTError.LogException(ex, True)
            SetStatusMsg(ex.Message)
            moProcessResult = False
            Disconnect()
            CheckException(ex, True, mbGenerateRunTimeErrors, TL("OmniData Quote Error"))
        Finally
            mbProcessPending = False
        End Try

        Return False
    End Function



    '********************************************************************************
    '* Method:     VendorSymbol
    '* Type:       Public Interface
    '* Purpose:    Converts a symbol into the format used by the vendor
    '* Parameters:
    '*    sSymbol - Symbol
    '*    sExchange - Exchange
    '*    nSymbolType - Symbol type
    '********************************************************************************
    Public Function VendorSymbol(ByVal sSymbol As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As String Implements IOTDownload.VendorSymbol, _
                                                                                    IOmniDataDownload.VendorSymbol
        Dim sNativeInfo As String = String.Empty
        Try
            ' The vendor symbol is always built for country "US".
            Return modGeneral.VendorSymbol(sSymbol, "US", sExchange, nSymbolType)

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, _
                                ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeInfo, False)
        End Try

    End Function

    'Function intended for normal and automatic history download
    Public Function GetHistoryEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, _
                             ByVal nType As enuSymbolType, ByVal dStartDate As Date, ByVal dEndDate As Date, _
                             ByVal nNumTrials As Integer, ByRef nNumRecs As Integer, ByRef adDate() As Date, ByRef afOpen() As Single, _
                             ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, _
                             ByRef afVolume() As Single, ByRef afOpenInt() As Single, ByRef bReload As Boolean) _
                             As Boolean

        If Not mbInitialized Then
            Throw New CNSException(enuNSError.enuNotInitialized, "OmniData Download Component Not Initialized")
        End If

        CheckConnection(10)

        ' The bounds are inclusive, so this runs nNumTrials + 1 times. A value of 2 gives three
        ' attempts and 0 gives one. A negative value gives none, and the function returns False.
        For nIndex As Integer = 0 To nNumTrials
            'connect with gateway and distribution servers
            If Not mbConnected Then
                If Not ConnectEx(True) Then
                    Return False
                End If
            End If
            Try

                Dim oHistoryResult As CDistributionConn.CHistoryResult

                ResetProcessStatus()

                ' sSymbol goes to the server as given, without VendorSymbol. A False return ends
                ' the call at once with nNumRecs 0 and no further trial.
                If Not moDistrConn.GetHistory(sSymbol, sCountry, sExchange, nType, dStartDate, dEndDate, oHistoryResult) Then
                    nNumRecs = 0
                    Return False
                End If

                With oHistoryResult
                    nNumRecs = .nNumRecs
                    adDate = .adDate
                    afOpen = .afOpen
                    afHigh = .afHigh
                    afLow = .afLow
                    afClose = .afClose
                    afVolume = .afVolume
                    bReload = .bReload

                    If .bReload Then
                        SetStatusMsg("RELOAD:" & sSymbol)
                    Else
                        SetStatusMsg("")
                    End If
                End With

                'Dimension the open int array since this vendor does not 
                'provide open int values
                ReDim afOpenInt(nNumRecs - 1)
                Return True

            Catch e As Exception
                modOTError.LogException(e, False)
                ' Each failed trial disconnects, so the next pass logs in again before retrying.
                ' Only the last trial's error is reported; earlier ones are only logged.
                Disconnect()
                If nIndex = nNumTrials Then
                    SetStatusMsg(e.Message)
                    CheckException(e, True, mbGenerateRunTimeErrors, TL("OmniData History Error"))
                    Return False
                End If
            Finally
                ' Runs after every trial, including the one that returns. mbProcessPending is
                ' therefore False between trials until ResetProcessStatus sets it again.
                mbProcessPending = False
            End Try
        Next
    End Function
    Public Function DownloadOptionableHistory(ByVal sSymbol As String, sCountry As String, ByVal sExchange As String, ByVal nType As enuSymbolType, _
            ByVal dStartDate As Date, ByVal dEndDate As Date, ByRef nNumRecs As Integer, _
            ByRef atHistory() As TypeOptionableHistoryRecord) As Boolean Implements IOmniDataDownload.DownloadOptionableHistory
        Dim nTimeout As TimeSpan

        nTimeout = mnTimeout

        If Not mbInitialized Then
            Throw New CNSException(enuNSError.enuNotInitialized)
        End If
        mbProcessPending = True
        Try
            Dim sVendorSymbol As String
            Dim i As Integer

            CheckConnection(10)

            'Connect with gateway and distribution servers
            If Not mbConnected Then
                If Not ConnectEx(True) Then
                    Return False
                End If
            End If

            ResetProcessStatus()
            sVendorSymbol = VendorSymbol(sSymbol, sExchange, nType)
            For i = 0 To mnNumRetries - 1
                If DownloadOptionableHistoryInternal(sVendorSymbol, sCountry, sExchange, nType, dStartDate, dEndDate, nNumRecs, atHistory, nTimeout) Then
                    moProcessResult = True
                    Return True
                End If
            Next i
        Catch ex As Exception
            modOTError.LogException(ex, True)
            SetStatusMsg(ex.Message)
            moProcessResult = False
            Disconnect()
            CheckException(ex, True, mbGenerateRunTimeErrors, TL("OmniData Optionable History Error"))
        Finally
            mbProcessPending = False
        End Try

        Return False
    End Function
#End Region

#Region "Process Members"
    '********************************************************************************
    '* Property:   ProcessResult
    '* Type:       Public Interface
    '* Purpose:    Result of the last process 
    '* Parameters:
    '********************************************************************************
    Public ReadOnly Property ProcessResult() As Object Implements IOTProcessV2.ProcessResult
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return moProcessResult

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, _
                                    ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeInfo, False)
            End Try

        End Get
    End Property

    '********************************************************************************
    '* Property:   StatusMessage
    '* Type:       Public Interface
    '* Purpose:    Textual status of the current (or last) process
    '* Parameters:
    '********************************************************************************
    Public ReadOnly Property StatusMessage() As String Implements IOTProcessV2.StatusMessage
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return msStatusMessage

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, _
                                    ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeInfo, False)
            End Try
        End Get
    End Property

    '********************************************************************************
    '* Property:   PercentDone
    '* Type:       Public Interface
    '* Purpose:    Percentage done for the current/last process
    '* Parameters:
    '********************************************************************************
    Public ReadOnly Property PercentDone() As Short Implements IOTProcessV2.PercentDone
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' Always 100, because progress within an operation is not tracked.
                Return 100

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, _
                                    ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeInfo, False)
            End Try

        End Get
    End Property

    '********************************************************************************
    '* Method:     Cancel
    '* Type:       Public Interface
    '* Purpose:    Cancels the current process
    '* Parameters:
    '********************************************************************************
    Public Sub Cancel() Implements IOTProcessV2.Cancel
        Dim sNativeInfo As String = String.Empty
        Try
            ' Only sets a flag. WaitResult sees it on its next poll and throws enuUserAbort, which
            ' CheckAbortException always lets out of the retry loops.
            mbCanceled = True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, _
                                ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeInfo, False)
        End Try

    End Sub

    '********************************************************************************
    '* Method:     ProcessIsPending
    '* Type:       Public Interface
    '* Purpose:    Returns true if a process is pending
    '* Parameters:
    '********************************************************************************
    Public Function ProcessIsPending() As Boolean Implements IOTProcessV2.ProcessIsPending

        Dim sNativeInfo As String = String.Empty
        Try
            Return mbProcessPending

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, _
                                ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeInfo, False)
        End Try
    End Function
#End Region

#Region "Other Properties"
    Friend ReadOnly Property User() As String
        Get
            Return msUser
        End Get
    End Property
    Friend ReadOnly Property Password() As String
        Get
            Return msPassword
        End Get
    End Property
    Friend ReadOnly Property Timeout() As Short
        Get
            ' Converts back to whole seconds. The value came from a Short in InitializeInternal,
            ' so it fits.
            Return CShort(mnTimeout.TotalSeconds)
        End Get
    End Property
    Friend ReadOnly Property Retries() As Integer
        Get
            Return mnNumRetries
        End Get
    End Property
    Friend ReadOnly Property LoginRetries() As Integer
        Get
            Return mnNumLoginRetries
        End Get
    End Property
    '********************************************************************************
    '* Property:   GatewayAddress, DistributionAddress
    '* Type:       Public Interface
    '* Purpose:    Get address of the gateway and distr servers
    '* Parameters:
    '********************************************************************************
    Public ReadOnly Property GatewayAddress() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return moGateConn.Host

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, _
                                    ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeInfo, False)
            End Try

        End Get
    End Property
    Public ReadOnly Property DistributionAddress() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return moDistrConn.Host

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, _
                                    ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeInfo, False)
            End Try
        End Get
    End Property
    Friend ReadOnly Property LoginResult() As CGatewayConn.CLoginResult
        Get
            Return moLoginResult
        End Get
    End Property
    '********************************************************************************
    '* Property:   GenerateRunTimeErrors
    '* Type:       Public Interface
    '* Purpose:    Indicates whether component generates Run Time Errors and does
    '*             not present messages
    '* Parameters:
    '********************************************************************************
    Private mbGenerateRunTimeErrors As Boolean
    Public Property GenerateRunTimeErrors() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return mbGenerateRunTimeErrors

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, _
                                    ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbGenerateRunTimeErrors = Value
        End Set
    End Property

#End Region

#Region "Private And Friends"

    '********************************************************************************
    '* Procedure:  ConnectEx
    '* Type:       Method
    '* Purpose:    Connects with the gateway and distribution servers
    '* Parameters:
    '********************************************************************************
    Public Function ConnectEx(ByVal bDisplayError As Boolean) As Boolean
        Dim bDisplayMsg As Boolean, enumMsgFrequency As enuMessageFrequency
        Dim nTimeout As TimeSpan

        nTimeout = mnTimeout

        If Not mbInitialized Then
            Throw New CNSException(enuNSError.enuNotInitialized)
        End If

        ' Tears down any open links first, so a reconnect always runs both logins from the start.
        ' Disconnect does nothing while mbConnected is False.
        Disconnect()

        ' msUser must not be Nothing here. A blank or whitespace-only id stops the connect before
        ' any network call. Without mbGenerateRunTimeErrors a modal message box is shown, even
        ' when bDisplayError is False.
        If (msUser.Trim().Length = 0) Then
            Dim sErrorMsg As String = TL("User Id not set. Please set the User Id properly and try again.")
            If mbGenerateRunTimeErrors Then
                Throw New CException(sErrorMsg)
            End If
            MsgBox(sErrorMsg, MsgBoxStyle.Exclamation, "OmniData Settings Error")
            Return False
        End If

        InitializeGlobals(False, False, False)
        ' ResetProcessStatus sets mbProcessPending, and the Finally below clears it. After a
        ' nested call from a download method, the flag is therefore False until that method resets
        ' it.
        ResetProcessStatus()

        Try
            Dim nIndex As Integer

            'connect with gateway and distribution servers
            For nIndex = 0 To mnNumLoginRetries - 1
                ' ConnectInternal returns False instead of throwing for most errors, which is what
                ' lets this loop retry. mnNumLoginRetries is at least 1, so one attempt is always
                ' made.
                If ConnectInternal(nTimeout, bDisplayError, bDisplayMsg, enumMsgFrequency) Then
                    If bDisplayMsg Then
                        ' The title and text come from the global fields filled in by
                        ' ConnectInternal. The form is shown only after both logins succeed, and
                        ' before mbConnected is set.
                        Dim oAdmFrm As New frmAdminMessage
                        oAdmFrm.DisplayMessage(gsAdminMessageTitle, gsAdminMessageText)
                        oAdmFrm.Dispose()
                    End If
                    mbConnected = True
                    moProcessResult = True

                    Return True
                End If
            Next nIndex

        Catch ex As Exception
            modOTError.LogException(ex, True)
            SetStatusMsg(ex.Message)
            mbConnected = False
            moProcessResult = False

            CheckException(ex, bDisplayError, mbGenerateRunTimeErrors, TL("OmniData Connect Error"))
        Finally
            mbProcessPending = False
        End Try

        ' Reached when every login attempt returned False. mbConnected stays False from the
        ' Disconnect at the top.
        Return False
    End Function

    '********************************************************************************
    '* Procedure:  ConnectInternal
    '* Type:       Method
    '* Purpose:    Connects with the gateway and distribution servers
    '*             nTimeout: The timespan allotted to the connection
    '*             bDisplayError: Flag indicating whether errors are to be displayed
    '* Parameters: bDisplayMsg - Admin message is present to be displayed
    '*             nFrequency - Frequency of admin message
    '*             Boolean value indicating whether or not the connection succeeded
    '********************************************************************************
    Private Function ConnectInternal(ByVal nTimeout As TimeSpan, ByVal bDisplayError As Boolean, ByRef bDisplayMsg As Boolean, _
                                        ByRef nFrequency As enuMessageFrequency) As Boolean
        Dim oResult As IAsyncResult

        'Access our gateway server
        Try
            'Spawn a login asynchronously
            If nTimeout.CompareTo(TimeSpan.FromSeconds(0)) < 0 Then
                ' A negative timeout is rejected before any request is sent. Zero is allowed and
                ' fails in WaitResult unless the login has already completed at the first poll.
                Throw New CNSException(enuNSError.enuTimeout)
            End If
            ' The gateway and distribution stages each get the full nTimeout. With 20 s, the whole
            ' login can take about 40 s.
            oResult = moGateConn.BeginConnect(enuDataMode.enuEODSymbol, msUser, msPassword, Nothing, Me)
            WaitResult(oResult, nTimeout)
            ' EndConnect fills moLoginResult. The distribution stage below takes its server
            ' address, port and cookie from it.
            moGateConn.EndConnect(oResult, moLoginResult)
            bDisplayMsg = moLoginResult.MustDisplayMsg()
            nFrequency = moLoginResult.nMessageFrequency
            If bDisplayMsg Then
                gsAdminMessageTitle = moLoginResult.sAdminMsgTitle
                gsAdminMessageText = moLoginResult.sAdminMsgText
                gnAdminMessageId = moLoginResult.nMessageId
                ' The message is marked as displayed here, before ConnectEx actually shows the
                ' form.
                moLoginResult.SetMessageDisplayed()
            End If
            SetStatusMsg("Login to the gateway server succeeded.")

        Catch ex As Exception
            modOTError.LogException(ex, True)
            ' The pending gateway connect is aborted before the error is reported and False is
            ' returned; ConnectEx's loop then decides whether to try again.
            moGateConn.AbortConnect()
            SetStatusMsg(ex.Message)
            CheckException(ex, bDisplayError, mbGenerateRunTimeErrors, TL("OmniData Connect Error"))
            ' Reached only when CheckException did not throw.
            Return False
        End Try

        'Access our distribution server
        Try
            ' Only entry 0 of the server, port and cookie lists from the gateway is used. An empty
            ' list throws in the call below and is handled like any failed login.
            If nTimeout.CompareTo(TimeSpan.FromSeconds(0)) < 0 Then
                Throw New CNSException(enuNSError.enuTimeout)
            End If

            'Spawn a login asynchronously
            oResult = moDistrConn.BeginConnect(moLoginResult.asDistrServers(0), moLoginResult.anDistrPorts(0), _
                                    enuDataMode.enuEODSymbol, msUser, moLoginResult.anDistrCookies(0), Nothing, Me)
            WaitResult(oResult, nTimeout)
            moDistrConn.EndConnect(oResult)
            SetStatusMsg("Login to the distribution server succeeded.")

        Catch ex As Exception
            modOTError.LogException(ex, True)
            moDistrConn.AbortConnect()
            SetStatusMsg(ex.Message)
            CheckException(ex, bDisplayError, mbGenerateRunTimeErrors, TL("OmniData Connect Error"))
            Return False
        End Try

        Return True
    End Function

    '********************************************************************************
    '* Procedure:  InitializeInternal
    '* Type:       Method
    '* Purpose:    Initializes the component member variables
    '********************************************************************************
    Friend Sub InitializeInternal(ByVal sUser As String, ByVal sPassword As String, _
                                    ByVal nTimeout As Short, ByVal nRetries As Short, _
                                    ByVal nLoginRetries As Short, ByVal bCheckEntitlements As Boolean)

        msUser = sUser
        msPassword = sPassword

        ' The timeout is in whole seconds: 30 becomes 00:00:30, and the Timeout property turns it
        ' back into 30. A negative value is kept, and it makes the next connect fail with a
        ' timeout error.
        mnTimeout = TimeSpan.FromSeconds(nTimeout)
        mnNumRetries = nRetries
        ' Counts below 1 become 1, so every loop over mnNumRetries runs at least once. For
        ' example, 0 or -2 give one attempt and 3 gives three.
        If mnNumRetries <= 0 Then
            mnNumRetries = 1
        End If

        mnNumLoginRetries = nLoginRetries
        If mnNumLoginRetries <= 0 Then
            mnNumLoginRetries = 1
        End If

        moProcessResult = False
        mbCanceled = False
        msStatusMessage = ""

        ' Every download method throws enuNotInitialized until this is True. This method leaves
        ' mbConnected alone, so an open connection keeps its old credentials until the next
        ' ConnectEx.
        mbInitialized = True

    End Sub

    '********************************************************************************
    '* Property:   GetHistoryInternal
    '* Type:       Method
    '* Purpose:    Gets the history for the given symbol in the given daterange for
    '*             the given symbol
    '* Parameters:
    '*    sSymbol - Symbol to get history
    '*    sExchange - Exchange Code (e.g., N)
    '*    nType - Symbol type
    '*    dStartDate - Start date
    '*    dEndDate - End date
    '*    nNumRecs - Number of records returned
    '*    adDate - Dates returned
    '*    *::Open - Open prices returned
    '*    *::High - High prices returned
    '*    *::Low - Low prices returned
    '*    *::Close - Close prices returned
    '*    *::Volume - Volume prices returned
    '*    *::OpenInt - Open int prices returned
    '*    nTimeout - Total timeout for the operation
    '********************************************************************************
    Public Function GetHistoryInternal(ByVal sSymbol As String, ByVal sCountry As String, _
                        ByVal sExchange As String, ByVal nType As enuSymbolType, _
                        ByVal dStartDate As Date, ByVal dEndDate As Date, _
                        ByRef nNumRecs As Short, ByRef adDate() As Date, _
                        ByRef afOpen() As Single, ByRef afHigh() As Single, _
                        ByRef afLow() As Single, ByRef afClose() As Single, _
                        ByRef afVolume() As Single, ByRef afOpenInt() As Single, _
                        ByVal nTimeout As System.TimeSpan) As Boolean

        Dim oResult As IAsyncResult
        Dim oHistoryResult As CDistributionConn.CHistoryResult
        Dim sNativeInfo As String = String.Empty

        Try
            'Async. method call to get history
            Try
                oResult = moDistrConn.BeginGetHistory(sSymbol, "US", sExchange, nType, dStartDate, dEndDate, Nothing, Me)
                WaitResult(oResult, nTimeout)
                moDistrConn.EndGetHistory(oResult, oHistoryResult)

                With oHistoryResult
                    nNumRecs = .nNumRecs
                    adDate = .adDate
                    afOpen = .afOpen
                    afHigh = .afHigh
                    afLow = .afLow
                    afClose = .afClose
                    afVolume = .afVolume

                    If .bReload Then
                        SetStatusMsg("RELOAD:" & sSymbol)
                    Else
                        SetStatusMsg("")
                    End If
                End With

                'Dimension the open int array since this vendor does not 
                'provide open int values
                afOpenInt = DirectCast(Array.CreateInstance(GetType(Single), nNumRecs), Single())
                Return True

            Catch ex As Exception
                ' The pending request is aborted before the error is classified. A retry then
                ' sends a new request on the same connection.
                moDistrConn.AbortGetHistory()
                SetStatusMsg(ex.Message)
                'If exception is not because of timeout, check if resync required
                CheckAbortException(ex)
                Return False
            End Try

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, _
                                ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeInfo, False)
        End Try
    End Function
    '********************************************************************************
    '* Procedure:  DownloadOptionableHistoryInternal
    '* Type:       Method
    '* Purpose:    Gets the optionable history for the given symbol in the given 
    '*             daterange for the given symbol
    '* Parameters:
    '*    sSymbol - Symbol to get history
    '*    sExchange - Exchange Code (e.g., N)
    '*    nType - Symbol type
    '*    dStartDate - Start date
    '*    dEndDate - End date
    '*    nNumRecs - Number of records returned
    '*    atHistory
    '*    nTimeout - Total timeout for the operation
    '********************************************************************************
    Friend Function DownloadOptionableHistoryInternal(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nType As enuSymbolType, _
            ByVal dStartDate As Date, ByVal dEndDate As Date, ByRef nNumRecs As Integer, _
            ByRef atHistory() As TypeOptionableHistoryRecord, ByRef nTimeout As TimeSpan) As Boolean
        'Async. method call to get optionable history
        Dim oResult As IAsyncResult
        Dim oHistoryResult As CDistributionConn.COptionableHistoryResult
        Try
            oResult = moDistrConn.BeginGetOptionableHistory(sSymbol, sCountry, sExchange, nType, dStartDate, dEndDate, Nothing, Me)
            WaitResult(oResult, nTimeout)
            moDistrConn.EndGetOptionableHistory(oResult, oHistoryResult)

            With oHistoryResult
                nNumRecs = .nNumRecs
                atHistory = .atHistory
                If .bReload Then
                    SetStatusMsg("RELOAD:" & sSymbol)
                Else
                    SetStatusMsg("")
                End If
            End With

            Return True
        Catch ex As Exception
            moDistrConn.AbortGetHistory()
            SetStatusMsg(ex.Message)
            'If exception is not because of timeout, check if resync required
            CheckAbortException(ex)
            Return False
        End Try
    End Function
    '********************************************************************************
    '* Property:   GetQuotes
    '* Type:       Public Interface
    '* Purpose:    Gets the quote for the given symbol in the given daterange for
    '*             the given symbol
    '* Parameters:
    '*    nNumSymbols - Number of symbols
    '*    asSymbols - Symbols
    '*    asExchange - Exchange Codes (the size of the array may exceed the number
    '*                 of symbols if not all symbols are of the same type. Thus, the
    '*                 meaning of each element in icSymTaken).
    '*    anSymbolType - Asset types (the size of the array may exceed the number
    '*                 of symbols if not all symbols are of the same type. Thus, the
    '*                 meaning of each element in icSymTaken).
    '*    dQuoteDate - Quote dates
    '*    afOpen - Open prices returned by the function
    '*    afHigh - High prices returned by the function
    '*    afLow - Low prices returned by the function
    '*    afClose - Close prices returned by the function
    '*    afVolume - Volume prices returned by the function
    '*    afOpenInt - Open int prices returned by the function
    '*    nTimeout - Total timeout for the operation
    '********************************************************************************
    Public Function GetQuotes(ByVal nNumSymbols As Short, ByVal asSymbols() As String, _
                              ByVal asCountry() As String, ByVal asExchange() As String, _
                              ByVal anSymbolType() As enuSymbolType, ByVal adQuoteDate() As Date, _
                              ByRef abSuccess() As Boolean, ByRef afOpen() As Single, _
                              ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single,
                              ByRef afVolume() As Single, ByRef afOpenInt() As Single, _
                              ByRef afBid() As Single, ByRef afAsk() As Single, ByRef nTimeout As TimeSpan) As Boolean

        'Async. method call to get quotes
        Dim oResult As IAsyncResult
        Dim oMultiQuoteResult As CDistributionConn.CMultiQuoteResult
        Dim sNativeInfo As String = String.Empty

        Try
            Try
                ' nNumSymbols tells the connection how many leading entries of each array to use.
                oResult = moDistrConn.BeginGetQuote(asSymbols, asCountry, asExchange, anSymbolType, nNumSymbols, adQuoteDate, Nothing, Me)
                WaitResult(oResult, nTimeout)
                moDistrConn.EndGetQuote(oResult, oMultiQuoteResult)

                With oMultiQuoteResult
                    abSuccess = .abSuccess
                    afOpen = .afOpen
                    afHigh = .afHigh
                    afLow = .afLow
                    afClose = .afClose
                    afVolume = .afVolume
                    afBid = .afBid
                    afAsk = .afAsk
                End With

                'Dimension the open int array since this vendor does not 
                'provide open int values
                afOpenInt = DirectCast(Array.CreateInstance(GetType(Single), nNumSymbols), Single())
                Return True

            Catch ex As Exception
                SetStatusMsg(ex.Message)
                'If exception is not because of timeout, check if resync required
                CheckAbortException(ex)
                Return False
            End Try

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, _
                                ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeInfo, False)
        End Try
    End Function

    Private Function GetSingleQuoteDirect(ByVal sSymbol As String, ByVal sCountry As String, _
                                        ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
                                        ByVal dQuoteDate As Date, ByRef fOpen As Single, _
                                        ByRef fHigh As Single, ByRef fLow As Single, _
                                        ByRef fClose As Single, ByRef fVolume As Single, _
                                        ByRef fOpenInt As Single, ByRef fBid As Single, ByRef fAsk As Single) As Boolean


        Dim oQuote As New CDistributionConn.CSingleQuoteResult(Me, Nothing)

        Try
            moDistrConn.GetQuoteDirect(sSymbol, sCountry, sExchange, nSymbolType, dQuoteDate, oQuote)
            If Not oQuote.bSuccess Then Return False

            With oQuote
                fOpen = .fOpen
                fHigh = .fHigh
                fLow = .fLow
                fClose = .fClose
                fVolume = .fVolume
                fOpenInt = .fOpenInt
                fBid = .fBid
                fAsk = .fAsk
            End With

            Return True

        Catch ex As Exception
            SetStatusMsg(ex.Message)
            'If exception is not because of timeout, check if resync required
            CheckAbortException(ex)
            Return False

        End Try
    End Function
    Public Function GetMultiQuotesDirect(ByVal nNumSymbols As Short, ByRef asSymbols() As String, _
                        ByRef asCountry() As String, ByRef asExchange() As String, _
                        ByRef anSymbolType() As enuSymbolType, ByVal adQuoteDate() As Date, _
                        ByRef abSuccess() As Boolean, ByRef afOpen() As Single, ByRef afHigh() As Single, _
                        ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, _
                        ByRef afOpenInt() As Single, ByRef afBid() As Single, ByRef afAsk() As Single, _
                        ByRef nTimeout As System.TimeSpan) As Boolean

        Dim oMultiQuoteResult As CDistributionConn.CMultiQuoteResult
        Dim sNativeInfo As String = String.Empty

        Try
            Try
                oMultiQuoteResult = New CDistributionConn.CMultiQuoteResult(Nothing, Nothing, adQuoteDate, _
                                    nNumSymbols, asSymbols, asCountry, asExchange, anSymbolType)
                ' Synchronous like GetSingleQuoteDirect, so Cancel is not polled here. A False
                ' return from the connection comes back without a status message.
                If Not moDistrConn.GetMultiQuotesInternal(oMultiQuoteResult) Then Return False

                With oMultiQuoteResult
                    abSuccess = .abSuccess
                    afOpen = .afOpen
                    afHigh = .afHigh
                    afLow = .afLow
                    afClose = .afClose
                    afVolume = .afVolume
                    afBid = .afBid
                    afAsk = .afAsk
                End With

                'Dimension the open int array since this vendor does not 
                'provide open int values
                ReDim afOpenInt(nNumSymbols - 1)
                Return True

            Catch ex As Exception
                SetStatusMsg(ex.Message)
                'If exception is not because of timeout, check if resync required
                CheckAbortException(ex)
                Return False
            End Try

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, _
                                ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeInfo, False)
        End Try
    End Function

    '********************************************************************************
    '* Procedure:  DownloadOptionChain
    '* Type:       Method
    '* Purpose:    Downloads the whole options chain. This method is synchronous.
    '*             
    '* Parameters: sSymbol - symbol of stock or index
    '*             sExchange - Exchange code (e.g., N, K, etc)
    '*             nSymbolType - Symbol type: enuStock or enuIndex
    '*             dMarketDate - Business day for IV prices and quote greeks (usu. last close)
    '*             dLastUpdated - When prices and greeks were last updated (usu. right after 4PM close)
    '*             tCallParams - Returns the call IV parameters
    '*             tPutParams - Returns the put IV parameters
    '********************************************************************************
    Public Function DownloadOptionChain(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, _
                                    ByVal nSymbolType As enuSymbolType, ByRef dMarketDate As Date, ByRef dLastUpdated As Date, _
                                    ByRef tCallParams As TypeIVParamsDouble, ByRef tPutParams As TypeIVParamsDouble, _
                                    ByRef fUnderlyingPrice As Single, ByRef fInterestRate As Single) As System.Collections.Generic.IList(Of IOptionContract) Implements IOmniDataDownload.DownloadOptionChain

        Dim sNativeInfo As String = String.Empty

        Try
            Dim nTimeout As TimeSpan

            nTimeout = mnTimeout

            If Not mbInitialized Then
                Throw New CNSException(enuNSError.enuNotInitialized)
            End If

            ' No retry loop here: one failed request returns Nothing.
            mbProcessPending = True

            Try
                Dim sVendorSymbol As String

                CheckConnection(10)

                'Connect with gateway and distribution servers
                If Not mbConnected Then
                    If Not ConnectEx(True) Then
                        Return Nothing
                    End If
                End If

                ResetProcessStatus()
                sVendorSymbol = VendorSymbol(sSymbol, sExchange, nSymbolType)

                Dim oResult As IAsyncResult
                Dim oOptionChainResult As CDistributionConn.COptionChainResult

                ' dMarketDate and dLastUpdated go out with the request, and they are overwritten
                ' from the result when the chain is not empty.
                oResult = moDistrConn.BeginGetOptionChain(sVendorSymbol, sCountry, sExchange, nSymbolType, _
                                        dMarketDate, dLastUpdated, Nothing, Me)
                WaitResult(oResult, nTimeout)
                moDistrConn.EndGetOptionChain(oResult, oOptionChainResult)

                Dim oOptions As COptionContract
                ' An empty chain returns before any ByRef output is copied. The dates, IV
                ' parameters, underlying price and interest rate therefore keep the caller's
                ' values.
                If oOptionChainResult.nNumOptions = 0 Then
                    Return New List(Of IOptionContract)
                End If

                Dim oOptionsList As List(Of IOptionContract)
                oOptionsList = New List(Of IOptionContract)(oOptionChainResult.nNumOptions)
                With oOptionChainResult

                    tCallParams = oOptionChainResult.CallParams
                    tPutParams = oOptionChainResult.PutParams

                    dLastUpdated = .dLastUpdated
                    dMarketDate = .dMarketDate
                    fInterestRate = .fInterestRate
                    fUnderlyingPrice = .fUnderlyingPrice

                    For nIndex As Integer = 0 To oOptionChainResult.nNumOptions - 1

                        ' Each contract takes its own symbol from the result. The underlying is
                        ' the caller's sSymbol, not the vendor form.
                        oOptions = New COptionContract(.asSymbols(nIndex), sSymbol)
                        oOptions.SetData(.anUnits(nIndex), .afBid(nIndex), .afAsk(nIndex), .afOpen(nIndex), .afHigh(nIndex), .afLow(nIndex), _
                                        .afLast(nIndex), .afPrevClose(nIndex), .afVolume(nIndex), .afPrevVolume(nIndex), _
                                        .afOpenInt(nIndex), .afIV(nIndex), .afDelta(nIndex), _
                                        .afGamma(nIndex), .afTheta(nIndex), .afVega(nIndex), .adPriceDate(nIndex))
                        oOptionsList.Add(oOptions)

                    Next
                End With

                Return oOptionsList
            Catch ex As Exception
                SetStatusMsg(ex.Message)
                CheckException(ex, True, mbGenerateRunTimeErrors, TL("Update Option Chain Error"))
                ' Callers must tell Nothing, which means failure, from an empty list, which means
                ' no options. Unlike the download methods, an error here leaves the connection
                ' open.
                Return Nothing
            Finally
                mbProcessPending = False
            End Try

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, _
                                ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeInfo, False)
        End Try

    End Function
    ''' <summary>
    ''' sFormat is always treated as a composite format string, even with no arguments, so literal
    ''' braces in it must be written as {{ and }}.
    ''' </summary>
    Private Sub SetStatusMsg(ByVal sFormat As String, ByVal ParamArray aoArg() As Object)

        msStatusMessage = String.Format(sFormat, aoArg)
    End Sub


    ''' <summary>
    ''' Blocks the calling thread until the asynchronous call completes. It polls about once a
    ''' millisecond and pumps Windows messages between polls so the UI keeps running. oResult must
    ''' be a CNSAsyncResult, because each poll asks it to rethrow any error it has recorded. Cancel
    ''' reaches this loop only through those pumped messages, so cancellation only applies to calls
    ''' that wait here.
    ''' </summary>
    Private Sub WaitResult(ByVal oResult As IAsyncResult, ByVal nTimeout As TimeSpan)

        Dim dStartTime As Date

        dStartTime = Date.Now

        ' The loop ends without an exception once goGlobals.gbExit is set, whether or not the call
        ' has completed.
        Do While Not goGlobals.gbExit

            ' Completion is tested before cancel and timeout. A call that has finished is
            ' therefore accepted even if Cancel or the deadline arrived during the same poll.
            If oResult.IsCompleted Then
                Exit Do
            End If

            'Check if a user-invoked error occured
            CType(oResult, CNSAsyncResult).CheckForError()

            'Check if the user cancel the process
            If mbCanceled Then
                Throw New CNSException(enuNSError.enuUserAbort)
            End If

            'Check if the timeout

            If TimeSpan.Compare(nTimeout, Date.Now.Subtract(dStartTime)) < 0 Then
                ' The deadline runs from entry to this method, so every retry and every login
                ' stage gets the full nTimeout. With 30 s and three retries, one download can wait
                ' about 90 s in all. A zero or negative timeout throws on the first poll that
                ' finds the call incomplete.
                Throw New CNSException(enuNSError.enuTimeout)
            End If

            ' Sleep(1) yields the processor between polls. The real pause is usually longer
            ' because of the system timer resolution.
            Threading.Thread.Sleep(1)
            ' DoEvents lets other UI handlers run here, including ones that call back into this
            ' object. Busy and ProcessIsPending report True while they do.
            System.Windows.Forms.Application.DoEvents()
        Loop
    End Sub

    ''' <summary>
    ''' Called at the start of every operation. Clearing mbCanceled here discards a Cancel issued
    ''' before the operation began. Setting mbProcessPending here also restores the flag after a
    ''' nested ConnectEx, whose Finally clears it.
    ''' </summary>
    Private Sub ResetProcessStatus()
        moProcessResult = False
        mbProcessPending = True

        mbCanceled = False
        msStatusMessage = ""
    End Sub

    ''' <summary>
    ''' Decides which per-attempt errors escape the retry loops. A user abort always propagates, so
    ''' cancelling skips all remaining retries. With mbGenerateRunTimeErrors set, every error
    ''' propagates and no retry happens. Otherwise the error is dropped, the attempt returns False,
    ''' and the caller tries again.
    ''' </summary>
    Private Sub CheckAbortException(ByVal e As Exception)

        If mbGenerateRunTimeErrors Then
            Throw e
        End If

        If TypeOf e Is CNSException AndAlso CType(e, CNSException).ErrorCode = enuNSError.enuUserAbort Then
            Throw e
        End If
    End Sub
    ''' <summary>
    ''' Checks the distribution connection and disconnects if it was lost
    ''' </summary>
    ''' <param name="nTimeout"></param>
    Public Sub CheckConnection(nTimeout As Integer)
        Dim sNativeInfo As String = String.Empty
        Try
            ' There is nothing to probe while disconnected; the callers' own connect step handles
            ' that case.
            If False = mbConnected Then
                Return
            End If

            Try
                moDistrConn.CheckConnection(nTimeout)

            Catch ex As Exception
                ' A failed probe only logs and disconnects. Clearing mbConnected makes the
                ' caller's next check log in again instead of failing the request.
                modOTError.Log("OmniData connection lost: " + ex.ToString())
                Disconnect()

            End Try

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, _
                                ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeInfo, False)
        End Try
    End Sub

#End Region
End Class
