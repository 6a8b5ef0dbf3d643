/*
 * Wraps an RTNanexx object as a download source that answers history requests synchronously, even
 * though the connection reports back through events. Connect registers this instance as the
 * object's client, starts the logon and returns at once. The outcome arrives later through
 * OnConnect, OnLogon, OnError or OnDisconnect, which set the shared pending flag, status text and
 * result. GetHistory and GetContinouscontractHistory open a handle and pass it to
 * GetHistoryInternal. That method requests daily data and polls until OnDataChange, OnSymbolError,
 * Cancel or the timeout ends the wait, then hands the stored bars to the caller. Connect and the
 * wait loop read the credentials and timeout stored by Initialize; without it these are empty
 * strings and a zero timeout.
 */
using System;
using OmniDataRT;
using System.Net.Sockets;
using System.Threading;
using EldeLin;
using OSUtility;
using OSVendorUtils;
using System.Runtime.InteropServices;
using System.Windows.Forms;

[Guid("A2ADB683-9FEB-411E-8C02-477C76EB04DF")]
[ProgId("OTNaneXX.EODNanexx")]
public class EODNanexx : IOTDownload, IOTProcessV2, IOTRealTimeClient
{
	/// <summary>
	/// OnConnect sets this; OnDisconnect and Disconnect clear it.
	/// </summary>
	private bool mbConnected = false;
	private string msUser = "";
	private string msPassword = "";
	/// <summary>
	/// Timeout in seconds, used both for the logon in Connect and as the wait limit in
	/// GetHistoryInternal.
	/// </summary>
	private short mnTimeout;
	private int mnRetries;
	private int mnLoginRetries;
	/// <summary>
	/// Holds this instance as the client interface, kept in a field because Advise takes it by ref.
	/// </summary>
	private IOTRealTimeClient moRTClient = null;

	// IOTProcess
    private bool mbProcessIsPending = false;
	private string msProcessStatus = "";
	/// <summary>
	/// Only Cancel sets this, and ResetProcessStatus clears it; the wait loop checks it on every
	/// turn.
	/// </summary>
	private bool mbProcessCanceled = false;
	/// <summary>
	/// Each handler stores a bool here, and GetHistoryInternal unboxes it as bool, which relies on
	/// ResetProcessStatus having replaced the initial null.
	/// </summary>
	private object moProcessResult = null;

	/// <summary>
	/// Name of the current request, used only as the prefix of the messages built in OnSymbolError.
	/// </summary>
	private string msSymbol;

    // This is the value returned from RTObject.Advise.
    private RTNanexx moRTObject;
    /// <summary>
    /// Cookie returned by Advise in Connect and handed back to Unadvise in Disconnect.
    /// </summary>
    private int mnAdviseCookie;

	// These values are used to save data returned in the OnDataChange event handler;
	// They will then be used to populate the input arrays when GetHistory returns.
    private short mnNumRecs;
    /// <summary>
    /// One DateTime per record, converted in OnDataChange from OLE Automation values.
    /// </summary>
    private DateTime[] madArrDate;
    private float[] mafArrOpen;
    private float[] mafArrHigh;
    private float[] mafArrLow;
    private float[] mafArrClose;
    private float[] mafArrVolume;
    private float[] mafArrOpenInt;

	/// <summary>
	/// Constructor
	/// </summary>
	public EODNanexx()
	{
		try
		{
            moRTObject = new RTNanexx();
            moRTClient = this;
		}
		catch (Exception err)
		{
			modOTError.LogError(err, err.GetHashCode(), err.Message, err.StackTrace, true);
		}
	}


	/// <summary>
	/// Constructor with trade period manager
	/// </summary>
	/// <param name="oTradePeriodMgr"></param>
	public EODNanexx(ITradePeriodMgr oTradePeriodMgr)
	{
		try
		{
            // Same as the default constructor, except that the trade period manager is passed
            // through to RTNanexx.
            moRTObject = new RTNanexx(oTradePeriodMgr);
            moRTClient = this;
		}
		catch (Exception err)
		{
			modOTError.LogError(err, err.GetHashCode(), err.Message, err.StackTrace, true);
		}
	}

