''' <summary>
''' Submit's offers: the log service answers with a fixed version (the updater is offered) or a knowledge base article;
''' "Yes" opens the address of Database\OSWeb.ini with the system's default handler, xdg-open, here a script of the
''' test that writes down what it was given.
''' </summary>
Partial Public Class FeedbackTests

    ''' <summary>
    ''' Each row pairs the log service's reply with the address that Yes must open. A "True;..."
    ''' reply opens UpdaterPickVersion exactly as the ini holds it. A "KBArticle;KB123" reply opens
    ''' KBURL with the article id appended.
    ''' </summary>
    <Theory>
    <InlineData("True;5.2", "http://updates.example/pick?custsys=")>
    <InlineData("KBArticle;KB123", "http://kb.example/articles/KB123")>
    Public Sub YesToAnOfferOpensItsAddress(ByVal sReply As String, ByVal sOpened As String)
        Dim sDir As String = MakeAppFolder()
        Directory.CreateDirectory(Path.Combine(sDir, "Database"))
        File.WriteAllLines(Path.Combine(sDir, "Database", "OSWeb.ini"), {"[OT_URLs]", "UpdaterPickVersion=http://updates.example/pick?custsys=", "KBURL=http://kb.example/articles/"})
        ' The script writes its first argument to opened.txt. Because sDir is put first on PATH,
        ' Submit's xdg-open finds this script, so the test reads the address and no browser opens.
        File.WriteAllText(Path.Combine(sDir, "xdg-open"), "#!/bin/sh" & vbLf & "echo ""$1"" > """ & sDir & "/opened.txt""" & vbLf)
        ' WaitForExit ensures the script is executable before Submit can run it.
        Process.Start("chmod", "+x """ & Path.Combine(sDir, "xdg-open") & """").WaitForExit()

        ' The log service on 127.0.0.1, reached as the proxy: it answers one post with sReply.
        Dim oListener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        ' Port 0 lets the system pick a free port, which is read back for the proxy address.
        oListener.Start()
        Dim oServer As Task = Task.Run(Sub()
                                           Using oClient As Net.Sockets.TcpClient = oListener.AcceptTcpClient(), oStream As Net.Sockets.NetworkStream = oClient.GetStream()
                                               Dim oReader As New StreamReader(oStream, Text.Encoding.ASCII)
                                               Dim sLine As String, nLength As Integer
                                               ' Header lines are read up to the blank line that
                                               ' ends them. Substring(15) drops "Content-Length:",
                                               ' and CInt accepts the space that is left.
                                               Do
                                                   sLine = oReader.ReadLine()
                                                   If sLine.StartsWith("Content-Length:", StringComparison.OrdinalIgnoreCase) Then nLength = CInt(sLine.Substring(15))
                                               Loop Until sLine = ""
                                               Dim acBody(nLength - 1) As Char, nRead As Integer
                                               ' Read can return fewer characters than asked for,
                                               ' so the loop runs until the whole posted body is
                                               ' taken in before the reply goes out.
                                               While nRead < nLength
                                                   nRead += oReader.Read(acBody, nRead, nLength - nRead)
                                               End While
                                               ' The length counts the reply plus its trailing
                                               ' CRLF: "KBArticle;KB123" has 15 characters, so the
                                               ' header says 17.
                                               Dim abReply() As Byte = Text.Encoding.ASCII.GetBytes("HTTP/1.1 200 OK" & vbCrLf & "Content-Length: " & (sReply.Length + 2) & vbCrLf & "Connection: close" & vbCrLf & vbCrLf & sReply & vbCrLf)
                                               oStream.Write(abReply, 0, abReply.Length)
                                           End Using
                                       End Sub)
        Dim oProxy As Net.IWebProxy = Net.WebRequest.DefaultWebProxy
        Dim sPath As String = Environment.GetEnvironmentVariable("PATH")
        ' Every request that uses the default proxy now reaches the listener instead of the real
        ' log service.
        Net.WebRequest.DefaultWebProxy = New Net.WebProxy("http://127.0.0.1:" & CType(oListener.LocalEndpoint, Net.IPEndPoint).Port & "/")
        Environment.SetEnvironmentVariable("PATH", sDir & ":" & sPath)
        ' The offer's message box is answered Yes.
        Dim sAsked As String = Nothing
        ' Application.Idle keeps firing while the modal box pumps messages. The handler does
        ' nothing until a visible MessageBoxForm exists, then keeps its caption and clicks the
        ' button whose text, without its mnemonic ampersand, is Yes.
        Dim oAnswer As EventHandler = Sub()
                                          Dim oBox As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Visible AndAlso f.GetType().Name = "MessageBoxForm")
                                          If oBox Is Nothing Then Exit Sub
                                          sAsked = oBox.Text
                                          oBox.Controls.OfType(Of Button)().First(Function(b) b.Text.Replace("&", "") = "Yes").PerformClick()
                                      End Sub
        AddHandler Application.Idle, oAnswer
        Try
            Dim oForm As Form = NewFeedbackForm(sDir)
            oForm.GetType().GetField("msData", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(oForm, "Error 5" & vbCrLf)
            Click(oForm, "cmdSubmit_Click")
            ' The server task ends only after it has answered one post, so this proves Submit
            ' posted within 10 seconds.
            Assert.True(oServer.Wait(10000))
            Dim sFile As String = Path.Combine(sDir, "opened.txt")
            ' The script may still be running. The loop polls for up to 100 × 50 ms, which is 5
            ' seconds, until the file ends with echo's newline, so a half-written line is never
            ' read.
            For i As Integer = 1 To 100
                If File.Exists(sFile) AndAlso File.ReadAllText(sFile).EndsWith(vbLf) Then Exit For
                Threading.Thread.Sleep(50)
            Next
            Assert.NotNull(sAsked)
            Assert.Equal(sOpened, File.ReadAllText(sFile).Trim())
        Finally
            ' PATH, the default proxy and the Idle handler belong to the whole process, so they
            ' are put back even when an assertion fails.
            RemoveHandler Application.Idle, oAnswer
            Environment.SetEnvironmentVariable("PATH", sPath)
            Net.WebRequest.DefaultWebProxy = oProxy
            oListener.Stop()
        End Try
    End Sub

End Class
