' Lets a form expose its pointer and icon; the icon uses the COM stdole.IPictureDisp type rather
' than the Cursor used by INSMouse, and the interface is marked not CLS-compliant.
Imports System.Windows.Forms

<System.Runtime.InteropServices.Guid("532D6048-A450-4FC2-A7A1-F015FF82BA7B")> _
<System.CLSCompliant(False)> _
Public Interface INSMouseForm

    Property MousePointer() As enuMousePointers
    Property MouseIcon() As stdole.IPictureDisp

End Interface
