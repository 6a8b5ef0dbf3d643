' Repeats the four IOTProcess members and adds StatusMessage. It does not inherit IOTProcess, so
' an IOTProcessV2 reference cannot be passed where an IOTProcess is required.
Imports System
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic

<Guid("98B25688-DB24-4714-AD35-8CBC84A4F3D2")> Public Interface IOTProcessV2
    Function ProcessIsPending() As Boolean
    Sub Cancel()
    ReadOnly Property ProcessResult() As Object
    ReadOnly Property PercentDone() As Short
    ReadOnly Property StatusMessage() As String
End Interface
