/*
 * Provides real-time quotes and trades plus historical bars to one client, using a streaming
 * server and a bar-data (history) server through the native NanexxStream and NanexxHistory client
 * APIs. Both APIs report through callbacks. Client symbols are mapped to shared server symbols,
 * and each server symbol is indexed both by its vendor symbol string and by the numeric id the
 * stream server assigns. Interest changes are queued by symbol id and sent by a 300 ms timer.
 * History requests sit in a sorted queue that a background thread dispatches, pages through and
 * times out. Network errors tear both servers down asynchronously and schedule a full reconnect
 * after a random 10 to 30 second delay; account and login errors set a non-recoverable flag that
 * blocks reconnecting.
 */
using System;
using System.Collections.Specialized;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Threading;
using Microsoft.Win32;
using EldeLin;
using OSUtility;
using System.Diagnostics;
using System.Reflection;
using System.Text;
using System.IO;

namespace OmniDataRT
{
	/// <summary>
	/// COM-visible real-time vendor object registered under a fixed ProgId and GUID. It implements
	/// IOTRealTimeV2, and all calls into the client go through the single IOTRealTimeClient stored
	/// by Advise.
	/// </summary>
	[ProgId("OTNaneXX.RTNanexx")]
	[GuidAttribute("7FE40C1D-27F3-4B73-8D3A-344D78F2A9CD")]
	public class RTNanexx : IOTRealTimeV2
	{
		/// <summary>
		/// Selects which server a message or error belongs to, so SetLastError, GetLastError and
		/// AdminSubmessageToRTErrorCode can keep and report separate error slots and error codes
		/// for stream and history.
		/// </summary>
		private enum enuServerType
		{
			enuStream = 1,
			enuHistory = 2,
		}

		/// <summary>
		/// Uses the supplied trade period manager, which CommonConstruct needs for the time zones.
		/// If construction throws, the error is only logged and the object is returned with
		/// whatever fields were set before the failure.
		/// </summary>
		public RTNanexx(ITradePeriodMgr oTradePeriodMgr)
		{
			try
			{
				moTradePeriodMgr = oTradePeriodMgr;
				CommonConstruct();
			}
			catch (Exception e)
			{
				modOTError.LogError(e, e.GetHashCode(), e.Message, e.StackTrace, true);
			}
		}

		/// <summary>
		/// Same as the other constructor, but takes the trade period manager from the global
		/// modUtilityMain.goTradePeriodMgr.
		/// </summary>
		public RTNanexx()
		{
			try
			{
				moTradePeriodMgr = modUtilityMain.goTradePeriodMgr;
				CommonConstruct();
			}
			catch (Exception e)
			{
				modOTError.LogError(e, e.GetHashCode(), e.Message, e.StackTrace, true);
			}
		}

		/// <summary>
		/// Builds the state shared by every later call: INI and API paths, the symbol and request
		/// tables with their locks, the interest events and the default filter flags. mbTerminated
		/// starts true, so the Terminate call at the start of Initialize returns at once on first
		/// use. moTradePeriodMgr must already be set, because the time zones are read from it at
		/// the end.
		/// </summary>
		private void CommonConstruct()
		{
			msWebIniFile = modAppUtils.UserAppPath + "\\Database\\MSWeb.INI";
			msAPIPath = GetAPIPath();
			msPrivateIniFile = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + "\\NANEXX.INI";
			mlistDataRequests = new SortedDictionary<int, DataRequest>();
			mlistDataRequestsLock = new CNSLock("", "DataRequestsLock", 10000);
			mlistSymbolsByHandle = new Dictionary<int, Symbol>(300);
			mlistHandlesBySymbolKey = new Dictionary<string, int>(300);
			mlistServerSymbolsByServerSymbol = new Dictionary<string, ServerSymbol>(300);
			mlistServerSymbolsByServerId = new Dictionary<int, ServerSymbol>(300);
			mlistSymbolsLock = new CNSLock("", "SymbolsLock", 10000);
			mLockStreamCallback = new CNSLock("", "StreamCallbackLock", 10000);
			mLockHistoryCallback = new CNSLock("", "HistoryCallbackLock", 10000);
			mLockReconnect = new CNSLock("", "ReconnectLock", 10000);
			mLockTerminate = new CNSLock("", "TerminateLock", 10000);
			mLockHistoryConnect = new CNSLock("", "HistoryConnectLock", 10000);
			mLockStreamConnect = new CNSLock("", "StreamConnectLock", 10000);
			mLockClient = new CNSLock("", "ClientLock", 10000);
			meventStreamDisconnected = new ManualResetEvent(false);
			meventHistoryDisconnected = new ManualResetEvent(false);
			meventInterestSet = new ManualResetEvent(false);
			meventInterestDeleted = new ManualResetEvent(false);
			mbFilterAfterEndDate = false;
			mbFilterBeforeStartDate = true;
			// Seed for the server date, taken from the local clock and cut to whole seconds. Trade
			// and quote times use only its Date part until NEXX_BD_MINUTETICK messages from the
			// history server replace it.
			mdServerDate = new DateTime(DateTime.Now.Year, DateTime.Now.Month, DateTime.Now.Day, DateTime.Now.Hour,
				DateTime.Now.Minute, DateTime.Now.Second);
			mdLastMinuteTickReceived = DateTime.MinValue;
			mbInitializing = false;
			mbTerminating = false;
			mbTerminated = true;
			m_dataRequestTimeout = 60;
			// The server time zone is fixed to Eastern and the local one to the system zone;
			// DateTimeToLocal, QueueDataRequest and the midnight checks convert between these two.
			moServerTimeZone = moTradePeriodMgr.TimeZoneMgr[enuNSTimeZone.enuTZEastern];
			moLocalTimeZone = moTradePeriodMgr.TimeZoneMgr[enuNSTimeZone.enuTZSystem];
		}

		public bool HistoryOnlyMode
		{
			get { return mbHistoryOnlyMode; }
			set { mbHistoryOnlyMode = value; }
		}

		public bool UseTradeSessions
		{
			get { return mbUseTradeSessions; }
			set { mbUseTradeSessions = value; }
		}

		public bool UseNumBarsRequested
		{
			get { return mbUseNumBarsRequested; }
			set { mbUseNumBarsRequested = value; }
		}

		public bool FilterBeforeStartDate
		{
			get { return mbFilterBeforeStartDate; }
			set { mbFilterBeforeStartDate = value; }
		}

		public bool FilterAfterEndDate
		{
			get { return mbFilterAfterEndDate; }
			set { mbFilterAfterEndDate = value; }
		}

		public bool UseRequestEndDate
		{
			get { return mbUseRequestEndDate; }
			set { mbUseRequestEndDate = value; }
		}

		/// <summary>
		/// The setter takes seconds and stores milliseconds, but the getter returns the stored
		/// milliseconds. Setting 20 therefore makes the getter return 20000, which is the value
		/// SetServerInterest and KillServerInterest pass to WaitAny.
		/// </summary>
		public int SetInterestTimeout
		{
			get { return mnSetInterestTimeout; }
			set { mnSetInterestTimeout = value * 1000; }
		}

		public StringDictionary Settings
		{
			get { return mSettings; }
			set { mSettings = value; }
		}

		/// <summary>
		/// Counts every entry still in the queue, including completed or canceled requests that
		/// RequestDataThread has not yet removed.
		/// </summary>
		public int NumDataRequestsPending
		{
			get
			{
				mlistDataRequestsLock.AcquireReaderLock();
				try
				{
					return mlistDataRequests.Count;
				}
				finally
				{
					mlistDataRequestsLock.ReleaseReaderLock();
				}
			}
		}

		public bool EnableFastNotify
		{
			get { return true; }
		}

		public bool InternalUse
		{
			get { return mbInternalUse; }
			set { mbInternalUse = value; }
		}

		public string VendorName
		{
			get { return "OmniData"; }
		}

		/// <summary>
		/// Only one client is kept; a second Advise replaces the first. The returned cookie is
		/// always 1, and Unadvise ignores it.
		/// </summary>
		public int Advise(ref IOTRealTimeClient oClient, int lAdvEventMask)
		{
			try
			{
				mLockClient.AcquireWriterLock();
				try
				{
					moClient = oClient;
				}
				finally
				{
					mLockClient.ReleaseWriterLock();
				}
				return 1;
			}
			catch (Exception e)
			{
				modOTError.LogError(e, e.GetHashCode(), e.Message, e.StackTrace, true);
				return 0;
			}
		}

		/// <summary>
		/// Clears the client, so every On* notification helper and publish call after this sees a
		/// null client.
		/// </summary>
		public void Unadvise(int lCookie)
		{
			try
			{
				mLockClient.AcquireWriterLock();
				try
				{
					moClient = null;
				}
				finally
				{
					mLockClient.ReleaseWriterLock();
				}
			}
			catch (Exception e)
			{
				modOTError.LogError(e, e.GetHashCode(), e.Message, e.StackTrace, true);
			}
		}

		/// <summary>
		/// The service argument is ignored; every service reports the combined Connected flag,
		/// which is set only after both servers have signalled ready.
		/// </summary>
		public bool this[enuService nService]
		{
			get
			{
			try
			{
				return Connected;
			}
			catch (Exception e)
			{
				modOTError.LogError(e, e.GetHashCode(), e.Message, e.StackTrace, true);
				return false;
			}
			}
		}

		/// <summary>
		/// Terminate runs first, so calling Initialize again tears down any running session before
		/// the new credentials are stored. The connect itself is asynchronous: this method returns
		/// while the connect threads are still working, and success arrives later through OnLogon
		/// and OnConnect.
		/// </summary>
		public void Initialize(string sHost, string sUser, string sPassword, short nTimeOut)
		{
			try
			{
				modUtilityMain.goRTTracing.TraceInfo("Starting OmniData RealTime initialization...");
				Terminate();
				msUser = sUser;
				msPassword = sPassword;
				mnTimeout = nTimeOut;
				modUtilityMain.goRTTracing.TraceInfo("Initializing OmniData RealTime vendor translation...");
				moVendorUtils = new OSVendorUtils.CVendorsUtils();
				moVendorUtils.InitDatabase(modAppUtils.UserAppPath + "\\Dlls\\Vendors.otd");
				// A previous account or login failure would otherwise keep Reconnect and
				// HandleNetworkError from ever trying again.
				NonRecoverableError = false;
				InitializeInternal(false, false);
				modUtilityMain.goRTTracing.TraceInfo("Initialize OmniData RealTime process started.");
			}
			catch (Exception e)
			{
				modOTError.LogError(e, e.GetHashCode(), e.Message, e.StackTrace, true);
			}
		}

		/// <summary>
		/// Starts one session. The order is: reset the state flags, create the interest queue and
		/// its timer, start the request worker thread, then connect the servers. bSynchronous is
		/// true only when called from Reconnect, which must know whether Connected became true
		/// before it returns.
		/// </summary>
		private void InitializeInternal(bool bSynchronous, bool bReconnect)
		{
			// A new terminate event is created for each session because TerminateInternal closes
			// the old one and sets the field to null.
			meventTerminate = new ManualResetEvent(false);
			Terminated = false;
			Terminating = false;
			Initializing = true;
			HistoryServerConnected = false;
			HistoryServerConnectFailed = false;
			StreamServerConnected = false;
			StreamServerConnectFailed = false;
			moSetInterestSymbolsBySymbolId = new Dictionary<string, SymbolSetInterest>();
			moSetDelInterestLock = new CNSLock("", "SetDelInterestLock", 10000);
			// First tick after 1 s, then every 300 ms; SetDelInterestTimer does nothing while
			// Terminated or Terminating is set.
			moSetDelInterestTimer = new Timer(new TimerCallback(SetDelInterestTimer), null, 1000, 300);
			if (modUtilityMain.goRTTracing.TraceEnabled())
			{
				moTracingTimer = new Timer(new TimerCallback(TracingTimer), null, 1000, 5000);
			}
			// The worker loops until Terminating is set; TerminateInternal joins it for at most 5
			// s and aborts it after that.
			moDataRequestsThread = new Thread(new ThreadStart(RequestDataThread));
			moDataRequestsThread.Start();
			string sStatus = string.Format("{0} to the data servers...", bReconnect ? "Reconnecting" : "Connecting");
			modUtilityMain.goRTTracing.TraceInfo(sStatus);
			OnStatusMessage(sStatus);
			modUtilityMain.goRTTracing.TraceInfo("Downloading server settings...");
			// In synchronous mode the stream server is connected first on this thread. The history
			// server is connected only if the stream connected, or if delayed mode makes the
			// session history-only.
			if (bSynchronous)
			{
				modUtilityMain.goRTTracing.TraceInfo("Initializing OmniData RealTime synchronous mode...");
				// In delayed mode the stream server is marked connected without connecting, so the
				// history server's READY message alone is enough to raise Connected.
				StreamServerConnected = modUtilityMain.goGlobals.OmniDataDelayedMode;
				HistoryOnlyMode = modUtilityMain.goGlobals.OmniDataDelayedMode;
				if (!HistoryOnlyMode)
				{
					ConnectStreamThread(null);
				}
				if (HistoryOnlyMode || StreamServerConnected)
				{
					ConnectHistoryThread(null);
				}
			}
			else
			{
				modUtilityMain.goRTTracing.TraceInfo("Initializing OmniData RealTime asynchronous mode...");
				// While this flag is true, HandleNetworkError only logs and records errors and
				// does not start a reconnect; HandleConnect clears it once both servers are ready.
				mbFirstInitialize = true;
				StreamServerConnected = modUtilityMain.goGlobals.OmniDataDelayedMode;
				HistoryOnlyMode = modUtilityMain.goGlobals.OmniDataDelayedMode;
				// Both connects run on thread-pool threads, so this method returns before either
				// server has answered.
				if (!HistoryOnlyMode) ThreadPool.QueueUserWorkItem(new WaitCallback(ConnectStreamThread)); else StreamServerConnected = true;
				ThreadPool.QueueUserWorkItem(new WaitCallback(ConnectHistoryThread));
			}
			Initializing = false;
		}

		/// <summary>
		/// Full shutdown for callers outside the class. Beyond TerminateInternal, it stops any
		/// pending reconnect timer and releases the vendor symbol database, which Initialize
		/// creates again.
		/// </summary>
		public void Terminate()
		{
			try
			{
				TerminateInternal();
				if (moReconnectTimer != null)
				{
					RTUtils.DisposeTimer("ReconnectTimer", moReconnectTimer, 5000);
					moReconnectTimer = null;
				}
				if (moVendorUtils != null)
				{
					moVendorUtils.Dispose();
					moVendorUtils = null;
				}
			}
			catch (Exception e)
			{
				modOTError.LogError(e, e.GetHashCode(), e.Message, e.StackTrace, true);
			}
		}

		/// <summary>
		/// Defers TerminateInternal to a one-shot timer thread. The stream and history callbacks
		/// and HandleNetworkError call this, so they return before the servers are stopped. Any
		/// earlier pending terminate timer is disposed first, so only one is ever queued.
		/// </summary>
		public void TerminateAsynch()
		{
			try
			{
				mLockTerminate.AcquireWriterLock();
				try
				{
					if (moTerminateTimer != null)
					{
						RTUtils.DisposeTimer("TerminateTimer", moTerminateTimer, 5000);
						moTerminateTimer = null;
					}
					// Due once after 250 ms with no period.
					moTerminateTimer = new Timer(new TimerCallback(TerminateTimer), null, 250, System.Threading.Timeout.Infinite);
				}
				finally
				{
					mLockTerminate.ReleaseWriterLock();
				}
			}
			catch (Exception e)
			{
				modOTError.LogError(e, e.GetHashCode(), e.Message, e.StackTrace, true);
			}
		}

		/// <summary>
		/// Stops the session in order. The terminate event is set first so waiting interest calls
		/// wake up. Then the stream server is stopped, the interest timer disposed, the history
		/// server stopped with its queue cleared, and the worker thread joined. Returns false if a
		/// termination already ran or is in progress.
		/// </summary>
		private bool TerminateInternal()
		{
			if (Terminated || Terminating)
			{
				return false;
			}
			Terminating = true;
			if (meventTerminate != null)
			{
				// Wakes any SetServerInterest or KillServerInterest call blocked in WaitAny on
				// index 0 of its wait list.
				meventTerminate.Set();
			}
			StopStreamServer();
			RTUtils.DisposeTimer("SetDelInterestTimer", moSetDelInterestTimer, 10000);
			StopHistoryServer(true);
			// The worker checks Terminating every 10 ms, so it normally exits well inside the 5 s
			// join.
			if (!moDataRequestsThread.Join(5000))
			{
				RTUtils.Log("Terminate: data requests thread aborted.");
				moDataRequestsThread.Abort();
			}
			if (modUtilityMain.goRTTracing.TraceEnabled())
			{
				if (moTracingTimer != null)
				{
					RTUtils.DisposeTimer("TracingTimer", moTracingTimer, 5000);
					moTracingTimer = null;
				}
			}
			if (meventTerminate != null)
			{
				meventTerminate.Close();
				meventTerminate = null;
			}
			// Connected is cleared here without calling OnDisconnect; HandleNetworkError sends
			// that notification when a network error causes the shutdown.
			Connected = false;
			Terminated = true;
			return true;
		}

		/// <summary>
		/// Returns the client handle for a symbol and creates it if needed. Opening the same key
		/// again returns the existing handle instead of creating a duplicate. Returns 0 on any
		/// exception.
		/// </summary>
		public int OpenSymbol(string sSymbol, string sCountry, string sExchange, enuSymbolType nSymbolType, bool bUsePrePostMarketData)
		{
			try
			{
				Symbol symbol = null;
				Symbol symbolForRequests = null;
				string sVendorSymbol_Nanexx;
				string sVendorSymbol_OmniData;
				string sKey;
				string sTradingMonths = "";
				string sContractExpirationRule = "";
				string sContractRolloverRule = "";
				string sContractFirstNoticeRule = "";

				modUtilityMain.goRTTracing.TraceVerbose("{0}: OpenSymbol called.", sSymbol);
				// The key combines symbol, country, exchange and type, so the same ticker on
				// another exchange gets a separate handle.
				sKey = Symbol.MakeKey(sSymbol, sCountry, sExchange, nSymbolType);
				mlistSymbolsLock.AcquireWriterLock();
				try
				{
					// The symbols writer lock is already held, so SymbolExists is called with
					// bSync false to avoid locking again.
					if (SymbolExists(sKey, false, ref symbol))
					{
						return symbol.ClientId;
					}
					// A continuous contract does not receive stream data itself; the current
					// future contract it subscribes to is the symbol whose interest is set.
					if (modFuturesUtils.IsContinuousContract(sSymbol))
					{
						RTUtils.GetCommodityInfo(modFuturesUtils.GetContinuousContractBase(sSymbol), ref sTradingMonths, 
							ref sContractExpirationRule, ref sContractRolloverRule, ref sContractFirstNoticeRule);
						symbol = GetContinuousContractSymbol(sSymbol, sCountry, sExchange, sKey, sTradingMonths,
							sContractExpirationRule, sContractRolloverRule, sContractFirstNoticeRule, out symbolForRequests);
					}
					else
					{
						sVendorSymbol_Nanexx = moVendorUtils.VendorSymbol(NANEXX_ID, NANEXX_NAME, sSymbol,
							sCountry, sExchange, nSymbolType);
						sVendorSymbol_OmniData = moVendorUtils.VendorSymbol(OMNIDATA_VENDOR_ID, OMNIDATA_VENDOR_NAME, sSymbol,
							sCountry, sExchange, nSymbolType);
						// Handles are allocated from one counter shared with the future-contract
						// symbols created in GetContinuousContractSymbol and QueueDataRequest, and
						// only while the symbols writer lock is held here.
						mnLastSymbolHandle++;
						symbol = new Symbol(mnLastSymbolHandle, sKey, sSymbol, sVendorSymbol_Nanexx, sVendorSymbol_OmniData,
							sCountry, sExchange, nSymbolType);
						symbolForRequests = symbol;
					}
					// Called with bSync false because the writer lock taken above is still held.
					AddSymbol(symbol, false);
				}
				finally
				{
					mlistSymbolsLock.ReleaseWriterLock();
				}
				// Interest is queued after the symbols lock is released. For a continuous contract
				// with no current future contract, symbolForRequests is null and no interest is
				// queued.
				if (symbolForRequests != null)
					AddInterest(symbolForRequests);
				return symbol.ClientId;
			}
			catch (Exception e)
			{
				modOTError.LogError(e, e.GetHashCode(), e.Message, e.StackTrace, true);
				return 0;
			}
		}

		/// <summary>
		/// Like OpenSymbol for continuous contracts, except the caller supplies the trading months
		/// and rules instead of having RTUtils.GetCommodityInfo look them up. A symbol that is not
		/// a continuous contract makes it throw, which the catch turns into a return of 0.
		/// </summary>
		public int OpenContinuousContractSymbol(string sSymbol, string sCountry, string sExchange,
			string sTradingMonths, string sContractExpirationRule, string sContractRolloverRule, string sFirstNoticeRule)
		{
			try
			{
				Symbol symbol = null;
				Symbol symbolForRequests = null;
				string sKey;

				if (!modFuturesUtils.IsContinuousContract(sSymbol))
				{
					throw new System.ApplicationException("This method should only be called for continuous contracts.");
				}
				mlistSymbolsLock.AcquireWriterLock();
				try
				{
					sKey = Symbol.MakeKey(sSymbol, sCountry, sExchange, enuSymbolType.enuSymbolTypeFuture);
					if (SymbolExists(sKey, false, ref symbol))
					{
						return symbol.ClientId;
					}
					symbol = GetContinuousContractSymbol(sSymbol, sCountry, sExchange, sKey, sTradingMonths,
						sContractExpirationRule, sContractRolloverRule, sFirstNoticeRule, out symbolForRequests);
					AddSymbol(symbol, false);
				}
				finally
				{
					mlistSymbolsLock.ReleaseWriterLock();
				}
				if (symbolForRequests != null)
					AddInterest(symbolForRequests);
				return symbol.ClientId;
			}
			catch (Exception e)
			{
				modOTError.LogError(e, e.GetHashCode(), e.Message, e.StackTrace, true);
				return 0;
			}
		}

		/// <summary>
		/// Looks a key up in the key-to-handle map and then in the handle-to-symbol map. bSync says
		/// whether to take the reader lock here; callers that already hold the writer lock pass
		/// false.
		/// </summary>
		private bool SymbolExists(string sKey, bool bSync, ref Symbol symbol)
		{
			int nHandle = 0;

			if (bSync) mlistSymbolsLock.AcquireReaderLock();
			try
			{
				if (!mlistHandlesBySymbolKey.TryGetValue(sKey, out nHandle))
				{
					return false;
				}
				symbol = mlistSymbolsByHandle[nHandle];
				return true;
			}
			finally
			{
				if (bSync) mlistSymbolsLock.ReleaseReaderLock();
			}
		}

		/// <summary>
		/// Creates the continuous contract symbol, then finds the future contract that is current
		/// today among the contracts from one year back to one year ahead. That future is reused if
		/// already open, or created and registered if not. The continuous contract is added as a
		/// subscriber of the future, so it receives that future's data. futureContract is left null
		/// when no contract list or current contract is found.
		/// </summary>
		private Symbol GetContinuousContractSymbol(string sSymbol, string sCountry, string sExchange, string sKey, 
			string sTradingMonths, string sContractExpirationRule, string sContractRolloverRule, 
			string sContractFirstNoticeRule, out Symbol futureContract)
		{
			string sVendorSymbol_Nanexx;
			string sContractBase = modFuturesUtils.GetContinuousContractBase(sSymbol);
			string sFutureContractKey;
			ContinuousContract continuousContract;
			EldeLin.INSTradePeriodPC tpReference;
			List<FutureContractInfo> listContracts = null;

			futureContract = null;
			// The continuous contract's vendor symbol is "/" followed by the client symbol; it is
			// not looked up through the vendor database.
			sVendorSymbol_Nanexx = "/" + sSymbol;
			mnLastSymbolHandle++;
			continuousContract = new ContinuousContract(mnLastSymbolHandle, sKey, sSymbol, sVendorSymbol_Nanexx,
				sCountry, sExchange, enuSymbolType.enuSymbolTypeFuture, sTradingMonths,
				sContractExpirationRule, sContractRolloverRule, sContractFirstNoticeRule);
			tpReference = moTradePeriodMgr.GetReference(sSymbol, sCountry, sExchange,
				enuPeriodicity.enuPeriodDaily, 1, enuNSTimeZone.enuTZSystem, null);
			//Build contract list starting one year before now, and ending one year ahead.
			listContracts = RTUtils.GetNecessaryContracts(sContractBase, sTradingMonths,
				sContractExpirationRule, sContractRolloverRule, sContractFirstNoticeRule, tpReference,
				DateTime.Now.Date.AddDays(-365), DateTime.Now.AddDays(365));
			// The continuous contract is still returned and registered by the caller, but with no
			// future behind it, so no interest is queued for it.
			if (listContracts == null || listContracts.Count == 0)
			{
				RTUtils.Log("{0}: No future contracts for continuous contract.", sSymbol);
				return continuousContract;
			}
			//Find the current contract.
			FutureContractInfo currentContract = RTUtils.GetContractForDate(listContracts, DateTime.Now);
			if (currentContract == null)
			{
				RTUtils.Log("{0}: No current future contract found.", sSymbol);
				return continuousContract;
			}
			sFutureContractKey = Symbol.MakeKey(currentContract.Symbol, sCountry, sExchange, enuSymbolType.enuSymbolTypeFuture);
			// An already open future gets one more subscriber instead of a second symbol with the
			// same key, which AddSymbol's dictionary Add would reject.
			if (SymbolExists(sFutureContractKey, false, ref futureContract))
			{
				futureContract.AddSubscriber(continuousContract.ClientId, continuousContract);
			}
			else
			{
				sVendorSymbol_Nanexx = moVendorUtils.VendorSymbol(NANEXX_ID, NANEXX_NAME, currentContract.Symbol,
					sCountry, sExchange, enuSymbolType.enuSymbolTypeFuture);
				mnLastSymbolHandle++;
				// The new future is registered here while the caller's writer lock is still held.
				// The caller then registers the continuous contract itself.
				futureContract = new FutureContract(mnLastSymbolHandle, sFutureContractKey,
					currentContract.Symbol, sVendorSymbol_Nanexx, sCountry,
					sExchange, enuSymbolType.enuSymbolTypeFuture, sContractBase, currentContract.ExpirationDate);
				futureContract.AddSubscriber(continuousContract.ClientId, continuousContract);
				AddSymbol(futureContract, false);
			}
			return continuousContract;
		}

		/// <summary>
		/// Registers a symbol in the handle and key maps and attaches it to the server symbol for
		/// its vendor symbol id. Several client symbols with the same vendor id share one
		/// ServerSymbol. Dictionary.Add throws on a duplicate handle or key, so callers check
		/// SymbolExists first.
		/// </summary>
		private void AddSymbol(Symbol symbol, bool bSync)
		{
			if (bSync) mlistSymbolsLock.AcquireWriterLock();
			try
			{
				ServerSymbol sserver;
				if (UseTradeSessions)
				{
					if (moTradePeriodMgr != null)
					{
						INSTradePeriodPC tp = moTradePeriodMgr.GetReference(symbol.SymbolId, symbol.Country, symbol.Exchange,
							enuPeriodicity.enuPeriodDaily, 1, enuNSTimeZone.enuTZEastern, null);
						// Skip the last two sessions (overnight and 24 hour sessions).
						short nSession = (short)Math.Max(0, tp.NumSessions - 2);
						// With UseTradeSessions on, the session index skips the last two sessions.
						// For example, a reference with 4 sessions uses session 2, and one with 1
						// session uses session 0 because of Math.Max.
						DateTime sessionOpen = tp[DateTime.Now, nSession];
						DateTime sessionClose = tp.get_SessionClose(DateTime.Now, nSession);
						// Session times are stored only when open and close fall on the same
						// weekday, so a session that crosses midnight leaves the symbol's defaults
						// unchanged. RequestNanexxData later uses these times as the minute
						// request's start and stop hours.
						if (sessionOpen.DayOfWeek == sessionClose.DayOfWeek)
						{
							symbol.SessionOpen = sessionOpen.TimeOfDay;
							symbol.SessionClose = sessionClose.TimeOfDay;
						}
					}
				}
				mlistSymbolsByHandle.Add(symbol.ClientId, symbol);
				mlistHandlesBySymbolKey.Add(symbol.Key, symbol.ClientId);
				// The ServerSymbol is created on first use of a vendor symbol id. CloseSymbol
				// removes it again when its last client symbol goes.
				if (!mlistServerSymbolsByServerSymbol.TryGetValue(symbol.VendorSymbolId, out sserver))
				{
					sserver = new ServerSymbol(symbol.VendorSymbolId);
					mlistServerSymbolsByServerSymbol.Add(symbol.VendorSymbolId, sserver);
				}
				sserver.AddClientSymbol(symbol);
			}
			finally
			{
				if (bSync) mlistSymbolsLock.ReleaseWriterLock();
			}
		}

