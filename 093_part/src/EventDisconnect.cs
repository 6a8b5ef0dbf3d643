/*
 * Records the error code given for a disconnection and passes it to the client's OnDisconnect when
 * sent.
 */
using EldeLin;

internal class EventDisconnect : EventBase
{
    #region "Variables"

    private enuErrorCode mnError;

    #endregion
    #region "Methods"

    public EventDisconnect(ushort priority, uint sequenceNumber, enuErrorCode nError)
        : base(priority, sequenceNumber, 0)
    {
        mnError = nError;
    }

    public override void Send(EldeLin.IRTManagerEvents oClient)
    {
        oClient.OnDisconnect(mnError);
    }
    #endregion
}
