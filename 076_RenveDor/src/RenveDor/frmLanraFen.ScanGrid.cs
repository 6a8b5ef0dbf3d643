/*
 * Keeps the symbol grid in step with scan results from the LanraFen server and draws it. Server
 * callbacks add rows, mark them exited, delete them or update their fields in the shared
 * m_gridData table under a lock, then refresh tdbSymbols. The Begin* methods start asynchronous
 * server calls and retry once after reconnecting. The UI handlers collapse or expand the scans
 * panel, filter the view by list, and color rows and cells by halt state, exit status, recent
 * entry and %Change. Space, PageDown and PageUp move the selection and post a chart request
 * through m_delChartSymbol.
 */
#undef ENABLE_QUOTE_UPDATES

using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.ServiceModel;
using System.Windows.Forms;
using System.Drawing;
using EldeLin;
using OSUtility;
using RaltaTra;
using System.Speech.Synthesis;
using C1.C1Excel;
using System.Diagnostics;
using C1.Win.C1TrueDBGrid;

namespace RenveDor
{
    public partial class frmLanraFen : Form, EldeLin.IOTProcessStatus, IMessageFilter
    {
        #region lanrafen related

        /// <summary>
        /// Adds one row for a symbol that entered scan scanId. values and columns are parallel
        /// arrays, where columns[i] is the field id of values[i]. It returns without change if the
        /// scan list is unknown or no id 97 column arrived. Any exception is logged through
        /// modOTError and not rethrown.
        /// </summary>
        private void ScanSymbolAddedDelegate(long scanId, object[] values, short[] columns)
        {
            DataRow[]               aRows = null;
            int                     iSymbolIndex = -1;
            int                     iIsHaltedIndex = -1;
            int                     iFirstRow;
            string                  sFilter;
            ScanListData            stats;
            DateTime                tradeTime;
            string                  sFieldName;
            long                    iAlertId;

            try
            {
                CSymbolList             scan = modPrilaVikMain.goSymbolListManager.FindListByID(null, scanId.ToString());
                if (scan == null)
                    return;

                // Records where id 97 (read below as the symbol string) and id 125 (read below as
                // a bool) sit in the arrays. If an id appears twice, the last position wins.
                for (int i = 0; i < columns.Length; i++)
                {
                    if (columns[i] == 97)
                        iSymbolIndex = i;
                    if( columns[i] == 125)
                        iIsHaltedIndex = i;
                }

                if (iSymbolIndex < 0)
                    return;

                // FirstRow is captured before the table changes, so the grid can be pinned back to
                // the top afterwards only if it was already at the top.
                iFirstRow = tdbSymbols.FirstRow;

                sFilter = string.Format("Symbol='{0}' AND ListId={1}", modDBUtils.SQLFixup((string)values[iSymbolIndex]), scanId);
                lock (m_gridData)
                {
                    aRows = m_gridData.Select(sFilter);
                }

                // stats may be null for a list with no tracked data, and every use below checks
                // for that.
                stats = GetListData(scanId);

                m_listCountsDirty = true;
                lock (m_gridData)
                {
                    DataRow addedRow = m_gridData.NewRow();

                    addedRow.BeginEdit();
                    for (int i = 0; i < values.Length; i++)
                    {
                        // Ids that map to no grid field come back as an empty string and are
                        // skipped, so an unknown field never reaches the row indexer.
                        sFieldName = GetColumnFieldFromId(columns[i]);
                        if (sFieldName == string.Empty)
                            continue;

                        // Date values are converted from EST to local time and rounded to the
                        // second, matching how DataFieldsChangedDelegate stores dates.
                        if (values[i].GetType() == typeof(DateTime))
                        {
                            addedRow[sFieldName] = CUtility.RoundDateToSecond(ConvertDateTimeESTToLocal((DateTime)values[i]));
                        }
                        else
                        {
                            addedRow[sFieldName] = values[i];
                        }
                    }

                    // These columns are set after the loop, so they override any same-named values
                    // sent by the server. Each new row starts active with Status "A".
                    addedRow["ListId"] = scanId;
                    addedRow["Scan"] = scan.ListName;
                    addedRow["Status"] = "A";
                    addedRow.EndEdit();

                    // TradeTime is read before the row is added. If the server sent no TradeTime,
                    // the cast throws, the catch logs it and the row is never added.
                    tradeTime = (DateTime)addedRow["TradeTime"];
                    m_gridData.Rows.Add(addedRow);
                }

                // AcceptChanges runs on the whole table, so every pending edit is committed, not
                // only the new row.
                m_gridData.AcceptChanges();

                if (stats != null)
                {
                    stats.LastUpdated = DateTime.Now;
                    // MostRecentEntered only moves forward. For example, entries with trade times
                    // 10:05 and then 10:02 leave it at 10:05.
                    if (tradeTime > stats.MostRecentEntered)
                        stats.MostRecentEntered = tradeTime;
                }

                // A view scrolled by the user keeps its position. Only a view at or above the top
                // is reset to row 0, so the new row can show.
                if (iFirstRow <= 0)
                    tdbSymbols.FirstRow = 0;

                tdbSymbols.Refresh();

                UpdateSymbolCount();

                iAlertId = CurrentListId();

                // The alert fires only when the id 125 value came with the add. For scan 30080 the
                // last argument is -1 when that value is true and 0 when it is false. Every other
                // scan passes 0.
                if ((iIsHaltedIndex >= 0) && (iSymbolIndex >= 0))
                {
                    AlertNewSymbol(
                        (string)values[iSymbolIndex],
                        stats != null ? stats.ListName : string.Empty,
                        false,
                        ((scanId == 30080) && (iIsHaltedIndex >= 0)) ? ((bool)values[iIsHaltedIndex] ? -1 : 0) : 0);
                }
            }
            catch (Exception ex)
            {
                modOTError.LogError(ex, -1, ex.Message, ex.StackTrace, true);
            }
        }
        /// <summary>
        /// Handles a symbol leaving scan scanId. With chkKeepAllSymbols checked, its rows stay in
        /// the grid as Status "D" with ExitedAt set from tradeTime. Otherwise every matching row is
        /// deleted. Nothing happens when no row matches. This handler has no try/catch, so
        /// exceptions reach the caller.
        /// </summary>
        private void ScanSymbolRemovedDelegate(long scanId, string symbol, DateTime tradeTime)
        {
            DataRow[]           aRows = null;
            string              sFilter;
            ScanListData        stats;
            int                 iFirstRow;


            sFilter = string.Format("Symbol='{0}' AND ListId={1}", modDBUtils.SQLFixup(symbol), scanId);
            lock (m_gridData)
            {
                aRows = m_gridData.Select(sFilter);
                if (aRows.Length == 0)
                    return;

                m_listCountsDirty = true;

                iFirstRow = tdbSymbols.FirstRow;
                if (chkKeepAllSymbols.Checked)
                {
                    if (aRows.Length > 0)
                    {
                        // With keep-most-recent checked, all rows for the symbol are fetched
                        // newest EnteredAt first. The first is marked exited and the rest are
                        // deleted, which leaves one row. Otherwise only active rows are marked,
                        // and older "D" rows keep their exit times. Example: a row entered at
                        // 10:00 with status D and one entered at 10:30 with status A.
                        // Keep-most-recent marks the 10:30 row and removes the 10:00 row;
                        // otherwise only the 10:30 row changes.
                        if (chkKeepMostRecentEntry.Checked == true)
                            aRows = m_gridData.Select(
                                string.Format("ListId={0} AND Symbol='{1}'", scanId, modDBUtils.SQLFixup(symbol)),
                                "EnteredAt DESC");
                        else
                            aRows = m_gridData.Select(
                                string.Format("ListId={0} AND Symbol='{1}' AND [Status] = 'A'", scanId, modDBUtils.SQLFixup(symbol)),
                                "EnteredAt DESC");

                        for (int i = 0; i < aRows.Length; i++)
                        {
                            DataRow row = aRows[i];

                            // Removing inside the loop works because aRows is the array returned
                            // by Select, not the live Rows collection.
                            if (chkKeepMostRecentEntry.Checked && i > 0)
                            {
                                m_gridData.Rows.Remove(row);
                                continue;
                            }

                            row.BeginEdit();
                            row["Status"] = "D";
                            row["ExitedAt"] = CUtility.RoundDateToSecond(ConvertDateTimeESTToLocal(tradeTime));
                            row.EndEdit();

                            // Only the edited row is committed here, unlike the table-wide
                            // AcceptChanges in the added handler.
                            row.AcceptChanges();
                        }
                    }
                }
                else
                {
                    foreach (DataRow row in aRows)
                    {
                        m_gridData.Rows.Remove(row);
                    }
                }
                stats = GetListData(scanId);
                if (stats != null)
                    stats.LastUpdated = DateTime.Now;

                if (iFirstRow <= 0)
                    tdbSymbols.FirstRow = 0;

                // This check uses the list currently shown (CurrentListId), not scanId, and passes
                // 1 as the last argument.
                if (CurrentListId() == 30080)
                    AlertNewSymbol(symbol, stats != null ? stats.ListName : string.Empty, false, 1);
            }

            // The refresh and count update run after the lock is released.
            tdbSymbols.Refresh();

            UpdateSymbolCount();
        }
        /// <summary>
        /// Applies a batch of field updates. The filter has only Symbol, so each update reaches
        /// that symbol's rows in every list. Fields the API cannot resolve, or that have no grid
        /// column, are skipped. The whole batch runs under one lock, and exceptions are logged, not
        /// rethrown.
        /// </summary>
        private void DataFieldsChangedDelegate(List<LanraFen.SymbolDataFieldUpdates> updates)
        {
            try
            {
                lock (m_gridData)
                {
                    DataRow[] aRows;
                    int iEntries;
                    int iFirstRow;
                    LanraFen.ScanDataColumn column = null;
                    DataRow row;
                    string sFilter;

                    foreach (LanraFen.SymbolDataFieldUpdates symbolUpdate in updates)
                    {
                        sFilter = string.Format("Symbol='{0}'", modDBUtils.SQLFixup(symbolUpdate.Symbol));
                        aRows = m_gridData.Select(sFilter);
                        if (aRows.Length == 0)
                            continue;

                        iFirstRow = tdbSymbols.FirstRow;
                        // column is reset for each symbol. TryGetDataColumnById fills it through
                        // the ref argument.
                        column = null;
                        for (int j = 0; j < aRows.Length; j++)
                        {
                            row = aRows[j];
                            row.BeginEdit();
                            foreach (LanraFen.DataFieldUpdate fieldUpdate in symbolUpdate.FieldUpdates)
                            {
                                if (m_omniScanAPI.TryGetDataColumnById(fieldUpdate.Id, ref column))
                                {
                                    if (GridColumnExists(column.Name) == false)
                                        continue;

                                    if (fieldUpdate.Value.GetType() == typeof(DateTime))
                                    {
                                        row[column.Name] = CUtility.RoundDateToSecond(ConvertDateTimeESTToLocal((DateTime)fieldUpdate.Value));
                                    }
                                    else
                                    {
                                        row[column.Name] = fieldUpdate.Value;
                                    }

                                    // Id 125 values drive alerts. A true value for a symbol not in
                                    // m_stocksHaltedAlerts alerts with -1. A false value for a
                                    // symbol in it alerts with 1. Any other combination alerts
                                    // nothing. This check runs once per matching row.
                                    if( fieldUpdate.Id == 125)
                                    {
                                        if( (bool)fieldUpdate.Value == true && m_stocksHaltedAlerts.Contains(symbolUpdate.Symbol) == false)
                                        {
                                            AlertNewSymbol(symbolUpdate.Symbol, string.Empty, true, -1);
                                        } else if((bool)fieldUpdate.Value == false && m_stocksHaltedAlerts.Contains(symbolUpdate.Symbol) == true)
                                        {
                                            AlertNewSymbol(symbolUpdate.Symbol, string.Empty, true, 1);
                                        }
                                    }
                                }
                            }
                            // EndEdit runs once per row, after all of that row's field updates.
                            row.EndEdit();
                        }
                    }
                }

                tdbSymbols.Refresh();
            }
            catch (Exception ex)
            {
                modOTError.LogError(ex, -1, ex.Message, ex.StackTrace, true);
            }
        }
        /// <summary>
        /// Reads the Symbol cell at a displayed row index, which follows the current sort and
        /// filter. Out-of-range rows give an empty string.
        /// </summary>
        private string GetRowSymbol(int row)
        {
            if (row < 0 || row >= tdbSymbols.RowCount)
                return string.Empty;

            return (string)tdbSymbols.Columns["Symbol"].CellValue(row);
        }
        /// <summary>
        /// Scans displayed rows top to bottom and returns the first row whose Symbol equals symbol,
        /// using CompareTo. It returns -1 when none matches. If a symbol appears in several lists,
        /// the topmost row wins.
        /// </summary>
        private int SymbolToRow(string symbol)
        {
            int iRow = -1;

            for (int i = 0; i < tdbSymbols.RowCount; i++)
            {
                if (symbol.CompareTo((string)tdbSymbols.Columns["Symbol"].CellValue(i)) == 0)
                {
                    iRow = i;
                    break;
                }
            }



            return iRow;
        }
        #endregion