		/// <summary>
		/// Chooses the interest byte from the symbol type and the ForceBidAsk stream setting and
		/// queues it for the interest timer. In history-only mode nothing is sent; the symbol is
		/// marked as having finished its daily stats, so its history requests can start at once.
		/// </summary>
		private void AddInterest(Symbol symbol)
		{
			if (HistoryOnlyMode)
			{
				symbol.StatsPending = false;
				symbol.StatsCompleted = true;
			}
			else
			{
				byte byInterest;

				if (symbol.Type == enuSymbolType.enuSymbolTypeIndex)
				{
					byInterest = 7;
				}
				else if (mStreamSettings.ForceBidAsk)
				{
					byInterest = 5;
					if (symbol.Type == enuSymbolType.enuSymbolTypeFuture)
					{
						byInterest = 2;
					}
				}
				else
				{
					byInterest = 1;
				}
				// The interest is not sent here; SetDelInterestTimer sends it on a later tick.
				QueueSetInterest(symbol, byInterest);
			}
		}

		/// <summary>
		/// Cancels the symbol's pending history requests, then removes it from the maps. When it
		/// was the last client of its server symbol, an interest of 0 is queued so the timer kills
		/// the server interest. An unknown handle is only traced.
		/// </summary>
		public void CloseSymbol(int symbolHandle)
		{
			try
			{
				Symbol symbol;
				ServerSymbol sserver;
				bool bKillInterest = false;

				// Requests are only marked canceled here; RequestDataThread removes them on its
				// next pass.
				CancelDataRequests(symbolHandle);
				mlistSymbolsLock.AcquireWriterLock();
				try
				{
					if (!mlistSymbolsByHandle.TryGetValue(symbolHandle, out symbol))
					{
						modUtilityMain.goRTTracing.TraceVerbose("CloseSymbol called for handle {0} but client symbol not found.", 
							symbolHandle);
						return;
					}
					modUtilityMain.goRTTracing.TraceVerbose("{0}: CloseSymbol called.", 
						symbol.SymbolId);
					mlistSymbolsByHandle.Remove(symbolHandle);
					mlistHandlesBySymbolKey.Remove(symbol.Key);
					if (mlistServerSymbolsByServerSymbol.TryGetValue(symbol.VendorSymbolId, out sserver))
					{
						sserver.RemoveClientSymbol(symbol);
						// Server interest is shared by every client symbol with the same vendor
						// id, so it is dropped only when none remain.
						if (sserver.ClientSymbolsCount == 0)
						{
							mlistServerSymbolsByServerSymbol.Remove(symbol.VendorSymbolId);
							bKillInterest = true;
						}
					}
				}
				finally
				{
					mlistSymbolsLock.ReleaseWriterLock();
				}
				// Queued after the lock is released, using the closed client symbol, whose
				// SymbolId keys the interest queue.
				if (bKillInterest && !HistoryOnlyMode)
				{
					QueueSetInterest(symbol, 0);
				}
			}
			catch (Exception e)
			{
				modOTError.LogError(e, e.GetHashCode(), e.Message, e.StackTrace, true);
			}
		}

		/// <summary>
		/// Returns the last mask stored by set_RequestFields, or 0 when the handle is unknown.
		/// </summary>
		public int get_RequestFields(int nSymbolHandle)
		{
			try
			{
				Symbol symbol;

				symbol = GetSymbolObject(nSymbolHandle);
				if (symbol == null)
				{
					return 0;
				}
				return symbol.RequestFieldsMask;
			}
			catch (Exception e)
			{
				modOTError.LogError(e, e.GetHashCode(), e.Message, e.StackTrace, true);
				return 0;
			}
		}

		public bool IsDataDelayed(int nSymbolHandle)
		{
			try
			{
				return false;
			}
			catch (Exception e)
			{
				modOTError.LogError(e, e.GetHashCode(), e.Message, e.StackTrace, true);
				return false;
			}
		}

		/// <summary>
		/// Turns the client's field mask into an interest byte and queues it only when it differs
		/// from the current interest and is higher, unless ResetBidAsk allows lowering it.
		/// Continuous contracts are skipped because their data comes from the subscribed future.
		/// </summary>
		public void set_RequestFields(int nSymbolHandle, int nRequestFieldsMask)
		{
			try
			{
				if (HistoryOnlyMode) return;
				Symbol symbol;
				byte byRequestedInterest;

				symbol = GetSymbolObject(nSymbolHandle);
				if (symbol == null)
				{
					return;
				}
				if (symbol.GetType() != typeof(ContinuousContract))
				{
					symbol.RequestFieldsMask = nRequestFieldsMask;
					// The interest is built bit by bit. Any trade field sets 1, and an index adds
					// 4 and 2. Any quote field, or ForceBidAsk, sets 4, and a future or index adds
					// 2. So a stock asking for trade and quote fields gets 5, and a future asking
					// only for quotes gets 6.
					byRequestedInterest = 0;
					if ((nRequestFieldsMask & TRADE_FIELDS_MASK) != 0)
					{
						byRequestedInterest |= 1;
						if (symbol.Type == enuSymbolType.enuSymbolTypeIndex)
						{
							byRequestedInterest = (byte)(byRequestedInterest | 4 | 2);
						}
					}
					if ((nRequestFieldsMask & QUOTE_FIELDS_MASK) != 0 || mStreamSettings.ForceBidAsk)
					{
						byRequestedInterest |= 4;
						if (symbol.Type == enuSymbolType.enuSymbolTypeFuture || symbol.Type == enuSymbolType.enuSymbolTypeIndex)
						{
							byRequestedInterest |= 2;
						}
					}
					// With CurrentInterest 5, a request for 1 is not sent unless ResetBidAsk is
					// set. A request for 7 is sent because it is higher.
					if (byRequestedInterest != symbol.CurrentInterest && 
						(byRequestedInterest > symbol.CurrentInterest || mStreamSettings.ResetBidAsk))
					{
						QueueSetInterest(symbol, byRequestedInterest);
					}
					else
					{
						modUtilityMain.goRTTracing.TraceInfo("{0}: interest not changed at the server side, same or higher already.", 
							symbol.SymbolId);
					}
				}
				//else - the continuous contract receives the data as a subscriber of the underlying future contract.
			}
			catch (Exception e)
			{
				modOTError.LogError(e, e.GetHashCode(), e.Message, e.StackTrace, true);
			}
		}

		/// <summary>
		/// Uses the object-wide UseNumBarsRequested and UseRequestEndDate settings. Returns true
		/// when the request was queued, not when data arrived.
		/// </summary>
		public bool RequestData(int nSymbolHandle, DateTime dStartDate, DateTime dEndDate, int nNumRecs, 
			enuPeriodicity nPeriodicity, short nCompression, short nDownloadCompression, bool bDownloadPrePostMarketData)
		{
			try
			{
				return QueueDataRequest(nSymbolHandle, dStartDate, dEndDate, nNumRecs, nPeriodicity, 
					nCompression, nDownloadCompression, bDownloadPrePostMarketData, false,
					mbUseNumBarsRequested, mbUseRequestEndDate);
			}
			catch (Exception e)
			{
				modOTError.LogError(e, e.GetHashCode(), e.Message, e.StackTrace, true);
				return false;
			}
		}

		/// <summary>
		/// Derives the two flags from the arguments instead: a positive nNumRecs means the bar
		/// count is used, and any end date other than DateTime.MinValue means the end date is used.
		/// </summary>
		public bool RequestDataEx(int nSymbolHandle, DateTime dStartDate, DateTime dEndDate, int nNumRecs, 
			enuPeriodicity nPeriodicity, short nCompression, short nDownloadCompression, 
			bool bDownloadPrePostMarketData)
		{
			try
			{
				return QueueDataRequest(nSymbolHandle, dStartDate, dEndDate, nNumRecs, nPeriodicity, 
					nCompression, nDownloadCompression, bDownloadPrePostMarketData, 
					false, (nNumRecs > 0), dEndDate != DateTime.MinValue);
			}
			catch (Exception e)
			{
				modOTError.LogError(e, e.GetHashCode(), e.Message, e.StackTrace, true);
				return false;
			}
		}

		/// <summary>
		/// The version strings come from the native GetVersions calls made when each server
		/// started; the server names are the entries that connected last. Before any connect, the
		/// field defaults of "N/A" are returned.
		/// </summary>
		public void GetSessionInfo(ref string sAPIVersion, ref string sStreamingServer,
			ref string sHistoryServer, ref string sCompositeServer)
		{
			try
			{
				sAPIVersion = string.Format("S={0},H={1}", msStreamAPIVersion, msHistoryAPIVersion);
				sStreamingServer = msConnectedToStreamServer;
				sHistoryServer = msConnectedToHistoryServer;
				sCompositeServer = "N/A";
			}
			catch (Exception e)
			{
				modOTError.LogError(e, e.GetHashCode(), e.Message, e.StackTrace, true);
			}
		}

		/// <summary>
		/// Estimates the minute bars needed when only session hours count. nNumDays starts at 1 and
		/// gains one for each date before the end date's day, with weekends skipped when asked.
		/// That day count is multiplied by the session length in minutes (600,000,000 ticks per
		/// minute), divided by the compression, and 1 is added. Monday to Wednesday with a 9:30 to
		/// 16:00 session is 3 days × 390 = 1170 minutes; at compression 5 that gives 234 + 1 = 235
		/// bars.
		/// </summary>
		private uint CalcNumBarsTP(DateTime dStartDate, DateTime dEndDate, TimeSpan tSessionOpen,
			TimeSpan tSessionClose, short nCompression, bool bExcludeWeekends)
		{
			DateTime date = dStartDate;
			int nNumDays = 1;
			for (; date.Date < dEndDate.Date; date = date.AddDays(1))
			{
				if (!bExcludeWeekends || (date.DayOfWeek != DayOfWeek.Saturday && date.DayOfWeek != DayOfWeek.Sunday))
				{
					nNumDays++;
				}
			}
			// If close is not after open, nMinutes is 0 or less and 0 bars are returned.
			int nMinutes = nNumDays * (int)((tSessionClose.Ticks - tSessionOpen.Ticks) / 600000000);
			if (!(nMinutes > 0)) return 0;
			else return (uint)(nMinutes / nCompression) + 1;
		}

		/// <summary>
		/// Estimates minute bars over the whole span without session hours. It takes total minutes
		/// from start to end, then subtracts 1440 for each Saturday or Sunday found while stepping
		/// a day at a time from start up to and including the end. Friday 00:00 to Monday 00:00 is
		/// 4320 minutes minus 2 × 1440 = 1440; at compression 5 that gives 288 + 1 = 289 bars.
		/// </summary>
		private uint CalcNumBars(DateTime dStartDate, DateTime dEndDate, short nCompression, 
			bool bExcludeWeekends)
		{
			DateTime date = dStartDate;
			int nDeductMinutes = 0;

			if (bExcludeWeekends)
			{
				for (; date <= dEndDate; date = date.AddDays(1))
				{
					if (date.DayOfWeek == DayOfWeek.Saturday || date.DayOfWeek == DayOfWeek.Sunday)
					{
						nDeductMinutes++;
					}
				}
			}
			// nDeductMinutes counts weekend days, which is why it is multiplied by 1440 on the
			// next line.
			int nMinutes = (int)((dEndDate.Ticks - dStartDate.Ticks) / 600000000);
			nMinutes -= nDeductMinutes * 1440;
			if (!(nMinutes > 0)) return 0;
			else return (uint)(nMinutes / nCompression) + 1;
		}

		/// <summary>
		/// The symbol is returned unchanged; the real vendor mapping happens through moVendorUtils
		/// when a symbol is opened.
		/// </summary>
		public string VendorSymbol(string sOTSymbol, string sCountry, string sOTExchange, enuSymbolType nSymbolType)
		{
			try
			{
				return sOTSymbol;
			}
			catch (Exception e)
			{
				modOTError.LogError(e, e.GetHashCode(), e.Message, e.StackTrace, true);
				return "";
			}
		}

		/// <summary>
		/// Native stream callback for quotes, trades, interest acknowledgements and admin messages.
		/// Every call is serialized by the stream callback writer lock and always returns 1;
		/// exceptions are logged, not passed to the native side.
		/// </summary>
		public int NEXX_StreamCallback([In] NanexxTypes.mainMsg nMainMsg, [In] int nSubMsg,
			[In] uint nSymbolId, [In, MarshalAs(UnmanagedType.LPStr)] string sSymbol, [In] int nSymCount,
			[In] IntPtr pData, byte bDocId)
		{
			// SetServerInterest and KillServerInterest reset their event and send their request
			// under this same lock, so an acknowledgement cannot be handled between the Reset and
			// the send.
			mLockStreamCallback.AcquireWriterLock();
			try
			{
				switch (nMainMsg)
				{
					case NanexxTypes.mainMsg.NEXX_NXX_STREAM: 
						switch ((subMsgStream) nSubMsg)
						{
							case subMsgStream.NEXX_SS_STREAM_QUOTE: 
								// mtQuote, mtBBOQuote and mtTrade are fields reused on every
								// callback. The writer lock above keeps two callbacks from filling
								// them at the same time.
								NanexxStream.NEXX_SClient_ExtractQuote(pData, ref mtQuote);
								ProcessQuote(sSymbol, (int)nSymbolId, mtQuote.Header,
									mtQuote.QuoteFlags, mtQuote.Bid, (int)mtQuote.Bidsize, mtQuote.Ask, (int)mtQuote.Asksize);
								break;
							case subMsgStream.NEXX_SS_STREAM_BBOQUOTE:
							case subMsgStream.NEXX_SS_STREAM_BBOFALLBACK:
								NanexxStream.NEXX_SClient_ExtractBBOQuote(pData, ref mtBBOQuote);
								ProcessQuote(sSymbol, (int)nSymbolId, mtBBOQuote.Header,
									(NanexxTypes.qteQuoteFlags)mtBBOQuote.BBOFlags, mtBBOQuote.Bid, (int)mtBBOQuote.Bidsize, mtBBOQuote.Ask, (int)mtBBOQuote.Asksize);
								break;
							case subMsgStream.NEXX_SS_STREAM_TRADE: 
								NanexxStream.NEXX_SClient_ExtractTrade(pData, ref mtTrade);
								ProcessTrade(sSymbol, (int)nSymbolId, mtTrade);
								break;
							// Records the server-assigned id so later trades and quotes, which
							// carry only that id, can find the server symbol. The event then
							// releases the waiting SetServerInterest.
							case subMsgStream.NEXX_SS_INTERESTSET:
								SetServerId(sSymbol, (int)nSymbolId);
								meventInterestSet.Set();
								modUtilityMain.goRTTracing.TraceInfo("{0}: Interest counter was set, counter is {1}.",
									sSymbol, nSymCount);
								break;
							case subMsgStream.NEXX_SS_INTERESTSETINC:
								SetServerId(sSymbol, (int)nSymbolId);
								meventInterestSet.Set();
								modUtilityMain.goRTTracing.TraceInfo("{0}: Interest counter was incremented, counter is now {1}.",
									sSymbol, nSymCount);
								break;
							// The waiter is released before the error is published, so
							// SetServerInterest sees the event and reports success even though the
							// server refused the interest.
							case subMsgStream.NEXX_SS_INTERESTSETERROR:
								bool bFirmQuote = false;
								meventInterestSet.Set();
								modUtilityMain.goRTTracing.TraceInfo("{0}: Set interest error, counter is now {1}.",
									sSymbol, nSymCount);
								// A leading 'x' is stripped before the lookup and changes the
								// published error from InvalidSymbol to NotEntitled.
								if (sSymbol[0] == 'x')
								{
									sSymbol = sSymbol.Substring(1);
									bFirmQuote = true;
								}
								ServerSymbol sserver = GetServerSymbolBySymbolString(sSymbol);
								if (sserver != null)
								{
									mLockClient.AcquireWriterLock();
									try
									{
										sserver.PublishSymbolError(moClient, bFirmQuote ? 
											enuErrorCode.enuErrorNotEntitled : 
											enuErrorCode.enuErrorInvalidSymbol);
									}
									finally
									{
										mLockClient.ReleaseWriterLock();
									}
								}
								break;
							// Interest fully removed: the id is cleared through SetServerId, which
							// also drops the id-to-symbol entry.
							case subMsgStream.NEXX_SS_INTERESTDEL:
								meventInterestDeleted.Set();
								SetServerId(sSymbol, 0);
								modUtilityMain.goRTTracing.TraceInfo("{0}: Interest was deleted, counter is now {1}.",
									sSymbol, nSymCount);
								break;
							// Only the server's counter went down; the server id and mappings
							// stay.
							case subMsgStream.NEXX_SS_INTERESTDELDEC:
								meventInterestDeleted.Set();
								modUtilityMain.goRTTracing.TraceInfo("{0}: Interest was decremented, counter is now {1}.",
									sSymbol, nSymCount);
								break;
							case subMsgStream.NEXX_SS_INTERESTDELERROR:
								meventInterestDeleted.Set();
								modUtilityMain.goRTTracing.TraceInfo("{0}: Delete interest error, counter is now {1}.",
									sSymbol, nSymCount);
								OnStatusMessage(string.Format("{0}: Symbol Delete Interest Error", sSymbol));
								break;
							// The server moved the symbol to a new numeric id; ResetServerSymbolId
							// moves the id map entry.
							case subMsgStream.NEXX_SS_SYMRESET:
								ResetServerSymbolId(sSymbol, (int)nSymbolId);
								break;
							case subMsgStream.NEXX_SS_SIMSYMLIMITERROR:
								RTUtils.Log("Limit of simultaneous streaming symbols reached!");
								OnStatusMessage("Limit of simultaneous streaming symbols reached!");
								break;
							case subMsgStream.NEXX_SS_INTERESTSETLIMITERROR:
								break;
						}
						break;
					case NanexxTypes.mainMsg.NEXX_NXX_ADMIN: 
						NanexxTypes.subMsgAdmin nAdmin = (NanexxTypes.subMsgAdmin) nSubMsg;
						switch (nAdmin)
						{
							case NanexxTypes.subMsgAdmin.NEXX_NXX_CONNECTIONESTABLISH:
								RTUtils.Log("Stream server: Connection established.");
								OnStatusMessage("Stream server: Connection established.");
								break;
							// Connected is raised only when the other server is also ready.
							// HandleConnect runs first and clears every symbol and request table,
							// so symbols opened before both servers were ready are dropped.
							case NanexxTypes.subMsgAdmin.NEXX_NXX_READY:
								RTUtils.Log("Stream server: Connected and ready for requests");
								OnStatusMessage("Stream server: Connected and ready for requests");
								StreamServerConnected = true;
								if (HistoryServerConnected && !Connected)
								{
									HandleConnect();
									OnLogon(enuErrorCode.enuSuccess);
									OnConnect();
									Connected = true;
								}
								break;
							// Marking the connect as failed ends ConnectStreamServer's wait loop
							// so it tries the next server.
							case NanexxTypes.subMsgAdmin.NEXX_NXX_CONNECTIONERROR:
								StreamServerConnectFailed = true;
								HandleNetworkError(enuServerType.enuStream, "Stream", nAdmin, nSymCount);
								break;
							// A disconnect caused by StopStreamServer or StopHistoryServer sets a
							// programmatic flag, so it is not treated as a network error. The
							// event is always set so StopStreamServer's wait ends.
							case NanexxTypes.subMsgAdmin.NEXX_NXX_DISCONNECT:
								if (!StreamProgrammaticDisconnect && !HistoryProgrammaticDisconnect)
								{
									StreamServerConnectFailed = true;
									HandleNetworkError(enuServerType.enuStream, "Stream", nAdmin, nSymCount);
								}
								meventStreamDisconnected.Set();
								break;
							// Handled only once until StreamServerConnectFailed is cleared, so
							// repeated retry messages do not schedule repeated reconnects.
							case NanexxTypes.subMsgAdmin.NEXX_NXX_SLAVERETRYCONNECTION:
								if (!StreamServerConnectFailed)
								{
									StreamServerConnectFailed = true;
									HandleNetworkError(enuServerType.enuStream, "Stream", nAdmin, nSymCount);
								}
								break;
							// Unlike READY, this path calls OnConnect without OnLogon.
							case NanexxTypes.subMsgAdmin.NEXX_NXX_SLAVERECONNECT:
								RTUtils.Log("Data Manager has reconnected to the server.");
								OnStatusMessage("Data Manager has reconnected to the server.");
								StreamServerConnected = true;
								StreamServerConnectFailed = false;
								if (HistoryServerConnected && !Connected)
								{
									HandleConnect();
									OnConnect();
									Connected = true;
								}
								break;
							// Account and login failures set NonRecoverableError. Reconnect and
							// HandleNetworkError then stop retrying, and StopStreamServer skips
							// waiting for the disconnect event and closes the data manager
							// process.
							case NanexxTypes.subMsgAdmin.NEXX_NXX_ACCOUNTEXPIRED:
								StreamServerConnectFailed = true;
								SetStatusMessage("Stream server: Your account has expired!");
								SetLastError(enuServerType.enuStream, enuErrorCode.enuErrorAccessDenied);
								OnLogon(enuErrorCode.enuErrorAccessDenied);
								NonRecoverableError = true;
								TerminateAsynch();
								break;
							case NanexxTypes.subMsgAdmin.NEXX_NXX_BADLOGIN:
								StreamServerConnectFailed = true;
								SetStatusMessage("Stream server: Invalid password.");
								SetLastError(enuServerType.enuStream, enuErrorCode.enuErrorWrongPassword);
								OnLogon(enuErrorCode.enuErrorWrongPassword);
								NonRecoverableError = true;
								TerminateAsynch();
								break;
							case NanexxTypes.subMsgAdmin.NEXX_NXX_BADUSER:
								StreamServerConnectFailed = true;
								SetStatusMessage("Stream server: Invalid user.");
								SetLastError(enuServerType.enuStream, enuErrorCode.enuErrorWrongUserName);
								OnLogon(enuErrorCode.enuErrorWrongUserName);
								NonRecoverableError = true;
								TerminateAsynch();
								break;
							// Reported to the client as a disconnect rather than a logon failure.
							case NanexxTypes.subMsgAdmin.NEXX_NXX_DUPUSERNOTALLOWED:
								StreamServerConnectFailed = true;
								SetStatusMessage("Stream server: You haved logged in from another location. Connection terminated.");
								OnDisconnect(enuErrorCode.enuErrorAlreadyConnected);
								NonRecoverableError = true;
								TerminateAsynch();
								break;
							case NanexxTypes.subMsgAdmin.NEXX_NXX_BADPRODUCTID:
								StreamServerConnectFailed = true;
								RTUtils.Log("Stream server: Your are not authorized to use this account with this product.");
								OnStatusMessage("Your are not authorized to use this account with this product.");
								SetLastError(enuServerType.enuStream, enuErrorCode.enuErrorBadProductId);
								OnLogon(enuErrorCode.enuErrorBadProductId);
								NonRecoverableError = true;
								TerminateAsynch();
								break;
							case NanexxTypes.subMsgAdmin.NEXX_NXX_INITSPIN:
							case NanexxTypes.subMsgAdmin.NEXX_NXX_CORESTART:
							case NanexxTypes.subMsgAdmin.NEXX_NXX_CORESTOP:
							case NanexxTypes.subMsgAdmin.NEXX_NXX_MIDNIGHTROLL:
								RTUtils.Log(AdminSubmessageToString(enuServerType.enuStream, "Stream", nAdmin, nSymCount));
								break;
							case NanexxTypes.subMsgAdmin.NEXX_NXX_CRCERROR:
							case NanexxTypes.subMsgAdmin.NEXX_NXX_DATALENERROR:
							case NanexxTypes.subMsgAdmin.NEXX_NXX_DROPPACKETERROR:
							case NanexxTypes.subMsgAdmin.NEXX_NXX_DROPREQUESTOUTERROR:
							case NanexxTypes.subMsgAdmin.NEXX_NXX_DROPREQUESTINERROR:
								StreamServerConnectFailed = true;
								HandleNetworkError(enuServerType.enuStream, "Stream", nAdmin, nSymCount);
								break;
							// Otherwise only logged; a reconnect is started only when InternalUse
							// is set.
							case NanexxTypes.subMsgAdmin.NEXX_NXX_SERVERFULL:
							case NanexxTypes.subMsgAdmin.NEXX_NXX_STACKFULL:
								//Reconnect only for internal use.
								RTUtils.Log(AdminSubmessageToString(enuServerType.enuStream, "Stream", nAdmin, nSymCount));
								if (mbInternalUse)
								{
									StreamServerConnectFailed = true;
									HandleNetworkError(enuServerType.enuStream, "Stream", nAdmin, nSymCount);
								}
								break;
						}
						break;
				}
			}
			catch (Exception e)
			{
				RTUtils.LogException(e, true);
			}
			finally
			{
				mLockStreamCallback.ReleaseWriterLock();
			}
			return 1;
		}

