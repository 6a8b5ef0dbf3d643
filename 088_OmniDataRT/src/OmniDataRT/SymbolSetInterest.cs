/*
 * Carries a Symbol with a priority, a requested interest byte and the previous interest byte, all
 * settable after construction.
 */
namespace OmniDataRT
{
	internal class SymbolSetInterest
	{
		private Symbol moSymbol;
		private int    mnPriority;
		private byte   mbyInterest;
		private byte   mbyPrevInterest;
		
		public SymbolSetInterest(Symbol oSymbol)
		{
			moSymbol = oSymbol;
		}
		
		/// <summary>
		/// Copies all four values; the new object refers to the same Symbol instance rather than a
		/// copy of it.
		/// </summary>
		public SymbolSetInterest(SymbolSetInterest original)
		{
			moSymbol = original.Symbol;
			mnPriority = original.Priority;
			mbyInterest = original.mbyInterest;
			mbyPrevInterest = original.PrevInterest;
		}
		
		public Symbol Symbol
		{
			get { return moSymbol; }
			set { moSymbol = value; }
		}

		public int Priority
		{
			get { return mnPriority; }
			set { mnPriority = value; }
		}

		public byte Interest
		{
			get { return mbyInterest; }
			set { mbyInterest = value; }
		}
		
		public byte PrevInterest
		{
			get { return mbyPrevInterest; }
			set { mbyPrevInterest = value; }
		}
	}
}
