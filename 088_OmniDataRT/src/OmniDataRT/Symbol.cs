/*
 * Represents one client's subscription to a symbol. Identity fields are fixed at construction; the
 * server id, the link to the shared ServerSymbol, interest, stats flags, session hours and extra
 * last-sale subscribers can change later. Only ServerId, CurrentInterest, StatsPending and
 * StatsCompleted go through the CNSLock; the other accessors are plain. PublishFields delivers
 * each update to the client callback first and then to every registered subscriber.
 */
using System;
using System.Collections.Generic;
using EldeLin;

namespace OmniDataRT
{
	internal class Symbol
	{
		private int					mnClientId;
		private int 				mnServerId;
		private ServerSymbol 		moServerSymbol;
		private string				msKey;		
		private string  			msSymbolId;
		private EldeLin.enuSymbolType		mnType;
		private string				msCountry;
		private string				msExchange;
		private string 				msVendorSymbolId;
		private string 				msOmniDataSymbolId;
		private NanexxTypes.enuExchanges	mnServerExchange;
		private int					mnRequestFieldsMask;
		private bool				mbInvalid;
		private byte				mbyCurrentInterest;
		private bool				mbStatsPending;
		private bool				mbStatsCompleted;
		private System.TimeSpan 	mtSessionOpen;
		private System.TimeSpan 	mtSessionClose;
		private System.DateTime		mdInterestDeletedTime;
		private bool				mbGeneratedServerReconnect;
		private Dictionary <int,ILastSaleSubscriber> mlistSubscribers;
		private OSUtility.CNSLock   mlockData;

		public Symbol (int nClientId, string sKey, string  sSymbolId, string sVendorSymbolId, 
		               string sOmniDataSymbolId, string sCountry, string sExchange, EldeLin.enuSymbolType nSymbolType)
		{
			msKey              = sKey;
			msSymbolId         = sSymbolId;
			mnType             = nSymbolType;
			msCountry          = sCountry;
			msExchange         = sExchange;
			msVendorSymbolId   = sVendorSymbolId;
			msOmniDataSymbolId = sOmniDataSymbolId;
			// Starts as the enum's invalid value until a server exchange is assigned.
			mnServerExchange   = NanexxTypes.enuExchanges.enuInvalid;
			mnClientId         = nClientId;
			mbInvalid          = false;
			// The default session runs from 00:00 to 23:59.
			mtSessionOpen      = new TimeSpan (0, 0, 0);
			mtSessionClose     = new TimeSpan (23, 59, 0);
			// Starts at DateTime.MinValue until a time is assigned.
			mdInterestDeletedTime = DateTime.MinValue;
			mlockData          = new OSUtility.CNSLock("", "DataLock_"+sSymbolId, OmniDataRT.RTUtils.LOCK_TIMEOUT);
			mlistSubscribers   = new Dictionary<int,ILastSaleSubscriber>();
		}

		public int ClientId
		{ 
			get { return mnClientId; }
		}

		public string Key
		{
			get { return msKey; }
		}
		
		public string SymbolId
		{ 
			get { return msSymbolId; }
		}
		
		public string Exchange
		{
			get { return msExchange; }
		}
		
		public string Country
		{
			get { return msCountry; }
		}

		public EldeLin.enuSymbolType Type
		{
			get { return mnType; }
		}
		
		public string VendorSymbolId
		{
			get { return msVendorSymbolId; }
		}
		
		public string OmniDataSymbolId
		{
			get { return msOmniDataSymbolId; }
		}
		
		public int ServerId
		{ 
			get { 
				mlockData.AcquireReaderLock();
				try {
					return mnServerId;
				}
				finally {
					mlockData.ReleaseReaderLock();
				}
			}
			set {
				mlockData.AcquireWriterLock();
				try {
					mnServerId = value;
				}
				finally {
					mlockData.ReleaseWriterLock();
				}
			}
		}

