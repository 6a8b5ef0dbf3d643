' Tests a SOAP client proxy against a small in-process HTTP listener instead of a live service.
' The constructor starts the listener on a random loopback port and a background thread that
' answers every request. Each answer is the body a test sets through NewProxy, wrapped in a SOAP
' envelope. The thread records the last request's SOAPAction header and body in fields, which the
' tests read after each call returns. Dispose closes the listener, and that ends the serving loop.
Imports System.IO
Imports System.Net
Imports System.Threading
Imports Xunit

''' <summary>
''' The proxy's operations against a small SOAP service on 127.0.0.1 (the vendor's service is not
''' rebuilt). Each test gives the body the service answers with and reads back what the proxy sent.
''' </summary>
Public Class GaltaToTests
    Implements IDisposable

    ''' <summary>
    ''' The response elements use this namespace, and the proxy sends the SOAPAction header as this
    ''' namespace plus "/" and the operation name, in quotes.
    ''' </summary>
    Private Const NS As String = "http://tempuri.org/GaltaTo/Service1"
    Private ReadOnly moListener As New HttpListener()
    Private ReadOnly msUrl As String
    ''' <summary>
    ''' NewProxy writes msAnswer before any call; Serve overwrites msRequest and msAction on each
    ''' request, so they only hold the latest one.
    ''' </summary>
    Private msAnswer As String
    Private msRequest As String
    Private msAction As String

    Public Sub New()
        ' Random.Next excludes its upper bound, so the port lies between 20000 and 39999.
        Dim nPort As Integer = New Random().Next(20000, 40000)
        msUrl = "http://127.0.0.1:" & nPort & "/galtato/galtato.asmx"
        ' HttpListener prefixes must end in "/"; this one covers the .asmx path held in msUrl.
        moListener.Prefixes.Add("http://127.0.0.1:" & nPort & "/galtato/")
        moListener.Start()
        ' A background thread does not keep the test process alive if the listener is never
        ' closed.
        Dim oThread As New Thread(AddressOf Serve) With {.IsBackground = True}
        oThread.Start()
    End Sub

    Private Sub Serve()
        Try
            Do
                ' GetContext blocks until a request arrives; once Dispose closes the listener it
                ' throws, and the catches below end the thread quietly.
                Dim oCtx As HttpListenerContext = moListener.GetContext()
                msAction = oCtx.Request.Headers("SOAPAction")
                Using oReader As New StreamReader(oCtx.Request.InputStream)
                    msRequest = oReader.ReadToEnd()
                End Using
                ' msAnswer must be a whole response element in the NS namespace, since only the
                ' envelope and body are added here.
                Dim abBody() As Byte = Text.Encoding.UTF8.GetBytes("<?xml version=""1.0"" encoding=""utf-8""?><soap:Envelope xmlns:soap=""http://schemas.xmlsoap.org/soap/envelope/""><soap:Body>" & msAnswer & "</soap:Body></soap:Envelope>")
                oCtx.Response.ContentType = "text/xml; charset=utf-8"
                oCtx.Response.OutputStream.Write(abBody, 0, abBody.Length)
                ' Closing the response sends it and completes the exchange, which lets the proxy's
                ' call return.
                oCtx.Response.Close()
            Loop
        Catch ex As HttpListenerException
        Catch ex As ObjectDisposedException
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        moListener.Close()
    End Sub

    ''' <summary>
    ''' The answer is stored before the proxy exists, so the test's first call already gets it;
    ''' setting Url sends the proxy to the local listener.
    ''' </summary>
    Private Function NewProxy(ByVal sAnswer As String) As RenbeLix.GaltaTo.GaltaTo
        msAnswer = sAnswer
        Return New RenbeLix.GaltaTo.GaltaTo() With {.Url = msUrl}
    End Function

    <Fact>
    Public Sub CheckRegCodesReturnsTheServiceRefusal()
        Dim oProxy As RenbeLix.GaltaTo.GaltaTo = NewProxy("<CheckRegCodesResponse xmlns=""" & NS & """><CheckRegCodesResult>false</CheckRegCodesResult><abValid><boolean>false</boolean><boolean>false</boolean></abValid></CheckRegCodesResponse>")
        Dim abValid() As Boolean = Nothing
        Assert.False(oProxy.CheckRegCodes(New String() {"A-1", "B-2"}, 42, 7, abValid, "site"))
        Assert.Equal(New Boolean() {False, False}, abValid)
        Assert.Equal("""" & NS & "/CheckRegCodes""", msAction)
        Assert.Contains("<string>B-2</string>", msRequest)

        ' The event form hands the same answer over in its CompletedEventArgs.
        Dim oDone As New ManualResetEvent(False)
        Dim oArgs As CheckRegCodesCompletedEventArgs = Nothing
        AddHandler oProxy.CheckRegCodesCompleted, Sub(s, e)
                                                      oArgs = e
                                                      oDone.Set()
                                                  End Sub
        ' msAnswer is unchanged, so this one-code request still gets the two-boolean answer, which
        ' is why the length checked below is 2.
        oProxy.CheckRegCodesAsync(New String() {"A-1"}, 42, 7, Nothing, "site")
        Assert.True(oDone.WaitOne(10000))
        Assert.False(oArgs.Result)
        Assert.Equal(2, oArgs.abValid.Length)
    End Sub

    <Fact>
    Public Sub GetCustInfoFillsTheAccountOutputs()
        Dim oProxy As RenbeLix.GaltaTo.GaltaTo = NewProxy("<GetCustInfoResponse xmlns=""" & NS & """><GetCustInfoResult>true</GetCustInfoResult><nCustNum>1234</nCustNum><sName>Test User</sName><asCDKeys><string>K1</string></asCDKeys></GetCustInfoResponse>")
        Dim nCust As Integer, sName As String = "", asKeys() As String = Nothing
        Assert.True(oProxy.GetCustInfo("id", "pw", nCust, sName, asKeys, "key"))
        Assert.Equal(1234, nCust)
        Assert.Equal("Test User", sName)
        Assert.Equal(New String() {"K1"}, asKeys)
    End Sub

    <Fact>
    Public Sub SetDataFeedReportsUsage()
        Dim oProxy As RenbeLix.GaltaTo.GaltaTo = NewProxy("<SetDataFeedResponse xmlns=""" & NS & """><SetDataFeedResult>true</SetDataFeedResult></SetDataFeedResponse>")
        Assert.True(oProxy.SetDataFeed(55, "FeedA", "RT", "key"))
        Assert.Contains("<sData1>FeedA</sData1>", msRequest)
    End Sub

    <Fact>
    Public Sub NewMessageCountReadsTheCount()
        Dim oProxy As RenbeLix.GaltaTo.GaltaTo = NewProxy("<NewMessageCountResponse xmlns=""" & NS & """><NewMessageCountResult>3</NewMessageCountResult></NewMessageCountResponse>")
        Assert.Equal(3, oProxy.NewMessageCount(55, 1, "site"))
    End Sub

    <Fact>
    Public Sub LoginUserReturnsTheServiceDate()
        Dim oProxy As RenbeLix.GaltaTo.GaltaTo = NewProxy("<LoginUserResponse xmlns=""" & NS & """><LoginUserResult>2026-12-14T09:30:00</LoginUserResult></LoginUserResponse>")
        Assert.Equal(New Date(2026, 12, 14, 9, 30, 0), oProxy.LoginUser("p", "u", "RT", "prod", "1", "1", "os", "c", "s", "h", "", "", "key"))
    End Sub
End Class
