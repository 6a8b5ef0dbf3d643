/// <summary>
/// Abstract base for queued client notifications: each subclass stores its arguments at
/// construction and replays them through Send onto one IRTManagerEvents callback.
/// </summary>
internal abstract class EventBase
{
    #region "Variables"

    protected int mnSymbolHandle;

    #endregion
    #region "Methods"

    public abstract void Send(EldeLin.IRTManagerEvents oClient);

    public EventBase(ushort priority, uint sequenceNumber, int symbolHandle)
    {
        mnSymbolHandle = symbolHandle;
    }
    #endregion
    #region "Properties"

    public int SymbolHandle
    {
        get
        {
            return mnSymbolHandle;
        }
    }
    #endregion
}
