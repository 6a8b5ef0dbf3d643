' Callbacks a subscriber receives for strategy events, each naming the strategy by numeric id;
' status changes also carry a status string and a details string.
Imports System.Runtime.InteropServices

<Guid("729F4B87-4649-48DD-86F4-81689B7A7B3D")> _
Public Interface IStrategyRunnerSubscriber
    Sub StrategyAdded(ByVal nStrategyId As Integer)
    Sub StrategyRemoved(ByVal nStrategyId As Integer)
    Sub StrategyStatusChanged(ByVal nStrategyId As Integer, ByVal sStatus As String, ByVal sDetails As String)
    Sub StrategySignalsUpdated(ByVal nStrategyId As Integer)
End Interface