		/// <summary>
		/// Native history callback for bar data, minute ticks, bar errors and admin messages. It is
		/// serialized by its own writer lock, which StopHistoryServer also holds around
		/// NEXX_BDClient_Stop.
		/// </summary>
		public int NEXX_HistoryCallback([In] NanexxTypes.mainMsg nMainMsg, [In] int nSubMsg,
			[In] uint nSymbolId, [In, MarshalAs(UnmanagedType.LPStr)] string sSymbol, [In] int nSymCount,
			[In] IntPtr pData, byte bDocId)
		{
			mLockHistoryCallback.AcquireWriterLock();
			try
			{
				switch (nMainMsg)
				{
					case NanexxTypes.mainMsg.NEXX_NXX_BARDATA:
						subMsgHistory subMsgBarData = (subMsgHistory) nSubMsg;
						switch (subMsgBarData)
						{
							// The header struct is copied into managed memory, but its Data field
							// still points at native bar records that ProcessBarData reads.
							case subMsgHistory.NEXX_BD_BARDATAINFO:
								NEXX_BType_BarData barData =
									(NEXX_BType_BarData) Marshal.PtrToStructure(pData, typeof(NEXX_BType_BarData));
								ProcessBarData(barData);
								// The native buffer is released only after ProcessBarData has
								// finished reading through its pointer.
								NanexxHistory.NEXX_BDClient_DeleteBarData(pData);
								break;
							// The server date taken from the tick is the date that trade and quote
							// times are built on. The receive time is the heartbeat that
							// RequestDataThread checks for a gap of more than 2 minutes.
							case subMsgHistory.NEXX_BD_MINUTETICK:
								NanexxTypes.NEXX_NXXType_LargeDate largeDate =
									(NanexxTypes.NEXX_NXXType_LargeDate) Marshal.PtrToStructure(pData, typeof(NanexxTypes.NEXX_NXXType_LargeDate));
								mdServerDate = new DateTime((int)largeDate.Year, (int)largeDate.Month, (int)largeDate.Day,
									(int)largeDate.Hour, (int)largeDate.Min, (int)largeDate.Sec);
								mdLastMinuteTickReceived = DateTime.Now;
								break;
							// Each of these errors is published to every queued request for that
							// vendor symbol.
							case subMsgHistory.NEXX_BD_MEMORYALLOCATIONERROR:
							case subMsgHistory.NEXX_BD_NOVALIDMONTHLYSTART:
							case subMsgHistory.NEXX_BD_NOVALIDWEEKLYSTART:
							case subMsgHistory.NEXX_BD_INVALIDSTOPTIME:
							case subMsgHistory.NEXX_BD_INVALIDSTARTTIME:
							case subMsgHistory.NEXX_BD_NOTIMESPECIFIED:
							case subMsgHistory.NEXX_BD_INVALIDDATESEQUENCE:
							case subMsgHistory.NEXX_BD_SYMBOLERROR:
							case subMsgHistory.NEXX_BD_BARDATALIMITERROR:
								ProcessBarDataError(subMsgBarData, sSymbol);
								break;
						}
						break;
					case NanexxTypes.mainMsg.NEXX_NXX_ADMIN: 
						NanexxTypes.subMsgAdmin nAdmin = (NanexxTypes.subMsgAdmin) nSubMsg;
						switch (nAdmin)
						{
							case NanexxTypes.subMsgAdmin.NEXX_NXX_CONNECTIONESTABLISH:
								RTUtils.Log("History server: Connection established.");
								OnStatusMessage("History server: Connection established.");
								break;
							// Mirrors the stream READY handling: Connected is raised only if the
							// stream server is already ready.
							case NanexxTypes.subMsgAdmin.NEXX_NXX_READY:
								RTUtils.Log("History server: Connected and ready for requests.");
								OnStatusMessage("History server: Connected and ready for requests.");
								HistoryServerConnected = true;
								if (StreamServerConnected && !Connected)
								{
									HandleConnect();
									OnLogon(enuErrorCode.enuSuccess);
									OnConnect();
									Connected = true;
								}
								break;
							case NanexxTypes.subMsgAdmin.NEXX_NXX_CONNECTIONERROR:
								HistoryServerConnectFailed = true;
								HandleNetworkError(enuServerType.enuHistory, "History", nAdmin, nSymCount);
								break;
							case NanexxTypes.subMsgAdmin.NEXX_NXX_DISCONNECT:
								if (!HistoryProgrammaticDisconnect && !StreamProgrammaticDisconnect)
								{
									HistoryServerConnectFailed = true;
									HandleNetworkError(enuServerType.enuHistory, "History", nAdmin, nSymCount);
								}
								meventHistoryDisconnected.Set();
								break;
							// Unlike the stream callback, no reconnect is started; only the failed
							// flag is set.
							case NanexxTypes.subMsgAdmin.NEXX_NXX_SLAVERETRYCONNECTION:
								HistoryServerConnectFailed = true;
								RTUtils.Log("History server: slave is retrying server connection.");
								OnStatusMessage("History server: slave is retrying server connection.");
								break;
							case NanexxTypes.subMsgAdmin.NEXX_NXX_SLAVERECONNECT:
								RTUtils.Log("History server: slave has reconnected to server.");
								OnStatusMessage("History server: slave has reconnected to server.");
								HistoryServerConnected = true;
								if (StreamServerConnected && !Connected)
								{
									HandleConnect();
									OnConnect();
									Connected = true;
								}
								break;
							case NanexxTypes.subMsgAdmin.NEXX_NXX_ACCOUNTEXPIRED:
								HistoryServerConnectFailed = true;
								SetStatusMessage("History server: Your account has expired!");
								SetLastError(enuServerType.enuHistory, enuErrorCode.enuErrorAccessDenied);
								OnLogon(enuErrorCode.enuErrorAccessDenied);
								NonRecoverableError = true;
								TerminateAsynch();
								break;
							case NanexxTypes.subMsgAdmin.NEXX_NXX_BADLOGIN:
								HistoryServerConnectFailed = true;
								SetStatusMessage("History server: Invalid password.");
								SetLastError(enuServerType.enuHistory, enuErrorCode.enuErrorWrongPassword);
								OnLogon(enuErrorCode.enuErrorWrongPassword);
								NonRecoverableError = true;
								TerminateAsynch();
								break;
							case NanexxTypes.subMsgAdmin.NEXX_NXX_BADUSER:
								HistoryServerConnectFailed = true;
								SetStatusMessage("History server: Invalid user.");
								SetLastError(enuServerType.enuHistory, enuErrorCode.enuErrorWrongUserName);
								OnLogon(enuErrorCode.enuErrorWrongUserName);
								NonRecoverableError = true;
								TerminateAsynch();
								break;
							case NanexxTypes.subMsgAdmin.NEXX_NXX_DUPUSERNOTALLOWED:
								HistoryServerConnectFailed = true;
								SetStatusMessage("History server: You have logged in from another location. Connection terminated.");
								OnDisconnect(enuErrorCode.enuErrorAlreadyConnected);
								NonRecoverableError = true;
								TerminateAsynch();
								break;
							case NanexxTypes.subMsgAdmin.NEXX_NXX_BADPRODUCTID:
								HistoryServerConnectFailed = true;
								RTUtils.Log("History server: Your are not authorized to use this account with this product.");
								OnStatusMessage("Your are not authorized to use this account with this product.");
								SetLastError(enuServerType.enuHistory, enuErrorCode.enuErrorBadProductId);
								OnLogon(enuErrorCode.enuErrorBadProductId);
								NonRecoverableError = true;
								TerminateAsynch();
								break;
							case NanexxTypes.subMsgAdmin.NEXX_NXX_DATALENERROR:
							case NanexxTypes.subMsgAdmin.NEXX_NXX_DROPPACKETERROR:
							case NanexxTypes.subMsgAdmin.NEXX_NXX_DROPREQUESTOUTERROR:
							case NanexxTypes.subMsgAdmin.NEXX_NXX_DROPREQUESTINERROR:
							case NanexxTypes.subMsgAdmin.NEXX_NXX_INITSPIN:
							case NanexxTypes.subMsgAdmin.NEXX_NXX_CORESTART:
							case NanexxTypes.subMsgAdmin.NEXX_NXX_CORESTOP:
							case NanexxTypes.subMsgAdmin.NEXX_NXX_MIDNIGHTROLL:
								RTUtils.Log(AdminSubmessageToString(enuServerType.enuHistory, "History", nAdmin, nSymCount));
								break;
							case NanexxTypes.subMsgAdmin.NEXX_NXX_CRCERROR:
								HistoryServerConnectFailed = true;
								HandleNetworkError(enuServerType.enuHistory, "History", nAdmin, nSymCount);
								break;
							// Sets the stream failed flag even though this is the history server;
							// the reconnect runs only with InternalUse.
							case NanexxTypes.subMsgAdmin.NEXX_NXX_SERVERFULL:
							case NanexxTypes.subMsgAdmin.NEXX_NXX_STACKFULL:
								//Reconnect only for internal use.
								RTUtils.Log(AdminSubmessageToString(enuServerType.enuHistory, "History", nAdmin, nSymCount));
								if (mbInternalUse)
								{
									StreamServerConnectFailed = true;
									HandleNetworkError(enuServerType.enuHistory, "History", nAdmin, nSymCount);
								}
								break;
						}
						break;
				}
			}
			catch (Exception e)
			{
				RTUtils.LogException(e, true);
			}
			finally
			{
				mLockHistoryCallback.ReleaseWriterLock();
			}
			return 1;
		}

		/// <summary>
		/// Starts the stream client API: stop any running instance, initialize, log versions,
		/// register the callback and start. It returns the native init code, and the caller maps
		/// any code other than success to an error.
		/// </summary>
		private NanexxTypes.errorCodeInit StartStreamServer()
		{
			StringBuilder serverVersionBuilder = new StringBuilder(32);
			StringBuilder clientVersionBuilder = new StringBuilder(32);
			StringBuilder latestVersionBuilder = new StringBuilder(32);
			serverVersionBuilder.Append(new string(' ', 32));
			clientVersionBuilder.Append(new string(' ', 32));
			latestVersionBuilder.Append(new string(' ', 32));

			// StopStreamServer takes mLockStreamConnect itself, so it must run before the lock is
			// taken here.
			StopStreamServer();
			mLockStreamConnect.AcquireWriterLock();
			try
			{
				NanexxTypes.errorCodeInit rc = NanexxStream.NEXX_SClient_Init(mStreamSettings.StackSize, 1000);
				if (rc != NanexxTypes.errorCodeInit.NEXX_NXX_NOERROR)
				{
					NanexxStream.NEXX_SClient_GetVersions(serverVersionBuilder, clientVersionBuilder, latestVersionBuilder);
					RTUtils.Log("Initializing the Streaming Server API failed ({3}): server version={0}, client version={1}, latest version={2}",
						serverVersionBuilder.ToString(), clientVersionBuilder.ToString(), latestVersionBuilder.ToString(), rc);
					return rc;
				}
				NanexxStream.NEXX_SClient_GetVersions(serverVersionBuilder, clientVersionBuilder, latestVersionBuilder);
				msStreamAPIVersion = clientVersionBuilder.ToString();
				RTUtils.Log("Streaming Server API initialized: server version={0}, client version={1}, latest version={2}",
					serverVersionBuilder.ToString(), clientVersionBuilder.ToString(), latestVersionBuilder.ToString());
				// Keeping the delegate in a field stops it from being garbage collected while
				// native code holds the function pointer. A non-null field is also what
				// StopStreamServer checks to decide whether there is anything to stop.
				mStreamCallback = new NanexxTypes.NanexxCallback(NEXX_StreamCallback);
				NanexxStream.NEXX_SClient_SetCallback(mStreamCallback);
				NanexxStream.NEXX_SClient_SetGlobalListenFlag(7);
				rc = NanexxStream.NEXX_SClient_Start();
				// In Model2 the stream client talks to a local data manager process, which is
				// started here if it is not already running.
				if (mStreamSettings.Model2)
				{
					CheckTelvoDexagerOpened();
				}
				return rc;
			}
			finally
			{
				mLockStreamConnect.ReleaseWriterLock();
			}
		}

		/// <summary>
		/// Starts the data manager executable from the API path, minimized and with no error
		/// dialog, when no process of that name is running. Failures are only logged.
		/// </summary>
		private void CheckTelvoDexagerOpened()
		{
			try
			{
				Process oProcess = null;
				if (CUtility.ProcessIsRunningShared(DATA_MANAGER_PROCESS))
				{
					return;
				}
				//process not running, launch it
				string sPath = string.Format("{0}\\{1}.EXE", msAPIPath, DATA_MANAGER_PROCESS);
				RTUtils.Log("CheckTelvoDexagerOpened - found TelvoDexager is not running. Trying to launch it (Path={0})...", sPath);

				ProcessStartInfo psi = new ProcessStartInfo(sPath);
				psi.ErrorDialog = false;
				psi.WindowStyle = ProcessWindowStyle.Minimized;
				// The variable is set only around Process.Start and then set back to "0" in the
				// finally block.
				Environment.SetEnvironmentVariable("SEE_MASK_NOZONECHECKS", "1");
				try
				{
					oProcess = Process.Start(psi);
					// Close releases this object's handle to the process; the started process
					// keeps running.
					oProcess.Close();
				}
				finally
				{
					Environment.SetEnvironmentVariable("SEE_MASK_NOZONECHECKS", "0");
				}
				if (oProcess == null)
				{
					RTUtils.Log("CheckTelvoDexagerOpened failed to start {0}.", sPath);
				}
				else
				{
					RTUtils.Log("CheckTelvoDexagerOpened successfully started {0}.", sPath);
				}
			}
			catch (Exception e)
			{
				RTUtils.Log("CheckTelvoDexagerOpened failed: {0}", e.Message);
			}
		}

		/// <summary>
		/// Closes a running data manager when bForce is set, or when it appears to have no parent.
		/// The parent is found from the "Creating Process Id" performance counter; if
		/// GetProcessById throws for that id, the process is treated as parentless.
		/// </summary>
		private void CheckTelvoDexagerClosed(bool bForce)
		{
			try
			{
				modUtilityMain.goRTTracing.TraceInfo("CheckTelvoDexagerClosed - ProcessIsRunningShared.");
				if (!CUtility.ProcessIsRunningShared(DATA_MANAGER_PROCESS))
				{
					return;
				}
				PerformanceCounter oCounter = new PerformanceCounter("Process", "Creating Process Id", DATA_MANAGER_PROCESS);
				bool bRunningWithParent = false;
				try
				{
					modUtilityMain.goRTTracing.TraceInfo("CheckTelvoDexagerClosed - Process.GetProcessById.");
					Process proc = Process.GetProcessById((int)oCounter.RawValue);
					bRunningWithParent = true;
				}
				catch (Exception e)
				{
					RTUtils.Log("CheckTelvoDexagerClosed - {0}", e.Message);
				}
				if (bForce || !bRunningWithParent)
				{
					RTUtils.Log("CheckTelvoDexagerClosed found TelvoDexager running, with no parent. Killing the instance...");
					Process[] procs = Process.GetProcessesByName(DATA_MANAGER_PROCESS);
					foreach (Process proc in procs)
					{
						// Each instance is first asked to shut down through a WM_COMMAND menu
						// message to its main window, and is killed if it has not exited within 5
						// s.
						SendMessage(proc.MainWindowHandle, WM_COMMAND, OMNIDATA_MANAGER_SHUTDOWN_MENU_ID, 0);
						if (!proc.WaitForExit(5000))
						{
							proc.Kill();
							RTUtils.Log("CheckTelvoDexagerClosed: already running instance killed.");
						}
						else
						{
							RTUtils.Log("CheckTelvoDexagerClosed: already running instance safelly closed.");
						}
					}
				}
			}
			catch (Exception e)
			{
				RTUtils.Log("CheckTelvoDexagerClosed failed: {0}", e.Message);
			}
		}

		/// <summary>
		/// Stops the stream client: Stop, wait up to 5 s for the disconnect callback, pause 1 s,
		/// then ShutDown. After a non-recoverable error the wait is skipped and the data manager is
		/// closed. Stop and ShutDown failures are logged and the sequence continues.
		/// </summary>
		private void StopStreamServer()
		{
			modUtilityMain.goRTTracing.TraceVerbose("StopStreamServer - AcquireWriterLock.");
			mLockStreamConnect.AcquireWriterLock();
			try
			{
				// A null callback means the server was never started or was already stopped, so
				// repeated calls return here.
				if (mStreamCallback == null)
				{
					modUtilityMain.goRTTracing.TraceVerbose("StopStreamServer - mStreamCallback = null.");
					return;
				}
				// The flag is left set after return; ConnectStreamServer clears it in its finally
				// block.
				StreamProgrammaticDisconnect = true;
				// A new event is created before Stop so the disconnect callback signals this wait
				// and not an earlier one.
				meventStreamDisconnected = new ManualResetEvent(false);
				try
				{
					modUtilityMain.goRTTracing.TraceVerbose("StopStreamServer - NanexxStream.NEXX_SClient_Stop().");
					try
					{
						NanexxStream.NEXX_SClient_Stop();
					}
					catch (Exception e)
					{
						RTUtils.Log("NanexxStream.Stop() failed: {0}", e.Message);
						//continue anyway
					}
					if (!NonRecoverableError)
					{
						modUtilityMain.goRTTracing.TraceVerbose("StopStreamServer - meventStreamDisconnected.WaitOne().");
						if (!meventStreamDisconnected.WaitOne(5000, false))
						{
							RTUtils.Log("StreamServer: timeout while waiting for disconnected event");
						}
						else
						{
							Thread.Sleep(1000);
						}
					}
					try
					{
						NanexxStream.NEXX_SClient_ShutDown();
					}
					catch (Exception e)
					{
						RTUtils.Log("NanexxStream.ShutDown() failed: {0}", e.Message);
						//continue anyway
					}
					if (NonRecoverableError)
					{
						//The data manager has to be closed before we can connect again.
						modUtilityMain.goRTTracing.TraceInfo("StopStreamServer - CheckTelvoDexagerClosed.");
						CheckTelvoDexagerClosed(true);
					}
				}
				finally
				{
					// Cleared even if ShutDown throws, so a later StartStreamServer registers a
					// fresh callback.
					mStreamCallback = null;
				}
			}
			finally
			{
				mLockStreamConnect.ReleaseWriterLock();
			}
			// The state flags and last error are reset after the lock is released, including on
			// the early return above.
			StreamServerConnected = false;
			StreamServerConnectFailed = false;
			mnStreamLastError = 0;
		}

		/// <summary>
		/// History counterpart of StartStreamServer. It does not stop a running instance first;
		/// ConnectHistoryServer calls StopHistoryServer before this.
		/// </summary>
		private NanexxTypes.errorCodeInit StartHistoryServer()
		{
			StringBuilder serverVersionBuilder = new StringBuilder(32);
			StringBuilder clientVersionBuilder = new StringBuilder(32);
			StringBuilder latestVersionBuilder = new StringBuilder(32);

			mLockHistoryConnect.AcquireWriterLock();
			try
			{
				NanexxTypes.errorCodeInit rc = NanexxHistory.NEXX_BDClient_Init(mHistorySettings.StackSize, 1000);
				if (rc != NanexxTypes.errorCodeInit.NEXX_NXX_NOERROR)
				{
					RTUtils.Log("Initializing the History Server API failed ({3}): server version={0}, client version={1}, latest version={2}",
						serverVersionBuilder.ToString(), clientVersionBuilder.ToString(), latestVersionBuilder.ToString(), rc);
					return rc;
				}
				NanexxHistory.NEXX_BDClient_GetVersions(serverVersionBuilder, clientVersionBuilder, latestVersionBuilder);
				msHistoryAPIVersion = clientVersionBuilder.ToString();
				RTUtils.Log("History Server API initialized: server version={0}, client version={1}, latest version={2}",
					serverVersionBuilder.ToString(), clientVersionBuilder.ToString(), latestVersionBuilder.ToString());
				// Held in a field for the same reasons as the stream callback.
				mHistoryCallback = new NanexxTypes.NanexxCallback(NEXX_HistoryCallback);
				NanexxHistory.NEXX_BDClient_SetCallback(mHistoryCallback);
				rc = NanexxHistory.NEXX_BDClient_Start();
				return rc;
			}
			finally
			{
				mLockHistoryConnect.ReleaseWriterLock();
			}
		}

		/// <summary>
		/// Optionally empties the request queue, then stops the history client the same way
		/// StopStreamServer does. Only ConnectHistoryServer's periodic reconnects pass false, so
		/// queued requests survive those.
		/// </summary>
		private void StopHistoryServer(bool clearRequestQueue)
		{
			if (clearRequestQueue) ClearDataRequestsQueue();
			mLockHistoryConnect.AcquireWriterLock();
			try
			{
				if (mHistoryCallback == null)
				{
					return;
				}
				HistoryProgrammaticDisconnect = true;
				meventHistoryDisconnected = new ManualResetEvent(false);
				try
				{
					try
					{
						// Holding the callback lock makes Stop wait until any history callback in
						// progress has finished.
						mLockHistoryCallback.AcquireWriterLock();
						try
						{
							NanexxHistory.NEXX_BDClient_Stop();
						}
						finally
						{
							mLockHistoryCallback.ReleaseWriterLock();
						}
					}
					catch (Exception e)
					{
						RTUtils.Log("NanexxHistory.Stop() failed: {0}", e.Message);
						//continue anyway
					}
					if (!NonRecoverableError) //we don't have callback in this case
					{
						if (!meventHistoryDisconnected.WaitOne(5000, false))
						{
							RTUtils.Log("HsitoryServer: timeout while waiting for disconnected event");
						}
						else
						{
							Thread.Sleep(1000);
						}
					}
					try
					{
						NanexxHistory.NEXX_BDClient_ShutDown();
					}
					catch (Exception e)
					{
						RTUtils.Log("NanexxHistory.ShutDown() failed: {0}", e.Message);
						//continue anyway
					}
				}
				finally
				{
					mHistoryCallback = null;
				}
			}
			finally
			{
				// Unlike the stream path, the programmatic flag is cleared here.
				HistoryProgrammaticDisconnect = false;
				mLockHistoryConnect.ReleaseWriterLock();
			}
			HistoryServerConnected = false;
			HistoryServerConnectFailed = false;
			mnHistoryLastError = 0;
		}

		/// <summary>
		/// Turns one stream trade into client fields. The server symbol is found by server id and
		/// the symbol string checked. The price and trade size are chosen by symbol kind: '$'
		/// index, '/' future, '.' option, or otherwise a stock. The server symbol's daily open,
		/// high, low and close are updated from the price flags, bad ticks are dropped, and up to
		/// 11 fields are published to every client symbol sharing the server symbol.
		/// </summary>
		private void ProcessTrade(string sSymbol, int serverSymbolId,
			NanexxTypes.NEXX_SType_Trade tTrade)
		{
			enuField[] oFields;
			object[] oData;
			short nIndex = 0;
			double dPrice = 0;
			uint nVolume = 0;
			bool bChangeOHLC = false;
			bool bGenSetClose = false;
			bool bGenChangePrevClose = false;
			bool bOptionSymbol = false;

			// Trades carry the server-assigned id, which SetServerId mapped when the interest was
			// acknowledged.
			ServerSymbol serverSymbol = GetServerSymbolByServerId(serverSymbolId);
			if (serverSymbol == null)
			{
				modUtilityMain.goRTTracing.TraceWarning("{0}: ProcessTrade - Server symbol not found.",
					sSymbol);
				return;
			}
			serverSymbol.LastTradeAt = DateTime.Now;
			// LastTradeAt is updated before this check, so DoRTTracing also counts trades that
			// arrive after the interest was dropped.
			if (serverSymbol.ClientSymbolsCount == 0 || serverSymbol.ServerId == 0)
			{
				//we unsubscribed from the data, but the stream is still catching up
				return;
			}
			if (sSymbol.Length == 0)
			{
				modOTError.Log(serverSymbol.ServerSymbolId + ": ProcessTrade - Empty symbol id received from the server.");
				return;
			}
			// Option symbols have their spaces removed before being compared with the stored
			// server symbol id.
			if (sSymbol[0] == '.')
			{
				//Remove spaces from option symbols - server inconsistency.
				bOptionSymbol = true;
				sSymbol = sSymbol.Replace(" ", "");
			}
			// A trade whose symbol differs from the mapped server symbol is dropped, for example
			// after an id was reused.
			if (sSymbol != serverSymbol.ServerSymbolId)
			{
				modUtilityMain.goRTTracing.TraceError(serverSymbol.ServerSymbolId + ": " +
					"ProcessTrade - Symbol received from the server is different: " + sSymbol);
				return;
			}
			// Only the time of day comes from the message; the date is the last minute-tick date.
			// The result is converted from Eastern to local time.
			DateTime tradeTime = mdServerDate.Date.Add(new TimeSpan((int)tTrade.Header.Hour,
				(int)tTrade.Header.Min, (int)tTrade.Header.Sec));
			tradeTime = DateTimeToLocal(tradeTime);
			if ((tTrade.PriceFlags & NanexxTypes.priceFlags.NEXX_PFLAG_EXGINSERT) != 0)
			{
				modUtilityMain.goRTTracing.TraceVerbose("{0}: ProcessTrade - TRADE INSERT price flag: {1}, Last={2}, Price={3}.",
					sSymbol, tradeTime, tTrade.Last, tTrade.Price);
			}
			if ((tTrade.PriceFlags & NanexxTypes.priceFlags.NEXX_PFLAG_EXGCANCEL) != 0)
			{
				modUtilityMain.goRTTracing.TraceVerbose("{0}: ProcessTrade - TRADE CANCEL price flag: {1}, Last={2}, Price={3}.",
					sSymbol, tradeTime, tTrade.Last, tTrade.Price);
			}
			// The running volume is overwritten here for non-index symbols. Indexes keep the last
			// cumulative value, which the delta below compares with Size.
			if (sSymbol[0] != '$') serverSymbol.Volume = (uint)tTrade.TotalVolume;
			// For indexes, Last is the price. When the volume type is 2 or more, Size is a running
			// total, and the trade size is the change since the stored total.
			if (sSymbol[0] == '$')
			{
				if ((tTrade.ConditionFlags & NanexxTypes.conditionFlags.NEXX_TFLAG_NOLAST) != 0 &&
					(byte)tTrade.VolumeType != 0 && tTrade.VolumeType != NanexxTypes.volumeType.NEXX_VTYPE_TOTALVOL &&
					tTrade.VolumeType != NanexxTypes.volumeType.NEXX_VTYPE_TOTALVOLx100)
				{
					//NOLAST: the Last field doesn't contain a trade price.
				}
				else
				{
					dPrice = tTrade.Last;
					// With a stored total of 1000 and Size 1250, nVolume becomes 250 and the total
					// becomes 1250. On the first value the stored total is 0, so only the total is
					// saved and nVolume stays 0.
					if ((byte)tTrade.VolumeType >=2)
					{
						//total volume is sent; calculate the trade volume from the difference
						if (tTrade.Size != serverSymbol.Volume)
						{
							if (serverSymbol.Volume != 0) //not the first trade
							{
								nVolume = tTrade.Size - serverSymbol.Volume;
							}
							serverSymbol.Volume = tTrade.Size;
						}
					}
				}
			}
			else
			{
				// Non-index symbols take the trade size directly from Size.
				if ((tTrade.ConditionFlags & NanexxTypes.conditionFlags.NEXX_TFLAG_NOLAST) != 0 &&
					(byte) tTrade.VolumeType != 0)
				{
					//NOLAST: the Last field doesn't contain a trade price.
				}
				else
				{
					// Future trades whose BATECode is not 84 are dropped with nothing published.
					if (sSymbol[0] == '/' && tTrade.BATECode != 84)
					{
						return;
					}
					nVolume = tTrade.Size;
					// The check uses the message's own hour and minute. Outside 9:30 to 16:00, the
					// price is Price and is taken only when TradeCondition is 0 or 1. Inside that
					// window, Last is used unless the NOLAST flag is set.
					if (!(tTrade.Header.Hour >= 9 && tTrade.Header.Hour < 16) || 
						(tTrade.Header.Hour == 9 && tTrade.Header.Min < 30)) //outside the regular session
					{
						if ((byte)tTrade.TradeCondition <= 1)
						{
							dPrice = tTrade.Price;
						}
					}
					else
					{
						if ((tTrade.ConditionFlags & NanexxTypes.conditionFlags.NEXX_TFLAG_NOLAST) == 0)
						{
							dPrice = tTrade.Last;
						}
					}
				}
			}
			// 11 slots fit the largest set: 6 trade fields (TradeTime, Last, TradeSize, Net,
			// NetPct, Volume), 4 OHLC fields and PrevClose. The extra Close field is added only
			// when the OHLC block is not.
			oFields = new enuField[11];
			oData = new object[11];
			// For futures and indexes the open comes from the SETOPEN flag; an index also takes
			// its first value after its daily stats arrive as the open. Either way, the old close
			// becomes the previous close and all four prices start at the trade price.
			if (sSymbol[0] == '/' || sSymbol[0] == '$')
			{
				if ((tTrade.PriceFlags & NanexxTypes.priceFlags.NEXX_PFLAG_SETOPEN) != 0 )
				{
					modUtilityMain.goRTTracing.TraceVerbose("{0}: ProcessTrade - OPEN PRICE flag: {1}, Price={2}.", 
						sSymbol, tradeTime, tTrade.Price);
					serverSymbol.PrevPrice = serverSymbol.ClosePrice;
					bGenChangePrevClose = true;
					serverSymbol.OpenPrice = tTrade.Price;
					serverSymbol.HighPrice = tTrade.Price;
					serverSymbol.LowPrice = tTrade.Price;
					serverSymbol.LastPrice = tTrade.Price;
					serverSymbol.ClosePrice = tTrade.Price;
					serverSymbol.OpenPriceSet = true;
					bChangeOHLC = true;
				}
				else if (sSymbol[0] == '$')
				{
					//First value of the day without the open flag sets the open.
					if (serverSymbol.StatsCompleted() && (serverSymbol.OpenPrice == 0 || !serverSymbol.OpenPriceSet))
					{
						modUtilityMain.goRTTracing.TraceVerbose("{0}: ProcessTrade - SET OPEN PRICE (first regular trade): {1}, Price={2}, serverSymbol.StatsCompleted={3}, serverSymbol.OpenPrice={4}, serverSymbol.OpenPriceSet={5}.",
							sSymbol, tradeTime, dPrice, serverSymbol.StatsCompleted(), serverSymbol.OpenPrice, serverSymbol.OpenPriceSet);
						serverSymbol.PrevPrice = serverSymbol.ClosePrice;
						bGenChangePrevClose = true;
						serverSymbol.OpenPrice = tTrade.Price;
						serverSymbol.HighPrice = tTrade.Price;
						serverSymbol.LowPrice = tTrade.Price;
						serverSymbol.LastPrice = tTrade.Price;
						serverSymbol.ClosePrice = tTrade.Price;
						serverSymbol.OpenPriceSet = true;
						bChangeOHLC = true;
					}
				}
				//Daily closing price set.
				if ((tTrade.PriceFlags & NanexxTypes.priceFlags.NEXX_PFLAG_SETTLEMENT) != 0)
				{
					modUtilityMain.goRTTracing.TraceVerbose("{0}: ProcessTrade - SETTLEMENT PRICE flag: {1}, Price={2}.",
						sSymbol, tradeTime, tTrade.Price);
					bChangeOHLC = true;
					serverSymbol.ClosePrice = tTrade.Price;
				}
				else
				{
					// Without a settlement flag, the trade price becomes the close field below,
					// provided OHLC is not being sent.
					bGenSetClose = true;
				}
			}
			else //stocks
			{
				// A stock's open is the first regular trade with a price once the daily stats are
				// done; options never set the open this way. For stocks, the SETOPEN flag is only
				// traced.
				if (tTrade.TradeCondition == NanexxTypes.enuTradeCondition.enuRegular && dPrice != 0)
				{
					if (!bOptionSymbol && serverSymbol.StatsCompleted() && (serverSymbol.OpenPrice == 0 || !serverSymbol.OpenPriceSet))
					{
						modUtilityMain.goRTTracing.TraceVerbose("{0}: ProcessTrade - SET OPEN PRICE (first regular trade): {1}, Price={2}, serverSymbol.StatsCompleted={3}, serverSymbol.OpenPrice={4}, serverSymbol.OpenPriceSet={5}.",
							sSymbol, tradeTime, dPrice, serverSymbol.StatsCompleted(), serverSymbol.OpenPrice, serverSymbol.OpenPriceSet);
						serverSymbol.PrevPrice = serverSymbol.ClosePrice;
						bGenChangePrevClose = true;
						serverSymbol.OpenPrice = dPrice;
						serverSymbol.HighPrice = dPrice;
						serverSymbol.LowPrice = dPrice;
						serverSymbol.LastPrice = dPrice;
						serverSymbol.ClosePrice = dPrice;
						serverSymbol.OpenPriceSet = true;
						bChangeOHLC = true;
					}
					else
					{
						bGenSetClose = true;
					}
				}
				if ((tTrade.PriceFlags & NanexxTypes.priceFlags.NEXX_PFLAG_SETOPEN) != 0)
				{
					if (serverSymbol.StatsCompleted() && (serverSymbol.OpenPrice == 0 || !serverSymbol.OpenPriceSet))
					{
						modUtilityMain.goRTTracing.TraceVerbose("{0}: ProcessTrade - OPEN PRICE flag, and OPEN not set yet: {1}, Price={2}, serverSymbol.StatsCompleted={3}, serverSymbol.OpenPrice={4}, serverSymbol.OpenPriceSet={5}.",
							sSymbol, tradeTime, tTrade.Price, serverSymbol.StatsCompleted(), serverSymbol.OpenPrice, serverSymbol.OpenPriceSet);
					}
				}
			}
			// The low and high flags override the day's low and high for every symbol kind and
			// force the OHLC block to be sent.
			if ((tTrade.PriceFlags & NanexxTypes.priceFlags.NEXX_PFLAG_SETLOW) != 0)
			{
				modUtilityMain.goRTTracing.TraceVerbose("{0}: ProcessTrade - LOW PRICE flag: {1}, Price={2}.",
					sSymbol, tTrade.Header.Hour, tradeTime, tTrade.Price);
				bChangeOHLC = true;
				serverSymbol.LowPrice = tTrade.Price;
			}
			if ((tTrade.PriceFlags & NanexxTypes.priceFlags.NEXX_PFLAG_SETHIGH) != 0)
			{
				modUtilityMain.goRTTracing.TraceVerbose("{0}: ProcessTrade - HIGH PRICE flag: {1}, Price={2}.",
					sSymbol, tradeTime, tTrade.Price);
				bChangeOHLC = true;
				serverSymbol.HighPrice = tTrade.Price;
			}
			//The header MSec value is used as a bad tick level.
			if (tTrade.Header.MSec >= 3)
			{
				// Header MSec of 3 or more is traced. From the configured BadTickLevel upward, the
				// whole trade is dropped before anything is published, including OHLC changes made
				// above.
				if (tTrade.Header.MSec >= mStreamSettings.BadTickLevel)
				{
					modUtilityMain.goRTTracing.TraceVerbose("{0}: ProcessTrade - possible bad tick received (ignored): {1}, Price={2}, Level={3}.",
						sSymbol, tradeTime, dPrice, tTrade.Header.MSec);
					return;
				}
				modUtilityMain.goRTTracing.TraceVerbose("{0}: ProcessTrade - possible bad tick received (processed): {1}, Price={2}, Level={3}.",
						sSymbol, tradeTime, dPrice, tTrade.Header.MSec);
			}
			// With no price, only OHLC and PrevClose fields can go out.
			if (dPrice != 0)
			{
				// For any symbol not starting with '/', the condition is always true. For a future
				// it is true only when nVolume is not 0, so a zero-size future trade skips the
				// time, last, close and size fields but still sends Net and NetPct.
				if (!(nVolume == 0 && sSymbol[0] != '$') || sSymbol[0] != '/')
				{
					//For futures, no volume means no trade.
					oFields[nIndex] = enuField.enuFieldTradeTime;
					oData[nIndex] = tradeTime;
					nIndex++;
					oFields[nIndex] = enuField.enuFieldLast;
					oData[nIndex] = dPrice;
					serverSymbol.LastPrice = dPrice; //required for BID_INDICATOR
					nIndex++;
					// The close follows the last trade only when the OHLC block below is not
					// already sending it.
					if (bGenSetClose && !bChangeOHLC)
					{
						oFields[nIndex] = enuField.enuFieldClose;
						oData[nIndex] = dPrice;
						serverSymbol.ClosePrice = dPrice;
						nIndex++;
					}
					oFields[nIndex] = enuField.enuFieldTradeSize;
					oData[nIndex] = nVolume;
					nIndex++;
				}
				else
				{
					modUtilityMain.goRTTracing.TraceVerbose("{0} , ProcessTrade - Time={1},Last={2}: ZERO trade size.",
						sSymbol, tradeTime, dPrice);

				}
				oFields[nIndex] = enuField.enuFieldNet;
				oData[nIndex] = tTrade.Netchange;
				nIndex++;
				oFields[nIndex] = enuField.enuFieldNetPct;
				// The percentage uses the previous price implied by the net change. A price of 102
				// with net 2 gives a previous price of 100, and 2 / 100 rounded to 4 places times
				// 100 gives 2.0; a previous price of 0 sends 0.
				double dPrevPrice = dPrice - tTrade.Netchange;
				if (dPrevPrice == 0)
					oData[nIndex] = 0;
				else
					oData[nIndex] = (Math.Round((tTrade.Netchange/dPrevPrice), 4)) * 100.0;
				nIndex++;
				// Total volume is sent only after the open has been set for the day.
				if (serverSymbol.OpenPriceSet)
				{
					oFields[nIndex] = enuField.enuFieldVolume;
					oData[nIndex] = (float)tTrade.TotalVolume;
					nIndex++;
				}
			}
			// The OHLC block also needs ValidateQuote on the server symbol to succeed.
			if (bChangeOHLC && serverSymbol.ValidateQuote())
			{
				modUtilityMain.goRTTracing.TraceVerbose("{0}: ProcessTrade - Setting daily OHLC at {1}:  O={2}, H={3}, L={4}, C={5}",
					sSymbol, tradeTime, serverSymbol.OpenPrice, serverSymbol.HighPrice, serverSymbol.LowPrice, serverSymbol.ClosePrice);
				oFields[nIndex] = enuField.enuFieldOpen;
				oData[nIndex] = serverSymbol.OpenPrice;
				nIndex++;
				oFields[nIndex] = enuField.enuFieldHigh;
				oData[nIndex] = serverSymbol.HighPrice;
				nIndex++;
				oFields[nIndex] = enuField.enuFieldLow;
				oData[nIndex] = serverSymbol.LowPrice;
				nIndex++;
				oFields[nIndex] = enuField.enuFieldClose;
				oData[nIndex] = serverSymbol.ClosePrice;
				nIndex++;
			}
			if (bGenChangePrevClose)
			{
				oFields[nIndex] =enuField.enuFieldPrevClose;
				oData[nIndex] = serverSymbol.PrevPrice;
				nIndex++;
			}
			// Nothing is published when no field was added.
			if (nIndex != 0)
			{
				serverSymbol.PublishFields(moClient, nIndex, oFields, oData, false);
			}
		}

