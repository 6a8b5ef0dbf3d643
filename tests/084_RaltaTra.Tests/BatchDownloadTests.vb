Imports System.Globalization
Imports OSUtility

''' <summary>
''' The batch download as the host runs it (CBatchDownload.Initialize with the user's data login, then DownloadBatch):
''' the gateway login, the distribution server's data update and the history update, against the vendor's servers'
''' stand-in (stubs/OmniDataServer) on this machine, serving bars made here; the user's MSWeb.INI points at it.
''' </summary>
Public Class BatchDownloadTests

    Private Shared Sub WriteCsv(ByVal sFile As String, ByVal atBars() As TypeBar)
        File.WriteAllLines(sFile, {"Date,Open,High,Low,Close,Volume"}.Concat(atBars.Select(Function(t) String.Format(CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1},{2},{3},{4},{5}",
            t.dDate, t.tQuote.fOpen, t.tQuote.fHigh, t.tQuote.fLow, t.tQuote.fClose, t.tQuote.fVolume))).ToArray())
    End Sub

    ''' <summary>The engine with AAA's history up to its last complete date, and the server's folder with its users.</summary>
    Private Shared Function StartEngine(ByVal atHistory() As TypeBar, ByVal sEntitlements As String, ByRef oServer As OmniDataServer.COmniDataServer) As EngineSetup
        Dim oEngine As New EngineSetup("AAA", "BBB")
        goDBCD.SaveHistory(New TypeSymbol("AAA", "US", "NYSE", enuSymbolType.enuSymbolTypeStock), atHistory, atHistory.Length, False)
        goDBCD.LastCompleteDate("US", enuSymbolType.enuSymbolTypeStock) = atHistory(atHistory.Length - 1).dDate
        Dim sServer As String = Path.Combine(Path.GetDirectoryName(oEngine.DataRoot), "Server")
        Directory.CreateDirectory(sServer)
        File.WriteAllText(Path.Combine(sServer, "users.txt"), "trader" & vbTab & "secret" & vbTab & sEntitlements & vbLf)
        oServer = New OmniDataServer.COmniDataServer(sServer, 0)
        Directory.CreateDirectory(Path.Combine(modAppUtils.UserAppPath, "Database"))
        File.WriteAllText(Path.Combine(modAppUtils.UserAppPath, "Database", "MSWeb.INI"), "[OmniData]" & vbCrLf & "EODBatch1=127.0.0.1:" & oServer.Port & vbCrLf)
        Return oEngine
    End Function

    Private Shared Function LoadBars(ByVal oEngine As EngineSetup, ByVal sSymbol As String, ByRef adDate() As Date, ByRef afClose() As Single) As Integer
        Dim afOpen() As Single = Nothing, afHigh() As Single = Nothing, afLow() As Single = Nothing, afVolume() As Single = Nothing, afOpenInt() As Single = Nothing
        Return CType(New CLSNSData(), INSLoadSave).LoadData(sSymbol, "US", "NYSE", enuSymbolType.enuSymbolTypeStock, oEngine.DataRoot, enuProfileMode.enuEOD, 100,
                                        #12/31/2026#, enuPeriodicity.enuPeriodDaily, 1, adDate, afOpen, afHigh, afLow, afClose, afVolume, afOpenInt, Nothing, Nothing)
    End Function

    <Fact>
    Public Sub BatchDownloadFillsTheDatabaseWithTheServersNewBars()
        ' AAA's history: 20 days from Tue 1 Sep 2026 to Mon 28 Sep, closes 100 to 119.
        Dim atHistory() As TypeBar = EngineSetup.MakeBars(#9/1/2026#, 20)
        ' The server holds those and three days more (29 Sep to 1 Oct) of AAA, and the same three days of BBB.
        Dim atAAA() As TypeBar = EngineSetup.MakeBars(#9/1/2026#, 23)
        Dim atBBB() As TypeBar = EngineSetup.MakeBars(#9/29/2026#, 3)
        For i As Integer = 0 To atBBB.Length - 1
            atBBB(i).tQuote.SetQuote(200 + 2 * i - 0.5F, 200 + 2 * i + 1, 200 + 2 * i - 1, 200 + 2 * i, 1000)
        Next
        Dim oServer As OmniDataServer.COmniDataServer = Nothing
        Dim oEngine As EngineSetup = StartEngine(atHistory, "OmniData:Stock,OmniScan:Stock", oServer)
        Try
            WriteCsv(Path.Combine(Path.GetDirectoryName(oEngine.DataRoot), "Server", "AAA.csv"), atAAA)
            WriteCsv(Path.Combine(Path.GetDirectoryName(oEngine.DataRoot), "Server", "BBB.csv"), atBBB)

            Dim oBatch As New CBatchDownload
            oBatch.Initialize(oEngine.DataRoot, "trader", "secret", False)
            Dim abSymbolsDBUpdated() As Boolean = Nothing, abFieldsListUpdated() As Boolean = Nothing
            Assert.True(oBatch.DownloadBatch(0, True, {enuSymbolType.enuSymbolTypeStock}, 1, True, "", False, False, False, abSymbolsDBUpdated, abFieldsListUpdated))

            Dim adDate() As Date = Nothing, afClose() As Single = Nothing
            Assert.Equal(23, LoadBars(oEngine, "AAA", adDate, afClose))
            Assert.Equal(#9/28/2026#, adDate(19))
            Assert.Equal(119.0F, afClose(19))
            Assert.Equal(New Date() {#9/29/2026#, #9/30/2026#, #10/1/2026#}, adDate.Skip(20).Take(3).ToArray())
            Assert.Equal(New Single() {120, 121, 122}, afClose.Skip(20).Take(3).ToArray())
            Assert.Equal(3, LoadBars(oEngine, "BBB", adDate, afClose))
            Assert.Equal(New Single() {200, 202, 204}, afClose.Take(3).ToArray())
            Assert.Equal(#10/1/2026#, goDBCD.LastCompleteDate("US", enuSymbolType.enuSymbolTypeStock).Date)
        Finally
            oServer.Stop()
        End Try
    End Sub

    ''' <summary>A login the gateway refuses (a wrong password) fails the download; nothing comes into the database.</summary>
    <Fact>
    Public Sub BatchDownloadWithAPasswordTheGatewayRefusesFailsAndLeavesTheDatabase()
        Dim atHistory() As TypeBar = EngineSetup.MakeBars(#9/1/2026#, 20)
        Dim oServer As OmniDataServer.COmniDataServer = Nothing
        Dim oEngine As EngineSetup = StartEngine(atHistory, "OmniData:Stock,OmniScan:Stock", oServer)
        Try
            WriteCsv(Path.Combine(Path.GetDirectoryName(oEngine.DataRoot), "Server", "AAA.csv"), EngineSetup.MakeBars(#9/1/2026#, 23))

            Dim oBatch As New CBatchDownload
            oBatch.Initialize(oEngine.DataRoot, "trader", "wrong", False)
            Dim abSymbolsDBUpdated() As Boolean = Nothing, abFieldsListUpdated() As Boolean = Nothing
            Assert.False(oBatch.DownloadBatch(0, True, {enuSymbolType.enuSymbolTypeStock}, 1, True, "", False, False, False, abSymbolsDBUpdated, abFieldsListUpdated))

            Dim adDate() As Date = Nothing, afClose() As Single = Nothing
            Assert.Equal(20, LoadBars(oEngine, "AAA", adDate, afClose))
            Assert.Equal(#9/28/2026#, adDate(19))
            Assert.Equal(#9/28/2026#, goDBCD.LastCompleteDate("US", enuSymbolType.enuSymbolTypeStock).Date)
        Finally
            oServer.Stop()
        End Try
    End Sub

End Class
