// Stands in for the market-scan server that 078_LanraFen's LanraFenAPI connects to (WCF, net.tcp, duplex), which is
// outside the suite. It listens on this machine only (127.0.0.1) and answers from the files of one folder:
//   LanraFenServer.exe <folder> <port>        listens at net.tcp://127.0.0.1:<port>/LanraFen/tcp
// The client finds it through a setting: ServerRouting.ini beside the program, [CysaTro] ForceServer=127.0.0.1:<port>.
// Files of the folder:
//   users.txt      one user a line: name<TAB>password<TAB>entitlements (comma list, as the login result carries them).
//                  Unknown users and wrong passwords are refused; nobody else gets in.
//   SYMBOL.csv     the daily bars of a symbol: Date[,Time],Open,High,Low,Close,Volume[,OpenInt] (a header line is skipped).
//   SYMBOL.minute.csv  its minute bars, same format with the time column.
//   LIST.txt       a start list named LIST: one symbol a line. Without start lists a scan runs over every symbol held.
//   version.txt    optional: "latest required" API versions (default 1.1.65.0 1.1.0.0).
// A scan (the OmniScript XML of a scan list) keeps the symbols of its start lists whose last daily bar passes every range
// rule (types 5 lower only, 6 upper only, 7 both: field between lowerValue and upperValue). Other rule types (formulas,
// patterns) are not evaluated here: the scan fails with a message saying so. Field values come from the last two daily
// bars: Last/Close, Open, High, Low, Volume, PrevClose, Change, %Change (the change in percent, named as the program names it), TradeTime,
// Halted (always false), EnteredAt (the last bar's date), Name (from names.txt: SYMBOL<TAB>name a line, optional). The matching symbols go to the
// client in one ScanProgress callback (a DataTable of the session's columns) before the scan's result returns.
// A scan the client asks to run on the server is followed until it unsubscribes: when the folder's files change (checked
// each second), the server scans again and sends ScanSymbolAdded for each symbol that entered the result (the values of
// the session's columns that it has), ScanSymbolRemoved for each that left it (with its last bar's date) and one
// DataFieldsChanged with the changed values of the symbols that stayed.
// Refusals and failures come back as SOAP faults (FaultException with the reason): Mono cannot serialize a FaultException
// inside a result (its FaultException.GetObjectData is not implemented), so results never carry one.
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.IO;
using System.Linq;
using System.ServiceModel;
using System.Xml;
using LanraFen;
using NDS;

namespace LanraFenServer
{
    /// <summary>The server side of ILanraFenerver: the same operations, answered synchronously.</summary>
    [ServiceContract(Name = "ILanraFenerver", CallbackContract = typeof(ILanraFenerverCallback), SessionMode = SessionMode.Required)]
    public interface IScanService
    {
        [OperationContract]
        bool Connect(out string latestAPIVersion, out string requiredAPIVersion);
        [OperationContract]
        void ImAlive();
        [OperationContract]
        [DataContractFormat]
        LoginResult Login(byte[] anDalrizaID, byte[] anPassword, string sUserName, string sProduct, string sProductVersion,
            string sProtocolVersion, string sOSVersion, string sReserved);
        [OperationContract]
        [DataContractFormat]
        ScanListResult Scan(string scanListXml, bool runOnServer);
        [OperationContract]
        [DataContractFormat]
        ScanResult UnsubscribeFromScan(long scanId);
        [OperationContract]
        [DataContractFormat]
        ScanResult SetDataColumns(long scanId, string columns, bool refresh);
        [OperationContract]
        [DataContractFormat]
        ScanResult AddDataColumns(long scanId, string columns, bool refresh);
        [OperationContract]
        [DataContractFormat]
        ScanResult RemoveDataColumns(long scanId, string columns);
        [OperationContract]
        [DataContractFormat]
        ScanResult UpdateDataFields(string symbols, short[] fields);
        [OperationContract]
        bool Disconnect();
        [OperationContract]
        [DataContractFormat]
        HistoryResult GetHistory(string symbol, int periodicity, int compression, int numRec, DateTime startDate, DateTime endDate,
            bool allSessions, string sReserved);
    }

