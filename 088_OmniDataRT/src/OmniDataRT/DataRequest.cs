/*
 * Holds one history download: its request parameters, the bars received so far in parallel arrays,
 * status flags and a set of history subscribers. AddBars merges batches. The first batch is
 * adopted as is, and later batches are kept only for the part that lies before the bars already
 * held, which is copied to the front. PublishHistory trims the arrays to the received count, sends
 * the bars to the client unless the request is for internal use, and then notifies every
 * subscriber. PublishError sends whatever bars are held, marks the request invalid and the
 * symbol's stats as finished, and notifies subscribers of the error.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using OSUtility;
using EldeLin;




namespace OmniDataRT
{
	//-------------------------------------------------------------
	internal class DataRequest
	{
		private int mnId;
		private Symbol moSymbol;
		private INSTradePeriodPC moTradeSession;
		private DateTime mdLocalStartDate;
		private DateTime mdServerStartDate;
		private DateTime mdLocalEndDate;
		private DateTime mdServerEndDate;
		private DateTime mdEndDateForced;
		private int mnNumBarsRequested;
		private int mnNumBarsExpected;
		private enuPeriodicity mnPeriodicity;
		private short mnCompression;
		private short mnDownloadCompression;
		private bool mbDownloadPrePostMarketData;
		private bool mbUsedForStats;
		private bool mbUseNumBarsRequested;
		private bool mbUseEndDate;
		private bool mbForceEndDate;

		private int mnNumBarsReceived;

		/// <summary>
		/// These arrays can be longer than NumBarsReceived until RedimDataArrays runs, so only
		/// indices below NumBarsReceived are meaningful.
		/// </summary>
		public DateTime[] Date;
		public float[] Open;
		public float[] High;
		public float[] Low;
		public float[] Close;
		public float[] Volume;

		private bool mbInProgress;
		private bool mbCompleted;
		private bool mbCanceled;
		private bool mbInvalid;
		private bool mbInternalUse;

		private DateTime mdLastChecked;
		private int mnNumTrials;

		/// <summary>
		/// Keyed by subscriber id; each id may appear at most once.
		/// </summary>
		private Dictionary<int, IHistorySubscriber> mlistSubscribers;

		public DataRequest(int nId, Symbol oSymbol, INSTradePeriodPC oTradeSession, DateTime dLocalStartDate, DateTime dServerStartDate, DateTime dLocalEndDate, DateTime dServerEndDate, int nNumBars, enuPeriodicity nPeriodicity, short nCompression, short nDownloadCompression, bool bDownloadPrePostMarketData, bool bUsedForStats, bool bUseNumBarsRequested, bool bUseEndDate)
		{
			moTradeSession = oTradeSession;
			mnId = nId;
			moSymbol = oSymbol;
			mdLocalStartDate = dLocalStartDate;
			mdServerStartDate = dServerStartDate;
			mdLocalEndDate = dLocalEndDate;
			mdServerEndDate = dServerEndDate;
			mnNumBarsRequested = nNumBars;
			// Integer division converts the requested bar count into download-sized bars: 100 bars
			// at compression 5 downloaded at 1 gives 500, and 100 at 3 over 2 gives 150. A
			// download compression of zero throws DivideByZeroException.
			mnNumBarsExpected = (nNumBars * nCompression) / nDownloadCompression;
			mnPeriodicity = nPeriodicity;
			mnCompression = nCompression;
			mnDownloadCompression = nDownloadCompression;
			mbDownloadPrePostMarketData = bDownloadPrePostMarketData;
			mbUsedForStats = bUsedForStats;
			mbUseNumBarsRequested = bUseNumBarsRequested;
			mbUseEndDate = bUseEndDate;
			mbInProgress = false;
			mbCompleted = false;
			mbInvalid = false;

			mlistSubscribers = new Dictionary<int, IHistorySubscriber>();
		}


		public int Id
		{
			get { return mnId; }
		}


		public Symbol Symbol
		{
			get { return moSymbol; }
		}


		public DateTime LocalStartDate
		{
			get { return mdLocalStartDate; }
		}
		

		public DateTime LocalEndDate
		{
			get { return mdLocalEndDate; }
		}


		public DateTime ServerStartDate
		{
			get { return mdServerStartDate; }
		}


		public DateTime ServerEndDate
		{
			get { return mdServerEndDate; }
		}


		public DateTime EndDateForced
		{
			get { return mdEndDateForced; }
			set { mdEndDateForced = value; }
		}


		public int NumBarsRequested
		{
			get { return mnNumBarsRequested; }
		}


		public int NumBarsExpected
		{
			get { return mnNumBarsExpected; }
		}


		public enuPeriodicity Periodicity
		{
			get { return mnPeriodicity; }
		}


		public short Compression
		{
			get { return mnCompression; }
		}


		public short DownloadCompression
		{
			get { return mnDownloadCompression; }
		}


		public bool DownloadPrePostMarketData
		{
			get { return mbDownloadPrePostMarketData; }
		}


		public bool UsedForStats
		{
			get { return mbUsedForStats; }
		}


		public bool UseNumBarsRequested
		{
			get { return mbUseNumBarsRequested; }
		}


		public bool UseEndDate
		{
			get { return mbUseEndDate; }
		}


		public bool ForceEndDate
		{
			get { return mbForceEndDate; }
			set { mbForceEndDate = value; }
		}


		public bool InProgress
		{
			get { return mbInProgress; }
			set { mbInProgress = value; }
		}


		public bool Completed
		{
			get { return mbCompleted; }
			set { mbCompleted = value; }
		}

		public bool InternalUse
		{
			get { return mbInternalUse; }
			set { mbInternalUse = value; }
		}

		public bool Canceled
		{
			get { return mbCanceled; }
		}


		public bool Invalid
		{
			get { return mbInvalid; }
			set { mbInvalid = value; }
		}


		public DateTime LastChecked
		{
			get { return mdLastChecked; }
			set { mdLastChecked = value; }
		}


		public int NumTrials
		{
			get { return mnNumTrials;  }
			set { mnNumTrials = value; }
		}


		public int NumBarsReceived
		{
			get { return mnNumBarsReceived; }
		}


		//-----------------------------------------------------
		public double[] OADate()
		{
			// Converts only the received bars, so the result has exactly NumBarsReceived entries
			// even when Date is longer.
			double[] adOADate = new double[mnNumBarsReceived];
			for (int i = 0; i < mnNumBarsReceived; i++)
			{
				adOADate[i] = Date[i].ToOADate();
			}

			return adOADate;
		}


		public INSTradePeriodPC TradeSession
		{
			get { return moTradeSession; }
		}

		public void Cancel()
		{
			mbCanceled = true;
		}


		//---------------------------------------------------------------------------
		public bool AddBars(int nNumBars, DateTime[] adDate, float[] afOpen, float[] afHigh, float[] afLow, float[] afClose, float[] afVolume)
		{
			// An empty batch changes nothing and counts as accepted.
			if (nNumBars == 0)
				return true;
			
			// The first batch's arrays are taken by reference, not copied, so they may be longer
			// than nNumBars and they share storage with the caller.
			if (mnNumBarsReceived == 0)
			{	
				mnNumBarsReceived = nNumBars;
				Date = adDate;
				Open = afOpen;
				High = afHigh;
				Low = afLow;
				Close = afClose;
				Volume = afVolume;
				return true;
			}


			// The new bars are already contained in the current data
			if (adDate[0] >= Date[0] && adDate[nNumBars - 1] <= Date[mnNumBarsReceived - 1])
				return false;

			
			// The new bars are completely after the end of the current data
			if ( adDate[0] > Date[mnNumBarsReceived - 1])
				return false;


			// The new bars start inside the current data
			if ( adDate[0] >= Date[0])
				return false;


			// By this point the batch starts before the held data. Trailing bars dated at or after
			// the first held bar are dropped: held data starting at day 10 and a batch of days 5
			// to 12 leaves days 5 to 9.
			while ( nNumBars > 0 && adDate[nNumBars - 1] >= Date[0])
				nNumBars--;

			if (nNumBars == 0)
				return false;

			// Prepend the new bars that come before the current data
		
			Array.Resize(ref Date, nNumBars + mnNumBarsReceived);
			// Grows every array first so there is room to shift the held bars right.
			Array.Resize(ref Open, nNumBars + mnNumBarsReceived);
			Array.Resize(ref High, nNumBars + mnNumBarsReceived);
			Array.Resize(ref Low, nNumBars + mnNumBarsReceived);
			Array.Resize(ref Close, nNumBars + mnNumBarsReceived);
			Array.Resize(ref Volume, nNumBars + mnNumBarsReceived);

			// Array.Copy handles overlapping source and destination, so the held bars can be moved
			// up by nNumBars in place.
			Array.Copy(Date, 0, Date, nNumBars, mnNumBarsReceived);
			Array.Copy(Open, 0, Open, nNumBars, mnNumBarsReceived);
			Array.Copy(High, 0, High, nNumBars, mnNumBarsReceived);
			Array.Copy(Low, 0, Low, nNumBars, mnNumBarsReceived);
			Array.Copy(Close, 0, Close, nNumBars, mnNumBarsReceived);
			Array.Copy(Volume, 0, Volume, nNumBars, mnNumBarsReceived);
		
			// The older new bars then fill the freed front slots, which keeps Date ascending.
			Array.Copy(adDate, 0, Date, 0, nNumBars);
			Array.Copy(afOpen, 0, Open, 0, nNumBars);
			Array.Copy(afHigh, 0, High, 0, nNumBars);
			Array.Copy(afLow, 0, Low, 0, nNumBars);
			Array.Copy(afClose, 0, Close, 0, nNumBars);
			Array.Copy(afVolume, 0, Volume, 0, nNumBars);

			// For example, 3 held bars plus 2 prepended gives 5.
			mnNumBarsReceived += nNumBars;

			return true;

		}	// AddBars


		#region Subscriber Management
		public void AddSubscriber(int nId, IHistorySubscriber subscriber)
		{
			// Dictionary.Add throws ArgumentException if this id is already subscribed.
			mlistSubscribers.Add(nId, subscriber);
		}

		public void RemoveSubscriber(int nId)
		{
			// Removing an id that is not present does nothing.
			mlistSubscribers.Remove(nId);
		}

		#endregion


		//---------------------------------------------------
		public void RedimDataArrays()
		{
			// With nothing received, Date may never have been set, so it is not touched.
			if (mnNumBarsReceived == 0)
				return;
			
			if (Date.Length == mnNumBarsReceived)
				return;
		
			// Shrinks the arrays adopted from a batch so that consumers relying on Length see only
			// received bars.
			Array.Resize(ref Date, mnNumBarsReceived);
			Array.Resize(ref Open, mnNumBarsReceived);
			Array.Resize(ref High, mnNumBarsReceived);
			Array.Resize(ref Low, mnNumBarsReceived);
			Array.Resize(ref Close, mnNumBarsReceived);
			Array.Resize(ref Volume, mnNumBarsReceived);
		}


		//---------------------------------------------------------------
		public void PublishHistory(IOTRealTimeClient oClient, DataRequest dataRequest)
		{
			if (oClient == null)
				return;

			// The bars sent come from dataRequest, while the internal-use flag and the subscriber
			// list come from this instance.
			dataRequest.RedimDataArrays();

			if (!mbInternalUse)
			{
				// Open interest is not tracked; a new float array is all zeros.
				float[] afOpenInt = new float[dataRequest.NumBarsReceived];

				oClient.OnDataChange(dataRequest.Symbol.ClientId, dataRequest.Periodicity, dataRequest.Compression, dataRequest.NumBarsReceived, dataRequest.OADate(),
										dataRequest.Open, dataRequest.High, dataRequest.Low, dataRequest.Close, dataRequest.Volume, afOpenInt, true, false);
			}


			// Notify subscribers
			foreach (IHistorySubscriber subscriber in mlistSubscribers.Values)
			{
				// ContinuousContract subscribers forward this call to their holder, which removes
				// the request from its pending set and builds the combined series once none
				// remain.
				subscriber.NotifyHistory(oClient, dataRequest);
			}
		}


		//---------------------------------------------------------------
		public void PublishError(IOTRealTimeClient oClient)
		{
			if (!mbInternalUse)
			{
				// On error the client still receives whatever bars are held, possibly zero, with
				// the same shape as a normal publish.
				float[] afOpenInt = new float[mnNumBarsReceived];

				oClient.OnDataChange(moSymbol.ClientId, mnPeriodicity, mnCompression, mnNumBarsReceived, OADate(),
										Open, High, Low, Close, Volume, afOpenInt, true, false);
			}

			// These flags are set before subscribers are notified, so a subscriber sees the
			// request already marked invalid.
			mbInvalid = true;
			moSymbol.StatsPending = false;
			moSymbol.StatsCompleted = true;

			foreach (IHistorySubscriber subscriber in mlistSubscribers.Values)
			{
				subscriber.NotifyHistoryError(oClient, this);
			}
		}
		
    }	// class DataRequest
	
}	// namespace OmniDataRT 
