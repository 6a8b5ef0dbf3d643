' Declares a form's pointer and icon properties, with the icon typed as the COM
' stdole.IPictureDisp.
Imports System
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports Microsoft.VisualBasic

<Guid("F9217D13-A53F-45F5-976E-E79FF61871E5")>
<CLSCompliant(False)>
Public Interface INSMouseForm

    Property MousePointer() As enuMousePointers
    Property MouseIcon() As stdole.IPictureDisp

End Interface