    /// <summary>One bar of a symbol's file.</summary>
    public class Bar
    {
        public DateTime Date;
        public float Open, High, Low, Close, Volume, OpenInt;
    }

    /// <summary>The folder the server answers from.</summary>
    public static class Store
    {
        public static string Folder;

        public static readonly ScanDataColumn[] Columns = new ScanDataColumn[] {
            Column(enuFieldId.enuSymbol, "Symbol", enuScanDataType.String),
            Column(enuFieldId.enuTradeTime, "TradeTime", enuScanDataType.DateTime),
            Column(enuFieldId.enuLast, "Last", enuScanDataType.Double),
            Column(enuFieldId.enuOpen, "Open", enuScanDataType.Double),
            Column(enuFieldId.enuHigh, "High", enuScanDataType.Double),
            Column(enuFieldId.enuLow, "Low", enuScanDataType.Double),
            Column(enuFieldId.enuClose, "Close", enuScanDataType.Double),
            Column(enuFieldId.enuPrevClose, "PrevClose", enuScanDataType.Double),
            Column(enuFieldId.enuChange, "Change", enuScanDataType.Double),
            Column(enuFieldId.enuChangePct, "%Change", enuScanDataType.Double),
            Column(enuFieldId.enuVolume, "Volume", enuScanDataType.Double),
            Column(enuFieldId.enuTradingHalted, "Halted", enuScanDataType.Boolean),
            Column(enuFieldId.enuEnteredAt, "EnteredAt", enuScanDataType.DateTime),
            Column(enuFieldId.enuName, "Name", enuScanDataType.String) };

        private static ScanDataColumn Column(enuFieldId id, string name, enuScanDataType type)
        {
            ScanDataColumn c = new ScanDataColumn();
            c.Id = (short)id;
            c.Name = name;
            c.Description = name;
            c.Category = "Quote";
            c.Type = type;
            c.DisplayOrder = c.Id;
            c.DisplayWidth = 60;
            return c;
        }

        /// <summary>A column by id or by name (any case); null when the server has none such.</summary>
        public static ScanDataColumn FindColumn(string idOrName)
        {
            short id;
            if (short.TryParse(idOrName, out id))
                return Columns.FirstOrDefault(c => c.Id == id);
            return Columns.FirstOrDefault(c => string.Equals(c.Name, idOrName.Trim(), StringComparison.OrdinalIgnoreCase));
        }

        /// <summary>The user's line of users.txt when the password matches, else null.</summary>
        public static string[] FindUser(string user, string password)
        {
            string file = Path.Combine(Folder, "users.txt");
            if (!File.Exists(file))
                return null;
            foreach (string line in File.ReadAllLines(file))
            {
                string[] f = line.Split('\t');
                if (f.Length >= 2 && f[0] == user && f[1] == password)
                    return f;
            }
            return null;
        }

        public static string[] Versions()
        {
            string file = Path.Combine(Folder, "version.txt");
            if (File.Exists(file))
            {
                string[] v = File.ReadAllText(file).Split(new char[] { ' ', '\t', '\r', '\n' }, StringSplitOptions.RemoveEmptyEntries);
                if (v.Length >= 2)
                    return v;
            }
            return new string[] { "1.1.65.0", "1.1.0.0" };
        }

        /// <summary>The names, times and sizes of the folder's files: it changes when a file does.</summary>
        public static string FilesStamp()
        {
            return string.Join("|", Directory.GetFiles(Folder).OrderBy(f => f, StringComparer.Ordinal)
                .Select(f => f + "," + File.GetLastWriteTimeUtc(f).Ticks + "," + new FileInfo(f).Length));
        }

        public static List<string> AllSymbols()
        {
            return Directory.GetFiles(Folder, "*.csv").Select(f => Path.GetFileName(f))
                .Where(f => f.IndexOf('.') == f.Length - 4).Select(f => f.Substring(0, f.Length - 4).ToUpperInvariant())
                .OrderBy(s => s, StringComparer.Ordinal).ToList();
        }

        public static List<string> ListSymbols(string listName)
        {
            string file = Path.Combine(Folder, listName + ".txt");
            if (!File.Exists(file))
                throw new FaultException("Start list not found: " + listName);
            return File.ReadAllLines(file).Select(s => s.Trim().ToUpperInvariant()).Where(s => s.Length > 0).ToList();
        }

