' Stands in for the signal service 098's CBlockFulgentAI talks to (by default http://127.0.0.1/fulgent/), which is outside
' the suite: it answers the block's routes over HTTP on this machine (127.0.0.1), and the application setting "FulgentAI"
' points the block at it.
'   FulgentAI.exe <port>        (serves http://127.0.0.1:<port>/fulgent/)
' Each profile is a close/average cross: profile "SMA3" has expert "1", the close crossing its 3-bar average (up 1, down
' -1; 5 and -5 when the cross also reverses the last signal). Signals are computed on the bars the block posts; a bar's
' rating is the percentage of the expert's signals on the symbol's train data (else on the posted bars) whose close moved
' their way the given number of bars later. Every reply is one quoted string, fields joined by "|".
Imports System.Globalization
Imports System.IO
Imports System.Net

Public Module Program

    Public Function Main(ByVal asArgs() As String) As Integer
        Dim nPort As Integer
        If asArgs.Length < 1 OrElse Not Integer.TryParse(asArgs(0), nPort) Then
            Console.Error.WriteLine("usage: FulgentAI.exe <port>")
            Return 2
        End If
        Dim oServer As New CFulgentServer(nPort)
        Console.WriteLine("serving " & oServer.Url)
        oServer.Serve()
        Return 0
    End Function

End Module

''' <summary>
''' The service: Start listens and answers on a thread of its own (for a test in the same process), Serve answers on the
''' caller's thread.
''' </summary>
Public Class CFulgentServer

    Private Class CBars
        Public Dates As New List(Of String)
        Public Closes As New List(Of Double)
    End Class

    Private ReadOnly moListener As New HttpListener()
    Private mnLastClient As Integer
    ' Per client: the last bars posted for signals, and the train data, by symbol.
    Private ReadOnly mcolSignalBars As New Dictionary(Of String, CBars)
    Private ReadOnly mcolTrainBars As New Dictionary(Of String, CBars)
    Public ReadOnly Url As String

    Public Sub New(ByVal nPort As Integer)
        Url = "http://127.0.0.1:" & nPort & "/fulgent/"
        moListener.Prefixes.Add(Url)
    End Sub

    Public Sub Start()
        moListener.Start()
        Dim oThread As New Threading.Thread(AddressOf Listen)
        oThread.IsBackground = True
        oThread.Start()
    End Sub

    Public Sub [Stop]()
        moListener.Close()
    End Sub

    Public Sub Serve()
        moListener.Start()
        Listen()
    End Sub

    Private Sub Listen()
        Do
            Dim oContext As HttpListenerContext
            Try
                oContext = moListener.GetContext()
            Catch ex As Exception
                Exit Sub
            End Try
            Dim sBody As String
            Using oReader As New StreamReader(oContext.Request.InputStream)
                sBody = oReader.ReadToEnd()
            End Using
            Dim asPath() As String = Uri.UnescapeDataString(oContext.Request.Url.AbsolutePath).Substring(oContext.Request.Url.AbsolutePath.IndexOf("/fulgent/") + 9).Split("/"c)
            Dim sReply As String = Nothing
            SyncLock moListener
                sReply = Answer(asPath, sBody)
            End SyncLock
            If sReply Is Nothing Then
                oContext.Response.StatusCode = 404
            Else
                Dim abData() As Byte = Text.Encoding.UTF8.GetBytes("""" & sReply & """")
                oContext.Response.ContentLength64 = abData.Length
                oContext.Response.OutputStream.Write(abData, 0, abData.Length)
            End If
            Console.WriteLine(oContext.Response.StatusCode & " " & oContext.Request.HttpMethod & " " & oContext.Request.Url.AbsolutePath)
            oContext.Response.Close()
        Loop
    End Sub

    ''' <summary>The reply to a route, without its quotes; Nothing for an unknown route or client.</summary>
    Private Function Answer(ByVal asPath() As String, ByVal sBody As String) As String
        Select Case asPath(0)
            Case "Connect"
                ' Connect/0/<client kind>/<version>: a new client ID.
                mnLastClient += 1
                Return mnLastClient.ToString()
            Case "Profiles"
                Return "SMA3|SMA5"
            Case "Strategies"
                Return If(Period(asPath(1)) > 0, "1", Nothing)
            Case "Status"
                Return "OK"
        End Select
        If asPath.Length < 4 OrElse Not Integer.TryParse(asPath(1), Nothing) OrElse CInt(asPath(1)) < 1 OrElse CInt(asPath(1)) > mnLastClient Then Return Nothing
        Dim sKey As String = asPath(1) & ";" & asPath(2)
        Select Case asPath(0)
            Case "UsingSymbol", "UserFilter"
                ' Reference series and filter lines: kept by no rule of these profiles.
                Return ""
            Case "TrainData"
                ' TrainData/<client>/<symbol>/<profile>/ALL/<periodicity>/<compression>/<first>/<last>
                mcolTrainBars(sKey) = ReadBars(sBody)
                Return ""
            Case "Signals"
                ' Signals/<client>/<symbol>/<profile>/ALL/<periodicity>/<compression>/<first>/<last>/0: one code per bar.
                Dim oBars As CBars = ReadBars(sBody)
                mcolSignalBars(sKey) = oBars
                Return String.Join("|", Codes(oBars, Period(asPath(3))))
            Case "SignalsSources"
                ' One expert per bar, empty where there is no signal.
                If Not mcolSignalBars.ContainsKey(sKey) Then Return Nothing
                Return String.Join("|", Codes(mcolSignalBars(sKey), Period(asPath(3))).Select(Function(s) If(s = "0", "", "1")))
            Case "Statistic"
                ' Statistic/<client>/<symbol>/<profile>/ALL/<periodicity>/<compression>/<bars>/<bars ahead>: one rating per bar.
                If Not mcolSignalBars.ContainsKey(sKey) Then Return Nothing
                Dim nPeriod As Integer = Period(asPath(3))
                Dim sRating As String = HitRate(If(mcolTrainBars.ContainsKey(sKey), mcolTrainBars(sKey), mcolSignalBars(sKey)), nPeriod, CInt(asPath(8))).ToString(CultureInfo.CurrentCulture)
                Return String.Join("|", Codes(mcolSignalBars(sKey), nPeriod).Select(Function(s) If(s = "0", "0", sRating)))
        End Select
        Return Nothing
    End Function

    ''' <summary>The average's period a profile names ("SMA3" is 3); 0 for no such profile.</summary>
    Private Shared Function Period(ByVal sProfile As String) As Integer
        Dim nPeriod As Integer
        If sProfile.StartsWith("SMA") AndAlso Integer.TryParse(sProfile.Substring(3), nPeriod) Then Return nPeriod
        Return 0
    End Function

    ''' <summary>Reads the block's lines: date|open|high|low|close|volume, numbers in the current culture.</summary>
    Private Shared Function ReadBars(ByVal sBody As String) As CBars
        Dim oBars As New CBars
        For Each sLine As String In sBody.Split(ChrW(10))
            Dim asField() As String = sLine.Split("|"c)
            If asField.Length < 6 Then Continue For
            oBars.Dates.Add(asField(0))
            oBars.Closes.Add(Double.Parse(asField(4), CultureInfo.CurrentCulture))
        Next
        Return oBars
    End Function

    ''' <summary>
    ''' The code of each bar: 1 where the close crosses above its average, -1 below, 5 or -5 where that cross follows one
    ''' the other way (exit and entry), else 0.
    ''' </summary>
    Private Shared Function Codes(ByVal oBars As CBars, ByVal nPeriod As Integer) As String()
        Dim asCode(oBars.Closes.Count - 1) As String
        Dim nLast As Integer
        Dim nSide As Integer
        Dim nPrevSide As Integer
        For nRec As Integer = 0 To asCode.Length - 1
            asCode(nRec) = "0"
            If nRec < nPeriod - 1 Then Continue For
            Dim fAverage As Double = oBars.Closes.Skip(nRec - nPeriod + 1).Take(nPeriod).Average()
            nSide = Math.Sign(oBars.Closes(nRec) - fAverage)
            If nRec >= nPeriod AndAlso nSide <> 0 AndAlso nPrevSide <> 0 AndAlso nSide <> nPrevSide Then
                asCode(nRec) = (nSide * If(nLast = -nSide, 5, 1)).ToString()
                nLast = nSide
            End If
            If nSide <> 0 Then nPrevSide = nSide
        Next
        Return asCode
    End Function

    ''' <summary>The percentage of signals whose close moved their way nAhead bars later (0 with none to judge).</summary>
    Private Shared Function HitRate(ByVal oBars As CBars, ByVal nPeriod As Integer, ByVal nAhead As Integer) As Double
        Dim asCode() As String = Codes(oBars, nPeriod)
        Dim nJudged As Integer
        Dim nHits As Integer
        For nRec As Integer = 0 To asCode.Length - 1 - nAhead
            If asCode(nRec) = "0" Then Continue For
            nJudged += 1
            If Math.Sign(oBars.Closes(nRec + nAhead) - oBars.Closes(nRec)) = Math.Sign(CInt(asCode(nRec))) Then nHits += 1
        Next
        If nJudged = 0 Then Return 0
        Return 100.0 * nHits / nJudged
    End Function

End Class
