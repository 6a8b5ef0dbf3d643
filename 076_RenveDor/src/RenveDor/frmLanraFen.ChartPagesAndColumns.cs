/*
 * Drives the charts preview tab, the symbol grid's columns and the timed auto-export of lists for
 * the main form. SetChartsPreviewPage turns one page of grid rows, counted from the last row
 * upward, into data requests. It downloads history only for charts the charts grid does not
 * already hold, then updates the paging controls, which the page buttons and the page text box
 * feed. LoadGridColumns rebuilds the grid from the "Columns" INI section that SaveGridColumns
 * writes, and SetServerColumnsMapping derives the field list that SetGridColumnsToServer sends to
 * the server. Grid rows in m_gridData are read and changed under a lock on it, and each server
 * request is queued in m_unsubscribeCommands under its list id before it is sent.
 */
using System;
using System.IO;
using System.Drawing;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Windows.Forms;
using System.Threading;
using System.Data;
using CommandProcessing;
using LanraFen;
using LanraFen.Data;
using EldeLin;
using RaltaTra;
using OSUtility;
using C1.Win.C1TrueDBGrid;

namespace RenveDor
{

    public partial class frmLanraFen : Form, IOTProcessStatus, IMessageFilter
    {

        #region PrivateGgrid Methods

		/// <summary>
		/// Stores the current symbol count of the list with this id; an id GetSymbolList cannot
		/// resolve does nothing.
		/// </summary>
		private void SaveListCount(long listId)
        {
            RaltaTra.CSymbolList symbolList = GetSymbolList(listId);
            if (symbolList != null)
            {
                symbolList.SaveCount(symbolList.Count);
            }
        }

		private void tbAbout_Click(object sender, System.EventArgs e)
		{
			frmAbout dlgAbout = new frmAbout();
			dlgAbout.Display("");
		}

		/// <summary>
		/// A negative page selects the last page, and resetDataCache clears the data cache before
		/// loading. Nothing happens unless tab index 1 is showing.
		/// </summary>
		private void SetChartsPreviewPage(int page, bool resetDataCache)
		{
			if (tabMain.SelectedIndex != 1)
				return;

			if (resetDataCache)
				TelvoDexager.Instance.ResetCache();

			// With an empty grid the charts are cleared under their lock and the method returns
			// before SetChartPageControls runs.
			m_pageCounter.NumItems = tdbSymbols.RowCount;
			if (m_pageCounter.NumItems == 0)
			{
				lock (m_chartsGrid)
				{
					m_chartsGrid.Reset();
				}
				return;
			}

			m_pageCounter.NumItemsPerPage = m_chartsGrid.MaxCharts;
			if (page < 0)
				m_pageCounter.CurrentPage = m_pageCounter.NumPages - 1;
			else
				m_pageCounter.CurrentPage = page;

			// Only the last page gets HighlightCurrent, because the highest item numbers map to
			// the topmost grid rows.
			m_chartsGrid.HighlightCurrent = m_pageCounter.CurrentPage == m_pageCounter.NumPages - 1;

			List<DataRequestInfo> requestInfo = new List<DataRequestInfo>(m_pageCounter.NumItemsPerPage);

			DataRequestInfo info;
			HistoricalData data;
			bool historyExists = false;
			int currentRow;
			RaltaTra.CSymbolList selectedScan;
			string symbol;
			// A list id of 0 means no single list is current, so each row's list is looked up by
			// the name in its Scan cell, and rows whose list is not found are skipped.
			long listId = CurrentListId();
			bool bSuccess;
			for (int i = m_pageCounter.FirstPageItem; i <= m_pageCounter.LastPageItem; i++)
			{
				// Checked on each row and after each download so that a closing form stops
				// loading.
				if (m_closing)
					return;

				// Items are counted from the bottom of the grid: with RowCount 10, item 0 is row 9
				// and item 3 is row 6.
				currentRow = tdbSymbols.RowBookmark(tdbSymbols.RowCount - i - 1);
				if (listId == 0)
				{
					selectedScan = RaltaTra.modPrilaVikMain.goSymbolListManager.FindListByName(tdbSymbols.Columns["Scan"].CellText(currentRow));
					if (selectedScan == null)
						continue;

					listId = long.Parse(selectedScan.ListID);
				}

				symbol = tdbSymbols.Columns["Symbol"].CellText(currentRow);
				if (symbol == string.Empty)
					continue;

				// The TradeTime cell goes through DateTime.Parse, so a cell that does not parse
				// throws here.
				info = GetDataRequestInfo(false, true, false, listId, symbol, DateTime.Parse(tdbSymbols.Columns["TradeTime"].CellText(currentRow)));
				if (info == null)
					continue;

				// If any chart on the page is already held, the grid is not reset, new data is
				// added beside it, and the tab refresh is skipped.
				if (m_chartsGrid.Contains(info))
				{
					historyExists = true;
				}
				else
				{
					requestInfo.Add(info);
				}
			}

			if (m_closing)
				return;

			// When every chart is already present, nothing is downloaded and only the page
			// controls are updated.
			if (requestInfo.Count > 0)
			{
				if (!historyExists)
					m_chartsGrid.Reset();

				foreach (DataRequestInfo info_loopVariable in requestInfo)
				{
					// Downloads run one after another on this thread, and failed downloads are
					// skipped.
					bSuccess = DownloadHistory(info_loopVariable, false, out data);
					if (m_closing)
						return;

					if (bSuccess)
					{
						SetChartPreviewData(false, false, data, info_loopVariable, historyExists);
					}
				}

				if (!historyExists)
					tabMain.TabPages[1].Refresh();
			}

			SetChartPageControls();
		}

