' Callback contract that receives a fulcrum when it fires, with a Name for the receiver.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("0A9D1848-8E57-4145-8775-905FD4D7C0B7")> _
Public Interface IFulcrumNotify

    ReadOnly Property Name() As String

    Sub FulcrumFired(ByVal oFulcrum As IFulcrum)

End Interface
