/*
 * Wraps two automation objects, each created late-bound by ProgID, in classes that COM clients and
 * .NET code can call through fixed dispatch interfaces. Each class holds one private reference,
 * set in its constructor. Nearly every member passes its arguments to the matching member of that
 * reference and returns the result unchanged. A few members adapt the call: ActiveChartHandle
 * reads a handle from a window-info object, OpenProfile, CloseOT and RunToDo add fixed arguments,
 * OTInitialized keeps one of two status flags, and the array methods pass a local copy of the
 * array reference. Callers construct, then call, then Dispose, after which a class holds no inner
 * object.
 */
using System;
using System.Runtime.InteropServices;
using Microsoft.VisualBasic;
using OTBase2010;

namespace OTControl2010
{

    /// <summary>
    /// ClassInterfaceType.None stops the runtime from generating a class interface. COM clients
    /// therefore see only the members declared on the interfaces the class implements, here
    /// _CCTRLLanbeTro and IDisposable.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None), Guid("BC4FD5DB-0F15-427B-8E8C-0B97F4FAAE1C")]
    [ComClass("BC4FD5DB-0F15-427B-8E8C-0B97F4FAAE1C", "BC4FD5DB-0F15-427B-8E8C-0B97F4FAAE1C")]
    public class CCTRLLanbeTro : CCTRLLanbeTro._CCTRLLanbeTro, System.IDisposable
    {

        /// <summary>
        /// Late-bound COM clients dispatch on these DispId numbers. Changing or reusing one changes
        /// which member an existing caller reaches, so a new member needs a number no other member
        /// uses.
        /// </summary>
        [ComVisible(true), Guid("BC4FD5DB-0F15-427B-8E8C-0B97F4FAAE1C")]
        public interface _CCTRLLanbeTro
        {

            [DispId(1)]
            void Dispose();
            [DispId(2)]
            void OpenProfile(string sProfileName);
            [DispId(3)]
            void CloseProfile();
            [DispId(4)]
            void AddSignalToChart(string sSymbol, enuPeriodicity nPeriodicity, short nCompression, System.DateTime dSigDate, enuSignals nSignal);
            [DispId(5)]
            bool AddSymbol(string sSymbol, string sCountry, string sExchange, enuSymbolType nSymbolType);
            [DispId(6)]
            System.DateTime MakeTradeDate(System.DateTime dDate);
            [DispId(7)]
            System.DateTime PrevTradeDate(System.DateTime dDate);
            [DispId(8)]
            System.DateTime NextTradeDate(System.DateTime dCurrentDate);
            [DispId(9)]
            void CloseCharts();
            [DispId(10)]
            void DisableFLFilter(int nNumProfiles, ref string[] asProfiles);
            [DispId(11)]
            void EnableFLFilter(int nNumProfiles, ref string[] asProfiles);
            [DispId(12)]
            string GetRTField(string sSymbol, enuField nFieldID);
            [DispId(13)]
            void PeriodicityCompression(enuPeriodicity nPeriodicity, short nCompression);
            [DispId(14)]
            void ReplaceChart(string sSymbol, bool bRequireInProfile, bool bAddIfNotInProfile);
            /// <summary>
            /// The four enuCheckState values are a type nested in IOTLanbeTro, and the
            /// implementation passes them through unchanged.
            /// </summary>
            [DispId(15)]
            void RunAutoMode(int nNumProfiles, ref string[] asProfiles, IOTLanbeTro.enuCheckState nCollectData, IOTLanbeTro.enuCheckState nUpdatePortfolio, IOTLanbeTro.enuCheckState nAnalyze, IOTLanbeTro.enuCheckState nOptionAsNeeded);
            [DispId(16)]
            void SetDataService(string sServiceID, string sUserName, string sPassword, bool bEndOfDay, bool bIntraday, bool bRealtime, short nTab);
            [DispId(17)]
            void SetupChart(string sFont, float fFontSize, enuChartType nChartType, enuChartColorScheme nColorScheme, int lWidth, int lHeight);
            [DispId(18)]
            void CloseOT();
            [DispId(19)]
            int ActiveChartHandle { get; }
            [DispId(20)]
            short ChartBars { get; set; }

            [DispId(21)]
            System.DateTime ChartDate { get; set; }
            [DispId(22)]
            short Compression { get; }
            [DispId(23)]
            bool FLVisible { get; set; }

