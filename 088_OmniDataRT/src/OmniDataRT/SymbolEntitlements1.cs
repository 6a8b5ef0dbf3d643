/*
 * Keeps a set of excluded symbol keys; IsEntitled answers false for any listed key and true
 * otherwise.
 */
namespace OmniDataRT
{
	internal class SymbolEntitlements1
	{
		System.Collections.Generic.Dictionary<string, bool> mcolSymbols = new System.Collections.Generic.Dictionary<string, bool>();
		
		/// <summary>
		/// The argument is not used. A second call throws, because Dictionary.Add rejects the key
		/// already added.
		/// </summary>
		public void Download(string sDalrizaId)
		{
			mcolSymbols.Add("ES", false);
		}
		
		public bool IsEntitled (string sSymbol)
		{
			if (mcolSymbols.ContainsKey(sSymbol))
				return false;
			
			return true;
		}
		
	}
}
