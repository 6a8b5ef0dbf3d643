/*
 * Wraps a real-time market data object, created by CreateObject or passed to SetRTObject, and
 * registers itself as that object's callback client through Advise. Each On* callback adds an
 * event to one of two per-priority lists under that list's own lock. Field changes for one symbol
 * merge into a single queued EventMultiFieldChange, which is found through a parallel map keyed by
 * symbol handle. A timer started by Initialize drains the lists, lowest index first, and marshals
 * each event through a hidden form onto the thread that built this object, where SendEventDelegate
 * passes it to the subscriber. The expected order is CreateObject or SetRTObject, then Initialize,
 * and finally Terminate or DestroyObject.
 */
using System;
using System.Collections.Generic;
using System.Threading;
using OmniDataRT;
[System.Runtime.InteropServices.Guid(modGUIDs.RTMANAGER_GUID)]
[System.Runtime.InteropServices.ProgId(modGUIDs.PROJECT_NAME + ".RTManager")]
public class RTManager : EldeLin.IOTRealTimeClient
{
	/// <summary>
	/// Receiver of delivered events. EventsSubscribe sets it and EventsUnsubscribe clears it, and
	/// it is read at send time, so a change takes effect on the next event.
	/// </summary>
	private EldeLin.IRTManagerEvents moSubcriber;
	/// <summary>
	/// Null until CreateObject or SetRTObject runs. Most pass-through methods call it without a
	/// null check and log the resulting exception instead.
	/// </summary>
	private EldeLin.IOTRealTimeV2 moRTObject;
	/// <summary>
	/// Cookie returned by Advise, which DestroyObject hands back to Unadvise.
	/// </summary>
	private int mnAdviseCookie = 0;
	private bool mbOmniDataRT = false;
	private bool mbInitialized = false;
	private bool mbTerminating = false;
	/// <summary>
	/// Holds this instance in a field so it can be passed by ref to Advise.
	/// </summary>
	private EldeLin.IOTRealTimeClient moThis = null;
	private bool mbEnabled;
	private bool mbPaused;
	private bool mbUIDetectorFeatureEnabled;
	private bool mbEnableFastNotify;
	/// <summary>
	/// Guards only mbEnabled and mbPaused, not the event lists.
	/// </summary>
	private OSUtility.CNSLock mflagsLock;
	/// <summary>
	/// Pending events, one list per priority index. Index 0 is drained first.
	/// </summary>
	private List<EventBase>[] maListEvents;
	/// <summary>
	/// For each priority, maps a symbol handle to the EventMultiFieldChange already in the matching
	/// list, so later changes merge into that event instead of adding new ones.
	/// </summary>
	private Dictionary<int, EventMultiFieldChange>[] maListSymbolEvents;
	/// <summary>
	/// One lock per priority, guarding both the list and the map at that index.
	/// </summary>
	private OSUtility.CNSLock[] maListEventsLock;
	private ushort[] manPriorityMask;
	/// <summary>
	/// Index of the list that connection, error and history events go into. It is only read in this
	/// class, so it keeps its default 0, the list drained first.
	/// </summary>
	private int mnPriorityHighest;
	private int mnPriorityLowest = 1;
	/// <summary>
	/// Set while a timer tick runs so that overlapping ticks return at once. It is a plain flag,
	/// not a lock.
	/// </summary>
	private bool mbProcessingEvents = false;
	private Timer moProcessEventsTimer = null;
	/// <summary>
	/// Hidden form whose Invoke runs delivery on the thread that created this object.
	/// </summary>
	private OSUtility.frmThreadSynch mThreadSynch;
	private delegate void DelegateSendEvent(EventBase oEvent);
	private DelegateSendEvent moDelSendEvent = null;
	/// <summary>
	/// Set by OnConnect and cleared by OnDisconnect. ProcessEvents checks it before putting
	/// undelivered events back on pause.
	/// </summary>
	private bool mbConnected = false;
	public RTManager()
	{
		// Construction errors are logged, not thrown, so a failure here leaves an object with only
		// some of its arrays built.
		try
		{
			moThis = this;
			maListSymbolEvents = new Dictionary<int, EventMultiFieldChange>[2];
			maListEvents = new List<EventBase>[2];
			maListEventsLock = new OSUtility.CNSLock[2];
			manPriorityMask = new ushort[2];
			// Two priority levels. Each list and map starts with room for 500 entries.
			for (int i = 0; i < maListEvents.Length; i++)
			{
				maListSymbolEvents[i] = new Dictionary<int, EventMultiFieldChange>(500);
				maListEvents[i] = new List<EventBase>(500);
				maListEventsLock[i] = new OSUtility.CNSLock("", "RTManager_ListEventsLock", 5000);
				manPriorityMask[i] = (ushort)(1 >> i);
			}
			mflagsLock = new OSUtility.CNSLock("", "RTManager_FlagsLock", 5000);
			mbEnabled = true;
			mbPaused = false;
			mThreadSynch = new OSUtility.frmThreadSynch();
			// The handle is made now, on the creating thread, so Invoke from the timer thread
			// runs the events there.
			IntPtr hThreadSynch = mThreadSynch.Handle;
		}
		catch (Exception ex)
		{
			EldeLin.modOTError.LogError(ex, ex.GetHashCode(), ex.Message, ex.StackTrace, true);
		}
	}
	public string VendorName
	{
		get
		{
			// Returns an empty string while no data object is attached.
			if (moRTObject == null) 
				return "";
			return moRTObject.VendorName;
		}
	}
	public bool UIDetectorFeatureEnabled
	{
		get
		{
			return mbUIDetectorFeatureEnabled;
		}
		set
		{
			mbUIDetectorFeatureEnabled = value;
		}
	}
	/// <summary>
	/// When false, every queuing callback drops its event and ProcessEvents stops delivering the
	/// batch it is working on.
	/// </summary>
	public bool Enabled
	{
		get
		{
			mflagsLock.AcquireReaderLock();
			try
			{
				return mbEnabled;
			}
			finally
			{
				mflagsLock.ReleaseReaderLock();
			}
		}
		set
		{
			mflagsLock.AcquireWriterLock();
			try
			{
				mbEnabled = value;
			}
			finally
			{
				mflagsLock.ReleaseWriterLock();
			}
		}
	}
	/// <summary>
	/// When true, the timer skips its tick and ProcessEvents puts the rest of its current batch
	/// back into the queue.
	/// </summary>
	public bool Paused
	{
		get
		{
			mflagsLock.AcquireReaderLock();
			try
			{
				return mbPaused;
			}
			finally
			{
				mflagsLock.ReleaseReaderLock();
			}
		}
		set
		{
			mflagsLock.AcquireWriterLock();
			try
			{
				mbPaused = value;
			}
			finally
			{
				mflagsLock.ReleaseWriterLock();
			}
		}
	}
	/// <summary>
	/// Read without a lock.
	/// </summary>
	public bool IsProcessingEvents
	{
		get
		{
			return mbProcessingEvents;
		}
	}
	/// <summary>
	/// Asks the data object's indexer whether the given service is connected. Returns false when
	/// there is no object or the call throws.
	/// </summary>
	public bool Connected(EldeLin.enuService nServiceType)
	{
		try
		{ 
			if(moRTObject == null)
				return false;
			return moRTObject[nServiceType];       
		}
		catch(System.Exception ex)
		{
			EldeLin.modOTError.LogError(ex, ex.GetHashCode(), ex.Message, ex.StackTrace, true);
            return false;
		}  
	}
	/// <summary>
	/// Sums the list counts without taking the list locks, so the value can be out of date while
	/// callbacks are adding events.
	/// </summary>
	public int NumEvents
	{
		get
		{
			int nNumEvents = 0;
			for (int nPriority = 0; nPriority < maListEvents.Length; nPriority++)
			{
				nNumEvents += maListEvents[nPriority].Count;
			}
			return nNumEvents;
		}
	}
	public DateTime OldestQueItem
	{
		get
		{
			return DateTime.MinValue;
		}
	}
	/// <summary>
	/// Each output starts as "N/A". Real values come only from an object whose exact type is
	/// RTNanexx; a subclass would not match the type check.
	/// </summary>
	public void GetSessionInfo(ref string sAPIVersion, ref string sStreamingServer, ref string sHistoryServer, ref string sCompositeServer)
	{
		try
		{
			sAPIVersion = "N/A";
			sStreamingServer = "N/A";
			sHistoryServer = "N/A";
			sCompositeServer = "N/A";
			if ((moRTObject != null) && (moRTObject.GetType() == typeof(RTNanexx)))
			{
				((RTNanexx) moRTObject).GetSessionInfo(ref sAPIVersion, ref sStreamingServer, ref sHistoryServer, ref sCompositeServer);
			}
		}
		catch (Exception ex)
		{
			EldeLin.modOTError.LogError(ex, ex.GetHashCode(), ex.Message, ex.StackTrace, true);
		}
	}
	/// <summary>
	/// Loads sObject from an assembly file in the application folder when sAssembly is non-empty,
	/// otherwise creates it through COMCreateObject. It then records the type and fast-notify flag
	/// and advises. A failure is only logged, so moRTObject may be set but not advised.
	/// </summary>
	public void CreateObject(string sAssembly, string sObject)
	{
		try
		{
			moDelSendEvent = SendEventDelegate;
			if (sAssembly.Length > 0)
				moRTObject = (EldeLin.IOTRealTimeV2)(Activator.CreateInstanceFrom(OSUtility.modAppUtils.AppPath + "\\" + sAssembly, sObject).Unwrap());
			else moRTObject = (EldeLin.IOTRealTimeV2)modRTManager.COMCreateObject(sObject);

			mbOmniDataRT = (moRTObject.GetType() == typeof(RTNanexx));
			mbEnableFastNotify = moRTObject.EnableFastNotify;
			mnAdviseCookie = moRTObject.Advise(ref moThis, -1);
		}
		catch (Exception ex)
		{
			EldeLin.modOTError.LogError(ex, ex.GetHashCode(), ex.Message, ex.StackTrace, true);
		}
	}
	/// <summary>
	/// Same wiring as CreateObject, but for an object the caller has already built.
	/// </summary>
	public void SetRTObject(EldeLin.IOTRealTimeV2 rtObject)
	{
		try
		{
			moDelSendEvent = SendEventDelegate;
			moRTObject = rtObject;
			mbEnableFastNotify = moRTObject.EnableFastNotify;
			mnAdviseCookie = moRTObject.Advise(ref moThis, -1);
			mbOmniDataRT = (moRTObject.GetType() == typeof(RTNanexx));
		}
		catch (Exception ex)
		{
			EldeLin.modOTError.LogError(ex, ex.GetHashCode(), ex.Message, ex.StackTrace, true);
		}
	}
	/// <summary>
	/// Terminate runs before Unadvise so the timer and data session stop before the callback link
	/// is removed.
	/// </summary>
	public void DestroyObject()
	{
		try
		{
			if (moRTObject != null)
			{
				Terminate();
				moRTObject.Unadvise(mnAdviseCookie);
				moRTObject = null;
			}
		}
		catch (Exception ex)
		{
			EldeLin.modOTError.LogError(ex, ex.GetHashCode(), ex.Message, ex.StackTrace, true);
		}
	}
	/// <summary>
	/// Calls Terminate first to end any earlier session and clear its queue. The timer starts
	/// before the data object connects, so events raised during connect get drained. mbInitialized
	/// is set only after the data object's Initialize returns; until then SendEventDelegate
	/// discards events.
	/// </summary>
	public void Initialize(string sHost, string sUser, string sPassword, Int16 nTimeOut)
	{
		try
		{
			Terminate();
			mbTerminating = false;
			moDelSendEvent = SendEventDelegate;
			// First tick after 500 ms, then one every 100 ms.
			moProcessEventsTimer = new Timer(ProcessEventsTimer, null, 500, 100);
			moRTObject.Initialize(sHost, sUser, sPassword, nTimeOut);
			mbInitialized = true;
		}
		catch (Exception ex)
		{
			EldeLin.modOTError.LogError(ex, ex.GetHashCode(), ex.Message, ex.StackTrace, true);
		}
	}
	/// <summary>
	/// Does nothing unless Initialize has completed. mbTerminating is set first so that delivery in
	/// ProcessEvents and SendEventDelegate stops while the data object shuts down.
	/// </summary>
	public void Terminate()
	{
		try
		{
			if (! mbInitialized) 
				return;
			mbTerminating = true;
			if (moRTObject != null)
			{
				moRTObject.Terminate();
			}
			if (moProcessEventsTimer != null)
			{
				System.Threading.AutoResetEvent are = new System.Threading.AutoResetEvent(false);
				moProcessEventsTimer.Dispose(are);
				are.Close();
				moProcessEventsTimer = null;
				moDelSendEvent = null;
			}
			// Reset must run before mbInitialized is cleared, because it returns early when the
			// object is not initialized.
			Reset();
			mbInitialized = false;
		}
		catch (Exception ex)
		{
			EldeLin.modOTError.LogError(ex, ex.GetHashCode(), ex.Message, ex.StackTrace, true);
		}
	}
	/// <summary>
	/// Clears both lists and maps, each under its own writer lock. Does nothing before Initialize
	/// has completed.
	/// </summary>
	public void Reset()
	{
		try
		{
			if (! mbInitialized) 
				return;
			for (int nPriority = 0; nPriority < maListEvents.Length; nPriority++)
			{
				maListEventsLock[nPriority].AcquireWriterLock();
				try
				{
					maListEvents[nPriority].Clear();
					maListSymbolEvents[nPriority].Clear();
				}
				finally
				{
					maListEventsLock[nPriority].ReleaseWriterLock();
				}
			}
		}
		catch (Exception ex)
		{
			EldeLin.modOTError.LogError(ex, ex.GetHashCode(), ex.Message, ex.StackTrace, true);
		}
	}
	public void EventsSubscribe(EldeLin.IRTManagerEvents oSubscriber)
	{
		try
		{
			moSubcriber = oSubscriber;
		}
		catch (Exception ex)
		{
			EldeLin.modOTError.LogError(ex, ex.GetHashCode(), ex.Message, ex.StackTrace, true);
		}
	}
	public void EventsUnsubscribe()
	{
		try
		{ 
			moSubcriber = null;
		}
		catch (Exception ex)
		{
			EldeLin.modOTError.LogError(ex, ex.GetHashCode(), ex.Message, ex.StackTrace, true);
		}
	}
	/// <summary>
	/// Returns an empty string if the call fails.
	/// </summary>
	public string VendorSymbol(string sSymbol, string sCountry, string sOTExchange, EldeLin.enuSymbolType nSymbolType)
	{
		try
		{
			return moRTObject.VendorSymbol(sSymbol, sCountry, sOTExchange, nSymbolType);
		}
		catch (Exception ex)
		{
			EldeLin.modOTError.LogError(ex, ex.GetHashCode(), ex.Message, ex.StackTrace, true);
			return "";
		}
	}
	/// <summary>
	/// Returns the data object's symbol handle, or 0 if the call fails.
	/// </summary>
	public int OpenSymbol(string sSymbol, string sCountry, string sExchange, EldeLin.enuSymbolType nSymbolType, bool bUsePrePostMarketData)
	{
		try
		{
			return moRTObject.OpenSymbol(sSymbol, sCountry, sExchange, nSymbolType, bUsePrePostMarketData);
		}
		catch (Exception ex)
		{
			EldeLin.modOTError.LogError(ex, ex.GetHashCode(), ex.Message, ex.StackTrace, true);
			return 0;
		}
	}
	public void CloseSymbol(int nSymbolHandle)
	{
		try
		{
			moRTObject.CloseSymbol(nSymbolHandle);
		}
		catch (Exception ex)
		{
			EldeLin.modOTError.LogError(ex, ex.GetHashCode(), ex.Message, ex.StackTrace, true);
		}
	}
	/// <summary>
	/// Setter form: passes the field mask for a symbol handle to the data object.
	/// </summary>
	public void RequestFields(int nSymbolHandle, int nFieldMask)
	{
		try
		{
			moRTObject.set_RequestFields(nSymbolHandle, nFieldMask);
		}
		catch (Exception ex)
		{
			EldeLin.modOTError.LogError(ex, ex.GetHashCode(), ex.Message, ex.StackTrace, true);
		}
	}
	/// <summary>
	/// Getter form: returns the data object's field mask, or 0 if the call fails.
	/// </summary>
	public int RequestFields(int nSymbolHandle)
	{
		try
		{
			return moRTObject.get_RequestFields(nSymbolHandle);
		}
		catch (Exception ex)
		{
			EldeLin.modOTError.LogError(ex, ex.GetHashCode(), ex.Message, ex.StackTrace, true);
			return 0;
		}
	}
	/// <summary>
	/// Takes every list lock in index order so no callback can add events while events are moved.
	/// The global manager is told to reset the handle for the lowest priority and to set it
	/// otherwise; if it returns false, nothing moves. Every queued event for the handle in another
	/// list is then appended to list nPriority, with its map entry. For example, with nPriority 0,
	/// events for handle 7 move from list 1 to the end of list 0.
	/// </summary>
	public void SetSymbolPriority(string sSource, int nSymbolHandle, EldeLin.enuEventPriority nPriority)
	{
		try
		{
			for (int nNewPriority = 0; nNewPriority < maListEventsLock.Length; nNewPriority++)
			{
				maListEventsLock[nNewPriority].AcquireWriterLock();
			}
			try
			{
			    // Add or Reset the priority of the symbol handle
			    if (nPriority == EldeLin.enuEventPriority.enuPriorityLowest)
			    {
				    if (! OSUtility.modUtilityMain.goEventProcessingManager.ResetEventPriority(sSource, nSymbolHandle)) return;
			    }
			    else
			    {
				    if (! OSUtility.modUtilityMain.goEventProcessingManager.SetEventPriority(sSource, nSymbolHandle)) return;
			    }
			    for (int nOriginalListPriority = 0; nOriginalListPriority < maListEvents.Length; nOriginalListPriority++)
			    {
				    // The target list keeps its own events in place.
				    if (nOriginalListPriority == ((int) nPriority)) 
					    continue;
				    // The index advances only when nothing was removed, because RemoveAt shifts
				    // the next element into nIdx.
				    for (int nIdx = 0; nIdx < maListEvents[nOriginalListPriority].Count; )
				    {
					    if (maListEvents[nOriginalListPriority][nIdx].SymbolHandle == nSymbolHandle)
					    {
						    maListEvents[((int) nPriority)].Add(maListEvents[nOriginalListPriority][nIdx]);
						    EventMultiFieldChange oEvent;
						    if (maListSymbolEvents[nOriginalListPriority].TryGetValue(maListEvents[nOriginalListPriority][nIdx].SymbolHandle, out oEvent)) 
						    {
							    // Check if a multi field change event with this symbol handle exists in the new list
							    EventMultiFieldChange oEvent2;
							    if (! maListSymbolEvents[((int) nPriority)].TryGetValue(maListEvents[nOriginalListPriority][nIdx].SymbolHandle, out oEvent2)) 
							    {
								    // If none exists just move the multi field change event to the new list
								    maListSymbolEvents[((int) nPriority)].Add(oEvent.SymbolHandle, oEvent);
							    }
							    else
							    {
								    // In this case the moved event stays in the target list but is
								    // not entered into the target map, and the source map entry is
								    // still removed below.
								    EldeLin.modOTError.Log("SetSymbolPriority: Add the individual field to the existing multi field change event path reached.");
							    }
							    maListSymbolEvents[nOriginalListPriority].Remove(oEvent.SymbolHandle);
						    }
						    maListEvents[nOriginalListPriority].RemoveAt(nIdx);
					    }
					    else nIdx++;
				    }
			    }
			}
			finally
			{
				for (int nNewPriority = 0; nNewPriority < maListEventsLock.Length; nNewPriority++)
				{
					maListEventsLock[nNewPriority].ReleaseWriterLock();
				}
			}
		}
		catch (Exception ex)
		{
			EldeLin.modOTError.LogError(ex, ex.GetHashCode(), ex.Message, ex.StackTrace, true);
		}
	}
	/// <summary>
	/// Returns right away. Results arrive later through OnDataChange and are queued for the
	/// subscriber, unless a DownloadData for the same handle is waiting.
	/// </summary>
	public bool RequestData(int nSymbolHandle, DateTime dStartDate, DateTime dEndDate, int nNumRecs, EldeLin.enuPeriodicity nPeriodicity, Int16 nCompression, Int16 nDownloadCompression, bool bDownloadPrePostMarketData)
	{
		try
		{
			return moRTObject.RequestData(nSymbolHandle, dStartDate, dEndDate, nNumRecs, nPeriodicity, nCompression, nDownloadCompression, bDownloadPrePostMarketData);
		}
		catch (Exception ex)
		{
			EldeLin.modOTError.LogError(ex, ex.GetHashCode(), ex.Message, ex.StackTrace, true);
			return false;
		}
	}
	
