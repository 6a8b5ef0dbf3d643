/*
 * Loads the user's saved scan lists from the settings INI into the scan combo and the
 * m_checkedLists table, and keeps the combo, the embedded scan control and the symbol grid in step
 * when a list is picked; choices are written back on save. A timer watchdog marks the server
 * connection dropped after inactivity and reconnects, reloading grid columns and lists. Chart
 * previews are built from the current grid row: a timer callback off the UI thread reads the grid
 * through Invoke, downloads history where needed and posts results back with BeginInvoke, either
 * to the single preview chart or to the paged charts grid. New-symbol and halt alerts are spoken
 * or played as a sound, throttled by interval. m_setUIFromCode is raised around programmatic
 * selection and text changes so handlers can tell them from user actions.
 */
using System;
using System.Threading;
using System.Diagnostics;
using System.Windows.Forms;
using System.IO;
using System.Security.Principal;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Speech;
using System.Speech.Synthesis;
using System.Media;
using System.ServiceModel;
using System.Drawing;
using System.Data;

using C1.Win.C1TrueDBGrid;

using LanraFen.Charting;
using LanraFen.Data;

using OSUtility;
using EldeLin;

using RaltaTra;

namespace RenveDor
{
	public partial class frmLanraFen : Form, IOTProcessStatus, IMessageFilter
	{
		#region - Properties -

		public string GameSymbol {
			get; set;
		}
		public bool ProcessIsCancelable {
			get ; set; 
		}
		public bool ProcessIsCanceled {
			get ; set ; 
		}
		public bool ProcessIsDone {
			get ; set ; 
		}
		/// <summary>
		/// Backed directly by the status label, so progress text assigned here (loading,
		/// reconnecting) shows in the status bar at once.
		/// </summary>
		public string ProcessMajor {
			get { return Status.Text ; }
			set { Status.Text = value; }
		}

		public float ProcessMinorPercent { get; set; }

		public float ProcessPercent {
			get; set ; 
		}
		public bool LockProcessMajor {
			get; set ; 
		}


		#endregion

		#region - Init/Deinit -

		/// <summary>
		/// Rebuilds the lists from scratch: reads Lists/Count, then List_1 through List_Count,
		/// keeps only IDs the symbol list manager still resolves, selects the last used list, and
		/// finally scans every checked list when connected. Key 0 is the "(All Scans)" pseudo-list.
		/// A non-numeric Count makes int.Parse throw.
		/// </summary>
		private void LoadSavedScans()
		{
			int retVal = int.Parse(CIni.LoadStringFromIni(Globals.SettingsFile, "Lists", "Count", "0"));

			string listId ;
			CSymbolList symbolList = null;

			// Everything is cleared first so a repeat call, as on reconnect, does not add entries
			// a second time.
			m_gridData.Clear();
			m_checkedLists.Clear();
			cmbScanList.Items.Clear();
			cmbScanList.Items.Add(new ScanListItem(0, "(All Scans)"));

			lock(m_checkedLists){
				m_checkedLists.Add(0, new ScanListData(0, string.Empty));
			}

			long id = 0;
			// long.MinValue marks "no last-used list saved".
			long selectedListId = long.MinValue;
			string lastMatch = CIni.LoadStringFromIni(Globals.SettingsFile, "Lists", "LastUsed", "");

			if(lastMatch != string.Empty)
				selectedListId = long .Parse(lastMatch);

			// From here lastMatch is reused: it holds an ID string only if the saved last-used
			// list was actually loaded.
			lastMatch = string.Empty;

			for(int i = 1; i<=retVal; i++){
				// Checked on every pass so closing the form stops a long load early.
				if(m_closing)
					return ;

				listId = CIni.LoadStringFromIni(Globals.SettingsFile, "Lists", "List_" + i.ToString(), "");
				symbolList = modPrilaVikMain.goSymbolListManager .FindListByID(null, listId);
				if(symbolList != null){
					id = long.Parse(listId);
					ctlLanraFen.CheckList( listId, true);
					lock(m_checkedLists){
						m_checkedLists.Add(id, new ScanListData(id, symbolList.ListName));
					}

					cmbScanList.Items.Add(new ScanListItem(id, symbolList.ListName));

					if(id == selectedListId)
						lastMatch = listId;
				}
			}

			// The combo always holds the "(All Scans)" entry by this point, so a count of 1 means
			// no saved list was loaded and the first-run defaults below may apply.
			if(cmbScanList.Items.Count <= 1 
				&& CIni.LoadStringBooleanFromIni(Globals.SettingsFile, "General", "FirstRun", true )){
				// Runs at most once: the FirstRun flag is saved as false below. Each of the two
				// fixed IDs that resolves is checked and added; lastMatch is set to the first ID
				// even if it didn't resolve, in which case SelectList finds no match and falls
				// back to index 0.
				long [ ] firstRunListsIDs =  { 30000, 30001 };
				foreach(long firstId in firstRunListsIDs){
					symbolList = modPrilaVikMain.goSymbolListManager.FindListByID(null, firstId.ToString());
					if(symbolList != null){
						ctlLanraFen.CheckList( firstId.ToString(), true);
						lock(m_checkedLists){
							m_checkedLists.Add(firstId, new ScanListData(firstId, symbolList.ListName));
						}

						cmbScanList.Items.Add(new ScanListItem(firstId, symbolList.ListName));
					}
				}
				lastMatch = firstRunListsIDs[0].ToString() ;
				selectedListId = firstRunListsIDs[0] ;
				CIni.SaveStringBooleanToIni(Globals.SettingsFile, "General", "FirstRun", false );
			}

			// With a last-used match the combo, and the scan control when expanded, are set to it;
			// otherwise the "(All Scans)" entry is selected.
			if(lastMatch != string.Empty){
				SelectList(selectedListId);
				if(m_colapsed == false)
					SelectOmniScanControlList( selectedListId );
			} else if(cmbScanList .Items.Count > 0){
				cmbScanList.SelectedIndex = 0;
			}

			// Iterates a snapshot of the keys, so changes to m_checkedLists while ScanList runs do
			// not disturb this loop. Key 0 is included.
			long [ ] lists = new long[m_checkedLists.Count] ;
			m_checkedLists.Keys.CopyTo(lists, 0);

			foreach(long listKey in lists){
				if(m_closing == true)
					return ;
			
				if(m_connected == true){
					ScanList(listKey, true, true, true);
				}
			}
			ProcessMajor = "";
		}
		
