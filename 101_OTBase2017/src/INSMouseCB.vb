Imports System.Runtime.InteropServices

''' <summary>
''' Callback that is notified when the mouse pointer changes
''' </summary>
<Guid("C1869C96-98C6-462E-AAC3-271FEE9BE21B")>
Public Interface INSMouseCB

    ''' <summary>
    ''' This receives the new pointer value and is registered through INSMouse.AddNotify under a
    ''' key.
    ''' </summary>
    Sub UpdatePointer(ByVal nPointer As enuMousePointers)

End Interface
