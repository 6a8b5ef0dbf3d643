using System;
using System.Collections.Generic;
using System.Windows.Forms;
using OSUtility;
using EldeLin;







namespace OmniDataRT
{
	/// <summary>
	/// Collects the contract histories for one periodicity and compression of a continuous contract
	/// and merges them into a single series once every outstanding request has reported back.
	/// </summary>
	internal class ContinuousContractData
	{
		// This class stores all the information about history requests for continuous contracts

		private DateTime mdStartDate;
		private DateTime mdEndDate;
		
		private List<FutureContractInfo> mlistContracts;
		private Dictionary<int, DataRequest> mlistDataRequests;
		private CNSLock mDataRequestsLock;
		private Dictionary<string, DataRequest> mlistContractsData;
		private TypeBarInfo[] matBars;
		private int mnNumBars;
		private CNSLock mBarsLock;


		/// <summary>
		/// Periodicity and compression are not stored here; the caller keys instances by them
		/// instead.
		/// </summary>
		public ContinuousContractData(enuPeriodicity nPeriodicity, int nCompression, DateTime dStartDate, DateTime dEndDate)
		{
			mdStartDate = dStartDate;
			mdEndDate = dEndDate;
			mlistContracts = new List<FutureContractInfo>();
			mlistDataRequests = new Dictionary<int, DataRequest>();
			mlistContractsData = new Dictionary<string, DataRequest>();
			mDataRequestsLock = new CNSLock ("", "DataRequestsLock", 10000);
			matBars = new TypeBarInfo[500];
			mBarsLock = new CNSLock("", "BarsLock", 10000);
		}


		/// <summary>
		/// Leaves StartDate and EndDate at DateTime.MinValue until they are set, so the start-date
		/// filters keep every bar.
		/// </summary>
		public ContinuousContractData(enuPeriodicity nPeriodicity, int nCompression)
		{
			mlistContracts = new List<FutureContractInfo>();
			mlistDataRequests = new Dictionary<int, DataRequest>();
			mlistContractsData = new Dictionary<string, DataRequest>();
			mDataRequestsLock = new CNSLock ("", "DataRequestsLock", 10000);
			matBars = new TypeBarInfo[500];
			mBarsLock = new CNSLock("", "BarsLock", 10000);
		}


		public DateTime StartDate
		{
			get { return mdStartDate; }
			set { mdStartDate = value; }
		}


		public DateTime EndDate
		{
			get { return mdEndDate; }
			set { mdEndDate = value; }
		}

		public List<FutureContractInfo> Contracts
		{
			get { return mlistContracts; }
			set { mlistContracts = value; }
		}


		public void AddDataRequest(DataRequest request)
		{
			mDataRequestsLock.AcquireWriterLock();
			try
				{
				mlistDataRequests.Add(request.Id, request);
				}
			finally
				{
				mDataRequestsLock.ReleaseWriterLock();
				}
		}


		/// <summary>
		/// A contract's history is kept only if it has bars that reach the requested start. A newer
		/// result for the same symbol replaces the older one.
		/// </summary>
		public void NotifyHistory(IOTRealTimeClient client, int nClientId, DataRequest request)
		{
			bool bIsContinuousContract = modFuturesUtils.IsContinuousContract(request.Symbol.SymbolId);

			if (bIsContinuousContract == true)
				{
				// We've received a continuous contract
				// We store that in the list of contracts even if we haven't received any data
				// because we need to adjust the data for rollover costs
				if (mlistContractsData.ContainsKey(request.Symbol.SymbolId))
					mlistContractsData.Remove(request.Symbol.SymbolId);

				mlistContractsData.Add(request.Symbol.SymbolId, request);
				}
			else
				{
				// We are building the history for the continuous contract
				// We only need to store the current contracts that have valid data
				// and are in the past range of the continuous contract request
				if (request.NumBarsReceived > 0 && (request.Date[0] >= mdStartDate || request.Date[request.NumBarsReceived - 1] > mdStartDate))
					{
					if (mlistContractsData.ContainsKey(request.Symbol.SymbolId))
						mlistContractsData.Remove(request.Symbol.SymbolId);
	
					mlistContractsData.Add(request.Symbol.SymbolId, request);
					}
				}

			// Called on every notification, whether or not the history was stored, so the pending
			// count still goes down.
			DataRequestCompleted(client, nClientId, request);
		}


		public void NotifyHistoryError(IOTRealTimeClient client, int nClientId, DataRequest request)
		{
			DataRequestCompleted(client, nClientId, request);
		}