        /// <summary>The bars of a file in date order; an empty list when the file does not exist.</summary>
        public static List<Bar> ReadBars(string symbol, bool minutes)
        {
            List<Bar> bars = new List<Bar>();
            string file = Path.Combine(Folder, symbol + (minutes ? ".minute.csv" : ".csv"));
            if (!File.Exists(file))
                return bars;
            foreach (string line in File.ReadAllLines(file))
            {
                string[] f = line.Split(',');
                DateTime date;
                if (f.Length < 6 || !DateTime.TryParse(f[0], CultureInfo.InvariantCulture, DateTimeStyles.None, out date))
                    continue;
                int i = 1;
                TimeSpan time;
                if (f[1].Contains(":") && TimeSpan.TryParse(f[1], CultureInfo.InvariantCulture, out time))
                {
                    date = date.Add(time);
                    i = 2;
                }
                Bar b = new Bar();
                b.Date = date;
                b.Open = Num(f[i]);
                b.High = Num(f[i + 1]);
                b.Low = Num(f[i + 2]);
                b.Close = Num(f[i + 3]);
                b.Volume = Num(f[i + 4]);
                b.OpenInt = f.Length > i + 5 ? Num(f[i + 5]) : 0;
                bars.Add(b);
            }
            return bars.OrderBy(b => b.Date).ToList();
        }

        private static float Num(string s)
        {
            return float.Parse(s, CultureInfo.InvariantCulture);
        }

        /// <summary>The symbol's name from names.txt (SYMBOL<TAB>name a line); DBNull where it has none.</summary>
        private static object Name(string symbol)
        {
            string file = Path.Combine(Folder, "names.txt");
            if (File.Exists(file))
                foreach (string line in File.ReadAllLines(file))
                {
                    string[] parts = line.Split('\t');
                    if (parts.Length > 1 && string.Equals(parts[0].Trim(), symbol, StringComparison.OrdinalIgnoreCase))
                        return parts[1].Trim();
                }
            return DBNull.Value;
        }

        /// <summary>A field's value for a symbol from its last two daily bars; DBNull where it has none.</summary>
        public static object FieldValue(string symbol, List<Bar> bars, short id)
        {
            if ((enuFieldId)id == enuFieldId.enuSymbol)
                return symbol;
            if ((enuFieldId)id == enuFieldId.enuName)
                return Name(symbol);
            if (bars.Count == 0)
                return DBNull.Value;
            Bar last = bars[bars.Count - 1];
            Bar prev = bars.Count > 1 ? bars[bars.Count - 2] : null;
            switch ((enuFieldId)id)
            {
                case enuFieldId.enuTradeTime: return last.Date;
                // The files hold no trading halts; a symbol in a scan's result entered it on its last bar.
                case enuFieldId.enuTradingHalted: return false;
                case enuFieldId.enuEnteredAt: return last.Date;
                case enuFieldId.enuLast:
                case enuFieldId.enuClose: return (double)last.Close;
                case enuFieldId.enuOpen: return (double)last.Open;
                case enuFieldId.enuHigh: return (double)last.High;
                case enuFieldId.enuLow: return (double)last.Low;
                case enuFieldId.enuVolume: return (double)last.Volume;
                case enuFieldId.enuPrevClose: return prev == null ? (object)DBNull.Value : (double)prev.Close;
                case enuFieldId.enuChange: return prev == null ? (object)DBNull.Value : Math.Round((double)last.Close - prev.Close, 4);
                case enuFieldId.enuChangePct:
                    return prev == null || prev.Close == 0 ? (object)DBNull.Value : Math.Round(((double)last.Close - prev.Close) / prev.Close * 100.0, 4);
            }
            return DBNull.Value;
        }
    }

