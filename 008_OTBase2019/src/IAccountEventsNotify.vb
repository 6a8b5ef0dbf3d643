Option Explicit On

Imports System.Runtime.InteropServices

''' <summary>
''' Register an implementation through IBrokerClient.AdviseAccountEvents and keep the handle it
''' returns for UnadviseAccountEvents. Every member must be implemented, including Name, even where
''' a callback is ignored.
''' </summary>
<Guid("B6753353-A617-4333-B9F6-6CE537D2C835")> _
Public Interface IAccountEventsNotify

    '
    '   Called when someone adds an account
    Sub AccountAdded(ByVal oAccount As IAccount)

    '
    '   Called when someone removes an account
    Sub AccountRemoved(ByVal oAccount As IAccount)

    '
    '   Called when someone updates an account, like a cash deposit or a trade
    Sub AccountUpdated(ByVal oAccount As IAccount)

    '
    '   Called when someone updates an account, like a change name or details
    Sub AccountChanged(ByVal oAccount As IAccount)

    '
    '   Called when the default account is changed
    Sub AccountDefaultChanged(ByVal oAccount As IAccount)

    '
    '   Called when an EquityCurve is updated for a portfolio
    Sub EquityCurveUpdated(ByVal oAccount As IAccount)

    '
    '   Who am I?  We don't actually need a name but it's nice for tracking
    ReadOnly Property Name() As String

End Interface
