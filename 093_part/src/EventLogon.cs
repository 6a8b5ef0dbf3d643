/*
 * Keeps the status code of a logon attempt and reports it through the client's OnLogon callback
 * when sent.
 */
using EldeLin;

internal class EventLogon : EventBase
{
    #region "Variables"

    private enuErrorCode mnStatus;

    #endregion
    #region "Methods"

    public EventLogon(ushort priority, uint sequenceNumber, enuErrorCode nStatus)
        : base(priority, sequenceNumber, 0)
    {
        mnStatus = nStatus;
    }

    public override void Send(EldeLin.IRTManagerEvents oClient)
    {
        oClient.OnLogon(mnStatus);
    }
    #endregion
}