	/// <summary>
	/// Destructor.
	/// </summary>
	~EODNanexx()
	{
		Disconnect();
	}

	public bool Connected
	{
		get { return mbConnected; }
	}

	public bool QuotesSeperate
	{
		get { return false; }
	}

	public string VendorName
	{
		get { return "DalrizaRT"; }
	}

	public bool Connect()
	{
		try
		{
			ResetProcessStatus();
			// The process stays pending until OnConnect, a failed OnLogon, OnError or OnDisconnect
			// clears it.
			mbProcessIsPending = true;

			// Registers moRTClient, so the vendor object calls the On* handlers of this instance.
			mnAdviseCookie = moRTObject.Advise(ref moRTClient, -1);
			// Returning true only means the logon was started; its result comes through the
			// events.
			moRTObject.Initialize("", msUser, msPassword, mnTimeout);
			return true;
		}
		catch (Exception err)
		{
			modOTError.LogError(err, err.GetHashCode(), err.Message, err.StackTrace, true);
			return false;
		}
	}

	public void Disconnect()
	{
		try
		{
			moRTObject.Terminate();
            moRTObject.Unadvise(mnAdviseCookie);
            // Terminate drops the connection without calling OnDisconnect.
            mbConnected = false;
		}
		catch (Exception err)
		{
			modOTError.LogError(err, err.GetHashCode(), err.Message, err.StackTrace, true);
		}
	}

	public bool GetHistory(string sOTSymbol, string sOTExchange, enuSymbolType nSymbolType
		, DateTime dStartDate, DateTime dEndDate, ref short nNumRecs
		, ref DateTime[] adArrDate, ref float[] afArrOpen, ref float[] afArrHigh, ref float[] afArrLow
		, ref float[] afArrClose, ref float[] afArrVolume, ref float[] afArrOpenInt)
	{
		try
		{
			ResetProcessStatus();
			msSymbol = sOTSymbol;
            // The country is fixed to "US"; a zero handle means the symbol did not open, and no
            // request is made.
            int lHandle = moRTObject.OpenSymbol(sOTSymbol, "US", sOTExchange, nSymbolType, false);
			if (lHandle == 0) return false;

			return GetHistoryInternal(lHandle, dStartDate, dEndDate, ref nNumRecs, ref adArrDate, ref afArrOpen
				, ref afArrHigh, ref afArrLow, ref afArrClose, ref afArrVolume, ref afArrOpenInt);
		}
		catch (Exception err)
		{
			modOTError.LogError(err, err.GetHashCode(), err.Message, err.StackTrace, true);
			return false;
		}
	}

	public bool GetContinouscontractHistory(string sSymbol, string sCountry, string sExchange
		, string sTradingMonths, string sContractExpirationRule, string sRolloverRule, string sFirstNoticeRule
		, DateTime dStartDate, DateTime dEndDate, ref short nNumRecs, ref DateTime[] adArrDate, ref float[] afArrOpen
		, ref float[] afArrHigh, ref float[] afArrLow
		, ref float[] afArrClose, ref float[] afArrVolume, ref float[] afArrOpenInt)
	{
		try
		{
			DateTime dNow = DateTime.Now;
			ResetProcessStatus();
			msSymbol = sSymbol;

			// Opens a handle from the trading months and rule strings rather than from a single
			// contract; after that, the request runs exactly as in GetHistory.
			int lHandle = moRTObject.OpenContinuousContractSymbol(sSymbol, sCountry, sExchange, sTradingMonths
				, sContractExpirationRule, sRolloverRule, sFirstNoticeRule);
			if (lHandle == 0) return false;

			return GetHistoryInternal(lHandle, dStartDate, dEndDate, ref nNumRecs, ref adArrDate, ref afArrOpen
				, ref afArrHigh, ref afArrLow, ref afArrClose, ref afArrVolume, ref afArrOpenInt);
		}
		catch (Exception err)
		{
			modOTError.LogError(err, err.GetHashCode(), err.Message, err.StackTrace, true);
			return false;
		}
	}

