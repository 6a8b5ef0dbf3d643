/*
 * Runs the scan client LanraFenAPI against a scan server started in-process on a free loopback
 * port. That server answers from a user list, three price files and one start list written into a
 * temp folder. The fixture is shared by every test in ScanClientTests and writes ServerRouting.ini
 * into the app path, which routes the client's Connect to that port; TestLog sends errors to a log
 * file. Each test connects through Connect, logs in where it needs to, and disconnects or aborts
 * in a finally block. Parallel runs are disabled because the fixture and the app path are
 * process-wide.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.ServiceModel;
using System.Threading;
using LanraFen;
using NDS;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

/// <summary>The error log of the whole run, in one folder that outlives the tests' own folders (errors are logged, not shown).</summary>
public static class TestLog
{
	public static readonly string Dir = Path.Combine(Path.GetTempPath(), "lanrafen_log");

	public static void Init()
	{
		Directory.CreateDirectory(Dir);
		// Several fixtures call Init, and every call points the error log at the same folder and
		// file.
		EldeLin.modOTError.InitError(Dir, "errors.log");
		EldeLin.modOTError.SilentReport = true;
	}
}

/// <summary>
/// The scan server stand-in (stubs/LanraFenServer) on this machine, answering from files the tests make, and the
/// setting that points the client at it (ServerRouting.ini beside the program, [CysaTro] ForceServer).
/// </summary>
public sealed class ScanServerFixture : IDisposable
{
	public readonly string Dir = Path.Combine(Path.GetTempPath(), "lanrafen_" + Guid.NewGuid().ToString("N"));
	public readonly string DataDir;
	private readonly ServiceHost moHost;

	public ScanServerFixture()
	{
		DataDir = Path.Combine(Dir, "server");
		Directory.CreateDirectory(DataDir);
		// Tab-separated lines of user, password and comma-separated subscriptions. Only the first
		// user's entries carry RealTime, while the second's are all Delayed; the entitlement test
		// relies on that split.
		File.WriteAllText(Path.Combine(DataDir, "users.txt"),
			"alice\tsecret\tOmniScanRTLowFreq:Type=[Full];RealTime=[US(Stock)],CysaTroEOD:Type=[Full];Delayed=[US(Stock)],US_Stocks:Type=[Full];RealTime=[US(Stock)]\n" +
			"bob\thunter2\tOmniScanRTLowFreq:Type=[Full];Delayed=[US(Stock)],CysaTroEOD:Type=[Full];Delayed=[US(Stock)]\n");
		// AAA's last close 11 against 10.5 the bar before gives (11 - 10.5) / 10.5 * 100 = 4.7619
		// %, the value the scan test expects.
		File.WriteAllText(Path.Combine(DataDir, "AAA.csv"), "Date,Open,High,Low,Close,Volume\n2024-03-01,10,11,9,10,1000\n2024-03-04,10,11,9.5,10.5,1200\n2024-03-05,10.5,11.2,10.1,11,1500\n");
		// BBB's last close 19.8 against 20 is a 1 % fall, so a rising-change rule never returns
		// it.
		File.WriteAllText(Path.Combine(DataDir, "BBB.csv"), "Date,Open,High,Low,Close,Volume\n2024-03-01,20,21,19,20,500\n2024-03-04,20,21,19.5,20,600\n2024-03-05,20,20.5,19.5,19.8,700\n");
		File.WriteAllText(Path.Combine(DataDir, "CCC.csv"), "Date,Open,High,Low,Close,Volume\n2024-03-04,5,5.2,4.9,5,9000\n2024-03-05,5,5.5,5,5.4,8000\n");
		// The Tech start list holds AAA and BBB only, so a scan over it counts 2 start symbols.
		// CCC, up 8 % on its last bar, lies outside it and is not returned.
		File.WriteAllText(Path.Combine(DataDir, "Tech.txt"), "AAA\nBBB\n");

		// Binding port 0 lets the OS pick a free port; it is read back and released so the scan
		// server can listen on it.
		TcpListener oFree = new TcpListener(IPAddress.Loopback, 0);
		oFree.Start();
		int nPort = ((IPEndPoint)oFree.LocalEndpoint).Port;
		oFree.Stop();
		moHost = LanraFenServer.Program.Start(DataDir, nPort);

		TestLog.Init();
		OSUtility.modAppUtils.AppPath = Dir;
		// The section name matches the product name Connect passes to Initialize, and ForceServer
		// points it at the chosen port.
		File.WriteAllText(Path.Combine(Dir, "ServerRouting.ini"), "[CysaTro]\r\nForceServer=127.0.0.1:" + nPort + "\r\n");
	}

	public void Dispose()
	{
		// Abort tears the host down without waiting on open sessions. Only an IOException from the
		// folder delete is ignored.
		try { moHost.Abort(); } catch (Exception) { }
		try { Directory.Delete(Dir, true); } catch (IOException) { }
	}
}

/// <summary>LanraFenAPI's jobs against the stand-in: connect and login, scans, history, field updates.</summary>
public class ScanClientTests : IClassFixture<ScanServerFixture>
{
	private readonly ScanServerFixture moServer;

	public ScanClientTests(ScanServerFixture oServer)
	{
		moServer = oServer;
	}

	/// <summary>
	/// Calls Initialize then Connect but leaves Login to each test, so the credential test can
	/// watch Login itself throw.
	/// </summary>
	private static LanraFenAPI Connect(string sUser, string sPassword)
	{
		LanraFenAPI oApi = new LanraFenAPI();
		oApi.Initialize(sUser, sPassword, "CysaTro", "1.1.65.0", 20);
		oApi.Connect();
		return oApi;
	}

	/// <summary>
	/// Builds an OmniScript document with the given id. The start list always gets list id 5, which
	/// is the key of StartListCounts in the result. A null start list gives an empty StartLists
	/// element, and the scan then runs over all three symbols the server holds.
	/// </summary>
	private static string Script(long nId, string sStartList, string sRule)
	{
		return "<?xml version=\"1.0\" encoding=\"utf-8\"?><OmniScript name=\"Gainers\" id=\"" + nId + "\" updateInterval=\"60\" updatePeriodically=\"0\" sortOrder=\"\" topMembers=\"0\">" +
			"<StartLists>" + (sStartList == null ? "" : "<StartList listID=\"5\" listName=\"" + sStartList + "\" />") + "</StartLists>" +
			"<CriteriaRules>" + sRule + "</CriteriaRules></OmniScript>";
	}

	[Fact]
	public void LoginAndScanReturnTheMatchingSymbolsWithTheirFields()
	{
		LanraFenAPI oApi = Connect("alice", "secret");
		try
		{
			oApi.Login();
			ScanDataColumn oLast = null;
			Assert.True(oApi.TryGetDataColumn("Last", ref oLast));
			Assert.Equal((short)35, oLast.Id);
			// The tape time equals the date of the newest bar in the price files.
			Assert.Equal(new DateTime(2024, 3, 5), oApi.ServerTapeTime);

			ManualResetEvent oProgress = new ManualResetEvent(false);
			ScanProgressEventArgs oArgs = null;
			oApi.Scan_Progress += (s, e) => { oArgs = e; oProgress.Set(); };
			ScanListResult oResult = null;
			string sError = null;
			string sRule = "<CriteriaRule name=\"Up 1%\" type=\"5\" count=\"0\" desc=\"\" symbol=\"\" periodicity=\"2\" compression=\"1\" currentSessionOnly=\"0\" tradingSession=\"0\" field=\"%Change\" fieldDisplay=\"% Change\" usePercent=\"0\" lowerValue=\"1\" />";
			// The rule's lower bound of 1 on %Change keeps AAA (+4.76 %) and drops BBB (-1 %).
			// That is one match from two start symbols.
			Assert.True(oApi.ScanList(Script(77, "Tech", sRule), true, ref oResult, ref sError), sError);

			Assert.True(oResult.Succeeded);
			Assert.Equal(77L, oResult.ListId);
			Assert.Equal(1L, oResult.SymbolsCount);
			Assert.Equal(2, oResult.StartListCounts[5]);
			// Rows arrive asynchronously through Scan_Progress, hence the bounded wait; Progress 1
			// marks the scan complete.
			Assert.True(oProgress.WaitOne(5000));
			Assert.Equal(77L, oArgs.ListId);
			Assert.Equal(1f, oArgs.Progress);
			Assert.Equal(1, oArgs.Symbols.Rows.Count);
			DataRow oRow = oArgs.Symbols.Rows[0];
			Assert.Equal("AAA", oRow["Symbol"]);
			Assert.Equal(11.0, (double)oRow["Last"]);
			Assert.Equal(4.7619, (double)oRow["%Change"]);
			Assert.Equal(1500.0, (double)oRow["Volume"]);
			Assert.Equal(new DateTime(2024, 3, 5), (DateTime)oRow["TradeTime"]);
		}
		finally
		{
			oApi.Disconnect();
		}
	}

	[Fact]
	public void AScanTheServerRefusesReturnsFalseAndReconnects()
	{
		LanraFenAPI oApi = Connect("alice", "secret");
		try
		{
			oApi.Login();
			ScanListResult oResult = null;
			string sError = null;
			string sRule = "<CriteriaRule name=\"RSI\" type=\"2\" count=\"0\">RSI(14) &gt; 70</CriteriaRule>";
			// The server refuses a rule given as a formula text. ScanList turns the fault into a
			// false return, puts the message in sError and leaves the result null.
			Assert.False(oApi.ScanList(Script(78, null, sRule), true, ref oResult, ref sError));
			Assert.Equal("Communication Fault Exception", sError);
			Assert.Null(oResult);
			// The reconnect logs the new session in, so the server serves the next scan.
			Assert.True(oApi.ScanList(Script(79, null, ""), true, ref oResult, ref sError), sError);
			Assert.Equal(3L, oResult.SymbolsCount);
		}
		finally
		{
			oApi.Disconnect();
		}
	}

	[Fact]
	public void UnknownUserOrWrongPasswordIsRefused()
	{
		// One unknown user and one known user with a wrong password must fail with the same fault
		// and message.
		foreach (string[] asLogin in new[] { new[] { "mallory", "secret" }, new[] { "alice", "wrong" } })
		{
			LanraFenAPI oApi = Connect(asLogin[0], asLogin[1]);
			try
			{
				FaultException ex = Assert.ThrowsAny<FaultException>(() => oApi.Login());
				Assert.Equal("Invalid user name or password.", ex.Message);
				Assert.True(LanraFenAPI.IsBadCredentialsException(ex));
				Assert.False(oApi.IsEntitledForCysaTroRealTime);
			}
			finally
			{
				oApi.AbortConnection();
			}
		}
	}

	[Fact]
	public void RealTimeScansNeedARealTimeEntitlement()
	{
		LanraFenAPI oApi = Connect("bob", "hunter2");
		try
		{
			oApi.Login();
			// bob holds the scan subscription delayed only: end-of-day scans, no real-time ones.
			Assert.False(oApi.IsEntitledForCysaTroRealTime);
			Assert.True(oApi.IsEntitledForCysaTroEOD);
			// None of this user's subscriptions are real time, so no real-time entitlement is
			// reported.
			Assert.False(oApi.IsEntitledForOmniDataRealTime);
		}
		finally
		{
			oApi.Disconnect();
		}
		oApi = Connect("alice", "secret");
		try
		{
			oApi.Login();
			Assert.True(oApi.IsEntitledForCysaTroRealTime);
			Assert.True(oApi.IsEntitledForOmniDataRealTime);
		}
		finally
		{
			oApi.Disconnect();
		}
	}

	[Fact]
	public void AServerRequiringANewerVersionForcesAnUpgrade()
	{
		string sVersion = Path.Combine(moServer.DataDir, "version.txt");
		// The file holds two versions, both above the one the client passes to Initialize, so
		// Connect throws ForcedUpgradeException naming both. The finally block deletes the file so
		// later tests connect normally.
		File.WriteAllText(sVersion, "1.2.0.0 1.2.0.0");
		LanraFenAPI oApi = new LanraFenAPI();
		try
		{
			oApi.Initialize("alice", "secret", "CysaTro", "1.1.65.0", 20);
			ForcedUpgradeException ex = Assert.Throws<ForcedUpgradeException>(() => oApi.Connect());
			Assert.Contains("1.1.65.0", ex.Message);
			Assert.Contains("1.2.0.0", ex.Message);
		}
		finally
		{
			File.Delete(sVersion);
			oApi.AbortConnection();
		}
	}

	[Fact]
	public void GetHistoryReturnsTheLastBarsOfTheSymbol()
	{
		LanraFenAPI oApi = Connect("alice", "secret");
		try
		{
			oApi.Login();
			List<NDSOHLCBar> aoBars = null;
			string sError = null;
			// Asks for the last 2 daily bars of AAA with no date range. They come back in
			// ascending date order: the middle bar, then the newest.
			Assert.True(oApi.GetHistory("AAA", (int)EldeLin.enuPeriodicity.enuPeriodDaily, 1, 2, DateTime.MinValue, DateTime.MinValue, false, ref aoBars, ref sError), sError);
			Assert.Equal(2, aoBars.Count);
			Assert.Equal(new DateTime(2024, 3, 4), aoBars[0].Date);
			Assert.Equal(10.5f, aoBars[0].Close);
			Assert.Equal(new DateTime(2024, 3, 5), aoBars[1].Date);
			Assert.Equal(11.2f, aoBars[1].High);
			Assert.Equal(1500f, aoBars[1].Volume);
		}
		finally
		{
			oApi.Disconnect();
		}
	}

	[Fact]
	public void FieldUpdatesArriveThroughTheCallback()
	{
		LanraFenAPI oApi = Connect("alice", "secret");
		try
		{
			oApi.Login();
			ManualResetEvent oChanged = new ManualResetEvent(false);
			List<SymbolDataFieldUpdates> aoUpdates = null;
			oApi.EventDataFieldsChanged += u => { aoUpdates = u; oChanged.Set(); };
			// Requests Last and Change for CCC. The values arrive through EventDataFieldsChanged,
			// while the End call only reports success.
			IAsyncResult ar = oApi.Server.BeginUpdateDataFields("CCC", new short[] { (short)enuFieldId.enuLast, (short)enuFieldId.enuChange }, null, null);
			Assert.True(oApi.Server.EndUpdateDataFields(ar).Succeeded);
			Assert.True(oChanged.WaitOne(5000));
			Assert.Equal("CCC", aoUpdates[0].Symbol);
			Assert.Equal((short)enuFieldId.enuLast, aoUpdates[0].FieldUpdates[0].Id);
			// CCC's last close 5.4 less the prior 5 gives the 0.4 change; both values are compared
			// to four decimals.
			Assert.Equal(5.4, (double)aoUpdates[0].FieldUpdates[0].Value, 4);
			Assert.Equal(0.4, (double)aoUpdates[0].FieldUpdates[1].Value, 4);
		}
		finally
		{
			oApi.Disconnect();
		}
	}
}