		private void cmdChartPageGoToBegin_Click(System.Object eventSender, System.EventArgs eventArgs)
		{
			SetChartsPreviewPage(0, false);
			// The flag makes txtCurrentChartPage_TextChanged return, so showing the 1-based page
			// number does not load the page a second time.
			m_setUIFromCode = true;
			txtCurrentChartPage.Text = (m_pageCounter.CurrentPage + 1).ToString();
			m_setUIFromCode = false;
		}

		private void cmdChartPageOnePageLeft_Click(System.Object eventSender, System.EventArgs eventArgs)
		{
			// Does nothing on the first page; the right button likewise does nothing on the last
			// page.
			if (m_pageCounter.CurrentPage > 0)
			{
				SetChartsPreviewPage(m_pageCounter.CurrentPage - 1, false);
				m_setUIFromCode = true;
				txtCurrentChartPage.Text = (m_pageCounter.CurrentPage + 1).ToString();
				m_setUIFromCode = false;
			}
		}

		private void cmdChartPageOnePageRight_Click(System.Object eventSender, System.EventArgs eventArgs)
		{
			if (m_pageCounter.CurrentPage < m_pageCounter.NumPages - 1)
			{
				SetChartsPreviewPage(m_pageCounter.CurrentPage + 1, false);
				m_setUIFromCode = true;
				txtCurrentChartPage.Text = (m_pageCounter.CurrentPage + 1).ToString();
				m_setUIFromCode = false;
			}
		}

		private void cmdChartPageGoToEnd_Click(System.Object eventSender, System.EventArgs eventArgs)
		{
			SetChartsPreviewPage(m_pageCounter.NumPages - 1, false);
			m_setUIFromCode = true;
			txtCurrentChartPage.Text = (m_pageCounter.CurrentPage + 1).ToString();
			m_setUIFromCode = false;
		}

		/// <summary>
		/// Typed page numbers are 1-based, so "3" loads page index 2. Blank text is ignored so the
		/// user can clear the box, and non-numeric or out-of-range input only shows a message.
		/// </summary>
		private void txtCurrentChartPage_TextChanged(object sender, EventArgs e)
		{
			if (m_setUIFromCode)
				return;

			if (txtCurrentChartPage.Text.Trim() == string.Empty)
				return;

			int newPage;
			if (!int.TryParse(txtCurrentChartPage.Text, out newPage))
			{
				MessageBox.Show(EldeLin.modLocalize.TL("Please enter a valid number between 1 and %1.", m_pageCounter.NumPages));
				return;
			}

			if (newPage < 1 || newPage > m_pageCounter.NumPages)
			{
				MessageBox.Show(EldeLin.modLocalize.TL("Please enter a number between 1 and %1.", m_pageCounter.NumPages));
				return;
			}

			SetChartsPreviewPage((newPage - 1), false);
		}
		#endregion
		#region Private Other Methods

		private void tbHelpAbout_Click(System.Object eventSender, System.EventArgs eventArgs)
		{
			frmAbout dlgAbout = new frmAbout();
			dlgAbout.Display("");
		}

		/// <summary>
		/// The most-recent option is enabled to match this box even for changes made from code.
		/// Unchecking by the user removes every row with status 'D' and sets the export time to
		/// MinValue, so the next ExportListsTimer run sees more than 90 seconds elapsed.
		/// </summary>
		private void chkKeepAllSymbols_CheckedChanged(object sender, EventArgs e)
		{
			chkKeepMostRecentEntry.Enabled = chkKeepAllSymbols.Checked;
			if (m_setUIFromCode)
				return;

			if (chkKeepAllSymbols.Checked)
				return;

			// Select returns an array, so rows can be removed from the table while that array is
			// iterated.
			lock (m_gridData)
			{
				DataRow[] rows = m_gridData.Select("Status = 'D'");
				foreach (DataRow row in rows)
				{
					m_gridData.Rows.Remove(row);
				}
			}

			tdbSymbols.Refresh();
			UpdateSymbolCount();
			m_lastTimeListsExported = DateTime.MinValue;
		}

