' Stands in for the GA community web service (SOAP, "GaltaToSoap"), which is outside the suite: 033_OSGeneticAlgorithmSolver
' uploads the statistics of the inputs a GA run used and its high quality rules to it, and downloads the inputs other runs
' ranked. It keeps what it is sent in memory, on this machine (127.0.0.1), and answers from it:
'   GaltaTo.exe [port]        (port 8033 by default; the client's appSettings key "GaltaToSoap" holds http://127.0.0.1:port/)
' An input is ranked by the mean change in profit per trade, hit rate and equity curve that removing it made, over the
' runs that sent it; downloads from the "clean" table also see what was sent to the "dirty" one, uncleaned. The club membership check (NClubServerEnabled) is never granted.
Imports System.IO
Imports System.Net
Imports System.Security.Cryptography
Imports System.Text
Imports System.Xml.Linq

Public Module Program

    Public Function Main(ByVal asArgs() As String) As Integer
        Dim oServer As New CGaltaToServer()
        oServer.Start(If(asArgs.Length > 0, CInt(asArgs(0)), 8033))
        Console.WriteLine("GA web service on " & oServer.Address)
        Do
            Threading.Thread.Sleep(1000)
        Loop
    End Function

End Module

''' <summary>
''' The service: an HTTP listener answering the SOAP operations the client calls.
''' </summary>
Public Class CGaltaToServer

    Private Const SERVICE_NAMESPACE As String = "http://tempuri.org/"
    Private ReadOnly soap As XNamespace = "http://schemas.xmlsoap.org/soap/envelope/"
    Private ReadOnly service As XNamespace = SERVICE_NAMESPACE

    ''' <summary>One input's statistics from one run.</summary>
    Public Class CInputStats
        Public TableID, RunID, InputType, Iterations, Used, Removed As Integer
        Public IsLong, Required As Boolean
        Public Input, Symbol, Condition, Timeframe As String
        Public DeltaPPT, StDevPPT, DeltaHR, StDevHR, DeltaEC, StDevEC As Double
    End Class

    Private moListener As HttpListener
    Private mnNextRunID As Integer = 1
    Public ReadOnly InputStats As New List(Of CInputStats)
    ''' <summary>The rules sent (their XML).</summary>
    Public ReadOnly Rules As New List(Of String)

    Public ReadOnly Property Address As String
        Get
            Return moListener.Prefixes.First()
        End Get
    End Property

    Public Sub Start(ByVal nPort As Integer)
        moListener = New HttpListener()
        moListener.Prefixes.Add("http://127.0.0.1:" & nPort & "/")
        moListener.Start()
        moListener.BeginGetContext(AddressOf OnRequest, Nothing)
    End Sub

    Public Sub [Stop]()
        moListener.Close()
    End Sub

    Private Sub OnRequest(ByVal oResult As IAsyncResult)
        Dim oContext As HttpListenerContext
        Try
            oContext = moListener.EndGetContext(oResult)
        Catch ex As ObjectDisposedException
            Exit Sub
        Catch ex As HttpListenerException
            Exit Sub
        End Try
        moListener.BeginGetContext(AddressOf OnRequest, Nothing)

        Dim sResponse As String
        Try
            Dim oCall As XElement
            Using oReader As New StreamReader(oContext.Request.InputStream, Encoding.UTF8)
                oCall = XElement.Parse(oReader.ReadToEnd()).Element(soap + "Body").Elements().First()
            End Using
            Dim oResponse As New XElement(service + (oCall.Name.LocalName & "Response"))
            SyncLock InputStats
                Answer(oCall, oResponse)
            End SyncLock
            sResponse = Envelope(oResponse)
        Catch ex As Exception
            oContext.Response.StatusCode = 500
            sResponse = Envelope(New XElement(soap + "Fault", New XElement("faultcode", "soap:Server"), New XElement("faultstring", ex.Message)))
        End Try
        Dim abData() As Byte = Encoding.UTF8.GetBytes(sResponse)
        oContext.Response.ContentType = "text/xml; charset=utf-8"
        oContext.Response.ContentLength64 = abData.Length
        oContext.Response.OutputStream.Write(abData, 0, abData.Length)
        oContext.Response.Close()
    End Sub

    Private Function Envelope(ByVal oBody As XElement) As String
        Return New XElement(soap + "Envelope", New XElement(soap + "Body", oBody)).ToString()
    End Function

    Private Sub Answer(ByVal oCall As XElement, ByVal oResponse As XElement)
        Dim p = Function(sName As String) CStr(oCall.Element(service + sName))
        Select Case oCall.Name.LocalName
            Case "GACreateRunIDEx"
                oResponse.Add(New XElement(service + "GACreateRunIDExResult", mnNextRunID))
                mnNextRunID += 1
            Case "GADeleteInputStatsEx"
                InputStats.RemoveAll(Function(o) o.TableID = CInt(p("nTableID")) AndAlso o.RunID = CInt(p("nRunID")))
            Case "GASaveInputStatsEx"
                InputStats.Add(New CInputStats With {
                    .TableID = CInt(p("nTableID")), .RunID = CInt(p("nRunID")), .IsLong = System.Xml.XmlConvert.ToBoolean(p("bLong")),
                    .Input = p("sInput"), .InputType = CInt(p("nType")), .Symbol = p("sSymbol"), .Required = System.Xml.XmlConvert.ToBoolean(p("bRequired")),
                    .Condition = p("sCondition"), .Timeframe = p("sTimeframe"), .Iterations = CInt(p("nIterations")), .Used = CInt(p("nUsed")),
                    .Removed = CInt(p("nRemoved")), .DeltaPPT = System.Xml.XmlConvert.ToDouble(p("dDeltaPPT")), .StDevPPT = System.Xml.XmlConvert.ToDouble(p("dStDevPPT")),
                    .DeltaHR = System.Xml.XmlConvert.ToDouble(p("dDeltaHR")), .StDevHR = System.Xml.XmlConvert.ToDouble(p("dStDevHR")),
                    .DeltaEC = System.Xml.XmlConvert.ToDouble(p("dDeltaEC")), .StDevEC = System.Xml.XmlConvert.ToDouble(p("dStDevEC"))})
            Case "GAGetInputsEx"
                GetInputs(CInt(p("nTableID")), CInt(p("nMaxInputs")), System.Xml.XmlConvert.ToBoolean(p("bLong")), p("sLastHash"), oResponse)
            Case "GASaveHighQualityRuleEx"
                Rules.Add(p("sRuleXML"))
            Case "NClubServerEnabled"
                oResponse.Add(New XElement(service + "NClubServerEnabledResult", "false"))
            Case Else
                Throw New InvalidOperationException("Unknown operation " & oCall.Name.LocalName)
        End Select
    End Sub

    ''' <summary>
    ''' The inputs of one table and side, by hash after sLastHash, at most nMax, each with its mean
    ''' changes (rank) and the number of runs behind them.
    ''' </summary>
    Private Sub GetInputs(ByVal nTableID As Integer, ByVal nMax As Integer, ByVal bLong As Boolean, ByVal sLastHash As String, ByVal oResponse As XElement)
        Dim colInputs As New SortedList(Of String, List(Of CInputStats))(StringComparer.Ordinal)
        For Each oStats As CInputStats In InputStats
            ' The service cleans what runs send to the "dirty" table (1) into the "clean" table (2)
            ' that downloads read; this stand-in does no cleaning, so table 2 serves both.
            If (oStats.TableID = nTableID OrElse (nTableID = 2 AndAlso oStats.TableID = 1)) AndAlso oStats.IsLong = bLong Then
                Dim sHash As String = InputHash(oStats.Input, oStats.InputType, oStats.Symbol, oStats.Condition, bLong)
                If Not colInputs.ContainsKey(sHash) Then colInputs.Add(sHash, New List(Of CInputStats))
                colInputs(sHash).Add(oStats)
            End If
        Next

        Dim aoArrays() As XElement = Array.ConvertAll({"oInputHash", "oInput", "oSymbol", "oType", "oCondition", "oRankPPT", "oNumRunsPPT", "oRankHR", "oNumRunsHR", "oRankEC", "oNumRunsEC"}, Function(s) New XElement(service + s))
        Dim nCount As Integer
        For Each sHash As String In colInputs.Keys
            If nCount >= nMax Then Exit For
            If String.CompareOrdinal(sHash, If(sLastHash, "")) <= 0 Then Continue For
            Dim colRuns As List(Of CInputStats) = colInputs(sHash)
            Dim oFirst As CInputStats = colRuns(0)
            Dim aoValues() As Object = {sHash, oFirst.Input, oFirst.Symbol, oFirst.InputType, oFirst.Condition,
                                        CSng(colRuns.Average(Function(o) o.DeltaPPT)), colRuns.Count, CSng(colRuns.Average(Function(o) o.DeltaHR)), colRuns.Count,
                                        CSng(colRuns.Average(Function(o) o.DeltaEC)), colRuns.Count}
            For n As Integer = 0 To aoArrays.Length - 1
                Dim sItem As String = If(TypeOf aoValues(n) Is String, "string", If(TypeOf aoValues(n) Is Single, "float", "int"))
                aoArrays(n).Add(New XElement(service + sItem, If(TypeOf aoValues(n) Is Single, System.Xml.XmlConvert.ToString(CSng(aoValues(n))), aoValues(n))))
            Next
            nCount += 1
        Next
        oResponse.Add(New XElement(service + "GAGetInputsExResult", nCount))
        oResponse.Add(aoArrays)
    End Sub

    ''' <summary>
    ''' An input's key, as the client's CInputTracking.CalculateInputHash makes it, so that the
    ''' inputs served match those the client tracks.
    ''' </summary>
    Private Shared Function InputHash(ByVal sInput As String, ByVal nType As Integer, ByVal sSymbol As String, ByVal sCondition As String, ByVal bLong As Boolean) As String
        Dim sText As String = (sInput & nType & sSymbol & ";" & bLong & sCondition).ToLower().Replace(" ", "")
        Using oHmac As New HMACSHA512(Convert.FromBase64String("HMACKEYPLACEHOLDER=="))
            Return "V2: " & Convert.ToBase64String(oHmac.ComputeHash(Encoding.Unicode.GetBytes(sText)))
        End Using
    End Function

End Class
