' Has the members of IOTProcess plus a StatusMessage string, under its own GUID as a separate COM
' interface.
Option Explicit On
Imports System.Runtime.InteropServices
<Guid("316463DA-DCC6-44FD-A05C-D339D5C70AFF")> _
Public Interface IOTProcessV2
    Function ProcessIsPending() As Boolean
    Sub Cancel()
    ReadOnly Property ProcessResult() As Object
    ReadOnly Property PercentDone() As Short
    ReadOnly Property StatusMessage() As String
End Interface
