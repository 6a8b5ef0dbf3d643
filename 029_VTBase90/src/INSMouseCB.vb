''' <summary>
''' Callback registered through INSMouse.AddNotify; UpdatePointer receives a pointer value.
''' </summary>
<System.Runtime.InteropServices.Guid("4DCACA7A-246F-47E4-97A1-E98526F945F0")> _
Public Interface INSMouseCB
    Sub UpdatePointer(ByVal nPointer As enuMousePointers)
End Interface
