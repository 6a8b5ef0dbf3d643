' Stands in for the product's update web server, which is outside the suite: it serves the files of one folder over HTTP
' on this machine (127.0.0.1), so that 052_ValbeTo's download job has an update to fetch. MSWeb.ini's UpdateURL points at it.
'   UpdateServer.exe <folder> [port]        (port 8052 by default; a missing file answers 404)
Imports System.IO
Imports System.Net

Public Module Program

    Public Function Main(ByVal asArgs() As String) As Integer
        If asArgs.Length < 1 OrElse Not Directory.Exists(asArgs(0)) Then
            Console.Error.WriteLine("usage: UpdateServer.exe <folder> [port]")
            Return 2
        End If
        Dim oListener As New HttpListener()
        oListener.Prefixes.Add("http://127.0.0.1:" & If(asArgs.Length > 1, asArgs(1), "8052") & "/")
        oListener.Start()
        Console.WriteLine("serving " & Path.GetFullPath(asArgs(0)) & " on " & oListener.Prefixes.First())
        Do
            Dim oContext As HttpListenerContext = oListener.GetContext()
            Dim sFile As String = Path.Combine(asArgs(0), Uri.UnescapeDataString(oContext.Request.Url.AbsolutePath).TrimStart("/"c))
            If File.Exists(sFile) Then
                Dim abData() As Byte = File.ReadAllBytes(sFile)
                oContext.Response.ContentLength64 = abData.Length
                oContext.Response.OutputStream.Write(abData, 0, abData.Length)
            Else
                oContext.Response.StatusCode = 404
            End If
            Console.WriteLine(oContext.Response.StatusCode & " " & oContext.Request.Url.AbsolutePath)
            oContext.Response.Close()
        Loop
    End Function

End Module