		/// <summary>
		/// Writes Count and List_1..List_n in key order, the 0 key included. List_n entries left
		/// over from an earlier, longer save stay in the file but are ignored because loading reads
		/// only up to Count. The last used list is saved only if the selected entry is still
		/// checked.
		/// </summary>
		private void SaveSelectedScans()
		{
			CIni.SaveStringToIni(Globals.SettingsFile, "Lists", "Count", m_checkedLists.Count .ToString());
			int counter = 0;
			foreach(long listKey in m_checkedLists.Keys ){
				CIni.SaveStringToIni(Globals.SettingsFile, "Lists", "List_" + (++counter).ToString(), listKey .ToString());
			}
			// Save last selected list on exit
			if(cmbScanList .Items.Count > 0){
				ScanListItem item = (ScanListItem) cmbScanList .Items[cmbScanList.SelectedIndex];
				if(m_checkedLists.ContainsKey(item.ListId))
					SaveCurrentList(item.ListId );
			}
		}

		private void SaveCurrentList(long listId)
		{
			CIni.SaveStringToIni(Globals.SettingsFile, "Lists", "LastUsed", listId .ToString());
		}
		
		private void UpdateSymbolCount()
		{
			lblSymbolsCount.Text = string.Format("{0} Stocks", tdbSymbols.RowCount );
		}

		/// <summary>
		/// Persists a count per checked list through SaveListCount.
		/// </summary>
		private void SaveListsCounts()
		{
			foreach(long key in m_checkedLists.Keys){
				SaveListCount(key) ;
			}
		}

		#endregion

		#region - Lists Handling -

		/// <summary>
		/// ID 0 means "(All Scans)". Needs a valid SelectedIndex; GetDataRequestInfoFromGrid checks
		/// for -1 before calling this.
		/// </summary>
		private long CurrentListId()
		{
			return ((ScanListItem)cmbScanList.Items[cmbScanList.SelectedIndex]).ListId;
		}

		private CSymbolList CurrentList()
		{
			return GetSymbolList( CurrentListId() );
		}

		private CSymbolList GetSymbolList(long id)
		{
			return modPrilaVikMain.goSymbolListManager.FindListByID(null, id.ToString());
		}

		/// <summary>
		/// Order matters: when expanded, the scan control is synced and scans cleaned up (the
		/// argument is true when the picked list is no longer checked); then the grid is filtered,
		/// the list saved as last used, columns and count updated, and the charts page redrawn at
		/// its last page (-1).
		/// </summary>
		private void cmbScanList_SelectedIndexChanged(object sender, EventArgs e)
		{
			ScanListItem scanListItem = (ScanListItem) cmbScanList .Items[cmbScanList.SelectedIndex];

			if(m_colapsed == false){
				long listId = ((ScanListItem)cmbScanList.SelectedItem).ListId;
				SelectOmniScanControlList(listId);
				CleanupScans(m_checkedLists.ContainsKey(listId) == false);
			}
			FilterGrid(scanListItem.ListId) ;
			SaveCurrentList(scanListItem.ListId );
			UpdateGridColumns(scanListItem.ListId );
			UpdateSymbolCount();

			SetChartsPreviewPage(-1, true);
		}

		/// <summary>
		/// Drops combo entries whose lists are no longer checked, never the "(All Scans)" entry;
		/// with excludeSelected the selected entry survives. The index advances only when nothing
		/// was removed because RemoveAt shifts later items down.
		/// </summary>
		private void CleanupListsCombo(bool excludeSelected)
		{
			int index = 0;
			bool somethingRemoved = false;

			if(cmbScanList.Items.Count == 0)
				return ;
			
			ScanListItem currItem = (ScanListItem)cmbScanList.Items[cmbScanList.SelectedIndex];
			long currId = currItem.ListId;

			while(index < cmbScanList.Items.Count){
				currItem = (ScanListItem)cmbScanList.Items[index];
				if(currItem.ListId != 0 && m_checkedLists.ContainsKey(currItem.ListId) == false){
					if(excludeSelected == true && index == cmbScanList.SelectedIndex){
						++index;
					} else {
						cmbScanList.Items.RemoveAt(index);
						somethingRemoved = true;
					}
				} else 
					++index;
			}
			// Reselects by ID because removals shift indexes. Example: items [0, 5, 7] with 7
			// selected and 5 unchecked; 5 is removed, leaving [0, 7], and SelectList(7) picks
			// index 1. If the selected list itself was removed, SelectList falls back to index 0.
			if(somethingRemoved)
				SelectList(currId);
		}

