/*
 * Drives RTManager over an in-test IOTRealTimeV2 that keeps the client given to Advise and answers
 * RequestData on a new thread. DownloadData must block until that thread's bars arrive and return
 * them as DateTime values. GetSessionInfo, HistoryOnlyMode and Connected are checked for this
 * feed. A recording subscriber checks that events arrive in order on the thread that built the
 * manager, also after Terminate and a second Initialize.
 */
using System;
using System.IO;
using System.Threading;
using EldeLin;
using Xunit;

/// <summary>
/// RTManager as 076 uses it (SetRTObject, DownloadData, GetSessionInfo) over a feed that answers a
/// history request from its own thread, as a vendor feed does.
/// </summary>
public class RTManagerTests
{
	public RTManagerTests()
	{
		// xUnit makes a new instance for each test, so error logging is set up again before every
		// test.
		modOTError.InitError(Path.GetTempPath(), "RTManagerTests.log");
	}

	/// <summary>A vendor feed: each RequestData is answered with two daily bars from the last day asked.</summary>
	private sealed class Feed : IOTRealTimeV2
	{
		/// <summary>
		/// RequestData's thread reads this only when it runs, so Advise must have stored the client
		/// before any request.
		/// </summary>
		private IOTRealTimeClient moClient;
		public string VendorName { get { return "Local"; } }
		public bool this[enuService nService] { get { return true; } }
		public void Initialize(string sHost, string sUser, string sPassword, short nTimeOut) { }
		public void Terminate() { }
		/// <summary>
		/// The fixed handle 7 is what the last test expects in the subscriber's Bars event.
		/// </summary>
		public int OpenSymbol(string sSymbol, string sCountry, string sExchange, enuSymbolType nSymbolType, bool bUsePrePostMarketData) { return 7; }
		public bool RequestData(int lSymbolHandle, DateTime dStart, DateTime dEnd, int nNumRecs, enuPeriodicity nPeriodicity, short nCompression, short nDownloadCompression, bool bPrePost)
		{
			// The bars are dated the day before dEnd and dEnd itself, as OLE dates, with closes 2
			// and 3. For dEnd 2026-12-11 that gives 2026-12-10 and 2026-12-11. The method returns
			// before the thread delivers them.
			new Thread(() => moClient.OnDataChange(lSymbolHandle, nPeriodicity, nCompression, 2,
				new[] { dEnd.Date.AddDays(-1).ToOADate(), dEnd.Date.ToOADate() }, new[] { 1f, 2f }, new[] { 3f, 4f }, new[] { 0.5f, 1.5f },
				new[] { 2f, 3f }, new[] { 100f, 200f }, new[] { 0f, 0f }, true, false)).Start();
			return true;
		}
		public int get_RequestFields(int lSymbolHandle) { return 0; }
		public void set_RequestFields(int lSymbolHandle, int nMask) { }
		public void CloseSymbol(int lSymbolHandle) { }
		public string VendorSymbol(string sOTSymbol, string sCountry, string sOTExchange, enuSymbolType nSymbolType) { return sOTSymbol; }
		public int Advise(ref IOTRealTimeClient oRTClient, int lAdvEventMask) { moClient = oRTClient; return 1; }
		public void Unadvise(int lCookie) { moClient = null; }
		public bool EnableFastNotify { get { return false; } }
		public bool IsDataDelayed(int lSymbolHandle) { return false; }
	}

	[Fact]
	public void DownloadDataWaitsForTheFeedsHistory()
	{
		RTManager oManager = new RTManager();
		oManager.SetRTObject(new Feed());
		int nHandle = oManager.OpenSymbol("IBM", "US", "NYSE", enuSymbolType.enuSymbolTypeStock, false);
		int nRecs = 0;
		DateTime[] adDate = null;
		float[] afOpen = null, afHigh = null, afLow = null, afClose = null, afVolume = null, afOpenInt = null;
		// DownloadData returns only after the feed thread's OnDataChange has filled the ref
		// arrays; the asserts follow with no wait.
		oManager.DownloadData(nHandle, new DateTime(2026, 12, 1), new DateTime(2026, 12, 11), 0, enuPeriodicity.enuPeriodDaily, 1, 1, false, 10,
			ref nRecs, ref adDate, ref afOpen, ref afHigh, ref afLow, ref afClose, ref afVolume, ref afOpenInt);
		Assert.Equal(2, nRecs);
		Assert.Equal(new[] { new DateTime(2026, 12, 10), new DateTime(2026, 12, 11) }, adDate);
		Assert.Equal(new[] { 2f, 3f }, afClose);
	}

