/*
 * Drives the real-time feed RTNanexx, the RTManager wrapper and the end-of-day EODNanexx against a
 * NanexxServer on a per-instance temp folder of price files. The constructor builds everything the
 * feed reads: the error log and tracing globals, a vendor database with one VendorFormat row, an
 * exchange manager on a generated exchange database, the server's user and bar files, and
 * MSWeb.INI naming the server for streaming and history. xUnit builds a fresh instance per test,
 * so each test gets its own folder and server, and Dispose stops them. The private Client records
 * every callback as a line of text, and tests poll those lines with WaitFor until the expected
 * event appears.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Threading;
using EldeLin;
using OmniDataRT;
using OSUtility;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

/// <summary>
/// The feed's streaming and history jobs as the host runs them: servers named in MSWeb.INI, the vendor's
/// servers stood in for by NanexxServer on a folder of files made here.
/// </summary>
public class FeedTests : IDisposable
{
	private readonly string msDir = Path.Combine(Path.GetTempPath(), "omnifeed_" + Guid.NewGuid().ToString("N"));
	private readonly string msData;
	private readonly NanexxServer moServer;

	public FeedTests()
	{
		Directory.CreateDirectory(msDir);
		modAppUtils.UserAppPath = msDir;
		modOTError.InitError(msDir, "errors.log");
		// The process-wide globals are replaced with new objects on each construction, so each
		// test starts from fresh tracing and event-processing objects.
		modUtilityMain.goGlobals = new CGlobals();
		modUtilityMain.goRTTracing = new CTracing();
		modUtilityMain.goRTTracing.InitializeTracing("FeedTests", "", Path.Combine(msDir, "rt.log"));
		modUtilityMain.goEventProcessingManager = new CEventProcessingManager();
		Directory.CreateDirectory(Path.Combine(msDir, "Dlls"));
		// Created under Dlls in the user app path set above. Every table starts empty;
		// VendorFormat alone gets a row.
		dao.Database oVendors = new dao.DBEngine().CreateDatabase(Path.Combine(msDir, "Dlls", "Vendors.otd"), "");
		foreach (string sSQL in new[] {
			"CREATE TABLE VendorsList (VendorID INTEGER, VendorName TEXT)",
			"CREATE TABLE Indexes (OTSymbol TEXT, Nanexx TEXT, PrilaVik TEXT)",
			"CREATE TABLE SymbolTranslation (GalvevanSymbol TEXT, VendorSymbol TEXT, VendorIndex INTEGER, SymbolType INTEGER)",
			"CREATE TABLE VendorFormat ([index] INTEGER, FutureFormat TEXT, ContFormat TEXT, ClassFormat TEXT, OptionFormat TEXT, ForexFormat TEXT, " +
				"CurrencySeparator TEXT, ContributorSeparator TEXT, SpotIndicator TEXT, DefaultContributor TEXT, DefaultRefCurrency TEXT)",
			"CREATE TABLE CountrySpecificSymbols (VendorID INTEGER, CountryCode TEXT, Exchange TEXT, SymbolType INTEGER, Prefix TEXT, Suffix TEXT, Replacement TEXT)" })
			oVendors.Execute(sSQL);
		// The single VendorFormat row is for index 14; it fills FutureFormat and
		// DefaultRefCurrency and leaves the other columns empty.
		oVendors.Execute("INSERT INTO VendorFormat VALUES (14, '[/],[B],[Y2],[M]', '', '', '', '', '', '', '', '', 'USD')");
		oVendors.Close();
		// Stored in the shared globals; Connected and the other tests pass it to every feed they
		// build.
		modUtilityMain.goTradePeriodMgr = ExchangeManager();

		msData = Path.Combine(msDir, "server");
		Directory.CreateDirectory(msData);
		File.WriteAllText(Path.Combine(msData, "users.txt"), "trader secret\n");
		// Five daily IBM bars. The close before the last is 102, the previous close the streaming
		// test expects. The lows and highs over all five give the 99 and 106 52-week range.
		File.WriteAllLines(Path.Combine(msData, "IBM.daily.csv"), new[] {
			"2026-12-07,100,102,99,101,1000", "2026-12-08,101,104,100,103,1100", "2026-12-09,103,105,102,104,1200",
			"2026-12-10,104,106,101,102,900", "2026-12-11,102,103,100,100.5,800" });
		List<string> listMinutes = new List<string>();
		// Ninety minute bars after 9:30 New York time. Bar m opens at 100 + 0.01 m, with high
		// +0.05, low -0.05, close +0.02 from the open, and volume 10. For m = 1 that is 100.01,
		// 100.06, 99.96, 100.03.
		for (int m = 1; m <= 90; m++)
			listMinutes.Add(string.Format("2026-12-11 {0:HH:mm},{1},{2},{3},{4},10", new DateTime(2026, 12, 11, 9, 30, 0).AddMinutes(m), 100 + m * 0.01, 100.05 + m * 0.01, 99.95 + m * 0.01, 100.02 + m * 0.01));
		File.WriteAllLines(Path.Combine(msData, "IBM.minute.csv"), listMinutes);
		// A quote row (Q) gives bid 100.4 for 300 and ask 100.6, and two trade rows (T) follow.
		// The last trade sets Last 100.75, trade size 200 and the running volume 300.
		File.WriteAllLines(Path.Combine(msData, "IBM.ticks.csv"), new[] {
			"09:30:00,Q,100.4,300,100.6,200", "09:30:01,T,100.5,100,100", "09:30:02,T,100.75,200,300" });
		// E-mini contracts every weekday from August to mid-December: September flat at 4000, December
		// rising a point a day from 5000, March flat at 6000.
		foreach (string sContract in new[] { "_ES26U", "_ES26Z", "_ES27H" })
		{
			List<string> listBars = new List<string>();
			// Weekend days are skipped, so each contract has one bar per weekday.
			for (DateTime d = new DateTime(2026, 8, 3); d <= new DateTime(2026, 12, 11); d = d.AddDays(1))
				if (d.DayOfWeek != DayOfWeek.Saturday && d.DayOfWeek != DayOfWeek.Sunday)
					listBars.Add(string.Format("{0:yyyy-MM-dd},{1},{1},{1},{1},100", d,
						sContract == "_ES26U" ? 4000 : sContract == "_ES27H" ? 6000 : 5000 + (d - new DateTime(2026, 8, 3)).Days));
			File.WriteAllLines(Path.Combine(msData, sContract + ".daily.csv"), listBars);
		}
		// The port the server reports after Start goes into MSWeb.INI below.
		moServer = new NanexxServer(msData, 0);
		moServer.Start();
		Directory.CreateDirectory(Path.Combine(msDir, "Database"));
		// SS1 and BD1 both name the local server; GetSessionInfo later reports them as the stream
		// and history servers.
		File.WriteAllText(Path.Combine(msDir, "Database", "MSWeb.INI"),
			"[DalrizaRT]\r\nSS1=127.0.0.1:" + moServer.Port + "\r\nBD1=127.0.0.1:" + moServer.Port + "\r\n");
	}

	/// <summary>
	/// The host's exchange manager (038) on an exchange database made here: the time zones the feed converts
	/// between (server time is US Eastern) and NYSE's weekday session.
	/// </summary>
	private ITradePeriodMgr ExchangeManager()
	{
		string sDb = Path.Combine(msDir, "ExchangeInfo.otd");
		dao.Database oDB = new dao.DBEngine().CreateDatabase(sDb, "");
		oDB.Execute("CREATE TABLE [TimeZoneInfo] ([TimeZoneId] LONG, [DefaultTimeZone] BIT, [RegIDVISTA] TEXT(64), [DisplayName] TEXT(128), [Bias] DOUBLE, " +
			"[SupportDaylight] BIT, [StandardBias] DOUBLE, [DaylightBias] DOUBLE, [DaylightDate] DATETIME, [StandardDate] DATETIME)");
		// One row for each zone id from 1 to 74. Only the Eastern row gets a bias and daylight
		// transitions; every other zone has zero offset.
		for (int nId = 1; nId <= 74; nId++)
		{
			bool bEastern = nId == (int)enuNSTimeZone.enuTZEastern;
			oDB.Execute(string.Format("INSERT INTO [TimeZoneInfo] VALUES ({0}, False, 'z{0}', 'Zone {0}', {1}, {2}, 0, {3}, #3/11/2007 2:00#, #11/4/2007 2:00#)",
				nId, bEastern ? 300 : 0, bEastern ? "True" : "False", bEastern ? -60 : 0));
		}
		oDB.Execute("CREATE TABLE [ExchangeInfo] ([Country] TEXT(50), [Name] TEXT(50), [IndexOfTradeSession] SHORT, [TickSize] DOUBLE, [PriceModifier] DOUBLE, " +
			"[TimeZoneId] SHORT, [Time Zone] SHORT, [DailyBarsInWeekend] SHORT, [NumberOfSessions] SHORT, [FenveLio] BIT, [Type] TEXT(50))");
		// The NYSE row ties the exchange to the Eastern zone and to trade session 1, which the
		// Exchanges rows below use.
		oDB.Execute("INSERT INTO [ExchangeInfo] VALUES ('US', 'NYSE', 1, 0.01, 1, " + (int)enuNSTimeZone.enuTZEastern + ", -5, 0, 5, False, 'Stocks')");
		oDB.Execute("CREATE TABLE [Exchanges] ([Country] TEXT(50), [Name] TEXT(50), [IndexOfTradeSession] SHORT, [Start Time] DATETIME, [End Time] DATETIME)");
		for (int nDay = 3; nDay <= 7; nDay++)
			oDB.Execute(string.Format("INSERT INTO [Exchanges] VALUES ('US', 'NYSE', 1, #1/{0}/2000 14:30#, #1/{0}/2000 21:00#)", nDay));
		// Holidays and CurrencySymbols stay empty, so no weekday is ever dropped as a holiday.
		oDB.Execute("CREATE TABLE [Holidays] ([Country] TEXT(50), [Exchange] TEXT(50), [Start Time] DATETIME, [End Time] DATETIME, [FenveLio] BIT)");
		oDB.Execute("CREATE TABLE [CurrencySymbols] ([Symbol] TEXT(10), [Name] TEXT(50))");
		oDB.Close();
		OSExchangeMgr.CTradePeriodMgr oMgr = new OSExchangeMgr.CTradePeriodMgr();
		oMgr.DefaultCountry = "US";
		oMgr.DefaultExchange = "NYSE";
		// DefaultCountry and DefaultExchange are set before InitializeADO loads the generated
		// database.
		oMgr.InitializeADO(sDb);
		return oMgr;
	}

	public void Dispose()
	{
		// Stops the server before deleting the folder it serves files from; a delete IOException
		// is ignored.
		moServer.Stop();
		try { Directory.Delete(msDir, true); } catch (IOException) { }
	}

	/// <summary>
	/// Records each callback as one string. Add and Has lock the list because callbacks can come on
	/// other threads while the test thread polls.
	/// </summary>
	private sealed class Client : IOTRealTimeClient
	{
		public readonly List<string> Events = new List<string>();
		private void Add(string s) { lock (Events) Events.Add(s); }
		/// <summary>
		/// Matches by prefix, so "Logon enuError" also matches enuErrorWrongPassword and any other
		/// error code.
		/// </summary>
		public bool Has(string sPrefix) { lock (Events) return Events.Exists(s => s.StartsWith(sPrefix)); }
		public void OnLogon(enuErrorCode nErrCode) { Add("Logon " + nErrCode); }
		public void OnDisconnect(enuErrorCode nErrCode) { Add("Disconnect " + nErrCode); }
		public void OnConnect() { Add("Connect"); }
		public void OnFieldChange(int lSymbolHandle, short nNumFields, enuField[] anArrFields, object[] aoArrvalues, bool bCorrection)
		{
			// Writes one line per changed field, in the form "Field handle enum=value" that the
			// streaming asserts build.
			for (int i = 0; i < nNumFields; i++) Add(string.Format("Field {0} {1}={2}", lSymbolHandle, anArrFields[i], aoArrvalues[i]));
		}
		public void OnDataChange(int lSymbolHandle, enuPeriodicity nPeriodicity, short nCompression, int nNumRecs, double[] adArrDateTime, float[] afOpen, float[] afHigh, float[] afLow, float[] afClose, float[] afVolume, float[] afOpenInt, bool bEndOfData, bool bCorrection)
		{
			for (int i = 0; i < nNumRecs; i++)
				Add(string.Format("Bar {0} {1:yyyy-MM-dd HH:mm} {2} {3} {4} {5} {6}", lSymbolHandle, DateTime.FromOADate(adArrDateTime[i]), afOpen[i], afHigh[i], afLow[i], afClose[i], afVolume[i]));
			// Written after that batch's bars, so once it appears every bar of the request is
			// already in the list.
			if (bEndOfData) Add("EndOfData " + lSymbolHandle);
		}
		public void OnSymbolError(int lSymbolHandle, enuErrorCode nErrCode) { Add("SymbolError " + lSymbolHandle + " " + nErrCode); }
		public void OnStatusMessage(string sMessage) { Add("Status " + sMessage); }
		public void OnUserMessage(string sMessage) { }
		public void OnError(enuErrorCode nErrCode, string sErrDesc, string sSource) { Add("Error " + nErrCode + " " + sErrDesc); }
		public void OnTimeSinceLastUpdate(int lNumSeconds) { }
		public void OnServerCorrection(string sCountry, string sExchange, enuSymbolType nSymbolType, string sSymbol, enuPeriodicity nPeriodicity, short nCompression) { }
	}

	private static void WaitFor(Func<bool> fDone)
	{
		// Polls every 20 ms for at most 15 seconds and then returns either way; a timeout shows up
		// in the caller's asserts.
		DateTime dStop = DateTime.Now.AddSeconds(15);
		while (!fDone() && DateTime.Now < dStop) Thread.Sleep(20);
	}

	private RTNanexx Connected(Client oClient, string sPassword)
	{
		RTNanexx oFeed = new RTNanexx(modUtilityMain.goTradePeriodMgr);
		IOTRealTimeClient oRTClient = oClient;
		// The client is advised before Initialize so the connect and logon callbacks that
		// Initialize triggers are recorded.
		oFeed.Advise(ref oRTClient, -1);
		oFeed.Initialize("", "trader", sPassword, 10);
		// Waiting for a failed logon as well as Connect lets a refused password return here at
		// once instead of after the full timeout.
		WaitFor(() => oClient.Has("Connect") || oClient.Has("Logon enuError"));
		return oFeed;
	}

	/// <summary>The time the feed gives a bar the server stamps in New York time.</summary>
	private static DateTime Local(int nDay, int nHour, int nMinute)
	{
		// Adds 5 hours to New York time to get UTC, then converts to the machine's zone; a fixed 5
		// fits these bar dates, which fall in New York standard time.
		return TimeZoneInfo.ConvertTimeFromUtc(new DateTime(2026, 12, nDay, nHour + 5, nMinute, 0), TimeZoneInfo.Local);
	}

	[Fact]
	public void StreamingQuotesAndTheDaysFiguresReachTheClient()
	{
		Client oClient = new Client();
		RTNanexx oFeed = Connected(oClient, "secret");
		int nHandle = oFeed.OpenSymbol("IBM", "US", "NYSE", enuSymbolType.enuSymbolTypeStock, false);
		// Waits for the last trade's volume and for the 52-week high, the first from the tick file
		// and the second from the daily history.
		WaitFor(() => oClient.Has("Field " + nHandle + " enuFieldVolume=300") && oClient.Has("Field " + nHandle + " enuField52WeekHigh"));
		string sAPI = "", sStream = "", sHistory = "", sComposite = "";
		oFeed.GetSessionInfo(ref sAPI, ref sStream, ref sHistory, ref sComposite);
		// Terminate runs before the asserts, so the event list no longer grows while it is
		// checked.
		oFeed.Terminate();

		Assert.Contains("Logon enuSuccess", oClient.Events);
		foreach (string sField in new[] { "enuFieldBid=100.4", "enuFieldBidSize=300", "enuFieldAsk=100.6", "enuFieldLast=100.75", "enuFieldTradeSize=200",
			"enuFieldVolume=300", "enuFieldPrevClose=102", "enuField52WeekLow=99", "enuField52WeekHigh=106" })
			Assert.Contains("Field " + nHandle + " " + sField, oClient.Events);
		// The tick's New York time on today's date, in this machine's time.
		DateTime dTrade = TimeZoneInfo.ConvertTime(DateTime.SpecifyKind(DateTime.Today.Add(new TimeSpan(9, 30, 2)), DateTimeKind.Unspecified), TimeZoneInfo.FindSystemTimeZoneById("America/New_York"), TimeZoneInfo.Local);
		Assert.Contains("Field " + nHandle + " enuFieldTradeTime=" + dTrade, oClient.Events);
		// API info and composite come back as fixed text; stream and history are the two servers
		// named in MSWeb.INI.
		Assert.Equal(new[] { "S=stand-in,H=stand-in", "127.0.0.1:" + moServer.Port, "127.0.0.1:" + moServer.Port, "N/A" },
			new[] { sAPI, sStream, sHistory, sComposite });
	}
	[Fact]
	public void HistoryComesAsDailyWeeklyAndMinuteBars()
	{
		Client oClient = new Client();
		RTNanexx oFeed = Connected(oClient, "secret");
		int nHandle = oFeed.OpenSymbol("IBM", "US", "NYSE", enuSymbolType.enuSymbolTypeStock, false);
		oFeed.RequestData(nHandle, new DateTime(2026, 12, 8), new DateTime(2026, 12, 11), 0, enuPeriodicity.enuPeriodDaily, 1, 1, false);
		WaitFor(() => oClient.Has("EndOfData"));
		List<string> listDaily = oClient.Events.FindAll(s => s.StartsWith("Bar "));
		// Clearing between requests matters: without it the earlier EndOfData line would end the
		// next wait at once and mix the lists.
		oClient.Events.Clear();
		// The five daily bars fold into one bar dated the Sunday that starts their week. Open is
		// 100 from the first day, high 106, low 99, close 100.5 from the last, and volume
		// 1000+1100+1200+900+800 = 5000.
		oFeed.RequestData(nHandle, new DateTime(2026, 12, 1), new DateTime(2026, 12, 11), 0, enuPeriodicity.enuPeriodWeekly, 1, 1, false);
		WaitFor(() => oClient.Has("EndOfData"));
		List<string> listWeekly = oClient.Events.FindAll(s => s.StartsWith("Bar "));
		oClient.Events.Clear();
		// 30-minute bars of the morning of 12/11: 10:00 to 11:00 New York time.
		oFeed.RequestData(nHandle, Local(11, 9, 30), Local(11, 11, 0), 0, enuPeriodicity.enuPeriodMinutes, 30, 30, false);
		WaitFor(() => oClient.Has("EndOfData"));
		List<string> listMinutes = oClient.Events.FindAll(s => s.StartsWith("Bar "));
		oFeed.Terminate();

		Assert.Equal(new[] {
			"Bar 1 2026-12-08 00:00 101 104 100 103 1100", "Bar 1 2026-12-09 00:00 103 105 102 104 1200",
			"Bar 1 2026-12-10 00:00 104 106 101 102 900", "Bar 1 2026-12-11 00:00 102 103 100 100.5 800" }, listDaily);
		// The week of Sunday 12/6 from its five days.
		Assert.Equal(new[] { "Bar 1 2026-12-06 00:00 100 106 99 100.5 5000" }, listWeekly);
		Assert.Equal(new[] {
			string.Format("Bar 1 {0:yyyy-MM-dd HH:mm} 100.01 100.35 99.96 100.32 300", Local(11, 10, 0)),
			string.Format("Bar 1 {0:yyyy-MM-dd HH:mm} 100.31 100.65 100.26 100.62 300", Local(11, 10, 30)),
			string.Format("Bar 1 {0:yyyy-MM-dd HH:mm} 100.61 100.95 100.56 100.92 300", Local(11, 11, 0)) }, listMinutes);
	}

	[Fact]
	public void ContinuousContractRollsToTheNextContractAtFirstNotice()
	{
		int nHandle = 0;
		// The continuous series from 9/1 to 12/11 on a new connection, as "Bar" lines.
		Func<List<string>> fBars = () =>
		{
			Client oClient = new Client();
			RTNanexx oFeed = Connected(oClient, "secret");
			// The month letters HMUZ cover the U, Z and H contract files written in the
			// constructor.
			nHandle = oFeed.OpenContinuousContractSymbol("ES..", "US", "CME", "HMUZ", "3rd Fri contract", "", "3rd Fri contract");
			oFeed.RequestData(nHandle, new DateTime(2026, 9, 1), new DateTime(2026, 12, 11), 0, enuPeriodicity.enuPeriodDaily, 1, 1, false);
			WaitFor(() => oClient.Has("EndOfData " + nHandle));
			oFeed.Terminate();
			// Each call builds its own feed and client, so the series can be fetched again after
			// the data files change.
			return oClient.Events.FindAll(s => s.StartsWith("Bar " + nHandle + " "));
		};

		List<string> listBars = fBars();
		// September's contract until its first notice on Friday 9/18, priced back by the December
		// contract's close that day (5046 / 4000); then December's own closes.
		Assert.Equal("Bar " + nHandle + " 2026-09-01 00:00 5046 5046 5046 5046 100", listBars[0]);
		Assert.Contains("Bar " + nHandle + " 2026-09-18 00:00 5046 5046 5046 5046 100", listBars);
		Assert.Contains("Bar " + nHandle + " 2026-09-21 00:00 5049 5049 5049 5049 100", listBars);
		// The last bar lies 130 days after the first bar in the files, so December closes at 5000
		// + 130 = 5130.
		Assert.Equal("Bar " + nHandle + " 2026-12-11 00:00 5130 5130 5130 5130 100", listBars[listBars.Count - 1]);
		// Counts every weekday in the requested range; none is dropped, since the Holidays table
		// is empty.
		Assert.Equal(74, listBars.Count);

		// With no later contract held, September's own bars run to its expiration.
		File.Delete(Path.Combine(msData, "_ES26Z.daily.csv"));
		File.Delete(Path.Combine(msData, "_ES27H.daily.csv"));
		listBars = fBars();
		Assert.Equal("Bar " + nHandle + " 2026-09-01 00:00 4000 4000 4000 4000 100", listBars[0]);
		Assert.Equal("Bar " + nHandle + " 2026-09-18 00:00 4000 4000 4000 4000 100", listBars[listBars.Count - 1]);
		// The 14 weekdays from the first requested day through the September contract's last bar;
		// no bars follow it.
		Assert.Equal(14, listBars.Count);
	}

	[Fact]
	public void EndOfDayAndTheManagersDownloadGiveTheServersBars()
	{
		// RTManager wraps the feed given to SetRTObject. DownloadData returns the bars through its
		// ref arrays, so no callback polling is needed.
		RTManager oManager = new RTManager();
		oManager.SetRTObject(new RTNanexx(modUtilityMain.goTradePeriodMgr));
		oManager.Initialize("", "trader", "secret", 10);
		// Only the historical service is awaited before the download.
		WaitFor(() => oManager.Connected(enuService.enuServiceHistorical));
		int nHandle = oManager.OpenSymbol("IBM", "US", "NYSE", enuSymbolType.enuSymbolTypeStock, false);
		int nRecs = 0;
		DateTime[] adDate = null;
		float[] afOpen = null, afHigh = null, afLow = null, afClose = null, afVolume = null, afOpenInt = null;
		oManager.DownloadData(nHandle, new DateTime(2026, 12, 9), new DateTime(2026, 12, 11), 0, enuPeriodicity.enuPeriodDaily, 1, 1, false, 10,
			ref nRecs, ref adDate, ref afOpen, ref afHigh, ref afLow, ref afClose, ref afVolume, ref afOpenInt);
		oManager.DestroyObject();
		Assert.Equal(3, nRecs);
		Assert.Equal(new[] { new DateTime(2026, 12, 9), new DateTime(2026, 12, 10), new DateTime(2026, 12, 11) }, adDate);
		Assert.Equal(new[] { 104f, 102f, 100.5f }, afClose);

		EODNanexx oEOD = new EODNanexx(modUtilityMain.goTradePeriodMgr);
		oEOD.Initialize("trader", "secret", 10, 1, 1);
		oEOD.Connect();
		WaitFor(() => oEOD.Connected);
		short nNumRecs = 0;
		// The ref arrays from the download are reused, and GetHistory fills them with its own
		// three bars.
		bool bOk = oEOD.GetHistory("IBM", "NYSE", enuSymbolType.enuSymbolTypeStock, new DateTime(2026, 12, 8), new DateTime(2026, 12, 10),
			ref nNumRecs, ref adDate, ref afOpen, ref afHigh, ref afLow, ref afClose, ref afVolume, ref afOpenInt);
		oEOD.Disconnect();
		Assert.True(bOk);
		Assert.Equal(new[] { new DateTime(2026, 12, 8), new DateTime(2026, 12, 9), new DateTime(2026, 12, 10) }, adDate);
		Assert.Equal(new[] { 101f, 103f, 104f }, afOpen);
		Assert.Equal(new[] { 1100f, 1200f, 900f }, afVolume);
	}

	/// <summary>
	/// A successful logon the feed reports after its connect callback (the stream and history servers
	/// each finish the logon as they get ready) leaves Connect finished, not waiting again; after
	/// Disconnect the end-of-day feed no longer says it is connected.
	/// </summary>
	[Fact]
	public void ALogonReportedAfterTheConnectLeavesConnectFinishedAndDisconnectEndsIt()
	{
		EODNanexx oEOD = new EODNanexx(modUtilityMain.goTradePeriodMgr);
		oEOD.Initialize("trader", "secret", 10, 1, 1);
		oEOD.Connect();
		WaitFor(() => oEOD.Connected);
		bool bConnected = oEOD.Connected;
		bool bPendingAtConnect = oEOD.ProcessIsPending();
		// Calls OnLogon directly to act as the late logon of the second server; ProcessIsPending
		// is read again afterwards.
		oEOD.OnLogon(enuErrorCode.enuSuccess);
		bool bPendingAfterLogon = oEOD.ProcessIsPending();
		oEOD.Disconnect();
		Assert.True(bConnected);
		Assert.False(bPendingAtConnect);
		Assert.False(bPendingAfterLogon);
		Assert.Equal(true, oEOD.ProcessResult);
		Assert.False(oEOD.Connected);
	}

	[Fact]
	public void AWrongPasswordIsRefusedAndAnUnknownSymbolReported()
	{
		Client oRefused = new Client();
		// The wrong password ends Connected's wait through the "Logon enuError" prefix, and no
		// Connect callback follows it.
		RTNanexx oFeed = Connected(oRefused, "guess");
		oFeed.Terminate();
		Assert.Contains("Logon enuErrorWrongPassword", oRefused.Events);
		Assert.DoesNotContain("Connect", oRefused.Events);

		Client oClient = new Client();
		oFeed = Connected(oClient, "secret");
		// XYZ has no files on the server, so the feed reports it through OnSymbolError under the
		// handle OpenSymbol returned.
		int nHandle = oFeed.OpenSymbol("XYZ", "US", "NYSE", enuSymbolType.enuSymbolTypeStock, false);
		WaitFor(() => oClient.Has("SymbolError"));
		oFeed.Terminate();
		Assert.Contains("SymbolError " + nHandle + " enuErrorInvalidSymbol", oClient.Events);
	}
}
