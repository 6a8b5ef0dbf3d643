' Callback contract for a named listener told when a fulcrum fires.
Imports System.Runtime.InteropServices

<Guid("6F67C4B4-3E64-4A90-954B-09B2DEAA99CD")> _
Public Interface IFulcrumNotify

    ReadOnly Property Name() As String
    Sub FulcrumFired(ByVal oFulcrum As IFulcrum)

End Interface
