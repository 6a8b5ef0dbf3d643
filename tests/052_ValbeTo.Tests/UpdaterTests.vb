''' <summary>
''' The updater's main window driven through its own handlers: it reads the update's version and address from
''' Database\MSWeb.INI, downloads the update from the update-server stand-in on 127.0.0.1 and starts it, and reports
''' a failed download as a failure.
''' </summary>
Public Class UpdaterTests
    Implements IDisposable

    ''' <summary>
    ''' All tests use one fixed port, since only one server is started per process.
    ''' </summary>
    Private Const PORT As Integer = 18052
    ''' <summary>
    ''' xUnit constructs the class once per test, so this lock lets only the first constructor start
    ''' the server.
    ''' </summary>
    Private Shared ReadOnly moServerLock As New Object()
    ''' <summary>
    ''' Nothing until the server is started; shared by every test.
    ''' </summary>
    Private Shared msServed As String
    Private ReadOnly msApp As String = Path.Combine(Path.GetTempPath(), "valbeto_" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        SyncLock moServerLock
            If msServed Is Nothing Then
                msServed = Path.Combine(Path.GetTempPath(), "valbeto_served_" & Guid.NewGuid().ToString("N"))
                Directory.CreateDirectory(Path.Combine(msServed, "Release", "67"))
                ' A background thread does not keep the test process alive. The sleep only gives
                ' the server time to start listening; nothing checks that it is ready.
                Dim oServer As New Threading.Thread(Sub() UpdateServer.Program.Main({msServed, PORT.ToString()}))
                oServer.IsBackground = True
                oServer.Start()
                Threading.Thread.Sleep(500)
            End If
        End SyncLock
        Directory.CreateDirectory(Path.Combine(msApp, "Database"))
        File.WriteAllText(Path.Combine(msApp, "Database", "MSWeb.INI"), "[Version]" & vbCrLf & "Current=1.1.67.0" & vbCrLf & "Required=1.1.60.0" & vbCrLf &
            "[CysaTro_URLs]" & vbCrLf & "UpdateURL=http://127.0.0.1:" & PORT & "/%ReleaseType%/%BuildNumber%/CysaTroSetup.exe" & vbCrLf)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            ' A file still held open leaves the folder behind rather than failing the test.
            Directory.Delete(msApp, True)
        Catch ex As IOException
        End Try
    End Sub

    Private Shared Function Member(ByVal oForm As Form, ByVal sName As String) As Object
        ' WithEvents controls are stored in private fields named with a leading underscore, so
        ' controls are read through those fields.
        Return oForm.GetType().GetField("_" & sName, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(oForm)
    End Function

    Private Shared Function CallPrivate(ByVal oForm As Form, ByVal sName As String, ByVal ParamArray aArgs() As Object) As Object
        Return oForm.GetType().GetMethod(sName, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(oForm, aArgs)
    End Function

    ' The main window set up as its Load handler does, with the program folder at msApp.
    Private Function OpenUpdater() As Form
        ' The form is never shown, so Load never runs. AppPath must be set before InitGlobals
        ' reads Database\MSWeb.INI under it.
        Dim oForm As Form = CType(Activator.CreateInstance(GetType(ValbeTo.CWebUtility).Assembly.GetType("ValbeTo.frmMain"), True), Form)
        OSUtility.modAppUtils.AppPath = msApp
        Assert.True(CBool(CallPrivate(oForm, "InitGlobals")))
        Return oForm
    End Function

    Private Shared Function WaitForStatus(ByVal oForm As Form, ByVal ParamArray asEnds() As String) As String
        ' Polls up to 200 times 50 ms (10 s) for either final message. On timeout it returns
        ' whatever text is shown, so the assertion reports it.
        Dim oStatus As ToolStripItem = CType(Member(oForm, "slProgress"), ToolStripItem)
        For i As Integer = 1 To 200
            If Array.IndexOf(asEnds, oStatus.Text) >= 0 Then Exit For
            Threading.Thread.Sleep(50)
        Next
        Return oStatus.Text
    End Function

    <Fact>
    Public Sub DownloadsTheUpdateNamedInTheWebIniAndStartsIt()
        Dim sMarker As String = Path.Combine(msApp, "installed.txt")
        Dim sSetup As String = Path.Combine(msServed, "Release", "67", "CysaTroSetup.exe")
        ' The update is a small program that leaves a marker file when it runs.
        Using oCompiler As New Microsoft.CSharp.CSharpCodeProvider()
            Dim oOptions As New CodeDom.Compiler.CompilerParameters() With {.GenerateExecutable = True, .OutputAssembly = sSetup}
            ' The setup leaves a marker file, so the test can see that it was actually started.
            Dim oResult = oCompiler.CompileAssemblyFromSource(oOptions, "class P { static void Main() { System.IO.File.WriteAllText(@""" & sMarker & """, ""installed""); } }")
            Assert.Empty(oResult.Errors)
        End Using
        Dim oForm As Form = OpenUpdater()
        Assert.Equal("1.1.67.0", CType(Member(oForm, "lblUpdateVersion"), Label).Text)
        ' The download finishes in the background, hence the wait for the status text.
        CallPrivate(oForm, "cmdDownload_Click", Nothing, EventArgs.Empty)
        Assert.Equal("Download is complete.", WaitForStatus(oForm, "Download is complete.", "Download has errored, please try again."))
        ' The update lands in Updates under the program folder, byte for byte as served.
        Assert.Equal(File.ReadAllBytes(sSetup), File.ReadAllBytes(Path.Combine(msApp, "Updates", "CysaTroSetup.exe")))
        CallPrivate(oForm, "cmdInstall_Click", Nothing, EventArgs.Empty)
        ' Install starts the setup and returns at once; polls up to 10 s for its marker.
        For i As Integer = 1 To 200
            If File.Exists(sMarker) Then Exit For
            Threading.Thread.Sleep(50)
        Next
        Assert.Equal("installed", File.ReadAllText(sMarker))
    End Sub

    <Fact>
    Public Sub AFailedDownloadIsReportedAsAFailureAndMayBeTriedAgain()
        ' With the file gone the request fails. The download test compiles the file anew each
        ' time, so test order does not matter.
        File.Delete(Path.Combine(msServed, "Release", "67", "CysaTroSetup.exe"))
        Dim oForm As Form = OpenUpdater()
        CallPrivate(oForm, "cmdDownload_Click", Nothing, EventArgs.Empty)
        Assert.Equal("Download has errored, please try again.", WaitForStatus(oForm, "Download is complete.", "Download has errored, please try again."))
        ' The Download button is enabled again after a failure, which allows the retry.
        Assert.True(CType(Member(oForm, "cmdDownload"), Button).Enabled)
    End Sub

    <Fact>
    Public Sub NoUpdateWhenTheWebVersionIsNotNewer()
        File.WriteAllText(Path.Combine(msApp, "Database", "MSWeb.INI"), "[Version]" & vbCrLf & "Current=1.1.65.0" & vbCrLf & "Required=1.1.60.0" & vbCrLf)
        Dim oForm As Form = CType(Activator.CreateInstance(GetType(ValbeTo.CWebUtility).Assembly.GetType("ValbeTo.frmMain"), True), Form)
        OSUtility.modAppUtils.AppPath = msApp
        Assert.False(CBool(CallPrivate(oForm, "InitGlobals")))
    End Sub

    <Fact>
    Public Sub NoUpdateWhenTheWebIniIsMissing()
        File.Delete(Path.Combine(msApp, "Database", "MSWeb.INI"))
        Dim oForm As Form = CType(Activator.CreateInstance(GetType(ValbeTo.CWebUtility).Assembly.GetType("ValbeTo.frmMain"), True), Form)
        OSUtility.modAppUtils.AppPath = msApp
        Assert.False(CBool(CallPrivate(oForm, "InitGlobals")))
    End Sub
    ''' <summary>
    ''' The release notes link opens the address MSWeb.INI names with the system's default handler (xdg-open here, a
    ''' script of the test that writes down what it was given).
    ''' </summary>
    <Fact>
    Public Sub TheReleaseNotesLinkOpensItsAddress()
        ' Appended after UpdateURL, so the key falls in the last section, [CysaTro_URLs].
        File.AppendAllText(Path.Combine(msApp, "Database", "MSWeb.INI"), "ReleaseNotesURL=http://notes.example/67" & vbCrLf)
        ' The trailing newline from echo tells the wait loop below that the write is complete.
        File.WriteAllText(Path.Combine(msApp, "xdg-open"), "#!/bin/sh" & vbLf & "echo ""$1"" > """ & msApp & "/opened.txt""" & vbLf)
        Process.Start("chmod", "+x """ & Path.Combine(msApp, "xdg-open") & """").WaitForExit()
        Dim sPath As String = Environment.GetEnvironmentVariable("PATH")
        ' Prepending the folder puts this script ahead of any system xdg-open; the colon is the
        ' Unix PATH separator.
        Environment.SetEnvironmentVariable("PATH", msApp & ":" & sPath)
        Try
            CallPrivate(OpenUpdater(), "lblReleaseNotes_LinkClicked", Nothing, Nothing)
            Dim sFile As String = Path.Combine(msApp, "opened.txt")
            For i As Integer = 1 To 100
                ' Polls up to 100 times 50 ms (5 s) for the complete line.
                If File.Exists(sFile) AndAlso File.ReadAllText(sFile).EndsWith(vbLf) Then Exit For
                Threading.Thread.Sleep(50)
            Next
            Assert.Equal("http://notes.example/67", File.ReadAllText(sFile).Trim())
        Finally
            ' PATH is restored even when the test fails, so later tests find the system's
            ' programs.
            Environment.SetEnvironmentVariable("PATH", sPath)
        End Try
    End Sub

End Class
