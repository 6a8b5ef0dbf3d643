/*
 * Pairs a symbol handle with an error code and reports both through the client's OnSymbolError, so
 * the client can tell which symbol failed.
 */
using EldeLin;

internal class EventSymbolError : EventBase
{
    #region "Variables"

    private enuErrorCode mnErrorCode;

    #endregion
    #region "Methods"

    public EventSymbolError(ushort priority, uint sequenceNumber, int nSymbolHandle, enuErrorCode nErrorCode)
        : base(priority, sequenceNumber, nSymbolHandle)
    {
        mnErrorCode = nErrorCode;
    }

    public override void Send(EldeLin.IRTManagerEvents oClient)
    {
        oClient.OnSymbolError(mnSymbolHandle, mnErrorCode);
    }
    #endregion
}