            /// <summary>
            /// The getter and setter both carry DispId 25. Keep the two numbers equal when
            /// renumbering so they stay paired.
            /// </summary>
            [DispId(25)]
            string get_IniFile(string sFile, string sSection, string sItem);
            [DispId(25)]
            void set_IniFile(string sFile, string sSection, string sItem, string sValue);

            [DispId(26)]
            System.DateTime get_LastDPDate(string sSymbol, enuPeriodicity nPeriodicity, short nCompression);
            [DispId(27)]
            enuMode Mode { get; set; }
            [DispId(28)]
            enuPeriodicity Periodicity { get; }
            [DispId(29)]
            System.DateTime ProfileDate { get; }
            [DispId(30)]
            bool get_SymbolExists(string sSymbol);
            [DispId(31)]
            string AppPath { get; }
            [DispId(32)]
            short Version { get; }
            [DispId(33)]
            bool Initialized { get; }
            [DispId(34)]
            int CommandCount { get; }
        }

        /// <summary>
        /// This is the class's only state. The constructor sets it, Dispose clears it, and every
        /// forwarding member uses it without a null check.
        /// </summary>
        private IOTLanbeTro moLanbeTro;

        public CCTRLLanbeTro()
        {
            // CreateObject resolves the ProgID through the registry and throws if it is not
            // registered. The explicit cast then throws InvalidCastException if the object does
            // not implement IOTLanbeTro, so a failed construction leaves no usable instance.
            moLanbeTro = (IOTLanbeTro)Interaction.CreateObject("OT2010.CCTRLLanbeTro");
        }

        /// <summary>
        /// Only drops the reference and makes no call on the inner object, so nothing is closed or
        /// saved by it. A second call is harmless because it just assigns null again.
        /// </summary>
        public void Dispose()
        {
            moLanbeTro = null;
            System.GC.SuppressFinalize(this);
        }

        /// <summary>
        /// The COM entry at DispId 1 and IDisposable.Dispose both route to the public Dispose. A
        /// COM client and a using block therefore run the same code.
        /// </summary>
        void _CCTRLLanbeTro.Dispose()
        {
            this.Dispose();
        }
        void System.IDisposable.Dispose()
        {
            Dispose();
        }

        /// <summary>
        /// Unlike the other properties, this one does more than forward. It asks for the main
        /// chart's window details and reads the handle from them.
        /// </summary>
        public int ActiveChartHandle
        {
            get
            {
                // Starts at 0, which is the value callers get when no window-info object comes
                // back.
                int rn_ActiveChartHandle = default;
                IWindowInfo lo_WindowInfo = null;
                // MainChartDetails fills lo_WindowInfo through the ref parameter and may leave it
                // null.
                moLanbeTro.MainChartDetails(ref lo_WindowInfo);

                // "is object" is a null test. Only a non-null window-info supplies the handle;
                // otherwise the 0 set above is returned.
                if ((lo_WindowInfo is object))
                {
                    rn_ActiveChartHandle = lo_WindowInfo.Handle;
                }
                
                return rn_ActiveChartHandle;
            }
        }

        public void AddSignalToChart(string sSymbol, enuPeriodicity nPeriodicity, short nCompression, System.DateTime dSigDate, enuSignals nSignal)
        {
            moLanbeTro.AddSignalToChart(sSymbol, nPeriodicity, nCompression, dSigDate, nSignal);
        }

        public bool AddSymbol(string sSymbol, string sCountry, string sExchange, enuSymbolType nSymbolType)
        {
            return moLanbeTro.AddSymbol(sSymbol, sCountry, sExchange, nSymbolType);
        }

        public void CloseCharts()
        {
            moLanbeTro.CloseCharts();
        }

        public void CloseOT()
        {
            // Calls the inner CloseOT with no arguments. CCTRLWalkForward.CloseOT differs: it
            // passes a shutdown method.
            moLanbeTro.CloseOT();
        }

        public void CloseProfile()
        {
            moLanbeTro.CloseProfile();
        }

        public short ChartBars
        {
            get
            {
                return moLanbeTro.ChartBars;
            }

            set
            {
                moLanbeTro.ChartBars = value;
            }
        }

