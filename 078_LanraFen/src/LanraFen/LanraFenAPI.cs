/*
 * Wraps a duplex WCF channel to a scan server. Connect picks the server address through
 * ConnectGateway and opens the channel on a worker thread. Login then authenticates, loads column
 * metadata, limits and entitlements, and starts a keep-alive thread. The server calls back into
 * this object, and most callbacks re-raise a public event. ScanList, GetHistory and SetScanColumns
 * issue Begin/End calls, poll them against m_timeout and rebuild the channel through Reconnect
 * after any failure. The keep-alive thread, the request methods and Disconnect share moProxy, the
 * channel-state flags and moEventTerminate, so Connect must come before Login.
 */
namespace LanraFen
{
    using NDS;
    using EldeLin;
    using RaltaTra;
    using OSUtility;
    using OSVotingEngine;
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Linq;
    using System.Net.Sockets;
    using System.ServiceModel;
    using System.Threading;
    using System.Windows.Forms;

    /// <summary>
    /// With UseSynchronizationContext set to false, WCF delivers callbacks on its own worker
    /// threads instead of the thread that opened the channel. The events below are therefore raised
    /// on those threads.
    /// </summary>
    [CallbackBehavior(UseSynchronizationContext = false)]
    public class LanraFenAPI : ILanraFenerverCallback, IDisposable
    {
        /// <summary>
        /// Raised only from HandleConnect, when the server reports that the connection is back.
        /// </summary>
        public event ConnectedDelegate UserConnected;

        /// <summary>
        /// Raised by both HandleDisconnect and Disconnected. The keep-alive thread uses
        /// Disconnected, so handlers can run on that thread as well as on WCF callback threads.
        /// </summary>
        public event DisconnectedDelegate UserDisconnected;

        /// <summary>
        /// Raised by ScanProgress. RefreshDataColumns_Progress below uses the same argument type
        /// but is raised by ScanRefreshColumnsProgress.
        /// </summary>
        public event EventHandler<ScanProgressEventArgs> Scan_Progress;

        public event ScanSymbolAddedDelegate Scan_SymbolAdded;

        public event ScanSymbolRemovedDelegate Scan_SymbolRemoved;

        public event DataFieldsChangedDelegate EventDataFieldsChanged;

        public event EventHandler<ScanProgressEventArgs> RefreshDataColumns_Progress;

        /// <summary>
        /// Each ConnectOmniScan replaces this channel. Disconnect, AbortConnection and Dispose set
        /// it to null. Most members dereference it without a null check, so they need a completed
        /// Connect.
        /// </summary>
        private LanraFenerverChannel moProxy;
        /// <summary>
        /// This is the minimum gap between ImAlive calls. The keep-alive loop wakes every 5
        /// seconds, so the calls go out at about the 10-second wake-up, or at 15 seconds when the
        /// elapsed time at the second wake-up falls just short of 10.
        /// </summary>
        private TimeSpan KEEP_ALIVE_INTERVAL = TimeSpan.FromSeconds(10.0);
        /// <summary>
        /// Starts at 30 seconds from the constructor and is replaced by Initialize. It bounds
        /// WaitConnect, WaitForCompletion and the gateway login.
        /// </summary>
        private TimeSpan m_timeout;
        private string m_productName;
        private string m_productVersion;
        private string m_server;
        private string m_user;
        private string m_password;
        /// <summary>
        /// Stays DateTime.MinValue until a login returns a non-empty Reserved string.
        /// </summary>
        private DateTime m_serverTapeTime;
        /// <summary>
        /// Set only by a gateway login that returns at least one scan server. DebugMode and QAMode
        /// skip the gateway, so the value stays 0 in those modes.
        /// </summary>
        private int m_customerNumber;
        private int m_minListUpdateInterval;
        private int m_maxSimultaneousLists;
        /// <summary>
        /// Both dictionaries are rebuilt from the same login list, keyed by Name here and by Id
        /// below. They are null until a login supplies columns.
        /// </summary>
        public Dictionary<string, ScanDataColumn> m_dataColumns;
        public Dictionary<short, ScanDataColumn> m_dataColumnsById;
        public List<PatternInfo> m_enabledPatterns;
        private bool m_entitledForCysaTroRealTime;
        private bool m_entitledForCysaTroEOD;
        private bool m_entitledForOmniDataRealTime;
        /// <summary>
        /// Set by the channel Faulted and Closed handlers on a WCF thread and read by the
        /// keep-alive loop. ConnectInternal clears both flags for each new channel.
        /// </summary>
        private bool mbChannelFaulted;
        private bool mbChannelClosed;
        /// <summary>
        /// Stamped by the data callbacks and HeartBeat. Inside this class it is read only through
        /// LastConnectionActivityTime.
        /// </summary>
        private DateTime m_lastConnectionActivityTime = DateTime.MinValue;
        /// <summary>
        /// The connect thread writes this and ConnectInternal rethrows it after the wait, which
        /// carries a failure from the worker thread back to the caller.
        /// </summary>
        private Exception m_connectException;
        /// <summary>
        /// Set true by a successful LoginInternal or by HandleConnect. Every disconnect path sets
        /// it false. The keep-alive loop reads it to pick the reason it reports.
        /// </summary>
        private bool mbConnected;
        private Thread moKeepAliveThread;
        /// <summary>
        /// Created fresh by each Connect and signalled by StopKeepAliveThread. KeepAliveThread,
        /// WaitForCompletion and WaitConnect all wait on it. As a ManualResetEvent it stays
        /// signalled until Connect replaces it.
        /// </summary>
        private ManualResetEvent moEventTerminate;

