' Builds a throwaway data engine for the tests. Each instance gets its own temp folder with App,
' Data and User subfolders, points the shared module globals at it, and creates the settings,
' symbols and vendors databases with DAO. It copies the symbols database into the data root, and
' only then runs DataLib.Initialize and InitializeGlobals, so the files and paths are in place
' before either runs. MakeBars is independent of an instance and makes weekday bars for seeding
' history or server files.
Imports OSUtility

''' <summary>
''' The data engine as a host starts it: an application folder whose Database\Stocks.otd is the symbols database
''' template (made here, with the symbols given), a data root, and CNSDataLib.Initialize (which sets up security with
''' nothing authorized), then the data globals.
''' </summary>
Friend Class EngineSetup
    ''' <summary>
    ''' App folder under this instance's base; its Database subfolder holds Stocks.otd and
    ''' Vendors.otd.
    ''' </summary>
    Public ReadOnly AppFolder As String
    ''' <summary>
    ''' Data root under the same base; its parent is where the tests put the server folder.
    ''' </summary>
    Public ReadOnly DataRoot As String
    ''' <summary>
    ''' Created with the instance and initialized only at the end of the constructor.
    ''' </summary>
    Public ReadOnly DataLib As New CNSDataLib

    Public Sub New(ByVal ParamArray asSymbols() As String)
        ' Guid format "N" gives 32 hex digits with no hyphens, so every instance starts from an
        ' empty folder and no databases from an earlier engine are reused.
        Dim sBase As String = Path.Combine(Path.GetTempPath(), "RaltaTra" & Guid.NewGuid().ToString("N"))
        AppFolder = Path.Combine(sBase, "App")
        DataRoot = Path.Combine(sBase, "Data")
        Directory.CreateDirectory(Path.Combine(AppFolder, "Database"))
        Directory.CreateDirectory(Path.Combine(sBase, "User"))
        ' These module globals are shared across the process, so each new instance replaces what a
        ' previous one set.
        modMain.goMouse = New Host.CHostMouse()
        modMain.goProcess = New Host.CHostProcess()
        ' Errors are logged to RaltaTra.log inside this instance's base folder.
        modOTError.InitError(sBase, "RaltaTra.log")
        modOTError.SilentReport = True
        modAppUtils.AppPath = AppFolder
        modAppUtils.UserAppPath = Path.Combine(sBase, "User")
        ' Created only once per process; a later instance reuses the same CGlobals, and its goIni
        ' is replaced below.
        If modUtilityMain.goGlobals Is Nothing Then modUtilityMain.goGlobals = New CGlobals
        Call New CUtility().SetDBEngine(New dao.DBEngine)
        ' The application's settings, which the forms keep their state in.
        Call New dao.DBEngine().CreateDatabase(Path.Combine(sBase, "User", "Settings.otd"), ";LANGID=0x0409;CP=1252;COUNTRY=0").Close()
        ' Reads and writes the Ini table of the Settings.otd database created on the line above.
        modUtilityMain.goGlobals.goIni = New CIni(Path.Combine(sBase, "User", "Settings.otd"), "Ini")
        MakeSymbolsDatabase(Path.Combine(AppFolder, "Database", "Stocks.otd"), asSymbols)
        MakeVendorsDatabase(Path.Combine(AppFolder, "Database", "Vendors.otd"))
        ' The installed copy of the scan lists' database, which the list manager brings new content from.
        Directory.CreateDirectory(Path.Combine(DataRoot, "US"))
        ' Copied after MakeSymbolsDatabase, so the install copy holds the same symbols, scan
        ' tables and Ini settings.
        File.Copy(Path.Combine(AppFolder, "Database", "Stocks.otd"), Path.Combine(DataRoot, "US", "Stocks_Install.OTD"))
        DataLib.Initialize(AppFolder, DataRoot, Nothing, Nothing, Nothing)
        ' Runs last, after the data library has been initialized over the folders set up above.
        modGeneral.InitializeGlobals(True, False, True)
    End Sub

    ''' <summary>A symbols database: the Symbols table (fundamental columns PE and Sales among them) with the symbols given.</summary>
    Public Shared Sub MakeSymbolsDatabase(ByVal sPath As String, ByVal asSymbols() As String)
        Dim oDB As dao.Database = New dao.DBEngine().CreateDatabase(sPath, ";LANGID=0x0409;CP=1252;COUNTRY=0")
        ' Symbol is the primary key, so a symbol given twice makes its second insert fail.
        oDB.Execute("CREATE TABLE [Symbols] ([Symbol] TEXT(20) PRIMARY KEY, [Country] TEXT(10), [Type] SHORT, [Exchange] TEXT(20), [Name] TEXT(50), " &
                    "[Status] TEXT(1), [Classification] TEXT(10), [OmniDataClass] SHORT, [StartDate] DATETIME, [EndDate] DATETIME, " &
                    "[Open] SINGLE, [High] SINGLE, [Low] SINGLE, [Close] SINGLE, [Volume] SINGLE, [PE] DOUBLE, [Sales] DOUBLE, " &
                    "[MGSECT] INTEGER, [MG_IG2] INTEGER, [MG_IG3] INTEGER, [ZGSector] INTEGER, [ZGGroup] INTEGER, [ZGSubgroup] INTEGER)")
        For Each sSymbol As String In asSymbols
            ' Every symbol gets country US, exchange NYSE, name "<symbol> Inc" and status A. Its
            ' Type 1 is the value the All Stocks list selects with its SQL text [Type] = 1.
            oDB.Execute(String.Format("INSERT INTO [Symbols] ([Symbol], [Country], [Type], [Exchange], [Name], [Status]) VALUES ('{0}', 'US', 1, 'NYSE', '{0} Inc', 'A')", sSymbol))
        Next
        ' The scan tables: folders and lists of the list tree, the members of static lists, the criteria library.
        For Each sSQL As String In New String() {
                "CREATE TABLE [OSVersion] ([Number] TEXT(20), [ContentNumber] INTEGER)",
                "INSERT INTO [OSVersion] VALUES ('2013.1', 1)",
                "CREATE TABLE [Version] ([Number] TEXT(20))",
                "INSERT INTO [Version] VALUES ('2013.1')",
                "CREATE TABLE [Folders] ([FolderID] INTEGER, [FolderName] TEXT(100), [IsEditable] BIT, [IsViewable] BIT, [IsDeletable] BIT, [Description] TEXT(255))",
                "INSERT INTO [Folders] VALUES (1, 'Scans', True, True, True, 'Scans')",
                "CREATE TABLE [Lists] ([ListID] INTEGER, [FolderID] INTEGER, [FolderLookupID] INTEGER, [ParentListID] INTEGER, [ListName] TEXT(100), [Description] TEXT(255), " &
                    "[IsEditable] BIT, [IsViewable] BIT, [IsDeletable] BIT, [IsAnalyzed] BIT, [IsAlwaysAnalyzed] BIT, [IsQueryBased] BIT, [BasedOn] TEXT(1), [TotalCount] INTEGER, " &
                    "[Periodicity] INTEGER, [Compression] INTEGER, [LastEdited] DATETIME, [SQLText] MEMO, [Script] MEMO, [Template] TEXT(100), [LastCalculated2] DATETIME)",
                "INSERT INTO [Lists] VALUES (1, 1, 1, 1, 'All Scans', 'The symbols of the analyzed scans', False, True, False, True, True, True, 'M', 0, 0, 1, #1/1/2026#, '0=1', '', '', #1/1/2026#)",
                "INSERT INTO [Lists] VALUES (2, 1, 1, 2, 'All Stocks', 'Every stock', False, True, False, False, False, True, 'D', 0, 0, 1, #1/1/2026#, '[Type] = 1', '', '', #1/1/2026#)",
                "CREATE TABLE [ScanSymbols] ([ScanId] INTEGER, [Symbol] TEXT(20), [Country] TEXT(10), [SymbolType] SHORT)",
                "CREATE TABLE [ScanSortValues] ([ListId] INTEGER, [Symbol] TEXT(20), [SortValue] DOUBLE)",
                "CREATE TABLE [SymbolStats] ([Symbol] TEXT(20), [Beta] DOUBLE)",
                "CREATE TABLE [IndustryGroups] ([GroupID] INTEGER, [GroupName] TEXT(100))",
                "CREATE TABLE [Category] ([Id] INTEGER, [Name] TEXT(100))",
                "CREATE TABLE [Family] ([Id] INTEGER, [Name] TEXT(100))",
                "CREATE TABLE [FundamentalCriteria] ([FullName] TEXT(100), [Description] TEXT(255), [ShortName] TEXT(50), [MinimumValue] DOUBLE, [MaximumValue] DOUBLE, " &
                    "[DisplayType] INTEGER, [NumDataPoints] INTEGER, [DataPointsValues] MEMO)",
                "INSERT INTO [FundamentalCriteria] VALUES ('Price/Earnings', 'Price to earnings ratio', 'PE', 0, 100, 1, 0, '')",
                "INSERT INTO [FundamentalCriteria] VALUES ('Sales', 'Sales, millions', 'Sales', 0, 100000, 1, 0, '')",
                "CREATE TABLE [CriteriaLibrary] ([RuleName] TEXT(100), [Script] MEMO, [IsEditable] BIT, [IsViewable] BIT, [IsDeletable] BIT, [TotalCount] LONG, [LastEdited] DATETIME)"}
            ' Runs in array order, so each INSERT follows the CREATE of its table.
            oDB.Execute(sSQL)
        Next
        ' Closed before CIni opens the same file to store the database's settings.
        oDB.Close()
        ' The database's own settings: an OmniScan database of the first version.
        Using oIni As New CIni(sPath, "Ini")
            ' The Using block disposes the CIni as soon as both values are saved.
            oIni.SaveData("OmniScan", "Version", "2006.1")
            ' Compacted at this size (a fresh install): no compaction at start.
            oIni.SaveData("Compact Database", "Last file size", 10000000)
        End Using
    End Sub

    ''' <summary>The vendors' symbol translation database the engine opens at start (its tables, no vendor rows).</summary>
    Public Shared Sub MakeVendorsDatabase(ByVal sPath As String)
        ' Only the tables are created; all of them stay empty.
        Dim oDB As dao.Database = New dao.DBEngine().CreateDatabase(sPath, ";LANGID=0x0409;CP=1252;COUNTRY=0")
        For Each sSQL As String In New String() {
                "CREATE TABLE [VendorsList] ([VendorID] INTEGER, [VendorName] TEXT(50))",
                "CREATE TABLE [Indexes] ([OTSymbol] TEXT(20), [IQFeed] TEXT(20))",
                "CREATE TABLE [SymbolTranslation] ([GalvevanSymbol] TEXT(20), [VendorSymbol] TEXT(20), [VendorIndex] INTEGER, [SymbolType] INTEGER)",
                "CREATE TABLE [VendorFormat] ([index] INTEGER, [FutureFormat] TEXT(20), [ContFormat] TEXT(20), [ClassFormat] TEXT(20), [OptionFormat] TEXT(20), [ForexFormat] TEXT(20), [CurrencySeparator] TEXT(5), [ContributorSeparator] TEXT(5), [SpotIndicator] TEXT(5), [DefaultContributor] TEXT(20), [DefaultRefCurrency] TEXT(5))",
                "CREATE TABLE [CountrySpecificSymbols] ([VendorID] INTEGER, [CountryCode] TEXT(5), [Exchange] TEXT(20), [SymbolType] INTEGER, [Prefix] TEXT(5), [Suffix] TEXT(5), [Replacement] TEXT(20))"}
            oDB.Execute(sSQL)
        Next
        oDB.Close()
    End Sub

    ''' <summary>nBars daily bars from dFirst (weekdays), closes 100, 101, ... and the other prices around them.</summary>
    Public Shared Function MakeBars(ByVal dFirst As Date, ByVal nBars As Integer) As TypeBar()
        ' Has nBars elements; with nBars 0 the array is empty and the loop does not run.
        Dim atBars(nBars - 1) As TypeBar
        Dim dDate As Date = dFirst
        For i As Integer = 0 To nBars - 1
            ' Skips Saturday and Sunday. Starting on a Friday, bar 0 is that Friday and bar 1 is
            ' the following Monday.
            Do While dDate.DayOfWeek = DayOfWeek.Saturday OrElse dDate.DayOfWeek = DayOfWeek.Sunday
                dDate = dDate.AddDays(1)
            Loop
            atBars(i).dDate = dDate
            ' Each bar's prices rise by 1 with i, and its volume is 1000 * (i + 1). The fourth
            ' argument, 100 + i, is the close the tests read back, so bar 19 closes at 119.
            atBars(i).tQuote.SetQuote(99.5F + i, 101 + i, 99 + i, 100 + i, 1000 * (i + 1))
            ' Steps past the date just used, so dates strictly increase and never repeat.
            dDate = dDate.AddDays(1)
        Next
        Return atBars
    End Function
End Class