		/// <summary>
		/// Linear search by ID; -1 when absent.
		/// </summary>
		private int ListIndex(long listId)
		{
			ScanListItem item;
			for( int i = 0 ; i < cmbScanList.Items.Count; ++i){
				item = (ScanListItem) cmbScanList .Items[i];
				if(item.ListId == listId)
					return i;
			}
			return -1;
		}

		private void SelectList(long listId)
		{
			int index = ListIndex(listId);

			// Unknown IDs fall back to the first entry; with an empty combo the index stays -1,
			// which clears the selection.
			if(index < 0 && cmbScanList .Items.Count > 0)
				index = 0;

			// The flag is reset in finally so an exception from the change handler cannot leave it
			// stuck.
			m_setUIFromCode = true;
			try {
				cmbScanList.SelectedIndex = index;
			} finally {
				m_setUIFromCode = false;
			}
		}

		#endregion

		#region - Communication -

		/// <summary>
		/// May be called off the UI thread, so the error box is posted asynchronously through
		/// m_delErrorMessage instead of shown directly.
		/// </summary>
		private void CommandTimeout(CommandProcessing.Command command)
		{
			if(this.InvokeRequired){
				object [ ] parameters = { command.Name + "  timeout.", "Server Error"};
				this.BeginInvoke(m_delErrorMessage, parameters );
				Application.DoEvents();
			} else
				ErrorMessage(command.Name + "  timeout.", "Server Error");
		}

		private void CommandCanceled(CommandProcessing.Command command)
		{
		}

		#endregion

		#region - Connection -

		private void SetUIConnectionStatus(bool connected)
		{
			ConnectionStatus.BackColor = connected ? Color.Green : Color.Red;
		}
		
		/// <summary>
		/// Reentrancy guard: a tick arriving while another is still running returns at once; the
		/// flag is cleared in finally, including on the early returns inside the try.
		/// </summary>
		private void tmrCheckConnection_Tick(object sender, EventArgs e)
		{
			if(Interlocked.Read(ref m_inCheckConnectionTimer) != 0)
				return ;
			Interlocked.Exchange(ref m_inCheckConnectionTimer, 1);
			try {
				// Avoid reconnect logic while manually reconnecting
			if(m_manualReconnect == true)
				return ;

				if(m_paused == true){ // Resume service keep alive from being paused (remote desktop sets this every time the desktop is locked)
					if(DateTime.Now.Subtract(m_pausedTime).TotalSeconds > 1)
						Resume();
				}
				// Has the server sent us any updates recently
				DateTime lastUpdateReceived = m_omniScanAPI.LastConnectionActivityTime;

				// MinValue means no activity has been recorded yet, so there is nothing to time
				// out against and no reconnect is tried.
				if(lastUpdateReceived == DateTime.MinValue)
					return;
				
				// A connection is declared dropped once the last update is older than
				// m_inactivityTimeout.
				if(m_connected ){
					if(DateTime.Now.Subtract(lastUpdateReceived) > m_inactivityTimeout){
						ProcessMajor = modLocalize.TL("CysaTro server inactivity timeout.");
						modOTError.Log("CysaTro server inactivity timeout.");
						m_connected = false;
					}
				} else
					modOTError.Log("Check connection timer: CysaTro server not connected.");

				SetUIConnectionStatus(m_connected);

				// What's the deal? Dropped?
				if(m_connected == false && m_manualReconnect == false) {
					// Next(0,10) returns 0 to 9, so the wait since the last attempt is 5 to 14
					// seconds; with a draw of 3, a retry needs at least 8 seconds. The random
					// spread is drawn anew each tick.
					if (DateTime.Now.Subtract(m_lastConnectAttemptTime).TotalSeconds < (5 + new Random().Next(0,10)))
						return;
					try {
						modOTError.Log("Disconnected from CysaTro server, attempting to reconnect...");
						DisconnectLanraFen(false);
						ReconnectToServer();
					} catch(Exception ex){
						modOTError.Log("Failed to reconnect to LanraFen server: " + ex .Message);
					} finally {
						// Recorded in finally so a failed or throwing attempt also delays the next
						// one.
						m_lastConnectAttemptTime = DateTime.Now;
					}
				}
			} catch(Exception ex){
				modOTError.LogError(ex, -1, ex .Message , ex.StackTrace, true);
			} finally {
				Interlocked.Exchange(ref m_inCheckConnectionTimer, 0);
			}
		}

		/// <summary>
		/// DoEvents lets the status text repaint before the blocking connect. The reload runs only
		/// when ConnectLanraFen succeeds; m_reconnecting is cleared in finally whether it succeeds,
		/// fails or throws.
		/// </summary>
		private void ReconnectToServer()
		{
			ProcessMajor = modLocalize.TL("Disconnected from CysaTro server, attempting to reconnect...");
			Application.DoEvents();
			m_reconnecting = true;
			try {
				if(ConnectLanraFen(true, true)){
					// Columns must be loaded before they are pushed to the server for list 0, and
					// both before LoadSavedScans rescans the lists.
					LoadGridColumnsSafe(); // from api.
					SetGridColumnsToServer(0, false, true); // Load all
					LoadSavedScans();
					SetChartsPreviewPage(-1, true);
					m_reconnecting = false;
					modOTError.Log("Susscessfully reconnected to CysaTro server.");
					ProcessMajor = modLocalize.TL("Successfully reconnected to CysaTro server.");
				}
			} finally {
				m_reconnecting = false;
			}
		}
		#endregion
		
