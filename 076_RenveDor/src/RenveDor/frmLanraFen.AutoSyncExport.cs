/*
 * Exports the checked symbol lists to a folder tree of comma-separated .txt files and writes a
 * combined summary file. ExportAllLists first deletes folders and files that no checked list needs
 * any more, then rewrites only lists whose data is newer than the file, taking rows from
 * m_gridView under the m_gridData lock. The other members set the window title and controls for
 * real-time or EOD entitlement, and download history either through the shared TelvoDexager or
 * through m_omniScanAPI, whose bars are copied into HistoricalData. The choice of route comes from
 * the user's feed setting, and quick scan startup initializes five scan condition controls.
 */
namespace RenveDor
{
    using NDS;
    using EldeLin;
    using RaltaTra;
    using OSUtility;
    using System;
    using System.Collections.Generic;
    using System.Collections.Specialized;
    using System.Data;
    using System.IO;
    using System.Windows.Forms;
    using LanraFen;
    using LanraFen.Data;
    using static RaltaTra.modPrilaVikMain;

    public partial class frmLanraFen : Form, IOTProcessStatus, IMessageFilter
    {
        #region Autosync

        /// <summary>
        /// Exports any checked lists in OmnitraderPro as .txt files to the specified export directory format for Amibroker
        /// </summary>
        private void ExportAllLists(string exportPath, bool force)
        {
            // The first two collections record what is already on disk. The spare ones record the
            // folder names and "Name#Id" file names the current checked lists need; anything on
            // disk missing from them is deleted further down.
            StringCollection allFolders = new StringCollection();
            StringCollection allFolderFiles = new StringCollection();
            StringCollection spareFolders = new StringCollection();
            StringCollection spareFolderFiles = new StringCollection();
            StringCollection listIds = new StringCollection();

            // Creating the root first lets Directory.GetDirectories below work on a first export.
            if (!Directory.Exists(exportPath))
                Directory.CreateDirectory(exportPath);

            // grab exiting folder structure
            string[] existingFolders = Directory.GetDirectories(exportPath);
            foreach (string folder in existingFolders)
            {
                // Only leaf folder names are kept. File names from every folder are pooled into
                // one set, without extension, so each name is later checked in every folder that
                // is kept.
                allFolders.Add(Path.GetFileName(folder));

                foreach (string file in Directory.GetFiles(folder))
                {
                    if (!allFolderFiles.Contains(Path.GetFileNameWithoutExtension(file)))
                        allFolderFiles.Add(Path.GetFileNameWithoutExtension(file));
                }
            }

            // set paths and name for all spare folders    
            spareFolders.Add("Summary Lists");
            // The summary folder and file name are registered before the checked lists, so the
            // pruning pass never deletes them. The same id goes into listIds, but it is used only
            // when FindListByID finds a list for it.
            spareFolderFiles.Add("All Analyzed Symbols" + "#" + modDBUtils.NumericToUS(999999999));
            listIds.Add(modDBUtils.NumericToUS(999999999));

            // Enumeration of m_checkedLists runs under its lock, so other code that locks the same
            // dictionary cannot change it mid-loop.
            lock (m_checkedLists)
            {
                foreach (long id in m_checkedLists.Keys)
                {
                    // Keys are long ids converted to strings for the lookup. Ids that resolve to
                    // no list are skipped.
                    CSymbolList tpList = goSymbolListManager.FindListByID(null, id.ToString());
                    if (tpList != null)
                    {
                        if (!spareFolderFiles.Contains(tpList.ListName))
                        {
                            // Negative numeric ids are shifted down by 100000 in the file name.
                            // For example, ListID "-5" gives "Name#-100005". Positive or
                            // non-numeric ids are used unchanged.
                            if (int.TryParse(tpList.ListID, out int id2) && id2 < 0)
                                spareFolderFiles.Add($"{tpList.ListName}#{(id2 - 100000)}");
                            else
                                spareFolderFiles.Add(tpList.ListName + "#" + tpList.ListID);
                        }

                        // Duplicate ids are skipped, so each list is exported once in the second
                        // pass.
                        if (!listIds.Contains(tpList.ListID))
                            listIds.Add(tpList.ListID);

                        // A list whose folder cannot be found still gets a file name entry, but no
                        // folder is kept for it.
                        CSymbolListFolder tpFolder = goSymbolListManager.FindFolderByID(null, tpList.FolderID);
                        if (tpFolder != null)
                        {
                            string folderName = tpFolder.FolderName;

                            if (!spareFolders.Contains(folderName))
                                spareFolders.Add(folderName);
                        }
                    }
                }
            }

            // remove all of the extra folders
            foreach (string folder in allFolders)
            {
                // A folder on disk that no checked list uses is deleted recursively, with all of
                // its files.
                if (!spareFolders.Contains(folder))
                {
                    // delete the entire folder
                    if (Directory.Exists(exportPath + folder))
                        Directory.Delete(exportPath + folder, true);
                }
                else  // check for spare files in current folders
                {
                    // Inside a kept folder, every pooled name missing from spareFolderFiles is
                    // deleted, but only as a .txt file. Files with other extensions are left
                    // alone.
                    foreach (string file in allFolderFiles)
                    {
                        if (!spareFolderFiles.Contains(file))
                        {
                            // delete file
                            if (File.Exists(exportPath + folder + "\\" + file + ".txt"))
                                File.Delete(exportPath + folder + "\\" + file + ".txt");
                        }
                    }
                }
            }

            // create needed folders
            foreach (string folder in spareFolders)
            {
                // All needed folders exist before any list file is written.
                if (!Directory.Exists(exportPath + folder))
                    Directory.CreateDirectory(exportPath + folder);
            }

            // update all lists and summary lists
            lock (m_gridData)
            {
                // all analyzed symbols
                Dictionary<string, SymbolExportInfo> summarylist = new Dictionary<string, SymbolExportInfo>(StringComparer.CurrentCultureIgnoreCase);
                // summarylist ignores case. Because a symbol is added only when absent, the first
                // list that contains it supplies its dates, name and halted flag.
                HashSet<string> uniqueSymbols = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
                // lastupdate ends as the newest LastUpdated among the lists processed and is
                // stamped onto the summary file. It stays at MinValue only if no list fed the
                // summary, in which case no summary is written.
                DateTime lastupdate = DateTime.MinValue;

                // process user lists
                foreach (string listid in listIds)
                {
                    CSymbolList tpList = goSymbolListManager.FindListByID(null, listid);
                    if (tpList != null)
                    {
                        CSymbolListFolder tpFolder = goSymbolListManager.FindFolderByID(null, tpList.FolderID);
                        if (tpFolder != null)
                        {
                            string strListid;

                            // This uses the same negative-id shift as the pruning pass, so the
                            // path matches the name that pass kept.
                            if (int.TryParse(tpList.ListID, out int id) && id < 0)
                                strListid = (id - 100000).ToString();
                            else
                                strListid = tpList.ListID;

                            // An example of the result is exportPath\Folder\List#42.txt.
                            string path = exportPath + "\\" + tpFolder.FolderName + "\\" + tpList.ListName + "#" + strListid + ".txt";

                            // target file is not analyzed, so remove it
                            if (!tpList.IsAnalyzed)
                            {
                                // A list that is not analyzed loses its exported file, so stale
                                // symbols do not remain on disk.
                                if (File.Exists(path))
                                    File.Delete(path);
                            }
                            else
                            {
                                // ensure directory exists
                                if (!Directory.Exists(tpFolder.FolderName))
                                    Directory.CreateDirectory(exportPath + "\\" + tpFolder.FolderName);

                                // find list data in memory
                                ScanListData scanListData = GetListData(long.Parse(tpList.ListID));
                                // If no scan data is held in memory for the list, its file is
                                // deleted and the loop moves to the next list.
                                if (scanListData == null)
                                {
                                    if (File.Exists(path))
                                        File.Delete(path);
                                    continue;
                                }

                                // search view for list rows
                                DataRow[] rows = m_gridView.Table.Select("ListId=" + listid, "EnteredAt DESC");

                                // compare list timestamps
                                if (File.Exists(path) && File.GetLastWriteTime(path) == scanListData.LastUpdated && !force)
                                {
                                    // load symbols only into overall list from memory
                                    foreach (DataRow row in rows)
                                    {
                                        // The file is current and is not rewritten. Its rows are
                                        // still added to the summary, so the summary covers every
                                        // analyzed list, not only the rewritten ones.
                                        string symbol = (string)row["Symbol"];
                                        // Commas are stripped because the output is
                                        // comma-separated. For example, "Acme, Inc." becomes "Acme
                                        // Inc.".
                                        string name = ((string)row["Name"]).Replace(",", ""); // remove commas from name just in case
                                        if (!summarylist.ContainsKey(symbol))
                                        {
                                            // A null ExitedAt or EnteredAt is written as 1 Jan
                                            // 1900.
                                            DateTime exitedAt = row["ExitedAt"] != DBNull.Value ? (DateTime)row["ExitedAt"] : new DateTime(1900, 1, 1);
                                            DateTime enteredAt = row["EnteredAt"] != DBNull.Value ? (DateTime)row["EnteredAt"] : new DateTime(1900, 1, 1);
                                            summarylist.Add(symbol, new SymbolExportInfo(symbol, name, enteredAt, exitedAt, (bool)row["Halted"]));
                                        }
                                    }

                                    // update last update timestamp
                                    if (scanListData.LastUpdated > lastupdate)
                                        lastupdate = scanListData.LastUpdated;
                                }
                                else
                                {
                                    // resave file if outdated timestamp or forcing resave
                                    using (StreamWriter w = new StreamWriter(path, false))
                                    {
                                        uniqueSymbols.Clear();

                                        // write header
                                        w.WriteLine("Symbol:S,InAt:D,OutAt:D,Halted:B,Name:S");

                                        // add new symbols to list
                                        foreach (DataRow row in rows)
                                        {
                                            // Each row becomes one line matching the header
                                            // columns, with Halted written as 1 or 0 and dates
                                            // passed through DateFormatToUS. Rows arrive newest
                                            // EnteredAt first, from the Select sort.
                                            string symbol = (string)row["Symbol"];
                                            string name = ((string)row["Name"]).Replace(",", ""); // remove commas from name just in case
                                            DateTime exitedAt = row["ExitedAt"] != DBNull.Value ? (DateTime)row["ExitedAt"] : new DateTime(1900, 1, 1);
                                            DateTime enteredAt = row["EnteredAt"] != DBNull.Value ? (DateTime)row["EnteredAt"] : new DateTime(1900, 1, 1);
                                            w.WriteLine(String.Format("{0},{1},{2},{3},{4}", symbol, modDBUtils.DateFormatToUS(enteredAt),
                                                modDBUtils.DateFormatToUS(exitedAt), (bool)row["Halted"] ? "1" : "0", name));

                                            // build summary list
                                            if (!summarylist.ContainsKey(symbol))
                                                summarylist.Add(symbol, new SymbolExportInfo(symbol, name, enteredAt, exitedAt, (bool)row["Halted"]));

                                            // keep track of unique symbols
                                            if (!uniqueSymbols.Contains(symbol))
                                                uniqueSymbols.Add(symbol);
                                        }
                                    }
                                    // Stamping the file with the list's LastUpdated is what lets
                                    // the equality check skip this list on the next run unless
                                    // force is set. The stamp is applied after the using block,
                                    // once the writer has closed the file.
                                    File.SetLastWriteTime(path, scanListData.LastUpdated);

                                    // update last update timestamp
                                    if (scanListData.LastUpdated > lastupdate)
                                        lastupdate = scanListData.LastUpdated;

                                    // for throttling if autolistsync is on
                                    m_lastTimeListsExported = DateTime.Now;
                                }
                            }
                        }
                    }
                }

                // save summary files
                if (summarylist.Count > 0)
                {
                    // ensure directory exists
                    string strFolderName = exportPath + "\\" + "Summary Lists";
                    // The folder is checked again here before the summary file is written into it.
                    if (!Directory.Exists(strFolderName))
                        Directory.CreateDirectory(strFolderName);

                    // The file name matches the entry registered at the start, so pruning keeps it
                    // between runs.
                    string path = strFolderName + "\\" + "All Analyzed Symbols" + "#" + modDBUtils.NumericToUS(999999999) + ".txt";

                    using (StreamWriter w = new StreamWriter(path, false))
                    {
                        // if there is data, write header
                        w.WriteLine("Symbol:S,InAt:D,OutAt:D,Halted:B,Name:S");

                        // add new symbols to list
                        foreach (var kvp in summarylist.Values)
                            w.WriteLine(String.Format("{0},{1},{2},{3},{4}", kvp.Symbol, modDBUtils.DateFormatToUS(kvp.InAt), modDBUtils.DateFormatToUS(kvp.OutAt), kvp.Halted ? "1" : "0", kvp.Name));
                    }
                    // The summary carries the newest timestamp of the lists it was built from.
                    File.SetLastWriteTime(path, lastupdate);
                }
            }
        }
        #region ToolStrip

