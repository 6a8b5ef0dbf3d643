/*
 * Represents one symbol on the server side, shared by every client Symbol subscribed to it. It
 * tracks session prices, net change and a short history of bid moves, and it passes field updates,
 * server id changes and errors on to each client symbol. The CNSLock guards the server id and the
 * client list; most price fields have plain accessors with no locking. Where a method touches
 * client symbols, this object's lock is taken first and each symbol's own lock second.
 */
using System;
using System.Collections.Generic;
using EldeLin;

namespace OmniDataRT
{
	internal class ServerSymbol
	{
		private int   				mnServerId;
		private int   				mnPrevServerId;
		private string 				msServerSymbolId;
		private List<Symbol> 		mlistClientSymbols;
		private OSUtility.CNSLock 	mlockData;
		private uint				mnVolume;
		private double				mdOpenPrice;
		private double				mdHighPrice;
		private double				mdLowPrice;
		private double				mdLastPrice;
		private double				mdClosePrice;
		private bool				mbOpenPriceSet;
		private double				mdPrevPrice;
		private double				mdNet;
		private double				mdNetPct;
		private double				mdPrevBid;
		/// <summary>
		/// Holds up to nine '+', '-' or '=' marks, newest first.
		/// </summary>
		private string				msBidIndicator = "";
		private DateTime			mdLastTradeAt;
		private DateTime			mdLastQuoteAt;
		