	/// <summary>
	/// 1 while a DownloadData call waits and 0 otherwise. It is a long so Interlocked.Read can be
	/// used.
	/// </summary>
	private long m_dataRequestPending;
	/// <summary>
	/// Symbol handle whose next history callback goes to the waiting DownloadData.
	/// </summary>
	private int m_dataRequestSymbolHandle;
	/// <summary>
	/// These arrays are filled by OnDataChange for the waiting download and copied out by
	/// DownloadData.
	/// </summary>
	private DateTime[] m_adDate;
	private float[] m_afOpen;
	private float[] m_afHigh;
	private float[] m_afLow;
	private float[] m_afClose;
	private float[] m_afVolume;
	private float[] m_afOpenInt;
	
	/// <summary>
	/// Blocking form of RequestData. All outputs are reset first, so after an error or timeout,
	/// which is logged and not rethrown, the caller sees 0 records and null arrays. The history
	/// callback has to arrive on another thread, because this loop holds the calling thread until
	/// the flag clears.
	/// </summary>
	public void DownloadData(int nSymbolHandle, DateTime dStartDate, DateTime dEndDate, int nNumRecs, EldeLin.enuPeriodicity nPeriodicity, Int16 nCompression, Int16 nDownloadCompression, bool bDownloadPrePostMarketData, int timeout, ref int numRecs, ref DateTime[] adDate, ref float[] afOpen, ref float[] afHigh, ref float[] afLow, ref float[] afClose, ref float[] afVolume, ref float[] afOpenInt)
	{
		try
		{
			numRecs = 0;
			adDate = null;
			afOpen = null;
			afHigh = null;
			afLow = null;
			afClose = null;
			afVolume = null;
			afOpenInt = null;
			
			// Only one download may wait at a time.
			if (System.Threading.Interlocked.Read(ref m_dataRequestPending) != 0)
			{
				throw new System.ApplicationException("Another historical data request is pending.");
			}
			
			// The handle is stored before the flag is raised, so OnDataChange sees the right
			// handle once the flag reads 1.
			m_dataRequestSymbolHandle = nSymbolHandle;
			System.Threading.Interlocked.Exchange(ref m_dataRequestPending, 1);
			
			try
			{
			    moRTObject.RequestData(nSymbolHandle, dStartDate, dEndDate, nNumRecs, nPeriodicity, nCompression, nDownloadCompression, bDownloadPrePostMarketData);
			
			    // timeout is in seconds. For example, 30 gives up once a little more than 30
			    // seconds have passed, checking about every millisecond.
			    DateTime oTimeoutDate = DateTime.Now;
			    while (System.Threading.Interlocked.Read(ref m_dataRequestPending) != 0)
			    {
			        if (DateTime.Now.Subtract(oTimeoutDate).TotalSeconds > timeout)
			        {
			            throw new System.TimeoutException("Download history error: Timeout.");
			        }
			        System.Threading.Thread.Sleep(1);
			    }
			
			    // The record count is taken from the converted date array.
			    numRecs = (m_adDate != null) ? m_adDate.Length : 0;
			    adDate = m_adDate;
			    afOpen = m_afOpen;
			    afHigh = m_afHigh;
			    afLow = m_afLow;
			    afClose = m_afClose;
			    afVolume = m_afVolume;
			    afOpenInt = m_afOpenInt;
			}
			finally
			{
				// The flag is cleared even after a timeout, so a callback that arrives late is
				// queued as a normal event instead.
				System.Threading.Interlocked.Exchange(ref m_dataRequestPending, 0);
			}
		}
		catch (Exception ex)
		{
			EldeLin.modOTError.LogError(ex, ex.GetHashCode(), ex.Message, ex.StackTrace, true);
		}
	}
	
