' Builds, serializes and parses length-prefixed binary messages and carries them over a TCP
' connection. CBinaryData keeps typed fields in a dictionary sorted by field number; ToBytes
' writes them out, and FromBytes rebuilds a message once its whole frame sits at the start of a
' byte buffer. CConnection queues serialized messages in a locked memory stream, sends them on
' flush, and appends received bytes to a growing input buffer. Callers take complete messages from
' the front of that buffer with GetInput, ReadInput or PeekInput. ReceiveFile reads raw file bytes
' from the same buffer, so messages and files must be taken in the order the server sends them.
Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' One message of the gateway and distribution servers' protocol: a type and numbered fields, each holding one value
''' or one array. On the wire: Int32 length of the rest, the type byte, Int16 field count, then per field its number
''' (Byte), its kind (Byte) and its value (arrays as an Int32 count and the items; strings as BinaryWriter writes them;
''' dates as Int64 ticks).
''' </summary>
Public Class CBinaryData
    ''' <summary>
    ''' The kinds count up from 1 (kByte) to 7 (kString), then 8 (kByteArray) to 14 (kStringArray),
    ''' so each array kind is its item kind plus 7, e.g. kIntArray 10 - 7 = kInt 3; WriteValue and
    ''' ReadValue depend on this order.
    ''' </summary>
    Private Enum enuKind As Byte
        kByte = 1
        kShort
        kInt
        kSingle
        kDouble
        kDate
        kString
        kByteArray
        kShortArray
        kIntArray
        kSingleArray
        kDoubleArray
        kDateArray
        kStringArray
    End Enum

    Private mnType As Byte
    ''' <summary>
    ''' Keyed by field number and sorted, so ToBytes always writes fields in ascending number order;
    ''' each entry pairs the kind with the boxed value.
    ''' </summary>
    Private ReadOnly moFields As New SortedDictionary(Of Byte, KeyValuePair(Of enuKind, Object))
    ''' <summary>
    ''' Stays 0 for messages built locally; FromBytes sets it to the full frame size so
    ''' CConnection.GetInput knows how many bytes to consume.
    ''' </summary>
    Private mnLength As Integer

    ''' <summary>Empties the message (type and fields) for reuse.</summary>
    Public Sub Reset()
        mnType = 0
        moFields.Clear()
        mnLength = 0
    End Sub

    Public Property Type() As Byte
        Get
            Return mnType
        End Get
        Set(ByVal value As Byte)
            mnType = value
        End Set
    End Property

    ''' <summary>Bytes the message took on the wire (set when read).</summary>
    Public ReadOnly Property Length() As Integer
        Get
            Return mnLength
        End Get
    End Property

    Private Sub SetField(ByVal nField As Integer, ByVal nKind As enuKind, ByVal oValue As Object)
        ' CByte throws OverflowException for numbers outside 0 to 255. Setting a number again
        ' replaces the earlier entry, even when the kind differs.
        moFields(CByte(nField)) = New KeyValuePair(Of enuKind, Object)(nKind, oValue)
    End Sub

    Private Function GetField(ByVal nField As Integer, ByVal nKind As enuKind) As Object
        Dim oPair As KeyValuePair(Of enuKind, Object)
        ' A field stored under another kind counts as missing, so a GetInt on a field set with
        ' SetShort throws the parsing error instead of converting.
        If Not moFields.TryGetValue(CByte(nField), oPair) OrElse oPair.Key <> nKind Then
            Throw New CNSException(enuNSError.enuParsingError, String.Format("Field {0} ({1}) missing in message {2}.", nField, nKind, mnType))
        End If
        Return oPair.Value
    End Function

    Private Function Contains(ByVal nField As Integer, ByVal nKind As enuKind) As Boolean
        Dim oPair As KeyValuePair(Of enuKind, Object)
        ' Unlike GetField this never throws: a wrong kind simply gives False.
        Return moFields.TryGetValue(CByte(nField), oPair) AndAlso oPair.Key = nKind
    End Function

    Public Sub SetByte(ByVal nField As Integer, ByVal nValue As Byte)
        SetField(nField, enuKind.kByte, nValue)
    End Sub
    Public Sub SetShort(ByVal nField As Integer, ByVal nValue As Short)
        SetField(nField, enuKind.kShort, nValue)
    End Sub
    Public Sub SetInt(ByVal nField As Integer, ByVal nValue As Integer)
        SetField(nField, enuKind.kInt, nValue)
    End Sub
    Public Sub SetSingle(ByVal nField As Integer, ByVal fValue As Single)
        SetField(nField, enuKind.kSingle, fValue)
    End Sub
    Public Sub SetDate(ByVal nField As Integer, ByVal dValue As Date)
        ' Only the Ticks are sent, so the Date's Kind is lost and a read date comes back
        ' Unspecified.
        SetField(nField, enuKind.kDate, dValue)
    End Sub
    Public Sub SetString(ByVal nField As Integer, ByVal sValue As String)
        ' Nothing is stored as an empty string, because BinaryWriter.Write(String) rejects Nothing
        ' when the message is serialized.
        SetField(nField, enuKind.kString, If(sValue, ""))
    End Sub
    Public Sub SetByteArray(ByVal nField As Integer, ByVal anValues() As Byte)
        SetField(nField, enuKind.kByteArray, anValues)
    End Sub
    Public Sub SetShortArray(ByVal nField As Integer, ByVal anValues() As Short)
        SetField(nField, enuKind.kShortArray, anValues)
    End Sub
    Public Sub SetIntArray(ByVal nField As Integer, ByVal anValues() As Integer)
        SetField(nField, enuKind.kIntArray, anValues)
    End Sub
    Public Sub SetSingleArray(ByVal nField As Integer, ByVal afValues() As Single)
        SetField(nField, enuKind.kSingleArray, afValues)
    End Sub
    Public Sub SetDoubleArray(ByVal nField As Integer, ByVal afValues() As Double)
        SetField(nField, enuKind.kDoubleArray, afValues)
    End Sub
    Public Sub SetDateArray(ByVal nField As Integer, ByVal adValues() As Date)
        SetField(nField, enuKind.kDateArray, adValues)
    End Sub
    Public Sub SetStringArray(ByVal nField As Integer, ByVal asValues() As String)
        SetField(nField, enuKind.kStringArray, asValues)
    End Sub

    Public Function GetByte(ByVal nField As Integer) As Byte
        Return CByte(GetField(nField, enuKind.kByte))
    End Function
    Public Function GetShort(ByVal nField As Integer) As Short
        Return CShort(GetField(nField, enuKind.kShort))
    End Function
    Public Function GetInt(ByVal nField As Integer) As Integer
        Return CInt(GetField(nField, enuKind.kInt))
    End Function
    Public Function GetSingle(ByVal nField As Integer) As Single
        Return CSng(GetField(nField, enuKind.kSingle))
    End Function
    Public Function GetDate(ByVal nField As Integer) As Date
        Return CDate(GetField(nField, enuKind.kDate))
    End Function
    Public Function GetString(ByVal nField As Integer) As String
        Return CStr(GetField(nField, enuKind.kString))
    End Function
    Public Function GetByteArray(ByVal nField As Integer) As Byte()
        Return CType(GetField(nField, enuKind.kByteArray), Byte())
    End Function
    Public Function GetShortArray(ByVal nField As Integer) As Short()
        Return CType(GetField(nField, enuKind.kShortArray), Short())
    End Function
    Public Function GetIntArray(ByVal nField As Integer) As Integer()
        Return CType(GetField(nField, enuKind.kIntArray), Integer())
    End Function
    Public Function GetSingleArray(ByVal nField As Integer) As Single()
        Return CType(GetField(nField, enuKind.kSingleArray), Single())
    End Function
    Public Function GetDoubleArray(ByVal nField As Integer) As Double()
        Return CType(GetField(nField, enuKind.kDoubleArray), Double())
    End Function
    Public Function GetDateArray(ByVal nField As Integer) As Date()
        Return CType(GetField(nField, enuKind.kDateArray), Date())
    End Function
    Public Function GetStringArray(ByVal nField As Integer) As String()
        Return CType(GetField(nField, enuKind.kStringArray), String())
    End Function

    Public Function ContainsInteger(ByVal nField As Integer) As Boolean
        Return Contains(nField, enuKind.kInt)
    End Function
    Public Function ContainsSingle(ByVal nField As Integer) As Boolean
        Return Contains(nField, enuKind.kSingle)
    End Function
    Public Function ContainsSingleArray(ByVal nField As Integer) As Boolean
        Return Contains(nField, enuKind.kSingleArray)
    End Function
    Public Function ContainsDoubleArray(ByVal nField As Integer) As Boolean
        Return Contains(nField, enuKind.kDoubleArray)
    End Function
    Public Function ContainsStringArray(ByVal nField As Integer) As Boolean
        Return Contains(nField, enuKind.kStringArray)
    End Function
    Public Function FindDate(ByVal nField As Integer) As Boolean
        Return Contains(nField, enuKind.kDate)
    End Function

    ''' <summary>The message as it goes on the wire.</summary>
    Public Function ToBytes() As Byte()
        Dim oStream As New MemoryStream
        Dim oBin As New BinaryWriter(oStream)
        ' Placeholder for the Int32 length, patched at the end once the full size is known.
        oBin.Write(0)
        oBin.Write(mnType)
        oBin.Write(CShort(moFields.Count))
        For Each oPair As KeyValuePair(Of Byte, KeyValuePair(Of enuKind, Object)) In moFields
            oBin.Write(oPair.Key)
            oBin.Write(CByte(oPair.Value.Key))
            WriteValue(oBin, oPair.Value.Key, oPair.Value.Value)
        Next
        oBin.Flush()
        Dim abBytes() As Byte = oStream.ToArray()
        ' The prefix excludes itself: a message with no fields is 4 + 1 + 2 = 7 bytes, so 3 is
        ' written; one kInt field adds 1 + 1 + 4 bytes, giving 13 bytes and a prefix of 9.
        BitConverter.GetBytes(abBytes.Length - 4).CopyTo(abBytes, 0)
        Return abBytes
    End Function

    Private Shared Sub WriteValue(ByVal oBin As BinaryWriter, ByVal nKind As enuKind, ByVal oValue As Object)
        Select Case nKind
            Case enuKind.kByte : oBin.Write(CByte(oValue))
            Case enuKind.kShort : oBin.Write(CShort(oValue))
            Case enuKind.kInt : oBin.Write(CInt(oValue))
            Case enuKind.kSingle : oBin.Write(CSng(oValue))
            Case enuKind.kDouble : oBin.Write(CDbl(oValue))
            Case enuKind.kDate : oBin.Write(CDate(oValue).Ticks)
            Case enuKind.kString : oBin.Write(CStr(oValue))
            Case Else
                Dim aoItems As Array = CType(oValue, Array)
                ' A Nothing array goes out as a count of 0, so it reads back as an empty array and
                ' not as Nothing.
                If aoItems Is Nothing Then aoItems = New Object() {}
                oBin.Write(aoItems.Length)
                For Each oItem As Object In aoItems
                    ' Each item is written with the item kind, the array kind minus 7, with no
                    ' per-item kind byte.
                    WriteValue(oBin, CType(nKind - (enuKind.kByteArray - enuKind.kByte), enuKind), oItem)
                Next
        End Select
    End Sub

    Private Shared Function ReadValue(ByVal oBin As BinaryReader, ByVal nKind As enuKind) As Object
        Select Case nKind
            Case enuKind.kByte : Return oBin.ReadByte()
            Case enuKind.kShort : Return oBin.ReadInt16()
            Case enuKind.kInt : Return oBin.ReadInt32()
            Case enuKind.kSingle : Return oBin.ReadSingle()
            Case enuKind.kDouble : Return oBin.ReadDouble()
            Case enuKind.kDate : Return New Date(oBin.ReadInt64())
            Case enuKind.kString : Return oBin.ReadString()
            Case Else
                ' Same kind arithmetic as WriteValue: kDateArray 13 becomes kDate 6.
                Dim nItemKind As enuKind = CType(nKind - (enuKind.kByteArray - enuKind.kByte), enuKind)
                Dim nCount As Integer = oBin.ReadInt32()
                Dim aoItems As Array
                Select Case nItemKind
                    ' A typed array is built rather than Object(), so the CType casts in the
                    ' Get...Array methods succeed on received data.
                    Case enuKind.kByte : aoItems = New Byte(nCount - 1) {}
                    Case enuKind.kShort : aoItems = New Short(nCount - 1) {}
                    Case enuKind.kInt : aoItems = New Integer(nCount - 1) {}
                    Case enuKind.kSingle : aoItems = New Single(nCount - 1) {}
                    Case enuKind.kDouble : aoItems = New Double(nCount - 1) {}
                    Case enuKind.kDate : aoItems = New Date(nCount - 1) {}
                    ' The only remaining valid item kind is kString.
                    Case Else : aoItems = New String(nCount - 1) {}
                End Select
                For i As Integer = 0 To nCount - 1
                    aoItems.SetValue(ReadValue(oBin, nItemKind), i)
                Next
                Return aoItems
        End Select
    End Function

    ''' <summary>Reads one message from the start of abBuffer (nCount bytes held); Nothing while it is not complete.</summary>
    Public Shared Function FromBytes(ByVal abBuffer() As Byte, ByVal nCount As Integer) As CBinaryData
        ' Nothing means "wait for more bytes"; the caller keeps the buffer as it is and tries
        ' again after the next read.
        If nCount < 4 Then Return Nothing
        Dim nLength As Integer = BitConverter.ToInt32(abBuffer, 0)
        ' E.g. 20 bytes held and a prefix of 13: 20 >= 17, so the message is complete, and the 3
        ' extra bytes belong to the next message.
        If nCount < nLength + 4 Then Return Nothing
        ' The stream covers only this frame, so a malformed field list raises an end-of-stream
        ' error instead of reading into the following message.
        Dim oBin As New BinaryReader(New MemoryStream(abBuffer, 4, nLength))
        Dim oData As New CBinaryData
        oData.mnType = oBin.ReadByte()
        Dim nFields As Integer = oBin.ReadInt16()
        For i As Integer = 1 To nFields
            Dim nField As Byte = oBin.ReadByte()
            Dim nKind As enuKind = CType(oBin.ReadByte(), enuKind)
            oData.SetField(nField, nKind, ReadValue(oBin, nKind))
        Next
        ' Full frame size, prefix included (17 in the example above).
        oData.mnLength = nLength + 4
        Return oData
    End Function
End Class

''' <summary>
''' A TCP connection to a gateway or distribution server: queues and sends CBinaryData messages, gathers the bytes that
''' arrive and hands out the complete messages, and receives the files a server sends after a reply (Int32 name
''' length, the UTF-8 name, Byte zipped flag, Int64 size, the bytes), raising FileReceiveProgress as they come.
''' </summary>
Public Class CConnection
    Public Event FileReceiveProgress(ByVal oSender As Object, ByVal lTotalBytes As Long, ByVal lNumBytesTransfered As Long)

    Private ReadOnly msName As String
    Private ReadOnly moEndPoint As IPEndPoint
    Private moClient As TcpClient
    Private moStream As NetworkStream
    Private ReadOnly moOutput As New MemoryStream
    ''' <summary>
    ''' Received bytes not yet consumed, always starting at index 0. It starts at 65536 bytes and
    ''' doubles whenever it is full.
    ''' </summary>
    Private mabInput(65535) As Byte
    ''' <summary>
    ''' Count of valid bytes at the front of mabInput.
    ''' </summary>
    Private mnInput As Integer
    Private mbKeepAlive As Boolean
    ''' <summary>
    ''' Seconds, used by Connect.
    ''' </summary>
    Private mnConnectTimeout As Integer = 30

    Public Sub New(ByVal sName As String, ByVal oEndPoint As IPEndPoint)
        msName = sName
        moEndPoint = oEndPoint
    End Sub

    Public Property KeepAlive() As Boolean
        Get
            Return mbKeepAlive
        End Get
        Set(ByVal value As Boolean)
            mbKeepAlive = value
        End Set
    End Property

    ''' <summary>Seconds.</summary>
    Public Property ConnectTimeout() As Integer
        Get
            Return mnConnectTimeout
        End Get
        Set(ByVal value As Integer)
            mnConnectTimeout = value
        End Set
    End Property

    Public ReadOnly Property RemoteHost() As String
        Get
            Return moEndPoint.ToString()
        End Get
    End Property

    Public ReadOnly Property Connected() As Boolean
        Get
            Return moClient IsNot Nothing AndAlso moClient.Client IsNot Nothing AndAlso moClient.Connected
        End Get
    End Property

    Public Sub Connect()
        ' Using the endpoint's address family lets IPv4 and IPv6 endpoints both work.
        moClient = New TcpClient(moEndPoint.AddressFamily)
        ' Set before connecting, so the option is in place for the new socket.
        If mbKeepAlive Then moClient.Client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.KeepAlive, True)
        Dim oResult As IAsyncResult = moClient.BeginConnect(moEndPoint.Address, moEndPoint.Port, Nothing, Nothing)
        ' Waits at most mnConnectTimeout seconds. On timeout the client is closed and dropped so
        ' Connected reports False.
        If Not oResult.AsyncWaitHandle.WaitOne(TimeSpan.FromSeconds(mnConnectTimeout)) Then
            moClient.Close()
            moClient = Nothing
            Throw New CNSException(enuNSError.enuServerNotAvailable, String.Format("Timeout connecting to {0}.", RemoteHost))
        End If
        ' EndConnect raises any failure of the connect attempt itself, such as a refused
        ' connection.
        moClient.EndConnect(oResult)
        moStream = moClient.GetStream()
        ' Unread bytes from an earlier connection are dropped. Queued output is kept, so messages
        ' queued before connecting go out with the next flush.
        mnInput = 0
    End Sub

    Public Sub Disconnect()
        ' The input buffer is left untouched, so complete messages already received can still be
        ' read.
        If moClient IsNot Nothing Then moClient.Close()
        moClient = Nothing
        moStream = Nothing
    End Sub

    Public Sub QueueOutput(ByVal oData As CBinaryData)
        Dim abBytes() As Byte = oData.ToBytes()
        SyncLock moOutput
            ' The lock lets other threads queue messages while FlushOutput is sending.
            moOutput.Write(abBytes, 0, abBytes.Length)
        End SyncLock
    End Sub

    Public Sub FlushOutput()
        SyncLock moOutput
            ' Without a stream the queued bytes stay and are sent on a later flush.
            If moOutput.Length = 0 OrElse moStream Is Nothing Then Exit Sub
            ' GetBuffer avoids a copy; only the first Length bytes are valid, because the
            ' underlying buffer can be larger.
            moStream.Write(moOutput.GetBuffer(), 0, CInt(moOutput.Length))
            moStream.Flush()
            ' Empties the stream for reuse while keeping its buffer.
            moOutput.SetLength(0)
        End SyncLock
    End Sub

    ''' <summary>Sends what is queued, then takes in the bytes that arrive within nTimeoutMs.</summary>
    Public Sub AcceptInput(ByVal nTimeoutMs As Integer)
        FlushOutput()
        If moStream Is Nothing Then Exit Sub
        ' Poll takes microseconds: 100 ms becomes 100000.
        If moClient.Client.Poll(nTimeoutMs * 1000, SelectMode.SelectRead) Then
            ' Growing only when full means one Read always has room: 65536 bytes become 131072.
            If mnInput = mabInput.Length Then ReDim Preserve mabInput(mabInput.Length * 2 - 1)
            Dim nRead As Integer = moStream.Read(mabInput, mnInput, mabInput.Length - mnInput)
            ' A readable socket that yields 0 bytes means the peer closed the connection.
            If nRead = 0 Then
                Disconnect()
            Else
                mnInput += nRead
            End If
        End If
    End Sub

    Public ReadOnly Property HasPendingCommData() As Boolean
        Get
            ' Parses the whole first message just to test that it is complete.
            Return CBinaryData.FromBytes(mabInput, mnInput) IsNot Nothing
        End Get
    End Property

    ''' <summary>Hands out the first complete message, taking it off the input when bConsume.</summary>
    Public Function GetInput(ByRef oData As CBinaryData, ByVal bConsume As Boolean) As Boolean
        oData = CBinaryData.FromBytes(mabInput, mnInput)
        If oData Is Nothing Then Return False
        If bConsume Then Consume(oData.Length)
        Return True
    End Function

    Public Sub Consume(ByVal nBytes As Integer)
        ' BlockCopy handles the overlapping source and destination, moving the unread remainder to
        ' the front.
        Buffer.BlockCopy(mabInput, nBytes, mabInput, 0, mnInput - nBytes)
        mnInput -= nBytes
    End Sub

    Private Sub WaitInput(ByVal nTimeout As TimeSpan)
        ' The timeout is checked only between polls, so the wait can run over it by about one 100
        ' ms poll.
        Dim dStart As Date = Now
        ' Sends any queued request before waiting for its reply.
        FlushOutput()
        Do While Not HasPendingCommData
            If Not Connected Then Throw New CNSException(enuNSError.enuServerDisconnect, "Disconnected from " & RemoteHost)
            If Now.Subtract(dStart) > nTimeout Then Throw New CNSException(enuNSError.enuTimeout, "Timeout: no data received from " & RemoteHost)
            AcceptInput(100)
        Loop
    End Sub

    Public Sub ReadInput(ByVal nTimeout As TimeSpan, ByRef oData As CBinaryData)
        WaitInput(nTimeout)
        GetInput(oData, True)
    End Sub

    Public Sub PeekInput(ByVal nTimeout As TimeSpan, ByRef oData As CBinaryData)
        ' The message stays in the buffer, so a later ReadInput returns the same message.
        WaitInput(nTimeout)
        GetInput(oData, False)
    End Sub

    Private Function ReadBytes(ByVal nCount As Integer, ByVal nTimeout As TimeSpan) As Byte()
        ' Each call starts its own timeout, so a file's total time can exceed nTimeout.
        Dim dStart As Date = Now
        ' Reads from the same buffer as the messages, so any reply before the file must already be
        ' consumed.
        Do While mnInput < nCount
            If Not Connected Then Throw New CNSException(enuNSError.enuServerDisconnect, "Disconnected from " & RemoteHost)
            If Now.Subtract(dStart) > nTimeout Then Throw New CNSException(enuNSError.enuTimeout, "Timeout receiving a file from " & RemoteHost)
            AcceptInput(100)
        Loop
        Dim abBytes(nCount - 1) As Byte
        Buffer.BlockCopy(mabInput, 0, abBytes, 0, nCount)
        Consume(nCount)
        Return abBytes
    End Function

    ''' <summary>Receives one file into sPath; sFileName gets its name (as the server gave it), bZip whether it is zipped.</summary>
    Public Sub ReceiveFile(ByVal sPath As String, ByVal nTimeout As TimeSpan, ByRef sFileName As String, ByRef bZip As Boolean)
        ' Header order: Int32 name length, UTF-8 name, one flag byte (non-zero means zipped),
        ' Int64 size.
        Dim nNameLength As Integer = BitConverter.ToInt32(ReadBytes(4, nTimeout), 0)
        sFileName = System.Text.Encoding.UTF8.GetString(ReadBytes(nNameLength, nTimeout))
        bZip = ReadBytes(1, nTimeout)(0) <> 0
        Dim lSize As Long = BitConverter.ToInt64(ReadBytes(8, nTimeout), 0)
        Dim sTarget As String = Path.Combine(sPath, sFileName)
        ' The target must resolve inside sPath; otherwise the sub returns before anything is
        ' written.
        If Not Path.GetFullPath(sTarget).StartsWith(Path.GetFullPath(sPath)) Then Exit Sub
        ' FileMode.Create overwrites an existing file of that name. A zero-size file is created
        ' empty and raises no progress event.
        Using oFile As New FileStream(sTarget, FileMode.Create, FileAccess.Write)
            Dim lDone As Long = 0
            Do While lDone < lSize
                ' Takes what is already buffered, up to 64 KiB and never past the file's end; with
                ' an empty buffer it asks for 1 byte, which waits for the next read. E.g. 100000
                ' bytes left with 30000 buffered gives a 30000-byte chunk.
                Dim abChunk() As Byte = ReadBytes(CInt(Math.Min(lSize - lDone, Math.Max(1, Math.Min(mnInput, 65536)))), nTimeout)
                oFile.Write(abChunk, 0, abChunk.Length)
                lDone += abChunk.Length
                ' Raised once per chunk with the total size and the bytes written so far.
                RaiseEvent FileReceiveProgress(Me, lSize, lDone)
            Loop
        End Using
    End Sub
End Class