		/// <summary>
		/// Turns a quote or BBO quote into ask and bid fields. Which sides are sent follows the
		/// quote flags. Symbols starting with '@' also feed the bid through ProcessTrade so their
		/// last and close follow it.
		/// </summary>
		private void ProcessQuote(string sSymbol, int serverSymbolId, NanexxTypes.NEXX_SType_SymTimeStruct quoteTime, 
			NanexxTypes.qteQuoteFlags nFlags, double dBidPrice, int nBidSize, double dAskPrice, int nAskSize)
		{
			short nIndex = 0;

			ServerSymbol serverSymbol = GetServerSymbolByServerId(serverSymbolId);
			if (serverSymbol == null)
			{
				modUtilityMain.goRTTracing.TraceWarning("ProcessQuote - Client handle not found.");
				return;
			}
			// Set before any check, so DoRTTracing sees the quote even when it is dropped below.
			serverSymbol.LastQuoteAt = DateTime.Now;
			if (sSymbol.Length == 0)
			{
				modOTError.Log(serverSymbol.ServerSymbolId + ": ProcessQuote - Empty symbol id received from the server.");
				return;
			}
			if (sSymbol[0] == '.')
			{
				//Remove spaces from option symbols - server inconsistency.
				sSymbol = sSymbol.Replace(" ", "");
			}
			if (sSymbol != serverSymbol.ServerSymbolId)
			{
				modUtilityMain.goRTTracing.TraceError(serverSymbol.ServerSymbolId + ": " + 
					"ProcessQuote - Symbol received from the server is different: " + sSymbol);
				return;
			}
			DateTime quoteDateTime = mdServerDate.Date.Add(new TimeSpan((int)quoteTime.Hour, 
				(int)quoteTime.Min, (int)quoteTime.Sec));
			quoteDateTime = DateTimeToLocal(quoteDateTime);
			// At most 7 of the 8 slots are used: 3 ask fields and 4 bid fields.
			var oFields = new enuField[8];
			var oData = new object[8];

			// Ask fields fill slots 0 to 2 and the bid fields follow, so with both sides nIndex
			// reaches 7.
			if (nFlags == NanexxTypes.qteQuoteFlags.NEXX_SSQUOTE_ASKSIDEONLY || nFlags == NanexxTypes.qteQuoteFlags.NEXX_SSQUOTE_BOTHSIDES)
			{
				oFields[0] = enuField.enuFieldAsk;
				oData[0] = dAskPrice;
				oFields[1] = enuField.enuFieldAskSize;
				oData[1] = nAskSize;
				oFields[2] = enuField.enuFieldAskTime;
				oData[2] = quoteDateTime;
				nIndex = 3;
			}
			bool bChangeClose = false;

			if (nFlags == NanexxTypes.qteQuoteFlags.NEXX_SSQUOTE_BIDSIDEONLY || nFlags == NanexxTypes.qteQuoteFlags.NEXX_SSQUOTE_BOTHSIDES)
			{
				oFields[nIndex] = enuField.enuFieldBid;
				oData[nIndex] = dBidPrice;
				nIndex++;
				oFields[nIndex] = enuField.enuFieldBidSize;
				oData[nIndex] = nBidSize;
				nIndex++;
				oFields[nIndex] = enuField.enuFieldBidTime;
				oData[nIndex] = quoteDateTime;
				nIndex++;
				// The bid indicator is computed from the new bid on the server symbol before being
				// read.
				serverSymbol.CalcBidIndicator(dBidPrice);
				oFields[nIndex] = enuField.enuFieldBidIndicator;
				oData[nIndex] = serverSymbol.BidIndicator;
				nIndex++;
				bChangeClose = sSymbol[0] == '@'; //gains and declines
			}
			// Published even when neither side flag matched, in which case the count passed is 0.
			serverSymbol.PublishFields(moClient, nIndex, oFields, oData, false);
			// The synthetic trade has Regular condition, size 1 and the bid as both price and
			// last, so ProcessTrade follows its stock path for it.
			if (bChangeClose)
			{
				//Gains and declines only come as quotes; process the bid as a trade to set the close.
				NanexxTypes.NEXX_SType_Trade tradeForClose = new NanexxTypes.NEXX_SType_Trade();
				tradeForClose.TradeCondition = NanexxTypes.enuTradeCondition.enuRegular;
				tradeForClose.Header = quoteTime;
				tradeForClose.Price = dBidPrice;
				tradeForClose.Last = dBidPrice;
				tradeForClose.Size = 1;
				ProcessTrade(sSymbol, serverSymbolId, tradeForClose);
			}
		}

		/// <summary>
		/// Handles one bar-data reply. A stats request publishes the day's OHLC, volume, previous
		/// close, 52-week range and net change, and seeds the server symbol's daily prices. A
		/// history request collects the bars and, when the reply did not reach the start date,
		/// requests the next page ending at the earliest bar. It finishes by publishing the history
		/// to the client. Any exception marks the request completed so the worker removes it.
		/// </summary>
		private unsafe void ProcessBarData(NEXX_BType_BarData barData)
		{
			// UserData1 carries the request id set by RequestNanexxData; a reply for a request
			// already removed is ignored.
			DataRequest request = GetDataRequestObject((int)barData.Header.UserData1);
			if (request == null) return;
			int nNumBars = 0;

			try
			{
				// Stats replies complete at once, and the symbol's stats are marked done on every
				// path, which lets its normal history requests start in RequestDataThread.
				if (request.UsedForStats)
				{
					request.Symbol.ServerExchange = (NanexxTypes.enuExchanges)barData.CompInfo.Exchange;
					request.Completed = true;
					nNumBars = (int)barData.Header.NumBars;
					if (!(nNumBars > 0))
					{
						request.Symbol.StatsCompleted = true;
						request.Symbol.StatsPending = false;
						modUtilityMain.goRTTracing.TraceInfo("{0} ({1}) {2}-{3}: ProcessBarData - No daily stats received",
							request.Symbol.SymbolId, request.Symbol.VendorSymbolId,
							request.ServerStartDate, request.ServerEndDate);
						return;
					}
					if (barData.Data == IntPtr.Zero)
					{
						request.Symbol.StatsCompleted = true;
						request.Symbol.StatsPending = false;
						RTUtils.Log("{0} ({1}) {2}-{3}: ProcessBarData - No daily stats received - NULL DATA POINTER",
							request.Symbol.SymbolId, request.Symbol.VendorSymbolId,
							request.ServerStartDate, request.ServerEndDate);
						return;
					}

					int nCurDay;
					int nPrevDay;
					short nIndex = 0;
					bool bOutOfRange = false;
					bool bOvernight = false;
					double dPrevClose = barData.CompInfo.PrevClose;
					enuField[] oFields = new enuField[11];
					object[] oData = new object[11];
					NanexxTypes.NEXX_BType_BarRecordUnmanaged* barDataRecords = 
						(NanexxTypes.NEXX_BType_BarRecordUnmanaged*)barData.Data.ToPointer();

					// With 3 bars and a zero close on the last one, the current day is index 1 and
					// the previous close comes from index 0. Otherwise the current day is the last
					// bar and the previous close comes from CompInfo.
					if (barDataRecords[nNumBars - 1].Close == 0)
					{
						//During an overnight session the last record has a zero close; skip it.
						bOvernight = true;
						nCurDay = nNumBars - 2;
						nPrevDay = nNumBars - 3;

						modUtilityMain.goRTTracing.TraceInfo("{0} ({1}) ProcessBarData - Overnight flag set, NumBars={2}, CurDay={3}, PrevDay={4}",
							request.Symbol.SymbolId, request.Symbol.VendorSymbolId, nNumBars, nCurDay, nPrevDay);
						if (nPrevDay >= 0)
						{
							dPrevClose = barDataRecords[nPrevDay].Close;
						}
					}
					else
					{
						nCurDay = nNumBars - 1;
						nPrevDay = -1;

						modUtilityMain.goRTTracing.TraceInfo("{0} ({1}) ProcessBarData - Overnight NOT SET, NumBars={2}, CurDay={3}, PrevDay={4}",
							request.Symbol.SymbolId, request.Symbol.VendorSymbolId, nNumBars, nCurDay, nPrevDay);
					}

					// A negative index, as with a single overnight bar, or a zero close leaves the
					// six OHLC fields out.
					if (nCurDay < 0 || barDataRecords[nCurDay].Close == 0)
					{
						bOutOfRange = true;
					}
					else
					{
						oFields[0] = enuField.enuFieldOpen;
						oData[0] = barDataRecords[nCurDay].Open;
						oFields[1] = enuField.enuFieldHigh;
						oData[1] = barDataRecords[nCurDay].High;
						oFields[2] = enuField.enuFieldLow;
						oData[2] = barDataRecords[nCurDay].Low;
						oFields[3] = enuField.enuFieldLast;
						oData[3] = barDataRecords[nCurDay].Close;
						oFields[4] = enuField.enuFieldClose;
						oData[4] = barDataRecords[nCurDay].Close;
						oFields[5] = enuField.enuFieldVolume;
						oData[5] = barDataRecords[nCurDay].Volume;
					}
					if (bOutOfRange)
					{
						modUtilityMain.goRTTracing.TraceInfo("{0} ({1}) {2}-{3}: ProcessBarData - ZERO close price, daily stats not set",
							request.Symbol.SymbolId, request.Symbol.VendorSymbolId, request.ServerStartDate,
							request.ServerEndDate);
						nIndex = 0;
					}
					else
					{
						// Slots 0 to 5 hold the day's fields, so the rest start at 6; when out of
						// range they start at 0, which keeps the count right.
						nIndex = 6;
					}
					//sending this last, because an error may produce invalid stats.
					oFields[nIndex] = enuField.enuFieldPrevClose;
					oData[nIndex] = dPrevClose;
					nIndex++;

					oFields[nIndex] = enuField.enuField52WeekLow;
					oData[nIndex] = barData.CompInfo.Low52;
					nIndex++;
					oFields[nIndex] = enuField.enuField52WeekHigh;
					oData[nIndex] = barData.CompInfo.High52;
					nIndex++;
					// Without a server symbol, no daily state is seeded and the Net and NetPct
					// fields are not sent.
					if (request.Symbol.ServerSymbol == null)
					{
						RTUtils.Log("{0} ({1}): ProcessBarData - Server symbol object not set.", request.Symbol.SymbolId, request.Symbol.VendorSymbolId);
					}
					else if (!bOutOfRange)
					{
						// An overnight reply does not count as having the day's open, so
						// ProcessTrade can still set it from a later trade.
						request.Symbol.ServerSymbol.OpenPriceSet = !bOvernight;
						request.Symbol.ServerSymbol.OpenPrice = (double)oData[0];
						request.Symbol.ServerSymbol.HighPrice = (double)oData[1];
						request.Symbol.ServerSymbol.LowPrice = (double)oData[2];
						request.Symbol.ServerSymbol.LastPrice = (double)oData[3];
						request.Symbol.ServerSymbol.ClosePrice = (double)oData[3];
						if (request.Symbol.Type == enuSymbolType.enuSymbolTypeIndex)
							request.Symbol.ServerSymbol.Volume = 0;
						else
							request.Symbol.ServerSymbol.Volume = (uint)(long)oData[5];
						request.Symbol.ServerSymbol.PrevPrice = dPrevClose;
						// Net and NetPct are read from the server symbol after CalcNetChange, so
						// they must follow the PrevPrice assignment above.
						request.Symbol.ServerSymbol.CalcNetChange((double)oData[3]);
						modUtilityMain.goRTTracing.TraceInfo("{0} ({1}) ProcessBarData - OHLC SET. OpenPriceSet={2}, Open={3}, High={4}, Low={5}, Last={6}, Close={7}, PrevClose={8}, Volume={9}", 
							request.Symbol.SymbolId, request.Symbol.VendorSymbolId, request.Symbol.ServerSymbol.OpenPriceSet, request.Symbol.ServerSymbol.OpenPrice, 
							request.Symbol.ServerSymbol.HighPrice, request.Symbol.ServerSymbol.LowPrice, request.Symbol.ServerSymbol.LastPrice, 
							request.Symbol.ServerSymbol.ClosePrice, request.Symbol.ServerSymbol.PrevPrice, request.Symbol.ServerSymbol.Volume);
						//Depends on PrevClose and LastTrade (close).
						oFields[nIndex] = enuField.enuFieldNet;
						oData[nIndex] = request.Symbol.ServerSymbol.Net;
						nIndex++;
						oFields[nIndex] = enuField.enuFieldNetPct;
						oData[nIndex] = request.Symbol.ServerSymbol.NetPct;
						nIndex++;
					}
					// Published through the requesting client symbol, not the shared server
					// symbol.
					request.Symbol.PublishFields(moClient, request.Symbol.ClientId, nIndex, oFields, oData, false);
					request.Symbol.StatsCompleted = true;
					request.Symbol.StatsPending = false;
				}
				else
				{
					// A history reply with no data is only completed; the worker removes it
					// without publishing anything.
					if (barData.Data == IntPtr.Zero)
					{
						request.Completed = true;
						RTUtils.Log("{0} ({1}) {2}-{3}: ProcessBarData - No HISTORY RECEIVED - NULL DATA POINTER",
							request.Symbol.SymbolId, request.Symbol.VendorSymbolId, request.ServerStartDate, 
							request.ServerEndDate);
						return;
					}
					// The arrays are sized for every record, but only the first nNumBars entries
					// are filled and passed on.
					DateTime[] adLocalDates = new DateTime[barData.Header.NumBars];
					DateTime[] oLoadDates = new DateTime[barData.Header.NumBars];
					float[] oLoadOpens = new float[barData.Header.NumBars];
					float[] oLoadHighs = new float[barData.Header.NumBars];
					float[] oLoadLows = new float[barData.Header.NumBars];
					float[] oLoadCloses = new float[barData.Header.NumBars];
					float[] oLoadVolumes = new float[barData.Header.NumBars];
					DateTime oLocalDate = DateTime.Now;
					DateTime oDate;
					bool bOriginalRequestOkay;
					NanexxTypes.NEXX_BType_BarRecordUnmanaged* barDataRecords = 
						(NanexxTypes.NEXX_BType_BarRecordUnmanaged*)barData.Data.ToPointer();
					for (int n = 0; n < barData.Header.NumBars; n++)
					{
						// Records with a zero year are skipped without taking a slot.
						if (barDataRecords[n].Date.Year == 0)
							continue;
						oDate = new DateTime((int)barDataRecords[n].Date.Year, (int)barDataRecords[n].Date.Month,
							(int)barDataRecords[n].Date.Day, (int)barDataRecords[n].Hour, (int)barDataRecords[n].Min, 0);
						// Minute bars, and daily or longer bars of indexes (which
						// RequestNanexxData fetched as 30-minute bars), are converted to local
						// time; other bars keep the server date.
						if (request.Periodicity == enuPeriodicity.enuPeriodMinutes || 
							(request.Symbol.Type == enuSymbolType.enuSymbolTypeIndex && request.Periodicity >= enuPeriodicity.enuPeriodDaily))
						{
							oLocalDate = DateTimeToLocal(oDate);
						}
						else
						{
							oLocalDate = oDate;	
						}
						// Written before the zero-bar and range checks. Once the first bar is
						// kept, nNumBars is 1, so adLocalDates[0] ends as that first kept bar's
						// local time.
						adLocalDates[nNumBars] = oLocalDate;
						if (barDataRecords[n].Open == 0 && barDataRecords[n].High == 0 && barDataRecords[n].Low == 0 && barDataRecords[n].Close == 0)
						{
							//All equal zero for a Market Activity Code struct, which is not a bar.
							continue;
						}
						//Filter bars outside the requested range.
						bOriginalRequestOkay = !mbFilterBeforeStartDate || oDate >= request.ServerStartDate;
						// The range checks use the unconverted server time against the request's
						// server dates.
						if (bOriginalRequestOkay && mbFilterAfterEndDate && oDate > request.ServerEndDate)
						{
							bOriginalRequestOkay = false;
						}
						// Bars outside the range are still kept for internal requests, such as the
						// per-contract requests behind a continuous contract.
						if (!bOriginalRequestOkay && !request.InternalUse)
						{
							continue;
						}
						oLoadDates[nNumBars] = oLocalDate;
						oLoadOpens[nNumBars] = (float)barDataRecords[n].Open;
						oLoadHighs[nNumBars] = (float)barDataRecords[n].High;
						oLoadLows[nNumBars] = (float)barDataRecords[n].Low;
						oLoadCloses[nNumBars] = (float)barDataRecords[n].Close;
						//The last weekly bar may have a zero close; use the current close.
						if (request.Periodicity == enuPeriodicity.enuPeriodWeekly &&
							n == barData.Header.NumBars - 1 && oLoadCloses[nNumBars] == 0)
						{
							// The current close is used only when the server symbol has a nonzero
							// close.
							if (request.Symbol.ServerSymbol != null && 
								request.Symbol.ServerSymbol.ClosePrice != 0)
								oLoadCloses[nNumBars] = (float)request.Symbol.ServerSymbol.ClosePrice;
						}
						// Index volumes are zeroed for every periodicity except minutes and
						// periodicity 0.
						if (request.Symbol.Type == enuSymbolType.enuSymbolTypeIndex &&
							request.Periodicity != enuPeriodicity.enuPeriodMinutes && request.Periodicity != 0)
						{
							oLoadVolumes[nNumBars] = 0;
						}
						else
						{
							oLoadVolumes[nNumBars] = barDataRecords[n].Volume;
						}
						//Futures bars with only a close get the close as open, high and low.
						if (request.Periodicity != enuPeriodicity.enuPeriodMinutes && barData.Header.Symbol.StartsWith("/") && 
							oLoadOpens[nNumBars] == 0 && oLoadHighs[nNumBars] == 0 && oLoadLows[nNumBars] == 0)
							oLoadLows[nNumBars] = oLoadHighs[nNumBars] = oLoadOpens[nNumBars] = oLoadCloses[nNumBars];
						// Only kept bars advance the index, so the arrays stay packed.
						nNumBars++;
					}
					// When the settings say weekly data arrives newest first, only the filled part
					// of each array is reversed, so the client gets oldest first.
					if (nNumBars > 0 && request.Periodicity == enuPeriodicity.enuPeriodWeekly && mHistorySettings.WeeklyDataDesc)
					{
						Array.Reverse(oLoadDates, 0, nNumBars);
						Array.Reverse(oLoadOpens, 0, nNumBars);
						Array.Reverse(oLoadHighs, 0, nNumBars);
						Array.Reverse(oLoadLows,  0, nNumBars);
						Array.Reverse(oLoadCloses, 0, nNumBars);
						Array.Reverse(oLoadVolumes, 0, nNumBars);
					}
					bool bBarsAdded = request.AddBars(nNumBars, oLoadDates, oLoadOpens, oLoadHighs, oLoadLows, oLoadCloses, oLoadVolumes);

					// More is requested only for date-based requests that added bars and whose
					// start date is still before the first kept bar.
					bool bMoreData = !request.UseNumBarsRequested && nNumBars > 0 && bBarsAdded &&
						request.ServerStartDate < adLocalDates[0];
					if (bMoreData)
					{
						DateTime dt;
						// The next page ends at the first kept bar, shifted: index daily data by
						// −30 minutes +1 hour, minute data by −compression +1 hour. At compression
						// 5, a first bar at 10:00 gives 10:55.
						if (request.Symbol.Type == enuSymbolType.enuSymbolTypeIndex && request.Periodicity >= enuPeriodicity.enuPeriodDaily)
							dt = adLocalDates[0].AddMinutes(-30.0).AddHours(1);
						else
						{
							if (request.Periodicity == enuPeriodicity.enuPeriodMinutes)
								dt = adLocalDates[0].AddMinutes(-request.DownloadCompression).AddHours(1);
							else
								dt = adLocalDates[0];
						}

						// If the follow-up cannot be sent, the request completes with the bars
						// gathered so far.
						if (!RequestNanexxData(request, dt, true))
							request.Completed = true;
					}
					else
					{
						request.Completed = true;
					}
					// The whole history is published once, after the last page.
					if (request.Completed)
					{
						if (request.NumBarsReceived == 0)
						{
							modUtilityMain.goRTTracing.TraceInfo("{0} {1}/{2} {3}-{4} request completed (no data)",
								request.Symbol.SymbolId, request.Periodicity,
								request.Compression, request.ServerStartDate, request.ServerEndDate);
						}
						else
						{
							modUtilityMain.goRTTracing.TraceInfo("{0} {1}/{2} {3}-{4} ({5}-{6}) request completed",
								request.Symbol.SymbolId, request.Periodicity, request.Compression,
								request.ServerStartDate, request.ServerEndDate, 
								request.Date[0], request.Date[request.NumBarsReceived - 1]);
						}	
						request.PublishHistory(moClient, request);
					}
				}
			}
			catch (Exception e)
			{
				RTUtils.LogException(e, true);
				request.Completed = true;
			}
		}

