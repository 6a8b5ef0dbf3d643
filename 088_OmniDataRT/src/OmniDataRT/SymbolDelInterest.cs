/*
 * Pairs a Symbol, fixed at construction, with a priority that can be changed.
 */
namespace OmniDataRT
{
	internal class SymbolDelInterest
	{
		private Symbol moSymbol;
		private int    mnPriority;
		
		public SymbolDelInterest(Symbol oSymbol)
		{
			moSymbol = oSymbol;
		}

		public Symbol Symbol
		{
			get { return moSymbol; }
		}

		public int Priority
		{
			get { return mnPriority; }
			set { mnPriority = value; }
		}
	}
}