	public bool GetQuote(short nNumSymbols, ref string[] asArrOTSymbol, ref string[] asArrOTExchange, ref enuSymbolType[] anArrOTSymbolType
		, DateTime dQuoteDate, ref bool[] abArrSuccess, ref float[] afArrOpen, ref float[] afArrHigh, ref float[] afArrLow
		, ref float[] afArrClose, ref float[] afArrVolume, ref float[] afArrOpenInt)
	{
		try
		{
			// Returns false on every call and leaves every output array as it was passed in.
			return false;
		}
		catch (Exception err)
		{
			modOTError.LogError(err, err.GetHashCode(), err.Message, err.StackTrace, true);
			return false;
		}
	}

	public void Initialize(string sUser, string sPassword, short nTimeOut, short nReTries, short nLoginRetries)
	{
		try
		{
			msUser = sUser;
			msPassword = sPassword;
			mnTimeout = nTimeOut;
			// Zero means no timeout was given, so Initialize(u, p, 0, 3, 2) stores 15 seconds.
			if (mnTimeout == 0) mnTimeout = 15;
			mnRetries = nReTries;
			mnLoginRetries = nLoginRetries;
		}
		catch (Exception err)
		{
			modOTError.LogError(err, err.GetHashCode(), err.Message, err.StackTrace, true);
		}
	}

	public string VendorSymbol(string sOTSymbol, string sOTExchange, enuSymbolType nSymbolType)
	{
		try
		{
			// The symbol is returned unchanged; the exchange and symbol type play no part.
			return sOTSymbol;
		}
		catch (Exception err)
		{
			modOTError.LogError(err, err.GetHashCode(), err.Message, err.StackTrace, true);
			return "";
		}
	}

	public bool HistoryOnlyMode
	{
		// The value lives in the vendor object; this property only forwards it.
		get { return moRTObject.HistoryOnlyMode; }
		set { moRTObject.HistoryOnlyMode = value; }
	}

	public short PercentDone
	{
		// Progress is not tracked, so this is 0 at every point.
		get { return 0; }
	}

	//
	// IOTProcess
	//
	public object ProcessResult
	{
		get { return moProcessResult; }
	}

	public string StatusMessage
	{
		get { return msProcessStatus; }
	}

	public void Cancel()
	{
		try
		{
            // Only raises the flag; GetHistoryInternal notices it on its next loop turn, stops
            // waiting and clears the status again.
            mbProcessCanceled = true;
			msProcessStatus = "";
		}
		catch (Exception err)
		{
			modOTError.LogError(err, err.GetHashCode(), err.Message, err.StackTrace, true);
		}
	}

	public bool ProcessIsPending()
	{
		try
		{
			return mbProcessIsPending;
		}
		catch (Exception err)
		{
			modOTError.LogError(err, err.GetHashCode(), err.Message, err.StackTrace, true);
			return false;
		}
	}

	//
	// IOTRealTimeClient
	//
    public void OnConnect()
	{
        try
        {
            // Ends the wait started by Connect and reports a true result.
            mbProcessIsPending = false;
            mbConnected = true;
            msProcessStatus = "Connected";
			moProcessResult = true;
            RTUtils.Log("OnConnect");
        }
        catch (Exception err)
        {
            modOTError.LogError(err, err.GetHashCode(), err.Message, err.StackTrace, true);
        }
	}