	[Fact]
	public void SessionInfoIsOnlyGivenByTheOmniDataFeed()
	{
		RTManager oManager = new RTManager();
		oManager.SetRTObject(new Feed());
		string sAPI = "", sStream = "", sHistory = "", sComposite = "";
		oManager.GetSessionInfo(ref sAPI, ref sStream, ref sHistory, ref sComposite);
		Assert.Equal(new[] { "N/A", "N/A", "N/A", "N/A" }, new[] { sAPI, sStream, sHistory, sComposite });
		Assert.False(oManager.HistoryOnlyMode);
		Assert.True(oManager.Connected(enuService.enuServiceQuotes));
	}

	/// <summary>Records what reaches the subscriber, and on which thread.</summary>
	private sealed class Subscriber : IRTManagerEvents
	{
		public readonly System.Collections.Generic.List<string> Events = new System.Collections.Generic.List<string>();
		public int ThreadId;
		public void OnLogon(enuErrorCode nErrCode) { Events.Add("Logon " + nErrCode); }
		public void OnDisconnect(enuErrorCode nErrCode) { }
		public void OnConnect() { Events.Add("Connect"); ThreadId = Thread.CurrentThread.ManagedThreadId; }
		public void OnSymbolError(int lSymbolHandle, enuErrorCode nErrCode) { }
		public void OnStatusMessage(string sMessage) { Events.Add(sMessage); }
		public void OnUserMessage(string sMessage) { }
		public void OnError(enuErrorCode nErrCode, string sErrDesc, string sSource) { }
		public void OnTimeSinceLastUpdate(int nNumSeconds) { }
		public void OnDataChange(int lSymbolHandle, enuPeriodicity nPeriodicity, short nCompression, int nNumRecs, DateTime[] adDateTime, float[] afOpen, float[] afHigh, float[] afLow, float[] afClose, float[] afVolume, float[] afOpenInt, bool bEndOfData, bool bCorrection)
		{
			// Only the last bar is recorded. With nNumRecs 2 that is index 1, the 2026-12-11 bar
			// closing at 3.
			Events.Add(string.Format("Bars {0} {1:yyyy-MM-dd} {2}", lSymbolHandle, adDateTime[nNumRecs - 1], afClose[nNumRecs - 1]));
		}
		public void OnFieldChange(int lSymbolHandle, short nNumFields, enuField[] anFields, object[] avValues, bool bCorrection) { }
		public void OnMultiFieldChange(int lSymbolHandle, int nNumFieldChanges, t_RTFieldChange[] atFieldChanges) { }
		public void OnServerCorrection(string sCountry, string sExchange, enuSymbolType nSymbolType, string sSymbol, enuPeriodicity nPeriodicity, short nCompression) { }
	}

	[Fact]
	public void FeedEventsReachTheSubscriberOnTheThreadThatMadeTheManager()
	{
		RTManager oManager = new RTManager();
		Feed oFeed = new Feed();
		Subscriber oSubscriber = new Subscriber();
		oManager.SetRTObject(oFeed);
		oManager.EventsSubscribe(oSubscriber);
		oManager.Initialize("127.0.0.1", "user", "", 10);
		int nHandle = oManager.OpenSymbol("IBM", "US", "NYSE", enuSymbolType.enuSymbolTypeStock, false);
		// The feed answers from its own thread; the manager's timer hands the events to this thread.
		oManager.OnConnect();
		// These calls on the manager's own client methods act for the feed; only the bars come
		// from the feed thread.
		oManager.OnStatusMessage("Connected to 127.0.0.1");
		oManager.RequestData(nHandle, new DateTime(2026, 12, 1), new DateTime(2026, 12, 11), 0, enuPeriodicity.enuPeriodDaily, 1, 1, false);
		// Polls for up to ten seconds, pumping messages with DoEvents so the manager's timer can
		// run on this thread. A timeout does not fail here; the final Equal shows the shortfall.
		Action<int> oWaitFor = nEvents =>
		{
			DateTime dStop = DateTime.Now.AddSeconds(10);
			while (oSubscriber.Events.Count < nEvents && DateTime.Now < dStop)
			{
				System.Windows.Forms.Application.DoEvents();
				Thread.Sleep(10);
			}
		};
		// The three expected events are Connect, the status message and the bars.
		oWaitFor(3);
		// Stopped and started again, the manager hands on the feed's events as before.
		oManager.Terminate();
		oManager.Initialize("127.0.0.1", "user", "", 10);
		oManager.OnConnect();
		oWaitFor(4);
		oManager.DestroyObject();
		Assert.Equal(new[] { "Connect", "Connected to 127.0.0.1", "Bars 7 2026-12-11 3", "Connect" }, oSubscriber.Events);
		// ThreadId is written by the last Connect, so this covers delivery after the restart too.
		Assert.Equal(Thread.CurrentThread.ManagedThreadId, oSubscriber.ThreadId);
	}
}
