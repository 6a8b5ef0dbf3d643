' Checks OSUtility behaviours one fact at a time with xUnit: page layout, command-line parsing, a
' failed HTTP read, signal lists, margin, delayed callbacks, option and futures symbols, settings
' persistence, statistics, filtered folder copies and database scripts. CPrintProbe runs the
' inherited PrintBody on an offscreen bitmap, so layout can be measured without a printer.
' CCallbacks collects the IDs that DelayCall reports back. Facts that write to disk build their
' names in the temp folder from a GUID.
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

''' <summary>
''' The rules OSUtility's jobs rest on: printing, arguments, the HTTP client, signals, margins, delayed calls,
''' option and futures symbols, settings, statistics, file copies and database scripts.
''' </summary>
Public Class RuleTests

    ''' <summary>Lays out one page of the given lines in a body of nHeight pixels.</summary>
    Private Class CPrintProbe
        Inherits CPrintText
        ''' <summary>
        ''' Exposes the inherited mnLine so a fact can read how far PrintBody got; the first fact
        ''' expects 1 after a one-line page.
        ''' </summary>
        Public ReadOnly Property Line As Integer
            Get
                Return mnLine
            End Get
        End Property
        ''' <summary>
        ''' Resets masLines and mnLine on every call, so one probe can lay out several pages from
        ''' the start. The body is the margin rectangle at (75, 75), 700 wide and nHeight tall, and
        ''' the result is e.HasMorePages as PrintBody left it.
        ''' </summary>
        Public Function PrintPage(ByVal asLines() As String, ByVal nHeight As Integer) As Boolean
            masLines = asLines
            mnLine = 0
            ' A bitmap's Graphics gives PrintBody real text measurement without a printer, and
            ' Using disposes both objects even if PrintBody throws.
            Using oBitmap As New Bitmap(850, 1100), oGraphics As Graphics = Graphics.FromImage(oBitmap)
                Dim e As New PrintPageEventArgs(oGraphics, New Rectangle(75, 75, 700, nHeight), New Rectangle(0, 0, 850, 1100), Nothing)
                Dim fY As Single = 75
                ' fY starts at the body's top edge, 75.
                PrintBody(75, fY, e)
                Return e.HasMorePages
            End Using
        End Function
    End Class

    ''' <summary>
    ''' Two pages are laid out: one short line in a tall body, and one element too tall for a
    ''' 100-pixel body.
    ''' </summary>
    <Fact>
    Public Sub PrintedTextKeepsItsLastLineAndALineTallerThanThePageEnds()
        Dim oPrint As New CPrintProbe()
        ' One line fits in a 900-pixel body, so no further page is asked for.
        Assert.False(oPrint.PrintPage(New String() {"only line"}, 900))
        Assert.Equal(1, oPrint.Line)
        ' Replace turns the 30 x's into "x" plus a line feed each, so the single element holds 30
        ' text lines and is taller than the 100-pixel body. The page must end with that element
        ' counted, instead of asking for further pages that could never hold it.
        Assert.False(oPrint.PrintPage(New String() {New String("x"c, 30).Replace("x", "x" & vbLf)}, 100))
        Assert.Equal(1, oPrint.Line)
    End Sub

    <Fact>
    Public Sub ASwitchAfterADataArgumentIsNotTakenAsItsData()
        ' /path takes data, but the token after it is the /readonly switch; parsing must leave
        ' path's data empty and still see readonly as its own switch.
        Dim oArgs As New CCommandLineArguments("/path /readonly")
        Dim sInvalid As String = Nothing
        Dim sData As String = Nothing
        oArgs.AddArgument("readonly", False)
        oArgs.AddArgument("path", True)
        ' Both switches are registered before Parse runs.
        Assert.True(oArgs.Parse(False, sInvalid))
        Assert.True(oArgs.Match("readonly"))
        Assert.True(oArgs.Match("path", sData))
        ' The following switch is not consumed, so path matches with "" rather than "/readonly".
        Assert.Equal("", sData)
    End Sub

    ''' <summary>
    ''' ReadURL must return "" and set bError when nothing answers at the address.
    ''' </summary>
    <Fact>
    Public Sub ReadURLReportsAFailedRead()
        Dim oListener As New TcpListener(IPAddress.Loopback, 0)
        oListener.Start()
        ' Binding port 0 lets the system pick a free port, and stopping the listener at once
        ' leaves nobody listening there, so the connection fails.
        Dim nPort As Integer = CType(oListener.LocalEndpoint, IPEndPoint).Port
        oListener.Stop()
        Using oInet As New CInet(5, False)
            Dim bError As Boolean = False
            Assert.Equal("", oInet.ReadURL("http://127.0.0.1:" & nPort & "/page", bError))
            Assert.True(bError)
        End Using
    End Sub

    ''' <summary>
    ''' Records each ID it is given, in arrival order.
    ''' </summary>
    Private Class CCallbacks
        Implements INSGenericCallback
        Public ReadOnly IDs As New List(Of Integer)
        Public Sub MyCallback(ByVal nID As Integer) Implements INSGenericCallback.MyCallback
            ' The lock guards the list, because the calls arrive while the fact's own thread
            ' sleeps.
            SyncLock IDs
                IDs.Add(nID)
            End SyncLock
        End Sub
    End Class

    ''' <summary>
    ''' Record numbers 2 and 5 are added, one chart zone is set, then 7 is added. One zone against
    ''' two signals must not stop or drop the new signal, so all three come back in order.
    ''' </summary>
    <Fact>
    Public Sub SignalsTakeANewSignalAfterFewerZonesThanSignalsWereSet()
        Dim oSignals As New CSignals()
        oSignals.AddSignal(enuSignals.enuSignalsLong, 2)
        oSignals.AddSignal(enuSignals.enuSignalsExit, 5)
        oSignals.SetPCDChartZone({enuPCDChartZone.enuChartZonePricePlot})
        oSignals.AddSignal(enuSignals.enuSignalsShort, 7)
        Assert.Equal(3, oSignals.NumberOfSignals)
        Assert.Equal({2, 5, 7}, oSignals.ArrRecordNumbers)
    End Sub

    ''' <summary>
    ''' The leg is short 10 at a price of 5. The margin is the size times the price, 10 x 5 = 50, so
    ''' the negative quantity must not make it negative.
    ''' </summary>
    <Fact>
    Public Sub SingleLegMarginIsPriceTimesQuantity()
        Dim oLeg As New CPositionInfo(Nothing, False)
        oLeg.SymbolType = enuSymbolType.enuSymbolTypeStockSpread
        oLeg.EntryPrice = 5
        oLeg.Quantity = -10
        Assert.Equal(50.0#, CTradeStats.Margin(New List(Of CPositionInfo) From {oLeg}, 1), 6)
    End Sub

    ''' <summary>
    ''' Delays of 50 and 300 are queued on one CUtility. After 1500 ms both IDs must have arrived,
    ''' the shorter delay first, so queuing a second call must not drop the first.
    ''' </summary>
    <Fact>
    Public Sub DelayCallRunsEveryPendingCallback()
        Dim oCallbacks As New CCallbacks()
        Dim oUtility As New CUtility()
        oUtility.DelayCall(50, 1, oCallbacks)
        oUtility.DelayCall(300, 2, oCallbacks)
        Thread.Sleep(1500)
        Assert.Equal({1, 2}, oCallbacks.IDs)
    End Sub

    <Fact>
    Public Sub OSIOptionSymbolHasThePaddedRootDateAndStrike()
        ' OSI layout: the root padded to six characters ("IBM" plus three spaces), the expiry as
        ' yymmdd (240119), C for a call, and the strike times 1000 in eight digits (150 becomes
        ' 00150000).
        Assert.Equal("IBM   240119C00150000", New CUtility().BuildOptionSymbolOSI(True, "IBM", #1/19/2024#, 150))
    End Sub

    ''' <summary>
    ''' The stored filters get priorities 1 and 2. Moving Breadth to 5 leaves a gap, and after
    ''' SaveSettings and a fresh LoadSettings the priorities must come back as 1 and 2 in the same
    ''' order.
    ''' </summary>
    <Fact>
    Public Sub MarketFilterPrioritiesWithAGapSurviveSaveAndLoad()
        Dim oIni As New CIni()
        oIni.SaveData("DSS", "NumMarketFilters", 2)
        oIni.SaveData("DSS", "MarketFilter_1", "Trend")
        oIni.SaveData("DSS", "MarketFilter_2", "Breadth")
        Dim oSettings As New CProfileDSSSettings()
        oSettings.LoadSettings(oIni)
        oSettings.SetMarketFilterPriority("Breadth", 5)
        oSettings.SaveSettings(oIni)

        ' A new instance, so only what SaveSettings wrote into oIni is read back.
        Dim oLoaded As New CProfileDSSSettings()
        oLoaded.LoadSettings(oIni)
        Assert.Equal(1, oLoaded.GetMarketFilterPriority("Trend"))
        Assert.Equal(2, oLoaded.GetMarketFilterPriority("Breadth"))
    End Sub

    <Fact>
    Public Sub FuturesContractAndForexCrossRateAreReadRight()
        ' No month letter matches, so the contract keeps its own month and year.
        Dim dContract As Date = #6/15/2025#
        ' The symbol carries the contract's month as M and the last digit of 2025, 5.
        Assert.Equal("ESM5", modFuturesUtils.FutureSymbol("ES", "hmuz", dContract))
        Assert.Equal(#6/15/2025#, dContract)
        ' In USD.CAD the currency after the dot is the counter currency and the one before it is
        ' the base.
        Assert.Equal(enuGlobalCurrencyIndicator.enuGlobalCurrencyCounter, modFuturesUtils.ForexGlobalCurrencyIndicator("USD.CAD", "CAD"))
        Assert.Equal(enuGlobalCurrencyIndicator.enuGlobalCurrencyBase, modFuturesUtils.ForexGlobalCurrencyIndicator("USD.CAD", "USD"))
    End Sub

    ''' <summary>
    ''' The root goes in as lower case "ibm" and comes out as "IBM".
    ''' </summary>
    <Fact>
    Public Sub MonthlyOptionRatingAndDecimalsAreComputedRight()
        ' The third Friday is the monthly expiration, named with its year.
        Assert.Equal("IBM Mar 2025 150 Call", modOptionsUtils.BuildOptionName(True, "ibm", #3/21/2025#, 150))
        ' One winner in four: the chance of three or more losers is 5 / 16.
        Assert.Equal(31.25#, modProfit.TypeProfitStats.SignificanceRating(4, 1))
        ' 4321.1234 has four digits after the decimal point.
        Assert.Equal(4, modMathUtils.NumDecimals(4321.1234#))
    End Sub

    ''' <summary>
    ''' The extension filter must still hold below the top folder: only the .txt file under sub is
    ''' copied.
    ''' </summary>
    <Fact>
    Public Sub RecursiveCopyKeepsTheExtensionFilterInSubfolders()
        ' The GUID keeps each run's folder unique in the shared temp path.
        Dim sSrc As String = Path.Combine(Path.GetTempPath(), "osutility-rules-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(sSrc, "sub"))
        File.WriteAllText(Path.Combine(sSrc, "sub", "a.txt"), "a")
        File.WriteAllText(Path.Combine(sSrc, "sub", "b.dat"), "b")
        Dim sDst As String = sSrc & "-copy"

        modFileUtils.CopyDirectory(sSrc, True, sDst, False, True, modFileUtils.enuOverwriteMode.enuAlwaysOverwrite, ".txt")

        Assert.True(File.Exists(Path.Combine(sDst, "sub", "a.txt")))
        Assert.False(File.Exists(Path.Combine(sDst, "sub", "b.dat")))
    End Sub

    ''' <summary>
    ''' A script line declares table Quotes with columns Id and Note and no key, and
    ''' UpdateDatabaseDef must build it and report success.
    ''' </summary>
    <Fact>
    Public Sub UpgradeScriptCreatesATableWithoutAKey()
        ' The DAO engine is handed to CUtility before any connection opens.
        Call New CUtility().SetDBEngine(New DAO.DBEngine)
        Dim sPath As String = Path.Combine(Path.GetTempPath(), "osutility-rules-" & Guid.NewGuid().ToString("N") & ".otd")
        ' The file exists, empty, before the connection string is formed from its path.
        File.WriteAllBytes(sPath, New Byte() {})
        Using oConn As New CADOConnection(CADOConnection.FormatDSNJET(sPath))
            oConn.Open()
            ' Four slots a column (name, type, length, modifier) and no key flag.
            Dim sScript As String = "Header" & vbCrLf & "C;Quotes;;2;Id;L;;N;Note;T;50;" & vbCrLf
            ' The separator passed must match the one the script uses between slots.
            Assert.True(oConn.UpdateDatabaseDef(New StringReader(sScript), ";"c, False))
            Assert.True(oConn.FieldExists("Quotes", "Note"))
            oConn.Close()
        End Using
    End Sub

End Class
