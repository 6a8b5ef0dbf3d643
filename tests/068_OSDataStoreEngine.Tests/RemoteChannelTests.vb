Imports System.Net.Sockets
Imports System.Runtime.Remoting

''' <summary>
''' The engine's remoting channel as the program's Sub Main opens it at start and closes it at exit.
''' </summary>
Public Class RemoteChannelTests

    <Fact>
    Public Sub TheEngineIsPublishedOnALocalPortUntilItIsDisposed()
        Dim sUrlFile As String = Path.Combine(Path.GetTempPath(), CStoreEngine.ENGINE_URL_FILE)
        File.Delete(sUrlFile)
        Dim oEngine As New CStoreEngine()
        GetType(CStoreEngine).GetMethod("InitializeRemoteChannel", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(oEngine, Nothing)
        Try
            ' Port 0: the system picks the port, and the channel takes requests from this machine only.
            Dim sUrl As String = File.ReadAllText(sUrlFile)
            Dim oMatch As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(sUrl, "^tcp://127\.0\.0\.1:([0-9]+)/CStoreEngine$")
            Assert.True(oMatch.Success, sUrl)
            Dim nPort As Integer = CInt(oMatch.Groups(1).Value)
            Assert.NotEqual(0, nPort)

            Dim oClient As CStoreEngine = CType(Activator.GetObject(GetType(CStoreEngine), sUrl), CStoreEngine)
            Assert.True(RemotingServices.IsTransparentProxy(oClient))
            oClient.Initialize()

            oEngine.Dispose1()
            Assert.False(File.Exists(sUrlFile))
            Assert.Throws(Of SocketException)(Sub() Call New TcpClient("127.0.0.1", nPort).Close())
        Finally
            File.Delete(sUrlFile)
        End Try
    End Sub

End Class
