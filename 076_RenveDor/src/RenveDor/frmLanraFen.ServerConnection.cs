/*
 * Brings up and tears down the scan server session and the optional chart data feed for the main
 * form. It also builds the grid's column menu and chart actions from what the server returns.
 * InitializeOmniScan prepares the batch downloader, loops on ConnectLanraFen until an attempt ends
 * without an exception or the user gives up, then initializes the engine and the list control.
 * ConnectLanraFen configures, connects and logs in through m_omniScanAPI, fills the column menu
 * and pattern settings from the server, and hooks server events that DisconnectLanraFen later
 * unhooks. m_connected records the session state, and m_closing is checked between slow startup
 * steps so they can stop early.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.Diagnostics;
using System.Windows.Forms;
using C1.Win.C1TrueDBGrid;
using LanraFen;
using EldeLin;
using OSUtility;
using RaltaTra;
using LanraFen.Data;
using RenveDor.Properties;
using System.Collections.Generic;
using LanraFen.Charting;
namespace RenveDor
{
    public partial class frmLanraFen : Form, IOTProcessStatus, IMessageFilter
    {
        /// <summary>
        /// Returns false when m_closing is seen at a checkpoint, on a ForcedUpgradeException, or
        /// when the user answers No to the retry or login dialog. Otherwise it initializes the
        /// engine and list control, attaches their handlers and returns true.
        /// </summary>
        private bool InitializeOmniScan()
        {
            // The batch downloader is stored in the shared modUtilityMain field and given the data
            // path and the scan login before any connect attempt.
            OSUtility.modUtilityMain.goOmniDataBatchDownload = new CBatchDownload();
            OSUtility.modUtilityMain.goOmniDataBatchDownload.Initialize(Globals.DataPath, RenveDor.UserSettings.ScanSettings.LoginSettings.UserId, RenveDor.UserSettings.ScanSettings.LoginSettings.Password, false);
            // DoEvents gives queued window messages, such as repaints or a close request, a chance
            // to run between the slow steps.
            Application.DoEvents();
            // The engine object is created here but stored in modUtilityMain.goLanraFen only after
            // it is initialized and the form is not closing.
            var m_lanraFen = new CLanraFen();
            ProcessMajor = "Connecting to the CysaTro server...";
            Application.DoEvents();
            if (m_closing)
                return false;
            // A fresh API object replaces whatever m_omniScanAPI held, and ConnectLanraFen
            // configures this same object on every attempt.
            m_omniScanAPI = new LanraFenAPI();
            // Set by the catch below after a bad-credentials failure the user chose to fix, so the
            // next pass opens the settings form before it connects again.
            bool bailAndShowException = false;

            while (!m_closing)
            {
                try
                {
                    // The wait state is left while the modal settings form is open and entered
                    // again before the retry.
                    if (bailAndShowException)
                    {
                        bailAndShowException = false;
                        ExitWaitState();
                        ShowSettingsForm(0, false, false);
                        EnterWaitState();
                    }
                    // With topRoutine false, ConnectLanraFen logs and rethrows any failure other
                    // than a forced upgrade on Connect, so this loop decides whether to retry. A
                    // false return from ConnectLanraFen throws nothing and still reaches the
                    // break below.
                    ConnectLanraFen(true, false);
                }
                catch (ForcedUpgradeException ex)
                {
                    // ConnectLanraFen handles this exception itself when it comes from Connect.
                    // This catch therefore sees it only from the steps after Connect, and it ends
                    // startup after showing the message.
                    modOTError.Log("Connect/login failed: " + ex.Message);
                    DialogResult ret = MessageBox.Show(ex.Message, "CysaTro Upgrade");
                    return false;
                }
                catch (Exception ex)
                {
                    ExitWaitState();

                    // Communication failures get a plain log line, and every other error goes
                    // through LogError.
                    if (LanraFenAPI.IsCommunicationException(ex))
                        modOTError.Log("Connect/login failed (communication exception): " + ex.Message);
                    else
                        modOTError.LogError(ex, -1, ex.Message, true, true);

                    // A bad-credentials failure offers to edit the login settings, and any other
                    // failure offers a plain retry. Yes loops again in both cases, and No returns
                    // false.
                    bailAndShowException = LanraFen.LanraFenAPI.IsBadCredentialsException(ex);
                    DialogResult ret = bailAndShowException ?
                        MessageBox.Show(modLocalize.TL("Failed to login into the CysaTro Server: %1\nWould you like to modify your login settings?", ex.Message),
                            "Login Failure", MessageBoxButtons.YesNo) :
                        MessageBox.Show(modLocalize.TL("Failed to connect to the CysaTro Server: %1\nWould you like to retry?", ex.Message),
                            "Connect Failure", MessageBoxButtons.YesNo);
                    if (ret != DialogResult.Yes)
                    {
                        bailAndShowException = false;
                        return false;
                    }
                    continue;
                }

                break;
            }

            ProcessMajor = "Initializing CysaTro engine...";
            m_lanraFen.Initialize("", enuSymbolType.enuSymbolTypeStock, false);
            Application.DoEvents();
            if (m_closing)
                return false;
            OSUtility.modUtilityMain.goLanraFen = m_lanraFen;

            ctlLanraFen.Initialize(IntPtr.Zero);
            // Without the real-time entitlement, the saved timeframe filter is ignored and
            // enuAllEndOfDay is forced, with true as the last argument.
            if (m_omniScanAPI.IsEntitledForCysaTroRealTime)
                ctlLanraFen.SetTimeframeFilter(m_timeFrameFilter.TimeframeFilter, m_timeFrameFilter.Timeframe, false);
            else
                ctlLanraFen.SetTimeframeFilter(enuTimeframeFilter.enuAllEndOfDay, null, true);
            // Handlers are attached only after ctlLanraFen.Initialize, and only once per
            // successful InitializeOmniScan.
            ctlLanraFen.ListSelected += new ctlLanraFen.ListSelectedEventHandler(ctlLanraFen_ListSelected);
            ctlLanraFen.ListCheckStateChanged += new ctlLanraFen.ListCheckStateChangedEventHandler(ctlLanraFen_ListCheckStateChanged);
            ctlLanraFen.ListRenamed += new ctlLanraFen.ListRenamedEventHandler(ctlLanraFen_ListRenamed);
            ctlLanraFen.ListDeleted += new ctlLanraFen.ListDeletedEventHandler(ctlLanraFen_ListDeleted);
            ctlLanraFen.ListRecalculated += new ctlLanraFen.ListRecalculatedEventHandler(ctlLanraFen_ListRecalculated);
            ctlLanraFen.ListRecompile += new ctlLanraFen.ListRecompileEventHandler(ctlLanraFen_ListRecompile);
            ctlLanraFen.ListUpdateFrequencyChanged += new ctlLanraFen.ListUpdateFrequencyChangedEventHandler(ctlLanraFen_ListUpdateFrequencyChanged);
            ctlLanraFen.ListAdded += new ctlLanraFen.ListAddedEventHandler(ctlLanraFen_ListAdded);
            Application.DoEvents();
            return true;
        }

        /// <summary>
        /// Connects the external chart data feed. It is skipped when no feed is chosen or
        /// CysaTro itself supplies chart data.
        /// </summary>
        void InitializeChartingEngine()
        {
            // The feed is left unconnected when no data feed is selected in user settings or
            // UseCysaTroForCharting reports true.
            if (RenveDor.UserSettings.NoDataFeedSelected() || UseCysaTroForCharting())
                return;

            try
            {
                TelvoDexager.Instance.Connect();
            }
            catch (Exception ex)
            {
                // After a failed connect, a message box appears only when the feed reports
                // BadCredentials. Other errors are only logged, and startup goes on in both cases.
                if (TelvoDexager.Instance.BadCredentials)
                    MessageBox.Show(modLocalize.TL("%1: Invalid user id and/or password",
                                                   RenveDor.UserSettings.ChartSettings.LoginSettings.DataProvider),
                                    modLocalize.TL("Charts Provider Error"));
                else
                    modOTError.LogError(ex, -1, ex.Message, ex.StackTrace, true);
            }
            // BadCredentials is checked again outside the catch, so the login dialog also appears
            // when Connect flags bad credentials without throwing.
            if (TelvoDexager.Instance.BadCredentials)
            {
                ExitWaitState();
                var dlg = new frmLogin();
                dlg.StartPosition = FormStartPosition.CenterScreen;
                DialogResult dr = dlg.ShowDialog(this);
                // The wait state is restored before the possible recursive call, so the retry runs
                // in the same state as the first attempt.
                EnterWaitState();
                if (dr == DialogResult.OK)
                {
                    // After OK the feed is disconnected and the whole method runs again with the
                    // new settings. Repeated bad logins keep prompting until the user cancels or
                    // the connect clears BadCredentials.
                    TelvoDexager.Instance.Disconnect();
                    InitializeChartingEngine();
                }

            }
        }

        void TerminateLanraFen()
        {
            // Disconnect runs before Dispose because it still uses m_omniScanAPI and unhooks its
            // events. Setting the field to null makes a later DisconnectLanraFen return early.
            DisconnectLanraFen(false);
            m_omniScanAPI.Dispose();
            m_omniScanAPI = null;
        }

        void TerminateChartingEngine()
        {
            TelvoDexager.Instance.Terminate();
        }

        /// <summary>
        /// silent matters only when topRoutine is true, where it turns a non-communication failure
        /// into a plain log line. Returns false on a ForcedUpgradeException from Connect, after
        /// setting m_manualReconnect. When topRoutine is true it also returns false on any other
        /// failure, and when topRoutine is false it rethrows that failure.
        /// </summary>
        private bool ConnectLanraFen(bool silent, bool topRoutine)
        {
            // Both flags are cleared first, so a failed attempt leaves the form marked
            // disconnected. m_manualReconnect is set again only for a forced upgrade.
            m_connected = false;
            m_manualReconnect = false;
            // The credentials are read from user settings on each attempt, so edits made in the
            // settings form between retries are used by the next call.
            m_omniScanAPI.Initialize(RenveDor.UserSettings.ScanSettings.LoginSettings.UserId, RenveDor.UserSettings.ScanSettings.LoginSettings.Password,
                                     Application.ProductName, Application.ProductVersion, 40);
            // The debug and QA options are applied after Initialize and before Connect.
            m_omniScanAPI.DebugMode = Settings.Default.Debug;
            m_omniScanAPI.QAMode = Settings.Default.QA;
            m_omniScanAPI.QAServer = Settings.Default.QAServer;
            try
            {
                try
                {
                    m_omniScanAPI.Connect();
                }
                catch (ForcedUpgradeException ex)
                {
                    m_manualReconnect = true;
                    modOTError.Log("Connect failed: " + ex.Message);
                    MessageBox.Show(ex.Message, modLocalize.TL("Connection Error"), MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    return false;
                }
                // Login and the steps after it run only after Connect succeeds. Any exception they
                // raise goes to the outer catch, not to the forced-upgrade handler above.
                m_omniScanAPI.Login();
                SetUserInterfaceRT_EOD();
                // The grid column menu is rebuilt from the columns the server reports for this
                // login.
                PopulateGridColumnsMenu(m_omniScanAPI.DataColumns);
                RenveDor.UserSettings.SaveCustomerNumber(m_omniScanAPI.CustomerNumber);
            }
            catch (Exception ex)
            {
                // The status text shows the failure on both the return path and the rethrow path.
                ProcessMajor = modLocalize.TL("Connect failed: " + ex.Message);
                if (topRoutine)
                {
                    if (LanraFenAPI.IsCommunicationException(ex) || silent)
                        modOTError.Log("Connect/login failed (communication exception): " + ex.Message);
                    else
                        modOTError.LogError(ex, -1, ex.Message, ex.StackTrace, true, silent);

                    return false;
                }

                if (LanraFenAPI.IsCommunicationException(ex))
                    modOTError.Log("Connect/login failed (communication exception): " + ex.Message);
                else
                    modOTError.LogError(ex, -1, ex.Message, ex.StackTrace, true, true);

                // throw; rethrows the original exception with its type, which lets
                // InitializeOmniScan tell a ForcedUpgradeException or bad credentials apart from
                // other failures.
                throw;
            }

            // set callbacks for incoming events
            m_omniScanAPI.Scan_Progress += new EventHandler<ScanProgressEventArgs>(ScanProgress);
            m_omniScanAPI.Scan_SymbolAdded += new LanraFenAPI.ScanSymbolAddedDelegate(ScanSymbolAdded);
            m_omniScanAPI.Scan_SymbolRemoved += new LanraFenAPI.ScanSymbolRemovedDelegate(ScanSymbolRemoved);
            m_omniScanAPI.EventDataFieldsChanged += new LanraFenAPI.DataFieldsChangedDelegate(DataFieldsChanged);
            m_omniScanAPI.RefreshDataColumns_Progress += new EventHandler<ScanProgressEventArgs>(RefreshDataColumnsProgress);
            m_omniScanAPI.UserDisconnected += new LanraFenAPI.DisconnectedDelegate(UserDisconnected);

            // These control settings use values the server returns after login, so they are
            // refreshed on every successful connect.
            ctlLanraFen.MinListUpdateInterval = m_omniScanAPI.MinListUpdateInterval;
            ctlLanraFen.SetPatternsSettings(ConvertServerPatternsToClientPatterns(m_omniScanAPI.EnabledPatterns));

            // m_connected becomes true only here, after the event handlers are attached, and the
            // connection check timer starts only on success.
            SetUIConnectionStatus(true);
            m_connected = true;
            tmrCheckConnection.Enabled = true;
            return true;
        }

        /// <summary>
        /// Builds one CPatternSettings per server pattern, in the same order, each enabled and with
        /// bUseTerm false. Sub-patterns are keyed by name, with PatternCode equal to Name. A
        /// sub-pattern whose name is already present is skipped, so the first one wins:
        /// sub-patterns A, B, A give two entries, A with the first Id and B. An empty input list
        /// gives an empty array.
        /// </summary>
        private CPatternSettings[] ConvertServerPatternsToClientPatterns(IList<PatternInfo> serverPatterns)
        {
            CPatternSettings[] retPatterns = new CPatternSettings[serverPatterns.Count];
            for (int i = 0; i < serverPatterns.Count; i++)
            {
                retPatterns[i] = new CPatternSettings();
                retPatterns[i].sName = serverPatterns[i].Name;
                retPatterns[i].nId = serverPatterns[i].Id;
                retPatterns[i].bEnabled = true;
                retPatterns[i].bUseTerm = false;
                retPatterns[i].colSubPatterns = new SortedList<string, CSubPatternSettings>();
                for (int j = 0; j < serverPatterns[i].SubPatterns.Count; j++)
                {
                    var sub = new CSubPatternSettings();
                    sub.Name = serverPatterns[i].SubPatterns[j].Name;
                    sub.PatternCode = sub.Name;
                    sub.Id = serverPatterns[i].SubPatterns[j].Id;
                    if (!retPatterns[i].colSubPatterns.ContainsKey(sub.Name))
                        retPatterns[i].colSubPatterns.Add(sub.Name, sub);
                }
            }
            return retPatterns;
        }

        /// <summary>
        /// Rebuilds m_gridColumnsMenu from scratch, and a null list leaves the previous menu in
        /// place. The menu holds Remove Column and Add Column. Add Column gets one submenu per
        /// distinct Category in first-seen order, then Scan, then All Columns last.
        /// </summary>
        private void PopulateGridColumnsMenu(IList<ScanDataColumn> dataColumns)
        {
            if (dataColumns == null)
                return;
            MenuItem newMenuItem = null;
            // Maps a category name to its submenu. It is seeded with the two fixed submenus, so a
            // server category named All Columns or Scan reuses them instead of getting an entry of
            // its own. The capacity is only a size hint.
            SortedList<string, MenuItem> dataCategories = new SortedList<string, MenuItem>(dataColumns.Count);
            m_gridColumnsMenu = new ContextMenu();

            var deleteMenuItem = new MenuItem("Remove Column", MenuRemoveColumn_Click);
            m_gridColumnsMenu.MenuItems.Add(deleteMenuItem);

            var addMenuItem = new MenuItem("Add Column");
            var addAllColumnsMenuItem = new MenuItem("All Columns");
            dataCategories.Add("All Columns", addAllColumnsMenuItem);
            var addScanColumnsMenuItem = new MenuItem("Scan");
            dataCategories.Add("Scan", addScanColumnsMenuItem);

            // The two Scan entries carry locally built ScanDataColumn tags named In At and Out At,
            // of DateTime type, not server columns. MenuAddColumn_Click uses the tag's Name as the
            // grid column name.
            var newScanMenuItem = new MenuItem("Time In Scan", MenuAddColumn_Click);
            var scanDataColumn = new ScanDataColumn();
            scanDataColumn.Name = "In At";
            scanDataColumn.Type = enuScanDataType.DateTime;
            newScanMenuItem.Tag = scanDataColumn;
            addScanColumnsMenuItem.MenuItems.Add(newScanMenuItem);

            newScanMenuItem = new MenuItem("Time Out of Scan", MenuAddColumn_Click);
            scanDataColumn = new ScanDataColumn();
            scanDataColumn.Name = "Out At";
            scanDataColumn.Type = enuScanDataType.DateTime;
            newScanMenuItem.Tag = scanDataColumn;
            addScanColumnsMenuItem.MenuItems.Add(newScanMenuItem);

            m_gridColumnsMenu.MenuItems.Add(addMenuItem);
            // The first pass creates every category submenu, so the second pass can index
            // dataCategories without meeting a missing key.
            foreach (var dataColumn in dataColumns)
            {
                if (!dataCategories.ContainsKey(dataColumn.Category))
                {
                    newMenuItem = new MenuItem(dataColumn.Category);
                    dataCategories.Add(dataColumn.Category, newMenuItem);
                    addMenuItem.MenuItems.Add(newMenuItem);
                }
            }
            // Each server column appears twice: once under All Columns and once under its
            // category. The two MenuItem objects share the same Tag and the same click handler.
            foreach (var dataColumn in dataColumns)
            {
                newScanMenuItem = new MenuItem(dataColumn.Description, MenuAddColumn_Click);
                newScanMenuItem.Tag = dataColumn;
                addAllColumnsMenuItem.MenuItems.Add(newScanMenuItem);

                newScanMenuItem = new MenuItem(dataColumn.Description, MenuAddColumn_Click);
                newScanMenuItem.Tag = dataColumn;
                dataCategories[dataColumn.Category].MenuItems.Add(newScanMenuItem);
            }

            addMenuItem.MenuItems.Add(addScanColumnsMenuItem);
            addMenuItem.MenuItems.Add(addAllColumnsMenuItem);
        }

        /// <summary>
        /// Reads the ScanDataColumn from the clicked item's Tag. If a grid column with that caption
        /// already exists, ignoring case, it is only revealed, and the layout is saved either way.
        /// </summary>
        void MenuAddColumn_Click(object sender, EventArgs e)
        {
            bool retrieveNow = false;
            ScanDataColumn dataColumn = (ScanDataColumn)((MenuItem)sender).Tag;
            string columnName = dataColumn.Name;
            if (GridColumnExists(columnName))
            {
                // A hidden existing column is made visible with width 50, and a visible one is
                // left unchanged.
                if (!tdbSymbols.Splits[0].DisplayColumns[columnName].Visible)
                {
                    tdbSymbols.Splits[0].DisplayColumns[columnName].Visible = true;
                    tdbSymbols.Splits[0].DisplayColumns[columnName].Width = 50;
                }
                SaveGridColumns();
                return;
            }

            // The new column goes just after m_selectedColumn: with m_selectedColumn 2 it is
            // placed at position 3.
            AddGridColumn(columnName, m_selectedColumn + 1, -1);
            try
            {
                // A failure to update the server column mapping is logged and does not stop the
                // rest of the add.
                SetServerColumnsMapping();
            }
            catch (Exception ex)
            {
                modOTError.LogException(ex, true);
            }

            // retrieveNow is true when m_selectedListId is 0. Otherwise the loop runs once per key
            // in m_checkedLists and tests GetSymbolList(m_selectedListId).UpdatePeriodically,
            // setting retrieveNow on the first false. With no checked lists it stays false.
            retrieveNow = m_selectedListId == 0;
            if (!retrieveNow)
                foreach (long id in m_checkedLists.Keys)
                    if (!GetSymbolList(m_selectedListId).UpdatePeriodically)
                    {
                        retrieveNow = true;
                        break;
                    }
            // The second argument is the inverse of retrieveNow. Only when retrieveNow is true is
            // the single new field requested from the server for the selected list.
            SetGridColumnsToServer(0, !retrieveNow, false);

            if (retrieveNow)
            {
                string[] fields = { columnName };
                UpdateDataFieldsFromServer(m_selectedListId, fields, false);
            }

            SaveGridColumns();
        }

        /// <summary>
        /// Does nothing when m_selectedColumn is below 0. TradeTime, %Change (compared ignoring
        /// case) and columns whose data field IsServerRequiredColumn accepts are only hidden, and
        /// any other column is removed from the grid. The layout is saved in both cases.
        /// </summary>
        void MenuRemoveColumn_Click(object sender, EventArgs e)
        {
            if (m_selectedColumn < 0)
                return;

            if (string.Compare(tdbSymbols.Splits[0].DisplayColumns[m_selectedColumn].Name, "TradeTime", true) == 0 ||
                string.Compare(tdbSymbols.Splits[0].DisplayColumns[m_selectedColumn].Name, "%Change", true) == 0 ||
                IsServerRequiredColumn(tdbSymbols.Splits[0].DisplayColumns[m_selectedColumn].DataColumn.DataField))
                tdbSymbols.Splits[0].DisplayColumns[m_selectedColumn].Visible = false;
            else
                RemoveGridColumn(tdbSymbols.Splits[0].DisplayColumns[m_selectedColumn].Name);

            SaveGridColumns();
        }

        /// <summary>
        /// Linear search over Columns that compares Caption with name, ignoring case. It returns
        /// false when nothing matches, including on an empty grid.
        /// </summary>
        private bool GridColumnExists(string name)
        {
            for (int i = 0; i < tdbSymbols.Columns.Count; i++)
                if (string.Compare(tdbSymbols.Columns[i].Caption, name, true) == 0)
                    return true;
            return false;
        }

        /// <summary>
        /// Removes only the first column whose Caption matches, ignoring case, and a name that
        /// matches nothing leaves the grid unchanged. Returning right after RemoveAt keeps the loop
        /// from going on over shifted indexes.
        /// </summary>
        private void RemoveGridColumn(string name)
        {
            for (int i = 0; i < tdbSymbols.Columns.Count; i++)
                if (string.Compare(tdbSymbols.Columns[i].Caption, name, true) == 0)
                {
                    tdbSymbols.Columns.RemoveAt(i);
                    return;
                }
        }

        /// <summary>
        /// Returns at once when m_omniScanAPI is null, as it is after TerminateLanraFen. abort
        /// chooses AbortConnection over Disconnect. m_connected is cleared and the handlers are
        /// detached before the connection is closed.
        /// </summary>
        private void DisconnectLanraFen(bool abort)
        {
            if (m_omniScanAPI == null)
                return;

            ProcessMajor = "Closing server connection...";
            m_connected = false;

            // Removing a newly built delegate works because delegate equality compares the target
            // and the method, not the instance.
            m_omniScanAPI.Scan_Progress -= new EventHandler<ScanProgressEventArgs>(ScanProgress);
            m_omniScanAPI.Scan_SymbolAdded -= new LanraFenAPI.ScanSymbolAddedDelegate(ScanSymbolAdded);
            m_omniScanAPI.Scan_SymbolRemoved -= new LanraFenAPI.ScanSymbolRemovedDelegate(ScanSymbolRemoved);
            m_omniScanAPI.RefreshDataColumns_Progress -= RefreshDataColumnsProgress;
            m_omniScanAPI.UserDisconnected -= UserDisconnected;

            try
            {
                if (abort)
                    m_omniScanAPI.AbortConnection();
                else
                    m_omniScanAPI.Disconnect();
            }
            catch (Exception ex)
            {
                // Close errors are logged, not rethrown, so a caller such as TerminateLanraFen
                // still reaches Dispose.
                if (LanraFenAPI.IsCommunicationException(ex))
                    modOTError.Log("Disconnect failed (communication exception): " + ex.Message);
                else
                    modOTError.LogException(ex, false);
            }
            finally
            {
                // finally updates the status text and the connection UI even when the close call
                // throws.
                ProcessMajor = "Server connection closed.";
                SetUIConnectionStatus(false);
            }
        }

        /// <summary>
        /// local true draws the preview. Otherwise tbChart.Tag, upper-cased, picks OT or VT, and
        /// any other tag does nothing. Any exception is logged and not passed on.
        /// </summary>
        void ChartSymbol(bool local)
        {
            try
            {
                if (local)
                    ChartPreview();
                else
                {
                    switch (((string)tbChart.Tag).ToUpper())
                    {
                        case "OT": ChartSymbolInOT(); break;
                        case "VT": ChartSymbolInVT(); break;
                    }
                }
            }
            catch (Exception ex)
            {
                modOTError.LogError(ex, -1, ex.Message, ex.StackTrace, true);
            }
        }

        private void tbChart_ButtonClick(object sender, EventArgs e)
        {
            // BeginInvoke queues m_delChartSymbol with false on the form's thread, so it runs
            // after this click handler returns.
            BeginInvoke(m_delChartSymbol, false);
        }

        private void tbChartOT_Click(object sender, EventArgs e)
        {
            // The button's Tag goes to SetChartToolbar and the settings are saved before the chart
            // call is queued.
            SetChartToolbar((string)tbChartOT.Tag);
            SaveChartSettings();
            BeginInvoke(m_delChartSymbol, false);
        }

        private void tbChartVT_Click(object sender, EventArgs e)
        {
            SetChartToolbar((string)tbChartVT.Tag);
            SaveChartSettings();
            BeginInvoke(m_delChartSymbol, false);
        }

        private void tbNoExternalCharting_Click(object sender, EventArgs e)
        {
            // Choosing no external charting only applies and saves the setting, and nothing is
            // charted.
            SetChartToolbar((string)tbNoExternalCharting.Tag);
            SaveChartSettings();
        }

        /// <summary>
        /// Does nothing unless chkChartPreview is checked. It needs a valid current row, a current
        /// list, a valid minimum timeframe, request info for the row and a successful history
        /// download. Each missing piece ends the method early, mostly with a log line.
        /// </summary>
        private void ChartPreview()
        {
            if (!chkChartPreview.Checked)
                return;
            // With RowCount 5, a Row of -1 or 5 is rejected and 0 to 4 pass. An empty grid rejects
            // every row.
            if (tdbSymbols.Row < 0 || tdbSymbols.Row >= tdbSymbols.RowCount)
            {
                modOTError.Log("ChartPreview: No symbol selected - Row={0}, RowCount={1}.", tdbSymbols.Row, tdbSymbols.RowCount);
                return;
            }

            // The wait state starts after the cheap checks, so the returns above need no
            // ExitWaitState. Every return below and the catch call it.
            EnterWaitState();
            try
            {
                CSymbolList list = GetGridCurrentList(string.Empty);
                if (list == null)
                {
                    ExitWaitState();
                    return;
                }
                CPeriod period = list.GetMinimumTimeframe();
                if (period == null || period.Periodicity == enuPeriodicity.enuPeriodInvalid)
                {
                    ExitWaitState();
                    modOTError.Log("List {0} didn't returned a valid minimum timeframe", list.ListName);
                    return;
                }
                var dataRequestInfo = GetDataRequestInfoFromGrid(tdbSymbols.Row, true);
                if (dataRequestInfo == null)
                {
                    ExitWaitState();
                    modOTError.Log("GetDataRequestInfoFromGrid returned null");
                    return;
                }
                HistoricalData hdata;
                if (!DownloadHistory(dataRequestInfo, true, out hdata))
                {
                    ExitWaitState();
                    return;
                }

                // The data, request info, session dates and list name are all set before
                // DataUpdated and Refresh redraw the preview.
                ctlChartPreview.Chart.Data = hdata;
                ctlChartPreview.Chart.UserData = dataRequestInfo;
                ctlChartPreview.Chart.EntryDate = dataRequestInfo.EntryDate;
                ctlChartPreview.Chart.TradingSessionOpenDate = dataRequestInfo.TradingSessionOpenDate;
                ctlChartPreview.Chart.TradingSessionCloseDate = dataRequestInfo.TradingSessionCloseDate;
                ctlChartPreview.Chart.TradingSessionPrevCloseDate = dataRequestInfo.TradingSessionPrevCloseDate;
                ctlChartPreview.Chart.ScanName = list.ListName;
                ctlChartPreview.DataUpdated();
                ctlChartPreview.Refresh();
                ExitWaitState();
            }
            catch (Exception ex)
            {
                ExitWaitState();
                modOTError.LogError(ex, -1, ex.Message, ex.StackTrace, true);
            }
        }

        /// <summary>
        /// Sends the symbol of the current row to an installed external charting program.
        /// GetEXEPath is tried from OT2021 down to OT2010, and the first non-empty path wins.
        /// Nothing happens when none is found. The third ReplaceChart argument is true only when
        /// ModifierKeys equals exactly Keys.Control, so Ctrl+Shift gives false.
        /// </summary>
        private void ChartSymbolInOT()
        {
            if (tdbSymbols.Row < 0 || tdbSymbols.Row >= tdbSymbols.RowCount)
            {
                MessageBox.Show("No symbol selected.");
                return;
            }
            // The visible Row is turned into a bookmark with RowBookmark, and that value is then
            // used to read the Symbol cell.
            int rowIndex = tdbSymbols.RowBookmark(tdbSymbols.Row);

            //activate the OTControl application
            if (GetEXEPath("OT2021") != "")
            {
                // The control is disposed in finally, so it is released even when ReplaceChart
                // throws. OT2012 through OT2021 all use the OTControl2021 type.
                OTControl2021.CCTRLLanbeTro control = new OTControl2021.CCTRLLanbeTro();
                try
                {
                    control.ReplaceChart(tdbSymbols.Columns["Symbol"].CellText(rowIndex), false, ModifierKeys == Keys.Control);
                }
                finally
                {
                    control.Dispose();
                }
            }
            else if (GetEXEPath("OT2020") != "")
            {
                OTControl2021.CCTRLLanbeTro control = new OTControl2021.CCTRLLanbeTro();
                try
                {
                    control.ReplaceChart(tdbSymbols.Columns["Symbol"].CellText(rowIndex), false, ModifierKeys == Keys.Control);
                }
                finally
                {
                    control.Dispose();
                }
            }
            else if (GetEXEPath("OT2019") != "")
            {
                OTControl2021.CCTRLLanbeTro control = new OTControl2021.CCTRLLanbeTro();
                try
                {
                    control.ReplaceChart(tdbSymbols.Columns["Symbol"].CellText(rowIndex), false, ModifierKeys == Keys.Control);
                }
                finally
                {
                    control.Dispose();
                }
            }
            else if (GetEXEPath("OT2018") != "")
            {
                OTControl2021.CCTRLLanbeTro control = new OTControl2021.CCTRLLanbeTro();
                try
                {
                    control.ReplaceChart(tdbSymbols.Columns["Symbol"].CellText(rowIndex), false, ModifierKeys == Keys.Control);
                }
                finally
                {
                    control.Dispose();
                }
            }
            else if (GetEXEPath("OT2017") != "")
            {
                OTControl2021.CCTRLLanbeTro control = new OTControl2021.CCTRLLanbeTro();
                try
                {
                    control.ReplaceChart(tdbSymbols.Columns["Symbol"].CellText(rowIndex), false, ModifierKeys == Keys.Control);
                }
                finally
                {
                    control.Dispose();
                }
            }
            else if (GetEXEPath("OT2016") != "")
            {
                OTControl2021.CCTRLLanbeTro control = new OTControl2021.CCTRLLanbeTro();
                try
                {
                    control.ReplaceChart(tdbSymbols.Columns["Symbol"].CellText(rowIndex), false, ModifierKeys == Keys.Control);
                }
                finally
                {
                    control.Dispose();
                }
            }
            else if (GetEXEPath("OT2015") != "")
            {
                OTControl2021.CCTRLLanbeTro control = new OTControl2021.CCTRLLanbeTro();
                try
                {
                    control.ReplaceChart(tdbSymbols.Columns["Symbol"].CellText(rowIndex), false, ModifierKeys == Keys.Control);
                }
                finally
                {
                    control.Dispose();
                }
            }
            else if (GetEXEPath("OT2014") != "")
            {
                OTControl2021.CCTRLLanbeTro control = new OTControl2021.CCTRLLanbeTro();
                try
                {
                    control.ReplaceChart(tdbSymbols.Columns["Symbol"].CellText(rowIndex), false, ModifierKeys == Keys.Control);
                }
                finally
                {
                    control.Dispose();
                }
            }
            else if (GetEXEPath("OT2013") != "")
            {
                OTControl2021.CCTRLLanbeTro control = new OTControl2021.CCTRLLanbeTro();
                try
                {
                    control.ReplaceChart(tdbSymbols.Columns["Symbol"].CellText(rowIndex), false, ModifierKeys == Keys.Control);
                }
                finally
                {
                    control.Dispose();
                }
            }
            else if (GetEXEPath("OT2012") != "")
            {
                OTControl2021.CCTRLLanbeTro control = new OTControl2021.CCTRLLanbeTro();
                try
                {
                    control.ReplaceChart(tdbSymbols.Columns["Symbol"].CellText(rowIndex), false, ModifierKeys == Keys.Control);
                }
                finally
                {
                    control.Dispose();
                }
            }
            else if (GetEXEPath("OT2011") != "")
            {
                // The two oldest names, OT2011 and OT2010, use the OTControl2010 type instead.
                OTControl2010.CCTRLLanbeTro control = new OTControl2010.CCTRLLanbeTro();
                try
                {
                    control.ReplaceChart(tdbSymbols.Columns["Symbol"].CellText(rowIndex), false, ModifierKeys == Keys.Control);
                }
                finally
                {
                    control.Dispose();
                }
            }
            else if (GetEXEPath("OT2010") != "")
            {
                OTControl2010.CCTRLLanbeTro control = new OTControl2010.CCTRLLanbeTro();
                try
                {
                    control.ReplaceChart(tdbSymbols.Columns["Symbol"].CellText(rowIndex), false, ModifierKeys == Keys.Control);
                }
                finally
                {
                    control.Dispose();
                }
            }
        }
    }
}
