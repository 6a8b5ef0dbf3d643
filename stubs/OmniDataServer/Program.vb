' Stands in for the data vendor's gateway and distribution servers, which are outside the suite, for 084_RaltaTra's batch
' download (CBatchDownload through CGatewayConn and CDistributionConn). It speaks the messages those classes send and read
' (RaltaTra's CBinaryData on one port of this machine, 127.0.0.1) and serves the bars of a folder:
'   OmniDataServer.exe <folder> [port]        (port 8084 by default)
' The folder holds
'   users.txt    one user a line: user<TAB>password<TAB>entitlements (the login answer's list, e.g. OmniData:Stock,OmniScan:Stock)
'   SYMBOL.csv   a stock's daily bars: Date,Open,High,Low,Close,Volume (a header line is allowed)
' The gateway login (user and password as the client encrypts them) answers the user's entitlements and this server as
' the one distribution server, with a cookie; any other login is refused. The distribution login takes that cookie. A
' data update for US stocks, from a user entitled to OmniData, answers one quote file a trading day after the client's
' complete date (yyyyMMdd.quo, in the client's quotes file format, every symbol's bar of that day), then sends the files.
' The client's settings point at it: [OmniData] EODBatch1=127.0.0.1:<port> in the user folder's Database\MSWeb.INI (or in
' OmniData.INI with [Internal] Testing=1).
Imports System.Globalization
Imports System.Threading
Imports EldeLin
Imports OSUtility

Public Module Program

    Public Function Main(ByVal asArgs() As String) As Integer
        If asArgs.Length < 1 OrElse Not Directory.Exists(asArgs(0)) Then
            Console.Error.WriteLine("usage: OmniDataServer.exe <folder> [port]")
            Return 2
        End If
        Dim oServer As New COmniDataServer(asArgs(0), If(asArgs.Length > 1, Integer.Parse(asArgs(1)), 8084))
        Console.WriteLine("serving " & Path.GetFullPath(asArgs(0)) & " on 127.0.0.1:" & oServer.Port)
        Thread.Sleep(Timeout.Infinite)
        Return 0
    End Function

End Module