    public void OnDataChange(int lSymbolHandle, enuPeriodicity nPeriodicity, short nCompression, int nNumRecs
        , double[] adArrDateTime, float[] afOpen, float[] afHigh, float[] afLow, float[] afClose
        , float[] afVolume, float[] afOpenInt, bool bEndOfData, bool bCorrection)
    {
        try
        {
            RTUtils.Log("OnDataChange: Handle={0}, NumRecs={1}", lSymbolHandle, nNumRecs);
            // The event's count decides how many dates are converted; the price arrays are stored
            // whole.
            mnNumRecs = (short)nNumRecs;

            // Convert our OADate types to dotnet types.
            madArrDate = new DateTime[(int)mnNumRecs];
            for (int i = 0; i < mnNumRecs; i++)
            {
                // FromOADate reads OLE Automation day numbers, so 2.5 becomes 1 January 1900 at
                // noon.
                madArrDate[i] = DateTime.FromOADate(adArrDateTime[i]);
            }

            // Save these for later.
            mafArrOpen = afOpen;
            // The event's array references are stored, not copies, so the caller later receives
            // these same arrays.
            mafArrHigh = afHigh;
            mafArrLow = afLow;
            mafArrClose = afClose;
            mafArrVolume = afVolume;
            mafArrOpenInt = afOpenInt;

            // The flag is cleared only after the arrays are stored, so GetHistoryInternal leaves
            // its loop with the data already in place.
            mbProcessIsPending = false;
            moProcessResult = true;
        }
        catch (Exception err)
        {
            modOTError.LogError(err, err.GetHashCode(), err.Message, err.StackTrace, true);
        }
    }

    public void OnDisconnect(enuErrorCode nErrCode)
	{
        try
        {
            RTUtils.Log("OnDisconnect");
            // Ends any wait with a false result, so a pending history request returns false.
            mbProcessIsPending = false;
            mbConnected = false;

            msProcessStatus = "Disconnected";
			moProcessResult = false;
		}
		catch (Exception err)
		{
			modOTError.LogError(err, err.GetHashCode(), err.Message, err.StackTrace, true);
		}
	}

    public void OnError(enuErrorCode nErrCode, string sErrDesc, string sSource)
	{
        try
        {
            RTUtils.Log("OnError");
            // Leaves mbConnected unchanged; only the wait, the status text and the result are
            // affected.
            mbProcessIsPending = false;
            msProcessStatus = sErrDesc;
			moProcessResult = false;
		}
		catch (Exception err)
		{
			modOTError.LogError(err, err.GetHashCode(), err.Message, err.StackTrace, true);
		}
	}

    public void OnFieldChange(int lSymbolHandle, short nNumFields, enuField[] anArrFields
        , object[] aoArrvalues, bool bCorrection)
    {
        try
        {
        }
        catch (Exception err)
        {
            modOTError.LogError(err, err.GetHashCode(), err.Message, err.StackTrace, true);
        }
    }

    public void OnLogon(enuErrorCode nErrCode)
	{
        try
        {
            RTUtils.Log("OnLogon");
            // A successful logon leaves the pending flag as it is: OnConnect ends the wait, and a
            // logon reported after it must not start the wait again. Only a failed logon ends it.
            if (nErrCode != enuErrorCode.enuSuccess) mbProcessIsPending = false;
            moProcessResult = nErrCode == enuErrorCode.enuSuccess;
            if (nErrCode == enuErrorCode.enuSuccess) { msProcessStatus = "Logon succeded"; }
            else { msProcessStatus = "Logon failed"; }
        }
        catch (Exception err)
        {
            modOTError.LogError(err, err.GetHashCode(), err.Message, err.StackTrace, true);
        }
	}

    public void OnStatusMessage(string sMessage)
	{
        try
        {
            RTUtils.Log("OnStatusMessage: {0}", sMessage);
        }
        catch (Exception err)
        {
            modOTError.LogError(err, err.GetHashCode(), err.Message, err.StackTrace, true);
        }
	}

    public void OnSymbolError(int lSymbolHandle, enuErrorCode nErrCode)
	{
        try
        {
            RTUtils.Log("OnSymbolError: Handle={0}", lSymbolHandle);
            mbProcessIsPending = false;
            // Codes -23 and -9 get fixed messages after the symbol name; every other code shows
            // its enum name without the first eight characters.
            if ((int)nErrCode == (int)-23)
                msProcessStatus = string.Format("{0}: Invalid symbol.", msSymbol, nErrCode.ToString().Substring(8));
            else if ((int)nErrCode == (int)-9)
                msProcessStatus = string.Format("{0}: Not entited.", msSymbol, nErrCode.ToString().Substring(8));
            else
                msProcessStatus = string.Format("{0}: Errors occured ({1}).", msSymbol, nErrCode.ToString().Substring(8));
            // The result is false unless the code is enuSuccess, so the waiting request returns
            // false.
            moProcessResult = nErrCode == enuErrorCode.enuSuccess;
        }
        catch (Exception err)
        {
            modOTError.LogError(err, err.GetHashCode(), err.Message, err.StackTrace, true);
        }
	}