    /// <summary>One client session: its login, its columns and the scans it follows.</summary>
    [ServiceBehavior(InstanceContextMode = InstanceContextMode.PerSession, ConcurrencyMode = ConcurrencyMode.Multiple, IncludeExceptionDetailInFaults = true)]
    public class ScanService : IScanService
    {
        private string m_user;
        private List<short> m_columns = new List<short>(new short[] { (short)enuFieldId.enuSymbol, (short)enuFieldId.enuTradeTime,
            (short)enuFieldId.enuLast, (short)enuFieldId.enuChangePct, (short)enuFieldId.enuVolume });
        // The followed scans: their OmniScript and the values of the session's columns of each symbol of their last result.
        private Dictionary<long, XmlElement> m_scans = new Dictionary<long, XmlElement>();
        private Dictionary<long, Dictionary<string, object[]>> m_results = new Dictionary<long, Dictionary<string, object[]>>();
        private ILanraFenerverCallback m_callback;
        private System.Threading.Timer m_watch;
        private string m_files;

        public bool Connect(out string latestAPIVersion, out string requiredAPIVersion)
        {
            string[] v = Store.Versions();
            latestAPIVersion = v[0];
            requiredAPIVersion = v[1];
            return true;
        }

        public void ImAlive()
        {
        }

        public LoginResult Login(byte[] anDalrizaID, byte[] anPassword, string sUserName, string sProduct, string sProductVersion,
            string sProtocolVersion, string sOSVersion, string sReserved)
        {
            LoginResult result = new LoginResult();
            string user = OSUtility.modEncryptUtils.DecryptTripleDES(anDalrizaID);
            string password = OSUtility.modEncryptUtils.DecryptTripleDES(anPassword);
            string[] entry = Store.FindUser(user, password);
            if (entry == null)
            {
                Console.WriteLine("Login refused: {0}", user);
                throw new FaultException("Invalid user name or password.");
            }
            m_user = user;
            Console.WriteLine("Login: {0} ({1} {2})", user, sProduct, sProductVersion);
            result.Succeeded = true;
            result.ServerVersion = Store.Versions()[0];
            result.Entitlements = entry.Length > 2 ? entry[2] : string.Empty;
            result.MinListUpdateInterval = 60;
            result.MaxSimultaneousLists = 10;
            result.DataColumns = Store.Columns.ToList();
            result.EnabledPatterns = new List<PatternInfo>();
            DateTime tape = DateTime.MinValue;
            foreach (string s in Store.AllSymbols())
            {
                List<Bar> bars = Store.ReadBars(s, false);
                if (bars.Count > 0 && bars[bars.Count - 1].Date > tape)
                    tape = bars[bars.Count - 1].Date;
            }
            result.Reserved = tape == DateTime.MinValue ? string.Empty : OSUtility.modDBUtils.DateFormatToUS(tape);
            return result;
        }

        private void CheckLogin()
        {
            if (m_user == null)
                throw new FaultException("Not logged in.");
        }

        public ScanListResult Scan(string scanListXml, bool runOnServer)
        {
            ScanListResult result = new ScanListResult();
            CheckLogin();
            XmlDocument doc = new XmlDocument();
            doc.LoadXml(scanListXml);
            XmlElement script = (XmlElement)doc.SelectSingleNode("OmniScript");
            if (script == null)
                throw new FaultException("Not a scan list.");
            result.ListId = long.Parse(script.GetAttribute("id"), CultureInfo.InvariantCulture);
            Dictionary<string, List<Bar>> bars;
            List<string> symbols = Evaluate(script, result, out bars);

            DataTable table = new DataTable("Symbols");
            short[] columns;
            lock (m_columns)
                columns = m_columns.ToArray();
            foreach (short id in columns)
            {
                ScanDataColumn c = Store.FindColumn(id.ToString());
                table.Columns.Add(c.Name, c.SystemType);
            }
            Dictionary<string, object[]> values = FieldValues(symbols, bars, columns);
            foreach (string s in symbols)
                table.Rows.Add(values[s]);

            if (runOnServer)
                lock (m_scans)
                {
                    m_scans[result.ListId] = script;
                    m_results[result.ListId] = values;
                    m_callback = OperationContext.Current.GetCallbackChannel<ILanraFenerverCallback>();
                    if (m_watch == null)
                    {
                        m_files = Store.FilesStamp();
                        m_watch = new System.Threading.Timer(Watch, null, 1000, 1000);
                    }
                }
            result.SymbolsCount = symbols.Count;
            result.Succeeded = true;
            Console.WriteLine("Scan {0} '{1}': {2} symbols", result.ListId, script.GetAttribute("name"), symbols.Count);
            OperationContext.Current.GetCallbackChannel<ILanraFenerverCallback>().ScanProgress(result.ListId, table, 1.0f);
            return result;
        }