		private void chkLiquidOnly_CheckedChanged(object sender, EventArgs e)
		{
		}
		
		private DateTime ConvertDateTimeESTToLocal(DateTime estTime)
		{
			// Interprets the value as Eastern time through m_tzEastern and converts it to the
			// machine's local zone.
			return TimeZoneInfo.ConvertTime(estTime, m_tzEastern, TimeZoneInfo.Local);
		}

		#region - IOTProcessStatus -

		/// <summary>
		/// These IOTProcessStatus members do nothing here; only the properties above carry state.
		/// </summary>
		public void AnalyzeTime(int nNumMiliSeconds)
		{
		}

		public void CancelProcess() { }

		public void DebugStats(string sStats) {}

		public void DoEvents(bool bPauseQueue) {}

		public void PatternsTime(int nNumMiliSeconds) { }

		public void PauseDataServer(bool bPause) { }

		public void PauseQueue(bool bPause) { }

		public void ProcessError(string sErrorMessage) { }

		public void RTTimeSinceLastUpdate(int nNumSecond) { }

		#endregion

		#region - CreateCOMObject -

		/// <summary>
		/// Returns null when the ProgID is not registered; exceptions from creating the instance
		/// propagate to the caller.
		/// </summary>
		private static object CreateCOMObject(string sProgID)
		{
			Type coreOBType = Type.GetTypeFromProgID(sProgID );
			if(coreOBType != null)
				return Activator.CreateInstance(coreOBType );
			return null;
		}

		#endregion

		#region - Tabs -
		
		/// <summary>
		/// Visibility is always updated; the chart refresh and cleanup run only for user-made tab
		/// changes. Tab 1 is the charts page.
		/// </summary>
		private void tabMain_SelectedIndexChanged(object sender, EventArgs e)
		{
			SetTabMainUI();
			if(m_setUIFromCode == false) {
				if(tabMain.SelectedIndex ==  1)
					SetChartsPreviewPage(-1, true);

				CleanupScans(false);
			}
		}

		/// <summary>
		/// Tab 0 shows the timeframe filter, tab 1 the chart rows/columns panel; the liquid-only
		/// box is always hidden.
		/// </summary>
		private void SetTabMainUI()
		{
			cmbScanTimeframe.Visible = tabMain.SelectedIndex == 0 ;
			chkLiquidOnly.Visible = false;
			lblShowScansFor.Visible = tabMain.SelectedIndex == 0;
			panChartGridRowsCols.Visible = tabMain.SelectedIndex == 1 ;
		}

		#endregion

		#region - OmniScan Control -

		/// <summary>
		/// Flag raised around the call and reset in finally so the change is treated as
		/// programmatic.
		/// </summary>
		private void SelectOmniScanControlList(long listId)
		{
			m_setUIFromCode = true;
			try {
				ctlLanraFen.SetSelectedList(listId.ToString(), false);
			} finally {
				m_setUIFromCode = false;
			}
		}

		#endregion

		#region - Timeframes -

		/// <summary>
		/// With real-time entitlement the combo gets three aggregate entries plus one per
		/// timeframe, and the entry matching m_timeFrameFilter on both filter kind and period is
		/// preselected, index 0 if none matches. Without it the only entry is "(All End-of-Day)".
		/// Setting SelectedIndex raises the change handler, which applies and saves the filter.
		/// </summary>
		private void InitializeTimeframesCombo()
		{
			int selectedIndex = 0 ;

			cmbScanTimeframe.Items.Clear();

			CPeriod noPeriod = new CPeriod(enuPeriodicity.enuPeriodInvalid, 0);

			if(m_omniScanAPI.IsEntitledForCysaTroRealTime == true){
				cmbScanTimeframe.Items.Add(new TimeframeItem(enuTimeframeFilter.enuAll, noPeriod , "(All Timeframes)"));
				cmbScanTimeframe.Items.Add(new TimeframeItem(enuTimeframeFilter.enuAllEndOfDay, noPeriod , "(All End-of-Day)"));
				cmbScanTimeframe.Items.Add(new TimeframeItem(enuTimeframeFilter.enuAllIntraday, noPeriod, "(All Intraday)"));

				foreach(CPeriod period in modPrilaVikMain.goSymbolListManager.Timeframes){
					cmbScanTimeframe.Items.Add(new TimeframeItem(enuTimeframeFilter.enuSpecific, period, period.DescriptionTL));
				}

				TimeframeItem item;
				for(int i = 0; i < cmbScanTimeframe.Items.Count ; ++i){
					item = (TimeframeItem) cmbScanTimeframe.Items[i];
					if(item.TimeframeFilter == m_timeFrameFilter.TimeframeFilter
						&& item.Timeframe .CompareTo(m_timeFrameFilter.Timeframe) == 0 ){
						selectedIndex = i;
						break;
					}
				}
			} else {
				cmbScanTimeframe.Items.Add(new TimeframeItem(enuTimeframeFilter.enuAllEndOfDay, noPeriod , "(All End-of-Day)"));
			}
			cmbScanTimeframe.SelectedIndex = selectedIndex;
		}

