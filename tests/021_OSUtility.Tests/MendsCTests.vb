Imports System.IO

''' <summary>
''' Values the OSUtility helpers compute for futures, options, trade statistics, prices and files.
''' </summary>
Public Class MendsCTests

    <Fact>
    Public Sub FuturesContractAndForexCrossRateAreReadRight()
        ' No month letter matches, so the contract keeps its own month and year.
        Dim dContract As Date = #6/15/2025#
        Assert.Equal("ESM5", modFuturesUtils.FutureSymbol("ES", "hmuz", dContract))
        Assert.Equal(#6/15/2025#, dContract)
        Assert.Equal(enuGlobalCurrencyIndicator.enuGlobalCurrencyCounter, modFuturesUtils.ForexGlobalCurrencyIndicator("USD.CAD", "CAD"))
        Assert.Equal(enuGlobalCurrencyIndicator.enuGlobalCurrencyBase, modFuturesUtils.ForexGlobalCurrencyIndicator("USD.CAD", "USD"))
    End Sub

    <Fact>
    Public Sub MonthlyOptionRatingAndDecimalsAreComputedRight()
        ' The third Friday is the monthly expiration, named with its year.
        Assert.Equal("IBM Mar 2025 150 Call", modOptionsUtils.BuildOptionName(True, "ibm", #3/21/2025#, 150))
        ' One winner in four: the chance of three or more losers is 5 / 16.
        Assert.Equal(31.25#, modProfit.TypeProfitStats.SignificanceRating(4, 1))
        Assert.Equal(4, modMathUtils.NumDecimals(4321.1234#))
    End Sub

    <Fact>
    Public Sub RecursiveCopyKeepsTheExtensionFilterInSubfolders()
        Dim sSrc As String = Path.Combine(Path.GetTempPath(), "osutility-mends-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(sSrc, "sub"))
        File.WriteAllText(Path.Combine(sSrc, "sub", "a.txt"), "a")
        File.WriteAllText(Path.Combine(sSrc, "sub", "b.dat"), "b")
        Dim sDst As String = sSrc & "-copy"

        modFileUtils.CopyDirectory(sSrc, True, sDst, False, True, modFileUtils.enuOverwriteMode.enuAlwaysOverwrite, ".txt")

        Assert.True(File.Exists(Path.Combine(sDst, "sub", "a.txt")))
        Assert.False(File.Exists(Path.Combine(sDst, "sub", "b.dat")))
    End Sub

    <Fact>
    Public Sub UpgradeScriptCreatesATableWithoutAKey()
        Call New CUtility().SetDBEngine(New DAO.DBEngine)
        Dim sPath As String = Path.Combine(Path.GetTempPath(), "osutility-mends-" & Guid.NewGuid().ToString("N") & ".otd")
        File.WriteAllBytes(sPath, New Byte() {})
        Using oConn As New CADOConnection(CADOConnection.FormatDSNJET(sPath))
            oConn.Open()
            ' Four slots a column (name, type, length, modifier) and no key flag.
            Dim sScript As String = "Header" & vbCrLf & "C;Quotes;;2;Id;L;;N;Note;T;50;" & vbCrLf
            Assert.True(oConn.UpdateDatabaseDef(New StringReader(sScript), ";"c, False))
            Assert.True(oConn.FieldExists("Quotes", "Note"))
            oConn.Close()
        End Using
    End Sub

End Class
