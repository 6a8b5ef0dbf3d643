' Callback sink told when a fulcrum fires, identified by Name.
Imports System.Runtime.InteropServices

<Guid("4B581C94-22CB-4094-930A-8E5D7989A8DA")> _
Public Interface IFulcrumNotify
    ReadOnly Property Name() As String

    Sub FulcrumFired(ByVal oFulcrum As IFulcrum)
End Interface
