using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;
using System.Threading;
using EldeLin;
using OmniDataRT;
using OSUtility;
using Xunit;

/// <summary>
/// The feed's jobs that run on this machine, set up as the host does (globals, trade period manager,
/// vendor database). Streaming and history are in FeedTests.
/// </summary>
public class OmniDataRTTests : IDisposable
{
	private readonly string msDir = Path.Combine(Path.GetTempPath(), "omnidata_" + Guid.NewGuid().ToString("N"));

	public OmniDataRTTests()
	{
		Directory.CreateDirectory(msDir);
		modAppUtils.UserAppPath = msDir;
		modOTError.InitError(msDir, "errors.log");
		modUtilityMain.goGlobals = new CGlobals();
		modUtilityMain.goRTTracing = new CTracing();
		modUtilityMain.goRTTracing.InitializeTracing("OmniDataRTTests", "", Path.Combine(msDir, "rt.log"));
		modUtilityMain.goEventProcessingManager = new CEventProcessingManager();
		modUtilityMain.goTradePeriodMgr = HostManager<ITradePeriodMgr>.Create();
		// The feed opens the vendor translation database the host installs (tables only here).
		Directory.CreateDirectory(Path.Combine(msDir, "Dlls"));
		dao.Database oVendors = new dao.DBEngine().CreateDatabase(Path.Combine(msDir, "Dlls", "Vendors.otd"), "");
		foreach (string sTable in new[] { "Indexes", "SymbolTranslation", "VendorFormat", "CountrySpecificSymbols" })
			oVendors.Execute("CREATE TABLE " + sTable + " (VendorID INTEGER)");
		oVendors.Execute("CREATE TABLE VendorsList (VendorID INTEGER, VendorName TEXT)");
		oVendors.Close();
	}

	public void Dispose()
	{
		try { Directory.Delete(msDir, true); } catch (IOException) { }
	}

	/// <summary>The host's trade period manager as far as the feed asks it: a time zone manager; other members answer their defaults.</summary>
	private sealed class HostManager<T> : RealProxy
	{
		private HostManager() : base(typeof(T)) { }
		public static T Create() { return (T)new HostManager<T>().GetTransparentProxy(); }
		public override IMessage Invoke(IMessage msg)
		{
			IMethodCallMessage call = (IMethodCallMessage)msg;
			Type tReturn = ((System.Reflection.MethodInfo)call.MethodBase).ReturnType;
			object oResult = tReturn == typeof(INSTimeZoneMgr) ? HostManager<INSTimeZoneMgr>.Create()
				: tReturn.IsValueType && tReturn != typeof(void) ? Activator.CreateInstance(tReturn) : null;
			return new ReturnMessage(oResult, null, 0, call.LogicalCallContext, call);
		}
	}

	[Fact]
	public void FuturesRollScheduleFollowsTheCommodityRules()
	{
		// The commodity rules come from the host's symbols database.
		dao.Database oSymbols = new dao.DBEngine().CreateDatabase(Path.Combine(msDir, "Symbols.mdb"), "");
		oSymbols.Execute("CREATE TABLE Commodities (Commodity TEXT, LastTrading TEXT, RolloverRule TEXT, Months TEXT, CCMonths TEXT, FirstNotice TEXT)");
		oSymbols.Execute("INSERT INTO Commodities VALUES ('ES', '3rd Fri contract', '', 'HMUZ', '', '3rd Fri contract')");
		modUtilityMain.goGlobals.gdbSymbols = oSymbols;
		string sMonths = "", sExpiration = "", sRollover = "", sFirstNotice = "";
		Assert.True(RTUtils.GetCommodityInfo("ES", ref sMonths, ref sExpiration, ref sRollover, ref sFirstNotice));
		Assert.Equal(new[] { "HMUZ", "3rd Fri contract", "" }, new[] { sMonths, sExpiration, sRollover });
		Assert.False(RTUtils.GetCommodityInfo("ZZ", ref sMonths, ref sExpiration, ref sRollover, ref sFirstNotice));

		// The host's daily calendar: one bar, then every weekday is a trade day.
		string sBars = Path.Combine(msDir, "bars.csv");
		File.WriteAllText(sBars, "2023-12-29,1,1,1,1,1\n");
		Host.CBarsTradePeriod oTP = new Host.CBarsTradePeriod(Host.CBarsDP.FromCsv(sBars));
		List<FutureContractInfo> listContracts = RTUtils.GetNecessaryContracts("ES", "HMUZ", "3rd Fri contract", "", "3rd Fri contract",
			oTP, new DateTime(2024, 1, 2), new DateTime(2024, 6, 28));
		// Third Fridays, rolled six trade days before them.
		Assert.Equal(new[] { "ESH4", "ESM4" }, listContracts.ConvertAll(o => o.Symbol));
		Assert.Equal(new[] { new DateTime(2024, 3, 15), new DateTime(2024, 6, 21) }, listContracts.ConvertAll(o => o.ExpirationDate));
		Assert.Equal(new[] { new DateTime(2024, 3, 7), new DateTime(2024, 6, 13) }, listContracts.ConvertAll(o => o.RolloverDate));
	}

	[Fact]
	public void RelayLogSliceKeepsTheEntriesBetweenTheDates()
	{
		File.WriteAllLines(Path.Combine(msDir, "NXSRLog.LOG"), new[] {
			"[12-13-2026 23:59:59] before", "[12-14-2026 09:30:00] open", "no date here", "[12-14-2026 16:00:00] close", "[12-15-2026 00:00:01] after" });
		RTNanexx oFeed = new RTNanexx(modUtilityMain.goTradePeriodMgr);
		Assert.Equal("[12-14-2026 09:30:00] open\n[12-14-2026 16:00:00] close\n",
			oFeed.ReadTelvoDexagerLog(true, new DateTime(2026, 12, 14), new DateTime(2026, 12, 14, 23, 59, 59)));
		string sAPI = "", sStream = "", sHistory = "", sComposite = "";
		oFeed.GetSessionInfo(ref sAPI, ref sStream, ref sHistory, ref sComposite);
		Assert.Equal("N/A", sComposite);
	}
}
