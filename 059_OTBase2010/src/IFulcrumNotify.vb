' Callback contract through which a named listener is handed the fulcrum that fired.
Imports System.Runtime.InteropServices

<Guid("61EA0E5A-5316-423F-8B68-9070EB0E14F2")> _
Public Interface IFulcrumNotify

    ReadOnly Property Name() As String

    Sub FulcrumFired(ByVal oFulcrum As IFulcrum)

End Interface
