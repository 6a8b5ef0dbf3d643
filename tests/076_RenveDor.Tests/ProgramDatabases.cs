using System.IO;

namespace RenveDor.Tests
{
    /// <summary>
    /// The install's databases under the program's Database folder, made small: the US stock symbols (Stocks.otd, the scan
    /// database of an installed OmniScan: the symbols given, the scan folder with its lists, the fundamental fields PE and Sales), the vendor symbol translation (Vendors.otd, no translations) and the exchanges (ExchangeInfo.otd: US Eastern time, NASDAQ's weekday session
    /// 9:30-16:00 Eastern and its extended 4:00-20:00 session as NASDAQ_ALL).
    /// </summary>
    internal static class ProgramDatabases
    {
        public static void Make(string app, params string[] symbols)
        {
            string folder = Path.Combine(app, "Database");
            Directory.CreateDirectory(folder);

            MakeStocks(Path.Combine(folder, "Stocks.otd"), symbols);
            // The installed copy of the scan database, which the data engine starts from.
            Directory.CreateDirectory(Path.Combine(folder, "US"));
            File.Copy(Path.Combine(folder, "Stocks.otd"), Path.Combine(folder, "US", "Stocks_Install.OTD"));

            dao.Database vendors = new dao.DBEngine().CreateDatabase(Path.Combine(folder, "Vendors.otd"), "");
            foreach (string sql in new[] {
                "CREATE TABLE VendorsList (VendorID INTEGER, VendorName TEXT)",
                "CREATE TABLE Indexes (OTSymbol TEXT, Nanexx TEXT, PrilaVik TEXT)",
                "CREATE TABLE SymbolTranslation (GalvevanSymbol TEXT, VendorSymbol TEXT, VendorIndex INTEGER, SymbolType INTEGER)",
                "CREATE TABLE VendorFormat ([index] INTEGER, FutureFormat TEXT, ContFormat TEXT, ClassFormat TEXT, OptionFormat TEXT, ForexFormat TEXT, " +
                    "CurrencySeparator TEXT, ContributorSeparator TEXT, SpotIndicator TEXT, DefaultContributor TEXT, DefaultRefCurrency TEXT)",
                "CREATE TABLE CountrySpecificSymbols (VendorID INTEGER, CountryCode TEXT, Exchange TEXT, SymbolType INTEGER, Prefix TEXT, Suffix TEXT, Replacement TEXT)" })
                vendors.Execute(sql);
            vendors.Close();

            int eastern = (int)EldeLin.enuNSTimeZone.enuTZEastern;
            dao.Database exchanges = new dao.DBEngine().CreateDatabase(Path.Combine(folder, "ExchangeInfo.otd"), "");
            exchanges.Execute("CREATE TABLE [TimeZoneInfo] ([TimeZoneId] LONG, [DefaultTimeZone] BIT, [RegIDVISTA] TEXT(64), [DisplayName] TEXT(128), [Bias] DOUBLE, " +
                "[SupportDaylight] BIT, [StandardBias] DOUBLE, [DaylightBias] DOUBLE, [DaylightDate] DATETIME, [StandardDate] DATETIME)");
            for (int id = 1; id <= 74; id++)
                exchanges.Execute(string.Format("INSERT INTO [TimeZoneInfo] VALUES ({0}, False, 'z{0}', 'Zone {0}', {1}, {2}, 0, {3}, #3/11/2007 2:00#, #11/4/2007 2:00#)",
                    id, id == eastern ? 300 : 0, id == eastern ? "True" : "False", id == eastern ? -60 : 0));
            exchanges.Execute("CREATE TABLE [ExchangeInfo] ([Country] TEXT(50), [Name] TEXT(50), [IndexOfTradeSession] SHORT, [TickSize] DOUBLE, [PriceModifier] DOUBLE, " +
                "[TimeZoneId] SHORT, [Time Zone] SHORT, [DailyBarsInWeekend] SHORT, [NumberOfSessions] SHORT, [FenveLio] BIT, [Type] TEXT(50))");
            exchanges.Execute("CREATE TABLE [Exchanges] ([Country] TEXT(50), [Name] TEXT(50), [IndexOfTradeSession] SHORT, [Start Time] DATETIME, [End Time] DATETIME)");
            string[,] sessions = { { "NASDAQ", "14:30", "21:00" }, { "NASDAQ_ALL", "9:00", "1:00" } };
            for (int i = 0; i < 2; i++)
            {
                exchanges.Execute("INSERT INTO [ExchangeInfo] VALUES ('US', '" + sessions[i, 0] + "', " + (i + 1) + ", 0.01, 1, " + eastern + ", -5, 0, 5, False, 'Stocks')");
                for (int day = 3; day <= 7; day++)
                    exchanges.Execute(string.Format("INSERT INTO [Exchanges] VALUES ('US', '{0}', {1}, #1/{2}/2000 {3}#, #1/{4}/2000 {5}#)",
                        sessions[i, 0], i + 1, day, sessions[i, 1], i == 0 ? day : day + 1, sessions[i, 2]));
            }
            exchanges.Execute("CREATE TABLE [Holidays] ([Country] TEXT(50), [Exchange] TEXT(50), [Start Time] DATETIME, [End Time] DATETIME, [FenveLio] BIT)");
            exchanges.Execute("CREATE TABLE [CurrencySymbols] ([Symbol] TEXT(10), [Name] TEXT(50))");
            exchanges.Close();
        }

