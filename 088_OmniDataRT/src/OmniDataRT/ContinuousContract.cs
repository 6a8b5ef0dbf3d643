/*
 * Groups a futures symbol's history requests by periodicity and compression, giving each
 * combination its own ContinuousContractData holder. History success and error notifications go to
 * the holder that matches the request's periodicity and compression, and that holder counts
 * completions. Live trade field updates are not stored; they go straight to the client under this
 * symbol's ClientId. A holder is created on first use by any method that names its periodicity and
 * compression. Its requests must all be added through AddDataRequest before any of them completes,
 * because the holder builds and publishes once its pending set becomes empty.
 */
using System;
using System.Collections.Generic;

using System.Windows.Forms;
using OSUtility;
using EldeLin;




namespace OmniDataRT
{
	//--------------------------------------------------------------------------------------
	internal class ContinuousContract : Symbol, ILastSaleSubscriber, IHistorySubscriber
	{
		private string msTradingMonths;
		private string msContractExpirationRule;
		private string msContractRolloverRule;
		/// <summary>
		/// Keyed by the integer value of the periodicity, a semicolon and the compression; for
		/// example, an enum value of 3 with compression 5 gives "3;5".
		/// </summary>
		private Dictionary<string, ContinuousContractData> mData;
		private CNSLock mLockData;
		private string msContractFirstNoticeRule;


		public ContinuousContract(int nClientId, string sKey, string sSymbolId, string sVendorSymbolId, string sCountry, string sExchange, enuSymbolType nSymbolType, string sTradingMonths, string sContractExpirationRule, string sContractRolloverRule, string sContractFirstNoticeRule)
			: base(nClientId, sKey, sSymbolId, sVendorSymbolId, sVendorSymbolId, sCountry, sExchange, nSymbolType)
		{
			msTradingMonths = sTradingMonths;
			msContractExpirationRule = sContractExpirationRule;
			msContractRolloverRule = sContractRolloverRule;
			msContractFirstNoticeRule = sContractFirstNoticeRule;
			mData = new Dictionary<string, ContinuousContractData>();
			mLockData = new CNSLock("", "DataLock_" + sKey, 10000);
		}
		

		public string TradingMonths
		{
			get { return msTradingMonths; }
		}


		public string ContractExpirationRule
		{
			get { return msContractExpirationRule; }
		}

		public string ContractFirstNoticeRule
		{
			get { return msContractFirstNoticeRule; }
		}

		public string ContractRolloverRule
		{
			get { return msContractRolloverRule; }
		}


		//-------------------------------------------------------------------------
		public void SetRequestInfo(enuPeriodicity nPeriodicity, int nCompression, List<FutureContractInfo> contracts, DateTime dStartDate, DateTime dEndDate)
		{
			// If no holder exists yet for this pair, Data creates an empty one, so this works
			// before or after AddDataRequest.
			ContinuousContractData data = Data(nPeriodicity, nCompression);
			data.Contracts = contracts;
			data.StartDate = dStartDate;
			data.EndDate = dEndDate;
		}


		//----------------------------------------------------------
		public void AddDataRequest(DataRequest request)
		{
			Data(request.Periodicity, request.Compression).AddDataRequest(request);
		}



		#region IHistorySubscriber Members
		//-------------------------------------------------------------------------
		public void NotifyHistory(IOTRealTimeClient client, DataRequest request)
		{
			// Uses this symbol's ClientId rather than the request symbol's, so the finished series
			// is sent under the continuous symbol's id.
			Data(request.Periodicity, request.Compression).NotifyHistory(client, ClientId, request);
		}


		//-------------------------------------------------------------------------
		public void NotifyHistoryError(IOTRealTimeClient client, DataRequest request)
		{
			Data(request.Periodicity, request.Compression).NotifyHistoryError(client, ClientId, request);
		}

		#endregion


		#region ILastSaleSubscriber Members
		//---------------------------------------------------------------------
		public void NotifyFields(IOTRealTimeClient oClient, short nNumFields, enuField[] anTradeFieldIds, object[] aoTradeFieldValues, bool bCorrection)
		{
			oClient.OnFieldChange(ClientId, nNumFields, anTradeFieldIds, aoTradeFieldValues, bCorrection);
		}

		#endregion


		//-------------------------------------------------------------------------
		private ContinuousContractData Data(enuPeriodicity nPeriodicity, int nCompression)
		{
			// Takes the writer lock even for a plain lookup because a missing key is added here;
			// two callers asking for the same new key then get the same holder. The lock covers
			// only the dictionary; the holder returned is used outside it.
			mLockData.AcquireWriterLock();
			try
			{
				ContinuousContractData data;
				string sKey = ((int)nPeriodicity).ToString() + ";" + nCompression.ToString();
				if (mData.TryGetValue(sKey, out data) == false)
				{
					data = new ContinuousContractData(nPeriodicity, nCompression);
					mData.Add(sKey, data);
				}
				return data;
			}
			finally
			{
				mLockData.ReleaseWriterLock();
			}
		}
	}
}
