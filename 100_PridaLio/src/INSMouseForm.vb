' Exposes a form's mouse pointer and icon, the icon as stdole.IPictureDisp.
Imports System.Runtime.InteropServices
<CLSCompliant(False), Guid("87CB3222-5C99-4947-8A43-3AD524FC0785")> _
Public Interface INSMouseForm
   Property MousePointer() As enuMousePointers
   Property MouseIcon() As stdole.IPictureDisp
End Interface