		/// <summary>
		/// Publishes an error to every queued request whose vendor symbol matches the failing one,
		/// ignoring case. The queue is copied under the reader lock, and the errors are published
		/// after the lock is released.
		/// </summary>
		private void ProcessBarDataError(subMsgHistory nSubMsgHistory, string sSymbol)
		{
			DataRequest[] aRequests = null;

			mlistDataRequestsLock.AcquireReaderLock();
			try
			{
				if (mlistDataRequests.Count == 0)
				{
					return;
				}
				aRequests = new DataRequest[mlistDataRequests.Count];
				mlistDataRequests.Values.CopyTo(aRequests, 0);
			}
			finally
			{
				mlistDataRequestsLock.ReleaseReaderLock();
			}
			// A leading 'x' is stripped and only changes the log text.
			if (sSymbol[0] == 'x')
			{
				sSymbol = sSymbol.Substring(1);
				RTUtils.Log("{0}: not entitled for bar data ({1}).", sSymbol, nSubMsgHistory);
			}
			else
			{
				RTUtils.Log("{0}: bar data error ({1}).", sSymbol, nSubMsgHistory);
			}

			foreach (DataRequest request in aRequests)
			{
				if (String.Compare(request.Symbol.VendorSymbolId, sSymbol, true) == 0)
				{
					request.PublishError(moClient);
				}
			}
		}

		/// <summary>
		/// Converts an Eastern server time to the system time zone.
		/// </summary>
		private DateTime DateTimeToLocal(DateTime serverDateTime)
		{
			DateTime oLocalDateTime;

			oLocalDateTime = moServerTimeZone.ConvertDateTo(serverDateTime, moLocalTimeZone, true);
			return oLocalDateTime;
		}

		/// <summary>
		/// Looks up the server symbol by the numeric id the stream server assigned; returns null
		/// for unknown or released ids.
		/// </summary>
		private ServerSymbol GetServerSymbolByServerId(int serverId)
		{
			mlistSymbolsLock.AcquireReaderLock();
			try
			{
				ServerSymbol result;
				if (!mlistServerSymbolsByServerId.TryGetValue(serverId, out result))
				{
					return null;
				}
				return result;
			}
			finally
			{
				mlistSymbolsLock.ReleaseReaderLock();
			}
		}

		/// <summary>
		/// Looks up a client symbol by handle under the reader lock; returns null when the handle
		/// is not open.
		/// </summary>
		private Symbol GetSymbolObject(int clientHandle)
		{
			mlistSymbolsLock.AcquireReaderLock();
			try
			{
				Symbol result;
				if (!mlistSymbolsByHandle.TryGetValue(clientHandle, out result))
				{
					return null;
				}
				return result;
			}
			finally
			{
				mlistSymbolsLock.ReleaseReaderLock();
			}
		}

		/// <summary>
		/// Looks up by vendor symbol string, removing spaces first when the string starts with '.',
		/// as ProcessTrade does.
		/// </summary>
		private ServerSymbol GetServerSymbolBySymbolString(string sServerSymbol)
		{
			mlistSymbolsLock.AcquireReaderLock();
			try
			{
				ServerSymbol result;
				if (sServerSymbol[0] == '.') sServerSymbol = sServerSymbol.Replace(" ", "");
				if (!mlistServerSymbolsByServerSymbol.TryGetValue(sServerSymbol, out result))
				{
					return null;
				}
				return result;
			}
			finally
			{
				mlistSymbolsLock.ReleaseReaderLock();
			}
		}

		/// <summary>
		/// Finds a queued request by the id echoed back in UserData1; null once it has been
		/// removed.
		/// </summary>
		private DataRequest GetDataRequestObject(int requestId)
		{
			mlistDataRequestsLock.AcquireReaderLock();
			try
			{
				DataRequest result;

				if (!mlistDataRequests.TryGetValue(requestId, out result))
				{
					return null;
				}
				return result;
			}
			finally
			{
				mlistDataRequestsLock.ReleaseReaderLock();
			}
		}

		/// <summary>
		/// Called from RequestDataThread once a request is completed, canceled, invalid or failed.
		/// </summary>
		private void RemoveDataRequest(int requestId)
		{
			mlistDataRequestsLock.AcquireWriterLock();
			try
			{
				DataRequest request;

				if (mlistDataRequests.TryGetValue(requestId, out request))
				{
					mlistDataRequests.Remove(requestId);
				}
			}
			finally
			{
				mlistDataRequestsLock.ReleaseWriterLock();
			}
		}

		/// <summary>
		/// Only sets the canceled state on each request for the handle; removal happens on the
		/// worker's next pass.
		/// </summary>
		private void CancelDataRequests(int nSymbolClientId)
		{
			mlistDataRequestsLock.AcquireWriterLock();
			try
			{
				foreach (DataRequest request in mlistDataRequests.Values)
				{
					if (request.Symbol.ClientId == nSymbolClientId)
					{
						request.Cancel();
					}
				}
			}
			finally
			{
				mlistDataRequestsLock.ReleaseWriterLock();
			}
		}

		/// <summary>
		/// Maps a periodicity to the server's time frame string: "D", "W", "M", or the compression
		/// itself for minutes (5 becomes "5"). Other periodicities throw.
		/// </summary>
		private string TimeFrameToNanexx(enuPeriodicity nPeriod, short nCompression)
		{
			switch (nPeriod)
			{
				case enuPeriodicity.enuPeriodDaily:
					return "D";
				case enuPeriodicity.enuPeriodWeekly:
					return "W";
				case enuPeriodicity.enuPeriodMonthly:
					return "M";
				case enuPeriodicity.enuPeriodMinutes:
					return nCompression.ToString();
				default:
					throw new System.ApplicationException(string.Format(
						"Timeframe not supported: {0}/{1}", nPeriod, nCompression));
			}
		}

		/// <summary>
		/// Reverse of TimeFrameToNanexx; any string other than "D", "W" or "M" is parsed as a
		/// minute compression, so non-numeric text throws.
		/// </summary>
		private void TimeFrameFromNanexx(string sNanexxTimeframe, out enuPeriodicity nPeriod, out short nCompression)
		{
			switch (sNanexxTimeframe)
			{
				case "D":
					nPeriod = enuPeriodicity.enuPeriodDaily;
					nCompression = 1;
					break;
				case "W":
					nPeriod = enuPeriodicity.enuPeriodWeekly;
					nCompression = 1;
					break;
				case "M":
					nPeriod = enuPeriodicity.enuPeriodMonthly;
					nCompression = 1;
					break;
				default:
					nPeriod = enuPeriodicity.enuPeriodMinutes;
					nCompression = short.Parse(sNanexxTimeframe);
					break;
			}
		}

		/// <summary>
		/// Runs once both servers are ready. It empties the request queue and all four symbol maps,
		/// and clears mbFirstInitialize so later network errors schedule reconnects.
		/// </summary>
		private void HandleConnect()
		{
			mbFirstInitialize = false;
			mlistDataRequestsLock.AcquireWriterLock();
			try
			{
				mlistDataRequests.Clear();
			}
			finally
			{
				mlistDataRequestsLock.ReleaseWriterLock();
			}
			mlistSymbolsLock.AcquireWriterLock();
			try
			{
				mlistSymbolsByHandle.Clear();
				mlistHandlesBySymbolKey.Clear();
				mlistServerSymbolsByServerSymbol.Clear();
				mlistServerSymbolsByServerId.Clear();
			}
			finally
			{
				mlistSymbolsLock.ReleaseWriterLock();
			}
		}

		/// <summary>
		/// Queues history for a client handle. A continuous contract is split into one internal
		/// request per future contract, each subscribed back to the continuous contract. Any other
		/// symbol gets a single request. Returns false when the handle is unknown or no contracts
		/// are found.
		/// </summary>
		private bool QueueDataRequest(int nSymbolHandle, DateTime dStartDate, DateTime dEndDate, int nNumRecs,
			enuPeriodicity nPeriodicity, short nCompression, short nDownloadCompression,
			bool bDownloadPrePostMarketData, bool bUsedForStats, bool bUseNumBarsRequested,
			bool bUseEndDate)
		{
			Symbol symbol;
			string sKey;
			string sVendorSymbol_Nanexx;
			DateTime dFirstMonthDate;
			EldeLin.INSTradePeriodPC tpReference;

			Symbol ssymbol = GetSymbolObject(nSymbolHandle);
			if (ssymbol == null)
			{
				return false;
			}
			// Option daily requests go to the general log; all others go to the RT trace.
			if (ssymbol.Type == enuSymbolType.enuSymbolTypeOption && nPeriodicity == enuPeriodicity.enuPeriodDaily)
			{
				modOTError.Log("{0} {1}-{2} Queing option data request...",
					ssymbol.SymbolId, dStartDate, dEndDate);
			}
			else
			{
				modUtilityMain.goRTTracing.TraceInfo("{0} {1}/{2} {3}-{4} Queing OmniData RT data request...",
					ssymbol.SymbolId, nPeriodicity, nCompression, dStartDate, dEndDate);
			}
			// Stats requests for a continuous contract are not split; they go through the
			// single-request path below.
			if (!bUsedForStats && ssymbol.GetType() == typeof(ContinuousContract))
			{
				ContinuousContract cContract = (ContinuousContract)ssymbol;
				//Limit the start date to the earliest date with futures data.
				DateTime startDate = dStartDate;
				// The start date used to pick contracts is raised to the earliest futures date the
				// settings allow for intraday or daily data. The requests themselves still use the
				// original start date.
				if (nPeriodicity == enuPeriodicity.enuPeriodMinutes)
				{
					if (startDate < mHistorySettings.EarliestFuturesDateIntraday)
						startDate = mHistorySettings.EarliestFuturesDateIntraday;
				}
				else
				{
					if (startDate < mHistorySettings.EarliestFuturesDateDaily)
						startDate = mHistorySettings.EarliestFuturesDateDaily;
				}
				tpReference = moTradePeriodMgr.GetReference(ssymbol.SymbolId, ssymbol.Country, ssymbol.Exchange,
					enuPeriodicity.enuPeriodDaily, 1, enuNSTimeZone.enuTZSystem, null);
				// Contracts are chosen from 10 business days before the start to 45 business days
				// after the end.
				List<FutureContractInfo> listContracts = RTUtils.GetNecessaryContracts(
					modFuturesUtils.GetContinuousContractBase(ssymbol.SymbolId),
					cContract.TradingMonths, cContract.ContractExpirationRule, cContract.ContractRolloverRule, cContract.ContractFirstNoticeRule,
					tpReference, 
					CUtility.NextBusinessDate(startDate, -10), 
					CUtility.NextBusinessDate(dEndDate, 45));
				if (listContracts == null || listContracts.Count == 0)
				{
					RTUtils.Log("{0}: No future contracts for continuous contract.", ssymbol.SymbolId);
					return false;
				}
				cContract.SetRequestInfo(nPeriodicity, nCompression, listContracts, dStartDate, dEndDate);
				// For non-minute data, a continuous-contract request covering from the start date
				// to 6 months after the earliest daily date is added ahead of the per-contract
				// requests.
				if (!(nPeriodicity == enuPeriodicity.enuPeriodMinutes))
				{
					// With an earliest daily date of mid-January, this request ends in mid-July of
					// that year and is made only when the start date is before that.
					DateTime endDateForEarliestContract = mHistorySettings.EarliestFuturesDateDaily.AddMonths(6);
					if (dStartDate < endDateForEarliestContract)
					{
						//Request the continuous contract data from the oldest date up to
						//6 months after the earliest date where we can load data.
						DataRequest request = QueueDataRequest(cContract, dStartDate, endDateForEarliestContract,
							nNumRecs, nPeriodicity, nCompression, nDownloadCompression,
							bDownloadPrePostMarketData, bUsedForStats,
							bUseNumBarsRequested, bUseEndDate);
						request.InternalUse = true;
						if (request != null)
						{
							cContract.AddDataRequest(request);
							request.AddSubscriber(ssymbol.ClientId, cContract);
						}
					}
				}
				// Each contract gets a request ending at its expiration. Minute requests end no
				// later than one hour from now, and contracts that end before the earliest allowed
				// date are skipped.
				for (int n = 0; n < listContracts.Count; n++)
				{
					FutureContractInfo fci = listContracts[n];
					DateTime dEndDateForContract = fci.ExpirationDate;
					if (nPeriodicity == enuPeriodicity.enuPeriodMinutes && 
						dEndDateForContract > DateTime.Now.AddHours(1))
					{
						dEndDateForContract = DateTime.Now.AddHours(1);
					}
					if (nPeriodicity != enuPeriodicity.enuPeriodMinutes || !(dEndDateForContract < mHistorySettings.EarliestFuturesDateIntraday))
					{
						if (nPeriodicity == enuPeriodicity.enuPeriodMinutes || dEndDateForContract >= mHistorySettings.EarliestFuturesDateDaily)
						{
							sKey = Symbol.MakeKey(fci.Symbol, ssymbol.Country, ssymbol.Exchange, ssymbol.Type);
							sVendorSymbol_Nanexx = moVendorUtils.VendorSymbol(NANEXX_ID, NANEXX_NAME,
								fci.Symbol, ssymbol.Country, ssymbol.Exchange, ssymbol.Type);
							// Replace the month code digits with the two-digit contract year.
							if (sVendorSymbol_Nanexx.Length > 3)
							{
								// For a 6-character vendor symbol, the characters at indexes 3 and
								// 4 are removed and the two-digit year is inserted before the last
								// character. A contract year of 2011 puts "11" there.
								sVendorSymbol_Nanexx = sVendorSymbol_Nanexx.Remove(sVendorSymbol_Nanexx.Length - 3, 2);
								sVendorSymbol_Nanexx = sVendorSymbol_Nanexx.Insert(sVendorSymbol_Nanexx.Length - 1,
									(fci.ContractDate.Year - 2000).ToString("00"));
							}
							// Each request gets a new, unregistered FutureContract symbol, so
							// these symbols are not in the handle maps.
							mnLastSymbolHandle++;
							symbol = new FutureContract(mnLastSymbolHandle, sKey, fci.Symbol, sVendorSymbol_Nanexx,
								ssymbol.Country, ssymbol.Exchange, enuSymbolType.enuSymbolTypeFuture,
								fci.Commodity, fci.ExpirationDate);
							//Minute: start from the previous contract's roll date.
							if (nPeriodicity == enuPeriodicity.enuPeriodMinutes)
							{
								// A minute request starts 10 daily bars before the previous
								// contract's rollover date, or at the requested start if that date
								// is not before the requested end.
								if (n > 0)
								{
									dFirstMonthDate = tpReference.DateBarsAfter(listContracts[n - 1].RolloverDate, -10).Date;
									if (dFirstMonthDate >= dEndDate) dFirstMonthDate = dStartDate;
								}
								else
								{
									dFirstMonthDate = dStartDate;
								}
							}
							else
							{
								dFirstMonthDate = dStartDate;
							}
							// A contract whose end is before its start is only traced.
							if (dEndDateForContract >= dFirstMonthDate)
							{
								DataRequest request = QueueDataRequest(symbol, dFirstMonthDate, dEndDateForContract, nNumRecs, nPeriodicity,
									nCompression, nDownloadCompression, bDownloadPrePostMarketData,
									bUsedForStats, bUseNumBarsRequested, bUseEndDate);
								request.InternalUse = true;
								if (request != null)
								{
									cContract.AddDataRequest(request);
									request.AddSubscriber(ssymbol.ClientId, cContract);
								}
							}
							else
							{
								modUtilityMain.goRTTracing.TraceWarning("{0} {1}/{2} {3}-{4} invalid date sequence", 
									fci.Symbol, nPeriodicity, nCompression, dFirstMonthDate, dEndDateForContract);
							}
						}
					}
				}
				// Returns true even if no contract got a request.
				return true;
			}
			else
			{
				return QueueDataRequest(ssymbol, dStartDate, dEndDate, nNumRecs, nPeriodicity, nCompression, 
					nDownloadCompression, bDownloadPrePostMarketData, bUsedForStats, bUseNumBarsRequested, bUseEndDate) != null;
			}
		}

		/// <summary>
		/// Creates a request with the next id, converts its dates to server time and adds it to the
		/// queue. The date MinValue is kept as MinValue, meaning no date. The request is returned
		/// and is never null.
		/// </summary>
		private DataRequest QueueDataRequest(Symbol symbol, DateTime dStartDate, DateTime dEndDate, int nNumRecs,
			enuPeriodicity nPeriodicity, short nCompression, short nDownloadCompression,
			bool bDownloadPrePostMarketData, bool bUsedForStats, bool bUseNumBarsRequested, bool bUseEndDate)
		{
			DataRequest reqResult;

			mlistDataRequestsLock.AcquireWriterLock();
			try
			{
				mnLastDataRequestId++;
				DateTime dServerStart;
				if (dStartDate != DateTime.MinValue)
				{
					// Minute dates are converted from local to Eastern time. Other periodicities
					// use the local date alone, so no time zone shift can move a daily request to
					// the previous or next day.
					dServerStart = moServerTimeZone.ConvertDateFrom(dStartDate, moLocalTimeZone, true);
					if (nPeriodicity != enuPeriodicity.enuPeriodMinutes)
					{
						dServerStart = dStartDate.Date;
					}
				}
				else
				{
					dServerStart = DateTime.MinValue;
				}
				DateTime dServerEnd;
				if (dEndDate != DateTime.MinValue)
				{
					dServerEnd = moServerTimeZone.ConvertDateFrom(dEndDate, moLocalTimeZone, true);
					if (nPeriodicity != enuPeriodicity.enuPeriodMinutes)
					{
						dServerEnd = dEndDate.Date;
					}
				}
				else
				{
					dServerEnd = DateTime.MinValue;
				}

				DataRequest request = new DataRequest(mnLastDataRequestId, symbol,
					null, dStartDate, dServerStart, dEndDate, dServerEnd, nNumRecs, nPeriodicity, nCompression,
					nDownloadCompression, bDownloadPrePostMarketData, bUsedForStats, bUseNumBarsRequested, bUseEndDate);
				// Add throws on a duplicate id. Ids come only from the counter incremented under
				// this writer lock.
				mlistDataRequests.Add(mnLastDataRequestId, request);
				//Prevents pending requests from timing out while new requests are queued.
				foreach (DataRequest req in mlistDataRequests.Values)
					req.LastChecked = DateTime.Now;
				reqResult = request;
			}
			finally
			{
				mlistDataRequestsLock.ReleaseWriterLock();
			}
			return reqResult;
		}

		/// <summary>
		/// Builds the bar-data header for a request and sends it. dForceEndDate replaces the end
		/// date when paging backwards, and forceFullDay sets a lower limit on the bar count.
		/// Returns false for a vendor symbol containing spaces, for a request with neither a bar
		/// count nor a start date, or when the native call returns non-zero. On success it marks
		/// the request InProgress.
		/// </summary>
		private bool RequestNanexxData(DataRequest request, DateTime dForceEndDate, bool forceFullDay)
		{
			NEXX_BType_BarDataHeader oHeader;
			oHeader = new NEXX_BType_BarDataHeader();
			DateTime dEndDate;
			enuPeriodicity oPeriod = request.Periodicity;
			int nCompression = request.Compression;
			short nDownloadCompression = request.DownloadCompression;

			request.LastChecked = DateTime.Now;
			// Internal spaces make the request fail here; RequestDataThread then publishes an
			// error.
			if (request.Symbol.VendorSymbolId.Trim().Contains(" "))
			{
				RTUtils.Log("{0}->{1}: REQUEST DATA ERROR (invalid symbol).",
					request.Symbol.SymbolId, request.Symbol.VendorSymbolId);
				return false;
			}
			oHeader.Symbol = request.Symbol.VendorSymbolId;
			oHeader.RequestFlags = 1;
			if (oPeriod >= enuPeriodicity.enuPeriodWeekly)
			{
				oHeader.RequestFlags |= 2;
			}
			// The request id travels in UserData1 and comes back in the reply header, which is how
			// ProcessBarData finds the request.
			oHeader.UserData1 = request.Id;
			// Index requests for daily or longer data ask for 30-minute bars; ProcessBarData
			// converts those times to local time.
			if (!request.UsedForStats &&
				request.Symbol.Type == enuSymbolType.enuSymbolTypeIndex &&
				oPeriod >= enuPeriodicity.enuPeriodDaily)
			{
				//Request 30 minute intraday data instead.
				oPeriod = enuPeriodicity.enuPeriodMinutes;
				nCompression = 30;
				nDownloadCompression = 30;
				oHeader.MinutePeriod = TimeFrameToNanexx(oPeriod, (short)nCompression);
			}
			else
			{
				oHeader.MinutePeriod = TimeFrameToNanexx(oPeriod, nDownloadCompression);
			}
			// Minute requests carry a bar count and a stop date. Daily and longer requests carry a
			// date range or a bar count.
			if (oPeriod == enuPeriodicity.enuPeriodMinutes)
			{
				// A paging follow-up counts bars from the request start to the forced end.
				if (dForceEndDate != DateTime.MinValue)
				{
					if (request.UseNumBarsRequested) //EndDate or NumBarsRequested needs to be specified - not both
					{
						oHeader.NumBarsRequested = (uint)request.NumBarsRequested;
					}
					else
					{
						if (UseTradeSessions)
							oHeader.NumBarsRequested = CalcNumBarsTP(request.ServerStartDate, dForceEndDate,
								request.Symbol.SessionOpen, request.Symbol.SessionClose, nDownloadCompression, true);
						else
							oHeader.NumBarsRequested = CalcNumBars(request.ServerStartDate, dForceEndDate, nDownloadCompression, true);
						//Never request fewer bars than required to fill one day.
						if (forceFullDay)
						{
							// At compression 5 the lower limit is 1440 / 5 + 1 = 289 bars.
							uint nFullDayNumBars = (uint)((1440/nDownloadCompression) + 1);
							if (oHeader.NumBarsRequested < nFullDayNumBars)
							{
								oHeader.NumBarsRequested = nFullDayNumBars;
							}
						}
					}
					oHeader.StopDate.Year = (ushort)dForceEndDate.Year; //Required, even if NumBars specified.
					oHeader.StopDate.Month = (byte)dForceEndDate.Month;
					oHeader.StopDate.Day = (byte)dForceEndDate.Day;
					modUtilityMain.goRTTracing.TraceInfo("{0} ({1}) {2}/{3} ({4}) {5}-{6}({7}) NumBars={8} - requesting more data...", 
						request.Symbol.SymbolId, request.Symbol.VendorSymbolId,
						oPeriod, nCompression, oHeader.MinutePeriod,
						request.ServerStartDate, dForceEndDate, request.ServerEndDate, oHeader.NumBarsRequested);
				}
				else
				{
					if (request.UseNumBarsRequested)
					{
						oHeader.NumBarsRequested = (uint)request.NumBarsRequested;
						oHeader.StopDate.Year = (ushort)request.ServerEndDate.Year;
						oHeader.StopDate.Month = (byte)request.ServerEndDate.Month;
						oHeader.StopDate.Day = (byte)request.ServerEndDate.Day;
					}
					else
					{
						// With trade sessions, the first minute request uses the client's record
						// count instead of computing one.
						if (UseTradeSessions)
							oHeader.NumBarsRequested = (uint)request.NumBarsRequested;
						else
						{
							oHeader.NumBarsRequested = CalcNumBars(request.ServerStartDate,
								request.ServerEndDate, nDownloadCompression, true);
							// The computed first request is limited to 10000 bars; later pages
							// come through ProcessBarData's follow-ups.
							if (oHeader.NumBarsRequested > 10000)
							{
								oHeader.NumBarsRequested = 10000;
							}
						}
					}
					modUtilityMain.goRTTracing.TraceInfo("{0} ({1}) {2}/{3} ({4}) {5}-{6} NumBars={7} - requesting initial data...", 
						request.Symbol.SymbolId, request.Symbol.VendorSymbolId,
						request.Periodicity, nCompression, oHeader.MinutePeriod,
						request.ServerStartDate,
						request.ServerEndDate, oHeader.NumBarsRequested);
				}
				// Exact start and stop times are sent only for an end-dated request whose forced
				// end falls on the start day. Otherwise the symbol's session hours bound each day.
				if (request.UseEndDate && dForceEndDate != DateTime.MinValue && dForceEndDate.Date == request.ServerStartDate.Date)
				{
					oHeader.StartHour = (byte)(request.ServerStartDate.Hour);
					oHeader.StartMin = (byte)(request.ServerStartDate.Minute);
					oHeader.StopHour = (byte)(dForceEndDate.Hour);
					oHeader.StopMin = (byte)(dForceEndDate.Minute);
				}
				else
				{
					oHeader.StartHour = (byte)(request.Symbol.SessionOpen.Hours);
					oHeader.StartMin = (byte)(request.Symbol.SessionOpen.Minutes);
					oHeader.StopHour = (byte)(request.Symbol.SessionClose.Hours);
					oHeader.StopMin = (byte)(request.Symbol.SessionClose.Minutes);
				}
			}
			else
			{
				// With both dates set, the bar count is 0 and the range decides what comes back.
				if (request.ServerStartDate != DateTime.MinValue && request.ServerEndDate != DateTime.MinValue)
				{
					oHeader.NumBarsRequested = 0;

					oHeader.StartDate = new NanexxTypes.NEXX_NXXType_SmallDate((ushort)request.ServerStartDate.Year, (byte)request.ServerStartDate.Month,
						(byte)request.ServerStartDate.Day);
					if (dForceEndDate != DateTime.MinValue)
					{
						dEndDate = dForceEndDate;
					}
					else
					{
						dEndDate = request.ServerEndDate;
					}
					// A monthly request's end is moved one month later, but no later than now.
					if (oPeriod == enuPeriodicity.enuPeriodMonthly)
					{
						dEndDate = dEndDate.AddMonths(1);
						if (dEndDate > DateTime.Now)
							dEndDate = DateTime.Now;
					}
					oHeader.StopDate = new NanexxTypes.NEXX_NXXType_SmallDate((ushort)dEndDate.Year, (byte)dEndDate.Month,
						(byte)dEndDate.Day);
					modUtilityMain.goRTTracing.TraceInfo("{0} ({1}) {2}/{3} ({4}) {5}-{6} requesting daily/weekly data (valid dates)...",
						request.Symbol.SymbolId, request.Symbol.VendorSymbolId,
						oPeriod, nCompression, oHeader.MinutePeriod, request.ServerStartDate,
						dEndDate);
				}
				else
				{
					// Without a full date range, the client's record count is used. A count of 0
					// together with an empty start date is rejected by the check below.
					oHeader.NumBarsRequested = (uint)request.NumBarsRequested;
					modUtilityMain.goRTTracing.TraceInfo("{0} ({1}) {2}/{3} ({4}) NumBars={5} requesting daily/weekly data (invalid dates)...",
						request.Symbol.SymbolId, request.Symbol.VendorSymbolId,
						oPeriod, nCompression, oHeader.MinutePeriod,
						request.NumBarsRequested);
				}
			}
			// With no count and no start date, there is nothing to request.
			if (oHeader.NumBarsRequested == 0 && oHeader.StartDate.Year == 0)
			{
				return false;
			}
			int rc = NanexxHistory.NEXX_BDClient_GetBarData(ref oHeader, request.Id, 0);
			if (rc != 0)
			{
				return false;
			}
			request.InProgress = true;
			return true;
		}