        /// <summary>The symbols of the scan's start lists (all symbols where it names none) that pass its rules, with their bars.</summary>
        private static List<string> Evaluate(XmlElement script, ScanListResult result, out Dictionary<string, List<Bar>> bars)
        {
            result.StartListCounts = new Dictionary<long, int>();
            result.CriteriaCounts = new List<int>();

            List<string> symbols = new List<string>();
            foreach (XmlElement start in script.SelectNodes("StartLists/StartList"))
            {
                List<string> list = Store.ListSymbols(start.GetAttribute("listName"));
                long startId;
                long.TryParse(start.GetAttribute("listID"), NumberStyles.Integer, CultureInfo.InvariantCulture, out startId);
                result.StartListCounts[startId] = list.Count;
                symbols.AddRange(list.Where(s => !symbols.Contains(s)));
            }
            if (script.SelectNodes("StartLists/StartList").Count == 0)
                symbols = Store.AllSymbols();

            Dictionary<string, List<Bar>> read = symbols.ToDictionary(s => s, s => Store.ReadBars(s, false));
            foreach (XmlElement rule in script.SelectNodes("CriteriaRules/CriteriaRule"))
            {
                symbols = symbols.Where(s => Passes(rule, s, read[s])).ToList();
                result.CriteriaCounts.Add(symbols.Count);
            }
            bars = read;
            return symbols;
        }

        /// <summary>The values of the columns of each symbol, from its bars.</summary>
        private static Dictionary<string, object[]> FieldValues(List<string> symbols, Dictionary<string, List<Bar>> bars, short[] columns)
        {
            return symbols.ToDictionary(s => s, s => columns.Select(id => Store.FieldValue(s, bars[s], id)).ToArray());
        }

        /// <summary>Scans the followed scans again when the folder's files changed and sends the client what changed.</summary>
        private void Watch(object state)
        {
            lock (m_scans)
            {
                string files = Store.FilesStamp();
                if (files == m_files)
                    return;
                m_files = files;
                short[] columns;
                lock (m_columns)
                    columns = m_columns.ToArray();
                Dictionary<string, SymbolDataFieldUpdates> changed = new Dictionary<string, SymbolDataFieldUpdates>();
                try
                {
                    foreach (long scanId in m_scans.Keys.ToList())
                    {
                        Dictionary<string, List<Bar>> bars;
                        List<string> symbols = Evaluate(m_scans[scanId], new ScanListResult(), out bars);
                        Dictionary<string, object[]> before = m_results[scanId];
                        Dictionary<string, object[]> now = FieldValues(symbols, bars, columns);
                        m_results[scanId] = now;
                        foreach (string s in before.Keys.Where(s => !now.ContainsKey(s)))
                        {
                            List<Bar> last = Store.ReadBars(s, false);
                            Console.WriteLine("Scan {0}: {1} removed", scanId, s);
                            m_callback.ScanSymbolRemoved(scanId, s, last.Count > 0 ? last[last.Count - 1].Date : DateTime.Now);
                        }
                        foreach (KeyValuePair<string, object[]> entry in now)
                        {
                            object[] old;
                            if (!before.TryGetValue(entry.Key, out old))
                            {
                                int[] held = Enumerable.Range(0, columns.Length).Where(i => entry.Value[i] != DBNull.Value).ToArray();
                                Console.WriteLine("Scan {0}: {1} added", scanId, entry.Key);
                                m_callback.ScanSymbolAdded(scanId, held.Select(i => entry.Value[i]).ToArray(), held.Select(i => columns[i]).ToArray());
                                continue;
                            }
                            for (int i = 0; i < columns.Length && i < old.Length; i++)
                                if (!Equals(old[i], entry.Value[i]) && entry.Value[i] != DBNull.Value)
                                {
                                    if (!changed.ContainsKey(entry.Key))
                                        changed[entry.Key] = new SymbolDataFieldUpdates(entry.Key, columns.Length);
                                    if (!changed[entry.Key].FieldUpdates.Any(u => u.Id == columns[i]))
                                        changed[entry.Key].FieldUpdates.Add(new DataFieldUpdate(columns[i], entry.Value[i]));
                                }
                        }
                    }
                    if (changed.Count > 0)
                    {
                        Console.WriteLine("Fields changed: {0}", string.Join(",", changed.Keys));
                        m_callback.DataFieldsChanged(changed.Values.ToList());
                    }
                }
                catch (Exception ex)
                {
                    // The client is gone (or a scan failed): the session follows nothing more.
                    Console.WriteLine("Rescan stopped: {0}", ex.Message);
                    StopFollowing();
                }
            }
        }