		/// <summary>
		/// Runs only when both boxes are checked by the user. It keeps the newest 'D' row for each
		/// scan and symbol pair, compared case-insensitively.
		/// </summary>
		private void chkKeepMostRecentEntry_CheckedChanged(object sender, EventArgs e)
		{
			if (m_setUIFromCode)
				return;

			if (!chkKeepAllSymbols.Checked)
				return;

			if (!chkKeepMostRecentEntry.Checked)
				return;

			Dictionary<string, HashSet<string>> existingRows = new Dictionary<string, HashSet<string>>(StringComparer.OrdinalIgnoreCase);
			lock (m_gridData)
			{
				HashSet<string> list;
				// Sorting by Scan and then EnteredAt descending makes the first row met for each
				// pair the newest. For example, of AAPL rows entered at 10:05 and 09:30 in one
				// scan, the 09:30 row is removed.
				DataRow[] rows = m_gridData.Select("Status = 'D'", "Scan, EnteredAt DESC");
				foreach (DataRow row in rows)
				{
					if (!existingRows.TryGetValue(row.Field<string>("Scan"), out list))
					{
						list = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
						existingRows.Add(row.Field<string>("Scan"), list);
					}

					if (list.Contains(row.Field<string>("Symbol")))
					{
						m_gridData.Rows.Remove(row);
					}
					else
					{
						list.Add(row.Field<string>("Symbol"));
					}
				}
			}

			tdbSymbols.Refresh();
			UpdateSymbolCount();
		}
        /// <summary>
        /// Copies only the selected row's symbol, under a header line of "CysaTro - " and the scan
        /// list's text; errors are logged.
        /// </summary>
        private void mnuCopyToClipboard_Click(object sender, EventArgs e)
        {
            try
            {
                string symbols = string.Empty;
                int currentRow = tdbSymbols.RowBookmark(tdbSymbols.Row);
                string symbol = tdbSymbols.Columns["Symbol"].CellText(currentRow);
                symbols += symbol + "\r\n";

                if (symbols != string.Empty)
                    Clipboard.SetText("CysaTro - " + cmbScanList.Text + "\r\n" + symbols, TextDataFormat.Text);
            }
            catch (Exception ex)
            {
                modOTError.LogError(ex, -1, ex.Message, ex.StackTrace, true);
            }
        }

        /// <summary>
        /// Copies every row that passes the view's RowFilter, one symbol per line, in the order
        /// Select returns them rather than the grid's sort order.
        /// </summary>
        private void copyEntireListToClipboardToolStripMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                string symbols = string.Empty;
                lock (m_gridData)
                {
                    DataRow[] rows = m_gridView.Table.Select(m_gridView.RowFilter);
                    foreach (DataRow row in rows)
                    {
                        symbols += (string)row["Symbol"] + "\r\n";
                    }
                }

