' Declares a COM-visible service opened from a database file. Initialize takes the file name and
' returns success, and Update, Terminate and the read-only status properties follow it.
Imports System.Runtime.InteropServices

'~~> GUID for the interface -----> IOTCot
<Guid("7E7539EE-2FF8-4BDD-8DFE-272683308300")> Public Interface IOTCot

    Function Initialize(ByVal sdbFileName As String) As Boolean
    Sub Update()
    Sub Terminate()
    ReadOnly Property Initialized() As Boolean
    ReadOnly Property DBFileName() As String
    ReadOnly Property CurrentDBStamp() As String

End Interface