        private void StopFollowing()
        {
            lock (m_scans)
            {
                if (m_watch != null)
                    m_watch.Dispose();
                m_watch = null;
                m_scans.Clear();
                m_results.Clear();
            }
        }

        private static bool Passes(XmlElement rule, string symbol, List<Bar> bars)
        {
            int type = int.Parse(rule.GetAttribute("type"), CultureInfo.InvariantCulture);
            if (type == 1)          // blank rule
                return true;
            if (type < 5 || type > 7)
                throw new FaultException("This server evaluates range rules only; rule '" + rule.GetAttribute("name") + "' is of type " + type + ".");
            ScanDataColumn column = Store.FindColumn(rule.GetAttribute("field"));
            if (column == null || !column.IsNumeric())
                throw new FaultException("Unknown field: " + rule.GetAttribute("field"));
            object value = Store.FieldValue(symbol, bars, column.Id);
            if (value == DBNull.Value)
                return false;
            double v = Convert.ToDouble(value);
            if ((type == 5 || type == 7) && v < double.Parse(rule.GetAttribute("lowerValue"), CultureInfo.InvariantCulture))
                return false;
            if ((type == 6 || type == 7) && v > double.Parse(rule.GetAttribute("upperValue"), CultureInfo.InvariantCulture))
                return false;
            return true;
        }

        public ScanResult UnsubscribeFromScan(long scanId)
        {
            lock (m_scans)
            {
                m_scans.Remove(scanId);
                m_results.Remove(scanId);
            }
            return Done(scanId);
        }

        public ScanResult SetDataColumns(long scanId, string columns, bool refresh)
        {
            return ChangeColumns(scanId, columns, true, false);
        }

        public ScanResult AddDataColumns(long scanId, string columns, bool refresh)
        {
            return ChangeColumns(scanId, columns, false, false);
        }

        public ScanResult RemoveDataColumns(long scanId, string columns)
        {
            return ChangeColumns(scanId, columns, false, true);
        }

        /// <summary>The session's columns (for every scan it runs), given as ids or names separated by commas.</summary>
        private ScanResult ChangeColumns(long scanId, string columns, bool replace, bool remove)
        {
            List<short> ids = new List<short>();
            foreach (string item in columns.Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries))
            {
                ScanDataColumn c = Store.FindColumn(item);
                if (c == null)
                    throw new FaultException("Unknown data column: " + item);
                ids.Add(c.Id);
            }
            lock (m_columns)
            {
                if (replace)
                    m_columns.Clear();
                if (remove)
                    m_columns.RemoveAll(id => ids.Contains(id) && id != (short)enuFieldId.enuSymbol);
                else
                    m_columns.AddRange(ids.Where(id => !m_columns.Contains(id)));
                if (!m_columns.Contains((short)enuFieldId.enuSymbol))
                    m_columns.Insert(0, (short)enuFieldId.enuSymbol);
            }
            return Done(scanId);
        }