        private static void MakeStocks(string path, string[] symbols)
        {
            dao.Database stocks = new dao.DBEngine().CreateDatabase(path, ";LANGID=0x0409;CP=1252;COUNTRY=0");
            stocks.Execute("CREATE TABLE [Symbols] ([Symbol] TEXT(20) PRIMARY KEY, [Country] TEXT(10), [Type] SHORT, [Exchange] TEXT(20), [Name] TEXT(50), " +
                "[Status] TEXT(1), [Classification] TEXT(10), [OmniDataClass] SHORT, [StartDate] DATETIME, [EndDate] DATETIME, " +
                "[Open] SINGLE, [High] SINGLE, [Low] SINGLE, [Close] SINGLE, [Volume] SINGLE, [PE] DOUBLE, [Sales] DOUBLE, " +
                "[MGSECT] INTEGER, [MG_IG2] INTEGER, [MG_IG3] INTEGER, [ZGSector] INTEGER, [ZGGroup] INTEGER, [ZGSubgroup] INTEGER)");
            foreach (string symbol in symbols)
                stocks.Execute(string.Format("INSERT INTO [Symbols] ([Symbol], [Country], [Type], [Exchange], [Name], [Status]) VALUES ('{0}', 'US', 1, 'NASDAQ', '{0} Inc', 'A')", symbol));
            foreach (string sql in new[] {
                "CREATE TABLE [OSVersion] ([Number] TEXT(20), [ContentNumber] INTEGER)",
                "INSERT INTO [OSVersion] VALUES ('2013.1', 1)",
                "CREATE TABLE [Version] ([Number] TEXT(20))",
                "INSERT INTO [Version] VALUES ('2013.1')",
                "CREATE TABLE [Folders] ([FolderID] INTEGER, [FolderName] TEXT(100), [IsEditable] BIT, [IsViewable] BIT, [IsDeletable] BIT, [Description] TEXT(255))",
                "INSERT INTO [Folders] VALUES (1, 'Scans', True, True, True, 'Scans')",
                "CREATE TABLE [Lists] ([ListID] INTEGER, [FolderID] INTEGER, [FolderLookupID] INTEGER, [ParentListID] INTEGER, [ListName] TEXT(100), [Description] TEXT(255), " +
                    "[IsEditable] BIT, [IsViewable] BIT, [IsDeletable] BIT, [IsAnalyzed] BIT, [IsAlwaysAnalyzed] BIT, [IsQueryBased] BIT, [BasedOn] TEXT(1), [TotalCount] INTEGER, " +
                    "[Periodicity] INTEGER, [Compression] INTEGER, [LastEdited] DATETIME, [SQLText] MEMO, [Script] MEMO, [Template] TEXT(100), [LastCalculated2] DATETIME)",
                "INSERT INTO [Lists] VALUES (1, 1, 1, 1, 'All Scans', 'The symbols of the analyzed scans', False, True, False, True, True, True, 'M', 0, 0, 1, #1/1/2026#, '0=1', '', '', #1/1/2026#)",
                "INSERT INTO [Lists] VALUES (2, 1, 1, 2, 'All Stocks', 'Every stock', False, True, False, False, False, True, 'D', 0, 0, 1, #1/1/2026#, '[Type] = 1', '', '', #1/1/2026#)",
                "CREATE TABLE [ScanSymbols] ([ScanId] INTEGER, [Symbol] TEXT(20), [Country] TEXT(10), [SymbolType] SHORT)",
                "CREATE TABLE [ScanSortValues] ([ListId] INTEGER, [Symbol] TEXT(20), [SortValue] DOUBLE)",
                "CREATE TABLE [SymbolStats] ([Symbol] TEXT(20), [Beta] DOUBLE)",
                "CREATE TABLE [IndustryGroups] ([GroupID] INTEGER, [GroupName] TEXT(100))",
                "CREATE TABLE [Category] ([Id] INTEGER, [Name] TEXT(100))",
                "CREATE TABLE [Family] ([Id] INTEGER, [Name] TEXT(100))",
                "CREATE TABLE [FundamentalCriteria] ([FullName] TEXT(100), [Description] TEXT(255), [ShortName] TEXT(50), [MinimumValue] DOUBLE, [MaximumValue] DOUBLE, " +
                    "[DisplayType] INTEGER, [NumDataPoints] INTEGER, [DataPointsValues] MEMO)",
                "INSERT INTO [FundamentalCriteria] VALUES ('Price/Earnings', 'Price to earnings ratio', 'PE', 0, 100, 1, 0, '')",
                "INSERT INTO [FundamentalCriteria] VALUES ('Sales', 'Sales, millions', 'Sales', 0, 100000, 1, 0, '')",
                "CREATE TABLE [CriteriaLibrary] ([Name] TEXT(100), [RuleText] MEMO)" })
                stocks.Execute(sql);
            stocks.Close();
            // Its settings: an OmniScan database of the first version, compacted at this size (no compaction at start).
            new OSUtility.CUtility().SetDBEngine(new dao.DBEngine());
            using (OSUtility.CIni ini = new OSUtility.CIni(path, "Ini"))
            {
                ini.SaveData("OmniScan", "Version", "2006.1");
                ini.SaveData("Compact Database", "Last file size", 10000000);
            }
        }

        /// <summary>A user scan list in the scan folder of the scan database (and of its installed copy): its OmniScript as the list editor stores it.</summary>
        public static void AddScanList(string app, int id, string name, string script)
        {
            string folder = Path.Combine(app, "Database");
            foreach (string file in new[] { Path.Combine(folder, "Stocks.otd"), Path.Combine(folder, "US", "Stocks_Install.OTD") })
            {
                dao.Database stocks = new dao.DBEngine().OpenDatabase(file);
                stocks.Execute(string.Format("INSERT INTO [Lists] VALUES ({0}, 1, 1, {0}, '{1}', '', True, True, True, True, True, False, 'C', 0, 2, 1, #1/1/2026#, '', '{2}', '', #1/1/2026#)",
                    id, name, script.Replace("'", "''")));
                stocks.Close();
            }
        }
    }
}