		public ServerSymbol ServerSymbol
		{
			get { return moServerSymbol; }
			set { moServerSymbol = value; }
		}
		
		
		public NanexxTypes.enuExchanges ServerExchange
		{ 
			get { return mnServerExchange; }
			set { mnServerExchange = value; }
		}
		
				
		public byte CurrentInterest
		{ 
			get { 
				mlockData.AcquireReaderLock();
				try {
					return mbyCurrentInterest; 
				}
				finally {
					mlockData.ReleaseReaderLock();
				}
			}
			set {
				mlockData.AcquireWriterLock();
				try {
					mbyCurrentInterest = value;
				}
				finally {
					mlockData.ReleaseWriterLock();
				}
			}
		}

		public bool Invalid
		{
			get { return mbInvalid; }
			set { mbInvalid = value; }
		}
		
		public int RequestFieldsMask
		{ 
			get { return mnRequestFieldsMask; }
			set { mnRequestFieldsMask = value; }
		}
		
		public bool GeneratedServerReconnect
		{
			get { return mbGeneratedServerReconnect; }
			set { mbGeneratedServerReconnect = value;}
		}
		
		public bool StatsPending
		{ 
			get { 
				mlockData.AcquireReaderLock();
				try {
					return mbStatsPending; 
				}
				finally {
					mlockData.ReleaseReaderLock();
				}
			}
			set {
				mlockData.AcquireWriterLock();
				try {
					mbStatsPending = value;
				}
				finally {
					mlockData.ReleaseWriterLock();
				}
			}
		}

		
		public bool StatsCompleted
		{ 
			get { 
				mlockData.AcquireReaderLock();
				try {
					return mbStatsCompleted; 
				}
				finally {
					mlockData.ReleaseReaderLock();
				}
			}
			set {
				mlockData.AcquireWriterLock();
				try {
					mbStatsCompleted = value;
				}
				finally {
					mlockData.ReleaseWriterLock();
				}
			}
		}
		
		public TimeSpan SessionOpen
		{
			get { return mtSessionOpen; }
			set { mtSessionOpen = value; }
		}
		
		public TimeSpan SessionClose
		{
			get { return mtSessionClose; }
			set { mtSessionClose = value; }
		}
		
		public DateTime InterestDeletedTime
		{
			get { return mdInterestDeletedTime; }
			set { mdInterestDeletedTime = value; }
		}
		
		public OSUtility.CNSLock Lock
		{
			get { return mlockData; }
		}
		
		/// <summary>
		/// Joins the parts with ';' and the type's numeric value, for example "ABC", "US", "X" and
		/// type 2 give "ABC;US;X;2".
		/// </summary>
		public static string MakeKey (string sSymbol, string sCountry, string sExchange, EldeLin.enuSymbolType nSymbolType)
		{
			return sSymbol + ";" + sCountry + ";" + sExchange + ";" + (int)nSymbolType;
		}		
		
		/// <summary>
		/// Dictionary.Add throws ArgumentException for an id already present; no lock is taken.
		/// </summary>
		public void AddSubscriber(int nId, ILastSaleSubscriber subscriber)
		{
			mlistSubscribers.Add(nId, subscriber);
		}

		/// <summary>
		/// Removing an id that is not present does nothing.
		/// </summary>
		public void RemoveSubscriber(int nId)
		{
			mlistSubscribers.Remove(nId);
		}
		
		/// <summary>
		/// With a null client nothing is sent, not even to subscribers. A subscriber that throws
		/// stops the remaining ones and the exception reaches the caller.
		/// </summary>
		public void PublishFields (EldeLin.IOTRealTimeClient oClient, int nSymbolId, short nNumFields, EldeLin.enuField[] anTradeFieldIds, object[] aoTradeFieldValues, bool bCorrection)
		{
			if (oClient == null)
				return;
			
			oClient.OnFieldChange (nSymbolId, nNumFields, anTradeFieldIds, aoTradeFieldValues, bCorrection);
			
			foreach (ILastSaleSubscriber subscriber in mlistSubscribers.Values)
			{
				subscriber.NotifyFields(oClient, nNumFields, anTradeFieldIds, aoTradeFieldValues, bCorrection);
			}
		}
	}
}