        public System.DateTime ChartDate
        {
            get
            {
                return moLanbeTro.ChartDate;
            }

            set
            {
                moLanbeTro.ChartDate = value;
            }
        }

        public short Compression
        {
            get
            {
                return moLanbeTro.Compression;
            }
        }

        public void DisableFLFilter(int nNumProfiles, ref string[] asProfiles)
        {
            // Only the array reference is copied into the local. If the inner call assigns a new
            // array to its ref parameter, the caller's asProfiles still points at the original
            // array.
            string[] asProfilesCopy = asProfiles;
            moLanbeTro.DisableFLFilter(nNumProfiles, ref asProfilesCopy);
        }

        public void EnableFLFilter(int nNumProfiles, ref string[] asProfiles)
        {
            // Same copy as in DisableFLFilter: a replacement array from the inner call does not
            // reach the caller.
            string[] asProfilesCopy = asProfiles;
            moLanbeTro.EnableFLFilter(nNumProfiles, ref asProfilesCopy);
        }

        public bool FLVisible
        {
            get
            {
                return moLanbeTro.FLVisible;
            }

            set
            {
                moLanbeTro.FLVisible = value;
            }
        }

        /// <summary>
        /// Not declared on _CCTRLLanbeTro, so it is only reachable from .NET callers, not
        /// through the COM dispatch interface.
        /// </summary>
        public object get_GetField(string sSymbol, string sField)
        {
            return moLanbeTro.get_GetField(sSymbol, sField);
        }

        public string get_IniFile(string sFile, string sSection, string sItem)
        {
            return moLanbeTro.get_IniFile(sFile, sSection, sItem);
        }
        public void set_IniFile(string sFile, string sSection, string sItem, string sValue)
        {
            moLanbeTro.set_IniFile(sFile, sSection, sItem, sValue);
        }

        public string GetRTField(string sSymbol, enuField nFieldID)
        {
            return moLanbeTro.GetRTField(sSymbol, nFieldID);
        }

        public System.DateTime get_LastDPDate(string sSymbol, enuPeriodicity nPeriodicity, short nCompression)
        {
            return moLanbeTro.get_LastDPDate(sSymbol, nPeriodicity, nCompression);
        }

        /// <summary>
        /// MakeTradeDate, PrevTradeDate and NextTradeDate add no date logic here. The result
        /// depends entirely on the inner object's handling of the given date.
        /// </summary>
        public System.DateTime MakeTradeDate(System.DateTime dDate)
        {
            return moLanbeTro.MakeTradeDate(dDate);
        }

        public enuMode Mode
        {
            get
            {
                return moLanbeTro.Mode;
            }

            set
            {
                moLanbeTro.Mode = value;
            }
        }

        public System.DateTime NextTradeDate(System.DateTime dCurrentDate)
        {
            return moLanbeTro.NextTradeDate(dCurrentDate);
        }

        public void OpenProfile(string sProfileName)
        {
            // The inner OpenProfile's flags (read-only, silent, ask about auto-trading) are always
            // false here.
            moLanbeTro.OpenProfile(sProfileName, false, false, false);
        }

        public enuPeriodicity Periodicity
        {
            get
            {
                return moLanbeTro.Periodicity;
            }
        }

        public void PeriodicityCompression(enuPeriodicity nPeriodicity, short nCompression)
        {
            moLanbeTro.PeriodicityCompression(nPeriodicity, nCompression);
        }

        public System.DateTime ProfileDate
        {
            get
            {
                return moLanbeTro.ProfileDate;
            }
        }

        public System.DateTime PrevTradeDate(System.DateTime dDate)
        {
            return moLanbeTro.PrevTradeDate(dDate);
        }

        public void ReplaceChart(string sSymbol, bool bRequireInProfile, bool bAddIfNotInProfile)
        {
            moLanbeTro.ReplaceChart(sSymbol, bRequireInProfile, bAddIfNotInProfile);
        }

        public void RunAutoMode(int nNumProfiles, ref string[] asProfiles, IOTLanbeTro.enuCheckState nCollectData, IOTLanbeTro.enuCheckState nUpdatePortfolio, IOTLanbeTro.enuCheckState nAnalyze, IOTLanbeTro.enuCheckState nOptionAsNeeded)
        {
            // As in the FL filter methods, only the reference is copied, so an array the inner
            // call puts back through its ref parameter does not reach the caller's variable.
            string[] asProfilesCopy = asProfiles;
            moLanbeTro.RunAutoMode(nNumProfiles, ref asProfilesCopy, nCollectData, nUpdatePortfolio, nAnalyze, nOptionAsNeeded);
        }

