' Declares the callback through which an INSMouse listener receives a new pointer value.
Imports System
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports Microsoft.VisualBasic

<Guid("9B9795A2-6624-44AE-8C22-AF7147581043")>
Public Interface INSMouseCB
    Sub UpdatePointer(ByVal nPointer As enuMousePointers)
End Interface
