/*
 * Carries the full identity of a series, given as country, exchange, symbol type, symbol,
 * periodicity and compression, and passes it to the client's OnServerCorrection when sent. It
 * refers to the series by these values instead of a handle, so the base symbol handle stays zero.
 */
using EldeLin;

internal class EventServerCorrection : EventBase
{
    #region "Variables"

    private string msCountry;
    private string msExchange;
    private enuSymbolType mnSymbolType;
    private string msSymbol;
    private enuPeriodicity mnPeriodicity;
    private short mnCompression;

    #endregion
    #region "Methods"

    public EventServerCorrection(ushort priority, uint sequenceNumber,
        string sCountry, string sExchange, enuSymbolType nSymbolType,
        string sSymbol, enuPeriodicity nPeriodicity, short nCompression)
        : base(priority, sequenceNumber, 0)
    {
        msCountry = sCountry;
        msExchange = sExchange;
        mnSymbolType = nSymbolType;
        msSymbol = sSymbol;
        mnPeriodicity = nPeriodicity;
        mnCompression = nCompression;
    }

    public override void Send(EldeLin.IRTManagerEvents oClient)
    {
        oClient.OnServerCorrection(
            msCountry, msExchange, mnSymbolType, msSymbol, 
            mnPeriodicity, mnCompression);
    }
    #endregion
}
