' Runs each OSUtility component through the calls its users make. The components are the
' database-backed and in-memory CIni stores, timeframe descriptions, profit and commission sums,
' optimization counts, the walk from signals to trades, the ADO connection to a Jet file, HTTP
' calls to a local listener, binary DataTable transport and the licence descriptor. Tests that
' open database files first give CUtility a DAO engine, and each works in its own temp directory.
' Parallelization is off for the assembly, so the tests run one at a time.
Imports System.IO
Imports System.Net
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' One test per OSUtility job, through the calls its users make.
''' </summary>
Public Class JobTests

    ''' <summary>
    ''' A new GUID-named directory per call keeps database files and downloads from different tests
    ''' and runs apart.
    ''' </summary>
    Private Shared Function TempPath(ByVal sName As String) As String
        Dim sDir As String = Path.Combine(Path.GetTempPath(), "osutility-tests-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(sDir)
        Return Path.Combine(sDir, sName)
    End Function

    ''' <summary>The host hands OSUtility its DAO engine before any settings are opened.</summary>
    Private Shared Sub SetDBEngine()
        ' The CUtility object is only needed for this one call, so "Call New" drops it afterwards.
        ' Every database test calls this first.
        Call New CUtility().SetDBEngine(New DAO.DBEngine)
    End Sub

    <Fact>
    Public Sub IniSavesSettingsToItsTableAndLoadsThemAfterReopening()
        SetDBEngine()
        Dim sPath As String = TempPath("Settings.otd")

        ' A path plus a table name opens or creates the settings database. Dispose closes it, so
        ' reopening reads back what was saved.
        Dim oIni As New CIni(sPath, "Ini")
        ' One value of each kind is saved: integer, string, boolean, double and date. Each is
        ' expected back unchanged after the reopen.
        oIni.SaveData("Chart", "Bars", 250)
        oIni.SaveData("Chart", "Title", "Daily view")
        oIni.SaveData("Chart", "Visible", True)
        oIni.SaveData("Chart", "Scale", 1.5#)
        oIni.SaveData("Chart", "Start", #3/2/2020#)
        oIni.Dispose()

        Dim oReopened As New CIni(sPath, "Ini")
        Assert.Equal(250, oReopened.LoadData("Chart", "Bars", 0))
        Assert.Equal("Daily view", oReopened.LoadData("Chart", "Title", ""))
        ' Section and item names are looked up regardless of case.
        Assert.True(oReopened.LoadData("chart", "VISIBLE", False))
        Assert.Equal(1.5#, oReopened.LoadData("Chart", "Scale", 0#))
        Assert.Equal(#3/2/2020#, oReopened.LoadData("Chart", "Start", Date.MinValue))
        ' Creating the store also writes its version into the Default section.
        Assert.Equal(CIni.INI_VERSION, oReopened.LoadData("Default", "Version", ""))
        ' A missing item gives back the default.
        Assert.Equal(7, oReopened.LoadData("Chart", "Missing", 7))
        oReopened.Dispose()
    End Sub

    <Fact>
    Public Sub IniCopyFromAnExternalDatabaseReportsWhetherRowsWereCopied()
        SetDBEngine()
        Dim sSource As String = TempPath("Source.otd")
        Dim oSource As New CIni(sSource, "Ini")
        oSource.SaveData("Chart", "Bars", 250)
        oSource.Dispose()
        Dim sDest As String = TempPath("Dest.otd")
        ' Creating and then disposing a CIni on Dest leaves an empty store with an Ini table to
        ' copy into.
        Call New CIni(sDest, "Ini").Dispose()

        Dim oDB As DAO.Database = New DAO.DBEngine().OpenDatabase(sDest)
        ' Copying Chart finds rows and returns True; a section that is not in the source copies
        ' nothing and returns False.
        Assert.True(New CIni().CopyTableDataFromExternalDB(oDB, "Ini", sSource, "Chart"))
        Assert.False(New CIni().CopyTableDataFromExternalDB(oDB, "Ini", sSource, "Missing"))
        oDB.Close()
    End Sub

    <Fact>
    Public Sub IniInMemoryDeletesItemsAndClonesItsValues()
        ' Without a path the store lives only in memory.
        Dim oIni As New CIni()
        oIni.SaveData("A", "x", "1")
        oIni.SaveData("A", "y", "2")
        oIni.DeleteItem("A", "x")

        ' The clone is made after the delete, so it has no x. CompareTo then returns 0 because
        ' both hold the same items.
        Dim oCopy As CIni = oIni.Clone()
        Assert.False(oCopy.IsExistData("A", "x"))
        Assert.Equal("2", oCopy.LoadData("A", "y", ""))
        Assert.Equal(0, oIni.CompareTo(oCopy))
    End Sub

    <Fact>
    Public Sub PeriodDescribesParsesAndOrdersTimeframes()
        Dim oDaily As New CPeriod(enuPeriodicity.enuPeriodDaily, 1)
        Dim oFive As New CPeriod(enuPeriodicity.enuPeriodMinutes, 5)

        Assert.Equal("DAILY", oDaily.Description)
        Assert.Equal("5 MINUTES", oFive.Description)
        Assert.True(oFive.TimeBased)
        Assert.True(oFive.Intraday)
        Assert.False(oDaily.Intraday)
        ' A negative Compare puts 5 minutes before daily.
        Assert.True(oDaily.Compare(oFive, oDaily) < 0)

        ' The description reads back into the same timeframe.
        Dim oParsed As New CPeriod()
        ' Setting Description parses the text back into a periodicity and a compression.
        oParsed.Description = "5 MINUTES"
        Assert.Equal(enuPeriodicity.enuPeriodMinutes, oParsed.Periodicity)
        Assert.Equal(5S, oParsed.Compression)

        Dim oCopy As New CPeriod(oFive)
        ' The copy constructor gives a period that compares equal to the original.
        Assert.Equal(0, oCopy.Compare(oCopy, oFive))
    End Sub

    <Fact>
    Public Sub ThreeLineBreakOnItsOwnBaseDescribesItsBaseAndParsesBack()
        ' CodeCompression packs the base periodicity and its compression into the break's
        ' compression. The description therefore names the 5-minute base, and parsing it recovers
        ' both parts.
        Dim oBreak As New CPeriod(enuPeriodicity.enuPeriodThreeLineBreak, CPeriod.CodeCompression(enuPeriodicity.enuPeriodMinutes, 5))
        Assert.Equal("3LINE BREAK - 5 MINUTES", oBreak.Description)

        Dim oParsed As New CPeriod()
        oParsed.Description = oBreak.Description
        Assert.Equal(enuPeriodicity.enuPeriodThreeLineBreak, oParsed.Periodicity)
        Assert.Equal(oBreak.Compression, oParsed.Compression)
        Assert.Equal(enuPeriodicity.enuPeriodMinutes, oParsed.BasePeriodicity)
    End Sub

    <Fact>
    Public Sub ProfitOfALongTradeAndItsRoundTripCommission()
        Dim oProfitData As New CProfitData()
        oProfitData.SymbolType = enuSymbolType.enuSymbolTypeStock
        oProfitData.PriceFactor = 1

        ' With the net method each side is a fixed amount: 0.5 on entry plus 0.5 on exit is 1.0
        ' for the round trip from 100 to 105.
        Dim tCommissions As TypeTradeCommissions
        tCommissions.nCalculationMethod = enuCalculationMethod.enuCalculationMethodNet
        tCommissions.fEntryCommission = 0.5
        tCommissions.fExitCommission = 0.5
        Dim fCommissions As Double = modProfit.CalculateCommissions(tCommissions, oProfitData, 100, 105)
        Assert.Equal(1.0#, fCommissions, 6)

        Dim tProfit As New modProfit.TypeProfit()
        ' A long trade held 10 bars, at 250 bars a year, from 100 to 105. Gross profit is 5, net
        ' profit is 5 - 1 = 4, and the gross percentage is 5 / 100 = 5%.
        tProfit.Calculate(10, 250, oProfitData, fCommissions, modSignals.enuSigSign.enuLong, -1, 100, -1, 105)
        Assert.Equal(5.0#, tProfit.fGross, 6)
        Assert.Equal(4.0#, tProfit.fNet, 6)
        Assert.Equal(5.0F, tProfit.fPctGross)
        ' 4 percent held 10 bars at 250 bars a year.
        Assert.Equal(100.0F, tProfit.fAPRNet)
    End Sub

    ''' <summary>A crypto symbol that usually trades far above its quoted close (the host's symbol otherwise).</summary>
    Private Class CCryptoSymbol
        Inherits Global.Host.CHostSymbol
        Implements INSSymbol
        Public Sub New(ByVal oDP As Global.Host.CBarsDP)
            MyBase.New(oDP)
        End Sub
        ''' <summary>
        ''' These properties re-implement INSSymbol members, so they answer for the crypto symbol in
        ''' place of the host symbol's values. Spread and Pip are left at 0.
        ''' </summary>
        Private ReadOnly Property Kind As enuSymbolType = enuSymbolType.enuSymbolTypeForexBase Implements INSSymbol.SymbolType
        Private ReadOnly Property OneMargin As Double = 1 Implements INSSymbol.Margin
        Private ReadOnly Property Typical As Single = 20000 Implements INSSymbol.TypicalPrice
        Private ReadOnly Property Currency As enuGlobalCurrencyIndicator = enuGlobalCurrencyIndicator.enuGlobalCurrencyBase Implements INSSymbol.GlobalCurrencyIndicator
        Private ReadOnly Property NoSpread As Double Implements INSSymbol.Spread
        Private ReadOnly Property NoPip As Double Implements INSSymbol.Pip
    End Class

    <Fact>
    Public Sub CryptoPriceFactorIsScaledToItsTypicalPrice()
        Dim sPath As String = TempPath("BTC.csv")
        ' Two bars with no header line, both closing at 50.
        File.WriteAllText(sPath, "2024-01-02,49,51,48,50,10" & vbLf & "2024-01-03,50,52,49,50,10" & vbLf)
        ' With a typical price of 20000 and a close of 50 the ratio is 400; the factor expected is
        ' 100, the power of ten at or below that ratio.
        Dim oDP As Global.Host.CBarsDP = Global.Host.CBarsDP.FromCsv(sPath)
        ' A typical price of 20000 is two decades above the close of 50.
        Assert.Equal(100.0#, CProfitData.GetProfitData(New CCryptoSymbol(oDP), oDP).PriceFactor)
    End Sub

    <Fact>
    Public Sub AccountCommissionChargesTheIncrementalTierAboveTheLimit()
        Dim oCommissions As New CCommissions()
        oCommissions.CommissionStocks = 0.01
        oCommissions.CommissionTypeStocks = enuCalculationMethod.enuCalculationMethodNet
        oCommissions.CommissionReferenceStocks = enuCommissionReference.enuShareContract
        oCommissions.IncrementalCommissionEnabled = True
        oCommissions.IncrementalCommissionLimit = 500
        oCommissions.IncrementalCommission = 0.005
        oCommissions.IncrementalCommissionType = enuCalculationMethod.enuCalculationMethodNet
        oCommissions.MinCommissionEnabled = True
        oCommissions.MinCommission = 1

        ' 800 shares against a limit of 500: 500 × 0.01 = 5 plus 300 × 0.005 = 1.5 gives 6.5.
        Assert.Equal(6.5#, oCommissions.CalculateCommissions(Nothing, enuSymbolType.enuSymbolTypeStock, 800, 40, True), 6)
        ' The sign of -300 is ignored, and the size stays under the limit: 300 × 0.01 = 3.
        Assert.Equal(3.0#, oCommissions.CalculateCommissions(Nothing, enuSymbolType.enuSymbolTypeStock, -300, 40, False), 6)
        ' The floor applies to small orders.
        Assert.Equal(1.0#, oCommissions.CalculateCommissions(Nothing, enuSymbolType.enuSymbolTypeStock, 10, 40, True), 6)
        ' Options: per contract plus per trade.
        oCommissions.CommissionOptionsPerContract = 0.75
        oCommissions.CommissionOptionsPerTrade = 5
        ' 10 contracts × 0.75 = 7.5, plus 5 per trade, gives 12.5.
        Assert.Equal(12.5#, oCommissions.CalculateCommissions(Nothing, enuSymbolType.enuSymbolTypeOption, 10, 2, True), 6)
    End Sub

    <Fact>
    Public Sub OptimizationCountsEveryValueOfEachRange()
        Dim dtParameters As New DataTable()
        dtParameters.Columns.Add("Optimize", GetType(Boolean))
        dtParameters.Columns.Add("Min", GetType(Single))
        dtParameters.Columns.Add("Max", GetType(Single))
        dtParameters.Columns.Add("Increment", GetType(Single))
        dtParameters.Rows.Add(True, 10, 20, 2)
        dtParameters.Rows.Add(True, 5, 5, 1)
        dtParameters.Rows.Add(False, 1, 100, 1)

        ' The first range 10..20 in steps of 2 has 6 values, and the second, 5..5, has 1. The
        ' third row is not optimized, so the total is 6 × 1 = 6.
        Assert.Equal(6, COptimzation.NumIterations(New DataView(dtParameters)))
    End Sub

    <Fact>
    Public Sub SignalsListGivesTradesFromEntryToStop()
        Dim oSignals As New CSignals()
        oSignals.AddSignal(enuSignals.enuSignalsLong, 2)
        oSignals.AddSignal(enuSignals.enuSignalsExit, 5)
        oSignals.AddSignal(enuSignals.enuSignalsShort, 7)

        ' GetNextTradeEx returns its trade through the ByRef arguments. nLastExit starts at -1,
        ' before any record.
        Dim nEntry, nExit, nNext, nLastExit As Integer
        Dim fEntryValue As Single
        Dim bLong As Boolean
        nLastExit = -1
        ' The first call pairs the long at 2 with the exit at 5 and returns True. The second call
        ' passes the same 0 yet moves on to the short at 7, so it carries on from the values the
        ' first call left behind.
        Assert.True(oSignals.GetNextTradeEx(0, nEntry, nExit, nNext, nLastExit, fEntryValue, bLong))
        Assert.Equal(2, nEntry)
        Assert.Equal(5, nExit)
        Assert.True(bLong)
        ' The short has no stop after it, so the trade stays open.
        Assert.False(oSignals.GetNextTradeEx(0, nEntry, nExit, nNext, nLastExit, fEntryValue, bLong))
        Assert.Equal(7, nEntry)
        Assert.False(bLong)
    End Sub

    <Fact>
    Public Sub ADOConnectionReadsTheSettingsStoreThroughTheJetConnectionString()
        SetDBEngine()
        Dim sPath As String = TempPath("Store.otd")
        Dim oIni As New CIni(sPath, "Ini")
        oIni.SaveData("Lists", "Focus", "ABC")
        ' Only one item is saved, but the store also holds the version row written on creation, so
        ' COUNT(*) below is 2.
        oIni.Dispose()

        ' FormatDSNJET builds a Jet connection string from the file path, so the file that DAO
        ' wrote can be read through ADO.
        Using oConn As New CADOConnection(CADOConnection.FormatDSNJET(sPath))
            oConn.Open()
            Assert.True(oConn.TableExists("Ini"))
            Assert.False(oConn.TableExists("NoSuchTable"))
            Assert.True(oConn.FieldExists("Ini", "DataString"))
            Assert.False(oConn.FieldExists("Ini", "NoSuchField"))
            ' ExecuteNonQuery returns the number of rows changed; only the Lists row matches.
            Assert.Equal(1, oConn.ExecuteNonQuery("UPDATE [Ini] SET [DataString] = 'XYZ' WHERE [Section] = 'Lists'"))
            Dim dtRows As DataTable = oConn.GetDataTable("SELECT [Item], [DataString] FROM [Ini] WHERE [Section] = 'Lists'", "Ini")
            Assert.Equal(1, dtRows.Rows.Count)
            Assert.Equal("XYZ", CStr(dtRows.Rows(0)("DataString")))
            Using oReader As Common.DbDataReader = oConn.GetDataReader("SELECT COUNT(*) FROM [Ini]")
                Assert.True(oReader.Read())
                Assert.Equal(2, CInt(oReader.GetValue(0)))
            End Using
            oConn.Close()
        End Using
    End Sub

    <Fact>
    Public Sub JetDateTextInADateColumnIsStoredAndReadAsADate()
        SetDBEngine()
        Dim sPath As String = TempPath("Dates.otd")
        ' The connection opens a zero-byte file, and the table is then made on it by SQL.
        File.WriteAllBytes(sPath, New Byte() {})
        Using oConn As New CADOConnection(CADOConnection.FormatDSNJET(sPath))
            oConn.Open()
            oConn.ExecuteNonQuery("CREATE TABLE [T] ([N] INT, [Tested] DATE NOT NULL, [Note] TEXT(50))")
            ' The same text goes into a DATE column and a TEXT column. The date column turns it
            ' into a date, while the text column keeps it as written.
            oConn.ExecuteNonQuery("INSERT INTO [T] ([N], [Tested], [Note]) VALUES (1, '1/1/1970', '1/1/1970')")
            oConn.ExecuteNonQuery("INSERT INTO [T] ([N], [Tested], [Note]) VALUES (2, '1/1/1970', '')")
            oConn.ExecuteNonQuery("UPDATE [T] SET [Tested] = '2/3/2021 4:05:06 PM' WHERE [N] = 2")
            Using oReader As Common.DbDataReader = oConn.GetDataReader("SELECT [Tested], [Note] FROM [T] ORDER BY [N]")
                Assert.True(oReader.Read())
                Assert.Equal(#1/1/1970#, oReader("Tested"))
                ' A text column keeps the text.
                Assert.Equal("1/1/1970", oReader("Note"))
                Assert.True(oReader.Read())
                Assert.Equal(#2/3/2021 4:05:06 PM#, oReader("Tested"))
            End Using
            oConn.Close()
        End Using

        ' The date column made again through DAO (deleted, then appended) takes such text as dates too.
        Dim oDB As DAO.Database = New DAO.DBEngine().OpenDatabase(sPath)
        modDBUtils.DAOCreateField(oDB, "T", "Tested", DAO.DataTypeEnum.dbDate, False, Nothing)
        oDB.Execute("UPDATE [T] SET [Tested] = '12/31/1999'")
        oDB.Close()
        Using oConn As New CADOConnection(CADOConnection.FormatDSNJET(sPath))
            oConn.Open()
            Dim dtRows As DataTable = oConn.GetDataTable("SELECT [Tested] FROM [T]", "T")
            ' Both rows now read 12/31/1999, so the remade column stores the text as dates and the
            ' UPDATE reached every row.
            Assert.Equal({#12/31/1999#, #12/31/1999#}, dtRows.Rows.Cast(Of DataRow)().Select(Function(r) CDate(r("Tested"))))
            oConn.Close()
        End Using
    End Sub

    <Fact>
    Public Sub InetGetsPostsAndDownloadsFromALocalServer()
        ' The port is picked at random from 18000..19999, so a port already in use is less likely
        ' to stop the listener.
        Dim nPort As Integer = 18000 + New Random().Next(2000)
        Dim sBase As String = "http://127.0.0.1:" & nPort & "/"
        Dim sPosted As String = Nothing
        Using oListener As New HttpListener()
            oListener.Prefixes.Add(sBase)
            oListener.Start()
            ' The server thread answers exactly three requests, in the order the client makes
            ' them: the GET, the POST and the download. Each reply echoes the path, except the
            ' POST, whose body is kept and which answers "posted".
            Dim oServer As New Thread(Sub()
                                          For n As Integer = 1 To 3
                                              Dim oContext As HttpListenerContext = oListener.GetContext()
                                              Dim sBody As String = "hello from " & oContext.Request.Url.AbsolutePath
                                              If oContext.Request.HttpMethod = "POST" Then
                                                  Using oReader As New StreamReader(oContext.Request.InputStream)
                                                      sPosted = oReader.ReadToEnd()
                                                  End Using
                                                  sBody = "posted"
                                              End If
                                              Dim abBody() As Byte = Text.Encoding.ASCII.GetBytes(sBody)
                                              ' The length is set before writing, so the client
                                              ' knows where the body ends.
                                              oContext.Response.ContentLength64 = abBody.Length
                                              oContext.Response.OutputStream.Write(abBody, 0, abBody.Length)
                                              oContext.Response.Close()
                                          Next
                                      End Sub)
            ' As a background thread, a GetContext that is still waiting does not keep the test
            ' process alive.
            oServer.IsBackground = True
            oServer.Start()

            Using oInet As New CInet(10, True)
                ' bError starts True, so the assert below proves that ReadURL cleared it.
                Dim bError As Boolean = True
                Assert.Equal("hello from /page", oInet.ReadURL(sBase & "page", bError))
                Assert.False(bError)

                Dim colValues As New Specialized.NameValueCollection()
                colValues.Add("name", "a b")
                colValues.Add("n", "1")
                Assert.Equal("posted", oInet.PostData(sBase & "post", colValues))
                ' The form body is URL-encoded, so the space in "a b" becomes "+".
                Assert.Equal("name=a+b&n=1", sPosted)

                Dim sFile As String = TempPath("download.txt")
                Dim bNotFound As Boolean = True
                Assert.True(oInet.FileDownLoad(sBase & "file", sFile, bNotFound))
                Assert.Equal("hello from /file", File.ReadAllText(sFile))
            End Using
            ' Waits up to 5 seconds for the thread to finish its three replies before the listener
            ' stops.
            oServer.Join(5000)
            oListener.Stop()
        End Using
    End Sub

    <Fact>
    Public Sub BinaryDataTableTravelsAsBytesAndReadsBackThroughItsBinder()
        Dim dtStops As New DataTable("Stops")
        dtStops.Columns.Add("Name", GetType(String))
        dtStops.Columns.Add("Value", GetType(Single))
        dtStops.Rows.Add("Fixed Loss", 2.5F)
        dtStops.Rows.Add("N-Bars", 10.0F)

        Dim oStream As New MemoryStream()
        ' The wrapper is serialized with BinaryFormatter and read back through
        ' CBinaryDataTable.Deserialize. Rows, their order and the Single column type must all
        ' survive the trip.
        Call New Runtime.Serialization.Formatters.Binary.BinaryFormatter().Serialize(oStream, New CBinaryDataTable(dtStops))
        oStream.Position = 0
        Dim dtBack As DataTable = CBinaryDataTable.Deserialize(oStream).DataTable

        Assert.Equal(2, dtBack.Rows.Count)
        Assert.Equal(GetType(Single), dtBack.Columns("Value").DataType)
        Assert.Equal("N-Bars", CStr(dtBack.Rows(1)("Name")))
        Assert.Equal(2.5F, CSng(dtBack.Rows(0)("Value")))
    End Sub

    <Fact>
    Public Sub LicenceDescriptorStaysUnauthorizedWithoutAValidKey()
        ' A 128-byte challenge from the fixed seed 1, so every run builds the same descriptor.
        Dim abChallenge(127) As Byte
        Call New Random(1).NextBytes(abChallenge)
        Dim oDescriptor As New CSecurityDescriptor(abChallenge)
        Assert.False(oDescriptor.Authorized())
        ' A key of 200 "0" characters is not accepted, so the descriptor stays unauthorized.
        oDescriptor.SetAuthorization(New String("0"c, 200), False)
        Assert.False(oDescriptor.Authorized())
    End Sub

End Class
