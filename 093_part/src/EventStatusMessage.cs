/// <summary>
/// Holds one text message and, when sent, forwards it unchanged to the client's OnStatusMessage
/// callback; no symbol handle applies.
/// </summary>
internal class EventStatusMessage : EventBase
{
    #region "Variables"

    private string msStatusMessage;

    #endregion
    #region "Methods"

    public EventStatusMessage(ushort priority, uint sequenceNumber, string sStatusMessage)
        : base(priority, sequenceNumber, 0)
    {
        msStatusMessage = sStatusMessage;
    }

    public override void Send(EldeLin.IRTManagerEvents oClient)
    {
        oClient.OnStatusMessage(msStatusMessage);
    }
    #endregion
}