        /// <summary>Sends the current values of the fields of the symbols (comma list) through DataFieldsChanged.</summary>
        public ScanResult UpdateDataFields(string symbols, short[] fields)
        {
            List<SymbolDataFieldUpdates> updates = new List<SymbolDataFieldUpdates>();
            foreach (string s in symbols.Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries))
            {
                string symbol = s.Trim().ToUpperInvariant();
                List<Bar> bars = Store.ReadBars(symbol, false);
                SymbolDataFieldUpdates u = new SymbolDataFieldUpdates(symbol, fields.Length);
                foreach (short id in fields)
                {
                    object value = Store.FieldValue(symbol, bars, id);
                    if (value != DBNull.Value)
                        u.FieldUpdates.Add(new DataFieldUpdate(id, value));
                }
                updates.Add(u);
            }
            OperationContext.Current.GetCallbackChannel<ILanraFenerverCallback>().DataFieldsChanged(updates);
            return Done(0);
        }

        public bool Disconnect()
        {
            Console.WriteLine("Disconnect: {0}", m_user);
            m_user = null;
            StopFollowing();
            return true;
        }

        /// <summary>
        /// Daily (periodicity 2) or minute (1) bars of the symbol between the dates (a MinValue bound is open), the last
        /// numRec of them, each compression bars joined into one.
        /// </summary>
        public HistoryResult GetHistory(string symbol, int periodicity, int compression, int numRec, DateTime startDate, DateTime endDate,
            bool allSessions, string sReserved)
        {
            CheckLogin();
            if (periodicity != 1 && periodicity != 2)
                throw new FaultException("Periodicity not served: " + periodicity);
            List<Bar> bars = Store.ReadBars(symbol.ToUpperInvariant(), periodicity == 1)
                .Where(b => (startDate == DateTime.MinValue || b.Date >= startDate) && (endDate == DateTime.MinValue || b.Date <= endDate)).ToList();
            List<NDSOHLCBar> joined = new List<NDSOHLCBar>();
            int n = Math.Max(1, compression);
            List<Bar> part = new List<Bar>();
            foreach (Bar b in bars)
            {
                // minute bars do not join across days
                if (part.Count == n || (part.Count > 0 && periodicity == 1 && b.Date.Date != part[0].Date.Date))
                {
                    joined.Add(Join(part));
                    part = new List<Bar>();
                }
                part.Add(b);
            }
            if (part.Count > 0)
                joined.Add(Join(part));
            if (numRec > 0 && joined.Count > numRec)
                joined = joined.Skip(joined.Count - numRec).ToList();
            HistoryResult result = new HistoryResult(joined.Count);
            result.History.AddRange(joined);
            return result;
        }

        private static NDSOHLCBar Join(List<Bar> part)
        {
            return new NDSOHLCBar(part[0].Date, part[0].Open, part.Max(b => b.High), part.Min(b => b.Low),
                part[part.Count - 1].Close, part.Sum(b => b.Volume), part[part.Count - 1].OpenInt);
        }

        private static ScanResult Done(long scanId)
        {
            ScanResult r = new ScanResult(true, null);
            r.ListId = scanId;
            return r;
        }
    }

    public static class Program
    {
        /// <summary>Opens the service at net.tcp://127.0.0.1:port/LanraFen/tcp on the files of the folder.</summary>
        public static ServiceHost Start(string folder, int port)
        {
            Store.Folder = Path.GetFullPath(folder);
            NetTcpBinding binding = new NetTcpBinding(SecurityMode.None);
            binding.MaxReceivedMessageSize = 16 * 1024 * 1024;
            binding.ReaderQuotas.MaxStringContentLength = 16 * 1024 * 1024;
            binding.ReaderQuotas.MaxArrayLength = 16 * 1024 * 1024;
            ServiceHost host = new ServiceHost(typeof(ScanService));
            host.AddServiceEndpoint(typeof(IScanService), binding, string.Format("net.tcp://127.0.0.1:{0}/LanraFen/tcp", port));
            host.Open();
            return host;
        }

        public static int Main(string[] args)
        {
            if (args.Length < 2 || !Directory.Exists(args[0]))
            {
                Console.Error.WriteLine("usage: LanraFenServer.exe <folder> <port>");
                return 2;
            }
            Start(args[0], int.Parse(args[1], CultureInfo.InvariantCulture));
            Console.WriteLine("Scan server on net.tcp://127.0.0.1:{0}/LanraFen/tcp, files of {1}", args[1], Store.Folder);
            while (true)
                System.Threading.Thread.Sleep(1000);
        }
    }
}