''' <summary>The server on one port of this machine (0: one the system picks), answering each connection on a thread of its own.</summary>
Public Class COmniDataServer

    Private ReadOnly msFolder As String
    Private ReadOnly moListener As TcpListener
    ''' <summary>Cookies the gateway gave, with the user each was given to.</summary>
    Private ReadOnly moCookies As New Dictionary(Of Integer, String)
    Private ReadOnly moRandom As New Random()

    Public Sub New(ByVal sFolder As String, ByVal nPort As Integer)
        msFolder = Path.GetFullPath(sFolder)
        moListener = New TcpListener(IPAddress.Loopback, nPort)
        moListener.Start()
        Dim oThread As New Thread(AddressOf Listen)
        oThread.IsBackground = True
        oThread.Start()
    End Sub

    Public ReadOnly Property Port() As Integer
        Get
            Return CType(moListener.LocalEndpoint, IPEndPoint).Port
        End Get
    End Property

    Public Sub [Stop]()
        moListener.Stop()
    End Sub

    Private Sub Listen()
        Try
            Do
                Dim oClient As TcpClient = moListener.AcceptTcpClient()
                Dim oThread As New Thread(Sub() Serve(oClient))
                oThread.IsBackground = True
                oThread.Start()
            Loop
        Catch ex As SocketException
            ' Stopped.
        Catch ex As ObjectDisposedException
        End Try
    End Sub

    ''' <summary>Answers one connection's messages until the client logs out or goes.</summary>
    Private Sub Serve(ByVal oClient As TcpClient)
        Dim sUser As String = Nothing
        Using oClient
            Dim oStream As NetworkStream = oClient.GetStream()
            Dim abBuffer(65535) As Byte
            Dim nCount As Integer = 0
            Try
                Do
                    Dim oMessage As CBinaryData = CBinaryData.FromBytes(abBuffer, nCount)
                    If oMessage Is Nothing Then
                        If nCount = abBuffer.Length Then ReDim Preserve abBuffer(abBuffer.Length * 2 - 1)
                        Dim nRead As Integer = oStream.Read(abBuffer, nCount, abBuffer.Length - nCount)
                        If nRead = 0 Then Exit Do
                        nCount += nRead
                        Continue Do
                    End If
                    Buffer.BlockCopy(abBuffer, oMessage.Length, abBuffer, 0, nCount - oMessage.Length)
                    nCount -= oMessage.Length
                    Select Case oMessage.Type
                        Case enuBinaryDataType.enuBLogin
                            sUser = GatewayLogin(oMessage, oStream)
                        Case enuDataCommand.enuLogin
                            sUser = DistributionLogin(oMessage, oStream)
                        Case enuDataCommand.enuDataUpdate
                            DataUpdate(sUser, oMessage, oStream)
                        Case enuBinaryDataType.enuBLogout, enuDataCommand.enuLogout
                            Console.WriteLine("logout " & sUser)
                            Exit Do
                        Case Else
                            SendError(oStream, enuNSError.enuInvalidArgument, "The stand-in does not answer message " & oMessage.Type & ".")
                    End Select
                Loop
            Catch ex As IOException
                ' The client went.
            End Try
        End Using
    End Sub

    ''' <summary>The users.txt line of the user whose password is given, as {user, password, entitlements}; Nothing for any other.</summary>
    Private Function FindUser(ByVal sUser As String, ByVal sPassword As String) As String()
        Dim sFile As String = Path.Combine(msFolder, "users.txt")
        If Not File.Exists(sFile) Then Return Nothing
        For Each sLine As String In File.ReadAllLines(sFile)
            Dim asField() As String = sLine.Split(ControlChars.Tab)
            If asField.Length >= 3 AndAlso asField(0) = sUser AndAlso (sPassword Is Nothing OrElse asField(1) = sPassword) Then Return asField
        Next
        Return Nothing
    End Function

    Private Function GatewayLogin(ByVal oMessage As CBinaryData, ByVal oStream As NetworkStream) As String
        Dim sUser As String = modEncryptUtils.DecryptTripleDES(oMessage.GetByteArray(1))
        Dim asUser() As String = FindUser(sUser, modEncryptUtils.DecryptTripleDES(oMessage.GetByteArray(2)))
        Dim oReply As New CBinaryData
        oReply.Type = enuBinaryDataType.enuBLogin
        If asUser Is Nothing Then
            Console.WriteLine("gateway login refused: " & sUser)
            oReply.SetByte(20, enuNSError.enuInvalidUserPassword)
            Send(oStream, oReply)
            Return Nothing
        End If
        Dim nCookie As Integer
        SyncLock moCookies
            nCookie = moRandom.Next(1, Integer.MaxValue)
            moCookies(nCookie) = sUser
        End SyncLock
        oReply.SetByte(20, enuNSError.enuNoError)
        oReply.SetInt(8, nCookie)
        ' This server is the one distribution server.
        oReply.SetStringArray(9, {"127.0.0.1"})
        oReply.SetIntArray(10, {nCookie})
        oReply.SetIntArray(11, {Port})
        ' No administrator's message.
        oReply.SetInt(16, 0)
        oReply.SetString(15, "")
        oReply.SetString(17, "")
        oReply.SetByte(18, 0)
        oReply.SetByte(19, 0)
        oReply.SetString(24, asUser(2))
        Send(oStream, oReply)
        Console.WriteLine("gateway login " & sUser & ": " & asUser(2))
        Return sUser
    End Function

    Private Function DistributionLogin(ByVal oMessage As CBinaryData, ByVal oStream As NetworkStream) As String
        Dim sUser As String = modEncryptUtils.DecryptTripleDES(oMessage.GetByteArray(1))
        Dim sGiven As String = Nothing
        Dim oReply As New CBinaryData
        oReply.Type = enuDataCommand.enuLogin
        SyncLock moCookies
            moCookies.TryGetValue(oMessage.GetInt(12), sGiven)
        End SyncLock
        If sGiven Is Nothing OrElse sGiven <> sUser Then
            Console.WriteLine("distribution login refused: " & sUser)
            oReply.SetByte(20, enuNSError.enuInvalidCookie)
            Send(oStream, oReply)
            Return Nothing
        End If
        oReply.SetByte(20, enuNSError.enuNoError)
        oReply.SetInt(8, oMessage.GetInt(12))
        Send(oStream, oReply)
        Console.WriteLine("distribution login " & sUser)
        Return sUser
    End Function

    ''' <summary>True when the user's entitlements name the subscription (or ALL).</summary>
    Private Function Entitled(ByVal sUser As String, ByVal sSubscription As String) As Boolean
        If sUser Is Nothing Then Return False
        Dim asUser() As String = FindUser(sUser, Nothing)
        If asUser Is Nothing Then Return False
        For Each sEntitlement As String In asUser(2).Split(","c)
            Dim sName As String = sEntitlement.Split(":"c)(0).Trim()
            If String.Compare(sName, "ALL", True) = 0 OrElse String.Compare(sName, sSubscription, True) = 0 Then Return True
        Next
        Return False
    End Function

    Private Sub DataUpdate(ByVal sUser As String, ByVal oMessage As CBinaryData, ByVal oStream As NetworkStream)
        If Not Entitled(sUser, "OmniData") Then
            SendError(oStream, enuNSError.enuNotEntitled, "Not entitled to OmniData.")
            Return
        End If
        Dim dComplete As Date = oMessage.GetDate(2)
        ' The days after the client's complete date, each with every symbol's bar of that day (US stocks only).
        Dim oDays As New SortedDictionary(Of Date, SortedList)
        If oMessage.GetString(0) = "US" AndAlso oMessage.GetByte(1) = enuSymbolType.enuSymbolTypeStock Then
            For Each sFile As String In Directory.GetFiles(msFolder, "*.csv")
                Dim sSymbol As String = Path.GetFileNameWithoutExtension(sFile).ToUpperInvariant()
                For Each sLine As String In File.ReadAllLines(sFile)
                    Dim asField() As String = sLine.Split(","c)
                    Dim dDate As Date
                    If asField.Length < 6 OrElse Not Date.TryParse(asField(0).Trim(), CultureInfo.InvariantCulture, DateTimeStyles.None, dDate) Then Continue For
                    If dDate.Date <= dComplete.Date Then Continue For
                    Dim oQuote As New CSymbolQuote
                    oQuote.tSymbol = New TypeSymbol(sSymbol, "US", "", enuSymbolType.enuSymbolTypeStock)
                    oQuote.tQuote.SetQuote(Single.Parse(asField(1), CultureInfo.InvariantCulture), Single.Parse(asField(2), CultureInfo.InvariantCulture),
                                           Single.Parse(asField(3), CultureInfo.InvariantCulture), Single.Parse(asField(4), CultureInfo.InvariantCulture),
                                           Single.Parse(asField(5), CultureInfo.InvariantCulture))
                    If Not oDays.ContainsKey(dDate.Date) Then oDays(dDate.Date) = New SortedList
                    oDays(dDate.Date)(sSymbol) = oQuote
                Next
            Next
        End If

        ' The files in the client's quotes file format.
        Dim oFiles As New List(Of KeyValuePair(Of String, Byte()))
        For Each oDay As KeyValuePair(Of Date, SortedList) In oDays
            Dim oFile As New MemoryStream
            Call New CFileDatabase().SaveQuotes(oFile, modPrilaVikStorage.enuPriceType.enuOHLC, False, oDay.Value)
            oFiles.Add(New KeyValuePair(Of String, Byte())(CFileDatabase.DateToFile(oDay.Key) & CFileDatabase.QUOTES_EXT, oFile.ToArray()))
        Next

        Dim oReply As New CBinaryData
        oReply.Type = enuDataCommand.enuDataUpdate
        oReply.SetInt(10, oFiles.Count)
        oReply.SetDate(2, If(oDays.Count > 0, oDays.Keys.Last(), dComplete))
        oReply.SetDate(3, Date.Now)
        oReply.SetShort(20, 0)
        oReply.SetInt(11, oFiles.Sum(Function(o) o.Value.Length))
        Send(oStream, oReply)
        Console.WriteLine("data update for " & sUser & " after " & dComplete.ToString("yyyy-MM-dd") & ": " & oFiles.Count & " files")
        ' Each file: Int32 name length, the UTF-8 name, Byte zipped flag, Int64 size, the bytes.
        For Each oFile As KeyValuePair(Of String, Byte()) In oFiles
            Dim abName() As Byte = Text.Encoding.UTF8.GetBytes(oFile.Key)
            oStream.Write(BitConverter.GetBytes(abName.Length), 0, 4)
            oStream.Write(abName, 0, abName.Length)
            oStream.WriteByte(0)
            oStream.Write(BitConverter.GetBytes(CLng(oFile.Value.Length)), 0, 8)
            oStream.Write(oFile.Value, 0, oFile.Value.Length)
        Next
        oStream.Flush()
    End Sub

    Private Sub SendError(ByVal oStream As NetworkStream, ByVal nError As enuNSError, ByVal sMessage As String)
        Dim oReply As New CBinaryData
        oReply.Type = enuDataCommand.enuIntErrorReply
        oReply.SetByte(1, nError)
        oReply.SetString(2, sMessage)
        Send(oStream, oReply)
        Console.WriteLine("error: " & sMessage)
    End Sub

    Private Sub Send(ByVal oStream As NetworkStream, ByVal oReply As CBinaryData)
        Dim abBytes() As Byte = oReply.ToBytes()
        oStream.Write(abBytes, 0, abBytes.Length)
        oStream.Flush()
    End Sub

End Class