    public void OnTimeSinceLastUpdate(int lNumSeconds)
	{
        try
        {
        }
        catch (Exception err)
        {
            modOTError.LogError(err, err.GetHashCode(), err.Message, err.StackTrace, true);
        }
    }

    public void OnUserMessage(string sMessage)
	{
        try
        {
        }
        catch (Exception err)
        {
            modOTError.LogError(err, err.GetHashCode(), err.Message, err.StackTrace, true);
        }
    }

    public void OnServerCorrection(string sCountry, string sExchange, enuSymbolType nSymbolType
                            , string sSymbol, enuPeriodicity nPeriodicity, short nCompression)
    {
        try
        {
        }
        catch (Exception err)
        {
            modOTError.LogError(err, err.GetHashCode(), err.Message, err.StackTrace, true);
        }
    }

    private void ResetProcessStatus()
	{
		// Runs at the start of each request so that an earlier result, status or cancel does not
		// carry over; callers raise the pending flag again afterwards.
		mbProcessIsPending = false;
        mbProcessCanceled = false;
        msProcessStatus = "";
		moProcessResult = false;
	}

    public bool GetHistoryInternal(int nHandle, DateTime dStartDate, DateTime dEndDate, ref short nNumRecs
        , ref DateTime[] adArrDate, ref float[] afArrOpen, ref float[] afArrHigh, ref float[] afArrLow
        , ref float[] afArrClose, ref float[] afArrVolume, ref float[] afArrOpenInt)
    {
        try
        {
            // The timeout counts from this moment and is not restarted when events arrive.
            DateTime dLast = DateTime.Now;

            try
            {
                mbProcessIsPending = true;

                // A false return ends the call at once, and the finally block still closes the
                // handle.
                if (!moRTObject.RequestData(nHandle, dStartDate, dEndDate, -1, enuPeriodicity.enuPeriodDaily, 1, 1, false))
                {
                    return false;
                }

                // The loop ends when a handler clears the pending flag, Cancel sets its flag, or
                // the timeout passes.
                while (mbProcessIsPending && !mbProcessCanceled)
                {
                    // A tick is 100 ns, so one second is 10,000,000 ticks; the default 15 seconds
                    // gives a limit of 150,000,000 ticks.
                    if (DateTime.Now.Subtract(dLast).Ticks > mnTimeout * 10000000L)
                    {
                        mbProcessIsPending = false;
                        msProcessStatus = "Timeout";
                        return false;
                    }
                    // Processes queued window messages between checks while this thread polls.
                    Application.DoEvents();
                }
            }
            finally
            {
                // Runs on every exit, including the timeout and failed-request returns, so the
                // handle opened by the caller gets closed.
                moRTObject.CloseSymbol(nHandle);
            }
           
            if (mbProcessCanceled)
            {
                // A canceled request reports an empty status instead of any message a handler set.
                msProcessStatus = "";
            }

            if (mbProcessCanceled || ((bool)moProcessResult == false))
            {
                return false;
            }

            // Copies the stored count and array references into the ref arguments, taken from the
            // most recent OnDataChange.
            nNumRecs = mnNumRecs;
            adArrDate = madArrDate;
            afArrOpen = mafArrOpen;
            afArrHigh = mafArrHigh;
            afArrLow = mafArrLow;
            afArrClose = mafArrClose;
            afArrVolume = mafArrVolume;
            afArrOpenInt = mafArrOpenInt;
            return true;
        }
        catch (Exception err)
        {
            modOTError.LogError(err, err.GetHashCode(), err.Message, err.StackTrace, true);
            return false;
        }
    }
}