	/// <summary>
	/// Has effect only when the data object's exact type is RTNanexx. Otherwise the getter returns
	/// false and the setter does nothing.
	/// </summary>
	public bool UseRequestEndDate
	{
		get
		{
			return (moRTObject != null) && (moRTObject.GetType() == typeof(RTNanexx)) && ((RTNanexx)moRTObject).UseRequestEndDate;
		}
		set
		{
			if ((moRTObject != null) && (moRTObject.GetType() == typeof(RTNanexx)))
			{
				((RTNanexx)moRTObject).UseRequestEndDate = value;
			}
		}
	}
	
	/// <summary>
	/// Same RTNanexx-only rule as UseRequestEndDate.
	/// </summary>
	public bool HistoryOnlyMode
	{
		get
		{
			return (moRTObject != null) && (moRTObject.GetType() == typeof(RTNanexx)) && ((RTNanexx)moRTObject).HistoryOnlyMode;
		}
		set
		{
			if ((moRTObject != null) && (moRTObject.GetType() == typeof(RTNanexx)))
			{
				((RTNanexx)moRTObject).HistoryOnlyMode = value;
			}
		}
	}
	/// <summary>
	/// Queues into list 0 by literal index rather than through mnPriorityHighest.
	/// </summary>
	public void OnStatusMessage(string sMessage)
	{
		try
		{
			if (! Enabled) return;
			maListEventsLock[0].AcquireWriterLock();
			try
			{
				maListEvents[0].Add(new EventStatusMessage(manPriorityMask[mnPriorityHighest], 0, sMessage));
			}
			finally
			{
				maListEventsLock[0].ReleaseWriterLock();
			}
		}
		catch (Exception ex)
		{
			EldeLin.modOTError.LogError(ex, ex.GetHashCode(), ex.Message, ex.StackTrace, true);
		}
	}
	/// <summary>
	/// Like the other queuing callbacks, it drops the event while disabled and adds under the
	/// target list's writer lock.
	/// </summary>
	public void OnLogon(EldeLin.enuErrorCode nStatus)
	{
		try
		{
			if (! Enabled) return;
			maListEventsLock[mnPriorityHighest].AcquireWriterLock();
			try
			{
				maListEvents[mnPriorityHighest].Add(new EventLogon(manPriorityMask[mnPriorityHighest], 0, nStatus));
			}
			finally
			{
				maListEventsLock[mnPriorityHighest].ReleaseWriterLock();
			}
		}
		catch (Exception ex)
		{
			EldeLin.modOTError.LogError(ex, ex.GetHashCode(), ex.Message, ex.StackTrace, true);
		}
	}
	/// <summary>
	/// mbConnected is updated even when disabled, so the pause logic in ProcessEvents sees the real
	/// state.
	/// </summary>
	public void OnConnect()
	{
		try
		{
			mbConnected = true;
			if (! Enabled) return;
			maListEventsLock[mnPriorityHighest].AcquireWriterLock();
			try
			{
				maListEvents[mnPriorityHighest].Add(new EventConnect(manPriorityMask[mnPriorityHighest], 0));
			}
			finally
			{
				maListEventsLock[mnPriorityHighest].ReleaseWriterLock();
			}
		}
		catch (Exception ex)
		{
			EldeLin.modOTError.LogError(ex, ex.GetHashCode(), ex.Message, ex.StackTrace, true);
		}
	}
	/// <summary>
	/// Reset clears everything still queued before the disconnect event is added. The subscriber
	/// then gets the disconnect without older pending updates, though a batch already taken by the
	/// timer can still be delivered.
	/// </summary>
	public void OnDisconnect(EldeLin.enuErrorCode nErrorCode)
	{
		try
		{
			mbConnected = false;
			Reset();
			if (! Enabled) return;
			maListEventsLock[mnPriorityHighest].AcquireWriterLock();
			try
			{
				maListEvents[mnPriorityHighest].Add(new EventDisconnect(manPriorityMask[mnPriorityHighest], 0, nErrorCode));
			}
			finally
			{
				maListEventsLock[mnPriorityHighest].ReleaseWriterLock();
			}
		}
		catch (Exception ex)
		{
			EldeLin.modOTError.LogError(ex, ex.GetHashCode(), ex.Message, ex.StackTrace, true);
		}
	}
	public void OnError(EldeLin.enuErrorCode nErrorCode, string sErrorDescription, string sErrorSource)
	{
		try
		{
			if (! Enabled) return;
			maListEventsLock[mnPriorityHighest].AcquireWriterLock();
			try
			{
				maListEvents[mnPriorityHighest].Add(new EventError(manPriorityMask[mnPriorityHighest], 0, nErrorCode, sErrorDescription, sErrorSource));
			}
			finally
			{
				maListEventsLock[mnPriorityHighest].ReleaseWriterLock();
			}
		}
		catch (Exception ex)
		{
			EldeLin.modOTError.LogError(ex, ex.GetHashCode(), ex.Message, ex.StackTrace, true);
		}
	}
	/// <summary>
	/// The priority comes from the global manager for this handle. The first change since the last
	/// drain creates one event, stored in both the list and the map; later changes add into it, so
	/// it keeps the position of the first change. For example, three updates for handle 5 between
	/// ticks produce one event holding three field sets.
	/// </summary>
	public void OnFieldChange(int nSymbolHandle, Int16 nNumFields, EldeLin.enuField[] anFields, object[] aoValues, bool bCorrection)
	{
		try
		{
			if (! Enabled) return;
			EventMultiFieldChange oEvent;
			int nPriority = (int) OSUtility.modUtilityMain.goEventProcessingManager.GetEventPriority(nSymbolHandle);
			maListEventsLock[nPriority].AcquireWriterLock();
			try
			{
				if (! maListSymbolEvents[nPriority].TryGetValue(nSymbolHandle, out oEvent))
				{
					oEvent = new EventMultiFieldChange(manPriorityMask[nPriority], 0, nSymbolHandle);
					maListSymbolEvents[nPriority].Add(nSymbolHandle, oEvent);
					maListEvents[nPriority].Add(oEvent);
				}
				oEvent.Add(nNumFields, anFields, aoValues, bCorrection);
			}
			finally
			{
				maListEventsLock[nPriority].ReleaseWriterLock();
			}
		}
		catch (Exception ex)
		{
			EldeLin.modOTError.LogError(ex, ex.GetHashCode(), ex.Message, ex.StackTrace, true);
		}
	}
	/// <summary>
	/// History callback, either sent to a waiting DownloadData or queued for the subscriber.
	/// </summary>
	public void OnDataChange(int nSymbolHandle, EldeLin.enuPeriodicity nPeriodicity, Int16 nCompression, int nNumRecs, double[] adDateTime, float[] afOpen, float[] afHigh, float[] afLow, float[] afClose, float[] afVolume, float[] afOpenInt, bool bEndOfData, bool bCorrection)
	{
		try
		{
			if (! Enabled) return;

			maListEventsLock[mnPriorityHighest].AcquireWriterLock();
			try
			{
			    // A pending blocking download claims the next history callback for its symbol
			    // handle, and that callback is not queued for the subscriber.
			    if (System.Threading.Interlocked.Read(ref m_dataRequestPending) != 0 && nSymbolHandle == m_dataRequestSymbolHandle)
			    {
			        m_adDate = new DateTime[nNumRecs];
			        // Converts OLE Automation date values to DateTime. Only the first nNumRecs
			        // entries are read.
			        for (int i = 0; i < nNumRecs; i++) m_adDate[i] = DateTime.FromOADate(adDateTime[i]);
			        // The price arrays are stored by reference, not copied.
			        m_afOpen = afOpen;
			        m_afHigh = afHigh;
			        m_afLow = afLow;
			        m_afClose = afClose;
			        m_afVolume = afVolume;
			        m_afOpenInt = afOpenInt;
			        // Clearing the flag releases the polling loop in DownloadData.
			        System.Threading.Interlocked.Exchange(ref m_dataRequestPending, 0);
			    }
			    else
			    {
			        var oEvent = new EventDataChange(manPriorityMask[mnPriorityHighest], 0, nSymbolHandle, nPeriodicity, nCompression, nNumRecs, adDateTime, afOpen, afHigh, afLow, afClose, afVolume, afOpenInt, bEndOfData, bCorrection);
			        maListEvents[mnPriorityHighest].Add(oEvent);
			    }
			}
			finally
			{
				maListEventsLock[mnPriorityHighest].ReleaseWriterLock();
			}
		}
		catch (Exception ex)
		{
			EldeLin.modOTError.LogError(ex, ex.GetHashCode(), ex.Message, ex.StackTrace, true);
		}
	}
	public void OnServerCorrection(string sCountry, string sExchange, EldeLin.enuSymbolType nSymbolType, string sSymbol, EldeLin.enuPeriodicity nPeriodicity, Int16 nCompression)
	{
		try
		{
			if (! Enabled) return;
			maListEventsLock[mnPriorityHighest].AcquireWriterLock();
			try
			{
				maListEvents[mnPriorityHighest].Add(new EventServerCorrection(manPriorityMask[mnPriorityHighest], 0, sCountry, sExchange, nSymbolType, sSymbol, nPeriodicity, nCompression));
			}
			finally
			{
				maListEventsLock[mnPriorityHighest].ReleaseWriterLock();
			}
		}
		catch (Exception ex)
		{
			EldeLin.modOTError.LogError(ex, ex.GetHashCode(), ex.Message, ex.StackTrace, true);
		}
	}
	public void OnSymbolError(int nSymbolHandle, EldeLin.enuErrorCode nErrorCode)
	{
		try
		{
			if (! Enabled) return;
			maListEventsLock[mnPriorityHighest].AcquireWriterLock();
			try
			{
				EventSymbolError oEvent = new EventSymbolError(manPriorityMask[mnPriorityHighest], 0, nSymbolHandle, nErrorCode);
				maListEvents[mnPriorityHighest].Add(oEvent);
			}
			finally
			{
				maListEventsLock[mnPriorityHighest].ReleaseWriterLock();
			}
		}
		catch (Exception ex)
		{
			EldeLin.modOTError.LogError(ex, ex.GetHashCode(), ex.Message, ex.StackTrace, true);
		}
	}
	/// <summary>
	/// This callback is ignored and queues nothing.
	/// </summary>
	public void OnTimeSinceLastUpdate(int lNumSeconds)
	{
	}
	/// <summary>
	/// This callback is ignored and queues nothing.
	/// </summary>
	public void OnUserMessage(string sMessage)
	{
	}
	/// <summary>
	/// Runs on a thread-pool thread. For each priority in index order it swaps in a fresh list and
	/// map under the lock, then delivers the taken batch outside the lock so callbacks can keep
	/// adding. Before any list after the first, it stops if a lower-index list has gained events,
	/// so the next tick starts with those.
	/// </summary>
	private void ProcessEventsTimer(System.Object stateInfo)
	{
		if (mbProcessingEvents || Paused) return;
		mbProcessingEvents = true;
		try
		{
			for (int nPriority = 0; nPriority < maListEvents.Length; nPriority++)
			{
				if (Paused || nPriority > 0 && EventsWithHigherPriorityAdded((EldeLin.enuEventPriority) nPriority)) break;
				List<EventBase> oEvents;
				maListEventsLock[nPriority].AcquireWriterLock();
				try
				{
					// This continue still runs the finally block, so the lock is released.
					if (maListEvents[nPriority].Count <= 0) continue;
					oEvents = maListEvents[nPriority];
					maListEvents[nPriority] = new List<EventBase>(500);
					maListSymbolEvents[nPriority] = new Dictionary<int, EventMultiFieldChange>(500);
				}
				finally
				{
					maListEventsLock[nPriority].ReleaseWriterLock();
				}
				// Receives the fresh list, map and lock, so on pause the unsent events go back in
				// front of any that arrived since the swap.
				ProcessEvents(nPriority, oEvents, maListEvents[nPriority], maListSymbolEvents[nPriority], maListEventsLock[nPriority]);
			}
		}
		catch (Exception ex)
		{
			EldeLin.modOTError.LogException(ex, true);
		}
		finally
		{
			mbProcessingEvents = false;
		}
	}
	/// <summary>
	/// Delivers the batch in order through Invoke, which waits until the form's thread has run
	/// SendEventDelegate. Termination or disabling ends the loop and the rest of the batch is not
	/// delivered. On pause, the delivered events are trimmed and the rest are reinserted at the
	/// front of the live list; each field-change event is put back in the map or merged in front of
	/// the entry already there.
	/// </summary>
	private void ProcessEvents(int priority, List<EventBase> tempEvents, List<EventBase> originalEvents, Dictionary<int, EventMultiFieldChange> originalSymbolEvents, OSUtility.CNSLock originalEventsLock)
	{
		for (int nIndex = 0; nIndex < tempEvents.Count; nIndex++)
		{
			if (mbTerminating || (! Enabled)) break;
			if (Paused)
			{
				originalEventsLock.AcquireWriterLock();
				try
				{
					// While disconnected, the rest of the batch is not put back.
					if (! mbConnected) 
						break;
					if (nIndex > 0) 
						tempEvents.RemoveRange(0, nIndex);
					originalEvents.InsertRange(0, tempEvents);
					foreach (EventBase oEventBase in tempEvents)
					{
						if (oEventBase.GetType() == typeof(EventMultiFieldChange) && oEventBase.SymbolHandle != 0)
						{
							EventMultiFieldChange oOriginalEvent;
							if (! originalSymbolEvents.TryGetValue(oEventBase.SymbolHandle, out oOriginalEvent))
							{
								originalSymbolEvents.Add(oEventBase.SymbolHandle, (EventMultiFieldChange)oEventBase);
							}
							else oOriginalEvent.InsertFront((EventMultiFieldChange)oEventBase);
						}
					}
					break;
				}
				finally
				{
					originalEventsLock.ReleaseWriterLock();
				}
			}
			mThreadSynch.Invoke(moDelSendEvent, tempEvents[nIndex]);
		}
	}
	private bool EventsWithPriorityAdded(EldeLin.enuEventPriority priority)
	{
		maListEventsLock[((int) priority)].AcquireReaderLock();
		try
		{
			return maListEvents[((int) priority)].Count > 0;
		}
		finally
		{
			maListEventsLock[((int) priority)].ReleaseReaderLock();
		}
	}
	/// <summary>
	/// Returns true if any list with a smaller index than priority is non-empty. For priority 1,
	/// only list 0 is checked.
	/// </summary>
	private bool EventsWithHigherPriorityAdded(EldeLin.enuEventPriority priority)
	{
		for (int nIdx = ((int) priority) - 1; nIdx >= 0; nIdx--)
		{
			maListEventsLock[((int) priority)].AcquireReaderLock();
			try
			{
				if (maListEvents[nIdx].Count > 0) 
					return true;
			}
			finally
			{
				maListEventsLock[((int) priority)].ReleaseReaderLock();
			}
		}
		return false;
	}
	/// <summary>
	/// Runs on the form's thread. Events are discarded before Initialize completes and during
	/// Terminate. moSubcriber is passed as it is, which may be null after EventsUnsubscribe.
	/// </summary>
	private void SendEventDelegate(EventBase oEvent)
	{
		if (! mbInitialized || mbTerminating) 
			return;
		oEvent.Send(moSubcriber);
	}
}
