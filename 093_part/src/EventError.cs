/*
 * Stores an error code, description and source text, and forwards all three unchanged to the
 * client's OnError when sent. The event carries no symbol handle, so the base holds zero.
 */
using EldeLin;

internal class EventError : EventBase
{
    #region "Variables"

    private enuErrorCode mnErrorCode;
    private string msErrorDescription;
    private string msErrorSource;

    #endregion
    #region "Methods"

    public EventError(ushort priority, uint sequenceNumber, enuErrorCode nErrorCode, string sErrorDescription, string sErrorSource)
        : base(priority, sequenceNumber, 0)
    {
        mnErrorCode = nErrorCode;
        msErrorDescription = sErrorDescription;
        msErrorSource = sErrorSource;
    }

    public override void Send(EldeLin.IRTManagerEvents oClient)
    {
        oClient.OnError(mnErrorCode, msErrorDescription, msErrorSource);
    }
    #endregion
}
