/*
 * Groups helpers shared at run time: setting the OS clock through Win32, disposing a timer with a
 * bounded wait, building the ini file path, forwarding log calls, and working out futures
 * contracts. The contract helpers form a chain: GetCommodityInfo reads a commodity's trading
 * months and date rules, GetNecessaryContracts turns them into a date-ordered list of contracts
 * with expiration, rollover and first-notice dates, and GetContractForDate or GetContractBySymbol
 * pick one entry from that list. Most methods catch any exception, pass it to the shared LogError,
 * and return a neutral value (false, "" or null) rather than throw.
 */
using System;
using System.Collections.Generic;
using OSUtility;

namespace OmniDataRT
{
	//Summary
	//This class serves as a place holder for RT utility functions that need to be shared 
	//(i.e. array ops) in the deployed environment.  In the development environment the functions
	//that it calls should be used directly.
	public class RTUtils
	{
		/// <summary>
		/// Mirrors the Win32 SYSTEMTIME layout of eight 16-bit fields in this exact order;
		/// Sequential layout keeps that order when marshalled, so fields must not be reordered or
		/// retyped.
		/// </summary>
		[System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential)]
		private struct SystemTime {
			public ushort Year;
			public ushort Month;
			public ushort DayOfWeek;
			public ushort Day;
			public ushort Hour;
			public ushort Minute;
			public ushort Second;
			public ushort Millisecond;
		}
		
		[System.Runtime.InteropServices.DllImport("kernel32.dll", EntryPoint="GetSystemTime", SetLastError=true)]
		static extern void Win32GetSystemTime(ref SystemTime st);        

		/// <summary>
		/// Returns the Win32 success flag; SetLastError=true keeps the error code so
		/// Marshal.GetLastWin32Error can read it after a failed call.
		/// </summary>
		[System.Runtime.InteropServices.DllImport("kernel32.dll", EntryPoint="SetSystemTime", SetLastError=true)]
		static extern bool Win32SetSystemTime(ref SystemTime st);

		/// <summary>
		/// Timeout handed to every CNSLock that ServerSymbol and Symbol create.
		/// </summary>
		public const int LOCK_TIMEOUT = 10000;
		/// <summary>
		/// Default trading-months string, used when no commodity row is found and when the row has
		/// neither month column filled.
		/// </summary>
		private const string ALL_MONTHS = "FGHJKMNQUVXZ";

		/// <summary>
		/// Sets the machine clock from a DateTime. Only exceptions are logged; the bool returned by
		/// the Win32 call does not reach the caller.
		/// </summary>
		public static void SetSystemTime(DateTime dSystemTime) 
		{
			try {
				// Win32 SetSystemTime takes UTC, so the value is converted first; a value of Kind
				// Unspecified is treated as local time by ToUniversalTime.
				DateTime dtSystemTimeUtc = dSystemTime.ToUniversalTime();
				RTUtils.SystemTime st;

				// DayOfWeek is left at zero because SetSystemTime ignores that field.
				st = new RTUtils.SystemTime();
				st.Year = (ushort)dtSystemTimeUtc.Year;
				st.Month = (ushort)dtSystemTimeUtc.Month;
				st.Day = (ushort)dtSystemTimeUtc.Day;
				st.Hour = (ushort)dtSystemTimeUtc.Hour;
				st.Minute = (ushort)dtSystemTimeUtc.Minute;
				st.Second = (ushort)dtSystemTimeUtc.Second;
				st.Millisecond = (ushort)dtSystemTimeUtc.Millisecond;
			
				RTUtils.Win32SetSystemTime(ref st);
			} 
			catch (Exception eException) {
				EldeLin.modOTError.LogError(eException, eException.GetHashCode(), eException.Message, eException.StackTrace, true);
			}
		}
		
		/// <summary>
		/// Returns true only when the timer reports that its callbacks have finished within the
		/// timeout. It returns false on timeout, after logging the given name, and also when any
		/// exception is caught.
		/// </summary>
		static public bool DisposeTimer(string sName, System.Threading.Timer timer, int timeout)
		{
			try {			
				System.Threading.AutoResetEvent oDispose = new System.Threading.AutoResetEvent( false );

				// Timer.Dispose(WaitHandle) signals the event once every queued callback has
				// completed, which is what the wait below waits for.
				timer.Dispose(oDispose);
				
				if (!oDispose.WaitOne(timeout, false)) {
					EldeLin.modOTError.Log ("{0}: Dispose timer timeout.", new object[] { sName } );
					return false;
				}
				
				return true;
			}
			catch (Exception eException) {
				EldeLin.modOTError.LogError(eException, eException.GetHashCode(), eException.Message, eException.StackTrace, true);
				return false;
			}
		}