        private void tbAutoSyncLists_CheckedChanged(object sender, EventArgs e)
        {
            // Image 0 shows the checked (auto sync on) state and image 1 the unchecked state.
            tbAutoSyncLists.Image = tbAutoSyncLists.Checked ? imgListToolbar.Images[0] : imgListToolbar.Images[1];
        }
        #endregion


        #endregion
        #region Real-Time

        #region ctlScanConditionUI

        // update user interface for EOD or RT mode
        private void SetUserInterfaceRT_EOD()
        {
            // With real-time entitlement only the title changes. Otherwise the form is limited to
            // end-of-day data.
            if (m_omniScanAPI.IsEntitledForCysaTroRealTime)
            {
                Text = "CysaTro";
            }
            else
            {
                Text = "CysaTro EOD";

                // incoming data is EOD only for both data live and charting
                ctlChartPreview.InitializeTimeframes(true);
                // The scan control is restricted to a single daily timeframe with compression 1.
                ctlLanraFen.Timeframes = new List<CPeriod>() { new CPeriod(enuPeriodicity.enuPeriodDaily, 1) };

                // hide the Summary grid section
                panChartGridRowsCols.Visible = false;

                // show the preview tf close condition as disabled
                cmbScanTimeframe.Enabled = false;
                // The timeframe selector and its label are disabled together, so the preview
                // timeframe cannot be changed in EOD mode.
                lblShowScansFor.Enabled = false;
            }
        }
        #endregion