        public LanraFenAPI()
        {
            try
            {
                // Default used when Initialize is never called.
                this.m_timeout = TimeSpan.FromSeconds(30.0);
                this.m_serverTapeTime = DateTime.MinValue;
            }
            catch (Exception exception)
            {
                modOTError.LogError(exception, exception.GetHashCode(), exception.Message, exception.StackTrace, true);
            }
        }

        /// <summary>
        /// Sets the credentials, product information and timeout (in seconds) used for the connection.
        /// </summary>
        public void Initialize(string user, string password, string productName, string productVersion, int timeout)
        {
            try
            {
                this.m_user = user;
                this.m_password = password;
                this.m_productName = productName;
                this.m_productVersion = productVersion;
                // The timeout is given in seconds; for example, 45 becomes a 45-second TimeSpan.
                // Call this before Connect, because ConnectGateway and LoginInternal read these
                // fields.
                this.m_timeout = TimeSpan.FromSeconds(timeout);
            }
            catch (Exception exception)
            {
                modOTError.LogError(exception, exception.GetHashCode(), exception.Message, exception.StackTrace, true);
            }
        }

        /// <summary>
        /// Runs the gateway lookup and the channel open on a separate thread, so that WaitConnect
        /// can enforce m_timeout and watch the terminate event while the blocking calls run.
        /// </summary>
        internal void ConnectInternal()
        {
            Thread thread = null;
            this.m_connectException = null;
            ManualResetEvent data = new ManualResetEvent(false);
            thread = new Thread(new ParameterizedThreadStart(this.ConnectThread));
            thread.Name = "Proxy Connection Thread";
            thread.Start(data);
            // WaitConnect also returns without error when moEventTerminate is signalled, so the
            // checks below cover a connect that has not finished.
            this.WaitConnect(data, this.m_timeout);
            if (this.m_connectException != null)
            {
                throw this.m_connectException;
            }
            if (this.moProxy.State != CommunicationState.Opened)
            {
                throw new ApplicationException(modLocalize.TL("A connection could not be made to the Server (%1)", new object[] { this.m_server }));
            }
            // The flags are cleared and the handlers attached only once the channel is Opened, so
            // the keep-alive loop never sees the state of an earlier channel.
            this.mbChannelFaulted = false;
            this.mbChannelClosed = false;
            this.moProxy.InnerDuplexChannel.Closed += new EventHandler(this.InnerDuplexChannel_Closed);
            this.moProxy.InnerDuplexChannel.Faulted += new EventHandler(this.InnerDuplexChannel_Faulted);
        }

        /// <summary>
        /// The gateway must run first because it sets m_server, which ConnectOmniScan builds its
        /// URI from. A failure is stored rather than thrown because it happens on a worker thread.
        /// The finally block sets the event on success and on failure, so the waiter always wakes.
        /// </summary>
        private void ConnectThread(object data)
        {
            ManualResetEvent event2 = (ManualResetEvent)data;
            try
            {
                this.m_connectException = null;
                this.ConnectGateway();
                this.ConnectOmniScan();
            }
            catch (Exception exception)
            {
                this.m_connectException = exception;
                modOTError.Log("ConnectThread error: " + exception.Message, new object[0]);
            }
            finally
            {
                event2.Set();
            }
        }

        private void ConnectOmniScan()
        {
            InstanceContext site = null;
            string latestVersion, minimumVersion;
            modOTError.Log("Connecting to CysaTro server ({0})...", new object[] { this.m_server });
            site = new InstanceContext(this);
            string uri = string.Format("net.tcp://{0}/LanraFen/tcp", this.m_server);
            this.moProxy = new LanraFenerverChannel(site, "LanraFenServerTcp", uri);
            this.moProxy.Server.Connect(out latestVersion, out minimumVersion);
            if (new Version("1.1.65.0") < new Version(minimumVersion)){
                throw new ForcedUpgradeException(modLocalize.TL("You're currently running an outdated version (%1). Please upgrade to version %2.", new object[] { "1.1.65.0", latestVersion }));}
            modOTError.Log("Connect to {0} succeeded.", new object[] { m_server });
        }