		/// <summary>
		/// Builds the path of DALRIZA.INI in the common application data folder. On failure it
		/// returns "", so callers must check the length.
		/// </summary>
		public static string GetDalrizaIniFile() 
		{
			try {
				CUtility oUtility = new CUtility ();
				
				// The path is built by plain concatenation; nothing here checks that the file
				// exists.
				return oUtility.GetDirectoryCommonApplicationData() + @"\DALRIZA.INI";
			}
			catch (Exception eException) {
				
				EldeLin.modOTError.LogError(eException, eException.GetHashCode(), eException.Message, eException.StackTrace, true);
				return ""; 
			}
		}
		
		/// <summary>
		/// Passes the format string and arguments on to the shared logger; if logging itself
		/// throws, the exception is recorded through LogError instead of reaching the caller.
		/// </summary>
		public static void Log (string sEntry, params object[] aoArg)
		{
			try {
				EldeLin.modOTError.Log(sEntry, aoArg);
			}
			catch (Exception eException) {
				EldeLin.modOTError.LogError(eException, eException.GetHashCode(), eException.Message, eException.StackTrace, true);
			}
		}
		
		/// <summary>
		/// Forwards the exception and its report flag to the shared logger, catching and logging
		/// anything that logger throws.
		/// </summary>
		public static void LogException (Exception oException, bool bReport)
		{
			try{
				EldeLin.modOTError.LogException(oException, bReport);
			}
			catch (Exception eException) {
				EldeLin.modOTError.LogError(eException, eException.GetHashCode(), eException.Message, eException.StackTrace, true);
			}
		}

		/// <summary>
		/// Public
		/// GetNecessaryContracts
		/// This method figures out which contracts will be needed to satisfy the period. 
		/// Nanexx services always point back to front month, so this will return a contract
		/// for the front month and one for back month, if necessary.
		/// </summary>
		/// <param name="sCommodity">Commodity symbol</param>
		/// <returns>list of contracts</returns>
		public static List<FutureContractInfo> GetNecessaryContracts (string sCommodity, string sTradingMonths, string sContractExpirationRule, 
		                                                               string sContractRolloverRule, string sFirstNoticeRule, 
		                                                               EldeLin.INSTradePeriodPC oTP, DateTime dBeginDate, DateTime dEndDate)
		{
		                                                               	
		                                                               	
			string								sPrevContractLong;
			// Five is only the initial capacity; the list grows as more contracts are found.
			List<FutureContractInfo>			listContracts = new List<FutureContractInfo>(5);
			DateTime							dt;
			
			// The time of day is dropped so the loop steps whole calendar days and includes the
			// end date itself.
			dt        = dBeginDate.Date;
			sPrevContractLong = "";
			
			// Begin dates before 2 January 1970 are raised to that day.
			if (dt < new DateTime (1970, 1, 2)) dt = new DateTime (1970, 1, 2);
			
			// Walks every day from begin to end inclusive. FutureSymbol returns the contract
			// symbol for the day and may change dtContract through ref; the rules below work from
			// that adjusted date.
			for (; dt <= dEndDate.Date; dt=dt.AddDays(1)) 
			{
				DateTime	dtContractExpiration;
				DateTime	dtContractRollover;
				DateTime	dtContract;
				DateTime	dtFirstNotice;
				string		sContractLong;
			
				dtContract   = dt;
				sContractLong = modFuturesUtils.FutureSymbol (sCommodity, sTradingMonths, ref dtContract);
				
				// Only the previous day's symbol is compared, so a symbol that comes back after a
				// different one is added a second time.
				if (sContractLong != sPrevContractLong) {
					sPrevContractLong    = sContractLong;
					dtContractExpiration = modFuturesUtils.CalcDateByRule(sContractExpirationRule, dtContract, oTP);
					
					dtFirstNotice        = modFuturesUtils.CalcDateByRule(sFirstNoticeRule, dtContract, oTP);
					
					// The rollover date is chosen in order: if the rollover rule equals the
					// expiration rule (ignoring case), the expiration date is reused; if a
					// rollover rule is given, it is evaluated; otherwise the rollover falls six
					// bars before expiration through DateBarsAfter with -6.
					if (string.Compare (sContractExpirationRule, sContractRolloverRule, true) == 0)
						dtContractRollover = dtContractExpiration;
					else if (sContractRolloverRule.Length > 0)
						dtContractRollover = modFuturesUtils.CalcDateByRule (sContractRolloverRule, dtContract, oTP);
					else
						dtContractRollover = oTP.DateBarsAfter (dtContractExpiration, -6);
					
					// Entries are appended in ascending day order, which GetContractForDate relies
					// on when it compares neighbouring rollover dates.
					listContracts.Add (new FutureContractInfo (sContractLong, sCommodity, sTradingMonths, dtContract, dtContractExpiration, dtContractRollover, dtFirstNotice));
				}
			}
			
			return listContracts;			
		}
		
		
		/// <summary>
		/// Fills the four ref outputs from the commodity's database row and returns true. It
		/// returns false when there is no row (the outputs then hold the defaults) or when any
		/// exception is thrown.
		/// </summary>
		public static bool GetCommodityInfo (string sCommodity, ref string sTradingMonths,
                                             ref  string sContractExpirationRule, ref string sContractRolloverRule,
                                             ref  string sContractFirstNoticeRule)
		{
			dao.Recordset	oRs;
			
			try {
				// The commodity is passed through SQLFixup before being formatted into the query
				// text.
				oRs = modUtilityMain.goGlobals.gdbSymbols.OpenRecordset (string.Format("SELECT [LastTrading], [RolloverRule], [Months], [CCMonths], [FirstNotice] FROM [Commodities] WHERE [Commodity]='{0}'", modDBUtils.SQLFixup(sCommodity)), 
				                                                         dao.RecordsetTypeEnum.dbOpenDynaset, dao.RecordsetOptionEnum.dbForwardOnly, dao.LockTypeEnum.dbPessimistic);
				
				try {
					// Defaults are assigned before the EOF check so callers get usable values on
					// the false path too. Once a row is found, the expiration and first-notice
					// rules are replaced by the column values even when those are empty.
					sTradingMonths           = ALL_MONTHS;
					sContractExpirationRule  = "Last Day Previous";
					sContractFirstNoticeRule = sContractExpirationRule;
					sContractRolloverRule    = "";

					if (oRs.EOF) return false;

					// Months are taken from CCMonths, then from Months, then from ALL_MONTHS. A
					// value made only of spaces passes these length checks and becomes empty after
					// the Trim below.
					sTradingMonths = (string)modDBUtils.ScreenForNull(oRs.Fields["CCMonths"].Value, "");
					if (sTradingMonths.Length == 0) {
						//Fallback to 'Official' months, if 'All' not supplied.
						sTradingMonths = (string)modDBUtils.ScreenForNull(oRs.Fields["Months"].Value, "");  
						if (sTradingMonths.Length == 0) {
							//Fallback to 'All' months.
							sTradingMonths = ALL_MONTHS;  
						}
					}

					sContractRolloverRule 			= (string)modDBUtils.ScreenForNull(oRs.Fields["RolloverRule"].Value, "");
					sContractExpirationRule 		= (string)modDBUtils.ScreenForNull(oRs.Fields["LastTrading"].Value, "");
					sContractFirstNoticeRule        = (string)modDBUtils.ScreenForNull(oRs.Fields["FirstNotice"].Value, "");

					sTradingMonths   				= sTradingMonths.Trim();					
					sContractExpirationRule  		= sContractExpirationRule.Trim();
					sContractRolloverRule 	 		= sContractRolloverRule.Trim();
					sContractFirstNoticeRule 		= sContractFirstNoticeRule.Trim();
				}
				finally {
					// Closes the recordset on both the EOF return and the normal path.
					oRs.Close();
				}
				
				return true;
			}
			catch (Exception eException) {
				EldeLin.modOTError.LogError(eException, eException.GetHashCode(), eException.Message, eException.StackTrace, true);
				return false;
			}
		}		

