' Declares pointer control for the program, including busy/done calls and pointer and drag
' properties. It also handles keyed registration of INSMouseCB callbacks.
Imports System.Runtime.InteropServices
<Guid("65565A6D-0A9B-486F-AAE3-BD9AF9968F89")> _
Public Interface INSMouse
   Sub Busy()
   Sub Done()
   Sub Reset()
   Sub HourGlass()
   
   Property DefaultMousePointer() As enuMousePointers
   
   Property MouseIcon() As System.Windows.Forms.Cursor
   Property Pointer() As enuMousePointers
   Property Dragging() As Boolean
   Property DropSupported() As Boolean

   ''' <summary>
   ''' sKey identifies each registration, and RemoveNotify needs only that key.
   ''' </summary>
   Sub AddNotify(ByVal oMouseCB As INSMouseCB, ByVal sKey As String)
   Sub RemoveNotify(ByVal sKey As String)

End Interface

<Guid("1DDBC0FE-6A54-4388-A2E8-D33E1957096A")> _
Public Interface INSMouseCB
   Sub UpdatePointer(ByVal nPointer As enuMousePointers)
End Interface