		/// <summary>
		/// Only the call that removes the last pending request builds and publishes the series.
		/// Earlier calls return inside the lock and publish nothing.
		/// </summary>
		private void DataRequestCompleted(IOTRealTimeClient client, int nClientId, DataRequest request)
		{
			double[] adDate = null;
			float[] afOpen = null;
			float[] afHigh = null;
			float[] afLow = null;
			float[] afClose = null;
			float[] afVolume = null;
			float[] afOpenInt = null;
			int nNumBars = 0;

			// Flag this request as completed
			mDataRequestsLock.AcquireWriterLock();
			try
				{
				mlistDataRequests.Remove(request.Id);
				if (mlistDataRequests.Count != 0)
					return;
				}
			finally
				{
				mDataRequestsLock.ReleaseWriterLock();
				}

			// All requests are completed. Build the continuous contract data...
			BuildContinuousContractData(ref adDate, ref afOpen, ref afHigh, ref afLow, ref afClose, ref afVolume, ref afOpenInt, ref nNumBars);

			// The request passed here is only the one that finished last. Its periodicity and
			// compression label the whole merged series.
			client.OnDataChange(nClientId, request.Periodicity, request.Compression, nNumBars, adDate, afOpen, afHigh, afLow, afClose, afVolume, afOpenInt, true, false);
		}


