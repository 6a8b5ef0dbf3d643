' Callback contract for listeners, identified by Name, that are told about account additions,
' removals, updates, changes and default switches; each call passes the affected IAccount.
Imports System.Runtime.InteropServices

<Guid("B66648E1-8ACD-4351-8319-6BD26953674D")> Public Interface IAccountEventsNotify

    Sub AccountAdded(ByVal oAccount As IAccount)
    Sub AccountRemoved(ByVal oAccount As IAccount)
    Sub AccountUpdated(ByVal oAccount As IAccount)
    Sub AccountChanged(ByVal oAccount As IAccount)
    Sub AccountDefaultChanged(ByVal oAccount As IAccount)

    ReadOnly Property Name() As String

End Interface