        #region KeepAlive Thread & connection checking
        /// <summary>
        /// Thread to send keep-alive messages to the server.
        /// </summary>
        /// <param name="oState">No parameter is necessary</param>
        private void KeepAliveThread(object oState)
        {
            // Stays null for the Created, Opening and Closing states, which fall through to the
            // disconnect branch below without a reason of their own.
            string sDisconnectReason = null;
            DateTime dLastKeepAlive = DateTime.Now;
            while (true)
            {
                try
                {
                    // Giving up time to let mowEventTerminate terminate this thread.
                    if (this.moEventTerminate.WaitOne(5 * 1000, true))
                        break;

                    // The proxy is null after Dispose, Disconnect or AbortConnection. In that case
                    // the thread ends without raising Disconnected.
                    if (this.moProxy == null)
                    {
                        this.moKeepAliveThread = null;
                        return;
                    }

                    // A faulted channel is aborted because a faulted WCF channel cannot be closed
                    // normally. Faulted and closed both fall through to the shared disconnect code
                    // below.
                    if (this.mbChannelFaulted || this.moProxy.State == CommunicationState.Faulted)
                    {
                        this.moProxy.Abort();
                        sDisconnectReason = Application.ProductName + " communication channel faulted.";
                    }
                    else if (this.mbChannelClosed || this.moProxy.State == CommunicationState.Closed)
                    {
                        sDisconnectReason = Application.ProductName + " communication channel closed.";
                    }
                    else if (this.moProxy.State == CommunicationState.Opened)
                    {
                        // A successful ping, or no ping yet due, leads to the continue below,
                        // which keeps the loop running. Only a failed ImAlive ends the thread from
                        // this branch.
                        if (DateTime.Now.Subtract(dLastKeepAlive) >= this.KEEP_ALIVE_INTERVAL)
                        {
                            dLastKeepAlive = DateTime.Now;
                            try
                            {
                                this.moProxy.Server.ImAlive();
                            }
                            catch (Exception exception)
                            {
                                modOTError.LogException(exception, false);
                                if (this.moProxy != null)
                                    this.moProxy.Abort();

                                // The field is cleared before Disconnected is raised, so a handler
                                // that calls Connect or Disconnect finds no thread to join and
                                // does not wait on the thread it is running on.
                                this.moKeepAliveThread = null;
                                this.Disconnected(modLocalize.TL("The connection to the server has been lost."), false);
                                return;
                            }
                        }
                        continue;
                    }

                    // When mbConnected is already false, the faulted or closed reason is replaced
                    // by the generic lost-connection text. The specific reason is reported only
                    // while the login state still reads connected.
                    if (!this.mbConnected)
                        sDisconnectReason = modLocalize.TL("The connection to the server has been lost.");

                    this.mbConnected = false;
                    modOTError.Log("Client disconnected - " + sDisconnectReason, new object[0]);
                    this.moKeepAliveThread = null;
                    this.Disconnected(sDisconnectReason, false);
                    return;
                }
                catch (ThreadAbortException)
                {
                    modOTError.Log("KeepAliveThread aborted.", new object[0]);
                    continue;
                }
                catch (Exception exception1)
                {
                    modOTError.LogException(exception1, false);
                    // The nested try keeps an exception from a Disconnected handler from escaping
                    // the thread, since an unhandled exception on a thread ends the process.
                    try
                    {
                        if (this.moProxy != null)
                            this.moProxy.Abort();

                        this.moKeepAliveThread = null;
                        this.Disconnected(modLocalize.TL("The connection to the server has been lost."), false);
                    }
                    catch (Exception exception2)
                    {
                        modOTError.LogException(exception2, false);
                    }
                    return;
                }
            }

            // Reached only through the break, when moEventTerminate is signalled.
            this.moKeepAliveThread = null;
        }

        /// <summary>
        /// Stop the Keep-Alive thread from executing.
        /// </summary>
        private void StopKeepAliveThread()
        {
            // Allow KeepAliveThread to terminate itself.
            if (this.moEventTerminate != null)
                this.moEventTerminate.Set();

            // The loop sees the signal at once through WaitOne. The 5-second Join covers an
            // ImAlive call or a Disconnected handler that is still running, and only after that
            // does it fall back to Abort.
            if (this.moKeepAliveThread != null)
            {
                // give KeepAliveThread a chance to finish what it's doing
                if (!this.moKeepAliveThread.Join(5000))
                {
                    modOTError.Log("KeepAliveThread couldn't be terminated gracefully. Aborting it...", new object[0]);
                    this.moKeepAliveThread.Abort();
                    modOTError.Log("KeepAliveThread aborted.", new object[0]);
                }
                this.moKeepAliveThread = null;
            }
        }
        #endregion

        public void Dispose()
        {
            try
            {
                // The proxy is cleared before the thread is stopped, so a keep-alive loop still
                // running exits at its null check instead of reporting a lost connection.
                this.moProxy = null;
                this.StopKeepAliveThread();
                this.moEventTerminate = null;
            }
            catch (Exception exception)
            {
                modOTError.LogError(exception, exception.GetHashCode(), exception.Message, exception.StackTrace, true);
            }
        }

        #region Callback functions from the server

        /// <summary>
        /// Fires everytime the connection to the server is reestablished
        /// </summary>
        public void HandleConnect()
        {
            try
            {
                modOTError.Log("Connect to {0} succeeded.", new object[] { this.m_server });
                // This callback and the one below log and flip mbConnected; only HandleDisconnect
                // passes forceUpgrade through to subscribers.
                mbConnected = true;

                if (UserConnected != null)
                    UserConnected();
            }
            catch (Exception exception)
            {
                modOTError.LogError(exception, exception.GetHashCode(), exception.Message, exception.StackTrace, true);
            }
        }

        /// <summary>
        /// Fired when there is a disruption in the server connection
        /// </summary>
        public void HandleDisconnect(string reason, bool manualReconnect, bool forceUpgrade)
        {
            try
            {
                modOTError.Log("Disconnected from server: " + reason, new object[0]);
                this.mbConnected = false;

                if (UserDisconnected != null)
                    UserDisconnected(reason, manualReconnect, forceUpgrade);
            }
            catch (Exception exception)
            {
                modOTError.LogError(exception, exception.GetHashCode(), exception.Message, exception.StackTrace, true);
            }
        }

        /// <summary>
        /// Compatibility function
        /// </summary>
        public void Disconnected(string reason, bool manualReconnect)
        {
            // The keep-alive thread calls this in place of HandleDisconnect. It always passes
            // false for forceUpgrade to UserDisconnected.
            try
            {
                modOTError.Log("Disconnected from server: " + reason, new object[0]);
                this.mbConnected = false;

                if (UserDisconnected != null)
                    UserDisconnected(reason, manualReconnect, false);
            }
            catch (Exception exception)
            {
                modOTError.LogError(exception, exception.GetHashCode(), exception.Message, exception.StackTrace, true);
            }
        }

        /// <summary>
        /// Handles progress of scan
        /// </summary>
        public void ScanProgress(long listId, DataTable symbols, float progress)
        {
            try
            {
                if (this.Scan_Progress != null)
                {
                    // The activity time below is stamped even when no handler is attached. Handler
                    // exceptions are logged here and do not reach the WCF dispatcher.
                    ScanProgressEventArgs args = new ScanProgressEventArgs();
                    args.Symbols = symbols;
                    args.Progress = progress;
                    args.ListId = listId;
                    this.Scan_Progress(this, args);
                }
                this.m_lastConnectionActivityTime = DateTime.Now;
            }
            catch (Exception exception)
            {
                modOTError.LogError(exception, exception.GetHashCode(), exception.Message, exception.StackTrace, true);
            }
        }