		/// <summary>
		/// Without entitlement the end-of-day filter is forced whatever item is selected.
		/// </summary>
		private void cmbScanTimeframe_SelectedIndexChanged(object sender, EventArgs e)
		{
			TimeframeItem timeframeItem = (TimeframeItem) cmbScanTimeframe .Items[cmbScanTimeframe.SelectedIndex];

			if(m_omniScanAPI.IsEntitledForCysaTroRealTime == true){
				ctlLanraFen.SetTimeframeFilter(timeframeItem.TimeframeFilter, timeframeItem.Timeframe, false);
			} else {
				// No entitlement to cysatro real time so show EOD only.
				ctlLanraFen.SetTimeframeFilter(enuTimeframeFilter.enuAllEndOfDay, null, true);
			}

			SaveTimeframeFilterSettings();
		}
		#endregion

		#region - Charting -

		private void chkChartPreview_CheckedChanged(object sender, EventArgs e)
		{
			EnableChartPreview(chkChartPreview.Checked);
		}

		/// <summary>
		/// Hiding the preview collapses the splitter's second panel and hides the auto-preview
		/// option with it.
		/// </summary>
		private void EnableChartPreview(bool enable)
		{
			splitGridChart.Panel2Collapsed = !enable;
			chkAutoChartPreview.Visible = enable ;
			chkChartPreview.Text = enable ? "Hide Chart Preview" : "Show Chart Preview";
		}
		
		/// <summary>
		/// Builds a history request for one symbol of one scan, or returns null when closing,
		/// without a data feed, or when the request does not apply. force skips only the visibility
		/// gate below.
		/// </summary>
		private DataRequestInfo GetDataRequestInfo(bool useUserTimeframe, bool force, bool dynamicUpdate, long scanId, string symbol, DateTime timeEntered)
		{
			if(m_closing == true)
				return null;
			if(UserSettings.NoDataFeedSelected())
				return null;
			
			if(force == false){
				// Unforced requests are refused while paused, or when the auto preview is off and
				// the charts tab is not showing; either one active lets the request through.
				if(m_paused == true 
					|| ((chkChartPreview.Checked == false || chkAutoChartPreview.Checked == false)
						&& (m_colapsed == true || tabMain.SelectedIndex != 1))){
					return null;
				}
			}

			long currentListId = CurrentListId();
			// Outside "(All Scans)" only the currently selected scan is charted.
			if(currentListId != 0 && scanId != currentListId)
				return null;

			CSymbolList symbolList = GetSymbolList(scanId);
			if(symbolList ==  null)
				return null;
			
			DataRequestInfo info = new DataRequestInfo();
			info .NumRecs = 100; // Default for EOD

			CPeriod timeFrame;
			// Period choice: the user's timeframe when asked for and set; else, with entitlement
			// and only pre/post-market criteria, 15-minute bars with 50 records; else the list's
			// minimum timeframe with 100 records.
			if(useUserTimeframe && m_userTimeframe != null)
				timeFrame = m_userTimeframe;
			else 
				if(m_omniScanAPI.IsEntitledForCysaTroRealTime == true
					&& symbolList.HasOnlyPrePostMarketCriterias()){

					timeFrame = new CPeriod(enuPeriodicity.enuPeriodMinutes, 15);
					info.NumRecs = 50; // pre/post market period
				} else {
					info.NumRecs = 100; // Default for EOD

					timeFrame = symbolList.GetMinimumTimeframe();
				}

			if(timeFrame == null || timeFrame .Periodicity == enuPeriodicity.enuPeriodInvalid){
				modOTError.Log("List {0} didn't returned a valid minimum timeframe", symbolList.ListName);
				return null;
			}
			if(m_omniScanAPI.IsEntitledForCysaTroRealTime == false && timeFrame.Intraday){
				// Initialize changes the CPeriod in place, so when it came from m_userTimeframe
				// that field's object is changed too.
				timeFrame.Initialize(enuPeriodicity.enuPeriodDaily, 1, enuPeriodicity.enuPeriodDaily, 1, string.Empty);
			}

			info.DynamicUpdate = dynamicUpdate;
			info.UsePrePostMarketData = symbolList.HasPrePostMarketCriterias();
			info.Symbol = symbol;
			info.Timeframe = timeFrame;
			info.EntryDate = timeEntered;
			// Session bounds: the open date from now, the previous close from the close just
			// before that open, and the close set to the previous close while in session, else to
			// the close of the session that opened.
			INSTradePeriodPC tradingSchedule = (INSTradePeriodPC) TelvoDexager.Instance.DefaultTP(timeFrame.Periodicity, timeFrame.Compression);
			info.TradingSessionOpenDate = tradingSchedule.MakeOpenDate(DateTime.Now);
			info.TradingSessionPrevCloseDate = tradingSchedule.MakeCloseDate(info.TradingSessionOpenDate.AddMinutes(-1));
			if(tradingSchedule.InSession(DateTime.Now))
				info.TradingSessionCloseDate = info.TradingSessionPrevCloseDate;
			else
				info.TradingSessionCloseDate = tradingSchedule.MakeCloseDate(info.TradingSessionOpenDate);

			info.EndDate = TelvoDexager.Instance.DefaultTP(timeFrame.Periodicity, timeFrame.Compression).MakeTradeDate(DateTime.Now);

			// StartDate lies NumRecs bars before EndDate; for daily bars and 100 records, 100
			// trading days back.
			info.StartDate = TelvoDexager.Instance.DefaultTP(timeFrame.Periodicity, timeFrame.Compression).DateBarsAfter(info.EndDate, -info.NumRecs);
			info.ScanName = symbolList.ListName;
			return info;
		}