		/// <summary>
		/// Builds the merged series in matBars. The native continuous series goes first, then each
		/// contract in list order, so that later contracts only add bars dated after the last
		/// stored bar.
		/// </summary>
		private void BuildContinuousContractData(ref double[] adDate, ref float[] afOpen, ref float[] afHigh, ref float[] afLow, ref float[] afClose, ref float[] afVolume, ref float[] afOpenInt, ref int nNumBars)
		{
			// Sort all the bars we received according to the contract roll rules
			int i;
			int nHistoryIndex = 0;
			DataRequest history, historyNext = null;
			FutureContractInfo contract, contractNext;
			bool bRolloverDone;
			string sContractId;
			DateTime dDate;
			int nShift;

			mBarsLock.AcquireReaderLock();
			try
			{
				string sSymbolRoot;
				// Assumes the first contract's symbol ends in two characters that can be dropped
				// to get the root, and that the list is not empty. An empty list throws here.
				sSymbolRoot = mlistContracts[0].Symbol.Substring(0, mlistContracts[0].Symbol.Length - 2);   // Jump the last two (..) for the continuous contract symbol signature
				
				// First add all the data from the native CC: ABC..
				if (mlistContractsData.ContainsKey(sSymbolRoot + ".." ) == true)
					{
					history = mlistContractsData[sSymbolRoot + ".." ];

					for (i = 0; i < history.NumBarsReceived; i++)
					{
						// Make sure we have enough bars
						if (nNumBars >= matBars.Length)
							Array.Resize(ref matBars, nNumBars + 500);

						// Store the new bar
						matBars[nNumBars].dDate = history.Date[i];
						matBars[nNumBars].tQuote.fOpen = history.Open[i];
						matBars[nNumBars].tQuote.fHigh = history.High[i];
						matBars[nNumBars].tQuote.fLow = history.Low[i];
						matBars[nNumBars].tQuote.fClose = history.Close[i];
						matBars[nNumBars].tQuote.fVolume = history.Volume[i];

						nNumBars++;
					}
				}
				
				// Contracts with no stored history are skipped. Their neighbours roll directly
				// into the next contract that does have data.
				for (i = 0; i < mlistContracts.Count; i++)
					{
					sContractId = mlistContracts[i].Symbol;

					if (mlistContractsData.ContainsKey(sContractId) == false)
						continue;

					bRolloverDone = false;
					nHistoryIndex = 0;

					contract = mlistContracts[i];
					history = mlistContractsData[sContractId];
					// Looks ahead for the nearest later contract with stored history. If none is
					// found, historyNext keeps its value from the previous pass.
					if (i < mlistContracts.Count - 1)
					{
						contractNext = mlistContracts[i + 1];
						nShift = 1;
						while (mlistContractsData.ContainsKey(contractNext.Symbol) == false)
						{
							nShift++;
							if (i + nShift < mlistContracts.Count)
								contractNext = mlistContracts[i+nShift];
							else
							{
								contractNext = null;
								break;
							}
						}
							
						if (contractNext != null)
							historyNext = mlistContractsData[contractNext.Symbol];
					}

					// The switch point is the earlier of the rollover date and seven days before
					// first notice. For example, first notice on the 20th with rollover on the
					// 18th gives the 13th.
					dDate = contract.RolloverDate < contract.FirstNotice.AddDays(-7) ? contract.RolloverDate : contract.FirstNotice.AddDays(-7);

					// Every branch that runs fills slot nNumBars. A bar that is not stored is
					// skipped without advancing nNumBars, so no slot is left unfilled on this
					// pass.
					for (int n = 0; n < history.NumBarsReceived; n++)
					{
						// Skip bars that are not after the last stored bar
						if (nNumBars > 1 && history.Date[n] <= matBars[nNumBars-1].dDate)
							continue;

						// Make sure we have enough bars
						if (nNumBars >= matBars.Length)
							Array.Resize(ref matBars, nNumBars + 500);

						// Store all bars before rollover date
						if (history.Date[n] < dDate)
						{
							// Before rollover
							// Store the current bar
							matBars[nNumBars].dDate = history.Date[n];
							matBars[nNumBars].tQuote.fOpen = history.Open[n];
							matBars[nNumBars].tQuote.fHigh = history.High[n];
							matBars[nNumBars].tQuote.fLow = history.Low[n];
							matBars[nNumBars].tQuote.fClose = history.Close[n];
							matBars[nNumBars].tQuote.fVolume = history.Volume[n];
						}
						// Check if bar is smaller than first notice and hasn't rolled over to the next contract yet
						else if (bRolloverDone == false && history.Date[n] <= contract.FirstNotice && i < mlistContracts.Count - 1)
						{
							// Check if bar already exists in the next contract
							nHistoryIndex = GetDateIndex(history.Date[n], historyNext, 0, true);
							// GetDateIndex can return the closest earlier bar of the next
							// contract, so the bar copied here may carry an earlier date's prices
							// under this date.
							if (nHistoryIndex >= 0 && (history.Date[n] == contract.FirstNotice || history.Volume[n] < historyNext.Volume[nHistoryIndex]))
							{
								// Roll over to second notice
								contract.RolloverDate = history.Date[n];
								// Adjust the prices of the bars already stored to adapt to rollover costs
								if (history.Close[n] != 0)
									AdjustHistoryPrices(historyNext.Close[nHistoryIndex] / history.Close[n]);
								// Copy bar from next contract
								matBars[nNumBars].dDate = history.Date[n];
								matBars[nNumBars].tQuote.fOpen = historyNext.Open[nHistoryIndex];
								matBars[nNumBars].tQuote.fHigh = historyNext.High[nHistoryIndex];
								matBars[nNumBars].tQuote.fLow = historyNext.Low[nHistoryIndex];
								matBars[nNumBars].tQuote.fClose = historyNext.Close[nHistoryIndex];
								matBars[nNumBars].tQuote.fVolume = historyNext.Volume[nHistoryIndex];
								bRolloverDone = true;
							}
							else
							{
								// Store the bar
								matBars[nNumBars].dDate = history.Date[n];
								matBars[nNumBars].tQuote.fOpen = history.Open[n];
								matBars[nNumBars].tQuote.fHigh = history.High[n];
								matBars[nNumBars].tQuote.fLow = history.Low[n];
								matBars[nNumBars].tQuote.fClose = history.Close[n];
								matBars[nNumBars].tQuote.fVolume = history.Volume[n];
							}
						}
						// Check if bar is past first notice, but hasn't expired yet
						else if ((bRolloverDone == true || history.Date[n] > contract.FirstNotice) && history.Date[n] <= contract.ExpirationDate)
						{
							// nHistoryIndex is reused as the search start, which relies on the
							// next contract's dates rising.
							nHistoryIndex = GetDateIndex(history.Date[n], historyNext, nHistoryIndex, true);
							if (nHistoryIndex < 0)
							{
								// Store the bar of the current contract
								matBars[nNumBars].dDate = history.Date[n];
								matBars[nNumBars].tQuote.fOpen = history.Open[n];
								matBars[nNumBars].tQuote.fHigh = history.High[n];
								matBars[nNumBars].tQuote.fLow = history.Low[n];
								matBars[nNumBars].tQuote.fClose = history.Close[n];
								matBars[nNumBars].tQuote.fVolume = history.Volume[n];
							}
							else
							{
								// Copy bar from next contract
								matBars[nNumBars].dDate = history.Date[n];
								matBars[nNumBars].tQuote.fOpen = historyNext.Open[nHistoryIndex];
								matBars[nNumBars].tQuote.fHigh = historyNext.High[nHistoryIndex];
								matBars[nNumBars].tQuote.fLow = historyNext.Low[nHistoryIndex];
								matBars[nNumBars].tQuote.fClose = historyNext.Close[nHistoryIndex];
								matBars[nNumBars].tQuote.fVolume = historyNext.Volume[nHistoryIndex];
							}
						}
						// Check if we're at the last contract
						else if (bRolloverDone == false && i == mlistContracts.Count - 1)
						{
							// The last contract in the list
							// Store the bar
							matBars[nNumBars].dDate = history.Date[n];
							matBars[nNumBars].tQuote.fOpen = history.Open[n];
							matBars[nNumBars].tQuote.fHigh = history.High[n];
							matBars[nNumBars].tQuote.fLow = history.Low[n];
							matBars[nNumBars].tQuote.fClose = history.Close[n];
							matBars[nNumBars].tQuote.fVolume = history.Volume[n];
						}
						// Check if bar is after expiration date, but exists in the next contract
						else if (history.Date[n] > contract.ExpirationDate)
						{
							nHistoryIndex = GetDateIndex(history.Date[n], historyNext, nHistoryIndex, true);
							if (nHistoryIndex >= 0)
							{
								// Copy bar from next contract
								matBars[nNumBars].dDate = history.Date[n];
								matBars[nNumBars].tQuote.fOpen = historyNext.Open[nHistoryIndex];
								matBars[nNumBars].tQuote.fHigh = historyNext.High[nHistoryIndex];
								matBars[nNumBars].tQuote.fLow = historyNext.Low[nHistoryIndex];
								matBars[nNumBars].tQuote.fClose = historyNext.Close[nHistoryIndex];
								matBars[nNumBars].tQuote.fVolume = historyNext.Volume[nHistoryIndex];
							}
							else
								continue;
						}
						else
							continue;

						nNumBars++;

					} // for n..
				}	// for i..

				// mnNumBars keeps the raw count. nNumBars is reset and reused as the count of bars
				// kept on or after the start date.
				mnNumBars = nNumBars;
				nNumBars = 0;

				// Transform the gathered data into the arrays expected by OnDataChange
				adDate = new double[mnNumBars];
				afOpen = new float[mnNumBars];
				afHigh = new float[mnNumBars];
				afLow = new float[mnNumBars];
				afClose = new float[mnNumBars];
				afVolume = new float[mnNumBars];
				afOpenInt = new float[mnNumBars];

				// Sort the array
				Array.Sort(matBars, 0, mnNumBars);

				for (i = 0; i < mnNumBars; i++)
				{
					// Bars before the start date are dropped only at this stage, so the price
					// adjustments still applied to them while the series was built.
					if (matBars[i].dDate >= mdStartDate)
					{
						adDate[nNumBars] = matBars[i].dDate.ToOADate();
						afOpen[nNumBars] = matBars[i].tQuote.fOpen;
						afHigh[nNumBars] = matBars[i].tQuote.fHigh;
						afLow[nNumBars] = matBars[i].tQuote.fLow;
						afClose[nNumBars] = matBars[i].tQuote.fClose;
						afVolume[nNumBars] = matBars[i].tQuote.fVolume;
						nNumBars++;
					}
				}
				
			}
			finally
			{
					mBarsLock.ReleaseReaderLock();
			}
			
		}	// BuildContinuousContractData
		


