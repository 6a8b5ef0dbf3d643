' Wraps a database file. Initialize takes the file name and returns a Boolean result, and
' Initialized, DBFileName and CurrentDBStamp report the current state.
Imports System.Runtime.InteropServices

<Guid("B6F9648B-D9EC-492E-AEB8-F963FC683FD1")> _
Public Interface IOTCot

    Function Initialize(ByVal sdbFileName As String) As Boolean

    Sub Update()
    Sub Terminate()

    ReadOnly Property Initialized() As Boolean
    ReadOnly Property DBFileName() As String
    ReadOnly Property CurrentDBStamp() As String

End Interface