		/// <summary>
		/// Background worker. Every 10 ms it checks the history heartbeat, copies the queue and,
		/// for each request: removes finished ones, starts waiting ones, and retries or closes ones
		/// that have timed out. It idles while the history server is disconnected, so queued
		/// requests wait through reconnects.
		/// </summary>
		public void RequestDataThread()
		{
			try
			{
				uint nRequestsInProgress = 0;
				bool bDelete;
				DataRequest[] aRequests = null;
				DataRequest request;
				DateTime dLocalServerTime = DateTime.MinValue;
				DateTime dResetTime = DateTime.MinValue;
				try
				{
					while (!Terminating)
					{
						Thread.Sleep(10);
						if (!HistoryServerConnected)
						{
							//Keep the bar data queue while we reconnect.
							continue;
						}
						// If no minute tick has arrived for more than 2 minutes, the history
						// server is reconnected with its queue kept. Between 00:00 and 00:15
						// server time this is only logged. The heartbeat time is reset either way,
						// so the check runs again only after another 2 minutes.
						if (mdLastMinuteTickReceived != DateTime.MinValue && 
							DateTime.Now.Subtract(mdLastMinuteTickReceived).TotalMinutes > 2)
						{
							dLocalServerTime = moServerTimeZone.ConvertDateFrom(DateTime.Now, moLocalTimeZone, true);
							if (dLocalServerTime.Hour == 0 && dLocalServerTime.Minute < 15)
							{
								RTUtils.Log("Didn't receive minute tick notifications from the bar data server. Last received at {0}. Ignored, midnight roll.",
									mdLastMinuteTickReceived);
							}
							else
							{
								RTUtils.Log("Didn't receive minute tick notifications from the bar data server. Last received at {0}. Reconnecing...",
									mdLastMinuteTickReceived);
								ConnectHistoryServer(string.Empty, false);
							}
							mdLastMinuteTickReceived = DateTime.Now;
						}
						// The queue is copied under the reader lock, and the loop works on the
						// copy.
						mlistDataRequestsLock.AcquireReaderLock();
						try
						{
							if (mlistDataRequests.Count == 0)
							{
								continue;
							}
							aRequests = new DataRequest[mlistDataRequests.Count];
							mlistDataRequests.Values.CopyTo(aRequests, 0);
						}
						finally
						{
							mlistDataRequestsLock.ReleaseReaderLock();
						}
						foreach (DataRequest oRequestTemp in aRequests)
						{
							if (Terminating || !HistoryServerConnected)
							{
								break;
							}
							request = oRequestTemp;
							bDelete = false;
							// nRequestsInProgress is decremented for each finished request, but
							// never below 0.
							if (request.Completed || request.Canceled || request.Invalid || request.Symbol.Invalid)
							{
								bDelete = true;
								if (nRequestsInProgress != 0) nRequestsInProgress--;
							}
							else if (!request.InProgress && 
								(request.UsedForStats || request.InternalUse || request.Symbol.StatsCompleted))
							{
								// Requests for symbols with above-lowest event priority always
								// start. Others start only while fewer than 4 requests are in
								// progress. A request also waits until its symbol's daily stats
								// are done, unless it is a stats or internal request.
								if (modUtilityMain.goEventProcessingManager.GetEventPriority(request.Symbol.ClientId) != enuEventPriority.enuPriorityLowest
									|| nRequestsInProgress < MAX_ACTIVE_DATA_REQUESTS)
								{
									// The reader lock is held while the request is sent, so
									// ClearDataRequestsQueue and RemoveDataRequest cannot change
									// the queue during the send.
									mlistDataRequestsLock.AcquireReaderLock();
									try
									{
										if (Terminating || !HistoryServerConnected)
										{
											break;
										}
										// Internal and end-dated requests send their server end
										// date as the forced end; the others send MinValue, so
										// RequestNanexxData builds an initial request.
										if (RequestData(request, 
											(request.InternalUse || request.UseEndDate) ? request.ServerEndDate : DateTime.MinValue, 
											false))
										{
											request.LastChecked = DateTime.Now;
											nRequestsInProgress++;
										}
										else
										{
											// A request that cannot be sent is completed with an
											// error and removed on this pass.
											request.LastChecked = DateTime.Now;
											request.Completed = true;
											request.PublishError(moClient);
											bDelete = true;
										}
									}
									finally
									{
										mlistDataRequestsLock.ReleaseReaderLock();
									}
								}
							}
							else if (DateTime.Now.Subtract(request.LastChecked).TotalSeconds > m_dataRequestTimeout)
							{
								// A request in progress with no activity for more than
								// m_dataRequestTimeout seconds is handled by trial count. Between
								// 00:00 and 00:15 server time it is left pending.
								dLocalServerTime = moServerTimeZone.ConvertDateFrom(DateTime.Now, moLocalTimeZone, true);
								if (dLocalServerTime.Hour == 0 && dLocalServerTime.Minute < 15)
								{
									if (modUtilityMain.goRTTracing.TraceVerboseEnabled())
									{
										RTUtils.Log("{0} {1}/{2} {3}-{4} still pending, but don't close it (midnight rollover).",
											request.Symbol.SymbolId, request.Periodicity, request.Compression,
											request.ServerStartDate, request.ServerEndDate);
									}
								}
								else
								{
									request.LastChecked = DateTime.Now;
									// First timeout: trial 1, resend. Second: trial 2, reconnect
									// the history server. Third: trial 3, mark invalid and remove.
									if (++request.NumTrials < 2)
									{
										RTUtils.Log("{0} {1}/{2} {3}-{4} still pending after 30 seconds and {5} trials (LastMinTick at {6}). Retrying...",
											request.Symbol.SymbolId, request.Periodicity, request.Compression,
											request.ServerStartDate, request.ServerEndDate, request.NumTrials, mdLastMinuteTickReceived);
										request.InProgress = false;
									}
									else if (request.NumTrials < 3)
									{
										// At most one forced reconnect per minute. A second
										// request timing out within that minute is resent instead.
										if (DateTime.Now.Subtract(dResetTime).TotalMinutes > 1)
										{
											RTUtils.Log("{0} {1}/{2} {3}-{4} still pending after 30 seconds and {5} trials (LastMinTick at {6}). Forcing a reconnect to the bar data server...",
												request.Symbol.SymbolId, request.Periodicity, request.Compression,
												request.ServerStartDate, request.ServerEndDate, request.NumTrials, mdLastMinuteTickReceived);
											request.Symbol.GeneratedServerReconnect = true;
											ConnectHistoryServer(string.Empty, false); //will stop all requests and then reconnect
											dResetTime = DateTime.Now;
										}
										else
										{
											RTUtils.Log("{0} {1}/{2} {3}-{4} still pending after 30 seconds and {5} trials (LastMinTick at {6}). Don't try to reconnect, just did.",
												request.Symbol.SymbolId, request.Periodicity, request.Compression,
												request.ServerStartDate, request.ServerEndDate, request.NumTrials, mdLastMinuteTickReceived);
											request.InProgress = false;
										}
									}
									else
									{
										RTUtils.Log("{0} {1}/{2} {3}-{4} still pending after 30 seconds and {5} trials (LastMinTick at {6}). Forced close.",
											request.Symbol.SymbolId, request.Periodicity, request.Compression,
											request.ServerStartDate, request.ServerEndDate, request.NumTrials, mdLastMinuteTickReceived);
										request.Invalid = true;
										bDelete = true;
									}
								}
							}
							// Removed by id from the live queue, not from the copy.
							if (bDelete)
							{
								RemoveDataRequest(request.Id);
							}
						}
					}
				}
				catch (Exception e)
				{
					RTUtils.LogException(e, true);
				}
			}
			catch (Exception e)
			{
				modOTError.LogError(e, e.GetHashCode(), e.Message, e.StackTrace, true);
			}
		}

		/// <summary>
		/// Options are downloaded through the separate download object for non-minute data only.
		/// Option minute requests return false, which makes the worker publish an error.
		/// </summary>
		private bool RequestData(DataRequest request, DateTime endDate, bool forceFullDay)
		{
			if (request.Symbol.Type == enuSymbolType.enuSymbolTypeOption)
			{
				if (!(request.Periodicity == enuPeriodicity.enuPeriodMinutes))
					return DownloadOptionsData(request, endDate);
				else
					return false;
			}
			else
				return RequestNanexxData(request, endDate, forceFullDay);
		}

		/// <summary>
		/// Downloads option bars synchronously through modUtilityMain.goOmniDataDownload, adds
		/// them, publishes the history and completes the request, all before returning true. Every
		/// failure publishes an error and returns false.
		/// </summary>
		private bool DownloadOptionsData(DataRequest request, DateTime endDate)
		{
			short nNumBars = 0;
			DateTime[] oDates = null;
			float[] oOpens = null;
			float[] oHighs = null;
			float[] oLows = null;
			float[] oCloses = null;
			float[] oVolumes = null;
			float[] oOpenInterests = null;

			if (modUtilityMain.goOmniDataDownload == null)
			{
				request.PublishError(moClient);
				return false;
			}

			try
			{
				// A missing start means the first day of 1990, and a missing end means now. The
				// endDate argument is replaced by the request's own local end date.
				DateTime dStartDate =
					request.LocalStartDate == DateTime.MinValue ? new DateTime(1990, 1, 1) : request.LocalStartDate;
				endDate = request.LocalEndDate == DateTime.MinValue ? DateTime.Now : request.LocalEndDate;

				modOTError.Log("{0} {1}-{2} Downloading option data...", 
					request.Symbol.SymbolId, dStartDate, endDate);
				if (!modUtilityMain.goOmniDataDownload.DownloaHistory(request.Symbol.OmniDataSymbolId, request.Symbol.Country,
					request.Symbol.Exchange, request.Symbol.Type, dStartDate, endDate, ref nNumBars, ref oDates,
					ref oOpens, ref oHighs, ref oLows, ref oCloses, ref oVolumes, ref oOpenInterests))
				{
					modOTError.Log("{0} ({1}) {2}/{3} {4}-{5} error: Failed to download ooptions historical data from OmniData server.", 
						request.Symbol.SymbolId, request.Symbol.OmniDataSymbolId,
						request.Periodicity, request.Compression, dStartDate, endDate);
					request.PublishError(moClient);
					return false;
				}
				if (nNumBars > 0)
					modOTError.Log(string.Format("{0}: Downloaded {1} bars for {2} to {3} (actual {4} - {5})", request.Symbol.SymbolId, nNumBars, dStartDate,
						endDate, oDates[0], oDates[nNumBars - 1]));
				else
					modOTError.Log(string.Format("{0}: NO DATA Downloadeded.", request.Symbol.SymbolId));
				// Publishes directly, not through ProcessBarData, so no paging is done for
				// options.
				request.AddBars(nNumBars, oDates, oOpens, oHighs, oLows, oCloses, oVolumes);
				request.PublishHistory(moClient, request);
				request.Completed = true;
				return true;
			}
			catch (Exception e)
			{
				request.PublishError(moClient);
				modOTError.Log("{0} ({1}) {2}/{3} {4}-{5} error downloading option historical data: {6}.", 
					request.Symbol.SymbolId, request.Symbol.OmniDataSymbolId, 
					request.Periodicity, request.Compression,
					request.ServerStartDate, request.ServerEndDate, e.Message);
				return false;
			}
		}

		/// <summary>
		/// Empties the queue without publishing anything to the client.
		/// </summary>
		private void ClearDataRequestsQueue()
		{
			mlistDataRequestsLock.AcquireWriterLock();
			try
			{
				mlistDataRequests.Clear();
			}
			finally
			{
				mlistDataRequestsLock.ReleaseWriterLock();
			}
		}

		/// <summary>
		/// Cancels every symbol's requests, empties all four symbol maps and the pending interest
		/// queue. Locks are taken in this order: symbols, then data requests (inside
		/// CancelDataRequests), then the interest queue.
		/// </summary>
		private void ClearSymbols()
		{
			mlistSymbolsLock.AcquireWriterLock();
			try
			{
				foreach (Symbol client in mlistSymbolsByHandle.Values)
				{
					CancelDataRequests(client.ClientId);
				}
				mlistHandlesBySymbolKey.Clear();
				mlistSymbolsByHandle.Clear();
				mlistServerSymbolsByServerSymbol.Clear();
				mlistServerSymbolsByServerId.Clear();
				moSetDelInterestLock.AcquireWriterLock();
				try
				{
					moSetInterestSymbolsBySymbolId.Clear();
				}
				finally
				{
					moSetDelInterestLock.ReleaseWriterLock();
				}
			}
			finally
			{
				mlistSymbolsLock.ReleaseWriterLock();
			}
		}

		/// <summary>
		/// Timer-driven reconnect. It does nothing when already connected or after a
		/// non-recoverable error. Otherwise it clears all state, terminates and runs a synchronous
		/// InitializeInternal. If that did not connect, it schedules itself again after a random 10
		/// to 30 seconds.
		/// </summary>
		public void Reconnect()
		{
			try
			{
				try
				{
					if (Connected)
					{
						RTUtils.Log("Reconnect timer: already connected.");
						return;
					}
					if (NonRecoverableError)
					{
						RTUtils.Log("Reconnect timer: non-recoverable error, reconnect canceled.");
						return;
					}
					RTUtils.Log("Reconnect timer: trying to reconnect to the data feed...");
					// Symbols and requests are cleared before teardown, so the client has to open
					// its symbols again after reconnecting.
					ClearSymbols();
					ClearDataRequestsQueue();
					TerminateInternal();
					InitializeInternal(true, true);
					if (!Connected && !NonRecoverableError && !Terminated && !Terminating)
					{
						if (moReconnectTimer != null)
						{
							RTUtils.DisposeTimer("ReconnectTimer", moReconnectTimer, 5000);
							moReconnectTimer = null;
						}
						// RandomNumber includes both ends, so the delay is 10,000 to 30,000 ms.
						int nPeriod = RandomNumber(10, 30) * 1000;
						moReconnectTimer = new Timer(new TimerCallback(ReconnectTimer), null, nPeriod, Timeout.Infinite);
					}
				}
				catch (Exception e)
				{
					RTUtils.LogException(e, true);
				}
			}
			catch (Exception e)
			{
				modOTError.LogError(e, e.GetHashCode(), e.Message, e.StackTrace, true);
			}
		}

		/// <summary>
		/// Common network-error path for both servers. It logs, records the first error for that
		/// server, and, unless a fatal error, terminate, initialize or first connect is in
		/// progress, it notifies the client, tears the session down asynchronously and schedules a
		/// reconnect. The reconnect lock keeps two callbacks from scheduling at once.
		/// </summary>
		private void HandleNetworkError(enuServerType nServerType, string sServerDesc, 
			NanexxTypes.subMsgAdmin subMsg, int nSymCount)
		{
			mLockReconnect.AcquireWriterLock();
			try
			{
				string sMessage = AdminSubmessageToString(nServerType, sServerDesc, subMsg, nSymCount);
				RTUtils.Log(sMessage);
				SetLastError(nServerType, AdminSubmessageToRTErrorCode(nServerType, subMsg));
				// During the first connect the error is only recorded. The connect loops move on
				// to the next server through the failed flags instead.
				if (!NonRecoverableError && !Terminating && !Initializing && !mbFirstInitialize)
				{
					OnStatusMessage(sMessage);
					if (moReconnectTimer != null)
					{
						RTUtils.DisposeTimer("ReconnectTimer", moReconnectTimer, 5000);
						moReconnectTimer = null;
					}
					if (Connected)
					{
						Connected = false;
						RTUtils.Log("Disconnect sent due to network error and trying to reconnect.");
						OnDisconnect(GetLastError(nServerType));
					}
					// Termination is deferred to a timer because this runs inside a server
					// callback.
					TerminateAsynch();
					int nPeriod = RandomNumber(10, 30) * 1000;
					moReconnectTimer = new Timer(new TimerCallback(ReconnectTimer), null, nPeriod, Timeout.Infinite);
				}
			}
			finally
			{
				mLockReconnect.ReleaseWriterLock();
			}
		}

		/// <summary>
		/// Only the first error after a reset is kept. Success codes are ignored, so a later error
		/// does not replace the original cause.
		/// </summary>
		private void SetLastError(enuServerType nServerType, enuErrorCode nError)
		{
			if (nError == enuErrorCode.enuSuccess) return;
			if (nServerType == enuServerType.enuStream)
			{
				if (mnStreamLastError == enuErrorCode.enuSuccess)
				{
					mnStreamLastError = nError;
				}
			}
			else
			{
				if (mnHistoryLastError == enuErrorCode.enuSuccess)
				{
					mnHistoryLastError = nError;
				}
			}
		}

		/// <summary>
		/// With nothing recorded, the unknown error for that server is returned.
		/// </summary>
		private enuErrorCode GetLastError(enuServerType nServerType)
		{
			if (nServerType == enuServerType.enuStream)
				return mnStreamLastError != enuErrorCode.enuSuccess ? mnStreamLastError : enuErrorCode.enuErrorStreamingServerUnknown;
			else
				return mnHistoryLastError != enuErrorCode.enuSuccess ? mnHistoryLastError : enuErrorCode.enuErrorHistoryServerUnknown;
		}

		/// <summary>
		/// Builds the log and status text for an admin message. Codes not listed get a generic
		/// "Unknown error" text with the numeric code.
		/// </summary>
		private string AdminSubmessageToString(enuServerType nServerType, string sServerDesc, NanexxTypes.subMsgAdmin nSubMsg, int nSymCount)
		{
			switch (nSubMsg)
			{
				case NanexxTypes.subMsgAdmin.NEXX_NXX_DISCONNECT:
					return string.Format("{0} server: Disconnected or lost connection.", sServerDesc);
				case NanexxTypes.subMsgAdmin.NEXX_NXX_CONNECTIONERROR:
					return string.Format("{0} server: Connection error.", sServerDesc);
				case NanexxTypes.subMsgAdmin.NEXX_NXX_INITSPIN:
					return string.Format("{0} server: Init spin.", sServerDesc);
				case NanexxTypes.subMsgAdmin.NEXX_NXX_MIDNIGHTROLL:
					return string.Format("{0} server: Midnight roll.", sServerDesc);
				case NanexxTypes.subMsgAdmin.NEXX_NXX_CORESTART:
					return string.Format("{0} server: Core start.", sServerDesc);
				case NanexxTypes.subMsgAdmin.NEXX_NXX_CORESTOP:
					return string.Format("{0} server: Core stop.", sServerDesc);
				case NanexxTypes.subMsgAdmin.NEXX_NXX_CRCERROR:
					return string.Format("{0} server: CRC error. Symbol count={1}", sServerDesc, nSymCount);
				case NanexxTypes.subMsgAdmin.NEXX_NXX_DROPPACKETERROR:
					return string.Format("{0} server: Drop packet error. Symbol count={1}", sServerDesc, nSymCount);
				case NanexxTypes.subMsgAdmin.NEXX_NXX_DATALENERROR:
					return string.Format("{0} server: Data length error. Symbol count={1}", sServerDesc, nSymCount);
				case NanexxTypes.subMsgAdmin.NEXX_NXX_DROPREQUESTOUTERROR:
					return string.Format("{0} server: drop request OUT error. Symbol count={1}", sServerDesc, nSymCount);
				case NanexxTypes.subMsgAdmin.NEXX_NXX_DROPREQUESTINERROR:
					return string.Format("{0} server: drop request IN error. Symbol count={1}", sServerDesc, nSymCount);
				case NanexxTypes.subMsgAdmin.NEXX_NXX_SLAVERETRYCONNECTION:
					return string.Format("{0} server: data manager has been disconnected from the server.", sServerDesc);
				case NanexxTypes.subMsgAdmin.NEXX_NXX_SERVERFULL:
					return string.Format("{0} server: server full.", sServerDesc);
				case NanexxTypes.subMsgAdmin.NEXX_NXX_STACKFULL:
					return string.Format("{0} server: stack full.", sServerDesc);
				default:
					return string.Format("{0} server: Unknown error ({1}).", sServerDesc, nSubMsg);
			}
		}

		/// <summary>
		/// Maps an admin message to the stream or history form of the error code. Codes not listed
		/// map to that server's unknown error.
		/// </summary>
		private enuErrorCode AdminSubmessageToRTErrorCode(enuServerType nServerType, NanexxTypes.subMsgAdmin nSubMsg)
		{
			switch (nSubMsg)
			{
				case NanexxTypes.subMsgAdmin.NEXX_NXX_DISCONNECT:
					return nServerType == enuServerType.enuStream ? enuErrorCode.enuErrorDisconnectedFromStreamingServer : enuErrorCode.enuErrorDisconnectedFromHistoryServer;
				case NanexxTypes.subMsgAdmin.NEXX_NXX_CONNECTIONERROR:
					return nServerType == enuServerType.enuStream ? enuErrorCode.enuErrorStreamingServerConnection : enuErrorCode.enuErrorHistoryServerConnection;
				case NanexxTypes.subMsgAdmin.NEXX_NXX_CRCERROR:
					return nServerType == enuServerType.enuStream ? enuErrorCode.enuErrorStreamingServerCRC : enuErrorCode.enuErrorHistoryServerCRC;
				case NanexxTypes.subMsgAdmin.NEXX_NXX_DROPPACKETERROR:
					return nServerType == enuServerType.enuStream ? enuErrorCode.enuErrorStreamingServerDropPacket : enuErrorCode.enuErrorHistoryServerDropPacket;
				case NanexxTypes.subMsgAdmin.NEXX_NXX_DATALENERROR:
					return nServerType == enuServerType.enuStream ? enuErrorCode.enuErrorStreamingServerDataLen : enuErrorCode.enuErrorHistoryServerDataLen;
				case NanexxTypes.subMsgAdmin.NEXX_NXX_DROPREQUESTOUTERROR:
					return nServerType == enuServerType.enuStream ? enuErrorCode.enuErrorStreamingServerDropRequestOut : enuErrorCode.enuErrorHistoryServerDropRequestOut;
				case NanexxTypes.subMsgAdmin.NEXX_NXX_DROPREQUESTINERROR:
					return nServerType == enuServerType.enuStream ? enuErrorCode.enuErrorStreamingServerDropRequestIn : enuErrorCode.enuErrorHistoryServerDropRequestIn;
				case NanexxTypes.subMsgAdmin.NEXX_NXX_SLAVERETRYCONNECTION:
					return nServerType == enuServerType.enuStream ? enuErrorCode.enuErrorStreamingServerSlaveRetryConnection : enuErrorCode.enuErrorHistoryServerSlaveRetryConnection;
				case NanexxTypes.subMsgAdmin.NEXX_NXX_SERVERFULL:
					return nServerType == enuServerType.enuStream ? enuErrorCode.enuErrorStreamingServerServerFull : enuErrorCode.enuErrorHistoryServerServerFull;
				case NanexxTypes.subMsgAdmin.NEXX_NXX_STACKFULL:
					return nServerType == enuServerType.enuStream ? enuErrorCode.enuErrorStreamingServerStackFull : enuErrorCode.enuErrorHistoryServerStackFull;
				case NanexxTypes.subMsgAdmin.NEXX_NXX_FORMATERROR:
				case NanexxTypes.subMsgAdmin.NEXX_NXX_INTERESTERROR:
				case NanexxTypes.subMsgAdmin.NEXX_NXX_SLAVERECONNECT:
				case NanexxTypes.subMsgAdmin.NEXX_NXX_SLAVEMEMORYFAIL:
				default:
					return nServerType == enuServerType.enuStream ? enuErrorCode.enuErrorStreamingServerUnknown : enuErrorCode.enuErrorHistoryServerUnknown;
			}
		}

		/// <summary>
		/// The private properties below wrap volatile fields that the callbacks, connect threads,
		/// timers and worker thread read and write without locks.
		/// </summary>
		private bool Initializing
		{
			get { return mbInitializing; }
			set { mbInitializing = value; }
		}

		private bool Terminating
		{
			get { return mbTerminating; }
			set { mbTerminating = value; }
		}

		private bool Terminated
		{
			get { return mbTerminated; }
			set { mbTerminated = value; }
		}

		private bool StreamServerConnected
		{
			get { return mbStreamServerConnected; }
			set { mbStreamServerConnected = value; }
		}

		private bool StreamServerConnectFailed
		{
			get { return mbStreamServerConnectFailed; }
			set { mbStreamServerConnectFailed = value; }
		}

		private bool HistoryServerConnectFailed
		{
			get { return mbHistoryServerConnectFailed; }
			set { mbHistoryServerConnectFailed = value; }
		}

		private bool StreamProgrammaticDisconnect
		{
			get { return mbStreamProgrammaticDisconnect; }
			set { mbStreamProgrammaticDisconnect = value; }
		}

		private bool HistoryProgrammaticDisconnect
		{
			get { return mbHistoryProgrammaticDisconnect; }
			set { mbHistoryProgrammaticDisconnect = value; }
		}

		private bool HistoryServerConnected
		{
			get { return mbHistoryServerConnected; }
			set { mbHistoryServerConnected = value; }
		}

		private bool Connected
		{
			get { return mbConnected; }
			set { mbConnected = value; }
		}

		private bool NonRecoverableError
		{
			get { return mbNonRecoverableError; }
			set { mbNonRecoverableError = value; }
		}

		/// <summary>
		/// Sends one interest request and blocks until the acknowledgement, terminate, or the
		/// timeout. Returns false with timeout false for a symbol containing spaces (which is also
		/// marked invalid) or for a rejected call. Returns false with timeout true on timeout,
		/// after raising a symbol error. A terminate signal returns true without recording the
		/// interest.
		/// </summary>
		private bool SetServerInterest(Symbol symbol, byte interest, out bool timeout)
		{
			int rc;
			WaitHandle[] eventsToWaitFor = new WaitHandle[2];
			eventsToWaitFor[0] = meventTerminate;
			eventsToWaitFor[1] = meventInterestSet;
			timeout = false;
			if (symbol.VendorSymbolId.Trim().Contains(" "))
			{
				symbol.Invalid = true;
				modUtilityMain.goRTTracing.TraceError("{0}->{1}: SET INTEREST ERROR (invalid symbol).",
					symbol.SymbolId, symbol.VendorSymbolId);
				return false;
			}
			// The event is reset and the request sent under the stream callback lock, so no
			// acknowledgement for this symbol can be handled in between.
			mLockStreamCallback.AcquireWriterLock();
			try
			{
				meventInterestSet.Reset(); 
				rc = NanexxStream.NEXX_SClient_SetInterest(symbol.VendorSymbolId, interest, 0);
			}
			finally
			{
				mLockStreamCallback.ReleaseWriterLock();
			}
			if (rc != 0)
			{
				modUtilityMain.goRTTracing.TraceError("{0}: SET INTEREST ERROR  - {1}.", 
					symbol.SymbolId, SymbolInterestErrorToString(rc));
				return false;
			}
			// WaitAny returns 0 for terminate, 1 for the interest event, and
			// WaitHandle.WaitTimeout when the wait expires.
			rc = WaitHandle.WaitAny(eventsToWaitFor, mnSetInterestTimeout, true);
			if (rc != 1)
			{
				if (rc == 0)
				{
					modUtilityMain.goRTTracing.TraceInfo("{0}: SET INTEREST - terminate received ({1}).", symbol.SymbolId, rc);
				}
				else
				{
					modUtilityMain.goRTTracing.TraceError("{0}: SET INTEREST - timeout({1}).", symbol.SymbolId, rc);
					OnSymbolError(symbol.ClientId, enuErrorCode.enuErrorSetServerInsterestTimeout);
					timeout = true;
					//Keep the symbol queued so the interest is retried.
					return false;
				}
			}
			else
			{
				// CurrentInterest is what set_RequestFields compares against.
				symbol.CurrentInterest = interest;
				modUtilityMain.goRTTracing.TraceInfo("{0}: Set server interest completed.",
					symbol.SymbolId);
			}
			return true;
		}

		/// <summary>
		/// Asks the server to drop a symbol's interest and waits for the acknowledgement. Whatever
		/// the result, the finally block removes the symbol's entry from the server-id map.
		/// </summary>
		private void KillServerInterest(Symbol symbol)
		{
			int rc;
			WaitHandle[] eventsToWaitFor = new WaitHandle[2];
			eventsToWaitFor[0] = meventTerminate;
			eventsToWaitFor[1] = meventInterestDeleted;
			if (symbol.ServerId == 0)
			{
				//Happens when we SetInterest, and DelInterest before the interest is set.
				modUtilityMain.goRTTracing.TraceInfo(symbol.SymbolId + ": KillServerInterest called, but ServerId=0");
				return;
			}
			try
			{
				mLockStreamCallback.AcquireWriterLock();
				try
				{
					// The id is cleared under the stream callback lock before the kill is sent.
					symbol.ServerId = 0;
					meventInterestDeleted.Reset();
					rc = NanexxStream.NEXX_SClient_KillInterest(symbol.VendorSymbolId, 0);
				}
				finally
				{
					mLockStreamCallback.ReleaseWriterLock();
				}
				if (rc != 0)
				{
					modUtilityMain.goRTTracing.TraceError("{0}: DELETE INTEREST ERROR ({1}).", symbol.SymbolId, rc);
				}
				else
				{
					// Timeout and terminate are only logged. CurrentInterest and
					// InterestDeletedTime change only when the acknowledgement arrives.
					rc = WaitHandle.WaitAny(eventsToWaitFor, mnSetInterestTimeout, true);
					if (rc != 1)
					{
						if (rc == 0)
						{
							RTUtils.Log("{0}: DELETE INTEREST - terminate received ({1}).", symbol.SymbolId, rc);
							modUtilityMain.goRTTracing.TraceInfo("{0}: DELETE INTEREST - terminate received ({1}).", 
								symbol.SymbolId, rc);
						}
						else
						{
							RTUtils.Log("{0}: DELETE INTEREST - timeout({1}).", symbol.SymbolId, rc);
							modUtilityMain.goRTTracing.TraceInfo("{0}: DELETE INTEREST - timeout({1}).", symbol.SymbolId, rc);
						}
					}
					else
					{
						symbol.CurrentInterest = 0;
						symbol.InterestDeletedTime = DateTime.Now;
						modUtilityMain.goRTTracing.TraceInfo("{0}: Kill server interest completed.",
							symbol.SymbolId);
					}
				}
			}
			finally
			{
				//Remove the symbol handle even if we timed out waiting for the response.
				mlistSymbolsLock.AcquireWriterLock();
				try
				{
					mlistServerSymbolsByServerId.Remove(symbol.ServerId);
				}
				finally
				{
					mlistSymbolsLock.ReleaseWriterLock();
				}
			}
		}

