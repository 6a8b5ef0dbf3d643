''' <summary>
''' Callback contract through which account events are delivered to an implementer, one method per
''' kind of change; the Guid attribute fixes its COM interface identity so both sides match across
''' COM boundaries.
''' </summary>
<System.Runtime.InteropServices.Guid("10ABEE4E-8031-4415-854A-FF29465E46E1")> Public Interface IAccountEventsNotify
    ''' <summary>
    ''' Registered through IBrokerClient.AdviseAccountEvents. Each callback receives the account
    ''' concerned.
    ''' </summary>
    ReadOnly Property Name() As String

    Sub AccountAdded(ByVal oAccount As IAccount)
    Sub AccountRemoved(ByVal oAccount As IAccount)
    Sub AccountUpdated(ByVal oAccount As IAccount)
    Sub AccountChanged(ByVal oAccount As IAccount)
    Sub AccountDefaultChanged(ByVal oAccount As IAccount)
    Sub EquityCurveUpdated(ByVal oAccount As IAccount)
End Interface