		public ServerSymbol (string sSymbol)
		{
			msServerSymbolId   = sSymbol;
			mlockData          = new OSUtility.CNSLock ("", "DataLock_" + sSymbol, OmniDataRT.RTUtils.LOCK_TIMEOUT);
			mlistClientSymbols = new List<Symbol> ();
			// Starts as true; any later change comes through the setter.
			OpenPriceSet       = true;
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
		
		public int PrevServerId
		{
			// Read without the lock; only SetNewServerId changes it.
			get { return mnPrevServerId; }
		}
		
		public string ServerSymbolId
		{
			get { return msServerSymbolId; }
			set { msServerSymbolId = value; }
		}
		
		public bool OpenPriceSet
		{
			get { return mbOpenPriceSet; }
			set { mbOpenPriceSet = value; }
		}
		
		public uint Volume
		{
			get { return mnVolume; }
			set { mnVolume = value; }
		}
		
				public double OpenPrice
		{
			get { return mdOpenPrice; }
			set { mdOpenPrice = value; }
		}
		
		public double HighPrice
		{
			get { return mdHighPrice; }
			set { mdHighPrice = value; }
		}
		
		public double LowPrice
		{
			get { return mdLowPrice; }
			set { mdLowPrice = value; }
		}
		
		public double LastPrice
		{
			get { return mdLastPrice; }
			set { mdLastPrice = value; }
		}
		
		public double ClosePrice
		{
			get { return mdClosePrice; }
			set { mdClosePrice = value; }
		}

		public double PrevPrice
		{
			get { return mdPrevPrice; }
			set { mdPrevPrice = value; }
		}

		public double Net
		{
			get { return mdNet; }
		}

		public double NetPct
		{
			get { return mdNetPct; }
		}

		public double PrevBid
		{
			get { return mdPrevBid; }
			set { mdPrevBid = value; }
		}

		public string BidIndicator
		{
			get { return msBidIndicator; }
		}

		public DateTime LastTradeAt
		{
			get { return mdLastTradeAt; }
			set { mdLastTradeAt = value; }
		}
		
		public DateTime LastQuoteAt
		{
			get { return mdLastQuoteAt; }
			set { mdLastQuoteAt = value; }
		}
				
				
		public int ClientSymbolsCount
		{
			get {
				mlockData.AcquireReaderLock();
				try {
					return mlistClientSymbols.Count;
				}
				finally {
					mlockData.ReleaseReaderLock();
				}
			}
		}
		
		public OSUtility.CNSLock Lock
		{
			get { return mlockData; }
		}
		
		/// <summary>
		/// Returns true when every client symbol reports completed stats, and also when the list is
		/// empty.
		/// </summary>
		public bool StatsCompleted ()
		{
			mlockData.AcquireReaderLock();
			try {
				foreach (Symbol oSymbol in mlistClientSymbols) {
					if (!oSymbol.StatsCompleted)
						return false;
				}
				
				return true;
			}
			finally {
				mlockData.ReleaseReaderLock();
			}
		}
		
		/// <summary>
		/// Rejects the quote if open, high, low or close is zero. Otherwise it widens low and high
		/// so they bound all four prices. Example: O=10, H=9, L=8, C=11 leaves low at 8 and raises
		/// high to max(9,10,8,11)=11. The fields are changed in place without taking the lock.
		/// </summary>
		public bool ValidateQuote ()
		{
			if (mdOpenPrice == 0 || mdHighPrice == 0 || mdLowPrice == 0 || mdClosePrice == 0)
				return false;

			if (mdLowPrice > mdOpenPrice || mdLowPrice > mdHighPrice || mdLowPrice > mdClosePrice)
			{
				mdLowPrice   = System.Math.Min (mdLowPrice, System.Math.Min(mdOpenPrice, System.Math.Min(mdHighPrice, mdClosePrice)));
			}

			if (mdHighPrice < mdOpenPrice || mdHighPrice < mdLowPrice || mdHighPrice < mdClosePrice)
			{
				mdHighPrice  = System.Math.Max (mdHighPrice, System.Math.Max(mdOpenPrice, System.Math.Max(mdLowPrice, mdClosePrice)));
			}

			return true;
		}

		/// <summary>
		/// No duplicate check is made; a symbol added twice stays twice, and RemoveClientSymbol
		/// removes one occurrence per call.
		/// </summary>
		public void AddClientSymbol (Symbol clientSymbol)
		{
			mlockData.AcquireWriterLock();
			try {
				mlistClientSymbols.Add (clientSymbol);
			}
			finally {
				mlockData.ReleaseWriterLock();
			}
		}

		public void RemoveClientSymbol (Symbol clientSymbol)
		{
			mlockData.AcquireWriterLock();
			try {
				mlistClientSymbols.Remove (clientSymbol); 
			}
			finally {
				mlockData.ReleaseWriterLock();
			}				
		}
		
		/// <summary>
		/// The first call while PrevPrice is zero stores the price as the reference and leaves Net
		/// and NetPct unchanged. Later calls do not move the reference. NetPct rounds the ratio to
		/// four decimals and then scales it by 100, for example prev 50 and current 51 give Net 1
		/// and NetPct 2.
		/// </summary>
		public void CalcNetChange (double dCurrentPrice)
		{
			if (mdPrevPrice == 0)
			{
				mdPrevPrice = dCurrentPrice;
			}
			else
			{
				mdNet = dCurrentPrice - mdPrevPrice;
				mdNetPct = (System.Math.Round ((dCurrentPrice - mdPrevPrice) / mdPrevPrice, 4) * 100);
			}
		}

		/// <summary>
		/// The first call while PrevBid is zero only stores the bid. Each later call prepends a
		/// mark for up, down or unchanged, keeps nine marks, and moves PrevBid on. Example: prev
		/// 10, then bids 11, 11, 9 give "+", "=+", "-=+". A zero bid resets things so the next call
		/// only seeds again.
		/// </summary>
		public void CalcBidIndicator (double dCurrentBid)
		{
			if (mdPrevBid == 0)
			{
				mdPrevBid = dCurrentBid;
			}
			else
			{
				msBidIndicator = msBidIndicator.Insert (0, (dCurrentBid > mdPrevBid ? "+" : (dCurrentBid < mdPrevBid ? "-" : "=")));
				if (msBidIndicator.Length > 9) msBidIndicator = msBidIndicator.Remove(9);
				mdPrevBid = dCurrentBid;
			}
		}
		
		/// <summary>
		/// Under the writer lock, stamps both activity times with local now, keeps the old id as
		/// PrevServerId, and gives every client symbol the new id and a back-reference to this
		/// object.
		/// </summary>
		public void SetNewServerId (int nServerId)
		{
			mlockData.AcquireWriterLock();
			try {
				mdLastQuoteAt  = System.DateTime.Now;
				mdLastTradeAt  = System.DateTime.Now;
				mnPrevServerId = mnServerId;
				mnServerId     = nServerId;
				
				foreach (Symbol oSymbol in mlistClientSymbols) {
					oSymbol.ServerId     = nServerId;
					oSymbol.ServerSymbol = this;
				}
			}
			finally {
				mlockData.ReleaseWriterLock();
			}
		}
		
		/// <summary>
		/// Sends the same field arrays to each client symbol, tagged with that symbol's own client
		/// id.
		/// </summary>
		public void PublishFields (IOTRealTimeClient oClient, short nNumFields, EldeLin.enuField[] anTradeFieldIds, object[] aoTradeFieldValues, bool bCorrection)
		{
			mlockData.AcquireReaderLock();
			try {
				foreach (Symbol oSymbol in mlistClientSymbols) {
					oSymbol.PublishFields (oClient, oSymbol.ClientId, nNumFields, anTradeFieldIds, aoTradeFieldValues, bCorrection);         				
				}
			}
			finally {
				mlockData.ReleaseReaderLock();
			}
		}
		
		/// <summary>
		/// Leaves every client symbol's writer lock held after returning; this object's reader lock
		/// is held only while looping. It must be paired with UnlockClientSymbols, which releases
		/// over the list as it stands then, so both match only if the list did not change in
		/// between.
		/// </summary>
		public void LockClientSymbols ()
		{
			mlockData.AcquireReaderLock();
			try {
				foreach (Symbol oSymbol in mlistClientSymbols) {
					oSymbol.Lock.AcquireWriterLock();
				}
			}
			finally {
				mlockData.ReleaseReaderLock();
			}
		}
		
		public void UnlockClientSymbols ()
		{
			mlockData.AcquireReaderLock();
			try {
				foreach (Symbol oSymbol in mlistClientSymbols) {
					oSymbol.Lock.ReleaseWriterLock();
				}
			}
			finally {
				mlockData.ReleaseReaderLock();
			}
		}
		
		/// <summary>
		/// Marks each client symbol invalid before raising the callback, so a symbol already
		/// invalid is skipped and each one is reported at most once until its flag is cleared.
		/// </summary>
		public void PublishSymbolError (IOTRealTimeClient oClient, enuErrorCode nError)
		{
			mlockData.AcquireReaderLock();
			try {
				foreach (Symbol oSymbol in mlistClientSymbols) {
					if (!oSymbol.Invalid){
						oSymbol.Invalid = true;
						oClient.OnSymbolError (oSymbol.ClientId, nError);
					}
				}
			}
			finally {
				mlockData.ReleaseReaderLock();
			}
		}
	}
}