        #region lanrafen async callbacks
        /// <summary>
        /// Starts a scan of list on the server. It returns null when a manual reconnect is in
        /// progress or when both attempts fail. The wait state is entered here but left only on
        /// final failure.
        /// </summary>
        private IAsyncResult BeginScanList(CSymbolList list, bool runOnServer)
        {
            string sScript;

            if (m_manualReconnect == true)
                return null;

            EnterWaitState();

            // The script is built once, outside the retry loop, so both attempts send the same
            // script.
            sScript = CSymbolListManager.CreateOmniScript(list, true);
            // There are at most two attempts. After the first failure the code reconnects and
            // resets the grid columns on the server before trying again.
            for (int j = 1; j <= 2; j++)
            {
                try
                {
                    ShowProgress();

                    // The list's old rows are removed before each attempt, so rows from an earlier
                    // scan of the list do not stay mixed with the new results.
                    RemoveListFromGrid(list.ListID);

                    IAsyncResult result = m_omniScanAPI.Server.BeginScan(sScript, runOnServer, AsyncScanCompleted, null);
                    if (m_connected == false)
                        m_connected = true;

                    return result;
                }
                catch (Exception ex)
                {
                    modOTError.Log("BeginScanList failed (trial={0}): {1}", j, ex.Message);

                    if (j >= 2)
                    {
                        ExitWaitState();
                        // Communication exceptions go only to the plain log line above. Any other
                        // exception is also reported through LogError.
                        if ((LanraFen.LanraFenAPI.IsCommunicationException(ex) == false))
                        {
                            modOTError.LogError(ex, -1, ex.Message, ex.StackTrace, true);
                        }
                        return null;
                    }

                    ConnectLanraFen(m_reconnecting, true);
                    SetGridColumnsToServer(0, false, true);
                }
            }

            return null;
        }
        /// <summary>
        /// Same two-attempt pattern as BeginScanList, for unsubscribing from a list. It returns
        /// null on manual reconnect or after a second failure.
        /// </summary>
        private IAsyncResult BeginUnsubscribeFromList(long listId)
        {
            if (m_manualReconnect == true)
                return null;

            EnterWaitState();

            for (int j = 1; j <= 2; j++)
            {
                try
                {
                    IAsyncResult result = m_omniScanAPI.Server.BeginUnsubscribeFromScan(listId, AsyncUnsubscribeFromScanCompleted, null);

                    if (m_connected == false)
                        m_connected = true;

                    return result;
                }
                catch (Exception ex)
                {
                    modOTError.Log("BeginUnsubscribeFromList failed (trial={0}): {1}", j, ex.Message);

                    if (j >= 2)
                    {
                        ExitWaitState();
                        if ((LanraFen.LanraFenAPI.IsCommunicationException(ex) == false))
                        {
                            modOTError.LogError(ex, -1, ex.Message, ex.StackTrace, true);
                        }
                        return null;
                    }
                    ConnectLanraFen(m_reconnecting, true);
                    SetGridColumnsToServer(0, false, true);
                }
            }

            return null;
        }
        /// <summary>
        /// Same two-attempt pattern, sending a column set for listId. refresh is passed through to
        /// the server unchanged.
        /// </summary>
        private IAsyncResult BeginSetDataColumns(long listId, string columns, bool refresh)
        {
            if (m_manualReconnect == true)
                return null;

            EnterWaitState();

            for (int j = 1; j <= 2; j++)
            {
                try
                {
                    IAsyncResult result = m_omniScanAPI.Server.BeginSetDataColumns(listId, columns, refresh, AsyncSetDataColumnsCompleted, null);

                    if (m_connected == false)
                        m_connected = true;

                    return result;
                }
                catch (Exception ex)
                {
                    modOTError.Log("BeginSetDataColumns failed (trial={0}): {1}", j, ex.Message);

                    if (j >= 2)
                    {
                        ExitWaitState();
                        if ((LanraFen.LanraFenAPI.IsCommunicationException(ex) == false))
                        {
                            modOTError.LogError(ex, -1, ex.Message, ex.StackTrace, true);
                        }
                        return null;
                    }
                    ConnectLanraFen(m_reconnecting, true);
                    SetGridColumnsToServer(0, false, true);
                }
            }

            return null;
        }
        /// <summary>
        /// Same two-attempt pattern. listId is not sent to the server, and a failed first attempt
        /// reconnects without resetting the grid columns.
        /// </summary>
        private IAsyncResult BeginUpdateDataFields(long listId, string symbols, short[] fields)
        {
            if (m_manualReconnect == true)
                return null;

            EnterWaitState();
            for (int j = 1; j <= 2; j++)
            {
                try
                {
                    IAsyncResult result = m_omniScanAPI.Server.BeginUpdateDataFields(symbols, fields, AsyncUpdateDataFieldsCompleted, null);

                    if (m_connected == false)
                        m_connected = true;

                    return result;
                }
                catch (Exception ex)
                {
                    modOTError.Log("BeginUpdateDataFields failed (trial={0}): {1}", j, ex.Message);

                    if (j >= 2)
                    {
                        ExitWaitState();
                        if ((LanraFen.LanraFenAPI.IsCommunicationException(ex) == false))
                        {
                            modOTError.LogError(ex, -1, ex.Message, ex.StackTrace, true);
                        }
                        return null;
                    }
                    ConnectLanraFen(m_reconnecting, true);
                }
            }

            return null;
        }
        #endregion

