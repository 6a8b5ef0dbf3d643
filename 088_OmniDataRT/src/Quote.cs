/*
 * Holds a symbol, its numeric server id and one quote record as a value that is set once in the
 * constructor and only read afterwards.
 */
using System;
using OmniDataRT;

/// <summary>
/// As a struct, its default instance has a null symbol and a zero id.
/// </summary>
internal struct Quote
{
    /// <summary>
    /// Symbol for the quote
    /// </summary>
    private string msSymbol;
    /// <summary>
    /// Nanex symbol ID
    /// </summary>
    private UInt32 mnServerSymbolId;
    /// <summary>
    /// Quote data
    /// </summary>
    private NanexxTypes.NEXX_SType_BBOQuote mtQuoteData;

    /// <summary>
    /// Stores the arguments unchecked, so a null symbol or zero id passes through.
    /// </summary>
    public Quote(string sSymbol, UInt32 nServerSymbolId, NanexxTypes.NEXX_SType_BBOQuote tQuote)
    {
        msSymbol = sSymbol;
        mnServerSymbolId = nServerSymbolId;
        mtQuoteData = tQuote;
    }

    #region Properties
    public string Symbol
    {
        get
        {
            return msSymbol;
        }
    }

    public UInt32 ServerSymbolId
    {
        get
        {
            return mnServerSymbolId;
        }
    }

    public NanexxTypes.NEXX_SType_BBOQuote QuoteData
    {
        get
        {
            return mtQuoteData;
        }
    }
    #endregion

}
