' Starts the feedback program under mono from a fresh temporary folder holding copies of the
' test's binaries, with http_proxy pointed at a loopback listener that accepts one connection,
' captures the request line and body, and sends back a given reply. Tests check that captured
' request, the program's own log in its Logs folder and marker files. Other tests build the form
' by reflection, set AppPath and the log-name field, and invoke click handlers directly. Every
' folder made is recorded and deleted in Dispose. Parallel runs are disabled because tests set the
' shared AppPath and the process PATH variable.
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The feedback program started as a user starts it (its own folder, command line) against a log
''' service on 127.0.0.1 reached as the HTTP proxy, and its buttons driven through their handlers.
''' </summary>
Public Class FeedbackTests
    Implements IDisposable

    ''' <summary>
    ''' Every folder MakeAppFolder creates, so Dispose can remove them after the test.
    ''' </summary>
    Private ReadOnly masDirs As New List(Of String)

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each sDir As String In masDirs
            Try
                ' An IOException on one folder is ignored so the remaining folders are still
                ' deleted; other exceptions still propagate.
                Directory.Delete(sDir, True)
            Catch ex As IOException
            End Try
        Next
    End Sub

    ' A folder holding the program and its libraries, as installed; AppPath is the program's folder.
    Private Function MakeAppFolder() As String
        ' A GUID in the name gives each test its own folder.
        Dim sDir As String = Path.Combine(Path.GetTempPath(), "vallelio_" & Guid.NewGuid().ToString("N"))
        masDirs.Add(sDir)
        Directory.CreateDirectory(Path.Combine(sDir, "Logs"))
        Dim sBin As String = Path.GetDirectoryName(GetType(FeedbackTests).Assembly.Location)
        For Each sFile As String In Directory.GetFiles(sBin)
            ' Only .dll files and the program itself are copied, flat, so the program finds its
            ' libraries beside it as in an install.
            If sFile.EndsWith(".dll") OrElse Path.GetFileName(sFile) = "VALLELIO.exe" Then File.Copy(sFile, Path.Combine(sDir, Path.GetFileName(sFile)))
        Next
        Return sDir
    End Function

    ' Runs the program; a listener on 127.0.0.1 answers one POST with sReply and hands back its request line and body.
    Private Shared Function RunProgram(ByVal sDir As String, ByVal sArgs As String, ByVal sReply As String) As String
        ' Port 0 lets the system choose a free port, read back for the proxy setting.
        Dim oListener As New TcpListener(IPAddress.Loopback, 0)
        oListener.Start()
        Dim sRequest As String = Nothing
        Dim oServer As New Threading.Thread(
            Sub()
                Try
                    Using oClient As TcpClient = oListener.AcceptTcpClient(), oStream As NetworkStream = oClient.GetStream()
                        Dim oReader As New StreamReader(oStream, Encoding.ASCII)
                        ' The first line is the request line, e.g. "POST <absolute URI> HTTP/1.1",
                        ' because the program reaches the service through the proxy.
                        Dim sFirst As String = oReader.ReadLine(), sLine As String, nLength As Integer
                        Do
                            sLine = oReader.ReadLine()
                            ' Headers are read up to the blank line; without a Content-Length
                            ' header nLength stays 0.
                            If sLine.StartsWith("Content-Length:", StringComparison.OrdinalIgnoreCase) Then nLength = CInt(sLine.Substring(15).Trim())
                        Loop Until sLine.Length = 0
                        ' With nLength 0 the upper bound is -1, giving an empty body array.
                        Dim acBody(nLength - 1) As Char
                        Dim nRead As Integer = 0
                        While nRead < nLength
                            ' Read may return fewer chars than asked for, so it loops until the
                            ' whole body is in.
                            nRead += oReader.Read(acBody, nRead, nLength - nRead)
                        End While
                        sRequest = sFirst & vbLf & New String(acBody)
                        ' ASCII gives one byte per char, so sReply.Length is also its byte count.
                        Dim abReply() As Byte = Encoding.ASCII.GetBytes("HTTP/1.1 200 OK" & vbCrLf & "Content-Type: text/plain" & vbCrLf & "Content-Length: " & sReply.Length & vbCrLf & "Connection: close" & vbCrLf & vbCrLf & sReply)
                        oStream.Write(abReply, 0, abReply.Length)
                    End Using
                Catch ex As SocketException
                End Try
            End Sub)
        oServer.Start()
        Dim oInfo As New ProcessStartInfo("mono", """" & Path.Combine(sDir, "VALLELIO.exe") & """ " & sArgs)
        oInfo.UseShellExecute = False
        oInfo.WorkingDirectory = sDir
        ' Lets the program's Windows-style paths, such as backslash separators, resolve on the
        ' Unix file system.
        oInfo.EnvironmentVariables("MONO_IOMAP") = "all"
        ' Routes the program's HTTP traffic to the listener instead of the real service.
        oInfo.EnvironmentVariables("http_proxy") = "http://127.0.0.1:" & CType(oListener.LocalEndpoint, IPEndPoint).Port & "/"
        Using oProcess As Process = Process.Start(oInfo)
            Assert.True(oProcess.WaitForExit(60000), "the program did not end")
            Assert.Equal(0, oProcess.ExitCode)
        End Using
        ' Stopping the listener makes a still-pending AcceptTcpClient throw a SocketException,
        ' which the thread catches, so sRequest stays Nothing when the program sent nothing.
        oListener.Stop()
        oServer.Join(5000)
        Return sRequest
    End Function

    Private Shared Function ProgramLog(ByVal sDir As String) As String
        Dim sFile As String = Path.Combine(sDir, "Logs", "vallelio.log")
        ' A missing log reads as empty, so Contains and DoesNotContain checks still run.
        Return If(File.Exists(sFile), File.ReadAllText(sFile), "")
    End Function

    <Fact>
    Public Sub AutoSubmitPostsTheLogAndTheVersionLogToTheService()
        Dim sDir As String = MakeAppFolder()
        File.WriteAllText(Path.Combine(sDir, "CysaTro.log"), "Error 91 in frmMain.Load" & vbCrLf)
        File.WriteAllText(Path.Combine(sDir, "Logs", "OrigVer.log"), "Version 2026.1" & vbCrLf)

        Dim sRequest As String = RunProgram(sDir, "/AutoSubmit", "True;5.2" & vbCrLf)

        ' The body is the main log followed directly by the version log.
        Assert.Equal("POST http://www.logservice.example/bin_Logging/QAOTLog.asp HTTP/1.1" & vbLf & "Error 91 in frmMain.Load" & vbCrLf & "Version 2026.1" & vbCrLf, sRequest)
        Assert.True(File.Exists(Path.Combine(sDir, "QALogDone")))
        ' An answer naming the fixed version is a delivered log, not a failure.
        Assert.DoesNotContain("Unable to send log", ProgramLog(sDir))
    End Sub

    <Fact>
    Public Sub AutoSubmitLogsARefusalOfTheService()
        Dim sDir As String = MakeAppFolder()
        File.WriteAllText(Path.Combine(sDir, "CysaTro.log"), "Error 5" & vbCrLf)

        RunProgram(sDir, "/AutoSubmit", "False" & vbCrLf)

        Assert.Contains("Unable to send log. Result: False", ProgramLog(sDir))
    End Sub

    ' A log of its own that cannot be opened (no Logs folder) leaves the program's later logging quiet: it still sends the log and ends.
    <Fact>
    Public Sub WithoutItsLogsFolderTheProgramStillSendsTheLogAndEnds()
        Dim sDir As String = MakeAppFolder()
        ' With Logs gone the program cannot open its own log.
        Directory.Delete(Path.Combine(sDir, "Logs"))
        File.WriteAllText(Path.Combine(sDir, "CysaTro.log"), "Error 5" & vbCrLf)

        Assert.EndsWith(vbLf & "Error 5" & vbCrLf, RunProgram(sDir, "/AutoSubmit", "False" & vbCrLf))
    End Sub

    <Fact>
    Public Sub LogFileSwitchChoosesTheLogToSend()
        Dim sDir As String = MakeAppFolder()
        File.WriteAllText(Path.Combine(sDir, "CysaTro.log"), "default log" & vbCrLf)
        File.WriteAllText(Path.Combine(sDir, "OmniPilot.log"), "named log" & vbCrLf)

        Dim sRequest As String = RunProgram(sDir, "/LogFile:OmniPilot.log /AutoSubmit", "False" & vbCrLf)

        Assert.EndsWith(vbLf & "named log" & vbCrLf, sRequest)
    End Sub

    <Fact>
    Public Sub WithoutALogTheProgramEndsAndSendsNothing()
        Dim sDir As String = MakeAppFolder()

        ' Nothing means the listener never received a connection.
        Assert.Null(RunProgram(sDir, "", "False"))
        Assert.False(File.Exists(Path.Combine(sDir, "QALogDone")))
    End Sub

    ' The handlers run on the form as made, with AppPath, the engine and the log name that Load sets
    ' for a plain start: showing it here would take the test runner's folder as AppPath.
    Private Shared Function NewFeedbackForm(ByVal sDir As String) As Form
        Call New CUtility().SetDBEngine(New dao.DBEngine)
        modAppUtils.AppPath = sDir
        Dim oType As Type = Assembly.Load("VALLELIO").GetType("VALLELIO.frmVALLELIO")
        ' True allows a non-public constructor.
        Dim oForm As Form = CType(Activator.CreateInstance(oType, True), Form)
        ' Sets the log name that Load would set for a plain start, since Load does not run here.
        oType.GetField("msLogFileName", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(oForm, "CysaTro.log")
        Return oForm
    End Function

    Private Shared Sub Click(ByVal oForm As Form, ByVal sHandler As String)
        ' The form is passed as the sender, with empty event args, as a button click would pass
        ' them.
        oForm.GetType().GetMethod(sHandler, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(oForm, New Object() {oForm, EventArgs.Empty})
    End Sub

    <Fact>
    Public Sub NeverAskAgainStoresTheOptOutInTheSettingsFile()
        Dim sDir As String = MakeAppFolder()
        Dim oForm As Form = NewFeedbackForm(sDir)
        Click(oForm, "cmdNeverAskAgain_Click")

        Dim oIni As New CIni(Path.Combine(sDir, "CysaTro.otd"), "Ini")
        ' The default True means False can only come from a stored opt-out.
        Assert.False(CBool(oIni.LoadData("Global", "ParticipateInFeedback", True)))
        oIni.Dispose()
    End Sub

    <Fact>
    Public Sub ViewOpensTheLogInTheEditor()
        Dim sDir As String = MakeAppFolder()
        Dim sEditor As String = Path.Combine(sDir, "notepad")
        File.WriteAllText(sEditor, "#!/bin/sh" & vbLf & "echo ""$1"" > """ & sDir & "/opened.txt""" & vbLf)
        Process.Start("chmod", "+x """ & sEditor & """").WaitForExit()
        Dim sPath As String = Environment.GetEnvironmentVariable("PATH")
        Environment.SetEnvironmentVariable("PATH", sDir & ":" & sPath)
        Try
            Dim oForm As Form = NewFeedbackForm(sDir)
            Click(oForm, "cmdView_Click")
            Dim sOpened As String = Path.Combine(sDir, "opened.txt")
            ' The editor runs as its own process, so this polls up to 100 × 50 ms = 5 s for its
            ' output.
            For i As Integer = 1 To 100
                If File.Exists(sOpened) Then Exit For
                Threading.Thread.Sleep(50)
            Next
            ' The path is joined with a backslash, as the program builds it.
            Assert.Equal(sDir & "\CysaTro.log", File.ReadAllText(sOpened).Trim())
        Finally
            ' Restores PATH even when an assertion fails, since later tests share the process
            ' environment.
            Environment.SetEnvironmentVariable("PATH", sPath)
        End Try
    End Sub

End Class