		/// <summary>
		/// Returns the index of the exact date, otherwise the closest earlier bar if
		/// bGetClosestIndex is set, otherwise -1. It expects Date in rising order and a non-empty
		/// array.
		/// </summary>
		private int GetDateIndex(DateTime dDate, DataRequest request, int nStart, bool bGetClosestIndex)
		{
			// Returns the index of the bar in request.Date that
			// matches the date passed in the dDate parameter

			// nSTart is used to start looking in a specific part of the array

			if (request == null)
				return -1;

			if (nStart < 0)
				nStart = 0;
			
			// The date isn't in this array
			if (request.Date[nStart] > dDate)
				return -1;

			// Look for the date
			for (int i = nStart; i < request.NumBarsReceived; i++)
			{
				if (dDate == request.Date[i])
					return i;
			}

			// We didn't find the date. Check if we should return the closest match
			if (bGetClosestIndex == true)
			{
				for (int i = nStart; i < request.NumBarsReceived; i++)
				{
					// Needs dDate to fall strictly between two neighbouring bars. A date past the
					// last bar returns -1.
					if (i > 0 && dDate < request.Date[i] && dDate > request.Date[i-1])
						return i-1;
				}
			}
			
			// Return no index found
			return -1;

		}	// GetDateIndex
		



		/// <summary>
		/// Multiplies the open, high, low and close of every slot in the array, not just the filled
		/// ones. Volume is left unscaled.
		/// </summary>
		private void AdjustHistoryPrices(float fRatio)
		{
			// Adjust the data to account for the rollover costs
			for (int i = 0; i < matBars.Length - 1; i++)
			{
				matBars[i].tQuote.fClose = matBars[i].tQuote.fClose * fRatio;
				matBars[i].tQuote.fLow = matBars[i].tQuote.fLow * fRatio;
				matBars[i].tQuote.fOpen = matBars[i].tQuote.fOpen * fRatio;
				matBars[i].tQuote.fHigh = matBars[i].tQuote.fHigh * fRatio;
			}

		}	// AdjustHistoryPrices
		

	}	// ContinuousContractData

}	// namespace
