/*
 * Holds one shared connection to a market-data provider and caches the bar history downloaded
 * through it. Call Initialize first: it creates the trade-period manager that Connect (for
 * OmniData), DefaultTP, GetTP and DownloadHistory use. Connect builds an RTManager, subscribes
 * this object to its events, picks the provider object, logs in and then polls until the
 * connection is up. OnLogon, OnError and OnDisconnect write m_rtStatus, which the polling loop and
 * BadCredentials read. DownloadHistory returns a cached result unless forced; otherwise it opens
 * the symbol, fills a HistoricalData from the provider, processes it against a trade period and
 * stores it under the request key.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;

using LanraFen.Data;

using EldeLin;
using OSExchangeMgr;
using OSUtility;

namespace RenveDor
{
    internal class TelvoDexager : IRTManagerEvents
    {
        /// <summary>
        /// Created eagerly when the class is first used; with a private constructor, Instance is
        /// the only way to reach an object.
        /// </summary>
        private static TelvoDexager m_instance = new TelvoDexager();

        /// <summary>
        /// Keyed by provider name. Connect looks up the login setting here with the dictionary's
        /// default, case-sensitive comparer, while PopulateDataProviders matches names without
        /// regard to case.
        /// </summary>
        private Dictionary<string, DataProviderInfo> m_dataProviders;
        private CTradePeriodMgr m_tpManager;
        private RTManager m_rtTelvoDexager;
        /// <summary>
        /// Last error code reported by the provider callbacks. Connect sets it back to success
        /// before polling, and it keeps its value after a failed connect so that BadCredentials can
        /// be read afterwards.
        /// </summary>
        private enuErrorCode m_rtStatus = enuErrorCode.enuSuccess;
        /// <summary>
        /// History keyed by DataRequestInfo.Key. Every access outside the constructor locks on this
        /// dictionary.
        /// </summary>
        private Dictionary<string,HistoricalData> m_cache;

        // **************************************************************************

        private TelvoDexager()
        {
            // The capacity of 3 is only an initial size; the dictionary grows to hold the five
            // entries added below.
            m_dataProviders = new Dictionary<string, DataProviderInfo>(3);
            m_dataProviders.Add("None", new DataProviderInfo("", "", "None"));
            m_dataProviders.Add("CysaTro", new DataProviderInfo("", "", "CysaTro"));
            // Only this entry names a library file. The others pass a COM ProgId with an empty
            // library, and None and CysaTro have neither.
            m_dataProviders.Add("OmniData", new DataProviderInfo("Dlls/OSOmniDataRT.dll", "RTNanex", "OmniData"));
            m_dataProviders.Add("eSignal", new DataProviderInfo("", "OSDBC.RTDataBroadCorp.1", "eSignal"));
            m_dataProviders.Add("IQFeed", new DataProviderInfo("", "OSIQFeed.RTIQFeed.1", "IQFeed"));

            m_cache = new Dictionary<string, HistoricalData>(100);
        }

        // **************************************************************************

        public static TelvoDexager Instance
        {
            get
            {
                return m_instance;
            }
        }

        // **************************************************************************

        public bool Connected
        {
            get
            {
                if (m_rtTelvoDexager == null)
                {
                    return false;
                }

                // Reports true only when every service is connected, not just some of them.
                return m_rtTelvoDexager.Connected(enuService.enuServiceAll);
            }
        }

        // **************************************************************************

        public bool BadCredentials
        {
            get
            {
                // Only these five codes count as credential problems. A timeout, or any other
                // error code, leaves this false.
                return (m_rtStatus == enuErrorCode.enuErrorWrongUserNamePassword ||
                        m_rtStatus == enuErrorCode.enuErrorNotEntitled ||
                        m_rtStatus == enuErrorCode.enuErrorPasswordExpired ||
                        m_rtStatus == enuErrorCode.enuErrorAccessDenied ||
                        m_rtStatus == enuErrorCode.enuErrorPasswordLockedTooManyLoginFailures);
            }
        }

        /// <summary>
        /// m_tpManager is null until Initialize runs; after that, its defaults are US and NASDAQ.
        /// </summary>
        public INSTradePeriodPC DefaultTP(enuPeriodicity periodicity, short compression)
        {
            return m_tpManager.GetReference(
                "",
                m_tpManager.DefaultCountry,
                m_tpManager.DefaultExchange,
                periodicity, compression,
                enuNSTimeZone.enuTZSystem,
                null);
        }

        public INSTradePeriodPC GetTP(string country, string exchange, enuPeriodicity periodicity, short compression)
        {
            return m_tpManager.GetReference(
                           "",
                           country,
                           exchange,
                           periodicity, compression,
                           enuNSTimeZone.enuTZSystem,
                           null);
        }

        public bool TryGetDataProviderInfo(string name, out DataProviderInfo info)
        {
            return m_dataProviders.TryGetValue(name, out info);
        }

        public void ResetCache()
        {
            lock(m_cache)
            {
                m_cache.Clear();
            }
        }

        // **************************************************************************

        public void Initialize()
        {
            m_tpManager = new CTradePeriodMgr();
            m_tpManager.DefaultCountry = "US";
            m_tpManager.DefaultExchange = "NASDAQ";
            // The exchange database is read from a path relative to the application's startup
            // folder.
            m_tpManager.InitializeADO(Application.StartupPath + @"/Database/ExchangeInfo.otd");
            // Also publishes the manager through a static field so code elsewhere can reach it.
            modUtilityMain.goTradePeriodMgr = m_tpManager;
        }

        // **************************************************************************

        public void Terminate()
        {
            // The trade-period manager is terminated before the data connection is closed.
            if (m_tpManager != null)
            {
                m_tpManager.Terminate();
            }

            if (m_rtTelvoDexager != null)
            {
                Disconnect();
            }
        }

        // **************************************************************************

        public void Connect()
        {
            // The new manager is subscribed to events before the provider is created and logged
            // in, so callbacks raised during Initialize can already set m_rtStatus.
            m_rtTelvoDexager = new RTManager();
            m_rtTelvoDexager.EventsSubscribe(this);
            // OmniData skips the provider table and uses an object built around the trade-period
            // manager, in history-only mode with trade sessions.
            if (UserSettings.IsOmnidataFeedSelected())
            {
                var rtNanex = new OmniDataRT.RTNanexx(m_tpManager);
                rtNanex.HistoryOnlyMode = true;
                rtNanex.UseTradeSessions = true;
                m_rtTelvoDexager.SetRTObject(rtNanex);
            }
            else
            {
                DataProviderInfo info;
                if (!m_dataProviders.TryGetValue(UserSettings.ChartSettings.LoginSettings.DataProvider, out info))
                {
                    MessageBox.Show(modLocalize.TL("Invalid data provider selected: %1", UserSettings.ChartSettings.LoginSettings.DataProvider));
                    // Returns without connecting, but m_rtTelvoDexager has already been created and
                    // subscribed to events. Connected then reports false.
                    return;
                }

                m_rtTelvoDexager.CreateObject(info.Library, info.ProgId);
            }

            m_rtTelvoDexager.Initialize("", UserSettings.ChartSettings.LoginSettings.DataUserId, UserSettings.ChartSettings.LoginSettings.DataPassword, 30);

            // The status is cleared after the login call. From here on, any non-success code
            // written by a callback ends the loop with an exception.
            m_rtStatus = enuErrorCode.enuSuccess;
            // This holds the start time of the wait. The loop throws once more than 30 seconds
            // have passed since then, so a login that connects after 31 seconds still fails.
            DateTime timeoutAt = DateTime.Now;
            while (!m_rtTelvoDexager.Connected(enuService.enuServiceAll))
            {
                // Lets pending window messages be processed on each pass of the wait.
                Application.DoEvents();
                if (DateTime.Now.Subtract(timeoutAt).TotalSeconds > 30)
                {
                    throw new TimeoutException("Can't connect to " + m_rtTelvoDexager.VendorName + ": Timeout.");
                }

                if (m_rtStatus != enuErrorCode.enuSuccess)
                {
                    string desc = m_rtStatus.ToString();
                    // Substring(8) removes the first eight characters of the enum name, for
                    // example enuErrorAccessDenied becomes AccessDenied.
                    throw new ApplicationException("Can't connect to " + m_rtTelvoDexager.VendorName + ": " + desc.Substring(8));
                }
            }
        }

        // **************************************************************************

        public void Disconnect()
        {
            if (m_rtTelvoDexager == null)
            {
                return;
            }

            // Events are unsubscribed first, then the session is terminated and the provider
            // object destroyed.
            m_rtTelvoDexager.EventsUnsubscribe();
            m_rtTelvoDexager.Terminate();
            m_rtTelvoDexager.DestroyObject();            
        }

        // **************************************************************************

        public bool DownloadHistory(DataRequestInfo requestInfo, bool force, out HistoricalData data)
        {
            // The lock is held only for the lookup and released during the download. Two calls for
            // the same key can both download, and the later one's result replaces the earlier one
            // in the cache.
            lock(m_cache)
            {
                if(!force && m_cache.TryGetValue(requestInfo.Key, out data))
                {
                    return true;
                }
            }
            // Symbol and timeframe are set before the connection check, so a false return still
            // hands back a non-null, empty HistoricalData.
            data = new HistoricalData();
            data.Symbol = requestInfo.Symbol;
            data.Timeframe = new CPeriod(requestInfo.Timeframe.Periodicity, requestInfo.Timeframe.Compression);

            if (!Connected)
                return false;
            // With pre- and post-market data the exchange is NASDAQ_ALL. The same exchange is
            // passed to GetTP below, so processing uses a matching trade period.
            string exchange = requestInfo.UsePrePostMarketData ? "NASDAQ_ALL" : "NASDAQ";
            int iSymbolHandle = m_rtTelvoDexager.OpenSymbol(requestInfo.Symbol, "US", exchange, enuSymbolType.enuSymbolTypeStock, true);

            try
            {
                // The provider fills the record count and the date and OHLCV arrays of data
                // through the ref arguments.
                m_rtTelvoDexager.DownloadData(
                    iSymbolHandle,
                    requestInfo.StartDate,
                    requestInfo.EndDate,
                    requestInfo.NumRecs,
                    requestInfo.Timeframe.Periodicity,
                    requestInfo.Timeframe.Compression,
                    requestInfo.Timeframe.Compression,
                    false,
                    10,
                    ref data.NumRecs,
                    ref data.ArrDateTime,
                    ref data.ArrOpen,
                    ref data.ArrHigh,
                    ref data.ArrLow,
                    ref data.ArrClose,
                    ref data.ArrVolume,
                    ref data.ArrOpenInt
                );

                data.Process(GetTP("US", exchange, requestInfo.Timeframe.Periodicity, requestInfo.Timeframe.Compression));
                lock(m_cache)
                {
                    // Removing an existing key first keeps Add from throwing, so a forced download
                    // replaces the old entry.
                    if(m_cache.ContainsKey(requestInfo.Key))
                    {
                        m_cache.Remove(requestInfo.Key);
                    }
                    m_cache.Add(requestInfo.Key, data);
                }
            }
            finally
            {
                // The symbol handle is closed even when the download or the processing throws; in
                // that case nothing is cached and the exception propagates.
                m_rtTelvoDexager.CloseSymbol(iSymbolHandle);
            }

            return true;
        }

        // **************************************************************************

        public bool GetCachedHistory(DataRequestInfo requestInfo, out HistoricalData data)
        {
            lock(m_cache)
            {
                return m_cache.TryGetValue(requestInfo.Key, out data);
            }
        }

        public void PopulateDataProviders(ComboBox cmbDataProviders, string selectThis)
        {
            // New copies of each provider are appended to the existing items. The selection is
            // then matched by name without regard to case and falls back to the first item if no
            // name matches.
            cmbDataProviders.SelectedIndex = -1;
            foreach(var info in m_dataProviders.Values)
            {
                cmbDataProviders.Items.Add(new DataProviderInfo(info.Library, info.ProgId, info.Name));
            }

            for (int i = 0; i < cmbDataProviders.Items.Count; i++)
			{
                if (String.Compare(((DataProviderInfo)cmbDataProviders.Items[i]).Name, selectThis, true) == 0)
                {
                    cmbDataProviders.SelectedIndex = i;
                    break;
                }
            }

            if (cmbDataProviders.SelectedIndex == -1)
            {
                cmbDataProviders.SelectedIndex = 0;
            }
        }


        #region IRTManagerEvents Members

        /// <summary>
        /// Only OnLogon, OnError and OnDisconnect do anything; the other handlers in this region
        /// are empty.
        /// </summary>
        public void OnConnect()
        {
        }

        public void OnDataChange(int lSymbolHandle, enuPeriodicity nPeriodicity, short nCompression, int nNumRecs, DateTime[] adDateTime, float[] afOpen, float[] afHigh, float[] afLow, float[] afClose, float[] afVolume, float[] afOpenInt, bool bEndOfData, bool bCorrection)
        {
        }

        /// <summary>
        /// A disconnect code written here makes a running Connect loop throw on its next pass.
        /// </summary>
        public void OnDisconnect(enuErrorCode nErrCode)
        {
            m_rtStatus = nErrCode;
        }

        public void OnError(enuErrorCode nErrCode, string sErrDesc, string sSource)
        {
            m_rtStatus = nErrCode;
        }

        public void OnFieldChange(int lSymbolHandle, short nNumFields, enuField[] anFields, object[] avValues, bool bCorrection)
        {
        }

        public void OnLogon(enuErrorCode nErrCode)
        {
            m_rtStatus = nErrCode;
        }

        public void OnMultiFieldChange(int lSymbolHandle, int nNumFieldChanges, t_RTFieldChange[] atFieldChanges)
        {
        }

        public void OnServerCorrection(string sCountry, string sExchange, enuSymbolType nSymbolType, string sSymbol, enuPeriodicity nPeriodicity, short nCompression)
        {
        }

        public void OnStatusMessage(string sMessage)
        {
        }

        public void OnSymbolError(int lSymbolHandle, enuErrorCode nErrCode)
        {
        }

        public void OnTimeSinceLastUpdate(int nNumSeconds)
        {
        }

        public void OnUserMessage(string sMessage)
        {
        }

        #endregion
    }

    /// <summary>
    /// Provider description. Library is set only for file-based providers and ProgId for
    /// COM-created ones. ToString returns Name, so a ComboBox lists providers by name.
    /// </summary>
    public class DataProviderInfo
    {
        public DataProviderInfo(string library, string progId, string name)
        {
            Library = library;
            ProgId = progId;
            Name = name;
        }

        public string Library;
        public string ProgId;
        public string Name;

        public override string ToString()
        {
            return Name;
        }
    }
}
