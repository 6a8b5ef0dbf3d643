using EldeLin;

namespace OmniDataRT
{
	/// <summary>Told of each field change a Symbol publishes (ContinuousContract relays them under its own id).</summary>
	internal interface ILastSaleSubscriber
	{
		void NotifyFields(IOTRealTimeClient oClient, short nNumFields, enuField[] anTradeFieldIds, object[] aoTradeFieldValues, bool bCorrection);
	}

	/// <summary>Told when a DataRequest's history arrives or fails.</summary>
	internal interface IHistorySubscriber
	{
		void NotifyHistory(IOTRealTimeClient client, DataRequest request);
		void NotifyHistoryError(IOTRealTimeClient client, DataRequest request);
	}
}