		/// <summary>
		/// Keeps at most one pending entry per SymbolId. A repeat call replaces its symbol and
		/// target interest and keeps the previous target in PrevInterest. Each call gets the next
		/// lower priority number, counting down from int.MaxValue.
		/// </summary>
		private void QueueSetInterest(Symbol symbol, byte byInterest)
		{
			SymbolSetInterest psym;

			// Makes the next interest timer tick stop before sending anything. Entries are
			// therefore sent only on a tick after a 300 ms period with no new calls, so a burst of
			// opens is sent as one batch.
			mbNewSymbolInterest = true;
			moSetDelInterestLock.AcquireWriterLock();
			try
			{
				if (!moSetInterestSymbolsBySymbolId.TryGetValue(symbol.SymbolId, out psym))
				{
					psym = new SymbolSetInterest(symbol);
					moSetInterestSymbolsBySymbolId.Add(symbol.SymbolId, psym);
				}
				else
				{
					psym.Symbol = symbol;
				}
				// Entries queued in the order A then B get keys MaxValue−1 and MaxValue−2. The
				// timer's SortedDictionary enumerates keys from smallest to largest, so B is
				// processed before A.
				psym.Priority = --this.mnLastInterestPriority;

				// If the previous target was nonzero, the timer kills the old interest before
				// setting the new one.
				psym.PrevInterest = psym.Interest;
				psym.Interest = byInterest;
			}
			finally
			{
				moSetDelInterestLock.ReleaseWriterLock();
			}
		}

		/// <summary>
		/// Timer entry point for Reconnect; its own catch covers exceptions not handled inside
		/// Reconnect.
		/// </summary>
		public void ReconnectTimer(object stateInfo)
		{
			try
			{
				Reconnect();
			}
			catch (Exception e)
			{
				modOTError.LogError(e, e.GetHashCode(), e.Message, e.StackTrace, true);
			}
		}

		/// <summary>
		/// Timer entry point scheduled by TerminateAsynch.
		/// </summary>
		public void TerminateTimer(object stateInfo)
		{
			try
			{
				TerminateInternal();
			}
			catch (Exception e)
			{
				modOTError.LogError(e, e.GetHashCode(), e.Message, e.StackTrace, true);
			}
		}

		/// <summary>
		/// Sets and deletes the queued symbol interests at the stream server, and queues the daily stats requests.
		/// </summary>
		/// <param name="stateInfo">Not used. Part of the TimerCallback delegate.</param>
		public void SetDelInterestTimer(object stateInfo)
		{
			try
			{
				// The flag skips a tick while an earlier one is still sending; it is cleared in
				// the finally block.
				if (mbSetDelInterestTimer || Terminated || Terminating) return;
				mbSetDelInterestTimer = true;
				try
				{
					SortedDictionary<int, SymbolSetInterest> symbols;
					try
					{
						moSetDelInterestLock.AcquireWriterLock();
						try
						{
							// Entries are copied so the queue lock is not held during the blocking
							// server calls.
							symbols = new SortedDictionary<int, SymbolSetInterest>();
							foreach (SymbolSetInterest item in moSetInterestSymbolsBySymbolId.Values)
							{
								if (Terminating || Terminated)
									break;
								// Entries for symbols with above-lowest priority get a new key
								// smaller than every queued one, so they are sent first.
								if (modUtilityMain.goEventProcessingManager.GetEventPriority(item.Symbol.ClientId) != enuEventPriority.enuPriorityLowest)
								{
									//Symbols with high priority get a unique priority.
									modUtilityMain.goRTTracing.TraceInfo(item.Symbol.SymbolId + ": SetInterest processed with high priority.");
									symbols.Add(--mnLastInterestPriority, new SymbolSetInterest(item));
								}
								else
								{
									//Symbols with low priority are sorted in the order they got the SetInterest request.
									symbols.Add(item.Priority, new SymbolSetInterest(item));
								}
							}
						}
						finally
						{
							moSetDelInterestLock.ReleaseWriterLock();
						}
						if (Terminating || Terminated) return;
						bool bRelease;
						bool timeout;
						foreach (SymbolSetInterest symbol in symbols.Values)
						{
							// Sending stops when disconnected, terminating, or when new interest
							// was queued; the unsent entries stay queued for a later tick.
							if ((!Terminating && Connected) && !mbNewSymbolInterest)
							{
								bRelease = true;
								// Any interest queued before, or a target of 0, is killed first.
								if (symbol.PrevInterest != 0 || symbol.Interest == 0)
								{
									KillServerInterest(symbol.Symbol);
									symbol.PrevInterest = 0;
								}
								if (symbol.Interest != 0)
								{
									if (SetServerInterest(symbol.Symbol, symbol.Interest, out timeout))
									{
										if (!symbol.Symbol.StatsCompleted)
										{
											// After a set succeeds, a symbol without stats gets a
											// 3-bar daily stats request. Options, and symbols
											// whose request cannot be queued, are marked
											// stats-done at once so their history is not blocked.
											if (symbol.Symbol.Type == enuSymbolType.enuSymbolTypeOption ||
												!QueueDataRequest(symbol.Symbol.ClientId, DateTime.MinValue, DateTime.MinValue, 3,
												enuPeriodicity.enuPeriodDaily, 1, 1, false, true, false, false))
											{
												symbol.Symbol.StatsCompleted = true;
												symbol.Symbol.StatsPending = false;
											}
										}
									}
									else
									{
										//Don't retry if we got an error, but retry if we got a timeout.
										bRelease = !timeout;
									}
								}
								// An entry is removed on success or a hard error, but kept after a
								// timeout so it is retried. If it was re-queued during the pass,
								// the newer entry is kept.
								if (bRelease)
								{
									moSetDelInterestLock.AcquireWriterLock();
									try
									{
										SymbolSetInterest queued;
										if (moSetInterestSymbolsBySymbolId.TryGetValue(symbol.Symbol.SymbolId, out queued) &&
											queued.Priority == symbol.Priority)
											moSetInterestSymbolsBySymbolId.Remove(symbol.Symbol.SymbolId);
									}
									finally
									{
										moSetDelInterestLock.ReleaseWriterLock();
									}
								}
							}
							else
							{
								break;
							}

							// When tracing is on, symbols whose interest was killed more than 30
							// seconds ago and not set again are reported.
							if (modUtilityMain.goRTTracing.TraceEnabled() && DateTime.Now.Subtract(mdLastCheckedInterest).Seconds > 30)
							{
								Symbol[] oSymbols;
								mlistSymbolsLock.AcquireReaderLock();
								try
								{
									oSymbols = new Symbol[mlistSymbolsByHandle.Count];
									mlistSymbolsByHandle.Values.CopyTo(oSymbols, 0);
								}
								finally
								{
									mlistSymbolsLock.ReleaseReaderLock();
								}
								foreach (Symbol client in oSymbols)
								{
									if (client.CurrentInterest == 0 &&
										client.InterestDeletedTime != DateTime.MinValue &&
										DateTime.Now.Subtract(client.InterestDeletedTime).Seconds > 30)
									{
										modUtilityMain.goRTTracing.TraceWarning("{0}: interest deleted and not set withing 30 seconds.",
											client.SymbolId);
									}
								}
								mdLastCheckedInterest = DateTime.Now;
							}
						}
					}
					catch (Exception e)
					{
						RTUtils.LogException(e, true);
					}
				}
				finally
				{
					// Clearing mbNewSymbolInterest here means a call made during this tick still
					// counts, because it was queued after the copy was taken.
					mbSetDelInterestTimer = false;
					mbNewSymbolInterest = false;
				}
			}
			catch (Exception e)
			{
				modOTError.LogError(e, e.GetHashCode(), e.Message, e.StackTrace, true);
			}
		}

		/// <summary>
		/// Updates the id-to-symbol map after an interest acknowledgement. A nonzero id replaces
		/// any existing entry for that id; 0 removes the entry for the symbol's current id. Symbols
		/// already closed are only traced.
		/// </summary>
		private void SetServerId(string sServerSymbol, int nServerId)
		{
			ServerSymbol sserver;

			mlistSymbolsLock.AcquireWriterLock();
			try
			{
				// The raw string is tried first, then the option form without spaces.
				if (!mlistServerSymbolsByServerSymbol.TryGetValue(sServerSymbol, out sserver))
				{
					if (sServerSymbol[0] == '.') sServerSymbol = sServerSymbol.Replace(" ", "");
					if (!mlistServerSymbolsByServerSymbol.TryGetValue(sServerSymbol, out sserver))
					{
						modUtilityMain.goRTTracing.TraceWarning("{0}: Symbol not found in client-symbols-by-server-symbol collection (not opened or already closed.",
							sServerSymbol);
						return;
					}
				}
				if (nServerId == 0)
				{
					if (mlistServerSymbolsByServerId.ContainsKey(sserver.ServerId)) mlistServerSymbolsByServerId.Remove(sserver.ServerId);
					sserver.SetNewServerId(0);
				}
				else
				{
					// An id already mapped to another server symbol is taken over by this one.
					if (mlistServerSymbolsByServerId.ContainsKey(nServerId)) mlistServerSymbolsByServerId.Remove(nServerId);
					mlistServerSymbolsByServerId.Add(nServerId, sserver);
				}
				sserver.SetNewServerId(nServerId);
			}
			finally
			{
				mlistSymbolsLock.ReleaseWriterLock();
			}
		}

