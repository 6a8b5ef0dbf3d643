' Exposes a long-running job's pending flag, percent done, cancel request and untyped result.
Option Explicit On

Imports System.Runtime.InteropServices
<Guid("DC45DF77-80C9-4728-9E12-4472D53B64BD")> _
Public Interface IOTProcess
    Function ProcessIsPending() As Boolean

    Sub Cancel()
    ReadOnly Property ProcessResult() As Object

    ReadOnly Property PercentDone() As Short
End Interface
