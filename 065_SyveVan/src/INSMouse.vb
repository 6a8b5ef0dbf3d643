' Declares mouse-pointer control: busy, done, reset and hourglass commands, pointer and drag
' properties, and INSMouseCB listeners that are added and removed by the same string key.
Imports System
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports Microsoft.VisualBasic

<Guid("9B4AC4EC-0FD7-4EC7-8880-6CF8FE7E01C3")>
Public Interface INSMouse

    Sub Busy()
    Sub Done()
    Sub Reset()
    Sub HourGlass()
    Property DefaultMousePointer() As enuMousePointers
    Property MouseIcon() As Cursor
    Property Pointer() As enuMousePointers
    Property Dragging() As Boolean
    Property DropSupported() As Boolean

    Sub AddNotify(ByVal oMouseCB As INSMouseCB, ByVal sKey As String)
    Sub RemoveNotify(ByVal sKey As String)

End Interface