		/// <summary>
		/// The API folder comes from the APIPath registry value, or the assembly folder when the
		/// value is missing or empty. It holds the data manager executable, the server IP files and
		/// the logs.
		/// </summary>
		private string GetAPIPath()
		{
			string sAPIPath;
			sAPIPath = (string)Registry.GetValue(@"HKEY_LOCAL_MACHINE\SOFTWARE\Dalriza Systems\RealTime\", "APIPath", "");
			//Use the path of the assembly if we can't find the API in the registry.
			if (sAPIPath == null || sAPIPath.Length == 0)
			{
				sAPIPath = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
			}
			return sAPIPath;
		}

		/// <summary>
		/// Loads the stream server settings and connects on this thread. The defaults given to the
		/// constructor are replaced by whatever LoadServerSettings finds.
		/// </summary>
		public void ConnectStreamThread(object data)
		{
			try
			{
				mStreamSettings = new StreamServerSettings("SS", "SSDL", 26093, 26007, 5000);
				LoadServerSettings(mStreamSettings, "ForceStreamServer");
				ConnectStreamServer();
			}
			catch (Exception e)
			{
				modOTError.LogError(e, e.GetHashCode(), e.Message, e.StackTrace, true);
			}
		}

		/// <summary>
		/// Loads the history settings and connects, clearing the request queue first.
		/// </summary>
		public void ConnectHistoryThread(object data)
		{
			try
			{
				mHistorySettings = new HistoryServerSettings("BD", "BDDL", 26097, 26008, 5000);
				LoadServerSettings(mHistorySettings, "ForceHistoryServer");
				ConnectHistoryServer(string.Empty, true);
			}
			catch (Exception e)
			{
				modOTError.LogError(e, e.GetHashCode(), e.Message, e.StackTrace, true);
			}
		}

		/// <summary>
		/// Connects the stream server by trying random main servers, then random backups, removing
		/// each one after it is tried. Each try starts the client and polls every 10 ms until the
		/// server is ready, has failed or has timed out. A cross-process mutex is held for the
		/// whole sequence.
		/// </summary>
		private void ConnectStreamServer()
		{
			StringCollection colMainServers = new StringCollection();
			StringCollection colBackupServers = new StringCollection();
			string sServer = "";
			string sAddress = "";
			int nPort = 0;
			string sLocalAddress = "";
			int nLocalPort = 0;
			DateTime dStartConnect = DateTime.Now;
			// Each server gets half the caller's timeout, but at least 20 s: a timeout of 60 gives
			// 30 s and 10 gives 20 s.
			int nTimeout = System.Math.Max(20, mnTimeout/2);
			bool bForceSettings;
			Mutex oMutex = null;

			// History-only mode reports the stream server as connected without contacting it.
			if (HistoryOnlyMode)
			{
				StreamServerConnectFailed = false;
				StreamServerConnected = true;
				mnStreamLastError = 0;
			}
			else
			{
				foreach (string server in mStreamSettings.MainServers)
				{
					colMainServers.Add(server);
				}
				foreach (string server in mStreamSettings.BackupServers)
				{
					colBackupServers.Add(server);
				}
				modUtilityMain.goRTTracing.TraceInfo("Connecting the the OmniData RealTime Streaming Server ({0} main srvs, {1} backup srvs...", colMainServers.Count, colBackupServers.Count);
				StreamServerConnected = false;
				StreamServerConnectFailed = false;
				mnStreamLastError = 0;

				try
				{
					// The mutex is released in the finally block below.
					CheckConcurrentStreamConnect(out oMutex);
					while (!Terminating && !StreamServerConnected)
					{
						if (!GetRandomServer(colMainServers, ref sServer))
						{
							modUtilityMain.goRTTracing.TraceInfo("OmniData RealTime: main servers not available.");
							if (!GetRandomServer(colBackupServers, ref sServer))
							{
								RTUtils.Log("Stream Server: Can't connect, out of servers to try.");
								mnStreamLastError = enuErrorCode.enuErrorServerNotAvailable;
								OnLogon(GetLastError(enuServerType.enuStream));
								break;
							}
							else
							{
								modUtilityMain.goRTTracing.TraceInfo("OmniData RealTime: backup server available ({0}).", sServer);
								colBackupServers.Remove(sServer);
							}
						}
						else
						{
							modUtilityMain.goRTTracing.TraceInfo("OmniData RealTime: main server available ({0}).", sServer);
							colMainServers.Remove(sServer);
						}
						modUtilityMain.goRTTracing.TraceInfo("Parsing server.");
						ParseServer(sServer, out sAddress, out nPort);
						if (mStreamSettings.Model2)
						{
							bForceSettings = false;
							WriteSlaveSettings(enuServerType.enuStream, sAddress, nPort, mStreamSettings.LocalPort);
							sLocalAddress = "127.0.0.1";
							nLocalPort = mStreamSettings.LocalPort;
						}
						else
						{
							bForceSettings = false;
							sLocalAddress = sAddress;
							nLocalPort = nPort;
						}
						// Marks this stop as programmatic so the disconnect callback from
						// StopStreamServer does not start the network-error path.
						StreamProgrammaticDisconnect = true;
						try
						{
							modUtilityMain.goRTTracing.TraceInfo("Stopping the stream server.");
							StopStreamServer();
							if (bForceSettings)
							{
								RTUtils.Log("ConnectStreamServer - Found different settings in file, closing data manager.");
								CheckTelvoDexagerClosed(true);
							}
							StreamServerConnectFailed = false;
							StreamServerConnected = false;
							mnStreamLastError = 0;
							RTUtils.Log("Stream Server: Trying to connect to {0}.", sServer);
							// Unlike the history loop, a failed initialize ends the whole stream
							// attempt instead of moving to the next server.
							if (!InitializeStreamServer(sLocalAddress, nLocalPort))
							{
								RTUtils.Log("Stream Server: Failed to initialize {0}", sServer);
								break;
							}
							dStartConnect = DateTime.Now;
							while (!Terminating)
							{
								if (StreamServerConnected)
								{
									msConnectedToStreamServer = sServer;
									RTUtils.Log("Stream Server: Connect succeeded - {0}.", sServer);
									break;
								}
								if (StreamServerConnectFailed)
								{
									RTUtils.Log("Stream Server: Failed to connect to {0}. Trying the next server...", sServer);
									break;
								}
								// The elapsed ticks are compared with seconds × 10,000,000, since
								// a tick is 100 ns.
								if (DateTime.Now.Subtract(dStartConnect).Ticks > nTimeout*10000000L)
								{
									modUtilityMain.goRTTracing.TraceInfo("OmniData RealTime Stream Server: timeout - " + 
										"start={0}, now={1} ({2}).", dStartConnect, DateTime.Now, sServer);
									mnStreamLastError = enuErrorCode.enuErrorConnectTimeout;
									StreamServerConnectFailed = true;
									break;
								}
								Thread.Sleep(10);
							}
						}
						finally
						{
							StreamProgrammaticDisconnect = false;
						}
					}
				}
				catch (Exception e)
				{
					modUtilityMain.goRTTracing.TraceInfo("ConnectStreamServer exception: {0}.", e.ToString());
					RTUtils.LogException(e, true);
				}
				finally
				{
					if (oMutex != null)
					{
						oMutex.ReleaseMutex();
						oMutex.Close();
					}
				}
			}
		}

		/// <summary>
		/// History counterpart of ConnectStreamServer. exceptThisServer removes one server from the
		/// candidates. In delayed mode only the delayed server list is used. A server that fails to
		/// initialize is skipped and the next one tried. When no servers remain, OnLogon reports
		/// the error and the method returns.
		/// </summary>
		private void ConnectHistoryServer(string exceptThisServer, bool clearHistoryQueue)
		{
			StringCollection colMainServers = new StringCollection();
			StringCollection colBackupServers = new StringCollection();
			string sServer = "";
			string sAddress = "";
			int nPort = 0;
			DateTime dStartConnect = DateTime.Now;
			int nTimeout = System.Math.Max(20, mnTimeout/2);

			if (modUtilityMain.goGlobals.OmniDataDelayedMode)
			{
				foreach (string server in mHistorySettings.DelayedServers)
				{
					if (exceptThisServer == string.Empty || string.Compare(server, exceptThisServer, true) != 0)
					{
						colMainServers.Add(server);
					}
				}
			}
			else
			{
				foreach (string server in mHistorySettings.MainServers)
				{
					if (exceptThisServer == string.Empty || string.Compare(server, exceptThisServer, true) != 0)
					{
						colMainServers.Add(server);
					}
				}
				foreach (string server in mHistorySettings.BackupServers)
				{
					if (exceptThisServer == string.Empty || string.Compare(server, exceptThisServer, true) != 0)
					{
						colBackupServers.Add(server);
					}
				}
			}
			HistoryServerConnected = false;
			HistoryServerConnectFailed = false;
			mnHistoryLastError = 0;

			while (!Terminating && !HistoryServerConnected)
			{
				if (!GetRandomServer(colMainServers, ref sServer))
				{
					if (!GetRandomServer(colBackupServers, ref sServer))
					{
						RTUtils.Log("History Server: Can't connect, out of servers to try.");
						mnHistoryLastError = enuErrorCode.enuErrorServerNotAvailable;
						OnLogon(GetLastError(enuServerType.enuHistory));
						return;
					}
					else
					{
						colBackupServers.Remove(sServer);
					}
				}
				else
				{
					colMainServers.Remove(sServer);
				}
				ParseServer(sServer, out sAddress, out nPort);
				if (mHistorySettings.Model2)
				{
					WriteSlaveSettings(enuServerType.enuHistory, sAddress, nPort, mHistorySettings.LocalPort);
					sAddress = "127.0.0.1";
					nPort = mHistorySettings.LocalPort;
				}
				HistoryProgrammaticDisconnect = true;
				try
				{
					// Stopping first sets programmatic disconnect, so the old connection's
					// disconnect callback is ignored.
					StopHistoryServer(clearHistoryQueue);
					HistoryServerConnectFailed = false;
					HistoryServerConnected = false;
					mnStreamLastError = 0;
					RTUtils.Log("History Server: Trying to connect to {0}", sServer);
					if (!InitializeHistoryServer(sAddress, nPort))
					{
						RTUtils.Log("History Server: Failed to initialize {0}", sServer);
						//try next server
						continue;
					}
					dStartConnect = DateTime.Now;

					while (!Terminating)
					{
						if (HistoryServerConnected)
						{
							msConnectedToHistoryServer = sServer;
							RTUtils.Log("History Server: Connect succeeded - {0}.", sServer);
							break;
						}
						if (HistoryServerConnectFailed)
						{
							RTUtils.Log("History Server: Failed to connect to {0}. Trying the next server...", sServer);
							break;
						}
						if (DateTime.Now.Subtract(dStartConnect).Ticks > nTimeout*10000000L)
						{
							modUtilityMain.goRTTracing.TraceInfo("OmniData RealTime History Server: timeout - " + 
								"start={0}, now={1} ({2}).", dStartConnect, DateTime.Now, sServer);
							mnHistoryLastError = enuErrorCode.enuErrorConnectTimeout;
							HistoryServerConnectFailed = true;
							break;
						}
						Thread.Sleep(10);
					}
				}
				catch (Exception e)
				{
					modUtilityMain.goRTTracing.TraceInfo("ConnectHistoryServer exception: {0}.", e.ToString());
					RTUtils.LogException(e, true);
				}
				finally
				{
					HistoryProgrammaticDisconnect = false;
				}
			}
		}

		/// <summary>
		/// Waits for the named mutex shared with other processes that connect to the stream server.
		/// It gives up after 60 s, or when terminating or the application exits. Returns true once
		/// the mutex is owned.
		/// </summary>
		private bool CheckConcurrentStreamConnect(out Mutex mutex)
		{
			DateTime dStartConnect = DateTime.Now;
			TimeSpan tWaitTimeout = TimeSpan.FromSeconds(60);

			mutex = new Mutex(false, "OmniDataStreamServerLock");
			if (mutex.WaitOne(1000, false))
			{
				RTUtils.Log("Concurrent Stream Connect: No concurrent process detected.");
				return true;
			}
			else
			{
				RTUtils.Log("Detected a concurrent process that is trying to connect to the stream server. Waiting for the concurrent process to finish...");
				// Windows messages are pumped between the 1 s waits.
				while (!mutex.WaitOne(1000, false))
				{
					System.Windows.Forms.Application.DoEvents();
					if (Terminating || Terminated)
					{
						RTUtils.Log("Concurrent Stream Connect: Exiting->Terminate called.");
						return false;
					}
					if (modUtilityMain.goGlobals.gbExit)
					{
						RTUtils.Log("Concurrent Stream Connect: Exiting->Application exit.");
						return false;
					}
					if (DateTime.Now.Subtract(dStartConnect) > tWaitTimeout)
					{
						RTUtils.Log("Concurrent Stream Connect: Wait timeout.");
						return false;
					}
				}
				RTUtils.Log("Concurrent Stream Connect: The concurrent process finished.");
				return true;
			}
		}

		/// <summary>
		/// Picks a random entry without removing it; the caller removes it after use. Returns false
		/// on an empty list.
		/// </summary>
		private bool GetRandomServer(StringCollection colServers, ref string sServer)
		{
			int nIndex;

			if (colServers.Count == 0)
			{
				return false;
			}
			nIndex = RandomNumber(0, colServers.Count-1);
			sServer = colServers[nIndex];
			return true;
		}

		/// <summary>
		/// Splits "host:port" at the first colon. A string without a colon makes Substring throw.
		/// </summary>
		private void ParseServer(string sServer, out string sAddress, out int nPort)
		{
			int nIndex = sServer.IndexOf(':');
			sAddress = sServer.Substring(0, nIndex);
			nPort = int.Parse(sServer.Substring(nIndex+1));
		}

		/// <summary>
		/// Returns a value from min to max inclusive. Each call creates a new Random seeded with
		/// the current millisecond.
		/// </summary>
		private int RandomNumber(int min, int max)
		{
			var generator = new Random(System.DateTime.UtcNow.Millisecond);
			return generator.Next(min, max+1);
		}

		/// <summary>
		/// Sets the stream client's address, port and credentials, then starts it. Socket, memory
		/// and other init failures become the matching error code with OnError and OnLogon;
		/// exceptions are reported the same way. Returns true only on a clean start.
		/// </summary>
		private bool InitializeStreamServer(string sAddress, int nPort)
		{
			NanexxTypes.errorCodeInit oRC = NanexxTypes.errorCodeInit.NEXX_NXX_NOERROR;

			try
			{
				NanexxStream.NEXX_SClient_SetParms(sAddress, nPort, msUser, msPassword, "OS");
				oRC = StartStreamServer();
				if (oRC != NanexxTypes.errorCodeInit.NEXX_NXX_NOERROR)
				{
					RTUtils.Log("Stream server start error: {0}", oRC);
					switch (oRC)
					{
						case NanexxTypes.errorCodeInit.NEXX_SOCKETERROR:
							SetLastError(enuServerType.enuStream, enuErrorCode.enuErrorWinsock);
							OnError(enuErrorCode.enuErrorWinsock, "Stream server initialization failed: Winsock error.", "");
							OnLogon(enuErrorCode.enuErrorWinsock);
							break;
						case NanexxTypes.errorCodeInit.NEXX_MEMORYERROR:
							SetLastError(enuServerType.enuStream, enuErrorCode.enuErrorMemoryAlloc);
							OnError(enuErrorCode.enuErrorMemoryAlloc, "Stream server initialization failed: Memory error.", "");
							OnLogon(enuErrorCode.enuErrorMemoryAlloc);
							break;
						default:
							SetLastError(enuServerType.enuStream, enuErrorCode.enuErrorStreamingServerUnknown);
							OnError(enuErrorCode.enuErrorUnknown, "Stream server initialization failed: Unknwon error.", "");
							OnLogon(enuErrorCode.enuErrorStreamingServerUnknown);
							break;
					}
					return false;
				}
				return true;
			}
			catch (Exception e)
			{
				SetLastError(enuServerType.enuStream, enuErrorCode.enuErrorStreamingServerUnknown);
				OnError(enuErrorCode.enuErrorStreamingServerUnknown, "Stream server initialization failed: " + e.Message, "");
				OnLogon(enuErrorCode.enuErrorStreamingServerUnknown);
				RTUtils.LogException(e, true);
				return false;
			}
		}

		/// <summary>
		/// History counterpart of InitializeStreamServer.
		/// </summary>
		private bool InitializeHistoryServer(string sAddress, int nPort)
		{
			NanexxTypes.errorCodeInit oRC = NanexxTypes.errorCodeInit.NEXX_NXX_NOERROR;

			try
			{
				NanexxHistory.NEXX_BDClient_SetParms(sAddress, nPort, msUser, msPassword, "OS");
				oRC = StartHistoryServer();
				if (oRC != NanexxTypes.errorCodeInit.NEXX_NXX_NOERROR)
				{
					RTUtils.Log("History server start error: {0}", oRC);
					switch (oRC)
					{
						case NanexxTypes.errorCodeInit.NEXX_SOCKETERROR:
							SetLastError(enuServerType.enuHistory, enuErrorCode.enuErrorWinsock);
							OnError(enuErrorCode.enuErrorWinsock, "History server initialization failed: Winsock error.", "");
							OnLogon(enuErrorCode.enuErrorWinsock);
							break;
						case NanexxTypes.errorCodeInit.NEXX_MEMORYERROR:
							SetLastError(enuServerType.enuHistory, enuErrorCode.enuErrorMemoryAlloc);
							OnError(enuErrorCode.enuErrorMemoryAlloc, "History server initialization failed: Memory error.", "");
							OnLogon(enuErrorCode.enuErrorMemoryAlloc);
							break;
						default:
							SetLastError(enuServerType.enuHistory, enuErrorCode.enuErrorHistoryServerUnknown);
							OnError(enuErrorCode.enuErrorHistoryServerUnknown, "History server initialization failed: Unknwon error.", "");
							OnLogon(enuErrorCode.enuErrorHistoryServerUnknown);
							break;
					}
					return false;
				}
				return true;
			}
			catch (Exception e)
			{
				SetLastError(enuServerType.enuHistory, enuErrorCode.enuErrorHistoryServerUnknown);
				OnError(enuErrorCode.enuErrorHistoryServerUnknown, "History server initialization failed: " + e.Message, "");
				OnLogon(enuErrorCode.enuErrorHistoryServerUnknown);
				RTUtils.LogException(e, true);
				return false;
			}
		}

		/// <summary>
		/// Writes the data manager's server file and records the API path as the slave path in the
		/// current user's registry.
		/// </summary>
		private void WriteSlaveSettings(enuServerType nServerType, string sServerAddress, int nRemotePort, int nLocalPort)
		{
			WriteServerSettings(msAPIPath, nServerType, sServerAddress, nRemotePort, nLocalPort);
			//necessary for singleton-mode
			if (nServerType == enuServerType.enuStream)
				Registry.SetValue(@"HKEY_CURRENT_USER\Software\Nanexx\NeXXCoreSR1\", "SlavePath", msAPIPath + "\\", RegistryValueKind.String);
			else
				Registry.SetValue(@"HKEY_CURRENT_USER\Software\Nanexx\NeXXCoreBD1\", "SlavePath", msAPIPath + "\\", RegistryValueKind.String);
		}

		/// <summary>
		/// The file has two ASCII lines: the local port, then "address port". ReadServerSettings
		/// reads the same layout.
		/// </summary>
		private void WriteServerSettings(string sPath, enuServerType nServerType, string sServerAddress, int nRemotePort, int nLocalPort)
		{
			string sFilePath = sPath + "\\" + (nServerType == enuServerType.enuStream ? "NXSRIP.txt" : "NXBDIP.txt");
			using (StreamWriter SW = new StreamWriter(sFilePath, false, Encoding.ASCII))
			{
				SW.WriteLine(nLocalPort.ToString());
				SW.WriteLine(sServerAddress + " " + nRemotePort.ToString());
			}
			//necessary for singleton-mode
			if (nServerType == enuServerType.enuStream)
				Registry.SetValue(@"HKEY_CURRENT_USER\Software\Nanexx\NeXXCoreSR1\", "SlavePath", msAPIPath + "\\", RegistryValueKind.String);
			else
				Registry.SetValue(@"HKEY_CURRENT_USER\Software\Nanexx\NeXXCoreBD1\", "SlavePath", msAPIPath + "\\", RegistryValueKind.String);
		}

		/// <summary>
		/// Returns false when the file is missing. A malformed file makes the parse calls throw to
		/// the caller.
		/// </summary>
		private bool ReadServerSettings(string sPath, enuServerType nServerType, ref string sServerAddress, ref int nRemotePort, ref int nLocalPort)
		{
			string sFilePath;
			string sLine;
			string[] aPieces;

			sFilePath = sPath + "\\" + (nServerType == enuServerType.enuStream ? "NXSRIP.txt" : "NXBDIP.txt");
			if (!File.Exists(sFilePath))
			{
				return false;
			}
			using (StreamReader SW = new StreamReader(sFilePath, Encoding.ASCII))
			{
				sLine = SW.ReadLine();	//local port
				nLocalPort = int.Parse(sLine);
				sLine = SW.ReadLine();	//remote address/port
				aPieces = sLine.Split(' ');
				sServerAddress = aPieces[0];
				nRemotePort = int.Parse(aPieces[1]);
			}
			return true;
		}

		/// <summary>
		/// Moves a server symbol to a new numeric id after a reset message. The old id's map entry
		/// is removed. A server symbol already holding the new id is marked −1 and removed. The
		/// symbol's open is cleared so ProcessTrade sets it again from the next trade.
		/// </summary>
		private void ResetServerSymbolId(string sSymbol, int nNewServerId)
		{
			mlistSymbolsLock.AcquireWriterLock();
			try
			{
				if (sSymbol[0] == '.')
				{
					//Remove spaces from option symbols.
					sSymbol = sSymbol.Replace(" ", "");
				}

				ServerSymbol sserverNew;
				ServerSymbol sserverOld;
				if (!mlistServerSymbolsByServerSymbol.TryGetValue(sSymbol, out sserverNew))
				{
					//Possible if we close the symbol after we set interest and before we receive the NEXX_SS_SYMRESET message.
					modUtilityMain.goRTTracing.TraceError("{0}: NEXX_SS_SYMRESET - client symbol(s) not found.",
						sSymbol);
					return;
				}
				int nOldServerId = sserverNew.ServerId;
				// A negative id means this symbol's earlier id was taken by another symbol, so it
				// is updated directly without removing an old entry.
				if (nOldServerId < 0)
				{
					//The server id for the symbol was assigned to another symbol
					modUtilityMain.goRTTracing.TraceInfo("{0}: NEXX_SS_SYMRESET - server id {1} was taken by a different symbol.",
						sSymbol, sserverNew.PrevServerId);
					sserverOld = sserverNew;
				}
				else if (nOldServerId == nNewServerId)
				{
					modUtilityMain.goRTTracing.TraceInfo("{0}: NEXX_SS_SYMRESET - old server id same with the new server id ({1}).", 
						sSymbol, nOldServerId);
					return;
				}
				else
				{
					if (!mlistServerSymbolsByServerId.TryGetValue(nOldServerId, out sserverOld))
					{
						modUtilityMain.goRTTracing.TraceError("{0}: NEXX_SS_SYMRESET - client symbol not found for old server id {1}", sSymbol, nOldServerId);
						return;
					}
					modUtilityMain.goRTTracing.TraceInfo("{0}: NEXX_SS_SYMRESET - removing the symbol with old server id={1} (new id={2})", 
						sSymbol, nOldServerId, nNewServerId);
					// The old id is removed before any consistency checks; if the symbol strings
					// then differ, the method returns without adding the new id.
					mlistServerSymbolsByServerId.Remove(nOldServerId);
					if (sserverNew.ServerId != sserverOld.ServerId)
					{
						modUtilityMain.goRTTracing.TraceError("{0}: NEXX_SS_SYMRESET - server symbol by symbol id (Id={1}) not the same as server symbol by server id (Id={2})",
							sSymbol, sserverNew.ServerId, sserverOld.ServerId);
					}
					if (String.Compare(sserverNew.ServerSymbolId, sserverOld.ServerSymbolId, true) != 0)
					{
						modUtilityMain.goRTTracing.TraceError("{0}: NEXX_SS_SYMRESET - server symbol by symbol ({1}) and server symbol by id ({2}) are differrent symbols, new id wasn't set!",
							sSymbol, sserverNew.ServerSymbolId, sserverOld.ServerSymbolId);
						return;
					}
				}
				modUtilityMain.goRTTracing.TraceInfo("{0}: Processing NEXX_SS_SYMRESET, old id={1}, new id={2}", 
					sSymbol, nOldServerId, nNewServerId);
				sserverOld.SetNewServerId(nNewServerId);
				sserverOld.OpenPriceSet = false;
				ServerSymbol sserverExists = null;

				// The symbol that held the new id is marked −1, so a later reset of its own takes
				// the negative-id path above.
				if (mlistServerSymbolsByServerId.TryGetValue(nNewServerId, out sserverExists))
				{
					//The new server id was used by another symbol.
					sserverExists.SetNewServerId(-1);
					mlistServerSymbolsByServerId.Remove(nNewServerId);
					modUtilityMain.goRTTracing.TraceInfo("{0}: NEXX_SS_SYMRESET - server symbol object for {1}, new id={2}, old id={3} already existed and got removed.", 
						sSymbol, sserverExists.ServerSymbolId, nNewServerId, nOldServerId);
				}
				mlistServerSymbolsByServerId.Add(nNewServerId, sserverOld);
			}
			finally
			{
				mlistSymbolsLock.ReleaseWriterLock();
			}
		}

		/// <summary>
		/// True for strings that start with '/' and have at least 5 characters.
		/// </summary>
		private bool IsFutureSymbol(string symbol)
		{
			return symbol[0] == '/' && symbol.Length >= 5 ;
		}

		/// <summary>
		/// True only for the three exchanges that GetExchangeSubset maps to E-mini subsets.
		/// </summary>
		private bool HasEMiniContracts(NanexxTypes.enuExchanges nExchange)
		{
			return nExchange == NanexxTypes.enuExchanges.enuCME || nExchange == NanexxTypes.enuExchanges.enuCBOT ||
				nExchange == NanexxTypes.enuExchanges.enuNYMEX;
		}

		/// <summary>
		/// Returns the E-mini subset of those three exchanges and enuInvalid for any other.
		/// </summary>
		private NanexxTypes.enuExchanges GetExchangeSubset(NanexxTypes.enuExchanges nExchange)
		{
			switch (nExchange)
			{
				case NanexxTypes.enuExchanges.enuCME:
					return NanexxTypes.enuExchanges.enuCME_EMini;
				case NanexxTypes.enuExchanges.enuCBOT:
					return NanexxTypes.enuExchanges.enuCBOT_EMini;
				case NanexxTypes.enuExchanges.enuNYMEX:
					return NanexxTypes.enuExchanges.enuNYMEX_EMini;
				default:
					return NanexxTypes.enuExchanges.enuInvalid;
			}
		}

		/// <summary>
		/// Drops the first character and the last three: a 6-character string returns the
		/// characters at indexes 1 and 2.
		/// </summary>
		private string GetCommodityBase(string sFutureContract)
		{
			return sFutureContract.Substring(1, sFutureContract.Length - 4);
		}

		/// <summary>
		/// Writes the message to the log and sends it to the client as a status message.
		/// </summary>
		private void SetStatusMessage(string sMessage)
		{
			RTUtils.Log(sMessage);
			OnStatusMessage(sMessage);
		}

		/// <summary>
		/// Order of precedence: the private INI when its force flag is set, otherwise the Settings
		/// dictionary if one was given, otherwise the web INI.
		/// </summary>
		private void LoadServerSettings(ServerSettings settings, string sForceSetting)
		{
			if (CIni.LoadStringBooleanFromIni(msPrivateIniFile, "Settings", sForceSetting, false))
			{
				settings.LoadFromIniFile(msPrivateIniFile);
			}
			else
			{
				if (mSettings != null)
				{
					settings.LoadFromCollection(mSettings);
				}
				else
				{
					settings.LoadFromIniFile(msWebIniFile);
				}
			}
		}

		/// <summary>
		/// True when the address in the stream server file appears, ignoring case, inside any
		/// configured backup server string. A missing file or read error gives false.
		/// </summary>
		private bool StreamServerIsRunningOnBackup()
		{
			string sServerAddress = "";
			int nServerPort = 0;

			try
			{
				if (!ReadServerSettings(msAPIPath, enuServerType.enuStream, ref sServerAddress, ref nServerPort, ref nServerPort))
				{
					return false;
				}

				foreach (string server in mStreamSettings.BackupServers)
				{
					if (server.ToLower().Contains(sServerAddress.ToLower()))
					{
						//File settings for this local machine are pointing to a backup server.
						return true;
					}
				}
				return false;
			}
			catch (Exception e)
			{
				RTUtils.Log("StreamServerIsRunningOnBackup failed: {0}", e.ToString());
				return false;
			}
		}

		/// <summary>
		/// Returns 0 when the address (ignoring case) and both ports match the stream server file,
		/// and 1 otherwise, including when the file is missing or cannot be read.
		/// </summary>
		private int CompareFileStreamServerSettings(string sServer, int nRemotePort, int nLocalPort)
		{
			string sServerAddress = "";
			int nOptionsToFilePort = 0;
			int nOptionsToLocalPort = 0;

			try
			{
				if (!ReadServerSettings(msAPIPath, enuServerType.enuStream, ref sServerAddress,
					ref nOptionsToFilePort, ref nOptionsToLocalPort))
				{
					return 1;
				}
				if (string.Compare(sServer, sServerAddress, true) == 0
					&& nRemotePort == nOptionsToFilePort && nLocalPort == nOptionsToLocalPort)
				{
					return 0;
				}
				return 1;
			}
			catch (Exception e)
			{
				RTUtils.Log("CompareFileStreamServerSettings failed: {0}", e.ToString());
				return 1;
			}
		}

		/// <summary>
		/// This and the following On* helpers forward to the client under the client lock and do
		/// nothing after Unadvise.
		/// </summary>
		private void OnStatusMessage(string sMessage)
		{
			mLockClient.AcquireWriterLock();
			try
			{
				if (moClient != null)
				{
					moClient.OnStatusMessage(sMessage);
				}
			}
			finally
			{
				mLockClient.ReleaseWriterLock();
			}
		}

		private void OnLogon(enuErrorCode nError)
		{
			mLockClient.AcquireWriterLock();
			try
			{
				if (moClient != null)
				{
					moClient.OnLogon(nError);
				}
			}
			finally
			{
				mLockClient.ReleaseWriterLock();
			}
		}

		/// <summary>
		/// A successful connect also resets both last-error slots.
		/// </summary>
		private void OnConnect()
		{
			mLockClient.AcquireWriterLock();
			try
			{
				if (moClient != null)
				{
					moClient.OnConnect();
				}
				mnHistoryLastError = 0;
				mnStreamLastError = 0;
			}
			finally
			{
				mLockClient.ReleaseWriterLock();
			}
		}

		/// <summary>
		/// Clears all symbols and the request queue before notifying the client, but only while a
		/// client is attached.
		/// </summary>
		private void OnDisconnect(enuErrorCode nError)
		{
			mLockClient.AcquireWriterLock();
			try
			{
				if (moClient != null)
				{
					ClearSymbols();
					ClearDataRequestsQueue();
					moClient.OnDisconnect(nError);
				}
			}
			finally
			{
				mLockClient.ReleaseWriterLock();
			}
		}

		private void OnError(enuErrorCode nError, string sDescription, string sSource)
		{
			mLockClient.AcquireWriterLock();
			try
			{
				if (moClient != null)
				{
					moClient.OnError(nError, sDescription, sSource);
				}
			}
			finally
			{
				mLockClient.ReleaseWriterLock();
			}
		}

		private void OnSymbolError(int nClientId, enuErrorCode nError)
		{
			mLockClient.AcquireWriterLock();
			try
			{
				if (moClient != null)
				{
					moClient.OnSymbolError(nClientId, nError);
				}
			}
			finally
			{
				mLockClient.ReleaseWriterLock();
			}
		}

		/// <summary>
		/// Error text for codes returned by the native interest calls, which share the stream
		/// sub-message numbering.
		/// </summary>
		private string SymbolInterestErrorToString(int nError)
		{
			switch ((subMsgStream)nError)
			{
				case subMsgStream.NEXX_SS_INTERESTSETERROR:
					return "Intereset set error";
				case subMsgStream.NEXX_SS_INTERESTDELERROR:
					return "Intereset delete error";
				case subMsgStream.NEXX_SS_MEMERROR_SYMALLOC:
					return "Memory error: sym alloc";
				case subMsgStream.NEXX_SS_MEMERROR_SYMREALLOC:
					return "Memory error: sym realloc";
				case subMsgStream.NEXX_SS_MEMERROR_INSTACKREALLOC:
					return "Memory error: in-stack realloc";
				case subMsgStream.NEXX_SS_MEMERROR_OUTSTACKREALLOC:
					return "Memory error: out-stack realloc";
				case subMsgStream.NEXX_SS_SIMSYMLIMITERROR:
					return "Limit of simultaneous streaming symbols reached";
				default:
					return string.Format("Unknown error ({0})", nError.ToString());
			}
		}

		#region OmniData RT tracing
		/// <summary>
		/// Returns the stream or history log lines between two times. The API folder is searched
		/// first and the user application folder second. A read failure returns the error message
		/// instead of log text.
		/// </summary>
		public string ReadTelvoDexagerLog(bool bStreaming, DateTime dStart, DateTime dEnd)
		{
			try
			{
				string sLogData;
				string sFilePath = "";
				try
				{
					sFilePath = string.Format(@"{0}\{1}.LOG", msAPIPath, bStreaming ? "NXSRLog" : "NXBDLog");
					sLogData = ReadTelvoDexagerLog(sFilePath, dStart, dEnd);
					if (sLogData.Length == 0)
					{
						sFilePath = string.Format(@"{0}\{1}.LOG", modAppUtils.UserAppPath, bStreaming ? "NXSRLog" : "NXBDLog");
						sLogData = ReadTelvoDexagerLog(sFilePath, dStart, dEnd);
					}
					return sLogData;
				}
				catch (Exception e)
				{
					RTUtils.LogException(e, false);
					return "Error Reading the Log: " + sFilePath + ", " + e.Message;
				}
			}
			catch (Exception e)
			{
				modOTError.LogError(e, e.GetHashCode(), e.Message, e.StackTrace, true);
				return "";
			}
		}

		/// <summary>
		/// Appends each line whose parsed time is within the range, inclusive. Lines that do not
		/// parse are skipped, but a bracketed prefix without six numeric parts makes ParseLogEntry
		/// throw.
		/// </summary>
		private string ReadTelvoDexagerLog(string sLogFile, DateTime dStart, DateTime dEnd)
		{
			String sLogEntry = "";
			String sLine = "";
			DateTime dDate = DateTime.MinValue;
			string sEntry = "";

			if (!File.Exists(sLogFile))
			{
				return "";
			}

			using (StreamReader srText = new StreamReader(sLogFile))
			{
				while (!srText.EndOfStream)
				{
					sLine = srText.ReadLine();
					if (ParseLogEntry(sLine, out dDate, out sEntry))
					{
						if (dDate >= dStart && dDate <= dEnd)
						{
							sLogEntry = sLogEntry + sLine + "\n";
						}
					}
				}
			}
			return sLogEntry;
		}

		/// <summary>
		/// Expects "[M-D-Y h:m:s] text". After "-" and ":" become spaces and the brackets are
		/// removed, the parts are read as month, day, year, hour, minute and second. Returns false
		/// for an empty line or a line with no "]".
		/// </summary>
		private bool ParseLogEntry(string sLine, out DateTime dDate, out string sEntry)
		{
			if (sLine.Length == 0)
			{
				dDate = DateTime.MinValue;
				sEntry = "";
				return false;
			}
			string sDate;
			string[] aParts;
			int nPos = sLine.IndexOf("]");
			if (nPos < 0)
			{
				dDate = DateTime.MinValue;
				sEntry = "";
				return false;
			}

			sDate = sLine.Substring(0, nPos);
			sEntry = sLine.Substring(nPos+1).Trim();
			sDate = sDate.Replace("-", " ");
			sDate = sDate.Replace(":", " ");
			sDate = sDate.Replace("[", "");
			sDate = sDate.Replace("]", "");
			aParts = sDate.Split(' ');
			dDate = new DateTime(short.Parse(aParts[2]), short.Parse(aParts[0]), short.Parse(aParts[1]), 
				short.Parse(aParts[3]), short.Parse(aParts[4]), short.Parse(aParts[5]));

			return true;
		}

		/// <summary>
		/// Deletes the stream or history log when it is larger than 1,000,000 bytes; errors are
		/// logged and ignored.
		/// </summary>
		private void CheckLogFileSize(enuServerType nServerType)
		{
			try
			{
				string sLogFile = string.Format(@"{0}\{1}.LOG", msAPIPath, nServerType == enuServerType.enuStream ? "NXSRLog" : "NXBDLog");
				if (File.Exists(sLogFile))
				{
					FileInfo oInfo = new FileInfo(sLogFile);
					if (oInfo.Length > 1000000)
					{
						File.Delete(sLogFile);
					}
				}
			}
			catch (Exception e)
			{
				RTUtils.LogException(e, false);
			}
		}

		/// <summary>
		/// The flag skips a tick while the previous one is still running. The check runs only
		/// between 570 and 960 minutes after midnight, server time.
		/// </summary>
		private void TracingTimer(object stateInfo)
		{
			if (mbInTracingTimer) return;
			mbInTracingTimer = true;
			try
			{
				try
				{
					DateTime oLocalDateTime = moServerTimeZone.ConvertDateFrom(DateTime.Now, moLocalTimeZone, true);
					if (oLocalDateTime.TimeOfDay.TotalMinutes < 570 || oLocalDateTime.TimeOfDay.TotalMinutes >= 960)
					{
						//Market hours: 9:30 AM -> 4:00 PM.
						return;
					}
					DoRTTracing();
				}
				catch (Exception e)
				{
					modOTError.LogException(e, false);
				}
			}
			finally
			{
				mbInTracingTimer = false;
			}
		}

		/// <summary>
		/// Trace check over every server symbol with a nonzero id. It reports symbol strings mapped
		/// under more than one id and symbols with no trade, or optionally no quote, within the
		/// timeout from DEBUG.INI (default 30 s). '$' symbols are not checked for quotes.
		/// </summary>
		private void DoRTTracing()
		{
			ServerSymbol[] aSymbols;
			mlistSymbolsLock.AcquireReaderLock();
			try
			{
				if (mlistServerSymbolsByServerId.Count == 0)
					return;
				aSymbols = new ServerSymbol[mlistServerSymbolsByServerId.Count];
				mlistServerSymbolsByServerId.Values.CopyTo(aSymbols, 0);
			}
			finally
			{
				mlistSymbolsLock.ReleaseReaderLock();
			}
			HashSet<string> setUniqueSymbolIds = new HashSet<string>();
			StringBuilder oDuplicateSymbols = new StringBuilder();
			// Both settings are read again on every tracing tick.
			int nQuotesTimeout = int.Parse(CIni.LoadStringFromIni(modAppUtils.UserAppPath + "\\DEBUG.INI", "RTTracing", "QuotesTimeout", "30"));
			bool bTraceQuotes = CIni.LoadStringFromIni(modAppUtils.UserAppPath + "\\DEBUG.INI", "RTTracing", "TraceQuotes", "0") != "0";
			foreach (ServerSymbol oSymbol in aSymbols)
			{
				//Skip symbols whose interest has been deleted.
				if (oSymbol.ServerId == 0)
				{
					continue;
				}
				// The same string under two ids means one server symbol appears twice in the id
				// map.
				if (setUniqueSymbolIds.Contains(oSymbol.ServerSymbolId))
				{
					oDuplicateSymbols.Append(oSymbol.ServerSymbolId);
					oDuplicateSymbols.Append(",");
				}
				else
				{
					setUniqueSymbolIds.Add(oSymbol.ServerSymbolId);
				}
				if (DateTime.Now.Subtract(oSymbol.LastTradeAt).TotalSeconds > nQuotesTimeout)
				{
					modUtilityMain.goRTTracing.TraceInfo("OmniDataRT module: {0} didn't receive any trade withing the last {1} seconds. Last trade received at {2}.",
						oSymbol.ServerSymbolId, nQuotesTimeout, oSymbol.LastTradeAt);
				}
				if (bTraceQuotes && !oSymbol.ServerSymbolId.StartsWith("$") && DateTime.Now.Subtract(oSymbol.LastQuoteAt).TotalSeconds > nQuotesTimeout)
				{
					modUtilityMain.goRTTracing.TraceInfo("OmniDataRT module: {0} didn't receive any quote withing the last {1} seconds. Last quote received at {2}.",
						oSymbol.ServerSymbolId, nQuotesTimeout, oSymbol.LastQuoteAt);
				}
			}
			if (oDuplicateSymbols.Length != 0)
			{
				modUtilityMain.goRTTracing.TraceInfo("OmniDataRT module: Duplicate symbols - {0}.", oDuplicateSymbols.ToString());
			}
		}
		#endregion

		private const string DATA_MANAGER_PROCESS = "NeXXStreamSlave";
		private const int WM_COMMAND = 273;
		private const int OMNIDATA_MANAGER_SHUTDOWN_MENU_ID = 32774;
		private const int TRADE_FIELDS_MASK = 16904;
		private const int QUOTE_FIELDS_MASK = 3168;
		/// <summary>
		/// Upper limit on requests in progress for symbols with the lowest event priority;
		/// higher-priority symbols are not limited.
		/// </summary>
		private const int MAX_ACTIVE_DATA_REQUESTS = 4;
		private const int NANEXX_ID = 14;
		private const string NANEXX_NAME = "Nanexx";
		private const int OMNIDATA_VENDOR_ID = 11;
		private const string OMNIDATA_VENDOR_NAME = "PrilaVik";
		/// <summary>
		/// The only client, set by Advise. Callbacks read it when publishing, while the On* helpers
		/// read it under mLockClient.
		/// </summary>
		private IOTRealTimeClient moClient;
		private CNSLock mLockClient;
		private string msUser;
		private string msPassword;
		private int mnTimeout;
		private string msAPIPath;
		private string msWebIniFile;
		private string msPrivateIniFile;
		private StringDictionary mSettings;
		private DateTime mdServerSettingsLastRead;
		private StreamServerSettings mStreamSettings;
		private HistoryServerSettings mHistorySettings;
		private bool mbHistoryOnlyMode;
		private bool mbUseTradeSessions;
		private bool mbUseNumBarsRequested;
		private bool mbFilterBeforeStartDate;
		private bool mbFilterAfterEndDate;
		private bool mbUseRequestEndDate;
		/// <summary>
		/// Seconds without activity before RequestDataThread counts a timeout; set to 60 in
		/// CommonConstruct.
		/// </summary>
		private int m_dataRequestTimeout;
		/// <summary>
		/// Connection flags shared by the native callbacks, the connect loops and the worker
		/// thread; they are volatile because they are read and written without locks.
		/// </summary>
		private volatile bool mbStreamServerConnected;
		private volatile bool mbStreamServerConnectFailed;
		private volatile bool mbStreamProgrammaticDisconnect;
		private ManualResetEvent meventStreamDisconnected;
		private volatile bool mbHistoryServerConnected;
		private volatile bool mbHistoryServerConnectFailed;
		private volatile bool mbHistoryProgrammaticDisconnect;
		private ManualResetEvent meventHistoryDisconnected;
		private volatile bool mbConnected;
		private volatile bool mbNonRecoverableError;
		private bool mbFirstInitialize;
		private volatile bool mbInitializing;
		private volatile bool mbTerminated;
		private volatile bool mbTerminating;
		private ManualResetEvent meventTerminate;
		private Timer moReconnectTimer;
		private CNSLock mLockReconnect;
		private Timer moTerminateTimer;
		private CNSLock mLockTerminate;
		private DateTime mdLastCheckedInterest;
		private int mnLastSymbolHandle;
		private int mnLastDataRequestId;
		/// <summary>
		/// Pending history requests keyed by id. Ids grow by one, so enumeration runs oldest first.
		/// </summary>
		private SortedDictionary<int, DataRequest> mlistDataRequests;
		private CNSLock mlistDataRequestsLock;
		/// <summary>
		/// Client symbols by handle, and handles by key: the two maps that OpenSymbol's duplicate
		/// check uses.
		/// </summary>
		private Dictionary<int, Symbol> mlistSymbolsByHandle;
		private Dictionary<string, int> mlistHandlesBySymbolKey;
		private CNSLock mlistSymbolsLock;
		/// <summary>
		/// Server symbols by vendor symbol string, each shared by every client symbol with that
		/// string.
		/// </summary>
		private Dictionary<string, ServerSymbol> mlistServerSymbolsByServerSymbol;
		/// <summary>
		/// Server symbols by the id the stream server assigned; trades and quotes are routed
		/// through this map.
		/// </summary>
		private Dictionary<int, ServerSymbol> mlistServerSymbolsByServerId;
		private NanexxTypes.NanexxCallback mStreamCallback;
		private CNSLock mLockStreamCallback;
		private CNSLock mLockStreamConnect;
		private NanexxTypes.NanexxCallback mHistoryCallback;
		private CNSLock mLockHistoryCallback;
		private CNSLock mLockHistoryConnect;
		/// <summary>
		/// Buffers the stream callback reuses to hold each extracted trade or quote.
		/// </summary>
		private NanexxTypes.NEXX_SType_Trade mtTrade;
		private NanexxTypes.NEXX_SType_Quote mtQuote;
		private NanexxTypes.NEXX_SType_BBOQuote mtBBOQuote;
		private Thread moDataRequestsThread;
		/// <summary>
		/// Server date from the last minute tick; trade and quote times use its Date part.
		/// </summary>
		private DateTime mdServerDate;
		private DateTime mdLastMinuteTickReceived;
		private ITradePeriodMgr moTradePeriodMgr;
		private INSTimeZone moServerTimeZone;
		private INSTimeZone moLocalTimeZone;
		private ManualResetEvent meventInterestSet;
		private ManualResetEvent meventInterestDeleted;
		private CNSLock moSetDelInterestLock;
		private Timer moSetDelInterestTimer;
		/// <summary>
		/// Re-entry flag for SetDelInterestTimer.
		/// </summary>
		private bool mbSetDelInterestTimer;
		private bool mbNewSymbolInterest;
		/// <summary>
		/// Pending interest changes by symbol id, filled by QueueSetInterest and emptied by the
		/// interest timer.
		/// </summary>
		private Dictionary<string, SymbolSetInterest> moSetInterestSymbolsBySymbolId;
		private Timer moTracingTimer;
		private bool mbInTracingTimer;
		private OSVendorUtils.CVendorsUtils moVendorUtils;
		private int mnNumTradesTotal;
		private int mnNumTradesInterval;
		private long mlLaggingTotal;
		private long mlLaggingInterval;
		private DateTime mdLastLogTime;
		private bool mbInternalUse;
		[DllImport("user32.dll", EntryPoint = "SendMessage")]
		private static extern IntPtr SendMessage(IntPtr hWnd, uint Msg, int wParam, int lParam);
		/// <summary>
		/// Milliseconds to wait for an interest acknowledgement.
		/// </summary>
		private int mnSetInterestTimeout = 20000;

		#region OmniData RT tracing
		private string msStreamAPIVersion = "N/A";
		private string msConnectedToStreamServer = "N/A";
		private enuErrorCode mnStreamLastError = enuErrorCode.enuSuccess;
		private string msHistoryAPIVersion = "N/A";
		private string msConnectedToHistoryServer = "N/A";
		private enuErrorCode mnHistoryLastError = enuErrorCode.enuSuccess;
		#endregion

		/// <summary>
		/// Counts down with each queued or high-priority interest, so newer entries get smaller
		/// sort keys.
		/// </summary>
		private int mnLastInterestPriority = int.MaxValue;
	}

}
