' Declares a mouse pointer service with busy, done, reset and hourglass calls, pointer and drag
' state, and a set of INSMouseCB listeners added and removed by the same string key.
Imports System.Windows.Forms

<System.Runtime.InteropServices.Guid("BBC7FAB4-BE5D-4024-8BA9-8ADA9E8E6418")> _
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