        #region UI related
        /// <summary>
        /// Waits, up to m_scanTimeout each, for pending scan and unsubscribe commands. Only then
        /// does it clear the selection, drop grid rows and list entries, save the now-empty
        /// selection and shrink the window.
        /// </summary>
        private void btnColapse_Click(object sender, EventArgs e)
        {
            try
            {
                m_scanCommands.WaitComplete(m_scanTimeout);
                m_unsubscribeCommands.WaitComplete(m_scanTimeout);

                m_selectedLists.Clear();
                
                CleanupScans(false);
                SaveSelectedScans();
                CollapseUI();
            }
            catch (Exception ex)
            {
                modOTError.LogError(ex, -1, ex.Message, ex.StackTrace, true);
            }
        }
        /// <summary>
        /// Re-checks the remembered lists in the scan control before showing it again.
        /// </summary>
        private void btnExpand_Click(object sender, EventArgs e)
        {
            CheckListsInOmniScanControl();
            ExpandUI(true);
        }
        /// <summary>
        /// Remembers the user's width separately for the collapsed and expanded states. Resizes
        /// made by CollapseUI while m_resizeProgramatic is set are ignored.
        /// </summary>
        private void ResizeHandler(object sender, EventArgs e)
        {
            if (m_resizeProgramatic)
                return;

            if (m_colapsed == true)
                m_colapsedWidth = this.Size.Width;
            else
                m_expandedWidth = this.Size.Width;
        }
        /// <summary>
        /// Stores the current width as the collapsed width, shows the scans panel and restores
        /// m_expandedWidth. A value of 0 means no expanded width was recorded, so the size is left
        /// alone.
        /// </summary>
        private void ExpandUI(bool selectList)
        {
            m_colapsedWidth = this.Size.Width;
            splitGridScans.Panel2Collapsed = false;
            btnColapse.Visible = true;
            btnExpand.Visible = false;
            m_colapsed = false;

            // Assumes SelectedItem is a ScanListItem whenever the combo has items.
            if (selectList && cmbScanList.Items.Count != 0)
                SelectOmniScanControlList(((ScanListItem)cmbScanList.SelectedItem).ListId);
            if (m_expandedWidth != 0)
                Size = new Size(m_expandedWidth, Size.Height);
        }
        private void CleanupScans(bool excludeSelected)
        {
            CleanupGrid();
            CleanupListsCombo(excludeSelected);
        }
        /// <summary>
        /// Hides the scans panel and shrinks the form to the grid panel. A maximized window is
        /// first restored to Normal at the top-left, with its height reduced by 12.
        /// m_resizeProgramatic is set during this so ResizeHandler does not record the change.
        /// </summary>
        private void CollapseUI()
        {
            int iHeight;
            int iWidth;

            if (WindowState == FormWindowState.Maximized)
            {
                int iY = Height;
                m_resizeProgramatic = true;
                WindowState = FormWindowState.Normal;
                Left = 0;
                Top = 0;
                iHeight = iY - 12;
                m_resizeProgramatic = false;
            }
            else
                iHeight = Size.Height;

            // The expanded width is saved before shrinking, so ExpandUI can restore it.
            m_expandedWidth = this.Size.Width;
            // The new width is the grid panel's width plus 34. For example, a 400 px grid panel
            // gives a 434 px form.
            iWidth = splitGridScans.Panel1.Width + 34;
            splitGridScans.Panel2Collapsed = true;
            btnColapse.Visible = false;
            btnExpand.Visible = true;
            cmbScanList.Enabled = true;
            m_colapsed = true;

            this.Size = new Size(iWidth, iHeight);
        }
        private void CheckListsInOmniScanControl()
        {
            foreach (long id in m_checkedLists.Keys)
            {
                ctlLanraFen.CheckList(id.ToString(), true);
            }
        }
        private void SetupGrid()
        {
            tdbSymbols.HeadingStyle.HorizontalAlignment = AlignHorzEnum.Center;
            tdbSymbols.EvenRowStyle.Borders.BorderType = BorderTypeEnum.Flat;
            tdbSymbols.OddRowStyle.Borders.BorderType = BorderTypeEnum.Flat;
            tdbSymbols.RowDivider.Style = LineStyleEnum.Single;
            tdbSymbols.RowDivider.Color = SystemColors.ControlDark;
        }
        /// <summary>
        /// The Scan column is shown only for list 0, the view in which FilterGrid removes the
        /// filter and rows from all lists appear together.
        /// </summary>
        private void UpdateGridColumns(long listId)
        {
            tdbSymbols.Splits[0].DisplayColumns["Scan"].Visible = listId == 0;
        }

