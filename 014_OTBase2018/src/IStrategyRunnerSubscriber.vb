' Callback contract handed to IStrategyRunnerManager.SubscribeToStrategyNotifications. Every
' callback names its strategy by Integer id, which StrategyName can turn back into a name.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("8E1FDAC5-8AC8-4235-8B91-B120C633DC28")> _
Public Interface IStrategyRunnerSubscriber

#Region "Public Functions"

    Sub StrategyAdded(ByVal nStrategyId As Integer)
    Sub StrategyRemoved(ByVal nStrategyId As Integer)
    Sub StrategyStatusChanged(ByVal nStrategyId As Integer, ByVal sStatus As String, ByVal sDetails As String)
    Sub StrategySignalsUpdated(ByVal nStrategyId As Integer)

#End Region

End Interface
