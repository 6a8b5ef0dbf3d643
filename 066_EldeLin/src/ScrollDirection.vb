' Scroll axis enum, plus the delegate signature for scrollbar event handlers that receive
' ScrollbarEventArgs.
Imports System.Runtime.InteropServices

<Guid("0F006B0D-66D8-4048-B04F-1F536809F77A")> _
    Public Enum ScrollDirection
    Horizontal
    Vertical
End Enum

Public Delegate Sub ScrollbarEventHandler(ByVal sender As Object, ByVal e As ScrollbarEventArgs)