        #region get history data wrapper

        /// <summary>
        /// Wrapper function for downloading historical data from OmniTrader's server using CysaTro preferences
        /// </summary>
        /// <param name="info"></param>
        /// <param name="force">To force updating the db</param>
        /// <param name="data"></param>
        /// <returns></returns>
        public bool DownloadHistory(DataRequestInfo info, bool force, out HistoricalData data)
        {
            // data is assigned at once because an out parameter must be set on every return path,
            // including the catch block.
            data = new HistoricalData();

            #region requests #1
            try
            {
                // The user's feed setting picks the route. One route delegates to TelvoDexager,
                // and the other fetches bars from m_omniScanAPI and builds HistoricalData here.
                if (!UseCysaTroForCharting())
                {
                    // Downloads through the shared TelvoDexager are serialized across callers.
                    lock (TelvoDexager.Instance)
                    {
                        // A failed TelvoDexager download is passed back as false, with whatever
                        // data it set.
                        if (!TelvoDexager.Instance.DownloadHistory(info, force, out data))
                            return false;
                    }
                }
                else
                {
                    bool success;                   // successful download
                    List<NDSOHLCBar> bars = null;   // bars
                    string feedCode;                // tracker
                    string status = string.Empty;   // error status message

                    // first try NDS server
                    lock (m_omniScanAPI)
                    {
                        // Calls into m_omniScanAPI run under its lock, one at a time. bars and
                        // status are filled through ref, and on failure the method returns false
                        // without reading them.
                        success = m_omniScanAPI.GetHistory(info.Symbol, (int)info.Timeframe.Periodicity,
                            (int)info.Timeframe.Compression, info.NumRecs, info.StartDate, info.EndDate, true, ref bars, ref status);
                    }
                    if (!success)
                        return false;

                    // copy data from NDSOHLCBars into HistoricalData structure
                    data = new HistoricalData();
                    // These are parallel arrays sized to the bar count, so index i in every array
                    // refers to the same bar.
                    data.ArrDateTime = new DateTime[bars.Count];
                    data.ArrOpen = new float[bars.Count];
                    data.ArrHigh = new float[bars.Count];
                    data.ArrLow = new float[bars.Count];
                    data.ArrClose = new float[bars.Count];
                    data.ArrVolume = new float[bars.Count];
                    data.ArrOpenInt = new float[bars.Count];
                    for (int i = 0; i < bars.Count; i++)
                    {
                        // Bar times are converted from EST to local time. Prices, volume and open
                        // interest are copied unchanged.
                        data.ArrDateTime[i] = ConvertDateTimeESTToLocal(bars[i].Date);
                        data.ArrOpen[i] = bars[i].Open;
                        data.ArrHigh[i] = bars[i].High;
                        data.ArrLow[i] = bars[i].Low;
                        data.ArrClose[i] = bars[i].Close;
                        data.ArrVolume[i] = bars[i].Volume;
                        data.ArrOpenInt[i] = bars[i].OpenInterest;
                    }
                    data.NumRecs = bars.Count;
                    // The feed code depends on whether pre- and post-market data was requested. It
                    // is passed with "US" and the timeframe to GetTP, and the result goes to
                    // data.Process.
                    feedCode = info.UsePrePostMarketData ? "NASDAQ_ALL" : "NASDAQ";

                    data.Symbol = info.Symbol;
                    data.Timeframe = info.Timeframe;
                    data.Process(TelvoDexager.Instance.GetTP("US", feedCode, info.Timeframe.Periodicity, info.Timeframe.Compression));
                }
            }
            catch (Exception ex)
            {
                // Any exception is reported through ProcessMajor with the symbol as a prefix, for
                // example "MSFT: message", and the download counts as failed.
                ProcessMajor = $"{info.Symbol}: {ex.Message}";
                return false;
            }
            #endregion
            return true;
        }
        #endregion
        #endregion
        #region Helper Functions
        /// <summary>
        /// Specifies if chart displays data sraped from CysaTro. 
        /// If false the chart displays data scraped from OT
        /// </summary>
        /// <returns></returns>
        public bool UseCysaTroForCharting()
        {
            // The choice is read from UserSettings on each call, so a changed setting applies to
            // the next download.
            return UserSettings.IsCysaTroFeedSelected();
        }
        #endregion

        #region Initialize Quick Scan

        /// <summary>
        /// The five scan condition controls are initialized in order, one call each.
        /// </summary>
        private void InitializeQuickScan()
        {
            ctlScanCondition1.Initialize();
            ctlScanCondition2.Initialize();
            ctlScanCondition3.Initialize();
            ctlScanCondition4.Initialize();
            ctlScanCondition5.Initialize();
        }

        #endregion
    }
}