		/// <summary>
		/// Resolves the request from a grid row; a negative row, as the timer passes, means row 0.
		/// Under "(All Scans)" the row's Scan column names the list. Rows without a symbol or trade
		/// time give null. The trade time is parsed with the current culture.
		/// </summary>
		private DataRequestInfo GetDataRequestInfoFromGrid(int row, bool force)
		{
			if(m_closing == true)
				return null;
			if(UserSettings.NoDataFeedSelected())
				return null;
			if(force == false && chkChartPreview.Checked == false)
				return null;

			if(cmbScanList.SelectedIndex < 0)
				return null;

			long scanId = CurrentListId();
			if(row < 0)
				row = 0;

			CSymbolList symbolList;
			int bookmark = tdbSymbols.RowBookmark(row);
			if(scanId == 0){
				symbolList = modPrilaVikMain.goSymbolListManager.FindListByName(tdbSymbols .Columns["Scan"].CellText(bookmark));
				if( symbolList == null)
					return null ;
				scanId = long.Parse(symbolList.ListID);
			}

			string symbol = tdbSymbols.Columns["Symbol"].CellText(bookmark);
			if(symbol == string.Empty)
				return null;
			string timeEntered = tdbSymbols .Columns["TradeTime"].CellText(bookmark);
			if(timeEntered == string.Empty)
				return null;

			return GetDataRequestInfo(true, true, false, scanId, symbol, DateTime.Parse(timeEntered));
		}

		/// <summary>
		/// Main preview: updated only when both preview boxes are checked; with server charting the
		/// history is downloaded here and replaces data, and a failed download leaves the chart as
		/// it was. A copy of info is stored as UserData so later requests can be compared with what
		/// is shown.
		/// </summary>
		private void SetChartPreviewData(bool mainChart, bool dynamicUpdate, HistoricalData data, DataRequestInfo info, bool refresh)
		{
			if(mainChart){
				if(chkAutoChartPreview.Checked && chkChartPreview.Checked){
					if(UseCysaTroForCharting() == true
						&& DownloadHistory(info, true, out data) == false )
						return ;
					ctlChartPreview.Chart.Data = data;
					ctlChartPreview.Chart.UserData = new DataRequestInfo(info);
					ctlChartPreview.Chart.EntryDate = info.EntryDate;
					ctlChartPreview.Chart.TradingSessionOpenDate = info.TradingSessionOpenDate;
					ctlChartPreview.Chart.TradingSessionCloseDate = info.TradingSessionCloseDate;
					ctlChartPreview.Chart.TradingSessionPrevCloseDate = info.TradingSessionPrevCloseDate;
					ctlChartPreview.Chart.ScanName = info .ScanName;

					if(refresh){
						ctlChartPreview .Refresh();
					}
				} 
			} else {
				// The charts grid is drawn only when expanded and on the charts tab, under the
				// same lock the resize and dispose paths take.
				if(m_colapsed == false && tabMain.SelectedIndex == 1){ // make sure this causes no flickering
					lock(m_chartsGrid){
						// Keeps a user on the last page there as rows arrive: with 3 pages and
						// page 2 shown, new rows making 4 pages move the view to page 3. Dynamic
						// updates redraw only when on the last page.
						bool leaveLastPage = m_pageCounter.CurrentPage == m_pageCounter.NumPages - 1;
						m_pageCounter.NumItems = tdbSymbols .RowCount;
						if(leaveLastPage){
							m_pageCounter.CurrentPage = m_pageCounter.NumPages - 1;
						}
						if(dynamicUpdate == false || leaveLastPage == true){
							m_chartsGrid.HighlightCurrent = leaveLastPage;
							m_chartsGrid.Chart(data, info, refresh);
						}
						SetChartPageControls();
					}
				}
			}
		}

		/// <summary>
		/// Pages are shown 1-based; the flag marks the text change as programmatic.
		/// </summary>
		private void SetChartPageControls()
		{
			m_setUIFromCode = true;
			try {
				lblFirstChartPage.Text = "1";
				txtCurrentChartPage.Text = ( m_pageCounter.CurrentPage + 1).ToString();
				lblNumChartPages.Text = m_pageCounter.NumPages.ToString() ;
			}finally{
				m_setUIFromCode = false;
			}
		}

		/// <summary>
		/// Timer callback off the UI thread, hence Invoke and BeginInvoke below. List counts are
		/// refreshed every tick, even with no data feed; charts only once AutoUpdateChartsInterval
		/// seconds have passed. The timestamp is updated only after both chart steps complete
		/// without an exception.
		/// </summary>
		private void AutoChartPreviewTimer(object state)
		{
			if(Interlocked.Read(ref m_inChartPreviewTimer) != 0)
				return;
			Interlocked.Exchange(ref m_inChartPreviewTimer, 1);
			try {
				if(m_closing == true)
					return ;

				BeginInvoke(m_delUpdateListsCounts);

				if(UserSettings.NoDataFeedSelected())
					return ;

				if(DateTime.Now.Subtract(m_lastChartPreviewTimerTriggered).TotalSeconds < UserSettings.ChartSettings.AutoUpdateChartsInterval )
					return ;
				SetAutoChartPreviewChart() ;
				SetAutoChartPreviewGrid() ;
				m_lastChartPreviewTimerTriggered = DateTime .Now;
			} catch (Exception ex) {
				modOTError.LogException(ex, true);
			} finally {
				Interlocked.Exchange(ref m_inChartPreviewTimer, 0);
			}
		}