        public void SetDataService(string sServiceID, string sUserName, string sPassword, bool bEndOfDay, bool bIntraday, bool bRealtime, short nTab)
        {
            // The user name and password are passed straight through and are not kept by the
            // wrapper.
            moLanbeTro.SetDataService(sServiceID, sUserName, sPassword, bEndOfDay, bIntraday, bRealtime, nTab);

        }

        public void SetupChart(string sFont, float fFontSize, enuChartType nChartType, enuChartColorScheme nColorScheme, int lWidth, int lHeight)
        {
            moLanbeTro.SetupChart(sFont, fFontSize, nChartType, nColorScheme, lWidth, lHeight);
        }

        public bool get_SymbolExists(string sSymbol)
        {
            // Exposed to COM as get_SymbolExists; reads the inner property SymbolExists.
            return moLanbeTro.get_SymbolExists(sSymbol);
        }

        public string AppPath
        {
            get
            {
                return moLanbeTro.AppPath;
            }
        }

        public short Version
        {
            get
            {
                return moLanbeTro.Version;
            }
        }

        public bool Initialized
        {
            get
            {
                return moLanbeTro.Initialized;
            }
        }

        public int CommandCount
        {
            get
            {
                return moLanbeTro.CommandCount;
            }
        }
    }

    /// <summary>
    /// Follows the same wrapper pattern as CCTRLLanbeTro, this time over IOTWalkForward.
    /// ClassInterfaceType.None again limits the COM surface to _CCTRLWalkForward and IDisposable.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None), Guid("07593E61-6664-4ED7-9540-90DF7A87BF0A")]
    [ComClass("07593E61-6664-4ED7-9540-90DF7A87BF0A", "6C87CF35-48EF-43B9-A51D-3E642C1A3171")]
    public class CCTRLWalkForward : CCTRLWalkForward._CCTRLWalkForward, System.IDisposable
    {
        /// <summary>
        /// DispIds here run from 1 to 17 without reuse, and existing late-bound callers depend on
        /// these numbers just as with _CCTRLLanbeTro.
        /// </summary>
        [ComVisible(true), Guid("6C87CF35-48EF-43B9-A51D-3E642C1A3171")]
        public interface _CCTRLWalkForward
        {
            [DispId(1)]
            void Dispose();
            [DispId(2)]
            void ChangeMode(enuMode nMode);
            [DispId(3)]
            void CloseAllCharts();
            [DispId(4)]
            void CloseOpenProfileWindow();
            [DispId(5)]
            void CloseOT();

            [DispId(6)]
            void FreeDataReference();
            /// <summary>
            /// Declared with COTDPBase as its return type, so the implementation casts the inner
            /// result to that type.
            /// </summary>
            [DispId(7)]
            COTDPBase GetDP(string sSymbol, string sCountry, string sExchange, enuSymbolType nSymbolType);

            [DispId(8)]
            bool OpenProfile(string sProfileName);

            [DispId(9)]
            bool OTInitialized();

            [DispId(10)]
            string OTPath();

            [DispId(11)]
            void ProcessCommands();

            [DispId(12)]
            void ReOpenProfile();
            /// <summary>
            /// Takes seven flags. The implementation spreads them over the inner call's thirteen
            /// arguments and fills the remaining positions with constants.
            /// </summary>
            [DispId(13)]
            void RunToDo(bool bUpdateCOT, bool bUpdatePortfolio, bool bConfirmOrders, bool bDownloadData, bool bAnalyze, bool bForceALL, bool bTrain);

            [DispId(14)]
            bool FloatingBackTestPeriod { get; }
            [DispId(15)]
            bool LimitDataToFTBTPeriod { get; }
            [DispId(16)]
            string ProfileDBPath { get; }
            [DispId(17)]
            string ProfileName { get; }
        }

