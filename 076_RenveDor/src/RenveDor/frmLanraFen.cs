/*
 * Main window that hosts the scan-list control, a symbol grid, a chart preview and a grid of
 * charts, and drives the scan, charting and script engines behind them. The constructor builds the
 * callback delegates, both command queues and the Eastern time zone. FormLoad restores the layout
 * and saved settings. FormShown runs Initialize, which starts the script engine, the scan engine,
 * the charting engine and the saved scans in that order, then starts the preview and export
 * timers, and registers the form as an application message filter. Input seen by the filter stamps
 * a pause time, and Resume replays queued server events into the grid before clearing the paused
 * flag. Closing stops timers and the filter first, then saves state, terminates queues and
 * engines, and writes the settings back.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Imaging;
using System.Media;
using System.Runtime.InteropServices;
using System.Threading;
using System.Windows.Forms;
using System.Windows.Forms.VisualStyles;
using CommandProcessing;
using C1.Win.C1TrueDBGrid;
using LanraFen;
using LanraFen.Charting;
using RenveDor.Properties;
using EldeLin;
using OSExchangeMgr;
using OSUtility;
using RaltaTra;
using OSIndi;
using OSVBA;
using OSVotingEngine;
using System.Speech.Synthesis;

namespace RenveDor 
{
	public partial class frmLanraFen : Form, IOTProcessStatus, IMessageFilter 
   {
		#region Events delegates
		/// <summary>
		/// Win32 message ranges: 0x100–0x108 covers the keyboard messages and 0x200–0x209 the mouse
		/// messages; PreFilterMessage tests each message against these inclusive bounds.
		/// </summary>
		private const int WM_KEYFIRST = 256;
		private const int WM_KEYLAST = 264;
		private const int WM_MOUSEFIRST = 512;
		private const int WM_MOUSELAST = 521;

		private const string VT7_EXE_NAME = "VisualTrader70";
		private const string VT8_EXE_NAME = "VisualTrader80";
		private const string VT9_EXE_NAME = "VisualTrader90";
		private const string VT10_EXE_NAME = "VisualTrader100";
		private const string VT11_EXE_NAME = "VisualTrader110";
		private const string VT12_EXE_NAME = "VisualTrader120";

		private LanraFen.LanraFenAPI		  m_omniScanAPI;
		/// <summary>
		/// Set to 30 seconds in the constructor.
		/// </summary>
		private TimeSpan					  m_scanTimeout;
		/// <summary>
		/// Ninety seconds normally, or TimeSpan.MaxValue when Settings.Default.Debug is on, which
		/// means the timeout never elapses in practice.
		/// </summary>
		private TimeSpan					  m_inactivityTimeout;

		private DataTable					  m_gridData;
		private DataView					  m_gridView;

		private CSecurity				      m_securityVotingEngine;

		private EldeLin.IOTLanbeTro		      m_ctrlVT7 = null;
		private EldeLin.IOTLanbeTro		      m_ctrlVT8 = null;
		private EldeLin.IOTLanbeTro		      m_ctrlVT9 = null;
		private EldeLin.IOTLanbeTro	      m_ctrlVT10 = null;
		private EldeLin.IOTLanbeTro	      m_ctrlVT11 = null;
		private EldeLin.IOTLanbeTro	      m_ctrlVT12 = null;

		private LanraFen.LanraFenAPI.ScanSymbolAddedDelegate		m_delScanSymbolAdded;
		private LanraFen.LanraFenAPI.ScanSymbolRemovedDelegate		m_delScanSymbolRemoved;
		private LanraFen.LanraFenAPI.DataFieldsChangedDelegate		m_delDataFieldsChanged;
		private LanraFen.LanraFenAPI.DisconnectedDelegate				m_delUserDisconnected;

		private ProgressDelegate					m_delScanProgress;
		private ProgressDelegate					m_delRefreshDataColumnsProgress;
		private ScanCompletedDelegate				m_delScanCompleted;
		private ScanOperationCompletedDelegate		m_delScanOperationCompleted;
		private ErrorMessageDelegate				m_delErrorMessage;
		private SetChartPreviewDataDelegate			m_delSetChartPreviewData;
		private UpdateListsCountsDelegate			m_delUpdateListsCounts;
		private ChartSymbolDelegate					m_delChartSymbol;
		private RefreshChartPageDelegate			m_delRefreshChartPage;
      private GetDataRequestInfoFromGridDelegate m_delGetDataRequestInfoFromGrid;
		#endregion

		#region UI state data members
      private int							  m_expandedWidth;
      private int							  m_colapsedWidth;
      private int							  m_splitGridScansDistance;
      private int							  m_splitGridChartPreviewDistance;
      private bool						  m_resizeProgramatic;
      private bool						  m_closing;
      #endregion

		private TimeZoneInfo				  m_tzEastern;

		/// <summary>
		/// Both dictionaries are keyed by the long list id.
		/// </summary>
		private Dictionary<long, ScanListData> m_checkedLists;
		private Dictionary<long, ScanListData> m_selectedLists;
		private long						  m_selectedListId;
		private bool						  m_colapsed;
		private TimeframeItem				  m_timeFrameFilter;
		private String[]					  m_columnsServerToClient;

		#region Progress data members
		private int							  m_progressShowCount;
		/// <summary>
		/// Compared against zero in PreFilterMessage; while it is non-zero, keyboard and mouse
		/// messages are swallowed.
		/// </summary>
		private int							  m_waitStateCount;
		#endregion

		#region Connection data members
		private CommandQueue					m_scanCommands;
		private CommandQueue					m_unsubscribeCommands;
		private bool						  m_connected;
		private bool						  m_manualReconnect;
		private bool						  m_reconnecting;
		private DateTime					  m_lastConnectAttemptTime;
		#endregion

		#region Server events pausing data members
		private bool						  m_paused;
		private DateTime					  m_pausedTime;
		private const int					  m_pauseTimeout = 1; //In seconds
		/// <summary>
		/// Holds SymbolAddedEventData, SymbolRemovedEventData and DataFieldsChangedEventData
		/// objects; Resume drains them in arrival order while holding a lock on this queue.
		/// </summary>
		private Queue<Object>				  m_serverEventsQueue;
		#endregion

		private string							m_exePath;

		private bool							m_setUIFromCode;

		private System.Threading.Timer			m_autoChartPreviewTimer;
		private long							m_inChartPreviewTimer;
		private OSUtility.CNSLock				m_autoChartPreviewLock;
		private long							m_inCheckConnectionTimer;
		private DateTime						m_lastChartPreviewTimerTriggered = DateTime.MinValue;

		private ChartGrid						m_chartsGrid;
		private PageCounter						m_pageCounter = new PageCounter();

		#region Alert data
		SoundPlayer								m_soundPlayer = new SoundPlayer();
		#endregion

		private DateTime						m_lastAlertPlayedTime;

		private bool							m_formActive;

		private bool							m_listCountsDirty;

		private bool							m_initializing;

		private bool							m_inCtlOmniScanListEvent;

		private OSUtility.CPeriod				m_userTimeframe;

		private ContextMenu					m_gridColumnsMenu;
		private int							m_selectedColumn;

		private OSVBA.CIDE					m_ide;

		private DateTime						m_lastTimeListsExported = DateTime.MinValue;
		/// <summary>
		/// The named mutex is shared by every process that opens the same name, so list export can
		/// be coordinated across running instances.
		/// </summary>
		private Mutex							m_scanExportMutex = new Mutex(false, "CysaTroAutoSync");
		private System.Threading.Timer			m_exportListsTimer;
		private bool							m_inExportListsTimer;
		private bool							m_autoExportCleanupDone;

		/// <summary>
		/// NoRecursion means a thread that already holds this lock and tries to take it again gets
		/// a LockRecursionException instead of re-entering.
		/// </summary>
		private ReaderWriterLockSlim			m_scanningLock = new ReaderWriterLockSlim(LockRecursionPolicy.NoRecursion);

		private SpeechSynthesizer				m_synthesizer;

		/// <summary>
		/// Uses OrdinalIgnoreCase, so "abc" and "ABC" count as the same halted symbol.
		/// </summary>
		private HashSet<string>					m_stocksHaltedAlerts;

		/// <summary>
		/// Starts at IntPtr.Zero, so the first mouse message with any non-zero lParam counts as
		/// movement.
		/// </summary>
		private IntPtr							m_prevMsgLParam = IntPtr.Zero;

		public frmLanraFen() 
		{
			InitializeComponent();
			// This replaces the Mutex made in the field initializer without disposing it; both use
			// the name "CysaTroAutoSync", so they refer to the same named system mutex shared
			// with other processes.
			m_scanExportMutex = new Mutex(false, "CysaTroAutoSync");

         // The six timeframes offered by the list control: daily, plus 1, 5, 15, 30 and 60
         // minutes.
         ctlLanraFen.Timeframes = new List<OSUtility.CPeriod>()
            {
               new CPeriod(enuPeriodicity.enuPeriodDaily, 1), 
               new CPeriod(enuPeriodicity.enuPeriodMinutes, 1), 
               new CPeriod(enuPeriodicity.enuPeriodMinutes, 5), 
               new CPeriod(enuPeriodicity.enuPeriodMinutes, 15), 
               new CPeriod(enuPeriodicity.enuPeriodMinutes, 30), 
               new CPeriod(enuPeriodicity.enuPeriodMinutes, 60) 
            };

			// Delegates are built once here and kept in fields, so later code reuses the same
			// instances.
			m_delScanCompleted = ScanCompleted;
			m_delScanProgress = ScanProgressDelegate;
			m_delRefreshDataColumnsProgress = RefreshDataColumnsProgress;
			m_delScanOperationCompleted = ScanOperationCompleted;
			m_delErrorMessage = ErrorMessage;
			m_delScanSymbolAdded = ScanSymbolAdded;
			m_delScanSymbolRemoved = ScanSymbolRemoved;
			m_delDataFieldsChanged = DataFieldsChanged;
			m_delUserDisconnected = UserDisconnected;
			m_delSetChartPreviewData = SetChartPreviewData;
		   m_delUpdateListsCounts = UpdateListsCounts;
		   m_delChartSymbol = ChartSymbol;
		   m_delRefreshChartPage = RefreshChartPage;
		   m_delGetDataRequestInfoFromGrid = GetDataRequestInfoFromGrid;

			// Windows' id; systems without it (Mono on Linux) know the zone by its IANA id.
			try
			{
				m_tzEastern = TimeZoneInfo.FindSystemTimeZoneById("Eastern Standard Time");
			}
			catch (TimeZoneNotFoundException)
			{
				m_tzEastern = TimeZoneInfo.FindSystemTimeZoneById("America/New_York");
			}

			m_checkedLists = new Dictionary<long, ScanListData>();
			m_selectedLists = new Dictionary<long, ScanListData>();
			m_scanCommands = new CommandQueue();
			// Both queues share the same timeout and cancel handlers; Closing detaches them before
			// calling Terminate on each queue.
			m_scanCommands.CommandTimeout += CommandTimeout;
			m_scanCommands.CommandCanceled += CommandCanceled;
			m_unsubscribeCommands = new CommandQueue();
			m_unsubscribeCommands.CommandTimeout += CommandTimeout;
			m_unsubscribeCommands.CommandCanceled += CommandCanceled;
			// 2000 is only the initial capacity; the queue still grows past it.
			m_serverEventsQueue = new Queue<Object>(2000);

			m_scanTimeout = TimeSpan.FromSeconds(30);

			m_inactivityTimeout = Settings.Default.Debug ? TimeSpan.MaxValue : TimeSpan.FromSeconds(90);

         // The chart grid is drawn onto the second tab page; FormLoad later removes the third
         // page, so tab indexes shift after load.
         m_chartsGrid = new ChartGrid((Form)this, tabMain.TabPages[1]);

			SetupGrid();

			modAppUtils.AppPath = Application.StartupPath;

			m_stocksHaltedAlerts = new HashSet<string>(StringComparer.OrdinalIgnoreCase);

			m_synthesizer = new SpeechSynthesizer();
			m_synthesizer.SetOutputToDefaultAudioDevice();

        }

		private void FormLoad(object sender, EventArgs e) 
		{
			// Kept hidden until Initialize has loaded the saved scans and restored the node state.
			ctlLanraFen.Visible = false;
         m_chartsGrid.SetRowsCols((int)numUpDownChartRows.Value, (int)numUpDownChartColumns.Value);
         m_chartsGrid.DoubleClik += ChartGridDoubleClick;
         m_chartsGrid.Resize(tabCharts.Size);
         ctlChartPreview.BackColor = Color.White;
         ctlChartPreview.ShowTimeframe = true;
         ctlChartPreview.TimeframeChanged += ChartTimeframeChanged;
			// Removes the third tab page at index 2; any code that refers to tabs by index must
			// allow for this.
			tabMain.TabPages.RemoveAt(2);

         LoadChartSettings();
			LoadGeneralSettings();

			// m_colapsed is only known after LoadGeneralSettings, so the collapse/expand choice
			// has to come after it.
			if (m_colapsed)
				CollapseUI();
			else
				ExpandUI(false);
			SetTabMainUI();

			// The flag is raised only for the duration of the position restore, so the resize
			// events it triggers can be told apart from ones the user makes.
			m_resizeProgramatic = true;
			Globals.AppIni.RestoreFormPosition(this, Location, Size);
			m_resizeProgramatic = false;

			// Saved distances default to -1, so a splitter is only moved when a positive value was
			// actually stored.
			if (m_splitGridScansDistance > 0)
				splitGridScans.SplitterDistance = m_splitGridScansDistance;
			if (m_splitGridChartPreviewDistance > 0)
				splitGridChart.SplitterDistance = m_splitGridChartPreviewDistance;

         TelvoDexager.Instance.Initialize();
		}

		private void FormShown(object sender, EventArgs e) 
		{
			// Runs from Shown rather than Load, so the window is already visible while the
			// progress text updates during a long start-up.
			Initialize();
			Application.AddMessageFilter(this);
		}

		private void Closing(object sender, FormClosingEventArgs e) 
		{
			try 
			{
				m_closing = true;

				// Stops the timers first, so no callback runs against engines that are being torn
				// down.
				tmrCheckConnection.Enabled = false;

				if (m_autoChartPreviewTimer != null) 
				{
					OmniDataRT.RTUtils.DisposeTimer("AutoChartPreviwTimer", m_autoChartPreviewTimer, 15000);
					m_autoChartPreviewTimer = null;
				}

				Application.RemoveMessageFilter(this);

				SaveSelectedScans();
				SaveListsCounts();

				m_scanCommands.CommandTimeout -= CommandTimeout;
				m_scanCommands.CommandCanceled -= CommandCanceled;

				m_unsubscribeCommands.CommandTimeout -= CommandTimeout;
				m_unsubscribeCommands.CommandCanceled -= CommandCanceled;

				m_scanCommands.Terminate();
				m_unsubscribeCommands.Terminate();

				// Engine shutdown is wrapped on its own, so a failure there is logged without
				// raising the outer error flag, and the unhooking, settings saves and mutex
				// disposal below still run.
				try 
				{
					TerminateLanraFen();
					TerminateChartingEngine();
				} 
				catch (Exception ex) 
				{
					modOTError.LogError(ex, -1, ex.Message, ex.StackTrace, false);
				}

				ctlLanraFen.ListCheckStateChanged -= ctlLanraFen_ListCheckStateChanged;
				ctlLanraFen.ListSelected -= ctlLanraFen_ListSelected;
				ctlLanraFen.ListRenamed -= ctlLanraFen_ListRenamed;
				ctlLanraFen.ListDeleted -= ctlLanraFen_ListDeleted;
				ctlLanraFen.ListRecalculated -= ctlLanraFen_ListRecalculated;
				ctlLanraFen.ListRecompile -= ctlLanraFen_ListRecompile;
				ctlLanraFen.ListUpdateFrequencyChanged -= ctlLanraFen_ListUpdateFrequencyChanged;
				ctlLanraFen.ListAdded -= ctlLanraFen_ListAdded;
				ctlLanraFen.SaveNodeExpandedCollapsedStatus(Globals.AppIni);
				ctlLanraFen.Terminate();

				Globals.PrilaVikLib.Terminate();

				m_ide.Dispose();

				SaveGeneralSettings();
				SaveChartSettings();
            Globals.AppIni.SaveFormPosition(this);

				// Disposes the Mutex object held by this form; other processes with their own
				// handle to the same name are unaffected.
				m_scanExportMutex.Dispose();
			} 
			catch (Exception ex) 
			{
				modOTError.LogError(ex, -1, ex.Message, ex.StackTrace, true);
			}
		}

		/// <summary>
		/// Under IMessageFilter, returning true drops the message before it is dispatched. Input is
		/// therefore only blocked while a wait state is open, and every key or mouse message still
		/// stamps the pause time.
		/// </summary>
		public bool PreFilterMessage(ref Message m) 
		{
			if ((m.Msg >= WM_MOUSEFIRST) && (m.Msg <= WM_MOUSELAST)) 
			{
				//Process mouse message
				if (m.LParam != m_prevMsgLParam) 
				{
					Pause("MOUSE MESSAGE");
				}

				m_prevMsgLParam = m.LParam;

				return m_waitStateCount != 0;
			}

			if ((m.Msg >= WM_KEYFIRST) && (m.Msg <= WM_KEYLAST)) 
			{
				//Process key message
				Pause("KEYBOARD MESSAGE");

				return m_waitStateCount != 0;
			}
			return false;
		}

		/// <summary>
		/// The reason argument is not used; only the time of the latest input is recorded.
		/// </summary>
		private void Pause(string reason) 
		{
			m_pausedTime = DateTime.Now;
		}

		/// <summary>
		/// Items go back through the *Internal handlers with true as the last argument, and the
		/// queue stays locked until it is empty, so events added from other threads wait until the
		/// replay finishes. The title is reset to ProductName afterwards.
		/// </summary>
		private void Resume() 
		{
			lock (m_serverEventsQueue) 
			{
				while (m_serverEventsQueue.Count > 0) 
				{
					Object queueItem = m_serverEventsQueue.Dequeue();
					// The exact type is compared, so a subclass of these event types would be
					// skipped silently and still removed from the queue.
					if (queueItem.GetType() == typeof(SymbolAddedEventData)) 
					{
						ScanSymbolAddedInternal(((SymbolAddedEventData)queueItem).ListId, ((SymbolAddedEventData)queueItem).Values, ((SymbolAddedEventData)queueItem).Columns, true);
					} 
					else if (queueItem.GetType() == typeof(SymbolRemovedEventData)) 
					{
						ScanSymbolRemovedInternal(((SymbolRemovedEventData)queueItem).ListId, ((SymbolRemovedEventData)queueItem).Symbol, 
							((SymbolRemovedEventData)queueItem).TradeTime, true);
					} 
					else if (queueItem.GetType() == typeof(DataFieldsChangedEventData)) 
					{
						DataFieldsChangedInternal(((DataFieldsChangedEventData)queueItem).Updates, true);
					}
				}
			}

			m_paused = false;
			Text = ProductName;
		}

		/// <summary>
		/// Missing keys fall back to the defaults: method enuAll, periodicity enuPeriodInvalid and
		/// compression 0. A non-numeric stored value makes int.Parse or Int16.Parse throw.
		/// </summary>
		private void LoadTimeframeFilterSettings() 
		{
			enuTimeframeFilter filter = (enuTimeframeFilter)int.Parse(CIni.LoadStringFromIni(Globals.SettingsFile, "TimeframeFilter", "Method", ((int)enuTimeframeFilter.enuAll).ToString()));
			enuPeriodicity periodicity = (enuPeriodicity)int.Parse(CIni.LoadStringFromIni(Globals.SettingsFile, "TimeframeFilter", "Periodicity", ((int)enuPeriodicity.enuPeriodInvalid).ToString()));
			Int16 compression = Int16.Parse(CIni.LoadStringFromIni(Globals.SettingsFile, "TimeframeFilter", "Compression", "0"));
			OSUtility.CPeriod timeframe = new OSUtility.CPeriod(periodicity, compression);

			m_timeFrameFilter = new TimeframeItem(filter, timeframe, "");
		}

		/// <summary>
		/// Writes the same three keys that LoadTimeframeFilterSettings reads. The selected combo
		/// item must be a TimeframeItem, or the cast throws.
		/// </summary>
		private void SaveTimeframeFilterSettings() 
		{
			TimeframeItem filter = (TimeframeItem)cmbScanTimeframe.SelectedItem;

			CIni.SaveStringToIni(Globals.SettingsFile, "TimeframeFilter", "Method", ((int)filter.TimeframeFilter).ToString());
			CIni.SaveStringToIni(Globals.SettingsFile, "TimeframeFilter", "Periodicity", ((int)filter.Timeframe.Periodicity).ToString());
			CIni.SaveStringToIni(Globals.SettingsFile, "TimeframeFilter", "Compression", filter.Timeframe.Compression.ToString());
		}

		private void LoadGeneralSettings() 
		{
			m_colapsed = CIni.LoadStringBooleanFromIni(Globals.SettingsFile, "General", "Collapsed", false);
			m_splitGridScansDistance = modDBUtils.StringToIntegerUS(CIni.LoadStringFromIni(Globals.SettingsFile, "General", "SplitGridScansDistance", "-1"));
			m_splitGridChartPreviewDistance = modDBUtils.StringToIntegerUS(CIni.LoadStringFromIni(Globals.SettingsFile, "General", "SplitGridChartPreviewDistance", "-1"));
			String activeTabName = CIni.LoadStringFromIni(Globals.SettingsFile, "General", "ActiveTab", "tabScans");
			// m_setUIFromCode is set only while the tab and check boxes are changed from stored
			// values, so their change events can be told apart from user changes.
			m_setUIFromCode = true;
			// A saved tab name that no longer exists (for example the removed third page) falls
			// back to the first tab.
			if (tabMain.TabPages.ContainsKey(activeTabName)) 
			{
				tabMain.SelectTab(activeTabName);
			}
			else 
			{
				tabMain.SelectTab(0);
			}
			chkKeepAllSymbols.Checked = CIni.LoadStringBooleanFromIni(Globals.SettingsFile, "General", "KeepOutOfScansInList", false);
			chkKeepMostRecentEntry.Checked = CIni.LoadStringBooleanFromIni(Globals.SettingsFile, "General", "KeepMostRecentOnly", false);
			m_setUIFromCode = false;
		}

		/// <summary>
		/// Stores the field values held for the splitters, not the current SplitterDistance of the
		/// controls.
		/// </summary>
		private void SaveGeneralSettings() 
		{
			CIni.SaveStringBooleanToIni(Globals.SettingsFile, "General", "Collapsed", m_colapsed);
			CIni.SaveStringToIni(Globals.SettingsFile, "General", "SplitGridScansDistance", modDBUtils.NumericToUS(m_splitGridScansDistance));
			CIni.SaveStringToIni(Globals.SettingsFile, "General", "SplitGridChartPreviewDistance", modDBUtils.NumericToUS(m_splitGridChartPreviewDistance));
			CIni.SaveStringToIni(Globals.SettingsFile, "General", "ActiveTab", tabMain.SelectedTab.Name);
			CIni.SaveStringBooleanToIni(Globals.SettingsFile, "General", "KeepOutOfScansInList", chkKeepAllSymbols.Checked);
			CIni.SaveStringBooleanToIni(Globals.SettingsFile, "General", "KeepMostRecentOnly", chkKeepMostRecentEntry.Checked);
		}

		/// <summary>
		/// The order matters: the script engine comes before the scan engine, grid columns are
		/// loaded before the charting engine, and columns are pushed to the server before the saved
		/// scans load. If InitializeOmniScan returns false, the form closes and the method returns
		/// at once.
		/// </summary>
		private void Initialize() 
		{
			m_initializing = true;

			EnterWaitState();

			try 
			{
				ProcessMajor = "Initializing...";
				ctlLanraFen.Visible = false;
				// DoEvents lets the hidden control and the progress text repaint before the slow
				// engine start-up blocks the UI thread.
				Application.DoEvents();

				m_scanCommands.Initialize();
				m_unsubscribeCommands.Initialize();

				ProcessMajor = "Initializing OmniLanguage engine...";
				InitializeVBA();

				LoadTimeframeFilterSettings();

				ProcessMajor = "Initializing CysaTro engine...";
				if (!InitializeOmniScan()) 
				{
					Close();
					return;
				}
				LoadGridColumnsSafe();

				ProcessMajor = string.Format("Initializing Charting engine ({0})...", UserSettings.ChartSettings.LoginSettings.DataProvider);
				InitializeChartingEngine();
				InitializeTimeframesCombo();

				ProcessMajor = "Loadins scans...";
				SetGridColumnsToServer(0L, false, true);

				LoadSavedScans();

				ctlLanraFen.RestoreExpandedCollapsedNodeStatus(Globals.AppIni);
				ctlLanraFen.Visible = true;
				SetChartsPreviewPage(-1, true);

				//Auto preview: first time after 5 seconds, then every 3 seconds
				m_autoChartPreviewTimer = new System.Threading.Timer(AutoChartPreviewTimer, null, 5000, 3000);
				m_autoChartPreviewLock = new CNSLock("", "AutoChartPreviewLock", 10000);

				// The export timer first fires after 5 seconds and then every 300 ms. Its callback
				// runs on a thread-pool thread, not the UI thread.
				m_exportListsTimer = new System.Threading.Timer(ExportListsTimer, null, 5000, 300);

				InitializeQuickScan();

				ProcessMajor = "";

				ExitWaitState();
				m_initializing = false;
			} 
			catch (Exception ex) 
			{
				ExitWaitState();
				m_initializing = false;
				modOTError.LogError(ex, -1, ex.Message, ex.StackTrace, true);
			}
		}

		/// <summary>
		/// Creates a fresh table and view each time it is called; any earlier table is replaced
		/// rather than cleared.
		/// </summary>
		private void BindGridToData() 
		{
			m_gridData = new DataTable("Symbols");
			lock (m_gridData) 
			{
				m_gridView = new DataView(m_gridData);
			}

			tdbSymbols.MultiSelect = MultiSelectEnum.Simple;
		}

		/// <summary>
		/// Registers this form as the process object and initializes the voting engine, which logs
		/// to ProductName.log under the user app path, before loading the script references and
		/// creating the IDE. The same one-entry path array is passed for both reference arguments.
		/// </summary>
		private void InitializeVBA() 
		{
			modUtilityMain.goGlobals = new CGlobals();
			EldeLin.modMain.goProcess = this;
			CVotingEngineLib votingEngine = new CVotingEngineLib();
			m_securityVotingEngine = new CSecurity();
			votingEngine.InitError(modAppUtils.UserAppPath, ProductName + ".log");
			votingEngine.Initialize();
			votingEngine.InitVotingEngine(modAppUtils.AppPath);
			Application.DoEvents();
			string[] fileNames = new string[1] { @"\Dlls\OSLanguage.dll" };
			modVBA.InitializeReferences(fileNames, fileNames);
			Application.DoEvents();

			m_ide = new CIDE();
		}
   }
}
