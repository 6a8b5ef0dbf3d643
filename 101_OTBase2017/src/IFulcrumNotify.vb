' A named listener that is passed a fulcrum when it fires.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
<Guid("AEE8D758-0EF7-460C-BC06-9B2920ED8C5F")> Public Interface IFulcrumNotify
	ReadOnly Property Name() As String
	Sub FulcrumFired(ByVal oFulcrum As IFulcrum)
End Interface
