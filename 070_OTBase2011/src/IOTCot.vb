' Declares Initialize from a database file name with a Boolean result, Update, Terminate, and
' read-only initialized flag, file name and stamp.
Imports System.Runtime.InteropServices

<Guid("A6F5091F-12A7-4E3B-B621-BDAFA8D71FA7")> _
Public Interface IOTCot
    Function Initialize(ByVal sdbFileName As String) As Boolean
    Sub Update()
    Sub Terminate()

    ReadOnly Property Initialized() As Boolean
    ReadOnly Property DBFileName() As String
    ReadOnly Property CurrentDBStamp() As String

End Interface
