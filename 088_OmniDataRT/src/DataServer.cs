/*
 * Defines three small types used for futures data and for history server settings. FutureContract
 * is a Symbol that adds no state of its own. FutureContractInfo carries one contract's symbol,
 * commodity, months and four dates. HistoryServerSettings extends ServerSettings with the earliest
 * daily and intraday futures dates and a weekly-data flag. Both of its loaders run the base loader
 * first, then read the same three keys with the same defaults, so an INI file and a string
 * dictionary are handled alike.
 */
using System;
using OmniDataRT;
using System.Net.Sockets;
using System.Collections.Specialized;
using EldeLin;
using OSUtility;
using OSVendorUtils;

internal class FutureContract : Symbol
{
	public FutureContract(int nClientId, string sKey, string sSymbolId, string sVendorSymbolId
        , string sCountry, string sExchange, enuSymbolType nSymbolType, string sCommodity, DateTime dExpirationDate)
        : base(nClientId, sKey, sSymbolId, sVendorSymbolId, sVendorSymbolId, sCountry, sExchange, nSymbolType)
	{
	}
}

/// <summary>
/// A plain data record whose fields are public and can be changed after construction.
/// </summary>
public class FutureContractInfo
{
	public string Symbol;
	public string Commodity;
	public string Months;
	public DateTime ContractDate;
	public DateTime ExpirationDate;
	public DateTime RolloverDate;
	public DateTime FirstNotice;

	/// <summary>
	/// The constructor only copies its arguments into the fields of the same name.
	/// </summary>
	public FutureContractInfo(string sSymbol, string sCommodity, string sMonths, DateTime dContractDate, DateTime dExpirationDate
		, DateTime dRolloverDate, DateTime dFirstNotice)
	{
		try
		{
			Symbol = sSymbol;
			Commodity = sCommodity;
			Months = sMonths;
			ContractDate = dContractDate;
			ExpirationDate = dExpirationDate;
			RolloverDate = dRolloverDate;
			FirstNotice = dFirstNotice;
		}
		catch (Exception Err)
		{
			modOTError.LogError(Err, Err.GetHashCode(), Err.Message, Err.StackTrace, true);
		}
	}
}

internal class HistoryServerSettings : ServerSettings
{
    /// <summary>
    /// Both dates start at 3 January 2007, so they already hold a date if neither load method runs.
    /// </summary>
    public DateTime EarliestFuturesDateDaily = new DateTime(2007, 1, 3);
    public DateTime EarliestFuturesDateIntraday = new DateTime(2007, 1, 3);
	public bool WeeklyDataDesc;

    public HistoryServerSettings(string sPrefix, string sDelayedPrefix, int nDefaultRemotePort, int nDefaultLocalPort, int nDefaultStackSize)
        : base (sPrefix, sDelayedPrefix, nDefaultRemotePort, nDefaultLocalPort, nDefaultStackSize)
    {
    }

	public override void LoadFromIniFile(string sIniFile)
    {
        base.LoadFromIniFile(sIniFile);

        // The last argument of each call is the text used when the key is absent from the Settings
        // section.
        EarliestFuturesDateDaily = modDBUtils.DateStringToUS(CIni.LoadStringFromIni(sIniFile, "Settings", "BDEarliestFuturesDateDaily", "01/03/2007"));
		EarliestFuturesDateIntraday = modDBUtils.DateStringToUS(CIni.LoadStringFromIni(sIniFile, "Settings", "BDEarliestFuturesDateIntraday", "01/03/2007"));
		WeeklyDataDesc = CIni.LoadStringBooleanFromIni(sIniFile, "Settings", "BDWeeklyDataDesc", false);
	}

	/// <summary>
	/// Reads the same three keys and defaults as LoadFromIniFile, but takes them from an in-memory
	/// dictionary.
	/// </summary>
	public override void LoadFromCollection(StringDictionary settings)
	{
		base.LoadFromCollection(settings);

        EarliestFuturesDateDaily = modDBUtils.DateStringToUS(GetStringValue(settings, "BDEarliestFuturesDateDaily", "01/03/2007"));
        EarliestFuturesDateIntraday = modDBUtils.DateStringToUS(GetStringValue(settings, "BDEarliestFuturesDateIntraday", "01/03/2007"));
		WeeklyDataDesc = GetBooleanValue(settings, "BDWeeklyDataDesc", false);
	}

}
