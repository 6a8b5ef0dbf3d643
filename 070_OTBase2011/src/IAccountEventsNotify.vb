''' <summary>
''' Callback sink for account changes, one method per kind of change, each handed the affected
''' IAccount; Name identifies the sink, and IBrokerClient.AdviseAccountEvents registers it.
''' </summary>
<System.Runtime.InteropServices.Guid("ABF8C2F9-81B0-4545-B119-B6E85F03E1CD")> _
Public Interface IAccountEventsNotify

#Region " Methods "

    Sub AccountAdded(ByVal oAccount As IAccount)

    Sub AccountRemoved(ByVal oAccount As IAccount)

    Sub AccountUpdated(ByVal oAccount As IAccount)

    Sub AccountChanged(ByVal oAccount As IAccount)

    Sub AccountDefaultChanged(ByVal oAccount As IAccount)

#End Region 'Methods

#Region " Properties "

    ReadOnly Property Name() As String

#End Region 'Properties

End Interface
