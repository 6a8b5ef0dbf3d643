/// <summary>
/// Carries no data and, when sent, invokes the client's OnConnect callback.
/// </summary>
internal class EventConnect : EventBase
{
    #region "Methods"

    public EventConnect(ushort priority, uint sequenceNumber)
        : base(priority, sequenceNumber, 0)
    {
    }

    public override void Send(EldeLin.IRTManagerEvents oClient)
    {
        oClient.OnConnect();
    }
    #endregion
}
