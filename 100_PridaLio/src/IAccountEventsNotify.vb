''' <summary>
''' A VB interface has no optional members, so a listener must implement all six, even the ones it
''' ignores.
''' </summary>
<Runtime.InteropServices.Guid("6C7E3FEB-AD00-4139-BBD1-6FC3095DE431")>
Public Interface IAccountEventsNotify
  ReadOnly Property Name As String                       'Get own name 
  Sub AccountAdded(ByVal oAccount As IAccount)            'Account has been added to Account collection
  Sub AccountRemoved(ByVal oAccount As IAccount)          'Account has been removed from Account collection
  Sub AccountUpdated(ByVal oAccount As IAccount)          'Account's external data (e.g., cash, equity values) have been updated
  Sub AccountChanged(ByVal oAccount As IAccount)          'Account changed internally (e.g., new transaction record added or edited)
  Sub AccountDefaultChanged(ByVal oAccount As IAccount)   'Account became the new Account collection default.
End Interface
