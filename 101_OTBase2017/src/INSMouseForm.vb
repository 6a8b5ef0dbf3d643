Imports System.Windows.Forms
Imports System.Drawing
Imports System.Runtime.InteropServices

''' <summary>
''' An interface that can be implemented by forms to change pointers dynamically based on which control the mouse is
''' hovering over.
''' </summary>
<Guid("115458F3-8F68-40C1-B79F-7E85994659A3"),
 CLSCompliant(False)>
Public Interface INSMouseForm

#Region " PROPERTIES "
    Property MousePointer() As enuMousePointers

    ''' <summary>
    ''' This uses stdole.IPictureDisp, whereas INSMouse.MouseIcon uses a Windows Forms Cursor, so
    ''' the two cannot be assigned to each other.
    ''' </summary>
    Property MouseIcon() As stdole.IPictureDisp
#End Region
End Interface
