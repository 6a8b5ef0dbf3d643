using System.IO;

namespace RenveDor.Tests
{
    /// <summary>
    /// The install's databases under the program's Database folder, made small: the US stock symbols (Stocks.otd,
    /// none), the vendor symbol translation (Vendors.otd, no translations) and the exchanges (ExchangeInfo.otd: US Eastern time, NASDAQ's weekday session
    /// 9:30-16:00 Eastern and its extended 4:00-20:00 session as NASDAQ_ALL).
    /// </summary>
    internal static class ProgramDatabases
    {
        public static void Make(string app)
        {
            string folder = Path.Combine(app, "Database");
            Directory.CreateDirectory(folder);

            File.WriteAllText(Path.Combine(folder, "Stocks.otd"), "");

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
    }
}
