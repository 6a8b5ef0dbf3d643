' Defines a two-value scroll direction enumeration and the delegate signature for scrollbar event
' handlers.
Option Strict Off
Option Explicit On 

Imports System.Runtime.InteropServices

<Guid("37B08244-8851-4955-886F-7CA9160AAB59")> _
Public Enum ScrollDirection
    Horizontal = 0
    Vertical = 1
End Enum

Public Delegate Sub ScrollbarEventHandler(ByVal sender As Object, ByVal e As ScrollbarEventArgs)