        /// <summary>
        /// Filters the shared view to one list, or shows all rows for list 0. The grid is returned
        /// to the top only if it was at the top.
        /// </summary>
        private void FilterGrid(long listId)
        {
            int iFirstRow = tdbSymbols.FirstRow;

            lock (m_gridData)
            {
                if (listId != 0)
                    m_gridView.RowFilter = string.Format("ListId={0}", listId);
                else
                    m_gridView.RowFilter = "";
            }

            if (iFirstRow <= 0)
                tdbSymbols.FirstRow = 0;
        }

        /// <summary>
        /// Appends one row per incoming symbol for listId. Only columns that exist in m_gridData by
        /// name are copied. Dates are rounded to the second here without EST conversion. Each row
        /// starts active and pushes the list's LastScannedSnapshot forward to its newest TradeTime.
        /// </summary>
        private void AddSymbolsToGrid(long listId, DataTable symbols)
        {
            DataRow row;
            int iFirstRow;
            CSymbolList symbolList = modPrilaVikMain.goSymbolListManager.FindListByID(null, listId.ToString());
            if (symbolList == null)
                return;

            iFirstRow = tdbSymbols.FirstRow;

            lock (m_gridData)
            {
                foreach (DataRow newRow in symbols.Rows)
                {
                    row = m_gridData.NewRow();

                    for (int i = 0; i < symbols.Columns.Count; i++)
                    {
                        if (m_gridData.Columns.Contains(symbols.Columns[i].ColumnName))
                        {
                            if (newRow[i].GetType() == typeof(DateTime))
                            {
                                DateTime dtValue = CUtility.RoundDateToSecond((DateTime)newRow[i]);
                                // A date other than today clears the column's NumberFormat for the
                                // whole column, so its full date shows. DateTime.MinValue is
                                // excluded, so empty dates do not trigger this.
                                if (dtValue != DateTime.MinValue && dtValue.Date != DateTime.Now.Date)
                                {
                                    //set display format to local time date instead of month/day/time
                                    tdbSymbols.Columns[symbols.Columns[i].ColumnName].NumberFormat = "";
                                }

                                row[symbols.Columns[i].ColumnName] = dtValue;
                            }
                            else
                                row[symbols.Columns[i].ColumnName] = newRow[i];
                        }
                    }

                    row["ListId"] = listId;
                    row["Scan"] = symbolList.ListName;
                    row["Status"] = "A";
                    m_gridData.Rows.Add(row);

                    // List stats are looked up per row. Each row must carry a TradeTime, or the
                    // cast below throws.
                    ScanListData data = GetListData(listId);
                    if (data != null)
                    {
                        DateTime dtUpdateTime = (DateTime)row["TradeTime"];

                        if (dtUpdateTime > data.LastScannedSnapshot)
                        {
                            data.LastScannedSnapshot = dtUpdateTime;
                        }

                        data.LastScannedLocalTime = DateTime.Now;
                    }
                }
            }

            if (iFirstRow <= 0)
                tdbSymbols.FirstRow = 0;

            UpdateSymbolCount();
        }
        /// <summary>
        /// Updates rows already in the grid for each incoming symbol, across all lists, because the
        /// filter has no ListId. Symbols not in the grid are ignored, not added. A nonzero listId
        /// must name a known list; listId 0 skips that check.
        /// </summary>
        private void RefreshGridSymbols(long listId, DataTable symbols)
        {
            if (listId != 0)
            {
                CSymbolList symbolList = modPrilaVikMain.goSymbolListManager.FindListByID(null, listId.ToString());
                if (symbolList == null)
                    return;
            }

            lock (m_gridData)
            {
                DataRow[] rows;

                foreach (DataRow newRow in symbols.Rows)
                {
                    rows = m_gridData.Select("Symbol='" + modDBUtils.SQLFixup((string)newRow["Symbol"]) + "'");
                    for (int j = 0; j < rows.Length; j++)
                    {
                        for (int i = 0; i < symbols.Columns.Count; i++)
                        {
                            if (m_gridData.Columns.Contains(symbols.Columns[i].ColumnName))
                            {
                                if (newRow[i].GetType() == typeof(DateTime))
                                {
                                    DateTime dtValue = CUtility.RoundDateToSecond(ConvertDateTimeESTToLocal((DateTime)newRow[i]));
                                    if (dtValue != DateTime.MinValue && dtValue.Date != DateTime.Now.Date)
                                    {
                                        //set display format to local time date instead of month/day/time
                                        tdbSymbols.Columns[symbols.Columns[i].ColumnName].NumberFormat = "";
                                    }

                                    rows[j][symbols.Columns[i].ColumnName] = dtValue;
                                }
                                else
                                    rows[j][symbols.Columns[i].ColumnName] = newRow[i];
                            }
                        }

                        // Each updated row is committed at once, so the table holds no pending
                        // edits from this refresh.
                        rows[j].AcceptChanges();
                        ScanListData data = GetListData(listId);
                        if (data != null)
                        {
                            DateTime dtUpdateTime = (DateTime)rows[j]["TradeTime"];

                            if (dtUpdateTime > data.LastScannedSnapshot)
                            {
                                data.LastScannedSnapshot = dtUpdateTime;
                            }

                            data.LastScannedLocalTime = DateTime.Now;
                        }
                    }
                }
            }

            tdbSymbols.Refresh();
        }
        /// <summary>
        /// Deletes rows whose list is no longer in m_checkedLists. For example, keys 12 and 40
        /// build the filter "ListId Not In (12,40)". With no checked lists, the whole table is
        /// cleared.
        /// </summary>
        private void CleanupGrid()
        {
            DataRow[] rows;
            string filter = string.Empty;
            string listIds = string.Empty;

            //remove all symbols if list is empty
            if (m_checkedLists.Count == 0)
            {
                lock (m_gridData)
                {
                    m_gridData.Clear();
                }
                return;
            }

            //create list filter string
            foreach (long listId in m_checkedLists.Keys)
            {
                listIds += listId.ToString() + ",";
            }
            // Drops the trailing comma. The string cannot be empty here, because the empty case
            // returned above.
            listIds = listIds.Remove(listIds.Length - 1);

            //remove rows from lists that are not checked anymore
            lock (m_gridData)
            {
                rows = m_gridData.Select(string.Format("ListId Not In ({0})", listIds));

                foreach (DataRow row in rows)
                {
                    m_gridData.Rows.Remove(row);
                }
            }

            tdbSymbols.Refresh();
        }
        /// <summary>
        /// Picks a row background in priority order: halted true gives PaleVioletRed, status "D"
        /// gives LightGray, and an entry within the last 60 seconds gives LightBlue. Only when none
        /// applies is the %Change gradient used. isHalted serves as the flag that a color was
        /// already chosen.
        /// </summary>
        private void tdbSymbols_FetchRowStyle(object sender, FetchRowStyleEventArgs e)
        {
            Color foreColor;
            Color backColor;
            bool isHalted = false;
            object o;

            if (tdbSymbols.RowCount == 0)
                return;

            o = tdbSymbols.Columns["Symbol"].CellValue(e.Row);
            if (o == null || o == DBNull.Value)
                return;

            o = tdbSymbols.Columns["Halted"].CellValue(e.Row);
            if (o != null && o != DBNull.Value && (bool)o == true)
            {
                e.CellStyle.BackColor = Color.PaleVioletRed;
                isHalted = true;
            }

            if (isHalted == false)
            {
                o = tdbSymbols.Columns["Status"].CellValue(e.Row);
                if (o != null && o != DBNull.Value && (string)o == "D")
                {
                    e.CellStyle.BackColor = Color.LightGray;
                    isHalted = true;
                }

                if (isHalted == false)
                {
                    DateTime enteredAtET;
                    DateTime exitedAtET;

                    // ListId is stored as long and narrowed to int for this lookup.
                    GetMostRecentListsStats((int)(long)tdbSymbols.Columns["ListId"].CellValue(e.Row), out enteredAtET, out exitedAtET);
                    if (enteredAtET != DateTime.MinValue)
                    {
                        DateTime dtEnteredAt = (DateTime)tdbSymbols.Columns["EnteredAt"].CellValue(e.Row);

                        // The entry's age is taken from the local clock. For example, EnteredAt
                        // 10:00:00 with now at 10:00:45 gives 45 seconds and LightBlue; at
                        // 10:01:01 the age is 61 and the row falls through.
                        if (TimeSpan.FromTicks(DateTime.Now.Ticks - dtEnteredAt.Ticks).TotalSeconds <= 60)
                        {
                            e.CellStyle.BackColor = Color.LightBlue;
                            isHalted = true;
                        }
                    }
                }
            }

            // The out arguments are named crosswise here, so BackColor receives the gradient's
            // background and ForeColor its text color.
            if (isHalted == false && GetGradientCellColor(e.Row, out foreColor, out backColor) == true)
            {
                e.CellStyle.BackColor = foreColor;
                e.CellStyle.ForeColor = backColor;
            }
        }
        /// <summary>
        /// Colors numeric cells by sign. When gradient rows are on, only exited ("D") rows get this
        /// coloring, so it does not clash with the gradient text color.
        /// </summary>
        private void tdbSymbols_FetchCellStyle(object sender, FetchCellStyleEventArgs e)
        {
            Color color;
            object o;
            bool isHalted;

            o = tdbSymbols.Columns["Status"].CellValue(e.Row);
            isHalted = o != null && o != DBNull.Value && (string)o == "D";

            if ((UserSettings.DisplaySettings.UseGradientColorForGridRows == true) && (isHalted == false))
                return;

            if (GetNumericCellColor(e.Row, e.Col, e.Column, out color) == true)
            {
                e.CellStyle.ForeColor = color;
            }
        }
        /// <summary>
        /// Draws only the Halted column. It paints a background that follows the row rules
        /// (selection, exited, recent entry, gradient), then a red dot when the cell text is
        /// "True". The default drawing is suppressed either way.
        /// </summary>
        private void tdbSymbols_OwnerDrawCell(object sender, OwnerDrawCellEventArgs e)
        {
            if (string.Compare(e.Column.DataColumn.DataField, "Halted", true) != 0)
                return;

            // The selected row takes the selection background, so the dot stays visible on it.
            if (tdbSymbols.Row == e.Row)
                using (Brush brush = new SolidBrush(tdbSymbols.SelectedStyle.BackColor))
                    e.Graphics.FillRectangle(brush, e.CellRect);
            else
            {
                object o = tdbSymbols.Columns["Status"].CellValue(e.Row);
                bool isHalted = o != null && o != DBNull.Value && (string)o == "D";
                Color backColor = Color.Black;
                if (isHalted == true)
                {
                    backColor = Color.LightGray;
                }
                else
                {
                    Color foreColor;
                    DateTime enteredAtET;
                    DateTime exitedAtET;

                    GetMostRecentListsStats((int)(long)tdbSymbols.Columns["ListId"].CellValue(e.Row), out enteredAtET, out exitedAtET);
                    if (enteredAtET != DateTime.MinValue)
                    {
                        DateTime dtEnteredAt = (DateTime)tdbSymbols.Columns["EnteredAt"].CellValue(e.Row);

                        if (TimeSpan.FromTicks(DateTime.Now.Ticks - dtEnteredAt.Ticks).TotalSeconds <= 60)
                            backColor = Color.LightBlue;
                        else if (GetGradientCellColor(e.Row, out backColor, out foreColor) == false)
                            backColor = Color.Black;
                    }
                    else if (GetGradientCellColor(e.Row, out backColor, out foreColor) == false)
                        backColor = Color.Black;
                }

                // Black serves as the "no fill" value, so the cell is painted only when a real
                // color was chosen.
                if (backColor != Color.Black)
                    using (Brush brush = new SolidBrush(backColor))
                        e.Graphics.FillRectangle(brush, e.CellRect);

            }

            e.Handled = true;

            bool val = e.Text == "True";
            if (!val)
                return;

            // The dot is the cell height minus 6, centered horizontally, with a 3 px top margin. A
            // 60×20 cell at X=100 gives size 14 and x=100+(60-14)/2=123.
            var size = e.CellRect.Height - 6;
            var x = e.CellRect.X + (e.CellRect.Width - size) / 2;
            var rect = new Rectangle(x, e.CellRect.Y + 3, size, size);
            e.Graphics.FillEllipse(Brushes.Red, rect);
            e.Graphics.DrawEllipse(Pens.Black, rect);

            e.Handled = true;
        }
        /// <summary>
        /// Returns red for a negative double, float, decimal, int or long, and a default color
        /// otherwise. The default is white on the selected row, green for columns whose name
        /// contains "%" or "Change", and black elsewhere. Any other value type returns false with
        /// white.
        /// </summary>
        private bool GetNumericCellColor(int row, int col, C1DisplayColumn column, out Color foreColor)
        {
            Color defaultNumericColor;

            if (row == tdbSymbols.Row)
                defaultNumericColor = Color.White;
            else if (column.Name.Contains("%") || column.Name.Contains("Change"))
                defaultNumericColor = Color.Green;
            else
                defaultNumericColor = Color.Black;

            object cellVal = tdbSymbols.Columns[col].CellValue(row);

            if (cellVal.GetType() == typeof(double))
                foreColor = (double)tdbSymbols.Columns[col].CellValue(row) < 0d ? Color.Red : defaultNumericColor;
            else if (cellVal.GetType() == typeof(float))
                foreColor = (float)tdbSymbols.Columns[col].CellValue(row) < 0f ? Color.Red : defaultNumericColor;
            else if (cellVal.GetType() == typeof(decimal))
                foreColor = (decimal)tdbSymbols.Columns[col].CellValue(row) < 0m ? Color.Red : defaultNumericColor;
            else if (cellVal.GetType() == typeof(int))
                foreColor = (int)tdbSymbols.Columns[col].CellValue(row) < 0 ? Color.Red : defaultNumericColor;
            else if (cellVal.GetType() == typeof(long))
                foreColor = (long)tdbSymbols.Columns[col].CellValue(row) < 0 ? Color.Red : defaultNumericColor;
            else
            {
                foreColor = Color.White;
                return false;
            }

            return true;
        }
        /// <summary>
        /// Gives the split's default colors and false unless gradient rows are enabled, a %Change
        /// column exists and holds a double. The value is clamped to ±10 and mapped to a color. A
        /// white result (zero change) also returns false.
        /// </summary>
        private bool GetGradientCellColor(int row, out Color backColor, out Color foreColor)
        {
            backColor = tdbSymbols.Splits[0].Style.BackColor;
            foreColor = tdbSymbols.Splits[0].Style.ForeColor;

            if (UserSettings.DisplaySettings.UseGradientColorForGridRows == false || GridColumnExists("%Change") == false)
                return false;

            object cellVal = tdbSymbols.Columns["%Change"].CellValue(row);

            if (cellVal.GetType() != typeof(double))
                return false;

            double pctChange = (double)tdbSymbols.Columns["%Change"].CellValue(row);
            Color color = GetGradientColor(pctChange, -10, 10);
            if (color == Color.White)
            {
                return false;
            }
            else
                backColor = color;

            // Black text is used on light shades and white on dark ones. Traced through
            // GetGradientColor: -5 gives R 243 (black text), -10 gives R 230 (white text), +5
            // gives G 205 (black text), and +8 gives G 175 (white text).
            if (pctChange < 0d && backColor.R > 240 || pctChange > 0d && backColor.G > 185)
                foreColor = Color.Black;
            else
                foreColor = Color.White;

            return true;
        }
        /// <summary>
        /// Maps value to a shade that deepens with magnitude. It expects minValue &lt; 0 &lt;
        /// maxValue. Zero, or equal bounds, gives White, which callers treat as "no color".
        /// </summary>
        private Color GetGradientColor(double value, double minValue, double maxValue)
        {
            if (value == 0 || minValue == maxValue)
                return Color.White;

            if (value < minValue)
                value = minValue;

            if (value > maxValue)
                value = maxValue;

            // Positive values scale against maxValue and negative ones against minValue, so both
            // sides run 0..240. With min -10 and max 10, value 10 gives (0,155,0) and value -10
            // gives (230,0,0).
            int percentageNorm = (int)(240d * value / maxValue);
            int percentageMin = (int)(240d * value / minValue);

            if (value > 0)
                return Color.FromArgb(240 - percentageNorm, 255 - (int)(percentageNorm * 0.4166666666666667d), 240 - percentageNorm);
            else
                return Color.FromArgb(255 - (int)(percentageMin * 0.10416666666666667), 240 - percentageMin, 240 - percentageMin);
        }
        /// <summary>
        /// Space, PageDown (Keys.Next) and PageUp (Keys.Prior) get IsInputKey false. The same three
        /// keys are moved on in KeyDown and swallowed in KeyUp.
        /// </summary>
        private void tdbSymbols_PreviewKeyDown(object sender, PreviewKeyDownEventArgs e)
        {
            bool space = e.KeyCode == Keys.Space || e.KeyCode == Keys.Next || e.KeyCode == Keys.Prior;

            if (space)
            {
                e.IsInputKey = false;
            }
        }
        private void tdbSymbols_KeyDown(object sender, KeyEventArgs e)
        {
            // Does nothing without a valid current row, which also covers an empty grid.
            if (tdbSymbols.Row < 0 || tdbSymbols.Row >= tdbSymbols.RowCount)
                return;

            int curRow = tdbSymbols.Row;
            int nextRow = curRow;

            switch (e.KeyCode)
            {
                // Next and Prior move one row and reuse Space's handling. At either end of the
                // grid the key does nothing. For Space itself nextRow stays on the current row.
                case Keys.Next:
                    nextRow = curRow + 1;
                    if (nextRow >= tdbSymbols.RowCount)
                        return;
                    goto case Keys.Space;
                case Keys.Prior:
                    nextRow = curRow - 1;
                    if (nextRow < 0)
                        return;
                    goto case Keys.Space;
                case Keys.Space:
                    tdbSymbols.Row = nextRow;
                    e.Handled = true;
                    e.SuppressKeyPress = true;
                    // The chart request is posted with BeginInvoke, so it runs after this key
                    // event finishes. It passes the preview checkbox state.
                    this.BeginInvoke(m_delChartSymbol, new object[] { chkChartPreview.Checked });
                    break;
            }
        }
        /// <summary>
        /// Swallows the release of the three navigation keys that KeyDown handles, so the grid does
        /// not act on them a second time.
        /// </summary>
        private void tdbSymbols_KeyUp(object sender, KeyEventArgs e)
        {
            e.Handled = e.KeyCode == Keys.Space || e.KeyCode == Keys.Next || e.KeyCode == Keys.Prior;
            e.SuppressKeyPress = e.Handled;
        }
        private void tdbSymbols_MouseUp(object sender, MouseEventArgs e)
        {
            // A click charts the symbol only while chart preview is on, always passing true.
            if (chkChartPreview.Checked)
                this.BeginInvoke(m_delChartSymbol, new object[] { true });
        }
        /// <summary>
        /// After a sort the grid scrolls to the top when it has rows. The charts preview page is
        /// then reset with -1.
        /// </summary>
        private void tdbSymbols_AfterSort(object sender, FilterEventArgs e)
        {
            if (tdbSymbols.RowCount > 0)
                tdbSymbols.FirstRow = 0;

            SetChartsPreviewPage(-1, false);
        }
        private void tdbSymbols_DoubleClick(object sender, EventArgs e)
        {
            // A double-click always requests a chart, passing false.
            this.BeginInvoke(m_delChartSymbol, new object[] { false });
        }
        private void BuildMostRecentEntries()
        {
            object val;

            // Reads each displayed row's last-column cell into val in turn.
            for (int row = 0; row < tdbSymbols.RowCount; row++)
                val = tdbSymbols.Columns[tdbSymbols.Columns.Count - 1].CellValue(row);
        }
        #endregion
    }
}