                if (symbols != string.Empty)
                    Clipboard.SetText("CysaTro - " + cmbScanList.Text + "\r\n" + symbols, TextDataFormat.Text);
            }
            catch (Exception ex)
            {
                modOTError.LogError(ex, -1, ex.Message, ex.StackTrace, true);
            }
        }

        /// <summary>
        /// A right click below the caption opens the row menu, and one on the caption opens the
        /// column menu for the clicked column. Shift plus left click jumps to the row's chart.
        /// </summary>
        private void tdbSymbols_MouseClick(object sender, MouseEventArgs e)
        {
            if (e.Button == MouseButtons.Right)
            {
                if (e.Y > tdbSymbols.CaptionHeight)
                {
                    mnuGridRightClick.Show(tdbSymbols, e.X, e.Y);
                }
                else
                {
                    m_selectedColumn = tdbSymbols.ColContaining(e.X);
                    // A negative index means the click was not over any column.
                    if (m_selectedColumn < 0)
                        return;

                    m_gridColumnsMenu.MenuItems[0].Text = EldeLin.modLocalize.TL("Remove '%1' Column", tdbSymbols.Splits[0].DisplayColumns[m_selectedColumn].Name);
                    // Symbol and Scan cannot be removed, matched case-insensitively.
                    m_gridColumnsMenu.MenuItems[0].Enabled = string.Compare(tdbSymbols.Splits[0].DisplayColumns[m_selectedColumn].Name, "symbol", true) != 0 && string.Compare(tdbSymbols.Splits[0].DisplayColumns[m_selectedColumn].Name, "scan", true) != 0;

                    m_gridColumnsMenu.Show(tdbSymbols, new Point(e.X, e.Y));
                }
            }
            else if (e.Button == MouseButtons.Left && (Control.ModifierKeys & Keys.Shift) == Keys.Shift)
            {
                FindSymbolInCharts();
            }
        }

		/// <summary>
		/// Returns "OT" if any of the four OT executables is found, otherwise "VT" if any VT
		/// executable is found, otherwise an empty string; OT is checked first, so it wins when
		/// both exist.
		/// </summary>
		private string GetDefaultChartingApp()
		{
			if (GetEXEPath("OT2016") != string.Empty || GetEXEPath("OT2017") != string.Empty
				|| GetEXEPath("OT2018") != string.Empty || GetEXEPath("OT2019") != string.Empty)
				return "OT";
			else if (GetEXEPath(VT7_EXE_NAME) != string.Empty || GetEXEPath(VT8_EXE_NAME) != string.Empty || GetEXEPath(VT9_EXE_NAME) != string.Empty || GetEXEPath(VT10_EXE_NAME) != string.Empty || GetEXEPath(VT11_EXE_NAME) != string.Empty)
				return "VT";

			return "";
		}

		private void mnuHelpAbout_Click(System.Object eventSender, System.EventArgs eventArgs)
		{
			tbHelpAbout_Click(eventSender, eventArgs);
		}

		private void mnuHelpManual_Click(object eventSender, EventArgs eventArgs)
		{
			// hh.exe is Windows' help viewer; elsewhere the system opens the file with the viewer it has for it.
			if (Environment.OSVersion.Platform == PlatformID.Win32NT)
				Process.Start("hh.exe", modAppUtils.AppPath + "\\Help\\CysaTro_Help.chm");
			else
				Process.Start(modAppUtils.AppPath + "/Help/CysaTro_Help.chm");
		}

		/// <summary>
		/// Checked lists are searched before selected lists, so a list found in both comes from the
		/// checked set; returns null when it is in neither.
		/// </summary>
		private ScanListData GetListData(long listId)
		{
			ScanListData listData;

			if (m_checkedLists.TryGetValue(listId, out listData))
				return listData;

			if (m_selectedLists.TryGetValue(listId, out listData))
				return listData;

			return null;
		}

		/// <summary>
		/// Takes the latest MostRecentEntered and LastScannedSnapshot over the checked lists and
		/// then the selected lists. Within each set it stops after the list whose positive id
		/// equals listId, including that list. A match among checked lists ends only the first
		/// loop, and an id of 0 or less never stops either loop. Both values stay MinValue when
		/// there are no lists.
		/// </summary>
		private void GetMostRecentListsStats(int listId, out DateTime mostRecentEntered, out DateTime lastScannedSnapshot)
		{
			mostRecentEntered = DateTime.MinValue;
			lastScannedSnapshot = DateTime.MinValue;

			foreach (ScanListData l in m_checkedLists.Values)
			{
				if (l.MostRecentEntered > mostRecentEntered)
					mostRecentEntered = l.MostRecentEntered;

				if (l.LastScannedSnapshot > lastScannedSnapshot)
					lastScannedSnapshot = l.LastScannedSnapshot;

				if (l.ListId > 0 && l.ListId == listId)
					break;
			}

			foreach (ScanListData l in m_selectedLists.Values)
			{
				if (l.MostRecentEntered > mostRecentEntered)
					mostRecentEntered = l.MostRecentEntered;

				if (l.LastScannedSnapshot > lastScannedSnapshot)
					lastScannedSnapshot = l.LastScannedSnapshot;

				if (l.ListId > 0 && l.ListId == listId)
					return;
			}
		}

		/// <summary>
		/// The form is expanded and the charts tab selected first, with DoEvents letting the layout
		/// settle before the page is worked out.
		/// </summary>
		private void FindSymbolInCharts()
		{
			string symbol = GetSelectedSymbol();
			if (symbol == string.Empty)
				return;

			if (m_colapsed)
			{
				btnExpand_Click(null, null);
				Application.DoEvents();
			}

			if (tabMain.SelectedTab.Name != "tabCharts")
			{
				tabMain.SelectTab("tabCharts");
				Application.DoEvents();
			}

			// Pages count from the grid's bottom. With 3 pages of 4 items and 10 rows, row 5 is
			// item 4 and the formula gives 3 - 1 - 1 = 1, the page holding items 4 to 7.
			int page = m_pageCounter.NumPages - (tdbSymbols.Row / m_pageCounter.NumItemsPerPage) - 1;
			SetChartsPreviewPage(page, false);
		}

		/// <summary>
		/// Returns an empty string when no row within the grid's range is selected.
		/// </summary>
		private string GetSelectedSymbol()
		{
			if (tdbSymbols.Row < 0 || tdbSymbols.Row >= tdbSymbols.RowCount)
				return string.Empty;

			return tdbSymbols.Columns["Symbol"].CellText(tdbSymbols.RowBookmark(tdbSymbols.Row));
		}

		/// <summary>
		/// Passing true flags the given list and clears the flag on every other checked list, so at
		/// most one list runs on the server. Passing false clears only the given list.
		/// </summary>
		private void SetListRunOnServer(long listId, bool runOnServer)
		{
			foreach (ScanListData l in m_checkedLists.Values)
			{
				if (runOnServer || l.ListId == listId)
					l.RunOnServer = runOnServer && (l.ListId == listId);
			}
		}

		/// <summary>
		/// Returns the first checked list flagged to run on the server, or null if none is flagged.
		/// </summary>
		private ScanListData GetListRunOnServer()
		{
			foreach (ScanListData l in m_checkedLists.Values)
			{
				if (l.RunOnServer)
					return l;
			}

			return null;
		}

		private void ChartTimeframeChanged(CPeriod newTimeframe)
		{
			// The "(Auto)" item (periodicity All) clears the user timeframe, so the list's own
			// timeframe is charted. The redraw is posted with BeginInvoke so it runs on the UI thread.
			if (newTimeframe.Periodicity == enuPeriodicity.enuPeriodAll)
			{
				m_userTimeframe = null;
			}
			else
			{
				m_userTimeframe = newTimeframe;
			}

			BeginInvoke(m_delChartSymbol, new object[] { true });
		}

		/// <summary>
		/// Makes at most two attempts. After a first failure the saved "Columns" section is wiped,
		/// so the second attempt reads a count of 0 and builds the default columns; a second
		/// failure is only logged.
		/// </summary>
		private void LoadGridColumnsSafe()
		{
			for (int i = 1; i <= 2; i++)
			{
				try
				{
					LoadGridColumns();
				}
				catch (Exception ex)
				{
					if (i < 2)
					{
						// A null item removes the whole section.
						CIni.SaveStringToIni(Globals.SettingsFile, "Columns", null, null);
					}
					else
					{
						modOTError.LogException(ex, true);
					}
					continue;
				}

				break;
			}
		}

		/// <summary>
		/// Columns are rebuilt from scratch with hidden ListId and Status first. A saved count of 0
		/// gives the default layout. Otherwise each Column_i and ColumnWidth_i is read in order,
		/// with -1 meaning the default width. A non-numeric count or width throws, which
		/// LoadGridColumnsSafe handles.
		/// </summary>
		private void LoadGridColumns()
		{
			tdbSymbols.Columns.Clear();
			BindGridToData();

			AddGridColumn("ListId", 0, typeof(long), false, 0);
			AddGridColumn("Status", 0, typeof(string), false, 0);

			HashSet<string> visibleColumns = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
			int visibleColumnsCount = int.Parse(CIni.LoadStringFromIni(Globals.SettingsFile, "Columns", "Count", "0"));

			if (visibleColumnsCount == 0)
			{
				AddGridColumn("Symbol", -1, -1);
				AddGridColumn("Scan", 0, typeof(string), true, 150);
				AddGridColumn("Bid", -1, -1);
				AddGridColumn("Ask", -1, -1);
				AddGridColumn("Last", -1, -1);
				AddGridColumn("%Change", -1, -1);
				AddGridColumn("TradeTime", -1, -1);
				AddGridColumn("Volume", -1, -1);
			}
			else
			{
				int width;
				string field;
				HashSet<string> addedColumns = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
				for (int i = 1; i <= visibleColumnsCount; i++)
				{
					width = int.Parse(CIni.LoadStringFromIni(Globals.SettingsFile, "Columns", "ColumnWidth_" + i, "-1"));
					field = CIni.LoadStringFromIni(Globals.SettingsFile, "Columns", "Column_" + i, "");
					// The set ignores case, so storing the upper-case name still catches repeats
					// in any casing; repeats are logged and skipped.
					if (addedColumns.Contains(field))
					{
						modOTError.Log("LoadGridColumns: {0} column already added.", field);
					}
					else
					{
						addedColumns.Add(field.ToUpper());
						// Names the server API does not know make AddGridColumn return false and
						// are dropped.
						if (AddGridColumn(field, -1, width))
						{
							// A saved width of 0 hides the column and records its name, so the In
							// At and Out At checks below keep it hidden.
							if (width == 0) // if the column exist, but it is not visible
							{
								tdbSymbols.Splits[0].DisplayColumns[field].Visible = false;
								if (!visibleColumns.Contains(field))
									visibleColumns.Add(field);
							}

							// Scan is internal and never saved, so it is put back straight after
							// Symbol.
							if (string.Compare(field, "symbol", true) == 0)
							{
								// intercept symbol column, to insert scan column
								AddGridColumn("Scan", 0, typeof(string), true, 150);
							}
						}
					}
				}
			}

			// Columns the form relies on are added when missing from the saved layout. %Change,
			// TradeTime, Halted and Name are added hidden, while In At and Out At are shown unless
			// the saved layout hid them.
			if (!GridColumnExists("%Change"))
				AddGridColumn("%Change", enuFieldId.enuChangePct, typeof(double), false, 50);

			if (!GridColumnExists("TradeTime"))
				AddGridColumn("TradeTime", enuFieldId.enuTradeTime, typeof(DateTime), false, 50);

			tdbSymbols.Columns["TradeTime"].NumberFormat = "hh:mm:ss tt";

			if (!GridColumnExists("Halted"))
				AddGridColumn("Halted", enuFieldId.enuTradingHalted, typeof(bool), false, 0);

			tdbSymbols.Splits[0].DisplayColumns["Halted"].OwnerDraw = true;

			if (!GridColumnExists("In At"))
				AddGridColumn("EnteredAt", "In At", enuFieldId.enuEnteredAt, typeof(DateTime), !visibleColumns.Contains("In At"), 50);

			tdbSymbols.Columns["EnteredAt"].NumberFormat = "hh:mm:ss tt";

			if (!GridColumnExists("Out At"))
				AddGridColumn("ExitedAt", "Out At", 0, typeof(DateTime), !visibleColumns.Contains("Out At"), 50);

			tdbSymbols.Columns["ExitedAt"].NumberFormat = "hh:mm:ss tt";

			if (!GridColumnExists("Name"))
				AddGridColumn("Name", "Name", 0, typeof(string), false, 0);

			// Runs after all columns exist, since the mapping follows the final column list; it
			// throws when there is no Symbol column.
			SetServerColumnsMapping();

			tdbSymbols.Columns["EnteredAt"].SortDirection = C1.Win.C1TrueDBGrid.SortDirEnum.Descending;
			tdbSymbols.Columns["Scan"].SortDirection = C1.Win.C1TrueDBGrid.SortDirEnum.Ascending;
			tdbSymbols.Columns["Symbol"].SortDirection = C1.Win.C1TrueDBGrid.SortDirEnum.Ascending;

			m_gridView.Sort = "EnteredAt DESC, Symbol ASC";
		}

		/// <summary>
		/// Local columns are filled on the client and left out of the server field list; ExitedAt
		/// is local but, unlike the internal columns, it is saved in the layout. Both checks ignore
		/// case.
		/// </summary>
		private bool IsLocalColumn(string name)
		{
			string[] localFields = new string[] { "ListId", "Scan", "Status", "ExitedAt" };
			foreach (string localField in localFields)
			{
				if (string.Compare(localField, name, true) == 0)
					return true;
			}
			return false;
		}

		private bool IsInternalColumn(string name)
		{
			string[] localFields = new string[] { "ListId", "Scan", "Status" };
			foreach (string localField in localFields)
			{
				if (string.Compare(localField, name, true) == 0)
					return true;
			}
			return false;
		}

		/// <summary>
		/// True for EnteredAt, ExitedAt and Halted, compared case-insensitively.
		/// </summary>
		private bool IsServerRequiredColumn(string name)
		{
			string[] serverRequiredFields = new string[] { "EnteredAt", "ExitedAt", "Halted" };
			foreach (string requiredField in serverRequiredFields)
			{
				if (string.Compare(requiredField, name, true) == 0)
					return true;
			}
			return false;
		}

		/// <summary>
		/// Rewrites the section in display order, numbering non-internal columns from 1 and saving
		/// hidden ones with width 0. For example, Symbol, Scan and a hidden Bid give
		/// Column_1=Symbol, Column_2=Bid, ColumnWidth_2=0 and Count=2. Display names such as "In
		/// At" are what AddGridColumn later matches.
		/// </summary>
		private void SaveGridColumns()
		{
			int visibleCount = 0;

			// A null item removes the whole section.
			CIni.SaveStringToIni(Globals.SettingsFile, "Columns", null, null);

			for (int i = 0; i < tdbSymbols.Splits[0].DisplayColumns.Count; i++)
			{
				if (!IsInternalColumn(tdbSymbols.Splits[0].DisplayColumns[i].DataColumn.DataField))
				{
					visibleCount++;
					CIni.SaveStringToIni(Globals.SettingsFile, "Columns", "Column_" + visibleCount, tdbSymbols.Splits[0].DisplayColumns[i].Name);
					if (tdbSymbols.Splits[0].DisplayColumns[i].Visible)
					{
						CIni.SaveStringToIni(Globals.SettingsFile, "Columns", "ColumnWidth_" + visibleCount, tdbSymbols.Splits[0].DisplayColumns[i].Width.ToString());
					}
					else
					{
						CIni.SaveStringToIni(Globals.SettingsFile, "Columns", "ColumnWidth_" + visibleCount, "0");
					}
				}
			}

			CIni.SaveStringToIni(Globals.SettingsFile, "Columns", "Count", visibleCount.ToString());
		}

		/// <summary>
		/// Lists the DataField of each non-local column in data column order. For example, ListId,
		/// Status, Symbol, Scan and Bid give ["Symbol", "Bid"]. The array is sized to the column
		/// count and then trimmed to the number actually used.
		/// </summary>
		private void SetServerColumnsMapping()
		{
			var symbolIndex = -1;
			m_columnsServerToClient = new string[tdbSymbols.Columns.Count];
			var serverColumnsCount = 0;
			for (int i = 0; i < tdbSymbols.Columns.Count; i++)
			{
				if (!IsLocalColumn(tdbSymbols.Columns[i].DataField))
				{
					if (string.Compare(tdbSymbols.Columns[i].DataField, "symbol", true) == 0)
					{
						symbolIndex = serverColumnsCount;
					}
					m_columnsServerToClient[serverColumnsCount++] = tdbSymbols.Columns[i].DataField;
				}
			}

			if (symbolIndex < 0)
				throw new Exception("Symbol column not found. Columns are corrupted.");

			Array.Resize(ref m_columnsServerToClient, serverColumnsCount);
		}

		/// <summary>
		/// Sends every symbol in m_gridData, not only those of listId, as one tab-separated string,
		/// with the numeric ids of the requested fields. Returns early when the grid is empty or
		/// none of the fields is known to the API.
		/// </summary>
		private void UpdateDataFieldsFromServer(long listId, string[] fields, bool waitComplete)
		{
			string symbolList = string.Empty;
			lock (m_gridData)
			{
				for (int i = 0; i < m_gridData.Rows.Count; i++)
				{
					symbolList += (String)m_gridData.Rows[i]["Symbol"];
					if (i < m_gridData.Rows.Count - 1)
						symbolList += "\t";
				}
			}

			if (symbolList == string.Empty)
				return;

			string requestedColumns = string.Empty;
			short[] columnsId = new short[fields.Length];
			int columnsCount = 0;
			short fieldId;
			ScanDataColumn dataColumn = null;
			foreach (var field in fields)
			{
				if (!m_omniScanAPI.TryGetDataColumn(field, ref dataColumn))
					continue;

				fieldId = dataColumn.Id;
				columnsId[columnsCount++] = fieldId;
			}

			if (columnsCount == 0)
				return;

			Array.Resize(ref columnsId, columnsCount);

			try
			{
				// cancel out any previous commands for the same list; the new one is queued before the request is sent,
				// since the server's answer can come before it returns
				m_unsubscribeCommands.CancelCommand(listId);

				var dataUpdateRequest = new ServerCommand("Update data fields request for " + listId, m_scanTimeout);
				dataUpdateRequest.Key = listId;
				m_unsubscribeCommands.QueueCommand(dataUpdateRequest);

				IAsyncResult iResult = BeginUpdateDataFields(listId, symbolList, columnsId);
				dataUpdateRequest.UserData = iResult;
				// A null async result means nothing is pending, so the queued command is completed
				// at once; otherwise waitComplete blocks for up to m_scanTimeout.
				if (iResult == null)
					m_unsubscribeCommands.CompleteCommand(listId);
				else
				{
					if (waitComplete)
					{
						m_unsubscribeCommands.WaitComplete(m_scanTimeout);
					}
				}
			}
			catch (Exception ex)
			{
				// On failure the wait state is left and the error is logged.
				ExitWaitState();
				modOTError.LogError(ex, -1, ex.Message, ex.StackTrace, true);
			}
		}

		/// <summary>
		/// Returns the DataField of the first column whose Tag equals the id, or an empty string
		/// when none matches.
		/// </summary>
		private string GetColumnFieldFromId(short fieldId)
		{
			for (int i = 0; i < tdbSymbols.Columns.Count; i++)
			{
				if ((short)tdbSymbols.Columns[i].Tag == fieldId)
					return tdbSymbols.Columns[i].DataField;
			}

			return string.Empty;
		}

		/// <summary>
		/// Sends the mapped fields joined by commas, such as "Symbol,Bid". Queuing and completion
		/// follow the same pattern as UpdateDataFieldsFromServer.
		/// </summary>
		private void SetGridColumnsToServer(long listId, bool refresh, bool waitComplete)
		{
			string serverColumns = string.Empty;
			for (int i = 0; i < m_columnsServerToClient.Length; i++)
			{
				serverColumns += m_columnsServerToClient[i] + (i == m_columnsServerToClient.Length - 1 ? "" : ",");
			}

			try
			{
				// cancel out any previous commands for the same list; the new one is queued before the request is sent,
				// since the server's answer can come before it returns
				m_unsubscribeCommands.CancelCommand(listId);

				var unsubscribeRequest = new ServerCommand("Unsubscribe request for " + listId, m_scanTimeout);
				unsubscribeRequest.Key = listId;
				m_unsubscribeCommands.QueueCommand(unsubscribeRequest);

				IAsyncResult iResult = BeginSetDataColumns(listId, serverColumns, refresh);
				unsubscribeRequest.UserData = iResult;
				if (iResult == null)
					m_unsubscribeCommands.CompleteCommand(listId);
				else
				{
					if (waitComplete)
					{
						m_unsubscribeCommands.WaitComplete(m_scanTimeout);
					}
				}
			}
			catch (Exception ex)
			{
				ExitWaitState();
				modOTError.LogError(ex, -1, ex.Message, ex.StackTrace, true);
			}
		}

		/// <summary>
		/// "In At" and "Out At" are built locally with fixed ids and fields EnteredAt and ExitedAt.
		/// Other names come from the server API, and an unknown name returns false without adding
		/// anything.
		/// </summary>
		private bool AddGridColumn(string name, int position, int width)
		{
			ScanDataColumn dataColumn = null;
			if (string.Compare(name, "In At", true) == 0)
			{
				dataColumn = new ScanDataColumn();
				dataColumn.Name = name;
				dataColumn.Field = "EnteredAt";
				dataColumn.Type = enuScanDataType.DateTime;
				dataColumn.Id = 126;
			}
			else if (string.Compare(name, "Out At", true) == 0)
			{
				dataColumn = new ScanDataColumn();
				dataColumn.Name = name;
				dataColumn.Field = "ExitedAt";
				dataColumn.Type = enuScanDataType.DateTime;
				dataColumn.Id = 0;
			}
			else if (!m_omniScanAPI.TryGetDataColumn(name, ref dataColumn))
			{
				return false;
			}
			else
			{
				dataColumn.Field = name;
			}

			// An existing TradeTime column is moved to the given position instead of being added a
			// second time.
			if (string.Compare(name, "TradeTime", true) == 0 && GridColumnExists("TradeTime"))
			{
				C1DisplayColumn column = tdbSymbols.Splits[0].DisplayColumns[name];
				tdbSymbols.Splits[0].DisplayColumns.RemoveAt(tdbSymbols.Splits[0].DisplayColumns.IndexOf(column));
				tdbSymbols.Splits[0].DisplayColumns.Insert(position, column);
			}
			else
			{
				C1.Win.C1TrueDBGrid.C1DataColumn column = new C1.Win.C1TrueDBGrid.C1DataColumn(name, dataColumn.Field, dataColumn.SystemType);
				column.Tag = dataColumn.Id;
				// A positive position inserts the column and moves its display column to the same
				// index; otherwise it is appended.
				if (position > 0)
				{
					tdbSymbols.Columns.Insert(position, column);
					C1DisplayColumn c1Column = tdbSymbols.Splits[0].DisplayColumns[name];
					tdbSymbols.Splits[0].DisplayColumns.RemoveAt(tdbSymbols.Splits[0].DisplayColumns.IndexOf(c1Column));
					tdbSymbols.Splits[0].DisplayColumns.Insert(position, c1Column);
				}
				else
				{
					tdbSymbols.Columns.Add(column);
				}

				lock (m_gridData)
				{
					if (!m_gridData.Columns.Contains(dataColumn.Name))
					{
						DataColumn newColumn = new DataColumn();
						newColumn.Caption = dataColumn.Name;
						newColumn.ColumnName = dataColumn.Field;
						newColumn.DataType = dataColumn.SystemType;
						m_gridData.Columns.Add(newColumn);
					}
				}

				lock (m_gridData)
				{
					tdbSymbols.SetDataBinding(m_gridView, "", true);
				}
			}

			// A width of 0 hides the column, a positive width is applied, and a negative width
			// takes the API's DisplayWidth.
			tdbSymbols.Splits[0].DisplayColumns[name].Visible = width != 0;
			tdbSymbols.Splits[0].DisplayColumns[name].Width = width > 0 ? width : dataColumn.DisplayWidth;
			tdbSymbols.Splits[0].DisplayColumns[name].FetchStyle = dataColumn.SystemType == typeof(double) ||
																   dataColumn.SystemType == typeof(decimal) ||
																   dataColumn.SystemType == typeof(float) ||
																   dataColumn.SystemType == typeof(long) ||
																   dataColumn.SystemType == typeof(int);
			// PDir and PatDir columns are drawn by the form's own owner-draw code.
			if(name.StartsWith("PDir") || name.StartsWith("PatDir"))
				tdbSymbols.Splits[0].DisplayColumns[name].OwnerDraw = true;

			return true;
		}

		private void AddGridColumn(string name, enuFieldId id, Type type, bool visible, int width)
		{
			AddGridColumn(name, name, id, type, visible, width);
		}

		/// <summary>
		/// The name becomes the DataField and the table column, the display name becomes the
		/// caption, and the Tag holds the field id. A width of 0 hides the column whatever visible
		/// says.
		/// </summary>
		private void AddGridColumn(string name, string displayName, enuFieldId id, Type type, bool visible, int width)
		{
			C1.Win.C1TrueDBGrid.C1DataColumn column = new C1.Win.C1TrueDBGrid.C1DataColumn(displayName, name, type);
			column.Tag = id;
			tdbSymbols.Columns.Add(column);

			lock (m_gridData)
			{
				if (!m_gridData.Columns.Contains(name))
				{
					m_gridData.Columns.Add(name, type);
				}

				tdbSymbols.SetDataBinding(m_gridView, "", true);
			}

			if (width == 0)
			{
				tdbSymbols.Splits[0].DisplayColumns[name].Visible = false;
			}
			else
			{
				tdbSymbols.Splits[0].DisplayColumns[name].Visible = visible;
				tdbSymbols.Splits[0].DisplayColumns[name].Width = width;
			}
			tdbSymbols.Splits[0].DisplayColumns[name].FetchStyle = type == typeof(double) ||
																   type == typeof(decimal) ||
																   type == typeof(float) ||
																   type == typeof(long) ||
																   type == typeof(int);
		}
        #endregion
		#region Export\Import functions

		/// <summary>
		/// Removes each subdirectory with its contents; files lying directly in the folder are
		/// kept.
		/// </summary>
		private void CleanupAutoExportFolder()
		{
			//Delete all directories from auto export folder, to prevent the accumulation of old scan lists.
			string path = modAppUtils.AppPath + "\\AutoExportScans\\";
			string[] dirs = Directory.GetDirectories(path);
			foreach (var d in dirs)
			{
				Directory.Delete(d, true);
			}
		}

		/// <summary>
		/// This is the main function to export symbol lists automatically. All files are exported according to settings..
		/// </summary>
		private void ExportListsTimer(object state)
		{
			// Returns when auto sync is off, a run is already in progress or the form is closing.
			if (!tbAutoSyncLists.Checked)
				return;

			if (m_inExportListsTimer || m_closing)
				return;

			m_inExportListsTimer = true;
			try
			{
				string path = modAppUtils.AppPath + "\\AutoExportScans\\";

				if (m_scanExportMutex == null)
				{
					modOTError.Log("ExportListsTimer: mutex is not set.");
					return;
				}
				// The named mutex is shared by every process that opens "CysaTroAutoSync". After a
				// 5-second timeout it is recreated and waited on once more. If that also times
				// out, the export still runs and only the missing handle is logged.
				bool hasHandle = m_scanExportMutex.WaitOne(5000);
				if (!hasHandle)
				{
					m_scanExportMutex.Dispose();
					m_scanExportMutex = new Mutex(false, "CysaTroAutoSync");
					hasHandle = m_scanExportMutex.WaitOne(5000);
					if (!hasHandle)
					{
						modOTError.Log("ExportListsTimer: mutex wait timeout.");
					}
				}

				try
				{
					// The scanning write lock is held through cleanup and export.
					m_scanningLock.EnterWriteLock();
					try
					{
						// Cleanup runs once per form instance, and the flag is set even when
						// cleanup fails.
						if (!m_autoExportCleanupDone)
						{
							try
							{
								CleanupAutoExportFolder();
							}
							catch (Exception ex)
							{
								modOTError.LogException(ex, false);
							}
							finally
							{
								m_autoExportCleanupDone = true;
							}
						}

						// The second argument is true when more than 90 seconds have passed since
						// m_lastTimeListsExported; a MinValue time always gives true.
						ExportAllLists(path, DateTime.Now.Subtract(m_lastTimeListsExported).TotalSeconds > 90);
					}
					finally
					{
						m_scanningLock.ExitWriteLock();
					}
				}
				finally
				{
					// The mutex is released only if this run acquired it.
					if (hasHandle)
						m_scanExportMutex.ReleaseMutex();
				}
			}
			catch (Exception ex)
			{
				// After any error the mutex is replaced and the exception is logged, and the
				// finally block then clears the in-progress flag.
				m_scanExportMutex.Dispose();
				m_scanExportMutex = new Mutex(false, "CysaTroAutoSync");
				modOTError.LogException(ex, false);
			}
			finally
			{
				m_inExportListsTimer = false;
			}
		}

		#endregion
	}
}