        /// <summary>
        /// Notification when server adds a symbol to existing scan results
        /// </summary>
        public void ScanSymbolAdded(long scanId, object[] values, short[] columns)
        {
            try
            {
                if (this.Scan_SymbolAdded != null)
                {
                    this.Scan_SymbolAdded(scanId, values, columns);
                }
                this.m_lastConnectionActivityTime = DateTime.Now;
            }
            catch (Exception exception)
            {
                modOTError.LogError(exception, exception.GetHashCode(), exception.Message, exception.StackTrace, true);
            }
        }

        /// <summary>
        /// Like ScanSymbolAdded, this only forwards the arguments unchanged and stamps the activity
        /// time.
        /// </summary>
        public void ScanSymbolRemoved(long scanId, string symbol, System.DateTime tradeTime)
        {
            try
            {
                if (this.Scan_SymbolRemoved != null)
                {
                    this.Scan_SymbolRemoved(scanId, symbol, tradeTime);
                }
                this.m_lastConnectionActivityTime = DateTime.Now;
            }
            catch (Exception exception)
            {
                modOTError.LogError(exception, exception.GetHashCode(), exception.Message, exception.StackTrace, true);
            }
        }

        public void DataFieldsChanged(List<SymbolDataFieldUpdates> updates)
        {
            try
            {
                if (this.EventDataFieldsChanged != null)
                {
                    this.EventDataFieldsChanged(updates);
                }
                this.m_lastConnectionActivityTime = DateTime.Now;
            }
            catch (Exception exception)
            {
                modOTError.LogError(exception, exception.GetHashCode(), exception.Message, exception.StackTrace, true);
            }
        }

        /// <summary>
        /// Matches ScanProgress but raises RefreshDataColumns_Progress, so subscribers can tell
        /// column-refresh progress from scan progress.
        /// </summary>
        public void ScanRefreshColumnsProgress(long listId, DataTable symbols, float progress)
        {
            try
            {
                if (this.RefreshDataColumns_Progress != null)
                {
                    ScanProgressEventArgs args = new ScanProgressEventArgs();
                    args.Symbols = symbols;
                    args.Progress = progress;
                    args.ListId = listId;
                    this.RefreshDataColumns_Progress(this, args);
                }
                this.m_lastConnectionActivityTime = DateTime.Now;
            }
            catch (Exception exception)
            {
                modOTError.LogError(exception, exception.GetHashCode(), exception.Message, exception.StackTrace, true);
            }
        }

        /// <summary>
        /// Heartbeat from server to let the client know the server is still alive.  Used by the client to determine if the connection is still alive.
        /// </summary>
        public void HeartBeat()
        {
            try
            {
                // Stamps the activity time and logs; no event is raised for heartbeats.
                this.m_lastConnectionActivityTime = DateTime.Now;
                modOTError.Log("Heartbeat at " + m_lastConnectionActivityTime.ToString(), new object[0]);
            }
            catch (Exception exception)
            {
                modOTError.LogError(exception, exception.GetHashCode(), exception.Message, exception.StackTrace, true);
            }
        }

        public void InnerDuplexChannel_Faulted(object sender, EventArgs e)
        {
            try
            {
                // Handlers only set flags. The keep-alive loop acts on them at its next wake-up,
                // within about 5 seconds.
                this.mbChannelFaulted = true;
            }
            catch (Exception exception)
            {
                modOTError.LogError(exception, exception.GetHashCode(), exception.Message, exception.StackTrace, true);
            }
        }

        public void InnerDuplexChannel_Closed(object sender, EventArgs e)
        {
            try
            {
                this.mbChannelClosed = true;
            }
            catch (Exception exception)
            {
                modOTError.LogError(exception, exception.GetHashCode(), exception.Message, exception.StackTrace, true);
            }
        }

        #endregion

        /// <summary>
        /// Determines the scan server to connect to, authenticating with the gateway if needed
        /// </summary>
        private void ConnectGateway()
        {
            // Sources are checked in this order: DebugMode, then QAMode with QAServer, then a
            // ForceServer entry in ServerRouting.ini, and finally the gateway's server list.
            CGatewayConn gateway = new CGatewayConn();
            CGatewayConn.CLoginResult vLoginRes = null;

            if (this.DebugMode == true)
            {
                m_server = "localhost:443";   // development test server
            }
            else if (this.QAMode == true)
            {
                m_server = QAServer;
            }
            else
            {

                // LoadStringFromIni returns its last argument when the entry is absent, which
                // leaves m_server empty and sends the code to the gateway result at the end.
                m_server = CIni.LoadStringFromIni(modAppUtils.AppPath + "/ServerRouting.ini", "CysaTro", "ForceServer", "");

                // The gateway login runs even when the ini forces a server, since it is the only
                // source of m_customerNumber. Its errors are swallowed only when a forced server
                // is present.
                try
                {
                    //Attempt to authenticate with the gateway
                    gateway.Connect(RaltaTra.modCommDataFeed.enuDataMode.enuRTScans, m_user, m_password, this.m_timeout, true, ref vLoginRes);
                    // The gateway reports a failure through the Exception property of the result
                    // rather than by throwing. That error is rethrown here with the original as
                    // its inner exception.
                    if (((CNSAsyncResult)vLoginRes).Exception != null)
                    {
                        throw new ApplicationException(((CNSAsyncResult)vLoginRes).Exception.Message, ((CNSAsyncResult)vLoginRes).Exception);
                    }

                    if (vLoginRes.asRTScanServers == null || vLoginRes.asRTScanServers.Length == 0)
                    {
                        throw new ApplicationException("CysaTro server is not available");
                    }
                    else
                    {
                        m_customerNumber = vLoginRes.nCustomerNumber;
                    }
                    
                }
                catch
                {
                    if (this.m_server == string.Empty) //True only when everything has failed
                    {
                        throw;
                    }
                }
            }

            if (this.m_server == string.Empty)
            {
                // Uses the first server and the first port, joined with a colon; for example, a
                // port of 8000 gives a suffix of ":8000". The check at the top guarantees the
                // server array is not empty.
                m_server = vLoginRes.asRTScanServers[0] + ":" + vLoginRes.anRTScanPorts[0].ToString();
            }
        }