		/// <summary>
		/// Picks the contract in force on a date. A single-entry list returns that entry for any
		/// date. For 2 to N entries, entry i is returned when the date is on or after entry i-1's
		/// rollover and before entry i's. Example with rollovers A on 10 Mar and B on 10 Jun: 1 Apr
		/// gives B, 1 Mar gives A, 1 Jul gives null.
		/// </summary>
		public static FutureContractInfo GetContractForDate (List<FutureContractInfo> listContracts, DateTime dDate)
		{
			int i;
			
			try {
				if (listContracts.Count == 1)
					return listContracts[0];
				
				for (i=1; i<listContracts.Count; ++i) {
					if ((dDate >= listContracts[i-1].RolloverDate) && (dDate < listContracts[i].RolloverDate))	{
						return listContracts[i];
					}
				}
				
				// Reached when no interval matched; a date before the first rollover maps to the
				// first contract. An empty list throws at this index, which the catch logs before
				// returning null.
				if (dDate < listContracts[0].RolloverDate)
					return listContracts[0];
				
				return null;
			}
			catch (Exception eException) {
				EldeLin.modOTError.LogError(eException, eException.GetHashCode(), eException.Message, eException.StackTrace, true);
				return null;
			}
		}
		
		/// <summary>
		/// Returns the first entry whose symbol matches, ignoring case under the current culture,
		/// or null if none match; an empty list returns null without an exception.
		/// </summary>
		public static FutureContractInfo GetContractBySymbol (List<FutureContractInfo> listContracts, string sSymbol)
		{
			int i;
			
			try {
				if (listContracts.Count == 1) {
					if (listContracts[0].Symbol.Equals (sSymbol, StringComparison.CurrentCultureIgnoreCase))
						return listContracts[0];
				}
				else {
					for (i=0; i<listContracts.Count; ++i) {
						if (listContracts[i].Symbol.Equals (sSymbol, StringComparison.CurrentCultureIgnoreCase)) {
							return listContracts[i];
						}
					}
				}
				
				return null;
			}
			catch (Exception eException) {
				EldeLin.modOTError.LogError(eException, eException.GetHashCode(), eException.Message, eException.StackTrace, true);
				return null;
			}
		}
		
	}
}