        /// <summary>
        /// This is the only state, as in CCTRLLanbeTro: the constructor assigns it, Dispose nulls
        /// it, and members use it without null checks.
        /// </summary>
        private IOTWalkForward moWalkForward;
        public CCTRLWalkForward()
        {
            // Uses a ProgID with a different prefix from CCTRLLanbeTro. It likewise fails at
            // construction if that class is not registered.
            moWalkForward = (IOTWalkForward)Interaction.CreateObject("OT.CCTRLWalkForward");
        }
        public void Dispose()
        {
            // As in CCTRLLanbeTro.Dispose, any member called afterwards throws
            // NullReferenceException.
            moWalkForward = null;
            System.GC.SuppressFinalize(this);
        }
        void _CCTRLWalkForward.Dispose()
        {
            this.Dispose();
        }
        void System.IDisposable.Dispose()
        {
            Dispose();
        }

        public void ChangeMode(enuMode nMode)
        {
            moWalkForward.ChangeMode(nMode);
        }
        public void CloseAllCharts()
        {
            moWalkForward.CloseAllCharts();
        }

        public void CloseOpenProfileWindow()
        {
            moWalkForward.CloseOpenProfileWindow();
        }
        public void CloseOT()
        {
            // Shutdown always ends the process directly, with no profile save, so unsaved profile
            // changes are lost. Callers cannot choose another method.
            moWalkForward.CloseOT(enumShutdownMethod.enuExitProcess);
        }
        public void FreeDataReference()
        {
            moWalkForward.FreeDataReference();
        }
        public COTDPBase GetDP(string sSymbol, string sCountry, string sExchange, enuSymbolType nSymbolType)
        {
            // The cast throws InvalidCastException if the inner GetDP returns an object that is
            // not a COTDPBase.
            return (COTDPBase)(moWalkForward.GetDP(sSymbol, sCountry, sExchange, nSymbolType));
        }
        public bool OpenProfile(string sProfileName)
        {
            // Returns the inner result as is. The wrapper records nothing about the opened
            // profile, so ProfileName and ProfileDBPath are read back from the inner object each
            // time.
            return moWalkForward.OpenProfile(sProfileName);
        }
        public bool OTInitialized()
        {
            // Both flags start false, and OTStatus fills them through its ref parameters.
            bool bInitialized = default;
            bool bWFInitialized = default;
            moWalkForward.OTStatus(ref bInitialized, ref bWFInitialized);
            // Only the first flag is returned; bWFInitialized is discarded after the call.
            return bInitialized;
        }
        public string OTPath()
        {
            return moWalkForward.OTPath();
        }
        public void ProcessCommands()
        {
            moWalkForward.ProcessCommands();
        }
        public void ReOpenProfile()
        {
            moWalkForward.ReOpenProfile();
        }

        public void RunToDo(bool bUpdateCOT, bool bUpdatePortfolio, bool bConfirmOrders, bool bDownloadData, bool bAnalyze, bool bForceALL, bool bTrain)
        {
            // Argument positions map as follows. Positions 1 to 4 take bUpdateCOT,
            // bUpdatePortfolio, bConfirmOrders and bDownloadData. Positions 5 and 6 are false,
            // position 7 is bAnalyze, position 8 is bForceALL and position 9 is true. Position 10
            // is bTrain, positions 11 and 12 are false and position 13 is true. For example,
            // RunToDo(true, false, false, true, true, false, false) sends (true, false, false,
            // true, false, false, true, false, true, false, false, false, true). Keep this mapping
            // in step if the inner signature changes.
            moWalkForward.RunToDo(bUpdateCOT, bUpdatePortfolio, bConfirmOrders, bDownloadData, false, false, bAnalyze, bForceALL, true, bTrain, false, false, true);

        }

        /// <summary>
        /// This and the other read-only properties below return whatever the inner object reports
        /// at the moment of the call; nothing is cached in the wrapper.
        /// </summary>
        public bool FloatingBackTestPeriod
        {
            get
            {
                return moWalkForward.FloatingBackTestPeriod;
            }
        }

        public bool LimitDataToFTBTPeriod
        {
            get
            {
                return moWalkForward.LimitDataToFTBTPeriod;
            }
        }

        public string ProfileDBPath
        {
            get
            {
                return moWalkForward.ProfileDBPath;
            }
        }

        public string ProfileName
        {
            get
            {
                return moWalkForward.ProfileName;
            }
        }
    }
}
