' Declares a pending operation that can be polled, cancelled and read for an Object result and a
' Short percent.
Imports System
Imports System.Runtime.InteropServices

<Guid("3B144968-0E88-4552-ADCB-7C67545A0639")> Public Interface IOTProcess
    Function ProcessIsPending() As Boolean
    Sub Cancel()
    ReadOnly Property ProcessResult() As Object
    ReadOnly Property PercentDone() As Short
End Interface
