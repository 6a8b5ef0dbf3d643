' Defines a named listener whose FulcrumFired method receives a fulcrum.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("05412F85-BBEC-419A-BFD9-F4FDFAB1C99F")> _
Public Interface IFulcrumNotify
	ReadOnly Property Name() As String
	Sub FulcrumFired(ByVal oFulcrum As IFulcrum)
End Interface