		private void SetAutoChartPreviewChart()
		{
			HistoricalData data = null;
			// Invoke is synchronous so the grid is read on the UI thread before continuing.
			DataRequestInfo info = (DataRequestInfo) Invoke(m_delGetDataRequestInfoFromGrid, -1, false);
			if(info == null)
				return ;

			// Skips the refresh when the chart already shows data for an equal request.
			if(ctlChartPreview.Chart.Data != null
				&& info.CompareTo(ctlChartPreview.Chart.UserData) == 0){
				return ;
			}

			// With server charting null data is posted and SetChartPreviewData downloads on the UI
			// thread; otherwise history is downloaded here on the worker thread and posted only on
			// success.
			if(UseCysaTroForCharting() == true){
				BeginInvoke(m_delSetChartPreviewData, true, info.DynamicUpdate, data, info, true);
				return ;
			}

			if(DownloadHistory(info, true, out data) == true){
				BeginInvoke(m_delSetChartPreviewData, true, info.DynamicUpdate, data, info, true);
				return ;
			}

		}

		private void SetAutoChartPreviewGrid()
		{
			BeginInvoke(m_delRefreshChartPage);
		}

		/// <summary>
		/// On the last page the page is redrawn; elsewhere only the page count is updated so the
		/// user's current page is not redrawn.
		/// </summary>
		private void RefreshChartPage()
		{
			if(m_pageCounter.CurrentPage == m_pageCounter.NumPages - 1){
				SetChartsPreviewPage(-1, false );
			} else {
				m_pageCounter.NumItems = tdbSymbols .RowCount;
				SetChartPageControls();
			}
		}

		#endregion

		#region - Others -
		/// <summary>
		/// Runs only when marked dirty; the flag is cleared first. Each checked list's count
		/// becomes the number of m_gridData rows with its ListId and Status 'A', selected under a
		/// lock on m_gridData; lists that do not resolve are skipped.
		/// </summary>
		private void UpdateListsCounts()
		{
			if(m_listCountsDirty){
				m_listCountsDirty = false;
				CSymbolList symbolList;
				DataRow [ ] rows = null;
				foreach(long key in m_checkedLists.Keys){
					symbolList = GetSymbolList(key);
					if(symbolList != null ){
						lock(m_gridData){
							rows = m_gridData.Select(string.Format("ListId={0} AND Status='A'", key));
						}
						symbolList.Count = rows.Length;
					}
				}
				ctlLanraFen .RefreshSymbolCount();
			}
		}
		#endregion

		#region - Grid Event Handlers -
		
		/// <summary>
		/// An empty name means the list named in the Scan column of the grid's current row.
		/// </summary>
		private CSymbolList GetGridCurrentList(string listName)
		{
			if(listName == string.Empty){
				int bookmark = tdbSymbols .RowBookmark(tdbSymbols.Row);
				listName = tdbSymbols  .Columns["Scan"].CellText( bookmark );
			}
			return modPrilaVikMain.goSymbolListManager .FindListByName(listName) ;
		}
		
		/// <summary>
		/// The charts grid is disposed under its lock so no drawing inside that lock overlaps; grid
		/// columns are saved afterwards.
		/// </summary>
		private void frmLanraFen_FormClosed(object sender, FormClosedEventArgs e)
		{
			lock(m_chartsGrid){
				m_chartsGrid.Dispose();
			}
			SaveGridColumns();
		}

		/// <summary>
		/// A zero row or column count is ignored. User-made changes also redraw the last page and
		/// refresh the page labels with the flag raised.
		/// </summary>
		private void numUpDownChartRows_ValueChanged(object sender, EventArgs e)
		{
			if(numUpDownChartRows.Value == 0 || numUpDownChartColumns.Value == 0)
				return ;
			lock(m_chartsGrid){
				m_chartsGrid .SetRowsCols((int) numUpDownChartRows.Value , (int) numUpDownChartColumns.Value);
				m_chartsGrid.Resize( tabMain.TabPages[1].Size );

				if(m_setUIFromCode == false) {
					SetChartsPreviewPage(-1, false);
					m_setUIFromCode = true;
					txtCurrentChartPage.Text = (m_pageCounter.CurrentPage + 1).ToString();
					lblNumChartPages.Text = (m_pageCounter.NumPages).ToString();
					m_setUIFromCode = false;
				}
			}
		}

		/// <summary>
		/// Same steps as the rows handler; both read both controls, so either change applies the
		/// full layout.
		/// </summary>
		private void numUpDownChartColumns_ValueChanged(object sender, EventArgs e)
		{
			if(numUpDownChartRows.Value == 0 || numUpDownChartColumns.Value == 0)
				return ;

			lock(m_chartsGrid){
				m_chartsGrid .SetRowsCols((int) numUpDownChartRows.Value , (int) numUpDownChartColumns.Value);
				m_chartsGrid.Resize( tabMain.TabPages[1].Size );

				if(m_setUIFromCode == false) {
					SetChartsPreviewPage(-1, false);
					m_setUIFromCode = true;
					txtCurrentChartPage.Text = (m_pageCounter.CurrentPage + 1).ToString();
					lblNumChartPages.Text = (m_pageCounter.NumPages).ToString();
					m_setUIFromCode = false;
				}
			}
		}