        /// <summary>
        /// Replaces the channel after a failed call: the old proxy is aborted without raising its
        /// close or fault handlers, and the new one is logged in. The keep-alive thread goes on.
        /// </summary>
        private void Reconnect()
        {
            if (this.moProxy != null)
            {
                // The same handler delegates are removed before Abort, so the abort does not set
                // the flags on an instance the keep-alive loop is about to stop reading. Any
                // exception from the new connect or login reaches the caller of Reconnect.
                this.moProxy.InnerDuplexChannel.Closed -= new EventHandler(this.InnerDuplexChannel_Closed);
                this.moProxy.InnerDuplexChannel.Faulted -= new EventHandler(this.InnerDuplexChannel_Faulted);
                this.moProxy.Abort();
            }
            this.ConnectInternal();
            this.LoginInternal();
        }

        /// <summary>
        /// Completes an Authentication request for this client
        /// </summary>
        public void Login()
        {
            // Requires a prior Connect, which supplies moProxy and moEventTerminate. The
            // keep-alive thread starts only after a successful login, so a failed login leaves no
            // thread behind.
            LoginInternal();

            //Run worker thread to send heartbeat messages to the server.
            this.moKeepAliveThread = new Thread(new ParameterizedThreadStart(this.KeepAliveThread));
            this.moKeepAliveThread.Start();
        }
        
        private void LoginInternal()
        {
            IAsyncResult ar = null;
            LoginResult vLoginRes = null;

            // The user name and password are sent encrypted. Product, protocol version and OS
            // version go along so the server can identify the client.
            ar = this.moProxy.Server.BeginLogin(modEncryptUtils.EncryptTripleDES(this.m_user), modEncryptUtils.EncryptTripleDES(this.m_password), m_user, this.m_productName, this.m_productVersion, ProtocolInfo.CurrentVersion.ToString(), Environment.OSVersion.ToString(), String.Empty, null, null);

            // If moEventTerminate is signalled, WaitForCompletion returns early and EndLogin then
            // waits for the call itself. A TimeoutException from the wait propagates to the
            // caller.
            this.WaitForCompletion(ar);
            vLoginRes = this.moProxy.Server.EndLogin(ar);

            // A failed login throws with the server's exception as the inner exception. In that
            // case the fields below keep their values from any earlier login.
            if (vLoginRes.Succeeded==false)
            {
                throw new ApplicationException(vLoginRes.Exception.Message, vLoginRes.Exception);
            }

            this.m_minListUpdateInterval = vLoginRes.MinListUpdateInterval;
            this.m_maxSimultaneousLists = vLoginRes.MaxSimultaneousLists;

            // Get the server tape time
            if (vLoginRes.Reserved != null && vLoginRes.Reserved != string.Empty)
                m_serverTapeTime = modDBUtils.DateStringToUS(vLoginRes.Reserved);
            else
                m_serverTapeTime = DateTime.MinValue;

            //EXTREMELY IMPORTANT: Pull in access to the new DataColumns dicitionaries
            if (vLoginRes.DataColumns != null)
            {
                m_dataColumns = new Dictionary<string, ScanDataColumn>(vLoginRes.DataColumns.Count);
                m_dataColumnsById = new Dictionary<short, ScanDataColumn>(vLoginRes.DataColumns.Count);

                foreach (ScanDataColumn dc in vLoginRes.DataColumns)
                {
                    this.m_dataColumns.Add(dc.Name, dc);
                    this.m_dataColumnsById.Add(dc.Id, dc);
                }
            }

            this.m_enabledPatterns = vLoginRes.EnabledPatterns;

            //Setup entitlements
            string[] entitlements = vLoginRes.Entitlements.Split(",".ToCharArray());
            this.m_entitledForCysaTroRealTime = modEntitlementsUtils.IsEntitledForSubscription(entitlements, "OmniScanRTLowFreq", "", "US", enuSymbolType.enuSymbolTypeStock, true) ||
                                                    modEntitlementsUtils.IsEntitledForSubscription(entitlements, "OmniScanRTHighFreq", "", "US", enuSymbolType.enuSymbolTypeStock, true);

            this.m_entitledForCysaTroEOD = modEntitlementsUtils.IsEntitledForSubscription(entitlements, "CysaTroEOD", "", "US", enuSymbolType.enuSymbolTypeStock, false);
            this.m_entitledForOmniDataRealTime = modEntitlementsUtils.IsEntitledForSubscription(entitlements, "US_Stocks", "", "US", enuSymbolType.enuSymbolTypeStock, true);

            // Set last, so mbConnected is true only after every step above has succeeded.
            this.mbConnected = true;
        }

