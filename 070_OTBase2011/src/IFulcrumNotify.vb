' Callback contract: a named listener receives the IFulcrum passed to FulcrumFired.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("BC382FAC-FD66-4213-998C-CA8CA435713D")> _
Public Interface IFulcrumNotify
    ReadOnly Property Name() As String
    Sub FulcrumFired(ByVal oFulcrum As IFulcrum)
End Interface