		/// <summary>
		/// Copies the double-clicked chart's data and session fields into the main preview.
		/// UserData is assigned by reference, so the next auto-preview comparison tests against
		/// this request.
		/// </summary>
		private void ChartGridDoubleClick(object sender, EventArgs e)
		{
			LanraFen.Charting.ctlChart control = (LanraFen.Charting.ctlChart) sender;
			ctlChartPreview.Chart.Data = control .Chart.Data ;
			ctlChartPreview.Chart.UserData = control .Chart.UserData ;
			ctlChartPreview.Chart.EntryDate = control .Chart.EntryDate ;
			ctlChartPreview.Chart.TradingSessionOpenDate = control .Chart.TradingSessionOpenDate ;
			ctlChartPreview.Chart.TradingSessionCloseDate = control .Chart.TradingSessionCloseDate ;
			ctlChartPreview.Chart.TradingSessionPrevCloseDate = control .Chart.TradingSessionPrevCloseDate ;
			ctlChartPreview.Chart.ScanName = control .Chart.ScanName ;
			ctlChartPreview.Refresh();
		}

		/// <summary>
		/// Returns while the charts grid does not exist yet.
		/// </summary>
		private void tabCharts_Resize(object sender, EventArgs e)
		{
			if(m_chartsGrid == null)
				return ;
			lock(m_chartsGrid){
				m_chartsGrid.Resize( tabCharts.Size);
			}
		}

		#endregion

		#region - Alerts -

		/// <summary>
		/// halted below 0 announces a halt, above 0 a resume, 0 a new symbol. Unless forced, alerts
		/// closer than MaxAlertInterval seconds are dropped: with 5 and the last alert 3 seconds
		/// ago, nothing plays.
		/// </summary>
		private void AlertNewSymbol(string symbol, string scanName, bool force, int halted)
		{
			if(UserSettings.AlertSettings.AlertsEnabled == false)
				return ;
			if(UserSettings.AlertSettings.OnlyAlertWhenAppIsNotActive && m_formActive)
				return ;

			if(force == false){
				if(DateTime.Now.Subtract(m_lastAlertPlayedTime).TotalSeconds < UserSettings.AlertSettings.MaxAlertInterval )
					return ; // Don't play too often
			}

			if(UserSettings.AlertSettings.AlertsSpeakSymbols){
				try {
					try {
						// When the configured voice cannot be selected, the first installed voice
						// is used; with none installed the alert is dropped and the time is not
						// updated.
						m_synthesizer.SelectVoice( UserSettings.AlertSettings.AlertsSpeakVoice );
					} catch {
						ReadOnlyCollection<InstalledVoice> installedVoices = m_synthesizer.GetInstalledVoices( );
						if(installedVoices.Count == 0){
							modOTError.Log(UserSettings.AlertSettings.AlertsSpeakVoice + " voice not available, and no other voices are installed." );
							return ;
						}
						
						modOTError.Log(UserSettings.AlertSettings.AlertsSpeakVoice + " voice not available, using " + installedVoices[0].VoiceInfo.Name );
						m_synthesizer .SelectVoice( installedVoices[0].VoiceInfo.Name );
					}

					// Are we alerting on halted or new symbol?
					if(halted != 0) {
						// Each halt is announced once per symbol, and a resume only for a symbol
						// whose halt was announced, which also clears it.
						if(halted < 0) { // Halted
							if(m_stocksHaltedAlerts.Contains(symbol) == true) // Already alerted in halt
								return;
							m_stocksHaltedAlerts.Add(symbol);
						} else { // Resumed
							if(m_stocksHaltedAlerts.Contains(symbol) == false) // Not halted
								return;
							m_stocksHaltedAlerts.Remove(symbol);
						}

						m_synthesizer.Speak(symbol.ToUpper() + " " + (halted <0 ? "halted." : "resumed."));
					} else {
						// The scan name is appended only when enabled and non-empty. Speech errors
						// are logged and the alert time is still updated.
						m_synthesizer .Speak(symbol.ToUpper() + (UserSettings.AlertSettings.AlertsSpeakScan && scanName != string.Empty ? " in " + scanName : string.Empty));
					}
				} catch (Exception ex) {
					modOTError.LogException(ex, false);
				}
			} else {
				// A bare file name is looked up under Globals.SoundsPath; a missing file drops the
				// alert without updating the time.
				string fileName = UserSettings.AlertSettings .AlertFile;
				if(Path.GetDirectoryName(UserSettings.AlertSettings .AlertFile ) == ""){
					fileName = Globals.SoundsPath + "/" + fileName;
				}
				if(File.Exists(fileName) == false)
					return;
				m_soundPlayer .SoundLocation = fileName ;
				m_soundPlayer .Play();
			}
			m_lastAlertPlayedTime = DateTime.Now;
		}
		#endregion

		#region - Form Events -
		
		/// <summary>
		/// Clearing the last alert time lets the first alert after an activation change play at
		/// once.
		/// </summary>
		private void frmLanraFen_Activated(object sender, EventArgs e)
		{
			m_formActive = true;
			m_lastAlertPlayedTime = DateTime.MinValue;
		}

		private void frmLanraFen_Deactivate(object sender, EventArgs e)
		{
			m_formActive = false;
			m_lastAlertPlayedTime = DateTime.MinValue;
		}

		/// <summary>
		/// Only user drags are recorded; resizes made from code raise m_resizeProgramatic and are
		/// skipped.
		/// </summary>
		private void splitGridScans_SplitterMoved(object sender, SplitterEventArgs e)
		{
			if(m_resizeProgramatic == true)
				return ;
			m_splitGridScansDistance = splitGridScans.SplitterDistance;
		}

		private void splitGridChart_SplitterMoved(object sender, SplitterEventArgs e)
		{
			if(m_resizeProgramatic == true)
				return ;
			m_splitGridChartPreviewDistance = splitGridChart.SplitterDistance;
		}

		#endregion
	}
}
