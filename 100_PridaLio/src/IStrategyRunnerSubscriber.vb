' Declares strategy callbacks, each naming the strategy by integer id: added, removed, status
' changed with details, signals updated.
Imports System.Runtime.InteropServices

<Guid("554CECA3-9A74-4E7A-9C2C-8A0800CF55C6")> _
Public Interface IStrategyRunnerSubscriber

    Sub StrategyAdded(ByVal nStrategyId As Integer)
    Sub StrategyRemoved(ByVal nStrategyId As Integer)
    Sub StrategyStatusChanged(ByVal nStrategyId As Integer, ByVal sStatus As String, ByVal sDetails As String)
    Sub StrategySignalsUpdated(ByVal nStrategyId As Integer)

End Interface