        /// <summary>
        /// Will Disconnect and close the Proxy object
        /// </summary>
        public void Disconnect()
        {
            try
            {
                // Stop the KeepAlive thread because we'll have gotten here by
                // an intentionally disconnect request.
                this.StopKeepAliveThread();

                if (this.moProxy != null)
                {
                    // we're closing the channel intentionally,
                    // so remove the handler.
                    this.moProxy.InnerDuplexChannel.Closed -= new EventHandler(this.InnerDuplexChannel_Closed);
                    this.moProxy.InnerDuplexChannel.Faulted -= new EventHandler(this.InnerDuplexChannel_Faulted);

                    //Only do this if server hasn't already forced a disconnect on us
                    if (this.moProxy.State == CommunicationState.Opened)
                        this.moProxy.Server.Disconnect();

                    if (this.moProxy.State != CommunicationState.Faulted)
                        this.moProxy.Close();
                    else
                        this.moProxy.Abort();

                    this.moProxy.InnerChannel.Dispose();
                    this.moProxy = null;
                }
            }
            catch (Exception exception)
            {
                // Communication-type errors get a one-line log and others a full log. In both
                // cases the channel is aborted and dropped, and mbConnected below is cleared
                // regardless.
                if (LanraFenAPI.IsCommunicationException(exception))
                    modOTError.Log("Disconnect failed (communication exception): " + exception.Message, new object[0]);
                else
                    modOTError.LogException(exception, false);

                if (this.moProxy != null)
                {
                    this.moProxy.Abort();
                    this.moProxy = null;
                }
            }
            this.mbConnected = false;
        }

        /// <summary>
        /// Same teardown as Disconnect, except that it never calls the server's Disconnect
        /// operation.
        /// </summary>
        public void AbortConnection()
        {
            try
            {
                // Stop the KeepAlive thread because we'll have gotten here by
                // an intentionally disconnect request.
                this.StopKeepAliveThread();

                if (this.moProxy != null)
                {

                    // we're closing the channel intentionally,
                    // so remove the handler.
                    this.moProxy.InnerDuplexChannel.Closed -= new EventHandler(this.InnerDuplexChannel_Closed);
                    this.moProxy.InnerDuplexChannel.Faulted -= new EventHandler(this.InnerDuplexChannel_Faulted);

                    if (this.moProxy.State != CommunicationState.Faulted)
                        this.moProxy.Close();
                    else
                        this.moProxy.Abort();

                    this.moProxy.InnerChannel.Dispose();
                    this.moProxy = null;
                }
            }
            catch (Exception exception)
            {
                if (LanraFenAPI.IsCommunicationException(exception))
                    modOTError.Log("Abort failed (communication exception): " + exception.Message, new object[0]);
                else
                    modOTError.LogException(exception, false);

                if (this.moProxy != null)
                {
                    this.moProxy.Abort();
                    this.moProxy = null;
                }
            }
            this.mbConnected = false;
        }

        /// <summary>
        /// Use this method to upload a Scans list to either the customer's 
        /// running instance of CysaTro or to the server.  Note:  In the 
        /// current version of the system, running a scan on the server will 
        /// only return OSCalcs as datacolumns.  Those scan types may be 
        /// calculated on the customer's local machine to return OmniData and 
        /// OmniProfile data.
        /// </summary>
        /// <param name="listXML">The string contaiing the Scan information (see class ScanInfo)</param>
        /// <param name="runOnServer">Set this to FALSE to have CysaTro running on customer desktop handle the Scan.</param>
        /// <returns>True if successful, FALSE if not. Use proper error-handling to get the exception thrown by the server.</returns>
        public bool ScanList(string listXML, bool runOnServer, ref ScanListResult scanListResult, ref string sErrorMessage)
        {
            try
            {
                sErrorMessage = "";
                scanListResult = null;
                try
                {
                    IAsyncResult ar = null;

                    ar = this.moProxy.Server.BeginScan(listXML, runOnServer, null, null);
                    if (ar.CompletedSynchronously)
                    {
                        scanListResult = this.moProxy.Server.EndScan(ar);
                        return true;
                    }

                    this.WaitForCompletion(ar);
                    scanListResult = this.moProxy.Server.EndScan(ar);

                    if (scanListResult.Succeeded == false)
                    {
                        throw new ApplicationException(scanListResult.Exception.Message);
                    }
                    return true;
                }
                catch (Exception exception)
                {
                    modOTError.LogException(exception, !(exception is FaultException));

                    // FaultException derives from CommunicationException, so it has to be tested
                    // first to get its own message. A TimeoutException from WaitForCompletion maps
                    // to "Communication Timeout".
                    if (exception is FaultException)
                        sErrorMessage = "Communication Fault Exception";
                    else if (exception is CommunicationException)
                        sErrorMessage = "General Communication Exception";
                    else if (exception is TimeoutException)
                        sErrorMessage = "Communication Timeout";
                    else
                        sErrorMessage = exception.Message;

                    // Every failure rebuilds the channel. If Reconnect throws, the outer catch
                    // logs it and returns false, and the sErrorMessage set above is kept.
                    this.Reconnect();
                    return false;
                }
            }
            catch (Exception exception2)
            {
                modOTError.LogError(exception2, exception2.GetHashCode(), exception2.Message, exception2.StackTrace, true);
                return false;
            }
        }
        
        public bool TryGetDataColumn(string name, ref ScanDataColumn column)
        {
            try
            {
                // The lookup uses the default comparer, so it is case-sensitive. Before any login
                // supplied columns, m_dataColumns is null; the resulting exception is logged and
                // false is returned.
                return this.m_dataColumns.TryGetValue(name, out column);
            }
            catch (Exception exception)
            {
                modOTError.LogError(exception, exception.GetHashCode(), exception.Message, exception.StackTrace, true);
                return false;
            }
        }

