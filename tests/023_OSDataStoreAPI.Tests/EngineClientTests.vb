Imports System.Threading

''' <summary>
''' CDataStoreLib.Initialize/Terminate, as its host calls them, with the data store engine program running (its
''' CStoreEngine reached over the engine's remoting channel) and with none.
''' </summary>
Public Class EngineClientTests

    Private Shared ReadOnly msUrlFile As String = Path.Combine(Path.GetTempPath(), OSDataStoreEngine.CStoreEngine.ENGINE_URL_FILE)

    Private Shared Function WaitFor(ByVal fDone As Func(Of Boolean)) As Boolean
        For i As Integer = 1 To 300
            If fDone() Then Return True
            Thread.Sleep(100)
        Next
        Return False
    End Function

    <Fact>
    Public Sub InitializeCallsTheEngineInTheEngineProcess()
        File.Delete(msUrlFile)
        ' Mono's trace prints, in the engine process, each entry into the engine's Initialize.
        Dim oStart As New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "OSDataStoreEngine.exe") & """")
        oStart.UseShellExecute = False
        oStart.RedirectStandardOutput = True
        oStart.EnvironmentVariables("MONO_IOMAP") = "all"
        oStart.EnvironmentVariables("MONO_ENV_OPTIONS") = "--trace=M:OSDataStoreEngine.CStoreEngine:Initialize"
        Dim oEngine As Process = Process.Start(oStart)
        Dim nCalls As Integer
        AddHandler oEngine.OutputDataReceived, Sub(s As Object, e As DataReceivedEventArgs)
                                                   If e.Data IsNot Nothing AndAlso e.Data.Contains("ENTER: OSDataStoreEngine.CStoreEngine:Initialize") Then Interlocked.Increment(nCalls)
                                               End Sub
        oEngine.BeginOutputReadLine()
        Try
            Assert.True(WaitFor(Function() File.Exists(msUrlFile) AndAlso File.ReadAllText(msUrlFile).Length > 0))
            Assert.Matches("^tcp://127\.0\.0\.1:[1-9][0-9]*/CStoreEngine$", File.ReadAllText(msUrlFile))
            Thread.Sleep(500)
            Assert.Equal(0, nCalls)

            Dim oLib As New CDataStoreLib()
            oLib.Initialize()
            Assert.True(WaitFor(Function() nCalls = 1))
            oLib.Terminate()
            Assert.Null(goDataStore)

            ' Terminate lets the engine go, and the engine serves the next client.
            oLib.Initialize()
            Assert.True(WaitFor(Function() nCalls = 2))
            oLib.Terminate()
            Assert.False(oEngine.HasExited)
        Finally
            oEngine.Kill()
            oEngine.WaitForExit()
            File.Delete(msUrlFile)
        End Try
    End Sub

    <Fact>
    Public Sub WithoutARunningEngineTheLibraryStartsAndEndsInProcess()
        ' The URL left by an engine that has gone: its port no longer listens.
        Dim oListener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        oListener.Start()
        Dim nPort As Integer = CType(oListener.LocalEndpoint, Net.IPEndPoint).Port
        oListener.Stop()
        File.WriteAllText(msUrlFile, "tcp://127.0.0.1:" & nPort & "/CStoreEngine")
        Try
            Dim oLib As New CDataStoreLib()
            oLib.Initialize()
            Assert.NotNull(goDataStore)
            oLib.Terminate()
            Assert.Null(goDataStore)

            File.Delete(msUrlFile)
            oLib.Initialize()
            Assert.NotNull(goDataStore)
            oLib.Terminate()
        Finally
            File.Delete(msUrlFile)
        End Try
    End Sub

End Class
