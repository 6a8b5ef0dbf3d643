using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;
using System.Threading;
using EldeLin;
using OmniDataRT;
using OSUtility;
using Xunit;

/// <summary>
/// The feed's jobs as the host runs them: the host sets the globals and its trade period manager,
/// the data servers are local (127.0.0.1) and the vendor's native client is the stubs/Nanexx stand-in.
/// </summary>
public class OmniDataRTTests : IDisposable
{
	private readonly string msDir = Path.Combine(Path.GetTempPath(), "omnidata_" + Guid.NewGuid().ToString("N"));

	public OmniDataRTTests()
	{
		Directory.CreateDirectory(msDir);
		AppDomain.CurrentDomain.FirstChanceException += (o, e) => { if (e.Exception is NotImplementedException) Console.WriteLine("FCE " + Environment.StackTrace); };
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
		Console.WriteLine(File.Exists(Path.Combine(msDir, "errors.log")) ? File.ReadAllText(Path.Combine(msDir, "errors.log")) : "");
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

	private sealed class Client : IOTRealTimeClient
	{
		public readonly List<string> Status = new List<string>();
		public enuErrorCode? Logon;
		public readonly ManualResetEvent LogonSeen = new ManualResetEvent(false);
		public void OnLogon(enuErrorCode nErrCode) { Logon = nErrCode; LogonSeen.Set(); }
		public void OnStatusMessage(string sMessage) { lock (Status) Status.Add(sMessage); }
		public void OnConnect() { }
		public void OnDisconnect(enuErrorCode nErrCode) { }
		public void OnError(enuErrorCode nErrCode, string sDescription, string sSource) { }
		public void OnSymbolError(int lSymbolHandle, enuErrorCode nErrCode) { }
		public void OnFieldChange(int lSymbolHandle, short nNumFields, enuField[] anFieldIDs, object[] aoFieldValues, bool bCorrection) { }
		public void OnDataChange(int lSymbolHandle, enuPeriodicity nPeriodicity, short nCompression, int nNumRecs, double[] adDateTime,
			float[] afOpen, float[] afHigh, float[] afLow, float[] afClose, float[] afVolume, float[] afOpenInt, bool bEndOfData, bool bCorrection) { }
		public void OnUserMessage(string sMessage) { }
		public void OnTimeSinceLastUpdate(int lNumSeconds) { }
		public void OnServerCorrection(string sCountry, string sExchange, enuSymbolType nSymbolType, string sSymbol, enuPeriodicity nPeriodicity, short nCompression) { }
	}

	private static StringDictionary Servers(int nStreamPort, int nHistoryPort)
	{
		StringDictionary oSettings = new StringDictionary();
		oSettings["SS1"] = "127.0.0.1:" + nStreamPort;
		oSettings["BD1"] = "127.0.0.1:" + nHistoryPort;
		return oSettings;
	}

	private static int ClosedPort()
	{
		TcpListener oListener = new TcpListener(IPAddress.Loopback, 0);
		oListener.Start();
		int nPort = ((IPEndPoint)oListener.LocalEndpoint).Port;
		oListener.Stop();
		return nPort;
	}

	[Fact]
	public void StreamingLogonFailsWhenNoDataServerAnswers()
	{
		RTNanexx oFeed = new RTNanexx(modUtilityMain.goTradePeriodMgr);
		Client oClient = new Client();
		IOTRealTimeClient oRef = oClient;
		oFeed.Advise(ref oRef, -1);
		oFeed.Settings = Servers(ClosedPort(), ClosedPort());
		oFeed.Initialize("", "user", "pw", 30);
		Assert.True(oClient.LogonSeen.WaitOne(20000));
		oFeed.Terminate();
		Assert.Equal(enuErrorCode.enuErrorServerNotAvailable, oClient.Logon);
		Assert.False(oFeed[enuService.enuServiceQuotes]);
	}
}