        /// <summary>
        /// Attempts to get historical data for a specific Symbol + Date range + periodicity
        /// </summary>
        /// <param name="symbol">The symbol to chart</param>
        /// <param name="periodicity">The periodicity to chart</param>
        /// <param name="compression">The periodicity compression factor</param>
        /// <param name="numRec">The number of records to return</param>
        /// <param name="startDate">The requested start date</param>
        /// <param name="endDate">The requested end date</param>
        /// <param name="allSessions">Set to TRUE to return data from pre/regular/post market - Set to FALSE top return just regular data</param>
        /// <param name="history">The list of OHLC bars for the historical period</param>
        /// <param name="sErrorMessage">If there is a problem this will contain an error message.</param>
        /// <returns>TRUE if successful, FALSE if not.</returns>
        public bool GetHistory(string symbol, int periodicity, int compression, int numRec, DateTime startDate, DateTime endDate, bool allSessions, ref List<NDSOHLCBar> history, ref string sErrorMessage)
        {
            try
            {
                sErrorMessage = "";
                // On failure history stays null, because it is assigned only after the Succeeded
                // check passes.
                history = null;
                try
                {
                    IAsyncResult ar = null;
                    ar = this.moProxy.Server.BeginGetHistory(symbol, periodicity, compression, numRec, startDate, endDate, allSessions, "", null, null);
                    if (ar.CompletedSynchronously)
                    {
                        history = this.moProxy.Server.EndGetHistory(ar).History;
                        return true;
                    }
                    else
                    {
                        this.WaitForCompletion(ar);
                        var res = this.moProxy.Server.EndGetHistory(ar);

                        if (res.Succeeded == false)
                        {
                            throw new ApplicationException(res.Exception.Message);
                        }
                        history = res.History;
                    }
                    return true;
                }
                catch (Exception exception)
                {
                    modOTError.LogException(exception, !(exception is FaultException));

                    if (exception is FaultException)
                        sErrorMessage = "Communication Fault Exception";
                    else if (exception is CommunicationException)
                        sErrorMessage = "General Communication Exception";
                    else if (exception is TimeoutException)
                        sErrorMessage = "Communication Timeout";
                    else
                        sErrorMessage = exception.Message;

                    this.Reconnect();
                    return false;
                }
            }
            catch (Exception exception2)
            {
                modOTError.LogError(exception2, exception2.GetHashCode(), exception2.Message, exception2.StackTrace, true);
                return false;
            }
        }

        /// <summary>
        /// Use this to have the server notify the client with the results from a local desktop-side Scan.
        /// </summary>
        /// <param name="columns">The data columns to set for the scan</param>
        /// <returns>TRUE if successful, FALSE if not.</returns>
        public bool SetScanColumns(long scanId, string columns, ref ScanResult scanResult, ref string sErrorMessage)
        {
            try
            {
                sErrorMessage = "";
                scanResult = null;
                try
                {
                    IAsyncResult ar = null;

                    // As in ScanList, scanResult keeps the failed server result when false comes
                    // back from the Succeeded check.
                    ar = this.moProxy.Server.BeginSetDataColumns(scanId, columns, false, null, null);
                    if (ar.CompletedSynchronously)
                    {
                        scanResult = this.moProxy.Server.EndSetDataColumns(ar);
                        return true;
                    }

                    this.WaitForCompletion(ar);
                    scanResult = this.moProxy.Server.EndSetDataColumns(ar);

                    if (scanResult.Succeeded == false)
                    {
                        throw new ApplicationException(scanResult.Exception.Message);
                    }
                    return true;
                }
                catch (Exception exception)
                {
                    modOTError.LogException(exception, !(exception is FaultException));

                    if (exception is FaultException)
                        sErrorMessage = "Communication Fault Exception";
                    else if (exception is CommunicationException)
                        sErrorMessage = "General Communication Exception";
                    else if (exception is TimeoutException)
                        sErrorMessage = "Communication Timeout";
                    else
                        sErrorMessage = exception.Message;

                    this.Reconnect();
                    return false;
                }
            }
            catch (Exception exception2)
            {
                modOTError.LogError(exception2, exception2.GetHashCode(), exception2.Message, exception2.StackTrace, true);
                return false;
            }
        }

        /// <summary>
        /// Waits until an asynchronous server call completes, the timeout expires or termination is requested
        /// </summary>
        private void WaitForCompletion(IAsyncResult oResult)
        {
            // Polls every 10 ms. With a 30-second timeout, a call still pending after 30 seconds
            // throws TimeoutException. A signalled terminate event makes it return as though the
            // call had completed.
            DateTime dNow = DateTime.Now;
            while (!oResult.IsCompleted)
            {
                if (DateTime.Now.Subtract(dNow) > this.m_timeout)
                {
                    throw new TimeoutException("A timeout has occurred, please try action again later.");
                }

                //Give thread opportunity to cancel out.
                if (this.moEventTerminate.WaitOne(10, true))
                    return; // thread requested cancellation
            }
        }

        /// <summary>
        /// Check if an exception is caused by internal server error
        /// or problems in communication between client and server.
        /// </summary>
        /// <param name="exception">exception to check</param>
        /// <returns>true if it is an communication exception</returns>
        public static bool IsCommunicationException(Exception exception)
        {
            // The types are compared exactly, so derived types such as FaultException<T> match
            // only when IsNSError recognizes them. That is why EndpointNotFoundException is listed
            // on its own.
            try
            {
                enuNSError sErrCode = enuNSError.enuNoError;
                return (CNSException.IsNSError(exception, ref sErrCode) ||
                    //The One below should never happen, but it's important that if it ever does we catch it correctly
                        (exception.GetType() == typeof(FaultException)) ||
                    (exception.GetType() == typeof(CommunicationException)) ||
                    (exception.GetType() == typeof(TimeoutException)) ||
                    (exception.GetType() == typeof(EndpointNotFoundException)) ||
                    (exception.GetType() == typeof(System.Net.Sockets.SocketException)) ||
                    (exception.GetType() == typeof(ForcedUpgradeException)));
            }
            catch (Exception exception2)
            {
                modOTError.LogError(exception2, exception2.GetHashCode(), exception2.Message, exception2.StackTrace, true);
                return false;
            }
        }

