' Sets up a vendor database for each test, then checks CVendorsUtils against it: symbol
' translation in both directions, forex parsing and vendor metadata. The database file is seeded
' with one vendor (ID 4), one index pair, one product translation, one format row and one country
' suffix row. xUnit builds a new instance for each test, so each test gets its own file. The
' constructor opens that file with the shared utility (GetInstance, then InitDatabase). Dispose
' releases the utility before it clears the pools and deletes the file. Every expected symbol
' traces back to those seeded rows.
Imports System.IO
Imports Mono.Data.Sqlite
Imports Xunit

''' <summary>
''' The vendor translation jobs through CVendorsUtils, as 084 calls them, on a small Vendors.otd
''' made here (on Mono the Jet connection opens the file through SQLite).
''' </summary>
Public Class VendorsUtilsTests
    Implements IDisposable

    ''' <summary>
    ''' The GUID gives each test instance its own file, so tests never read or delete one another's
    ''' database.
    ''' </summary>
    Private ReadOnly msDb As String = Path.Combine(Path.GetTempPath(), "vendors_" & Guid.NewGuid().ToString("N") & ".otd")
    Private ReadOnly moUtils As CVendorsUtils

    Public Sub New()
        Using oConn As New SqliteConnection("Data Source=" & msDb)
            oConn.Open()
            ' These rows are all the translations can draw on; the bracketed [index] column is
            ' quoted because INDEX is an SQL keyword.
            For Each sSQL As String In New String() {
                "CREATE TABLE VendorsList (VendorID INTEGER, VendorName TEXT)",
                "INSERT INTO VendorsList VALUES (4, 'IQFeed')",
                "CREATE TABLE Indexes (OTSymbol TEXT, IQFeed TEXT)",
                "INSERT INTO Indexes VALUES ('DJ30', '$DJI')",
                "CREATE TABLE SymbolTranslation (GalvevanSymbol TEXT, VendorSymbol TEXT, VendorIndex INTEGER, SymbolType INTEGER)",
                "INSERT INTO SymbolTranslation VALUES ('ES', 'EP', 4, 6)",
                "CREATE TABLE VendorFormat ([index] INTEGER, FutureFormat TEXT, ContFormat TEXT, ClassFormat TEXT, OptionFormat TEXT, ForexFormat TEXT, CurrencySeparator TEXT, ContributorSeparator TEXT, SpotIndicator TEXT, DefaultContributor TEXT, DefaultRefCurrency TEXT)",
                "INSERT INTO VendorFormat VALUES (4, '[@],[B],[M],[Y1]', '@%B%#', '%B-%C', '', '%B%S%C', '', '@', '', '', 'USD')",
                "CREATE TABLE CountrySpecificSymbols (VendorID INTEGER, CountryCode TEXT, Exchange TEXT, SymbolType INTEGER, Prefix TEXT, Suffix TEXT, Replacement TEXT)",
                "INSERT INTO CountrySpecificSymbols VALUES (4, 'GB', '*', 1, '', '.L', '')"}
                Using oCmd As New SqliteCommand(sSQL, oConn)
                    oCmd.ExecuteNonQuery()
                End Using
            Next
        End Using
        ' This runs only after the Using block has closed the seeding connection, so every row is
        ' already written.
        moUtils = CVendorsUtils.GetInstance()
        moUtils.InitDatabase(msDb)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        moUtils.ReleaseInstance()
        ' Pooled SQLite connections can keep the file open, which would make the Delete below
        ' fail.
        SqliteConnection.ClearAllPools()
        File.Delete(msDb)
    End Sub

    <Fact>
    Public Sub OpensTheDatabaseAndReloadsTranslations()
        Assert.False(moUtils.IsVendorDBEmpty())
        Assert.True(moUtils.ReOpenSymbolTranslationTable())
    End Sub

    <Fact>
    Public Sub TranslatesProductSymbolsToTheVendor()
        Dim sBase As String = ""
        ' With the name empty the vendor is found by ID 4: base ES becomes EP through
        ' SymbolTranslation, is handed back in sBase, and the month code H9 follows it behind @.
        Assert.Equal("@EPH9", moUtils.VendorSymbolEx(4, "", "ESH9", "US", "CME", enuSymbolType.enuSymbolTypeFuture, sBase))
        Assert.Equal("EP", sBase)
        ' ID -1 leaves the lookup to the name; the continuous form ES.. goes through ContFormat
        ' @%B%# to @EP#.
        Assert.Equal("@EP#", moUtils.VendorSymbol(-1, "IQFeed", "ES..", "US", "CME", enuSymbolType.enuSymbolTypeFuture))
        Assert.Equal("$DJI", moUtils.VendorSymbol(4, "IQFeed", "DJ30", "US", "", enuSymbolType.enuSymbolTypeIndex))
        ' ClassFormat %B-%C turns the class separator of BRK.B into a dash.
        Assert.Equal("BRK-B", moUtils.VendorSymbol(4, "IQFeed", "BRK.B", "US", "NYSE", enuSymbolType.enuSymbolTypeStock))
        ' LONDON forces country GB, whose row adds the .L suffix.
        Assert.Equal("VOD.L", moUtils.VendorSymbolEx(4, "IQFeed", "VOD", "US", "LONDON SE", enuSymbolType.enuSymbolTypeStock, sBase))
    End Sub

    <Fact>
    Public Sub IQFeedForexPutsTheContributorFirstWhateverItsCase()
        ' C stays behind the separator, while T keeps its case but moves before the pair.
        Assert.Equal("EURUSD@C", moUtils.VendorSymbol(4, "IQFeed", "EURUSD@C", "", "", enuSymbolType.enuSymbolTypeForex))
        Assert.Equal("TEURUSD", moUtils.VendorSymbol(4, "IQFeed", "EURUSD@T", "", "", enuSymbolType.enuSymbolTypeForex))
        Assert.Equal("tEURUSD", moUtils.VendorSymbol(4, "IQFeed", "EURUSD@t", "", "", enuSymbolType.enuSymbolTypeForex))
    End Sub

    <Fact>
    Public Sub IQFeedForexWithTheContributorFirstTranslatesBack()
        ' The contributor letter before the pair goes behind it, after the vendor's separator @.
        Assert.Equal("EURJPY@T", moUtils.GalvevanSymbol(4, "IQFeed", "TEURJPY", "", "", enuSymbolType.enuSymbolTypeForex))
        ' Same as the line above: B is moved behind the pair after @.
        Assert.Equal("EURUSD@B", moUtils.GalvevanSymbol(4, "IQFeed", "BEURUSD", "", "", enuSymbolType.enuSymbolTypeForex))
        ' In the vendor's own format (%B%S%C) the contributor follows the separator.
        Assert.Equal("EURUSD@C", moUtils.GalvevanSymbol(4, "IQFeed", "EURUSD@C", "", "", enuSymbolType.enuSymbolTypeForex))
    End Sub

    <Fact>
    Public Sub TranslatesVendorSymbolsBack()
        Assert.Equal("DJ30", moUtils.GalvevanSymbol(4, "IQFeed", "$DJI", "US", "", enuSymbolType.enuSymbolTypeIndex))
        Dim asSymbols() As String = Nothing
        ' The reverse lookup fills an array because several own symbols may share one vendor
        ' symbol.
        Assert.True(moUtils.GetDalrizaSymbolFromTranslation(4, "EP", enuSymbolType.enuSymbolTypeFuture, asSymbols))
        Assert.Equal(New String() {"ES"}, asSymbols)
        Assert.False(moUtils.GetDalrizaSymbolFromTranslation(4, "ZZ", enuSymbolType.enuSymbolTypeFuture, asSymbols))
        ' A miss also sets the array to Nothing, so callers must check the result first.
        Assert.Null(asSymbols)
    End Sub

    <Fact>
    Public Sub ParsesForexNotation()
        Dim sFirstCurrency As String = "", sSecondCurrency As String = "", sContrib As String = "", sSpot As String = ""
        ' The text after the space is returned as the spot part, here 1M.
        Assert.True(moUtils.ParseForexSymbol("EURUSD@C 1M", sFirstCurrency, sSecondCurrency, sContrib, sSpot))
        Assert.Equal({"EUR", "USD", "C", "1M"}, {sFirstCurrency, sSecondCurrency, sContrib, sSpot})
    End Sub

    <Fact>
    Public Sub GivesVendorMetadata()
        Dim sName As String = ""
        Dim nID As Integer = 4
        ' ID 4 goes in; the name from VendorsList comes back through sName.
        moUtils.GetVendorIDAndName(True, sName, nID)
        Assert.Equal("IQFeed", sName)
        Dim colSuffixes As Dictionary(Of String, Dictionary(Of String, String)) = Nothing
        Assert.True(moUtils.GetExchangeSuffixes(4, colSuffixes))
        ' The country key is lower case (gb), although the row stores GB; the inner key is the
        ' exchange, *.
        Assert.Equal(".L", colSuffixes("gb")("*"))
    End Sub
End Class
