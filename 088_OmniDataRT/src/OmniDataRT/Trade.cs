/*
 * Read-only struct that groups a symbol name, a numeric server symbol id and a trade record; its
 * constructor is the only place the fields are set.
 */
namespace OmniDataRT
{
	internal struct Trade
	{
		private string msSymbol;
		private uint mnServerSymbolId;
		private NanexxTypes.NEXX_SType_Trade mtTradeData;

		public Trade (string sSymbol, uint nServerSymbolId, NanexxTypes.NEXX_SType_Trade tTradeData)
		{
			msSymbol         = sSymbol;
			mnServerSymbolId = nServerSymbolId;
			mtTradeData      = tTradeData;
		}
		
		public string Symbol
		{
			get { return msSymbol; }
		}
				
		public uint ServerSymbolId
		{
			get { return mnServerSymbolId; }
		}
		
		public NanexxTypes.NEXX_SType_Trade TradeData
		{
			get { return mtTradeData; }
		}
	}
}