        /// <summary>
        /// Check if an exception is caused by bad user credentials
        /// </summary>
        /// <param name="exception">exception to check</param>
        /// <returns>true if it is due to bad login credentials</returns>
        public static bool IsBadCredentialsException(Exception exception)
        {
            try
            {
                enuNSError sErrCode = enuNSError.enuNoError;
                // The message test is upper-case substring matching; for example, "Invalid
                // password" becomes "INVALID PASSWORD" and matches. An error coded AccessDenied or
                // NotEntitled also counts as bad credentials.
                string sMessage = exception.Message.ToUpper();
                return (CNSException.IsNSError(exception, ref sErrCode) &&
                    (
                        sErrCode == enuNSError.enuInvalidUserPassword ||
                        (sErrCode == enuNSError.enuAccessDenied || sErrCode == enuNSError.enuNotEntitled)
                    )) ||
                    sMessage.Contains("USER") || sMessage.Contains("PASSWORD") || sMessage.Contains("ACCOUNT") ||
                    sMessage.Contains("ENTITL");
            }
            catch (Exception exception2)
            {
                modOTError.LogError(exception2, exception2.GetHashCode(), exception2.Message, exception2.StackTrace, true);
                return false;
            }
        }

        private void WaitConnect(ManualResetEvent connectEvent, TimeSpan nTimeout)
        {
            DateTime dNow = default(DateTime);
            dNow = DateTime.Now;
            // Each round waits 10 ms on the connect event and 10 ms on the terminate event, about
            // 20 ms in all, so a 30-second timeout allows roughly 1500 rounds. If the terminate
            // event is already set, the loop ends after one round and returns without the
            // connection having finished.
            do
            {
                //				check for timeout
                if (DateTime.Now.Subtract(dNow) > nTimeout)
                {
                    throw new TimeoutException(modLocalize.TL("Connect timeout."));
                }

                // wait for connection - but don't wait too long
                // so that thread cancel can be handled quickly
                if (connectEvent.WaitOne(10, true))
                    return;

                //Give thread opportunity to cancel out.
            }
            while (!this.moEventTerminate.WaitOne(10, true));
        }

        /// <summary>
        /// Connects to the scan server.
        /// </summary>
        public void Connect()
        {
            // ManualResetEvent stays signalled after StopKeepAliveThread, so a new, unsignalled
            // event is needed. Without it, every later wait on the event would return immediately.
            this.StopKeepAliveThread();
            if (this.moEventTerminate != null) this.moEventTerminate.Close();
            this.moEventTerminate = new ManualResetEvent(false);

            this.ConnectInternal();
        }


        public DateTime ServerTapeTime
        {
            get { return this.m_serverTapeTime; }
        }

        public int CustomerNumber
        {
            get { return this.m_customerNumber; }
        }

        public int MinListUpdateInterval
        {
            get { return this.m_minListUpdateInterval; }
        }

        public int MaxSimultaneousLists
        {
            get { return this.m_maxSimultaneousLists; }
        }

        public IList<ScanDataColumn> DataColumns
        {
            get
            {
                // Returns a new list on every call. This throws if no login has supplied columns
                // yet.
                return this.m_dataColumns.Values.ToList<ScanDataColumn>();
            }
        }
        public IList<PatternInfo> EnabledPatterns
        {
            get
            {
                // Returns the list from the login result itself rather than a copy.
                return this.m_enabledPatterns;
            }
        }

        public bool TryGetDataColumnById(short colId, ref ScanDataColumn column)
        {
            try
            {
                // Looks up the same column objects as TryGetDataColumn, keyed by the Id that
                // ScanSymbolAdded passes in its columns array.
                return this.m_dataColumnsById.TryGetValue(colId, out column);
            }
            catch (Exception exception)
            {
                modOTError.LogError(exception, exception.GetHashCode(), exception.Message, exception.StackTrace, true);
                return false;
            }
        }
        public bool IsEntitledForCysaTroRealTime
        {
            get
            {
                return this.m_entitledForCysaTroRealTime;
            }
        }
        public bool IsEntitledForOmniDataRealTime
        {
            get
            {
                return this.m_entitledForOmniDataRealTime;
            }
        }
        public bool IsEntitledForCysaTroEOD
        {
            get
            {
                return this.m_entitledForCysaTroEOD;
            }
        }

        public DateTime LastConnectionActivityTime
        {
            get { return this.m_lastConnectionActivityTime; }
        }

        public delegate void ConnectedDelegate();

        public delegate void DataFieldsChangedDelegate(List<SymbolDataFieldUpdates> updates);

        public delegate void DisconnectedDelegate(string reason, bool manualReconnect, bool forceUpgrade);

        public delegate void ScanSymbolAddedDelegate(long scanId, object[] values, short[] columns);

        public delegate void ScanSymbolRemovedDelegate(long scanId, string symbol, System.DateTime tradeTime);

        private delegate void del_Connected(LoginResult oLoginResult);

        private delegate void del_Disconnected(string sReason);

        private delegate void del_Error(string sError);

        private delegate void del_Heartbeat(DateTime dServerTime);

        private delegate void del_Status(string sStatus);

        /// <summary>
        /// DebugMode and QAMode are read only by ConnectGateway, so they must be set before
        /// Connect. DebugMode wins when both are true.
        /// </summary>
        public bool DebugMode { get; set; }
        public bool QAMode { get; set; }
        public string QAServer { get; set; }

        /// <summary>
        /// Exposes the proxy's service contract directly. It throws when no channel exists.
        /// </summary>
        public ILanraFenerver Server
        {
            get
            {
                return this.moProxy.Server;
            }
        }
    }

}
