' A listener with a Name; FulcrumFired receives the fulcrum that fired.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices

<Guid("A18EA1A2-D0F8-4A3F-AC06-24A2EEB21034")>
Public Interface IFulcrumNotify

#Region "Properties"

    ReadOnly Property Name() As String

#End Region

#Region "Methods"

    Sub FulcrumFired(ByVal oFulcrum As IFulcrum)

#End Region

End Interface
